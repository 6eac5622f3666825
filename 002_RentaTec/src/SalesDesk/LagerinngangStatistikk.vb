' Collects the options for an inventory-receipt statistic and passes them to a stored procedure on
' the IBM i. The rows it produces come back as one block of text. The caller fills Options, and
' HentStatistikk turns its flags and strings into 13 character parameters in a fixed positional
' order. It then joins the first column of each result row into the returned text. Options blanks
' invalid dates before the call, so the procedure receives either text the .NET date check
' accepted or an empty string.
Imports IBM.Data.DB2.iSeries

Namespace SalesDesk
Public Class LagerinngangStatistikk

    ''' <summary>
    ''' Holds the filter the caller chooses. Every string starts as "" and every flag as False, so
    ''' an untouched instance sends blank values for every parameter except the return code.
    ''' </summary>
    Public Class Options
        Private _fradato As String = ""
        Private _tildato As String = ""
        Private _ta_med_automatisk As Boolean = False
        Private _ta_med_manuell As Boolean = False
        Private _ta_med_justert As Boolean = False
        Private _ta_med_skrotet As Boolean = False
        Private _merkekode As String = ""
        Private _varenummer1 As String = ""
        Private _varenummer2 As String = ""
        Private _varenummer3 As String = ""
        Private _varenummer4 As String = ""
        Private _varenummer5 As String = ""

        Public Property Fradato() As String
            Get
                Return _fradato
            End Get
            Set(ByVal value As String)
                ' IsDate checks the text against the current culture. Accepted text is stored
                ' unchanged, not reformatted, so the procedure receives whatever date format the
                ' caller typed. Anything else, including Nothing, is stored as "".
                If IsDate(value) Then
                    _fradato = value
                Else
                    _fradato = ""
                End If

            End Set
        End Property

        Public Property Tildato() As String
            Get
                Return _tildato
            End Get
            Set(ByVal value As String)
                ' Follows the same accept-or-blank rule as Fradato.
                If IsDate(value) Then
                    _tildato = value
                Else
                    _tildato = ""
                End If

            End Set
        End Property

        ''' <summary>
        ''' Sent to the procedure as "X" when True and as a blank when False. The other three
        ''' inclusion flags use the same mapping.
        ''' </summary>
        Public Property Ta_med_automatisk() As Boolean
            Get
                Return _ta_med_automatisk
            End Get
            Set(ByVal value As Boolean)
                _ta_med_automatisk = value
            End Set
        End Property

        Public Property Ta_med_manuell() As Boolean
            Get
                Return _ta_med_manuell
            End Get
            Set(ByVal value As Boolean)
                _ta_med_manuell = value
            End Set
        End Property

        Public Property Ta_med_justert() As Boolean
            Get
                Return _ta_med_justert
            End Get
            Set(ByVal value As Boolean)
                _ta_med_justert = value
            End Set
        End Property

        Public Property Ta_med_skrotet() As Boolean
            Get
                Return _ta_med_skrotet
            End Get
            Set(ByVal value As Boolean)
                _ta_med_skrotet = value
            End Set
        End Property

        ''' <summary>
        ''' Passed on to the procedure as given, with no check. An unset value goes as "".
        ''' </summary>
        Public Property Merkekode() As String
            Get
                Return _merkekode
            End Get
            Set(ByVal value As String)
                _merkekode = value
            End Set
        End Property

        ''' <summary>
        ''' Each of the five item numbers goes unchecked to its own parameter, and any left unset is
        ''' sent as "".
        ''' </summary>
        Public Property Varenummer1() As String
            Get
                Return _varenummer1
            End Get
            Set(ByVal value As String)
                _varenummer1 = value
            End Set
        End Property

        Public Property Varenummer2() As String
            Get
                Return _varenummer2
            End Get
            Set(ByVal value As String)
                _varenummer2 = value
            End Set
        End Property

        Public Property Varenummer3() As String
            Get
                Return _varenummer3
            End Get
            Set(ByVal value As String)
                _varenummer3 = value
            End Set
        End Property

        Public Property Varenummer4() As String
            Get
                Return _varenummer4
            End Get
            Set(ByVal value As String)
                _varenummer4 = value
            End Set
        End Property

        Public Property Varenummer5() As String
            Get
                Return _varenummer5
            End Get
            Set(ByVal value As String)
                _varenummer5 = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Runs the statistic and returns each row's first column followed by CRLF. For example, rows
    ''' "A" and "B" give "A" &amp; vbCrLf &amp; "B" &amp; vbCrLf. It returns an empty string when
    ''' the procedure yields no rows.
    ''' </summary>
    Public Shared Function HentStatistikk(ByVal server As Iseries.Server, ByVal options As Options) As String
        Dim svar As String = ""

        Using cmd As New iDB2Command()

            ' The question marks are positional, so the order of the Add calls below decides which
            ' value lands in which slot, not the parameter names.
            cmd.CommandText = "call ixneRa.dlp402R(?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            ' Create the datoFra parameter
            Dim dato_fraParam As New iDB2Parameter("dato_fra", iDB2DbType.iDB2Char)
            ' Every parameter in this call is declared InputOutput and typed as character.
            dato_fraParam.Direction = ParameterDirection.InputOutput
            dato_fraParam.Value = options.Fradato

            ' Create the datoTil parameter
            Dim dato_tilParam As New iDB2Parameter("dato_til", iDB2DbType.iDB2Char)
            dato_tilParam.Direction = ParameterDirection.InputOutput
            dato_tilParam.Value = options.Tildato

            ' Create the visAuto parameter
            Dim visAutoParam As New iDB2Parameter("vis_auto", iDB2DbType.iDB2Char)
            visAutoParam.Direction = ParameterDirection.InputOutput
            ' The procedure is given the character "X" or a blank, never a Boolean.
            If options.Ta_med_automatisk = True Then
                visAutoParam.Value = "X"
            Else
                visAutoParam.Value = ""
            End If


            ' Create the hentManuell parameter
            Dim visManuellParam As New iDB2Parameter("vis_manuell", iDB2DbType.iDB2Char)
            visManuellParam.Direction = ParameterDirection.InputOutput
            If options.Ta_med_manuell = True Then
                visManuellParam.Value = "X"
            Else
                visManuellParam.Value = ""
            End If

            ' Create the visJustert parameter
            Dim visJustertParam As New iDB2Parameter("vis_justert", iDB2DbType.iDB2Char)
            visJustertParam.Direction = ParameterDirection.InputOutput
            If options.Ta_med_justert = True Then
                visJustertParam.Value = "X"
            Else
                visJustertParam.Value = ""
            End If


            ' Create the visSkrotet parameter
            Dim visSkrotetParam As New iDB2Parameter("vis_skrotet", iDB2DbType.iDB2Char)
            visSkrotetParam.Direction = ParameterDirection.InputOutput
            If options.Ta_med_skrotet = True Then
                visSkrotetParam.Value = "X"
            Else
                visSkrotetParam.Value = ""
            End If

            ' Create the merkekode parameter
            Dim merkekodeParam As New iDB2Parameter("merkekode", iDB2DbType.iDB2Char)
            merkekodeParam.Direction = ParameterDirection.InputOutput
            merkekodeParam.Value = options.Merkekode

            ' Create the varenummer1 parameter
            Dim varenummer1Param As New iDB2Parameter("vn1", iDB2DbType.iDB2Char)
            varenummer1Param.Direction = ParameterDirection.InputOutput
            varenummer1Param.Value = options.Varenummer1

            ' Create the varenummer2 parameter
            Dim varenummer2Param As New iDB2Parameter("vn2", iDB2DbType.iDB2Char)
            varenummer2Param.Direction = ParameterDirection.InputOutput
            varenummer2Param.Value = options.Varenummer2

            ' Create the varenummer3 parameter
            Dim varenummer3Param As New iDB2Parameter("vn3", iDB2DbType.iDB2Char)
            varenummer3Param.Direction = ParameterDirection.InputOutput
            varenummer3Param.Value = options.Varenummer3

            ' Create the varenummer4 parameter
            Dim varenummer4Param As New iDB2Parameter("vn4", iDB2DbType.iDB2Char)
            varenummer4Param.Direction = ParameterDirection.InputOutput
            varenummer4Param.Value = options.Varenummer4

            ' Create the varenummer5 parameter
            Dim varenummer5Param As New iDB2Parameter("vn5", iDB2DbType.iDB2Char)
            varenummer5Param.Direction = ParameterDirection.InputOutput
            varenummer5Param.Value = options.Varenummer5

            ' Create the returkode parameter
            Dim returkodeParam As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            returkodeParam.Direction = ParameterDirection.InputOutput
            returkodeParam.Value = "06"

            ' Thirteen parameters fill thirteen question marks. Adding, removing or reordering one
            ' here shifts every later value into the wrong slot.
            With cmd.Parameters
                .Add(dato_fraParam)
                .Add(dato_tilParam)
                .Add(visAutoParam)
                .Add(visManuellParam)
                .Add(visJustertParam)
                .Add(visSkrotetParam)
                .Add(merkekodeParam)
                .Add(varenummer1Param)
                .Add(varenummer2Param)
                .Add(varenummer3Param)
                .Add(varenummer4Param)
                .Add(varenummer5Param)
                .Add(returkodeParam)
            End With

            Dim rdr As iDB2DataReader = cmd.ExecuteReader()
            ' The Finally closes the reader even if reading a row throws, releasing the cursor
            ' before the Using block disposes the command.
            Try

                While rdr.Read()
                    ' Only column 0 of each row is read, and any further columns are ignored.
                    svar &= rdr(0).ToString & vbCrLf
                End While

            Finally
                ' Close the DataReader (free up server resources)
                rdr.Close()
                rdr = Nothing
            End Try

        End Using

        Return svar
    End Function

End Class
End Namespace
