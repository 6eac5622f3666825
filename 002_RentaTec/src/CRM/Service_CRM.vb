' Wraps calls to stored procedures on an IBM i DB2 server: it refreshes service customer data,
' reads service candidates into Service_Regnr records, reads and sets a period, reads or stores
' the selection filters held in ServiceInnkallingsValg, starts list generation and checks a
' completion status. Every method borrows the connection of the passed Server and disposes only
' its own command, so the caller must supply an open connection and keeps owning it. The
' procedures take InputOutput character parameters, where a code value selects the action and
' results are written back into the same parameters, which the methods read after execution.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Namespace CRM
''' <summary>
''' Has no fields, so one instance can serve any Server; each call builds and disposes its own
''' iDB2Command.
''' </summary>
Public Class Service_CRM

    ''' <summary>
    ''' Runs the procedure with a single InputOutput code set to "06" and ignores whatever the
    ''' procedure writes back into it; problems surface only as exceptions from ExecuteNonQuery.
    ''' </summary>
    Public Sub UpdateServiceCustomers(server As Server)
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp262r(?)"
            ' The connection is neither opened nor closed here; ExecuteNonQuery needs it already
            ' open, and disposing the command at End Using leaves it open.
            cmd.Connection() = server.Connection
            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            kode.Value = "06"
            cmd.Parameters.Add(kode)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Sends aarsak as the procedure's code and maps each row of the returned result set to a
    ''' Service_Regnr by column position. The column order is therefore a contract: adding or
    ''' reordering a column in the procedure shifts every later field.
    ''' </summary>
    Public Function GetServiceList(aarsak As String, server As Server) As List(Of Service_Regnr)
        Dim list As New List(Of Service_Regnr)
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp057r(?)"
            cmd.Connection() = server.Connection
            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            kode.Value = aarsak
            cmd.Parameters.Add(kode)
            ' The reader is closed in Finally rather than by Using. If mapping a row throws, the
            ' exception propagates and the partly filled list is lost.
            Dim rdr As iDB2DataReader = cmd.ExecuteReader()
            Try
                While rdr.Read
                    Dim cust As New Service_Regnr
                    With cust
                        ' Every column is read as text through ToString and then trimmed. A DBNull
                        ' column becomes an empty string, so no field is ever Nothing.
                        .Regnr = (rdr(0)).ToString.Trim()
                        .Kundenr = (rdr(1)).ToString.Trim()
                        .BeregnetService = (rdr(2)).ToString.Trim()
                        .BeregnetNesteServiceDato = (rdr(3)).ToString.Trim()
                        .SisteVerkstedbesokKmstand = (rdr(4)).ToString.Trim()
                        .SisteVerkstedbesokDato = (rdr(5)).ToString.Trim()
                        .Aarsakskode = (rdr(6)).ToString.Trim()
                        .Serviceavtalekode = (rdr(7)).ToString.Trim()
                        .Serviceavtaledato = (rdr(8)).ToString.Trim()
                        .Leasingkode = (rdr(9)).ToString.Trim()
                        .Biltype = (rdr(10)).ToString.Trim()
                        .Bilkode = (rdr(11)).ToString.Trim()
                        .Navn = (rdr(12)).ToString.Trim()
                        .Adresse1 = (rdr(13)).ToString.Trim()
                        .Adresse2 = (rdr(14)).ToString.Trim()
                        .Postadresse = (rdr(15)).ToString.Trim()
                        .Mobilnr = (rdr(16)).ToString.Trim()
                        .Merke = (rdr(17)).ToString.Trim()
                        .Modellkode = (rdr(18)).ToString.Trim()
                        .Modellbetegnelse = (rdr(19)).ToString.Trim()
                        .Fregdato = (rdr(20)).ToString.Trim()
                        .Aarsmodell = (rdr(21)).ToString.Trim()
                        .BeregnetServiceTekst = (rdr(22)).ToString.Trim()
                        .BeregnetKmStand() = (rdr(23)).ToString.Trim()
                        ' Derives the registration year from the trimmed date text. For example,
                        ' "15032018" gives "2018" and then 2018, while an empty or wrong-length
                        ' date gives 0. Non-digit characters in those four positions make CInt
                        ' throw and abort the whole list.
                        .FregDatoAar = CInt(fraar(.Fregdato))
                        ' Compares version strings as text, which orders correctly only while both
                        ' sides are five zero-padded digits; for example, "01960" passes and
                        ' "01940" does not. When the check fails, Postnr, Poststed and Land keep
                        ' their defaults.
                        If SystemSettings.i5_wg_version >= "01950" Then
                            .Postnr = (rdr(24)).ToString.Trim()
                            .Poststed = (rdr(15)).ToString.Trim()
                            .Land = (rdr(25)).ToString.Trim()
                        End If
                        ' Columns 26 and 27 are read whatever the version, so the result set must
                        ' always contain at least 28 columns.
                        .Samtykke = (rdr(26)).ToString.Trim()
                        .Reservasjonskode = (rdr(27)).ToString.Trim()

                    End With
                    list.Add(cust)
                End While
            Finally
                rdr.Close()
                rdr = Nothing
            End Try
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Returns the last four characters of an eight-character date, taken as the year. Any other
    ''' length yields "0", so CInt in GetServiceList still gets a number.
    ''' </summary>
    Private Function fraar(dstr As String) As String
        Dim aar As String = ""
        ' Trim would throw on Nothing; GetServiceList only passes strings it has already produced
        ' with ToString.Trim.
        dstr = dstr.Trim
        If dstr.Length = 8 Then
            aar = dstr.Substring(4, 4)
        End If
        If aar = "" Then
            aar = "0"
        End If
        Return aar

    End Function

    ''' <summary>
    ''' Calls the same procedure twice on one command, first with return code "01" and then with
    ''' "06". The six other parameters start empty and, being InputOutput, carry whatever the first
    ''' call wrote into the second call. Only the return code after the second call is returned,
    ''' trimmed.
    ''' </summary>
    Public Function GenererListe(server As Server) As String
        Dim retur As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp304r(?,?,?,?,?,?,?)"
                Dim skjerm_id As New iDB2Parameter("skjerm_id", iDB2DbType.iDB2Char)
                skjerm_id.Direction = ParameterDirection.InputOutput
                skjerm_id.Value = ""
                Dim utskriftskode As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2Char)
                utskriftskode.Direction = ParameterDirection.InputOutput
                utskriftskode.Value = ""
                Dim epost As New iDB2Parameter("epost", iDB2DbType.iDB2Char)
                epost.Direction = ParameterDirection.InputOutput
                epost.Value = ""
                Dim epostAdresse As New iDB2Parameter("epostAdresse", iDB2DbType.iDB2Char)
                epostAdresse.Direction = ParameterDirection.InputOutput
                epostAdresse.Value = ""
                Dim formular_liste As New iDB2Parameter("formular_liste", iDB2DbType.iDB2Char)
                formular_liste.Direction = ParameterDirection.InputOutput
                formular_liste.Value = ""
                Dim skriver_Id As New iDB2Parameter("skriver_Id", iDB2DbType.iDB2Char)
                skriver_Id.Direction = ParameterDirection.InputOutput
                skriver_Id.Value = ""
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "01"
                With .Parameters
                    .Add(skjerm_id)
                    .Add(utskriftskode)
                    .Add(epost)
                    .Add(epostAdresse)
                    .Add(formular_liste)
                    .Add(skriver_Id)
                    .Add(returkode)
                End With
                ' The first execution runs with code "01"; its written-back values stay in the
                ' parameter objects.
                cmd.ExecuteNonQuery()
                ' Changing only the value reuses the bound parameter list, so no parameters are
                ' rebuilt for the second execution.
                returkode.Value = "06"
                cmd.ExecuteNonQuery()
                retur = returkode.Value.ToString.Trim
            End With
        End Using
        Return retur
    End Function

    ''' <summary>
    ''' Reads the period by passing empty from and to values with code "01", then copies the trimmed
    ''' values the procedure writes back into a new InnmeldtPeriode. The code left in
    ''' Behandlingskode is not checked, so if nothing is written back the result holds two empty
    ''' strings.
    ''' </summary>
    Public Function HentInnmeldtPeriode(server As Server) As InnmeldtPeriode
        Dim periode As New InnmeldtPeriode
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp327r(?,?,?)"
            cmd.Connection() = server.Connection
            Dim FraMndAar As New iDB2Parameter("FraMndAar", iDB2DbType.iDB2Char)
            FraMndAar.Direction = ParameterDirection.InputOutput
            FraMndAar.Value = ""
            Dim TilMndAar As New iDB2Parameter("TilMndAar", iDB2DbType.iDB2Char)
            TilMndAar.Direction = ParameterDirection.InputOutput
            TilMndAar.Value = ""
            Dim Behandlingskode As New iDB2Parameter("Behandlingskode", iDB2DbType.iDB2Char)
            Behandlingskode.Direction = ParameterDirection.InputOutput
            Behandlingskode.Value = "01"

            With cmd.Parameters
                .Add(FraMndAar)
                .Add(TilMndAar)
                .Add(Behandlingskode)
            End With
            cmd.ExecuteNonQuery()
            With periode
                .Fra = (FraMndAar.Value).ToString.Trim
                .Til = (TilMndAar.Value).ToString.Trim
            End With
        End Using
        Return periode
    End Function

    ''' <summary>
    ''' Writes a period through the same procedure that HentInnmeldtPeriode reads, selecting the
    ''' write with code "21" instead of "01". Returns the trimmed code the procedure leaves in
    ''' Behandlingskode; this method treats no value as a failure, so the caller must interpret it.
    ''' </summary>
    Public Function SettPeriode(FraMndAar As String, TilMndAar As String, server As Server) As String
        Dim retur As String = ""
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp327r(?,?,?)"
            cmd.Connection() = server.Connection
            Dim dbFraMndAar As New iDB2Parameter("FraMndAar", iDB2DbType.iDB2Char)
            dbFraMndAar.Direction = ParameterDirection.InputOutput
            ' Values are sent as given; this method performs no format or range check on the
            ' month-year text.
            dbFraMndAar.Value = FraMndAar
            Dim dbTilMndAar As New iDB2Parameter("TilMndAar", iDB2DbType.iDB2Char)
            dbTilMndAar.Direction = ParameterDirection.InputOutput
            dbTilMndAar.Value = TilMndAar
            Dim dbBehandlingskode As New iDB2Parameter("Behandlingskode", iDB2DbType.iDB2Char)
            dbBehandlingskode.Direction = ParameterDirection.InputOutput
            dbBehandlingskode.Value = "21"
            With cmd.Parameters
                .Add(dbFraMndAar)
                .Add(dbTilMndAar)
                .Add(dbBehandlingskode)
            End With
            cmd.ExecuteNonQuery()
            retur = (dbBehandlingskode.Value).ToString.Trim

        End Using
        Return retur
    End Function

    ''' <summary>
    ''' Reads or stores the selection filters: Fetch sends code "01" and Update sends "21", the same
    ''' read and write codes the period procedure uses. Any other OppdateringsValg leaves the return
    ''' code parameter without a value. In every case all 22 fields of valg are sent, and afterwards
    ''' each field is overwritten with the trimmed value written back, so on Fetch the passed object
    ''' is filled in place. Returns the trimmed return code.
    ''' </summary>
    Public Function Innkallingsvalg(method As Iseries.Server.OppdateringsValg, ByRef valg As ServiceInnkallingsValg, server As Server) As String
        Dim retur As String = ""
        Using cmd As New iDB2Command
            ' There are 23 markers: the 22 filter fields followed by the return code. They are
            ' bound by position in the order of the Add calls below, not by parameter name.
            cmd.CommandText = "call ixneRa.dtp303r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            cmd.Connection() = server.Connection
            Dim bilmerke_fra As New iDB2Parameter("bilmerke_fra", iDB2DbType.iDB2Char)
            bilmerke_fra.Direction = ParameterDirection.InputOutput
            bilmerke_fra.Value = valg.MerkeFra
            Dim bilmerke_til As New iDB2Parameter("bilmerke_til", iDB2DbType.iDB2Char)
            bilmerke_til.Direction = ParameterDirection.InputOutput
            bilmerke_til.Value = valg.MerkeTil
            Dim bilmerke_01 As New iDB2Parameter("bilmerke_01", iDB2DbType.iDB2Char)
            bilmerke_01.Direction = ParameterDirection.InputOutput
            bilmerke_01.Value = valg.Merke_01
            Dim bilmerke_02 As New iDB2Parameter("bilmerke_02", iDB2DbType.iDB2Char)
            bilmerke_02.Direction = ParameterDirection.InputOutput
            bilmerke_02.Value = valg.Merke_02
            Dim bilmerke_03 As New iDB2Parameter("bilmerke_03", iDB2DbType.iDB2Char)
            bilmerke_03.Direction = ParameterDirection.InputOutput
            bilmerke_03.Value = valg.Merke_03
            Dim bilmerke_04 As New iDB2Parameter("bilmerke_04", iDB2DbType.iDB2Char)
            bilmerke_04.Direction = ParameterDirection.InputOutput
            bilmerke_04.Value = valg.Merke_04
            Dim bilmerke_05 As New iDB2Parameter("bilmerke_05", iDB2DbType.iDB2Char)
            bilmerke_05.Direction = ParameterDirection.InputOutput
            bilmerke_05.Value = valg.Merke_05
            Dim modellkode_fra As New iDB2Parameter("modellkode_fra", iDB2DbType.iDB2Char)
            modellkode_fra.Direction = ParameterDirection.InputOutput
            modellkode_fra.Value = valg.ModellkodeFra

            Dim modellkode_til As New iDB2Parameter("modellkode_til", iDB2DbType.iDB2Char)
            modellkode_til.Direction = ParameterDirection.InputOutput
            modellkode_til.Value = valg.ModellkodeTil

            Dim bilstatus_01 As New iDB2Parameter("bilstatus_01", iDB2DbType.iDB2Char)
            bilstatus_01.Direction = ParameterDirection.InputOutput
            bilstatus_01.Value = valg.Status_01
            Dim bilstatus_02 As New iDB2Parameter("bilstatus_02", iDB2DbType.iDB2Char)
            bilstatus_02.Direction = ParameterDirection.InputOutput
            bilstatus_02.Value = valg.Status_02
            Dim bilstatus_03 As New iDB2Parameter("bilstatus_03", iDB2DbType.iDB2Char)
            bilstatus_03.Direction = ParameterDirection.InputOutput
            bilstatus_03.Value = valg.Status_03
            Dim bilstatus_04 As New iDB2Parameter("bilstatus_04", iDB2DbType.iDB2Char)
            bilstatus_04.Direction = ParameterDirection.InputOutput
            bilstatus_04.Value = valg.Status_04
            Dim bilstatus_05 As New iDB2Parameter("bilstatus_05", iDB2DbType.iDB2Char)
            bilstatus_05.Direction = ParameterDirection.InputOutput
            bilstatus_05.Value = valg.Status_05

            Dim biltype_fra As New iDB2Parameter("biltype_fra", iDB2DbType.iDB2Char)
            biltype_fra.Direction = ParameterDirection.InputOutput
            biltype_fra.Value = valg.TypeFra
            Dim biltype_til As New iDB2Parameter("biltype_til", iDB2DbType.iDB2Char)
            biltype_til.Direction = ParameterDirection.InputOutput
            biltype_til.Value = valg.TypeTil

            Dim servicetabell_fra As New iDB2Parameter("servicetabell_fra", iDB2DbType.iDB2Char)
            servicetabell_fra.Direction = ParameterDirection.InputOutput
            servicetabell_fra.Value = valg.TabellFra

            Dim servicetabell_til As New iDB2Parameter("servicetabell_til", iDB2DbType.iDB2Char)
            servicetabell_til.Direction = ParameterDirection.InputOutput
            servicetabell_til.Value = valg.TabellTil

            Dim dager_til_service_fra As New iDB2Parameter("dager_til_service_fra", iDB2DbType.iDB2Char)
            dager_til_service_fra.Direction = ParameterDirection.InputOutput
            dager_til_service_fra.Value = valg.DagerTilServiceFra

            Dim dager_til_service_til As New iDB2Parameter("dager_til_service_til", iDB2DbType.iDB2Char)
            dager_til_service_til.Direction = ParameterDirection.InputOutput
            dager_til_service_til.Value = valg.DagerTilServiceTil

            Dim maks_kmstand As New iDB2Parameter("maks_kmstand", iDB2DbType.iDB2Char)
            maks_kmstand.Direction = ParameterDirection.InputOutput
            maks_kmstand.Value = valg.MaksKm

            Dim maks_mndSider_service As New iDB2Parameter("maks_mndSider_service", iDB2DbType.iDB2Char)
            maks_mndSider_service.Direction = ParameterDirection.InputOutput
            maks_mndSider_service.Value = valg.MaksMndSiden

            Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            If method = Iseries.Server.OppdateringsValg.Fetch Then
                returkode.Value = "01"
            ElseIf method = Iseries.Server.OppdateringsValg.Update Then
                returkode.Value = "21"
            End If

            ' This Add order must match the procedure's parameter list; swapping two lines
            ' silently swaps the two filters.
            With cmd.Parameters
                .Add(bilmerke_fra)
                .Add(bilmerke_til)
                .Add(bilmerke_01)
                .Add(bilmerke_02)
                .Add(bilmerke_03)
                .Add(bilmerke_04)
                .Add(bilmerke_05)
                .Add(modellkode_fra)
                .Add(modellkode_til)
                .Add(bilstatus_01)
                .Add(bilstatus_02)
                .Add(bilstatus_03)
                .Add(bilstatus_04)
                .Add(bilstatus_05)
                .Add(biltype_fra)
                .Add(biltype_til)
                .Add(servicetabell_fra)
                .Add(servicetabell_til)
                .Add(dager_til_service_fra)
                .Add(dager_til_service_til)
                .Add(maks_kmstand)
                .Add(maks_mndSider_service)
                .Add(returkode)
            End With
            ' Values are read back even on Update, so valg ends up reflecting whatever the
            ' procedure left in each parameter.
            cmd.ExecuteNonQuery()
            With valg
                ' A DBNull written back becomes an empty string through ToString.
                .MerkeFra = bilmerke_fra.Value.ToString.Trim
                .MerkeTil = bilmerke_til.Value.ToString.Trim
                .Merke_01 = bilmerke_01.Value.ToString.Trim
                .Merke_02 = bilmerke_02.Value.ToString.Trim
                .Merke_03 = bilmerke_03.Value.ToString.Trim
                .Merke_04 = bilmerke_04.Value.ToString.Trim
                .Merke_05 = bilmerke_05.Value.ToString.Trim
                .ModellkodeFra = modellkode_fra.Value.ToString.Trim
                .ModellkodeTil = modellkode_til.Value.ToString.Trim
                .Status_01 = bilstatus_01.Value.ToString.Trim
                .Status_02 = bilstatus_02.Value.ToString.Trim
                .Status_03 = bilstatus_03.Value.ToString.Trim
                .Status_04 = bilstatus_04.Value.ToString.Trim
                .Status_05 = bilstatus_05.Value.ToString.Trim
                .TypeFra = biltype_fra.Value.ToString.Trim
                .TypeTil = biltype_til.Value.ToString.Trim
                .TabellFra = servicetabell_fra.Value.ToString.Trim
                .TabellTil = servicetabell_til.Value.ToString.Trim
                .DagerTilServiceFra = dager_til_service_fra.Value.ToString.Trim
                .DagerTilServiceTil = dager_til_service_til.Value.ToString.Trim
                .MaksKm = maks_kmstand.Value.ToString.Trim
                .MaksMndSiden = maks_mndSider_service.Value.ToString.Trim
            End With
            retur = returkode.Value.ToString.Trim
        End Using
        Return retur
    End Function

    ''' <summary>
    ''' Asks a status procedure about routine DGH200H and returns True only if the first row's
    ''' status column, trimmed, equals the exact text "Fullført". No rows, other text or a different
    ''' spelling give False, and any further rows are ignored.
    ''' </summary>
    Public Function SjekkListeGenFerdig(server As Server) As Boolean
        Dim retur As Boolean = False
        Using cd As New iDB2Command
            cd.CommandText = "Call ixnera.dap002r(?,?,?,?)"
            cd.Connection = server.Connection
            Dim rutine As New iDB2Parameter("rutine", iDB2DbType.iDB2Char)
            rutine.Direction = ParameterDirection.InputOutput
            ' The routine name is fixed here; the other three parameters go in empty, and their
            ' written-back values are not read.
            rutine.Value = "DGH200H"
            Dim bibliotek As New iDB2Parameter("bibliotek", iDB2DbType.iDB2Char)
            bibliotek.Direction = ParameterDirection.InputOutput
            bibliotek.Value = ""
            Dim prefix As New iDB2Parameter("prefix", iDB2DbType.iDB2Char)
            prefix.Direction = ParameterDirection.InputOutput
            prefix.Value = ""
            Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            returkode.Value = ""

            With cd.Parameters
                .Add(rutine)
                .Add(bibliotek)
                .Add(prefix)
                .Add(returkode)

            End With
            Dim rdr As iDB2DataReader = cd.ExecuteReader()
            If rdr.Read Then
                ' The column is looked up by name here, unlike the positional reads in
                ' GetServiceList.
                If (rdr("status")).ToString.Trim = "Fullført" Then
                    retur = True
                End If
            End If
            rdr.Close()
            rdr = Nothing
        End Using
        Return retur

    End Function

