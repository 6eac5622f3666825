' Shared helpers that read and change settings on an IBM i database through the connection held by
' the caller's Server object. Some methods query tables directly in the libraries named by
' SystemSettings. Others call the stored procedures ixneRa.dbp2171r or ixneRa.dbp221r and read
' values written back into their InputOutput parameters. Each method builds its own command,
' attaches server.Connection and disposes the command when done; none opens or closes the
' connection, so the caller must hand over an open one. Where one command runs two statements, the
' first reader is closed, or the parameters cleared, before the second runs.
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries
Partial Public Class Biladministrasjon
    Partial Public Class Admin
        ''' <summary>
        ''' Two-step lookup. First it finds the group whose year range aarfra..aartil contains
        ''' regaar in OMREGGRP. The group then picks one of the rate columns avg, avg2 … avg5 in
        ''' OMREGSATS, read from the row whose betfra..bettil range contains vekt and whose
        ''' omregtype is 'b'. Example: regaar 2005 maps to group "3", so the avg3 value of the row
        ''' covering vekt is returned. The result is 0 when no group row is found, when the group is
        ''' not "1" to "5", or when no rate row matches.
        ''' </summary>
        Public Shared Function HentOmregAvg(ByVal regaar As Integer, ByVal vekt As Integer, ByVal server As Server) As Integer
            ' Stays 0 whenever either lookup finds nothing, so callers cannot tell "no rate" from
            ' a stored rate of zero.
            Dim OmregAvg As Integer = 0
            Dim dbLib As String = SystemSettings.Sql_Dagv_Lib
            Using cmd As New iDB2.iDB2Command
                ' regaar and vekt are Integers, so they are concatenated as bare numbers without
                ' quotes.
                Dim sql As String = "select * from " & dbLib & ".OMREGGRP where aarfra <= " & regaar & " and aartil >= " & regaar
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                Dim reader As iDB2.iDB2DataReader
                Dim grp As String = ""
                reader = cmd.ExecuteReader
                ' Only the first row is used; if several year ranges overlap, the row that wins
                ' depends on the order the database returns.
                If reader.Read Then grp = CStr(reader("grp"))
                ' The reader is closed here because the same command object runs the rate query
                ' below.
                reader.Close()
                reader = Nothing

                Dim omreg As String = ""
                ' The branches differ only in the source column. Aliasing it to avg lets the
                ' single read after the query use one column name.
                Select Case grp
                    Case "1" : omreg = "select avg avg from " & dbLib & ".OMREGSATS where betfra <= " & vekt & " and bettil >= " & vekt & " and omregtype='b'"
                    Case "2" : omreg = "select avg2 avg from " & dbLib & ".OMREGSATS where betfra <= " & vekt & " and bettil >= " & vekt & " and omregtype='b'"
                    Case "3" : omreg = "select avg3 avg from " & dbLib & ".OMREGSATS where betfra <= " & vekt & " and bettil >= " & vekt & " and omregtype='b'"
                    Case "4" : omreg = "select avg4 avg from " & dbLib & ".OMREGSATS where betfra <= " & vekt & " and bettil >= " & vekt & " and omregtype='b'"
                    Case "5" : omreg = "select avg5 avg from " & dbLib & ".OMREGSATS where betfra <= " & vekt & " and bettil >= " & vekt & " and omregtype='b'"
                End Select

                ' An empty omreg means the group matched no Case, so the second query is skipped
                ' and 0 is returned.
                If omreg <> "" Then
                    cmd.CommandText = omreg
                    reader = cmd.ExecuteReader
                    ' CInt rounds a fractional value to the nearest integer, with halves going to
                    ' the even neighbour: 12.5 becomes 12 and 13.5 becomes 14.
                    If reader.Read Then OmregAvg = CInt(reader("avg"))
                    reader.Close()
                    reader = Nothing
                End If
            End Using
            Return OmregAvg
        End Function
        ''' <summary>
        ''' Reads every BILHKNAVN row in the write library whose hknavn is not blank and returns one
        ''' TrKode per row. There is no ORDER BY, so the order is the database's. The list is empty
        ''' when nothing matches.
        ''' </summary>
        Public Shared Function HentTrKodeNavnList(ByVal server As Server) As List(Of TrKode)

            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKNAVN"
            Dim kodeList As New List(Of TrKode)
            Dim tr As TrKode = Nothing
            Using cmd As New iDB2.iDB2Command
                ' trim(hknavn) <> '' drops codes whose name is empty or only spaces.
                Dim sql As String = "select * from " & dbLib & " where trim(hknavn) <> ''"
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                Dim reader As iDB2.iDB2DataReader

                reader = cmd.ExecuteReader
                While reader.Read
                    ' A new TrKode is created for each row, so each list entry is a separate
                    ' object even though one variable is reused.
                    tr = New TrKode
                    tr.Kode = reader("hkkode").ToString
                    tr.Navn = reader("hknavn").ToString
                    kodeList.Add(tr)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return kodeList
        End Function
        ''' <summary>
        ''' Returns hknavn for the given hkkode from the first matching row, or "" when there is no
        ''' match.
        ''' </summary>
        Public Shared Function HentTrKodeNavn(ByVal kode As String, ByVal server As Server) As String

            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKNAVN"
            Dim navn As String = ""
            Using cmd As New iDB2.iDB2Command
                Dim sql As String = "select * from " & dbLib & " where hkkode=?"
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                ' iDB2 binds parameters by position against the ? markers, so the name given here
                ' does not tie it to the marker.
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2VarChar)
                ' A Nothing code is sent as an empty string rather than as a database null.
                p_kode.Value = If(kode, "")
                cmd.Parameters.Add(p_kode)
                Dim reader As iDB2.iDB2DataReader

                reader = cmd.ExecuteReader
                If reader.Read Then
                    navn = reader("hknavn").ToString
                End If
                reader.Close()
                reader = Nothing
            End Using
            Return navn
        End Function
        ''' <summary>
        ''' Writes a name for a code as an upsert: a select checks whether the hkkode row exists,
        ''' then an update or an insert is run on the same command.
        ''' </summary>
        Public Shared Sub OppdaterTrKodeNavn(ByVal kode As String, ByVal navn As String, ByVal server As Server)
            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKNAVN"
            Using cmd As New iDB2.iDB2Command
                Dim eksisterer As Boolean = False

                'Sjekk om record eksisterer
                Dim sql As String = "select * from " & dbLib & " where hkkode=?"
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2VarChar)
                p_kode.Value = If(kode, "")
                ' p_navn is built up front but only bound after the existence check, which needs
                ' the code alone.
                Dim p_navn As New iDB2.iDB2Parameter("navn", iDB2.iDB2DbType.iDB2VarChar)
                p_navn.Value = If(navn, "")
                cmd.Parameters.Add(p_kode)
                Dim reader As iDB2.iDB2DataReader
                reader = cmd.ExecuteReader
                ' A single row is enough to mark the code as existing.
                If reader.Read Then
                    eksisterer = True
                End If
                reader.Close()
                reader = Nothing

                ' Parameters are cleared because both following statements need their own
                ' positional order.
                cmd.Parameters.Clear()
                ' The update takes navn first and kode second, while the insert takes kode first.
                ' Swapping either Add order would write the name into the key column or the
                ' reverse.
                If eksisterer = True Then
                    sql = "update " & dbLib & " set hknavn=? where hkkode=?"
                    cmd.Parameters.Add(p_navn)
                    cmd.Parameters.Add(p_kode)
                Else
                    sql = "insert into " & dbLib & " (hkkode,hknavn) values (?,?)"
                    cmd.Parameters.Add(p_kode)
                    cmd.Parameters.Add(p_navn)
                End If
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Calls dbp2171r with rapportkode "DBP650", kolonne "4", the given koder as historikkkode,
        ''' belopbeh, and returkode "21". It returns the procedure's returkode, trimmed.
        ''' HentPaakostSettingRapport calls the same procedure with the same rapportkode and kolonne
        ''' but returkode "01", and reads historikkkode and belopbeh back.
        ''' </summary>
        Public Shared Function OppdaterPaakostSetting(ByVal koder As String, ByVal belopbeh As String, ByVal server As Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' dbp2171r - Modul 2, store endringer, rapportkode, kolonne, prosentsats, histkode, belopbeh, returkode
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                ' Every parameter is InputOutput so that the procedure can write values back into
                ' any of them.
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "DBP650"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                p_kolonne.Value = "4"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                ' HentPaakostSettingRapport reads this parameter back as consecutive two-character
                ' codes, pairing each with one belopbeh character.
                p_histotikkkode.Value = koder

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = belopbeh

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "21"

                ' The Add order must match the procedure's six ? positions; the names are not used
                ' for binding.
                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                ' Unlike the BILINF methods further down, this method returns returkode rather
                ' than historikkkode.
                retval = p_returkode.Value.ToString.Trim
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Sets PKSNUFT for the BILHKPK row keyed by PKHKKODE. A code with no row updates nothing,
        ''' and the affected-row count is not returned.
        ''' </summary>
        Public Shared Sub EndrePaakostSetting(ByVal kode As String, ByVal belbeh As String, ByVal server As Server)
            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKPK"
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "update " & dbLib & " set PKSNUFT=? where PKHKKODE=?"
                Dim p_belbeh As New iDB2.iDB2Parameter("belbeh", iDB2.iDB2DbType.iDB2VarChar)
                p_belbeh.Value = If(belbeh, "")
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2VarChar)
                p_kode.Value = If(kode, "")
                ' Parameters are added as belbeh then kode to match "set PKSNUFT=? where
                ' PKHKKODE=?".
                cmd.Parameters.Add(p_belbeh)
                cmd.Parameters.Add(p_kode)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Deletes every BILHKPK row whose PKHKKODE equals the code. Nothing for the code is simply
        ''' a no-op.
        ''' </summary>
        Public Shared Sub SlettPaakostSetting(ByVal kode As String, ByVal server As Server)
            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKPK"
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "delete from " & dbLib & " where PKHKKODE=?"
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2VarChar)
                p_kode.Value = If(kode, "")
                cmd.Parameters.Add(p_kode)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Inserts a BILHKPK row. The Add order kode then belbeh follows the column list
        ''' (PKHKKODE,PKSNUFT).
        ''' </summary>
        Public Shared Sub LeggTilPaakostSetting(ByVal kode As String, ByVal belbeh As String, ByVal server As Server)
            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKPK"
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "insert into " & dbLib & "(PKHKKODE,PKSNUFT) values (?,?)"
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2VarChar)
                p_kode.Value = If(kode, "")
                Dim p_belbeh As New iDB2.iDB2Parameter("belbeh", iDB2.iDB2DbType.iDB2VarChar)
                p_belbeh.Value = If(belbeh, "")
                cmd.Parameters.Add(p_kode)
                cmd.Parameters.Add(p_belbeh)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Reads all BILHKPK rows into PaaKostSetting objects in database order. A PKSNUFT of "N"
        ''' is reported as an empty Belopbehandling.
        ''' </summary>
        Public Shared Function HentPaakostSetting(ByVal server As Server) As List(Of PaaKostSetting)
            Dim dbLib As String = SystemSettings.Sql_Write_Lib & ".BILHKPK"
            Dim setup As New List(Of PaaKostSetting)
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "select * from " & dbLib
                Dim reader As iDB2.iDB2DataReader
                reader = cmd.ExecuteReader
                While reader.Read
                    Dim pk As New PaaKostSetting
                    ' Trimming applies only to the comparison. " N" becomes "", while any other
                    ' value is kept untrimmed, and Kode is never trimmed.
                    If reader("pksnuft").ToString.Trim = "N" Then
                        pk.Belopbehandling = ""
                    Else
                        pk.Belopbehandling = reader("pksnuft").ToString
                    End If
                    pk.Kode = reader("pkhkkode").ToString
                    setup.Add(pk)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return setup
        End Function
        ''' <summary>
        ''' Calls dbp221r with a registration number and a code. The code is "06" when regnr is
        ''' empty and "21" otherwise. Values written back by the procedure are not read.
        ''' </summary>
        Public Shared Sub OppdaterBillagerregisterRutine(ByVal server As Server, Optional ByVal regnr As String = "")
            Using cmd As New iDB2.iDB2Command
                cmd.CommandText = "call ixneRa.dbp221r(?,?)"
                cmd.Connection = server.Connection

                Dim returkode As String = "21"
                ' In Visual Basic a Nothing string compares equal to "", so passing Nothing also
                ' selects "06".
                If regnr = "" Then returkode = "06"

                Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                p_regnr.Direction = ParameterDirection.InputOutput
                p_regnr.Value = regnr
                Dim p_kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
                p_kode.Direction = ParameterDirection.InputOutput
                p_kode.Value = returkode
                With cmd.Parameters
                    .Add(p_regnr)
                    .Add(p_kode)
                End With
                cmd.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>
        ''' Calls dbp2171r for rapportkode "BILINF", kolonne "1", sending kode in historikkkode with
        ''' returkode "21". It returns historikkkode as the procedure leaves it, without trimming.
        ''' </summary>
        Public Shared Function OppdaterBilinnprisSettingRapport(ByVal kode As String, ByVal server As Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' dbp2171r - Modul 2, store endringer, rapportkode, kolonne, prosentsats, histkode, belopbeh, returkode
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "BILINF"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                ' Kolonne "1" separates this pair of methods from the Engangsavgift pair, which
                ' sends "2" with the same rapportkode.
                p_kolonne.Value = "1"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                p_histotikkkode.Value = kode

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = ""

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "21"

                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                ' Only historikkkode is read back; returkode is ignored here.
                retval = p_histotikkkode.Value.ToString
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Same call as OppdaterBilinnprisSettingRapport but with an empty historikkkode and
        ''' returkode "01". It returns whatever the procedure writes into historikkkode.
        ''' </summary>
        Public Shared Function HentBilinnprisSettingRapport(ByVal server As Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' dbp2171r - Modul 2, store endringer, rapportkode, kolonne, prosentsats, histkode, belopbeh, returkode
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "BILINF"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                p_kolonne.Value = "1"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                p_histotikkkode.Value = ""

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = ""

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "01"

                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                retval = p_histotikkkode.Value.ToString
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Same as OppdaterBilinnprisSettingRapport except kolonne is "2". It returns historikkkode
        ''' after the call.
        ''' </summary>
        Public Shared Function OppdaterEngangsavgiftSettingRapport(ByVal kode As String, ByVal server As Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' dbp2171r - Modul 2, store endringer, rapportkode, kolonne, prosentsats, histkode, belopbeh, returkode
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "BILINF"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                p_kolonne.Value = "2"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                p_histotikkkode.Value = kode

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = ""

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "21"

                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                retval = p_histotikkkode.Value.ToString
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Reading counterpart of OppdaterEngangsavgiftSettingRapport: kolonne "2", empty
        ''' historikkkode and returkode "01". It returns historikkkode.
        ''' </summary>
        Public Shared Function HentEngangsavgiftSettingRapport(ByVal server As Server) As String
            Dim retval As String = ""
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' dbp2171r - Modul 2, store endringer, rapportkode, kolonne, prosentsats, histkode, belopbeh, returkode
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "BILINF"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                p_kolonne.Value = "2"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                p_histotikkkode.Value = ""

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = ""

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "01"

                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                retval = p_histotikkkode.Value.ToString
            End Using
            Return retval
        End Function
        ''' <summary>
        ''' Calls dbp2171r with rapportkode "DBP650", kolonne "4" and returkode "01", then splits
        ''' the returned historikkkode and belopbeh strings into PaaKostSetting entries. Each two
        ''' characters of historikkkode form one code, and the character at the matching position in
        ''' belopbeh is its Belopbehandling.
        ''' </summary>
        Public Shared Function HentPaakostSettingRapport(ByVal server As Server) As List(Of PaaKostSetting)
            Dim setup As New List(Of PaaKostSetting)
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dbp2171r(?,?,?,?,?,?)"

                Dim p_rapportkode As New iDB2.iDB2Parameter("rapportkode", iDB2.iDB2DbType.iDB2Char)
                p_rapportkode.Direction = ParameterDirection.InputOutput
                p_rapportkode.Value = "DBP650"

                Dim p_kolonne As New iDB2.iDB2Parameter("kolonne", iDB2.iDB2DbType.iDB2Char)
                p_kolonne.Direction = ParameterDirection.InputOutput
                p_kolonne.Value = "4"

                Dim p_prosentsats As New iDB2.iDB2Parameter("prosentsats", iDB2.iDB2DbType.iDB2Char)
                p_prosentsats.Direction = ParameterDirection.InputOutput
                p_prosentsats.Value = ""

                Dim p_histotikkkode As New iDB2.iDB2Parameter("historikkkode", iDB2.iDB2DbType.iDB2Char)
                p_histotikkkode.Direction = ParameterDirection.InputOutput
                p_histotikkkode.Value = ""

                Dim p_belopbeh As New iDB2.iDB2Parameter("belopbeh", iDB2.iDB2DbType.iDB2Char)
                p_belopbeh.Direction = ParameterDirection.InputOutput
                p_belopbeh.Value = ""

                Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                p_returkode.Direction = ParameterDirection.InputOutput
                p_returkode.Value = "01"

                With cmd.Parameters
                    .Add(p_rapportkode)
                    .Add(p_kolonne)
                    .Add(p_prosentsats)
                    .Add(p_histotikkkode)
                    .Add(p_belopbeh)
                    .Add(p_returkode)
                End With

                cmd.ExecuteNonQuery()
                ' belopbeh must hold at least one character per two-character code, or Substring
                ' throws.
                Dim histkoder As String = p_histotikkkode.Value.ToString
                Dim belopbeh As String = p_belopbeh.Value.ToString

                Dim bpos As Integer = 0
                Dim hpos As Integer = 0
                Dim belh As String
                ' Example: histkoder "A1B2  " has length 6, so the loop runs 3 times. It produces
                ' "A1" with belopbeh(0), "B2" with belopbeh(1), and a blank code that is skipped.
                For i As Integer = 1 To histkoder.Length / 2
                    Dim histkode As String = histkoder.Substring(bpos, 2)
                    belh = belopbeh.Substring(hpos, 1)

                    Dim pk As New PaaKostSetting
                    pk.Belopbehandling = belh
                    pk.Kode = histkode
                    ' A blank code is skipped, but bpos and hpos still advance, which keeps later
                    ' codes aligned with their belopbeh characters.
                    If pk.Kode.Trim <> "" Then setup.Add(pk)
                    bpos = bpos + 2
                    hpos = hpos + 1
                Next
            End Using
            Return setup
        End Function
        ''' <summary>
        ''' Returns models from AUTMODREG in the Dagv library ordered by modtekst: all of them when
        ''' mrkid is empty, otherwise those whose MODMRK equals mrkid.
        ''' </summary>
        Public Shared Function HentModellListe(ByVal mrkid As String, ByVal server As Server) As List(Of BilModell)
            Dim modellListe As New List(Of BilModell)
            Dim [Lib] As String = SystemSettings.Sql_Dagv_Lib
            Dim reader As iDB2.iDB2DataReader
            Using cmd As New iDB2.iDB2Command
                cmd.Connection = server.Connection
                ' Nothing also compares equal to "" in Visual Basic, so it lists every model.
                If mrkid = "" Then
                    cmd.CommandText = "select * from " & [Lib] & ".AUTMODREG order by modtekst asc"
                Else
                    ' CStr(CInt(mrkid)) turns the text into a plain number before concatenation.
                    ' "007" becomes 7, and text that is not numeric throws before any query runs.
                    cmd.CommandText = "select * from " & [Lib] & ".AUTMODREG where MODMRK=" & CStr(CInt(mrkid)) & " order by modtekst asc"
                End If
                reader = cmd.ExecuteReader
                While reader.Read

                    Dim m As New BilModell
                    With m
                        .Bilkode = reader("MODNYBIL").ToString.Trim
                        .Biltype = reader("MODBTP").ToString.Trim
                        .Internkode = reader("MODKODE").ToString.Trim
                        ' Modellkode and ModTekst are upper-cased as well as trimmed; the other
                        ' text fields are only trimmed.
                        .Modellkode = reader("MODMKOD").ToString.ToUpper.Trim
                        ' ModId is converted with CInt, while MrkId is kept as trimmed text even
                        ' though it is filtered numerically above.
                        .ModId = CInt(reader("MODID"))
                        .ModTekst = reader("MODTEKST").ToString.ToUpper.Trim
                        .MrkId = reader("MODMRK").ToString.Trim
                    End With
                    modellListe.Add(m)

                End While
                reader.Close()
                reader = Nothing
            End Using
            Return modellListe
        End Function
    End Class
End Class
