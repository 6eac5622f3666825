' Reads and writes rows of the DSIO001 table through iDB2 commands on the connection that a Server
' object supplies, with one VenteOrdre per row, keyed by customer number plus sequence number.
' Opprett picks the next sequence for a customer, inserts the row with the current date and time,
' then reads it back into a new object. Venteordrelist joins the rows to RESK to add a customer
' name, and it filters them by status and age. Oppdater and Slett act on the row that matches the
' instance's Kundenr and SekvensKundenr, so those two values must come from a read or from
' Opprett. SettStatusBooket instead finds its rows by dagboknr.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
''' <summary>
''' Holds one DSIO001 row as strings. Kundenr together with SekvensKundenr identifies the row for
''' the instance methods, and only Venteordrelist fills Kundenavn.
''' </summary>
Public Class VenteOrdre
    Private _Kundenr As String
    Private _SekvensKundenr As String
    Private _Notat As String
    Private _Regnr As String
    Private _Dagboknr As String
    Private _Ordrenr As String
    Private _Status As String
    ''' <summary>
    ''' Filled from the reader when listing or after Opprett. The insert writes this value as a DB2
    ''' date built from a month/day/year string.
    ''' </summary>
    Private _OpprettetDato As String
    Private _OpprettetKlokken As String
    Private _Kundenavn As String
    Public Property Kundenr() As String
        Get
            Return _Kundenr
        End Get
        Set(ByVal value As String)
            _Kundenr = value
        End Set
    End Property
    Public Property SekvensKundenr() As String
        Get
            Return _SekvensKundenr
        End Get
        Set(ByVal value As String)
            _SekvensKundenr = value
        End Set
    End Property
    Public Property Notat() As String
        Get
            Return _Notat
        End Get
        Set(ByVal value As String)
            _Notat = value
        End Set
    End Property
    Public Property Regnr() As String
        Get
            Return _Regnr
        End Get
        Set(ByVal value As String)
            _Regnr = value
        End Set
    End Property
    Public Property Dagboknr() As String
        Get
            Return _Dagboknr
        End Get
        Set(ByVal value As String)
            _Dagboknr = value
        End Set
    End Property
    Public Property Ordrenr() As String
        Get
            Return _Ordrenr
        End Get
        Set(ByVal value As String)
            _Ordrenr = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property
    Public Property OpprettetDato() As String
        Get
            Return _OpprettetDato
        End Get
        Set(ByVal value As String)
            _OpprettetDato = value
        End Set
    End Property
    Public Property OpprettetKlokken() As String
        Get
            Return _OpprettetKlokken
        End Get
        Set(ByVal value As String)
            _OpprettetKlokken = value
        End Set
    End Property
    Public Property Kundenavn() As String
        Get
            Return _Kundenavn
        End Get
        Set(ByVal value As String)
            _Kundenavn = value
        End Set
    End Property
    ''' <summary>
    ''' Sets status 'B' on every row whose ODNRFS equals dagboknr, so several rows can change at
    ''' once, or none if nothing matches. It needs no instance, and VenteOrdre objects already
    ''' loaded keep their old Status.
    ''' </summary>
    Public Shared Sub SettStatusBooket(dagboknr As String, server As Server)
        Using objCmd As New iDB2Command
            objCmd.CommandText = "update " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 set " & _
                "OSTSFS = 'B' where ODNRFS = ?"
            Dim dagboknr_p As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagboknr_p.Direction = ParameterDirection.Input
            dagboknr_p.Value = dagboknr
            objCmd.Parameters.Add(dagboknr_p)
            objCmd.Connection = server.Connection
            objCmd.ExecuteNonQuery()
        End Using
    End Sub
    Public Shared Function Venteordrelist(server As Server) As List(Of VenteOrdre)
        Dim venteoversiktL As New List(Of VenteOrdre)
        Using objCmd As New iDB2Command

            ' Builds the cutoff as MM/DD/YYYY from the date 30 days back, padding each part
            ' separately. A month of 3 and a day of 7 become "03" and "07".
            Dim startDato As String = ""
            Dim start_maned As String = Date.Now.AddDays(-30).Month
            Dim start_dag As String = Date.Now.AddDays(-30).Day
            Dim start_ar As String = Date.Now.AddDays(-30).Year
            If start_maned.Length = 1 Then
                start_maned = "0" & start_maned
            End If
            If start_dag.Length = 1 Then
                start_dag = "0" & start_dag
            End If

            startDato = start_maned & "/" & start_dag & "/" & start_ar

            objCmd.Connection = server.Connection
            ' Selects rows whose status is neither 'U' nor 'B', plus 'B' rows whose OOD1FS
            ' compares greater than the cutoff string. The cutoff is spliced into the text, while
            ' the library names come from SystemSettings. The inner join drops any row that has no
            ' matching RESK customer, and results come ordered by creation date, then time.
            objCmd.CommandText = "select OKNRFS kundenr, OSEQFS sekvens, OTXTFS notat, OREGFS regnr, " & _
                "ODNRFS dagboknr, OON2FS ordrenr, OSTSFS status, OOD1FS opprettet_dato, OOK1FS opprettet_klokken, " & _
                "RNVNFR kundenavn" & _
                " from " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 inner join " & SystemSettings.LibPath & ".RESK"" on" & _
                " RKTOFR=OKNRFS" & _
                " where " & _
                "(OSTSFS <> 'U' and OSTSFS <> 'B') or (OSTSFS = 'B' and OOD1FS > '" & startDato & "')" & _
                " order by OOD1FS,OOK1FS"
            Dim dsR As iDB2DataReader = objCmd.ExecuteReader

            ' Each reader value is assigned straight to a String property, so whatever the column
            ' returns is converted to text.
            While dsR.Read
                Dim venteorde As New VenteOrdre
                venteorde.Kundenr = dsR("kundenr")
                venteorde.SekvensKundenr = dsR("sekvens")
                venteorde.Notat = dsR("notat")
                venteorde.Regnr = dsR("regnr")
                venteorde.Dagboknr = dsR("dagboknr")
                venteorde.Ordrenr = dsR("ordrenr")
                venteorde.Status = dsR("status")
                venteorde.OpprettetDato = dsR("opprettet_dato")
                venteorde.OpprettetKlokken = dsR("opprettet_klokken")
                venteorde.Kundenavn = dsR("kundenavn")
                venteoversiktL.Add(venteorde)
            End While
            dsR.Close()
            dsR = Nothing
        End Using
        ' Returns an empty list when no row passes the filter.
        Return venteoversiktL
    End Function
    ''' <summary>
    ''' Marks the row rather than deleting it: status 'U' hides the row from Venteordrelist, which
    ''' excludes 'U'. Kundenr and SekvensKundenr must match the stored row, or nothing is updated.
    ''' </summary>
    Sub Slett(server As Server)
        Using objCmd As New iDB2Command
            objCmd.Connection = server.Connection

            objCmd.CommandText = "update " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 set OSTSFS='U'" & _
                " where OKNRFS=? and OSEQFS=?"
            Dim kundenr_p As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            kundenr_p.Direction = ParameterDirection.Input
            kundenr_p.Value = Kundenr
            Dim sekvens_p As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            sekvens_p.Direction = ParameterDirection.Input
            sekvens_p.Value = SekvensKundenr
            ' The parameters are positional, so they are added in the order of the ? markers:
            ' customer number first, then sequence.
            objCmd.Parameters.Add(kundenr_p)
            objCmd.Parameters.Add(sekvens_p)
            objCmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Writes each editable column back to the row keyed by the current Kundenr and SekvensKundenr.
    ''' Creation date and time are left untouched.
    ''' </summary>
    Sub Oppdater(server As Server)
        Using objCmd As New iDB2Command
            objCmd.Connection = server.Connection

            ' The key columns are set and matched with the same property values, so they stay
            ' unchanged. Changing Kundenr or SekvensKundenr before the call would target another
            ' row instead of moving this one.
            objCmd.CommandText = "update " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 set OKNRFS=?, OSEQFS=?, OTXTFS=?," & _
                " OREGFS=?, ODNRFS=?, OON2FS=?, OSTSFS=? where OKNRFS=? and OSEQFS=?"
            Dim kundenr_p As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            kundenr_p.Direction = ParameterDirection.Input
            kundenr_p.Value = Kundenr
            Dim sekvens_p As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            sekvens_p.Direction = ParameterDirection.Input
            sekvens_p.Value = SekvensKundenr
            Dim notat_p As New iDB2Parameter("notat", iDB2DbType.iDB2VarChar)
            notat_p.Direction = ParameterDirection.Input
            notat_p.Value = Notat
            Dim regnr_p As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
            regnr_p.Direction = ParameterDirection.Input
            regnr_p.Value = Regnr
            Dim dagboknr_p As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagboknr_p.Direction = ParameterDirection.Input
            dagboknr_p.Value = Dagboknr
            Dim ordrenr_p As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordrenr_p.Direction = ParameterDirection.Input
            ordrenr_p.Value = Ordrenr
            Dim status_p As New iDB2Parameter("status", iDB2DbType.iDB2VarChar)
            status_p.Direction = ParameterDirection.Input
            status_p.Value = Status
            Dim kundenr_w As New iDB2Parameter("kundenr_w", iDB2DbType.iDB2Char)
            kundenr_w.Direction = ParameterDirection.Input
            kundenr_w.Value = Kundenr
            Dim sekvens_w As New iDB2Parameter("sekvens_w", iDB2DbType.iDB2Char)
            sekvens_w.Direction = ParameterDirection.Input
            sekvens_w.Value = SekvensKundenr

            ' The add order must mirror the ? markers: the seven SET values first, then the two
            ' WHERE values.
            With objCmd.Parameters
                .Add(kundenr_p)
                .Add(sekvens_p)
                .Add(notat_p)
                .Add(regnr_p)
                .Add(dagboknr_p)
                .Add(ordrenr_p)
                .Add(status_p)
                .Add(kundenr_w)
                .Add(sekvens_w)
            End With
            objCmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Creates a row for kundenr with empty regnr and status and "0" for dagboknr and ordrenr by
    ''' default. It then returns an object read back from the database, so its fields hold the
    ''' stored values.
    ''' </summary>
    Public Shared Function Opprett(kundenr As String, notat As String, server As Server, _
                            Optional regnr As String = "", _
                            Optional dagboknr As String = "0", _
                            Optional ordrenr As String = "0", _
                            Optional status As String = "") As VenteOrdre

        Dim venteorde As New VenteOrdre
        Using objCmd As New iDB2Command
            Dim sekvens_t As Integer

            ' Henter høyeste sekvens for aktuell forsikringsselskap(kundenr)
            objCmd.CommandText = "select OSEQFS sekvens from " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 where " & _
                "OKNRFS = ? order by OSEQFS asc"
            Dim sok_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            sok_kundenr.Direction = ParameterDirection.Input
            sok_kundenr.Value = kundenr
            objCmd.Parameters.Add(sok_kundenr)
            objCmd.Connection = server.Connection
            Dim tmp_ds As iDB2DataReader = objCmd.ExecuteReader
            ' Starts at 1 for a customer with no rows. Otherwise the ascending loop keeps
            ' overwriting, so the last and highest sequence plus one wins; for example, existing
            ' 1, 2 and 5 give 6. CInt throws if a stored sequence is not numeric.
            sekvens_t = 1
            While tmp_ds.Read
                sekvens_t = CInt(tmp_ds("sekvens")) + 1
            End While
            tmp_ds.Close()
            tmp_ds = Nothing
            ' The same command object is reused for the insert, so the search parameter must be
            ' removed first or the parameter count would not match the markers.
            objCmd.Parameters.Clear()

            Dim objcmd_T As String = "insert into " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 " & _
                "(OKNRFS,OSEQFS,OTXTFS,OREGFS,ODNRFS,OON2FS,OSTSFS,OOD1FS,OOK1FS) VALUES (?,?,?,?,?,?,?,?,?)"

            Dim objCmd_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            objCmd_kundenr.Direction = ParameterDirection.Input
            objCmd_kundenr.Value = kundenr
            Dim objCmd_sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            objCmd_sekvens.Direction = ParameterDirection.Input
            objCmd_sekvens.Value = sekvens_t
            Dim objCmd_notat As New iDB2Parameter("notat", iDB2DbType.iDB2VarChar)
            objCmd_notat.Direction = ParameterDirection.Input
            objCmd_notat.Value = notat
            Dim objCmd_regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
            objCmd_regnr.Direction = ParameterDirection.Input
            objCmd_regnr.Value = regnr
            Dim objCmd_dagboknr As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            objCmd_dagboknr.Direction = ParameterDirection.Input
            objCmd_dagboknr.Value = dagboknr
            Dim objCmd_ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            objCmd_ordrenr.Direction = ParameterDirection.Input
            objCmd_ordrenr.Value = ordrenr
            Dim objCmd_status As New iDB2Parameter("status", iDB2DbType.iDB2VarChar)
            objCmd_status.Direction = ParameterDirection.Input
            objCmd_status.Value = status

            ' Bygge opprettet dato streng
            Dim opprettetDato As String = ""
            Dim maned As String = Date.Now.Month
            Dim dag As String = Date.Now.Day
            Dim ar As String = Date.Now.Year

            If maned.Length = 1 Then
                maned = "0" & maned
            End If
            If dag.Length = 1 Then
                dag = "0" & dag
            End If
            ' The creation date is formatted as MM/DD/YYYY, with single-digit month and day
            ' padded, and bound as a DB2 date parameter.
            opprettetDato = maned & "/" & dag & "/" & ar

            Dim objCmd_opprettetDato As iDB2Parameter = New iDB2Parameter("opprettet_dato", iDB2DbType.iDB2Date)
            objCmd_opprettetDato.Direction = ParameterDirection.Input
            objCmd_opprettetDato.Value = opprettetDato

            ' Bygge opprettet klokken streng
            Dim opprettetTime As String = ""
            Dim time As String = Date.Now.Hour
            Dim minute As String = Date.Now.Minute
            Dim sekund As String = Date.Now.Second
            If time.Length = 1 Then
                time = "0" & time
            End If
            If minute.Length = 1 Then
                minute = "0" & minute
            End If
            If sekund.Length = 1 Then
                sekund = "0" & sekund
            End If
            ' Hour runs from 0 to 23, so 9:05:03 becomes "09:05:03", which is bound as a DB2 time.
            opprettetTime = time & ":" & minute & ":" & sekund

            Dim objCmd_opprettetKlokken As iDB2Parameter = New iDB2Parameter("opprettet_klokken", iDB2DbType.iDB2Time)
            objCmd_opprettetKlokken.Direction = ParameterDirection.Input
            objCmd_opprettetKlokken.Value = opprettetTime

            ' The order matches the nine columns listed in the insert, ending with creation date
            ' and then time.
            With objCmd.Parameters
                .Add(objCmd_kundenr)
                .Add(objCmd_sekvens)
                .Add(objCmd_notat)
                .Add(objCmd_regnr)
                .Add(objCmd_dagboknr)
                .Add(objCmd_ordrenr)
                .Add(objCmd_status)
                .Add(objCmd_opprettetDato)
                .Add(objCmd_opprettetKlokken)
            End With

            objCmd.CommandText = objcmd_T
            objCmd.ExecuteNonQuery()

            'Henter alle felter med kundenr og sekvens som ble satt.
            objCmd.CommandText = "select oknrfs kundenr, oseqfs sekvens, otxtfs notat, oregfs regnr, odnrfs " & _
                "dagboknr, oon2fs ordrenr, ostsfs status, ood1fs opprettet_dato, ook1fs opprettet_klokken " & _
                "from " & SystemSettings.Sql_Dagv_Lib & ".DSIO001 where oknrfs = ? " & _
                "and oseqfs = ?"
            ' The kundenr and sequence parameter objects from the insert are reused, so the
            ' read-back matches exactly the key just written.
            With objCmd.Parameters
                .Clear()
                .Add(objCmd_kundenr)
                .Add(objCmd_sekvens)
            End With
            Dim ds As iDB2DataReader = objCmd.ExecuteReader
            ' If the read-back finds nothing, the returned object keeps every field Nothing.
            ' Kundenavn is never set here because this select has no join.
            If ds.Read Then
                With venteorde
                    .Kundenr = ds("kundenr")
                    .SekvensKundenr = ds("sekvens")
                    .Notat = ds("notat")
                    .Regnr = ds("regnr")
                    .Dagboknr = ds("dagboknr")
                    .Ordrenr = ds("ordrenr")
                    .Status = ds("status")
                    .OpprettetDato = ds("opprettet_dato")
                    .OpprettetKlokken = ds("opprettet_klokken")
                End With
            End If
            ds.Close()
            ds = Nothing
        End Using
        Return venteorde
    End Function
End Class
End Namespace
