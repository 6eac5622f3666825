' Holds one operation code as a set of string fields and saves it to the GOPR table as the row
' whose brand and model columns are blank. The setters for time, warranty time and the two prices
' replace an empty value with a zero default, but only once they have been assigned. Lagre runs on
' the caller's open server connection. It first reads the matching row to decide between update
' and insert, then reuses the same command for the write.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Public Class Operasjonskode

    ''' <summary>
    ''' Key for Lagre: it is matched against oopkfg in the select and the update, and written to
    ''' oopkfg on insert.
    ''' </summary>
    Private _operasjonskode As String
    ''' <summary>
    ''' Lagre never reads brand or model from these fields; its statements always match and insert
    ''' the row with empty omrkfg and omkdfg, whatever these hold.
    ''' </summary>
    Private _merkekode As String
    Private _modellkode As String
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
    Private _mva As String

    Property Operasjonskode() As String
        Get
            Return _operasjonskode
        End Get
        Set(ByVal value As String)
            _operasjonskode = value
        End Set
    End Property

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
            ' VB string equality treats Nothing as equal to "", so a null value and an empty value
            ' both end up as "0". A field that was never set stays Nothing.
            If _tid = "" Then
                _tid = CType(0, String)
            End If
        End Set
    End Property

    Property Tekst() As String
        Get
            Return _tekst
        End Get
        Set(ByVal value As String)
            _tekst = value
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
            ' Same rule as Tid: a null or empty value becomes "0".
            If _rekltid = "" Then
                _rekltid = "0"
            End If
        End Set
    End Property

    Property Fastpris() As String
        Get
            Return _fastpris
        End Get
        Set(ByVal value As String)
            _fastpris = value
            ' A null or empty value becomes "0,00", with a comma as the decimal separator. Any
            ' other text is kept exactly as given.
            If _fastpris = "" Then
                _fastpris = "0,00"
            End If
        End Set
    End Property

    Property Timepris() As String
        Get
            Return _timepris
        End Get
        Set(ByVal value As String)
            _timepris = value
            ' Same default as Fastpris: a null or empty value becomes "0,00".
            If _timepris = "" Then
                _timepris = "0,00"
            End If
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

    Property Merkekode() As String
        Get
            Return _merkekode
        End Get
        Set(ByVal value As String)
            _merkekode = value
        End Set
    End Property

    Property Modellkode() As String
        Get
            Return _modellkode
        End Get
        Set(ByVal value As String)
            _modellkode = value
        End Set
    End Property

    Property MVA() As String
        Get
            Return _mva
        End Get
        Set(ByVal value As String)
            _mva = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the code as a row with no brand or model. It updates when a matching row with a
    ''' blank okodfg exists, returns "2" without writing when the matching row is marked (okodfg
    ''' not blank), and inserts otherwise. Database errors propagate, and "1" is returned only
    ''' after the statement has run.
    ''' </summary>
    Public Function Lagre(ByVal server As Server) As String

        ' Stays empty unless the select finds a marked row ("2") or the write completes ("1").
        Dim result As String = ""

        Using cm As New iDB2Command
            Dim sql As String
            ' Builds Lib."Prefix.GOPR". The prefix and table name sit inside one quoted
            ' identifier, so that dot is part of the name, not a schema separator.
            Dim mygopr As String = (SystemSettings.Sql_Read_Lib & ".""") + SystemSettings.Sql_Read_Lib_Prefix + ".GOPR"""

            ' The blank omrkfg and omkdfg conditions limit the lookup to the row for this code
            ' that belongs to no brand or model.
            sql = "select okodfg, oopkfg from " & mygopr & " where oopkfg = ? and omrkfg = '' and omkdfg = ''"

            Dim exists As Boolean = False
            cm.CommandText = sql
            cm.Connection = server.Connection

            Dim selectParam As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
            selectParam.Direction = ParameterDirection.Input
            ' A null code is sent as an empty string, which matches only a row whose oopkfg is
            ' blank.
            selectParam.Value = If(Me.Operasjonskode, "")
            cm.Parameters.Add(selectParam)

            Dim rd As iDB2DataReader = cm.ExecuteReader()

            ' Only the first returned row is examined. With no row, exists stays False and result
            ' stays empty, which leads to the insert branch.
            If rd.Read = True Then
                If rd("okodfg").ToString().Trim() = "" Then
                    exists = True
                Else
                    result = "2"
                End If
            End If

            ' The reader has to be closed before the same command runs the update or insert on
            ' this connection.
            rd.Close()
            rd = Nothing
            ' Returning inside Using still disposes the command, and nothing is written for a
            ' marked row.
            If result = "2" Then Return result
            ' Without clearing, the select's parameter would stay first in the collection and
            ' shift every positional marker of the next statement.
            cm.Parameters.Clear()


            If exists = True Then
                ' The ? markers are positional, so the Add calls below must follow this order:
                ' text, time, hourly price, fixed price, sales channel, VAT, and then the code for
                ' the where clause.
                sql = "update " & mygopr & " set otxtfg = ?, otidfg = ?, otprfg = ?, ofprfg = ?, osknfg = ?, oid1fg = ? where oopkfg = ? and omrkfg = '' and omkdfg = ''"

                Dim param1 As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.Input
                param1.Value = Me.Tekst

                Dim param3 As New iDB2Parameter("tid", iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.Input
                param3.Value = Me.Tid

                Dim param6 As New iDB2Parameter("timepris", iDB2DbType.iDB2Char)
                param6.Direction = ParameterDirection.Input
                param6.Value = Me.Timepris

                Dim param7 As New iDB2Parameter("fastpris", iDB2DbType.iDB2Char)
                param7.Direction = ParameterDirection.Input
                param7.Value = Me.Fastpris

                Dim param8 As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                param8.Direction = ParameterDirection.Input
                param8.Value = Me.Salgskanal

                Dim param12 As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                param12.Direction = ParameterDirection.Input
                param12.Value = Me.Operasjonskode

                Dim param17 As New iDB2Parameter("mva", iDB2DbType.iDB2Char)
                param17.Direction = ParameterDirection.Input
                param17.Value = Me.MVA


                ' param12 is added last because its marker belongs to the where clause, after the
                ' six set values.
                With cm.Parameters
                    .Add(param1)
                    .Add(param3)
                    .Add(param6)
                    .Add(param7)
                    .Add(param8)
                    .Add(param17)
                    .Add(param12)
                End With

            Else
                ' Only seven columns are bound; the rest get fixed blanks or zeros. okodfg is
                ' inserted blank, so a later Lagre for the same code finds this row and takes the
                ' update path. Example: the first call for code "X1" inserts the row, and the
                ' second call updates it.
                sql = "insert into " & mygopr & " (okodfg,omrkfg,oopkfg,omkdfg,okfkfg,osknfg,otidfg,otxtfg,ovkdfg,omtkfg,ockdfg,oid1fg,osorfg,ortdfg,ofprfg,otprfg,ottkfg,oid2fg,osnwfg,okatfg) values ('','',?,'',0,?,?,?,0,0,'',?,'',0,?,?,'','',0,'')"

                Dim param2 As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.Input
                param2.Value = Me.Operasjonskode

                Dim param4 As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.Input
                param4.Value = Me.Tekst

                Dim param5 As New iDB2Parameter("tid", iDB2DbType.iDB2Char)
                param5.Direction = ParameterDirection.Input
                param5.Value = Me.Tid

                Dim param10 As New iDB2Parameter("timepris", iDB2DbType.iDB2Char)
                param10.Direction = ParameterDirection.Input
                param10.Value = Me.Timepris

                Dim param11 As New iDB2Parameter("fastpris", iDB2DbType.iDB2Char)
                param11.Direction = ParameterDirection.Input
                param11.Value = Me.Fastpris

                Dim param13 As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                param13.Direction = ParameterDirection.Input
                param13.Value = Me.Salgskanal

                Dim param9 As New iDB2Parameter("mva", iDB2DbType.iDB2Char)
                param9.Direction = ParameterDirection.Input
                param9.Value = Me.MVA
                ' The order matches the markers in the values list: oopkfg, osknfg, otidfg,
                ' otxtfg, oid1fg, ofprfg, otprfg. That is why the sales channel comes second and
                ' the time comes before the text.
                cm.Parameters.Add(param2)
                cm.Parameters.Add(param13)
                cm.Parameters.Add(param5)
                cm.Parameters.Add(param4)
                cm.Parameters.Add(param9)
                cm.Parameters.Add(param11)
                cm.Parameters.Add(param10)
            End If

            ' CommandText is set again because the command still holds the select text from the
            ' lookup.
            cm.CommandText = sql
            cm.Prepare()
            cm.ExecuteNonQuery()
            result = "1"
        End Using

        Return result

    End Function

End Class