End Class
''' <summary>
''' Holds the 22 selection filters exchanged with Innkallingsvalg, each as text, in the procedure's
''' parameter order. Every property starts as an empty string, so a new instance can be sent for
''' Fetch without any Nothing parameter values.
''' </summary>
Public Class ServiceInnkallingsValg
    Public Property MerkeFra As String = ""
    Public Property MerkeTil As String = ""
    Public Property Merke_01 As String = ""
    Public Property Merke_02 As String = ""
    Public Property Merke_03 As String = ""
    Public Property Merke_04 As String = ""
    Public Property Merke_05 As String = ""
    Public Property ModellkodeFra As String = ""
    Public Property ModellkodeTil As String = ""
    Public Property Status_01 As String = ""
    Public Property Status_02 As String = ""
    Public Property Status_03 As String = ""
    Public Property Status_04 As String = ""
    Public Property Status_05 As String = ""
    Public Property TypeFra As String = ""
    Public Property TypeTil As String = ""
    Public Property TabellFra As String = ""
    Public Property TabellTil As String = ""
    ''' <summary>
    ''' Day, kilometre and month limits are strings and are passed as character parameters, so no
    ''' numeric check happens on this side.
    ''' </summary>
    Public Property DagerTilServiceFra As String = ""
    Public Property DagerTilServiceTil As String = ""
    Public Property MaksKm As String = ""
    Public Property MaksMndSiden As String = ""

End Class

End Namespace
