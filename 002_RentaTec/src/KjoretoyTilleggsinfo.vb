Imports IBM.Data.DB2.iSeries

''' <summary>
''' Next-service details plus twenty reserved Ledig fields and the procedure's return code. All
''' fields start as Nothing until filled by BehandleTilleggsinfo.
''' </summary>
Public Class KjoretoyTilleggsinfo
    ''' <summary>
    ''' Every name in these two declaration lists shares the trailing As String, so all twenty-two
    ''' backing fields are Strings. The properties below store and return them without any trimming,
    ''' validation or conversion.
    ''' </summary>
    Private _NesteServiceMndAar, _Ledig1, _Ledig2, _Ledig3, _Ledig4, _Ledig5, _Ledig6, _Ledig7, _Ledig8, _Ledig9, _Ledig10, _Ledig11, _Ledig12 As String
    ''' <summary>
    ''' _Sys_Feilkode ends up with the text of the retur parameter after a call. Nothing in this
    ''' class compares it with "01", "21" or any other code, so callers decide what a given value
    ''' means.
    ''' </summary>
    Private _Ledig13, _Ledig14, _Ledig15, _Ledig16, _Ledig17, _Ledig18, _Ledig19, _Ledig20, _Sys_Feilkode As String

    ''' <summary>
    ''' A plain pass-through property: setting it on an instance sends nothing to the server. Only
    ''' BehandleTilleggsinfo calls the procedure, and it takes a new value as its nesteservice
    ''' argument rather than reading this property.
    ''' </summary>
    Public Property NesteServiceMndAar As String
        Get
            Return _NesteServiceMndAar
        End Get
        Set(value As String)
            _NesteServiceMndAar = value
        End Set
    End Property

    ''' <summary>
    ''' Ledig1 through Ledig20 are filled in order from the parameters ledig1 to ledig20, which sit
    ''' at positions P3 to P22. So Ledig n always comes from parameter P(n+2); for example, Ledig7
    ''' is read from P9.
    ''' </summary>
    Public Property Ledig1 As String
        Get
            Return _Ledig1
        End Get
        Set(value As String)
            _Ledig1 = value
        End Set
    End Property

    Public Property Ledig2 As String
        Get
            Return _Ledig2
        End Get
        Set(value As String)
            _Ledig2 = value
        End Set
    End Property

    Public Property Ledig3 As String
        Get
            Return _Ledig3
        End Get
        Set(value As String)
            _Ledig3 = value
        End Set
    End Property

    Public Property Ledig4 As String
        Get
            Return _Ledig4
        End Get
        Set(value As String)
            _Ledig4 = value
        End Set
    End Property

    Public Property Ledig5 As String
        Get
            Return _Ledig5
        End Get
        Set(value As String)
            _Ledig5 = value
        End Set
    End Property

    Public Property Ledig6 As String
        Get
            Return _Ledig6
        End Get
        Set(value As String)
            _Ledig6 = value
        End Set
    End Property

    Public Property Ledig7 As String
        Get
            Return _Ledig7
        End Get
        Set(value As String)
            _Ledig7 = value
        End Set
    End Property

    Public Property Ledig8 As String
        Get
            Return _Ledig8
        End Get
        Set(value As String)
            _Ledig8 = value
        End Set
    End Property

    Public Property Ledig9 As String
        Get
            Return _Ledig9
        End Get
        Set(value As String)
            _Ledig9 = value
        End Set
    End Property

    Public Property Ledig10 As String
        Get
            Return _Ledig10
        End Get
        Set(value As String)
            _Ledig10 = value
        End Set
    End Property

    Public Property Ledig11 As String
        Get
            Return _Ledig11
        End Get
        Set(value As String)
            _Ledig11 = value
        End Set
    End Property

    Public Property Ledig12 As String
        Get
            Return _Ledig12
        End Get
        Set(value As String)
            _Ledig12 = value
        End Set
    End Property

    Public Property Ledig13 As String
        Get
            Return _Ledig13
        End Get
        Set(value As String)
            _Ledig13 = value
        End Set
    End Property

    Public Property Ledig14 As String
        Get
            Return _Ledig14
        End Get
        Set(value As String)
            _Ledig14 = value
        End Set
    End Property

    Public Property Ledig15 As String
        Get
            Return _Ledig15
        End Get
        Set(value As String)
            _Ledig15 = value
        End Set
    End Property

    Public Property Ledig16 As String
        Get
            Return _Ledig16
        End Get
        Set(value As String)
            _Ledig16 = value
        End Set
    End Property

    Public Property Ledig17 As String
        Get
            Return _Ledig17
        End Get
        Set(value As String)
            _Ledig17 = value
        End Set
    End Property

    Public Property Ledig18 As String
        Get
            Return _Ledig18
        End Get
        Set(value As String)
            _Ledig18 = value
        End Set
    End Property

    Public Property Ledig19 As String
        Get
            Return _Ledig19
        End Get
        Set(value As String)
            _Ledig19 = value
        End Set
    End Property

    ''' <summary>
    ''' Ledig20 is the last reserved field and is read from P22, the slot just before retur.
    ''' </summary>
    Public Property Ledig20 As String
        Get
            Return _Ledig20
        End Get
        Set(value As String)
            _Ledig20 = value
        End Set
    End Property

    ''' <summary>
    ''' Holds what the procedure left in retur, not an error raised by the driver. If
    ''' ExecuteNonQuery throws, the exception goes to the caller and no instance is returned, so
    ''' BehandleTilleggsinfo sets this only after a completed call.
    ''' </summary>
    Public Property Sys_Feilkode As String
        Get
            Return _Sys_Feilkode
        End Get
        Set(value As String)
            _Sys_Feilkode = value
        End Set
    End Property

    ''' <summary>
    ''' Handles both reading and updating next-service data through one procedure call. The
    ''' request code sent in retur is "01" by default and "21" only when handling is exactly
    ''' "oppdater". Any other handling value reads. The method does not interpret the return
    ''' code; it hands it back in Sys_Feilkode.
    ''' </summary>
    Public Shared Function BehandleTilleggsinfo(regnr As String, server As RentaTec.Iseries.Server, Optional handling As String = "hent", Optional nesteservice As String = "") As KjoretoyTilleggsinfo
        ' This is the read request code. It goes into P23 when handling is left at "hent" or given
        ' any other value than "oppdater", including Nothing or an empty string, since VB compares
        ' Nothing as an empty string.
        Dim returval As String = "01"

        ' Under the default Option Compare Binary this comparison is case-sensitive, so
        ' "Oppdater" reads instead of updating.
        If handling = "oppdater" Then
            ' Only this request code tells the modes apart, because nesteservice is sent in P2
            ' either way. An update call with an empty nesteservice therefore still sends "21"
            ' together with an empty value.
            returval = "21"
        End If

        ' The command is built fresh for each call and disposed by Using, also when
        ' ExecuteNonQuery throws. The connection belongs to server and is neither opened nor
        ' closed here, so its state is the caller's responsibility.
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            ' The same server object can serve many calls, since this method only reads its
            ' Connection property and keeps no reference to it afterwards.
            cmd.Connection = server.Connection

            ' The 23 placeholders are bound by position. P1..P23 must be added in exactly this
            ' order, and adding or removing a parameter means changing both the placeholder
            ' count and the Add list.
            cmd.CommandText = "call ixneRa.dbp224R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            ' regnr is marked InputOutput like every other parameter, but its value is never read
            ' back after the call, so anything the procedure writes into it is discarded.
            Dim P1 As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P1.Direction = ParameterDirection.InputOutput
            P1.Value = regnr

            Dim P2 As New IBM.Data.DB2.iSeries.iDB2Parameter("neste_service", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P2.Direction = ParameterDirection.InputOutput
            ' In read mode this is sent as an empty string. After the call it holds whatever
            ' the procedure wrote back, and that value goes into NesteServiceMndAar.
            P2.Value = nesteservice

            Dim P3 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P3.Direction = ParameterDirection.InputOutput
            ' The Ledig slots are sent empty and are there only to receive output values; the
            ' procedure expects all twenty.
            P3.Value = ""

            ' Each further Ledig parameter repeats the pattern of P3: named ledigN, typed Char,
            ' InputOutput and sent as an empty string. The twenty slots therefore differ only by
            ' their position.
            Dim P4 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P4.Direction = ParameterDirection.InputOutput
            P4.Value = ""

            Dim P5 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig3", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P5.Direction = ParameterDirection.InputOutput
            P5.Value = ""

            Dim P6 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig4", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P6.Direction = ParameterDirection.InputOutput
            P6.Value = ""

            Dim P7 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig5", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P7.Direction = ParameterDirection.InputOutput
            P7.Value = ""

            Dim P8 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig6", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P8.Direction = ParameterDirection.InputOutput
            P8.Value = ""

            Dim P9 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig7", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P9.Direction = ParameterDirection.InputOutput
            P9.Value = ""

            Dim P10 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig8", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P10.Direction = ParameterDirection.InputOutput
            P10.Value = ""

            Dim P11 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig9", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P11.Direction = ParameterDirection.InputOutput
            P11.Value = ""

            Dim P12 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig10", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P12.Direction = ParameterDirection.InputOutput
            P12.Value = ""

            Dim P13 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig11", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P13.Direction = ParameterDirection.InputOutput
            P13.Value = ""

            Dim P14 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig12", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P14.Direction = ParameterDirection.InputOutput
            P14.Value = ""

            Dim P15 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig13", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P15.Direction = ParameterDirection.InputOutput
            P15.Value = ""

            Dim P16 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig14", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P16.Direction = ParameterDirection.InputOutput
            P16.Value = ""

            Dim P17 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig15", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P17.Direction = ParameterDirection.InputOutput
            P17.Value = ""

            Dim P18 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig16", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P18.Direction = ParameterDirection.InputOutput
            P18.Value = ""

            Dim P19 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig17", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P19.Direction = ParameterDirection.InputOutput
            P19.Value = ""

            Dim P20 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig18", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P20.Direction = ParameterDirection.InputOutput
            P20.Value = ""

            Dim P21 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig19", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P21.Direction = ParameterDirection.InputOutput
            P21.Value = ""

            Dim P22 As New IBM.Data.DB2.iSeries.iDB2Parameter("ledig20", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P22.Direction = ParameterDirection.InputOutput
            P22.Value = ""

            ' retur uses one slot both ways: the request code goes in and the procedure's result
            ' code comes out. That is why it is InputOutput and read back into Sys_Feilkode.
            Dim P23 As New IBM.Data.DB2.iSeries.iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            P23.Direction = ParameterDirection.InputOutput
            P23.Value = returval

            ' Add order, not the parameter names, decides which placeholder each value fills. For
            ' example, swapping P2 and P3 here would send nesteservice as ledig1 and copy the
            ' procedure's ledig1 output into NesteServiceMndAar.
            With cmd.Parameters
                .Add(P1)
                .Add(P2)
                .Add(P3)
                .Add(P4)
                .Add(P5)
                .Add(P6)
                .Add(P7)
                .Add(P8)
                .Add(P9)
                .Add(P10)
                .Add(P11)
                .Add(P12)
                .Add(P13)
                .Add(P14)
                .Add(P15)
                .Add(P16)
                .Add(P17)
                .Add(P18)
                .Add(P19)
                .Add(P20)
                .Add(P21)
                .Add(P22)
                .Add(P23)
            End With

            ' After the call every InputOutput parameter holds the value the procedure left in
            ' it, which is what the fields below copy.
            cmd.ExecuteNonQuery()

            ' Each call builds a new instance and caches nothing. Two calls for the same regnr
            ' therefore run the procedure twice and return independent objects.
            Dim tilleggsinfo As New KjoretoyTilleggsinfo

            With tilleggsinfo
                ' Output values are assigned as they come, without Trim, unlike the campaign
                ' list.
                .NesteServiceMndAar = P2.Value
                ' Each Value is an Object that is converted to String implicitly on assignment.
                ' The copies follow the same two-position offset as the properties; for example,
                ' P12 becomes Ledig10.
                .Ledig1 = P3.Value
                .Ledig2 = P4.Value
                .Ledig3 = P5.Value
                .Ledig4 = P6.Value
                .Ledig5 = P7.Value
                .Ledig6 = P8.Value
                .Ledig7 = P9.Value
                .Ledig8 = P10.Value
                .Ledig9 = P11.Value
                .Ledig10 = P12.Value
                .Ledig11 = P13.Value
                .Ledig12 = P14.Value
                .Ledig13 = P15.Value
                .Ledig14 = P16.Value
                .Ledig15 = P17.Value
                .Ledig16 = P18.Value
                .Ledig17 = P19.Value
                .Ledig18 = P20.Value
                .Ledig19 = P21.Value
                ' P22 closes the Ledig block. P23, the twenty-third and last placeholder, is
                ' copied separately below.
                .Ledig20 = P22.Value
                ' If the procedure leaves retur unchanged, this still holds the request code
                ' "01" or "21".
                .Sys_Feilkode = P23.Value
            End With
            ' Returning inside Using still disposes the command before the caller gets the
            ' result.
            Return tilleggsinfo
        End Using

    End Function
End Class
