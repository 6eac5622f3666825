' Loads operation codes by calling the stored procedure ixneRa.dtp043r with a brand code and a
' model code, and builds one OperationCode per returned row. The list fills itself in its
' constructor, so each new instance runs the procedure once on the caller's connection.
' OperationCode keeps its text under two names, Tekst and Text, and each setter writes both fields
' so the two read the same value. The loader fills only code, text, brand, model and the two VAT
' values; the remaining fields are left for callers.
Imports RentaTec.Iseries

Public Class OperationCodes
    Inherits List(Of OperationCode)


    ''' <summary>
    ''' Both codes default to empty strings, which are passed to the procedure unchanged.
    ''' </summary>
    Public Sub New(ByVal server As Server, _
                   Optional ByVal brandcode As String = "", _
                   Optional ByVal modelcode As String = "")

        Using com As New IBM.Data.DB2.iSeries.iDB2Command
            com.CommandText = "call ixneRa.dtp043r(?,?)"
            Dim sqlPara As New IBM.Data.DB2.iSeries.iDB2Parameter("merkekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ' The parameter is declared InputOutput, but only the returned rows are read; anything
            ' the procedure writes back to the parameters is not used.
            sqlPara.Direction = ParameterDirection.InputOutput
            sqlPara.Value = brandcode
            Dim sqlPara2 As New IBM.Data.DB2.iSeries.iDB2Parameter("modellkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            sqlPara2.Direction = ParameterDirection.InputOutput
            sqlPara2.Value = modelcode
            com.Parameters.Add(sqlPara)
            com.Parameters.Add(sqlPara2)
            com.Connection = server.Connection
            ' The reader is opened before the Try block. If ExecuteReader itself throws, there is
            ' no reader to close and the exception leaves the constructor.
            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = com.ExecuteReader()
            ' Finally closes the reader even when a row fails to convert; rows already added stay
            ' in the list.
            Try
                Do While reader.Read() = True
                    ' Column 1 is the code, 3 the text, 0 the brand and 2 the model. ToString
                    ' turns a database null into "", but CStr on DBNull throws, so a null brand or
                    ' model aborts the load. No value is trimmed.
                    Dim op As New OperationCode(reader(1).ToString(), _
                                                reader(3).ToString(), _
                                                CStr(reader(0)), _
                                                CStr(reader(2)))
                    ' Columns 4 and 5 also go through CStr, so a null VAT code or VAT text throws
                    ' as well.
                    op.MvaKode = CStr(reader(4))
                    op.MvaTekst = CStr(reader(5))
                    Me.Add(op)
                Loop
            Finally
                reader.Close()
            End Try
            reader = Nothing
        End Using

    End Sub

End Class

''' <summary>
''' One operation code row. The loader uses the four-argument constructor; the parameterless one
''' leaves every field Nothing.
''' </summary>
Public Class OperationCode

    Private _opcode As String
    Private _optxt As String
    Private _brand As String
    Private _mcode As String

    ''' <summary>
    ''' Of these fields, only _tekst is set by the loader, through the Text property.
    ''' </summary>
    Private _konkurransefaktor As String
    Private _salgskanal As String
    Private _tid As String
    Private _tekst As String
    Private _varenrkode As String
    Private _sistesekvens As String
    Private _splittetkode As String
    Private _sort As String
    Private _rekltid As String
    Private _fastpris As String
    Private _timepris As String
    Private _tknmodkode As String
    Private _kategori As String
    Private _mvakode As String
    Private _mvatekst As String

    Property Konkurransefaktor() As String
        Get
            Return _konkurransefaktor
        End Get
        Set(ByVal value As String)
            _konkurransefaktor = value
        End Set
    End Property

    Property Salgskanal() As String
        Get
            Return _salgskanal
        End Get
        Set(ByVal value As String)
            _salgskanal = value
        End Set
    End Property

    Property Tid() As String
        Get
            Return _tid
        End Get
        Set(ByVal value As String)
            _tid = value
        End Set
    End Property

    Property Tekst() As String
        Get
            Return _tekst
        End Get
        Set(ByVal value As String)
            _tekst = value
            ' Keeps Text in step with Tekst: setting Tekst to "A" makes Text return "A" as well.
            _optxt = value
        End Set
    End Property

    Property Varenrkode() As String
        Get
            Return _varenrkode
        End Get
        Set(ByVal value As String)
            _varenrkode = value
        End Set
    End Property

    Property SisteSekvens() As String
        Get
            Return _sistesekvens
        End Get
        Set(ByVal value As String)
            _sistesekvens = value
        End Set
    End Property

    Property Splittetkode() As String
        Get
            Return _splittetkode
        End Get
        Set(ByVal value As String)
            _splittetkode = value
        End Set
    End Property

    Property Sort() As String
        Get
            Return _sort
        End Get
        Set(ByVal value As String)
            _sort = value
        End Set
    End Property

    Property Reklamasjonstid() As String
        Get
            Return _rekltid
        End Get
        Set(ByVal value As String)
            _rekltid = value
        End Set
    End Property

    Property Fastpris() As String
        Get
            Return _fastpris
        End Get
        Set(ByVal value As String)
            _fastpris = value
        End Set
    End Property

    Property Timepris() As String
        Get
            Return _timepris
        End Get
        Set(ByVal value As String)
            _timepris = value
        End Set
    End Property

    Property TeknModelkode() As String
        Get
            Return _tknmodkode
        End Get
        Set(ByVal value As String)
            _tknmodkode = value
        End Set
    End Property

    Property Kategori() As String
        Get
            Return _kategori
        End Get
        Set(ByVal value As String)
            _kategori = value
        End Set
    End Property

    Property MvaKode() As String
        Get
            Return _mvakode
        End Get
        Set(ByVal value As String)
            _mvakode = value
        End Set
    End Property

    Property MvaTekst() As String
        Get
            Return _mvatekst
        End Get
        Set(ByVal value As String)
            _mvatekst = value
        End Set
    End Property


    Sub New()

    End Sub

    ''' <summary>
    ''' Assigns through the properties rather than the fields, so Text also fills _tekst.
    ''' </summary>
    Sub New(ByVal opcode As String, ByVal optxt As String, ByVal brand As String, ByVal mcode As String)
        Me.Code = opcode
        Me.Text = optxt
        Me.Brand = brand
        Me.MCode = mcode
    End Sub

    Property Brand() As String
        Get
            Return _brand
        End Get
        Set(ByVal value As String)
            _brand = value
        End Set
    End Property

    Property MCode() As String
        Get
            Return _mcode
        End Get
        Set(ByVal value As String)
            _mcode = value
        End Set
    End Property

    Property Code() As String
        Get
            Return _opcode
        End Get
        Set(ByVal value As String)
            _opcode = value
        End Set
    End Property

    Property Text() As String
        Get
            Return _optxt
        End Get
        Set(ByVal value As String)
            _optxt = value
            ' Mirror of the Tekst setter; whichever of the two was set last decides what both
            ' return.
            _tekst = value
        End Set
    End Property

End Class
