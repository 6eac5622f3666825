' Reads and updates one vehicle's stock and sales data on an IBM i system through the iSeries DB2
' provider, either with direct SQL against the BREG and BSLG tables named from
' SystemSettings.LibPath or by calling stored programs in the ixneRa library. Shared methods take
' a registration number and build their results from what the database returns, while instance
' methods work on the Regnr held in the object, so Regnr has to be set first, for example by
' LastInn. Each stored-program call binds Char InputOutput parameters by position, seeds a
' return-code slot, runs ExecuteNonQuery and reads the values back trimmed.
' LastInnLageropplysninger and LastInnSalgsopplysninger attach their results to the object's own
' fields. Every method runs on the caller's server.Connection and never opens or closes it.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Bilsalg
''' <summary>
''' Holds one vehicle as plain public string fields plus three sub-record fields; an instance is
''' either produced by the Shared LastInn loaders or created by the caller with Regnr set, after
''' which the instance methods read and write the rows for that Regnr.
''' </summary>
Public Class LagerBil
    ''' <summary>
    ''' Stays Nothing until LastInnLageropplysninger gets the code "00" back from dbp204R; a later
    ''' call that ends with any other code leaves the previously loaded value in place.
    ''' </summary>
    Public Lageropplysninger As Lageropplysninger
    ''' <summary>
    ''' Replaced with a new, empty Salgsopplysninger at the start of every LastInnSalgsopplysninger
    ''' call, so after a call that does not end with "00" it is an empty object rather than Nothing
    ''' or the earlier sale.
    ''' </summary>
    Public Salgsopplysninger As Salgsopplysninger
    ''' <summary>
    ''' SjekkLagerStatus is Shared and hands its Lagerstatus back to the caller instead of storing
    ''' it on an instance, so this field holds whatever the caller assigns.
    ''' </summary>
    Public Lagerstatus As Lagerstatus

    ''' <summary>
    ''' Key for the instance methods: HentSisteRegdato, OppdaterRegdato, OppdaterKilometerstand,
    ''' EndreStatus and both LastInn…opplysninger methods all send this value as the registration
    ''' number. LastInn sets it from the trimmed value the program hands back in its first slot, not
    ''' from the argument it was given.
    ''' </summary>
    Public Regnr As String
    ''' <summary>
    ''' This field and the ones after it are filled by LastInn in the same order as the stored
    ''' program's parameters, each from the returned text with leading and trailing spaces removed;
    ''' a slot left blank or null ends up as an empty string.
    ''' </summary>
    Public Kundenr_eier As String
    Public Kundenr_leaser As String
    Public Kundenr_bruker As String
    Public Kundenr_betaler As String
    Public Motorvolum As String
    Public Motornr As String
    Public Geartype As String
    Public Drivhjulskode As String
    Public Biltype As String
    ''' <summary>
    ''' EndreBilKode is Shared and does not touch any instance, so an object loaded before that call
    ''' keeps its earlier Bilkode.
    ''' </summary>
    Public Bilkode As String
    Public utstyr_fra_imp As String
    Public Chassisnr As String
    Public Modellkode As String
    Public Teknisk_modellkode As String
    Public Modellbetegnelse As String
    Public Teknisk_modellbetegnelse As String
    ''' <summary>
    ''' Only a copy of what LastInn read; OppdaterKilometerstand writes the database column directly
    ''' and does not change this field.
    ''' </summary>
    Public Siste_kmstand As String
    Public Dekkdimensjon As String
    ''' <summary>
    ''' None of the update methods here change this field; it only changes when a fresh object is
    ''' loaded with LastInn.
    ''' </summary>
    Public Forste_regdato As String
    Public Aarsmodell As String
    Public Nokkelnr As String
    Public Siste_verkstedbesok As String
    Public Serviceavtalekode As String
    Public Leasingkode As String
    Public Serviceavtale_til_dato As String
    Public Internnr As String
    Public Utv_farge As String
    Public Innv_farge As String
    Public Typegodkjennelse As String
    Public Bilmerke As String
    ''' <summary>
    ''' Neither LastInn nor LastInn_old assigns this field, so it stays Nothing unless a caller sets
    ''' it.
    ''' </summary>
    Public Bilmerkebetegnelse As String

    ''' <summary>
    ''' Fields from here to LeasingVerdikode come from the later positions of the parameter list;
    ''' LeasingVerdikode is set only by LastInn, because the call in LastInn_old has no slot for it
    ''' and leaves it Nothing.
    ''' </summary>
    Public Forsikringsselskap As String
    Public Brukerkode_1 As String
    Public Brukerkode_2 As String
    Public Brukerkode_3 As String
    Public Brukerkode_4 As String
    Public Brukerkode_5 As String
    Public Vekt As String
    Public Servicetabellkode As String
    Public Leasing_utlopsdato As String
    Public Gjenjkopsverdi As String
    Public PrisKmOverkjort As String
    Public PrisKmUnderkjort As String
    Public Klassifiseringskode_EU As String
    Public Innkallingskode As String
    Public LeasingVerdikode As String

    ''' <summary>
    ''' Trimmed content of the feilstatuskoder slot, the last argument of both LastInn calls; the
    ''' loaders copy it without looking at it, so a caller has to inspect it together with CmdRetur.
    ''' </summary>
    Public FeltFeil As String
    ''' <summary>
    ''' Code left in the return-code slot that is seeded with "01" before the call; the loaders
    ''' return the object whatever this code is, so it is the only sign on the object of how the
    ''' load went.
    ''' </summary>
    Public CmdRetur As String

    ''' <summary>
    ''' Reads srgdfb from the BSLG row for this object's Regnr that has the highest sseqfb and
    ''' returns it as the provider formats it, untrimmed, or "" when no row matches. Unlike
    ''' FakturakodeSisteSalgsekvens, rows whose skodfb is 'U' are not excluded, so the newest row
    ''' counts whatever its code.
    ''' </summary>
    Public Function HentSisteRegdato(ByVal server As Iseries.Server) As String
        Dim retur As String = ""
        Dim bslg As String

        ' The library path and table name are joined into the SQL text itself; the appended text
        ' ends in a double-quote character, so the resulting name is only valid SQL when LibPath
        ' supplies the rest of the quoting.
        bslg = SystemSettings.LibPath & ".BSLG"""
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' Sorting on sseqfb descending puts the latest sequence first, so reading a single row
            ' is enough.
            cmd.CommandText = "select srgdfb from " & bslg & " where sregfb=? order by sseqfb desc"
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            ' A Nothing Regnr is sent as an empty string, so the query still runs instead of
            ' binding a null key.
            pRegnr.Value = If(Regnr, "")
            cmd.Parameters.Add(pRegnr)
            ' The command uses server.Connection as it stands; because the method neither opens
            ' nor closes it, the caller's connection state decides whether this succeeds.
            Dim rdr As iDB2DataReader = cmd.ExecuteReader
            ' Only the first row is read; with no row, retur keeps its initial empty string.
            If rdr.Read Then
                ' ToString of a DBNull column gives an empty string, so a null srgdfb also ends up
                ' as "".
                retur = rdr("srgdfb").ToString
            End If
            ' The reader is closed explicitly because only the command sits in the Using block;
            ' the reader itself is not disposed by it.
            rdr.Close()
            rdr = Nothing
        End Using

        Return retur
    End Function

    ''' <summary>
    ''' Writes regdato as a yyyyMMdd integer into bfrgfb of the BREG rows for this object's Regnr
    ''' whose bkodfb is not 'U'. Regnr must be set before the call; a Nothing Regnr is sent as an
    ''' empty key.
    ''' </summary>
    Public Sub OppdaterRegdato(ByVal regdato As Date, ByVal server As Iseries.Server)
        Dim breg As String = SystemSettings.LibPath & ".BREG"""

        Dim strFullYear As String
        Dim strDay As String
        Dim strMonth As String
        Dim StrParam As String
        Dim IntParam As Integer
        ' Every exception is passed on to the caller, whether it comes from building the date or
        ' from the database. A registration number that matches no row passes silently, because
        ' the row count from ExecuteNonQuery is ignored.
        ' Year, Month and Day are Integers assigned to String variables. This relies on the
        ' implicit conversion of Visual Basic and would not compile under Option Strict On.
        strFullYear = regdato.Year
        strMonth = regdato.Month
        strDay = regdato.Day
        ' Month and day are padded to two digits so the concatenation is always year, two-digit
        ' month, two-digit day: month 7 becomes "07" and day 4 becomes "04", so the number ends in
        ' 0704.
        If strMonth.Length = 1 Then strMonth = "0" + strMonth
        If strDay.Length = 1 Then strDay = "0" + strDay
        ' With a four-digit year the result has eight digits, and even the largest possible value,
        ' 99991231, fits in an Integer, so CInt cannot overflow; years below 1000 are not padded
        ' and give a shorter number.
        StrParam = strFullYear & strMonth & strDay
        IntParam = CInt(StrParam)
        Using cmd As New iDB2Command
            ' The date number is written into the SQL text as a literal while the registration
            ' number is bound as a parameter; the bkodfb <> 'U' filter leaves rows with that code
            ' unchanged.
            cmd.CommandText = "update " & breg & " set bfrgfb =" & IntParam & " where bregfb=? and bkodfb <> 'U'"
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Value = If(Regnr, "")
            cmd.Parameters.Add(pRegnr)
            ' Setting the connection after the parameters is fine because nothing is sent to the
            ' server until ExecuteNonQuery.
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes nyKm as an integer into bkmsfb of the BREG rows for this object's Regnr whose bkodfb
    ''' is not 'U'. Input that IsNumeric rejects, including Nothing and an empty string, is skipped
    ''' with no error and no return value, so a caller cannot tell a skipped update from one that
    ''' ran.
    ''' </summary>
    Public Sub OppdaterKilometerstand(ByVal nyKm As String, ByVal server As Iseries.Server)
        Dim breg As String = SystemSettings.LibPath & ".BREG"""
        ' IsNumeric is the only check, so a value that passes can still carry a fractional part or
        ' lie outside the Integer range.
        If IsNumeric(nyKm) Then
            Using cmd As New iDB2Command
                ' CInt rounds a fractional value to the nearest integer with halves going to the
                ' even neighbour, so 1234.5 is stored as 1234 and 1235.5 as 1236; a number beyond
                ' the Integer range makes CInt throw an OverflowException before any SQL runs.
                cmd.CommandText = "update " & breg & " set bkmsfb =" & CInt(nyKm) & " where bregfb=? and bkodfb <> 'U'"
                Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                pRegnr.Value = If(Regnr, "")
                cmd.Parameters.Add(pRegnr)
                cmd.Connection = server.Connection
                ' As in OppdaterRegdato, the affected row count is not examined, so a Regnr with
                ' no matching row passes without notice.
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Asks dbp206R to give this object's Regnr the status nystatus and returns the trimmed text
    ''' the program leaves in its return-code slot; the method does not interpret that code, so it
    ''' is the caller's only sign of the outcome. When a variable is passed as nysekvens it receives
    ''' the trimmed solgtsekvens output, while the lagersekvens output is not read.
    ''' </summary>
    Public Function EndreStatus(ByVal nystatus As String, ByVal server As Iseries.Server, Optional ByVal endresekvens As Boolean = True, Optional ByRef nysekvens As String = "") As String

        Dim retur As String = ""

        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' The program is called in the fixed ixneRa library, not under SystemSettings.LibPath
            ' like the SQL statements, and its five placeholders are bound in the order the
            ' parameters are added below.
            cmd.CommandText = "call ixneRa.dbp206R(?,?,?,?,?)"
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Direction = ParameterDirection.InputOutput
            ' Me.Regnr is passed as it is, without the If(…, "") fallback the SQL methods use, so
            ' it has to be set before this method runs.
            pRegnr.Value = Regnr

            Dim pNystatus As New iDB2Parameter("bilstatus", iDB2DbType.iDB2Char)
            pNystatus.Direction = ParameterDirection.InputOutput
            pNystatus.Value = nystatus

            Dim pLagersekvens As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Char)
            pLagersekvens.Direction = ParameterDirection.InputOutput
            ' Both sequence slots start blank; being InputOutput lets the program return values in
            ' them.
            pLagersekvens.Value = ""

            Dim pSolgtsekvens As New iDB2Parameter("solgtsekvens", iDB2DbType.iDB2Char)
            pSolgtsekvens.Direction = ParameterDirection.InputOutput
            pSolgtsekvens.Value = ""

            Dim pRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            pRetur.Direction = ParameterDirection.InputOutput
            ' endresekvens only changes the text seeded into the return-code slot: "21" when True,
            ' which is the default, and "29" when False. What each value causes is decided inside
            ' dbp206R, not here.
            If endresekvens Then
                pRetur.Value = "21"
            Else
                pRetur.Value = "29"
            End If


            ' The order of these Add calls is the order the program receives its arguments:
            ' registration number, status, stock sequence, sold sequence, return code.
            With cmd.Parameters
                .Add(pRegnr)
                .Add(pNystatus)
                .Add(pLagersekvens)
                .Add(pSolgtsekvens)
                .Add(pRetur)
            End With

            ' A provider error is passed to the caller before either output is read, so nysekvens
            ' keeps whatever value it had in that case.
            cmd.ExecuteNonQuery()

            ' nysekvens is Optional ByRef; when the caller leaves it out, the assignment goes to a
            ' temporary and is lost. A DBNull output becomes an empty string through ToString.
            nysekvens = pSolgtsekvens.Value.ToString.Trim
            retur = pRetur.Value.ToString.Trim
        End Using

        Return retur
    End Function

    ''' <summary>
    ''' Builds a new LagerBil from dbp2031R for the given registration number. All 48 parameters are
    ''' Char and InputOutput: the registration number goes in first, the descriptive slots go in
    ''' blank and come back filled, and the last two carry the return code and the field error
    ''' codes. The object is returned whatever the return code is, so callers must check CmdRetur
    ''' and FeltFeil before trusting its fields.
    ''' </summary>
    Public Shared Function LastInn(ByVal regnr As String, ByVal server As Iseries.Server) As LagerBil

        Dim bsa2008r As New LagerBil
        Using cmd As New iDB2Command
            With cmd
                ' Each ? is filled positionally by the parameters added below, so adding or
                ' removing a field means changing this placeholder list, the declarations, the Add
                ' sequence and the copy-back block together, keeping the same position in all
                ' four.
                .CommandText = "call ixneRa.dbp2031R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The command runs on the caller's connection; nothing here opens, closes or
                ' starts a transaction on it.
                .Connection = server.Connection
                Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                ' The registration number slot is InputOutput, and the loaded object takes its
                ' Regnr from the value returned here.
                pRegnr.Direction = ParameterDirection.InputOutput
                pRegnr.Value = regnr


                ' Every descriptive slot is seeded with an empty string; on the way in it only
                ' reserves its position.
                Dim pKundenr_eier As New iDB2Parameter("kundenr_eier", iDB2DbType.iDB2Char)
                pKundenr_eier.Direction = ParameterDirection.InputOutput
                pKundenr_eier.Value = ""

                Dim pKundenr_leaser As New iDB2Parameter("kundenr_leaser", iDB2DbType.iDB2Char)
                pKundenr_leaser.Direction = ParameterDirection.InputOutput
                pKundenr_leaser.Value = ""

                Dim pKundenr_bruker As New iDB2Parameter("kundenr_bruker", iDB2DbType.iDB2Char)
                pKundenr_bruker.Direction = ParameterDirection.InputOutput
                pKundenr_bruker.Value = ""

                Dim pKundenr_betaler As New iDB2Parameter("kundenr_betaler", iDB2DbType.iDB2Char)
                pKundenr_betaler.Direction = ParameterDirection.InputOutput
                pKundenr_betaler.Value = ""

                Dim pMotorvolum As New iDB2Parameter("motorvolum", iDB2DbType.iDB2Char)
                pMotorvolum.Direction = ParameterDirection.InputOutput
                pMotorvolum.Value = ""

                Dim pMotornr As New iDB2Parameter("motornr", iDB2DbType.iDB2Char)
                pMotornr.Direction = ParameterDirection.InputOutput
                pMotornr.Value = ""

                Dim pGeartype As New iDB2Parameter("geartype", iDB2DbType.iDB2Char)
                pGeartype.Direction = ParameterDirection.InputOutput
                pGeartype.Value = ""

                Dim pDrivhjulskode As New iDB2Parameter("drivhjulskode", iDB2DbType.iDB2Char)
                pDrivhjulskode.Direction = ParameterDirection.InputOutput
                pDrivhjulskode.Value = ""

                Dim pBiltype As New iDB2Parameter("biltype", iDB2DbType.iDB2Char)
                pBiltype.Direction = ParameterDirection.InputOutput
                pBiltype.Value = ""

                Dim pBilkode As New iDB2Parameter("bilkode", iDB2DbType.iDB2Char)
                pBilkode.Direction = ParameterDirection.InputOutput
                pBilkode.Value = ""

                Dim putstyr_fra_imp As New iDB2Parameter("utstyr_fra_imp", iDB2DbType.iDB2Char)
                putstyr_fra_imp.Direction = ParameterDirection.InputOutput
                putstyr_fra_imp.Value = ""

                Dim pChassisnr As New iDB2Parameter("chassisnr", iDB2DbType.iDB2Char)
                pChassisnr.Direction = ParameterDirection.InputOutput
                pChassisnr.Value = ""

                Dim pModellkode As New iDB2Parameter("modellkode", iDB2DbType.iDB2Char)
                pModellkode.Direction = ParameterDirection.InputOutput
                pModellkode.Value = ""

                Dim pTeknisk_modellkode As New iDB2Parameter("teknisk_modellkode", iDB2DbType.iDB2Char)
                pTeknisk_modellkode.Direction = ParameterDirection.InputOutput
                pTeknisk_modellkode.Value = ""

                Dim pModellbetegnelse As New iDB2Parameter("modellbetegnelse", iDB2DbType.iDB2Char)
                pModellbetegnelse.Direction = ParameterDirection.InputOutput
                pModellbetegnelse.Value = ""

                Dim pTeknisk_modellbetegnelse As New iDB2Parameter("teknisk_modellbetegnelse", iDB2DbType.iDB2Char)
                pTeknisk_modellbetegnelse.Direction = ParameterDirection.InputOutput
                pTeknisk_modellbetegnelse.Value = ""

                Dim pSiste_kmstand As New iDB2Parameter("siste_kmstand", iDB2DbType.iDB2Char)
                pSiste_kmstand.Direction = ParameterDirection.InputOutput
                pSiste_kmstand.Value = ""

                Dim pDekkdimensjon As New iDB2Parameter("dekkdimensjon", iDB2DbType.iDB2Char)
                pDekkdimensjon.Direction = ParameterDirection.InputOutput
                pDekkdimensjon.Value = ""

                Dim pForste_regdato As New iDB2Parameter("forste_regdato", iDB2DbType.iDB2Char)
                pForste_regdato.Direction = ParameterDirection.InputOutput
                pForste_regdato.Value = ""

                Dim pAarsmodell As New iDB2Parameter("aarsmodell", iDB2DbType.iDB2Char)
                pAarsmodell.Direction = ParameterDirection.InputOutput
                pAarsmodell.Value = ""

                Dim pNokkelnr As New iDB2Parameter("nokkelnr", iDB2DbType.iDB2Char)
                pNokkelnr.Direction = ParameterDirection.InputOutput
                pNokkelnr.Value = ""

                Dim pSiste_verkstedbesok As New iDB2Parameter("siste_verkstedbesok", iDB2DbType.iDB2Char)
                pSiste_verkstedbesok.Direction = ParameterDirection.InputOutput
                pSiste_verkstedbesok.Value = ""

                Dim pServiceavtalekode As New iDB2Parameter("serviceavtalekode", iDB2DbType.iDB2Char)
                pServiceavtalekode.Direction = ParameterDirection.InputOutput
                pServiceavtalekode.Value = ""

                Dim pLeasingkode As New iDB2Parameter("leasingkode", iDB2DbType.iDB2Char)
                pLeasingkode.Direction = ParameterDirection.InputOutput
                pLeasingkode.Value = ""

                Dim pServiceavtale_til_dato As New iDB2Parameter("serviceavtale_til_dato", iDB2DbType.iDB2Char)
                pServiceavtale_til_dato.Direction = ParameterDirection.InputOutput
                pServiceavtale_til_dato.Value = ""

                Dim pInternnr As New iDB2Parameter("internnr", iDB2DbType.iDB2Char)
                pInternnr.Direction = ParameterDirection.InputOutput
                pInternnr.Value = ""

                Dim pUtv_farge As New iDB2Parameter("utv_farge", iDB2DbType.iDB2Char)
                pUtv_farge.Direction = ParameterDirection.InputOutput
                pUtv_farge.Value = ""

                Dim pInnv_farge As New iDB2Parameter("innv_farge", iDB2DbType.iDB2Char)
                pInnv_farge.Direction = ParameterDirection.InputOutput
                pInnv_farge.Value = ""

                Dim pTypegodkjennelse As New iDB2Parameter("typegodkjennelse", iDB2DbType.iDB2Char)
                pTypegodkjennelse.Direction = ParameterDirection.InputOutput
                pTypegodkjennelse.Value = ""

                Dim pBilmerke As New iDB2Parameter("bilmerke", iDB2DbType.iDB2Char)
                pBilmerke.Direction = ParameterDirection.InputOutput
                pBilmerke.Value = ""

                Dim pForsikringsselskap As New iDB2Parameter("forsikringsselskap", iDB2DbType.iDB2Char)
                pForsikringsselskap.Direction = ParameterDirection.InputOutput
                pForsikringsselskap.Value = ""

                Dim pbrukerkode_1 As New iDB2Parameter("brukerkode_1", iDB2DbType.iDB2Char)
                pbrukerkode_1.Direction = ParameterDirection.InputOutput
                pbrukerkode_1.Value = ""

                Dim pbrukerkode_2 As New iDB2Parameter("brukerkode_2", iDB2DbType.iDB2Char)
                pbrukerkode_2.Direction = ParameterDirection.InputOutput
                pbrukerkode_2.Value = ""

                Dim pbrukerkode_3 As New iDB2Parameter("brukerkode_3", iDB2DbType.iDB2Char)
                pbrukerkode_3.Direction = ParameterDirection.InputOutput
                pbrukerkode_3.Value = ""

                Dim pbrukerkode_4 As New iDB2Parameter("brukerkode_4", iDB2DbType.iDB2Char)
                pbrukerkode_4.Direction = ParameterDirection.InputOutput
                pbrukerkode_4.Value = ""

                Dim pbrukerkode_5 As New iDB2Parameter("brukerkode_5", iDB2DbType.iDB2Char)
                pbrukerkode_5.Direction = ParameterDirection.InputOutput
                pbrukerkode_5.Value = ""

                Dim pVekt As New iDB2Parameter("vekt", iDB2DbType.iDB2Char)
                pVekt.Direction = ParameterDirection.InputOutput
                pVekt.Value = ""

                Dim pServicetabellkode As New iDB2Parameter("servicetabellkode", iDB2DbType.iDB2Char)
                pServicetabellkode.Direction = ParameterDirection.InputOutput
                pServicetabellkode.Value = ""

                Dim pLeasing_utlopsdato As New iDB2Parameter("leasing_utlopsdato", iDB2DbType.iDB2Char)
                pLeasing_utlopsdato.Direction = ParameterDirection.InputOutput
                pLeasing_utlopsdato.Value = ""

                Dim pgjenkjopsverdi As New iDB2Parameter("gjenkjopsverdi", iDB2DbType.iDB2Char)
                pgjenkjopsverdi.Direction = ParameterDirection.InputOutput
                pgjenkjopsverdi.Value = ""

                Dim pPrisKmOverkjort As New iDB2Parameter("prisKmOverkjort", iDB2DbType.iDB2Char)
                pPrisKmOverkjort.Direction = ParameterDirection.InputOutput
                pPrisKmOverkjort.Value = ""

                Dim pPrisKmUnderkjort As New iDB2Parameter("prisKmUnderkjort", iDB2DbType.iDB2Char)
                pPrisKmUnderkjort.Direction = ParameterDirection.InputOutput
                pPrisKmUnderkjort.Value = ""

                Dim pklassifiseringskode_EU As New iDB2Parameter("klassifiseringskode_EU", iDB2DbType.iDB2Char)
                pklassifiseringskode_EU.Direction = ParameterDirection.InputOutput
                pklassifiseringskode_EU.Value = ""

                Dim pinnkallingskode As New iDB2Parameter("innkallingskode", iDB2DbType.iDB2Char)
                pinnkallingskode.Direction = ParameterDirection.InputOutput
                pinnkallingskode.Value = ""

                Dim pleasingVerdikode As New iDB2Parameter("leasingVerdikode", iDB2DbType.iDB2Char)
                pleasingVerdikode.Direction = ParameterDirection.InputOutput
                pleasingVerdikode.Value = ""

                Dim pCmdRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                pCmdRetur.Direction = ParameterDirection.InputOutput
                ' The return-code slot is seeded with "01" before the call, the same seed used by
                ' LastInn_old, SjekkLagerStatus and both LastInn…opplysninger methods.
                pCmdRetur.Value = "01"

                Dim pFeltfeil As New iDB2Parameter("feilstatuskoder", iDB2DbType.iDB2Char)
                pFeltfeil.Direction = ParameterDirection.InputOutput
                ' feilstatuskoder is the last argument and ends up in FeltFeil.
                pFeltfeil.Value = ""

                ' The Add order is dbp2031R's argument order; leasingVerdikode sits between
                ' innkallingskode and the return code, the one place this list differs from
                ' LastInn_old.
                With cmd.Parameters
                    .Add(pRegnr)
                    .Add(pKundenr_eier)
                    .Add(pKundenr_leaser)
                    .Add(pKundenr_bruker)
                    .Add(pKundenr_betaler)
                    .Add(pMotorvolum)
                    .Add(pMotornr)
                    .Add(pGeartype)
                    .Add(pDrivhjulskode)
                    .Add(pBiltype)
                    .Add(pBilkode)
                    .Add(putstyr_fra_imp)
                    .Add(pChassisnr)
                    .Add(pModellkode)
                    .Add(pTeknisk_modellkode)
                    .Add(pModellbetegnelse)
                    .Add(pTeknisk_modellbetegnelse)
                    .Add(pSiste_kmstand)
                    .Add(pDekkdimensjon)
                    .Add(pForste_regdato)
                    .Add(pAarsmodell)
                    .Add(pNokkelnr)
                    .Add(pSiste_verkstedbesok)
                    .Add(pServiceavtalekode)
                    .Add(pLeasingkode)
                    .Add(pServiceavtale_til_dato)
                    .Add(pInternnr)
                    .Add(pUtv_farge)
                    .Add(pInnv_farge)
                    .Add(pTypegodkjennelse)
                    .Add(pBilmerke)
                    .Add(pForsikringsselskap)
                    .Add(pbrukerkode_1)
                    .Add(pbrukerkode_2)
                    .Add(pbrukerkode_3)
                    .Add(pbrukerkode_4)
                    .Add(pbrukerkode_5)
                    .Add(pVekt)
                    .Add(pServicetabellkode)
                    .Add(pLeasing_utlopsdato)
                    .Add(pgjenkjopsverdi)
                    .Add(pPrisKmOverkjort)
                    .Add(pPrisKmUnderkjort)
                    .Add(pklassifiseringskode_EU)
                    .Add(pinnkallingskode)
                    .Add(pleasingVerdikode)
                    .Add(pCmdRetur)
                    .Add(pFeltfeil)
                End With
                ' A provider error raised here reaches the caller directly and no object is
                ' returned.
                cmd.ExecuteNonQuery()

                ' Every output is copied with ToString.Trim, so fixed-length Char values lose
                ' their padding and a DBNull value becomes an empty string.
                With bsa2008r
                    .Regnr = pRegnr.Value.ToString.Trim
                    .Kundenr_eier = pKundenr_eier.Value.ToString.Trim
                    .Kundenr_leaser = pKundenr_leaser.Value.ToString.Trim
                    .Kundenr_bruker = pKundenr_bruker.Value.ToString.Trim
                    .Kundenr_betaler = pKundenr_betaler.Value.ToString.Trim
                    .Motorvolum = pMotorvolum.Value.ToString.Trim
                    .Motornr = pMotornr.Value.ToString.Trim
                    .Geartype = pGeartype.Value.ToString.Trim
                    .Drivhjulskode = pDrivhjulskode.Value.ToString.Trim
                    .Biltype = pBiltype.Value.ToString.Trim
                    .Bilkode = pBilkode.Value.ToString.Trim
                    .utstyr_fra_imp = putstyr_fra_imp.Value.ToString.Trim
                    .Chassisnr = pChassisnr.Value.ToString.Trim
                    .Modellkode = pModellkode.Value.ToString.Trim
                    .Teknisk_modellkode = pTeknisk_modellkode.Value.ToString.Trim
                    .Modellbetegnelse = pModellbetegnelse.Value.ToString.Trim
                    .Teknisk_modellbetegnelse = pTeknisk_modellbetegnelse.Value.ToString.Trim
                    .Siste_kmstand = pSiste_kmstand.Value.ToString.Trim
                    .Dekkdimensjon = pDekkdimensjon.Value.ToString.Trim
                    .Forste_regdato = pForste_regdato.Value.ToString.Trim
                    .Aarsmodell = pAarsmodell.Value.ToString.Trim
                    .Nokkelnr = pNokkelnr.Value.ToString.Trim
                    .Siste_verkstedbesok = pSiste_verkstedbesok.Value.ToString.Trim
                    .Serviceavtalekode = pServiceavtalekode.Value.ToString.Trim
                    .Leasingkode = pLeasingkode.Value.ToString.Trim
                    .Serviceavtale_til_dato = pServiceavtale_til_dato.Value.ToString.Trim
                    .Internnr = pInternnr.Value.ToString.Trim
                    .Utv_farge = pUtv_farge.Value.ToString.Trim
                    .Innv_farge = pInnv_farge.Value.ToString.Trim
                    .Typegodkjennelse = pTypegodkjennelse.Value.ToString.Trim
                    .Bilmerke = pBilmerke.Value.ToString.Trim
                    .Forsikringsselskap = pForsikringsselskap.Value.ToString.Trim
                    .Brukerkode_1 = pbrukerkode_1.Value.ToString.Trim
                    .Brukerkode_2 = pbrukerkode_2.Value.ToString.Trim
                    .Brukerkode_3 = pbrukerkode_3.Value.ToString.Trim
                    .Brukerkode_4 = pbrukerkode_4.Value.ToString.Trim
                    .Brukerkode_5 = pbrukerkode_5.Value.ToString.Trim
                    .Vekt = pVekt.Value.ToString.Trim
                    .Servicetabellkode = pServicetabellkode.Value.ToString.Trim
                    .Leasing_utlopsdato = pLeasing_utlopsdato.Value.ToString.Trim
                    .Gjenjkopsverdi = pgjenkjopsverdi.Value.ToString.Trim
                    .PrisKmOverkjort = pPrisKmOverkjort.Value.ToString.Trim
                    .PrisKmUnderkjort = pPrisKmUnderkjort.Value.ToString.Trim
                    .Klassifiseringskode_EU = pklassifiseringskode_EU.Value.ToString.Trim
                    .Innkallingskode = pinnkallingskode.Value.ToString.Trim
                    ' LeasingVerdikode is the field this call supplies beyond what dbp203R returns
                    ' in LastInn_old.
                    .LeasingVerdikode = pleasingVerdikode.Value.ToString.Trim
                    .FeltFeil = pFeltfeil.Value.ToString.Trim
                    .CmdRetur = pCmdRetur.Value.ToString.Trim
                End With
            End With
        End Using

        ' The caller gets the object even when CmdRetur reports a problem; Lageropplysninger,
        ' Salgsopplysninger and Lagerstatus are still Nothing and Bilmerkebetegnelse is not set
        ' here.
        Return bsa2008r
    End Function

    ''' <summary>
    ''' Loads a LagerBil the same way as LastInn but through dbp203R, whose argument list has 47
    ''' slots: the same fields without leasingVerdikode, followed by the return code and
    ''' feilstatuskoder. The resulting object has LeasingVerdikode left Nothing, and CmdRetur and
    ''' FeltFeil must be checked just as after LastInn.
    ''' </summary>
    Public Shared Function LastInn_old(ByVal regnr As String, ByVal server As Iseries.Server) As LagerBil

        Dim bsa2008r As New LagerBil
        Using cmd As New iDB2Command
            With cmd
                ' The placeholders must match the 47 parameters added below in number and order.
                .CommandText = "call ixneRa.dbp203R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                pRegnr.Direction = ParameterDirection.InputOutput
                pRegnr.Value = regnr


                Dim pKundenr_eier As New iDB2Parameter("kundenr_eier", iDB2DbType.iDB2Char)
                pKundenr_eier.Direction = ParameterDirection.InputOutput
                pKundenr_eier.Value = ""

                Dim pKundenr_leaser As New iDB2Parameter("kundenr_leaser", iDB2DbType.iDB2Char)
                pKundenr_leaser.Direction = ParameterDirection.InputOutput
                pKundenr_leaser.Value = ""

                Dim pKundenr_bruker As New iDB2Parameter("kundenr_bruker", iDB2DbType.iDB2Char)
                pKundenr_bruker.Direction = ParameterDirection.InputOutput
                pKundenr_bruker.Value = ""

                Dim pKundenr_betaler As New iDB2Parameter("kundenr_betaler", iDB2DbType.iDB2Char)
                pKundenr_betaler.Direction = ParameterDirection.InputOutput
                pKundenr_betaler.Value = ""

                Dim pMotorvolum As New iDB2Parameter("motorvolum", iDB2DbType.iDB2Char)
                pMotorvolum.Direction = ParameterDirection.InputOutput
                pMotorvolum.Value = ""

                Dim pMotornr As New iDB2Parameter("motornr", iDB2DbType.iDB2Char)
                pMotornr.Direction = ParameterDirection.InputOutput
                pMotornr.Value = ""

                Dim pGeartype As New iDB2Parameter("geartype", iDB2DbType.iDB2Char)
                pGeartype.Direction = ParameterDirection.InputOutput
                pGeartype.Value = ""

                Dim pDrivhjulskode As New iDB2Parameter("drivhjulskode", iDB2DbType.iDB2Char)
                pDrivhjulskode.Direction = ParameterDirection.InputOutput
                pDrivhjulskode.Value = ""

                Dim pBiltype As New iDB2Parameter("biltype", iDB2DbType.iDB2Char)
                pBiltype.Direction = ParameterDirection.InputOutput
                pBiltype.Value = ""

                Dim pBilkode As New iDB2Parameter("bilkode", iDB2DbType.iDB2Char)
                pBilkode.Direction = ParameterDirection.InputOutput
                pBilkode.Value = ""

                Dim putstyr_fra_imp As New iDB2Parameter("utstyr_fra_imp", iDB2DbType.iDB2Char)
                putstyr_fra_imp.Direction = ParameterDirection.InputOutput
                putstyr_fra_imp.Value = ""

                Dim pChassisnr As New iDB2Parameter("chassisnr", iDB2DbType.iDB2Char)
                pChassisnr.Direction = ParameterDirection.InputOutput
                pChassisnr.Value = ""

                Dim pModellkode As New iDB2Parameter("modellkode", iDB2DbType.iDB2Char)
                pModellkode.Direction = ParameterDirection.InputOutput
                pModellkode.Value = ""

                Dim pTeknisk_modellkode As New iDB2Parameter("teknisk_modellkode", iDB2DbType.iDB2Char)
                pTeknisk_modellkode.Direction = ParameterDirection.InputOutput
                pTeknisk_modellkode.Value = ""

                Dim pModellbetegnelse As New iDB2Parameter("modellbetegnelse", iDB2DbType.iDB2Char)
                pModellbetegnelse.Direction = ParameterDirection.InputOutput
                pModellbetegnelse.Value = ""

                Dim pTeknisk_modellbetegnelse As New iDB2Parameter("teknisk_modellbetegnelse", iDB2DbType.iDB2Char)
                pTeknisk_modellbetegnelse.Direction = ParameterDirection.InputOutput
                pTeknisk_modellbetegnelse.Value = ""

                Dim pSiste_kmstand As New iDB2Parameter("siste_kmstand", iDB2DbType.iDB2Char)
                pSiste_kmstand.Direction = ParameterDirection.InputOutput
                pSiste_kmstand.Value = ""

                Dim pDekkdimensjon As New iDB2Parameter("dekkdimensjon", iDB2DbType.iDB2Char)
                pDekkdimensjon.Direction = ParameterDirection.InputOutput
                pDekkdimensjon.Value = ""

                Dim pForste_regdato As New iDB2Parameter("forste_regdato", iDB2DbType.iDB2Char)
                pForste_regdato.Direction = ParameterDirection.InputOutput
                pForste_regdato.Value = ""

                Dim pAarsmodell As New iDB2Parameter("aarsmodell", iDB2DbType.iDB2Char)
                pAarsmodell.Direction = ParameterDirection.InputOutput
                pAarsmodell.Value = ""

                Dim pNokkelnr As New iDB2Parameter("nokkelnr", iDB2DbType.iDB2Char)
                pNokkelnr.Direction = ParameterDirection.InputOutput
                pNokkelnr.Value = ""

                Dim pSiste_verkstedbesok As New iDB2Parameter("siste_verkstedbesok", iDB2DbType.iDB2Char)
                pSiste_verkstedbesok.Direction = ParameterDirection.InputOutput
                pSiste_verkstedbesok.Value = ""

                Dim pServiceavtalekode As New iDB2Parameter("serviceavtalekode", iDB2DbType.iDB2Char)
                pServiceavtalekode.Direction = ParameterDirection.InputOutput
                pServiceavtalekode.Value = ""

                Dim pLeasingkode As New iDB2Parameter("leasingkode", iDB2DbType.iDB2Char)
                pLeasingkode.Direction = ParameterDirection.InputOutput
                pLeasingkode.Value = ""

                Dim pServiceavtale_til_dato As New iDB2Parameter("serviceavtale_til_dato", iDB2DbType.iDB2Char)
                pServiceavtale_til_dato.Direction = ParameterDirection.InputOutput
                pServiceavtale_til_dato.Value = ""

                Dim pInternnr As New iDB2Parameter("internnr", iDB2DbType.iDB2Char)
                pInternnr.Direction = ParameterDirection.InputOutput
                pInternnr.Value = ""

                Dim pUtv_farge As New iDB2Parameter("utv_farge", iDB2DbType.iDB2Char)
                pUtv_farge.Direction = ParameterDirection.InputOutput
                pUtv_farge.Value = ""

                Dim pInnv_farge As New iDB2Parameter("innv_farge", iDB2DbType.iDB2Char)
                pInnv_farge.Direction = ParameterDirection.InputOutput
                pInnv_farge.Value = ""

                Dim pTypegodkjennelse As New iDB2Parameter("typegodkjennelse", iDB2DbType.iDB2Char)
                pTypegodkjennelse.Direction = ParameterDirection.InputOutput
                pTypegodkjennelse.Value = ""

                Dim pBilmerke As New iDB2Parameter("bilmerke", iDB2DbType.iDB2Char)
                pBilmerke.Direction = ParameterDirection.InputOutput
                pBilmerke.Value = ""

                Dim pForsikringsselskap As New iDB2Parameter("forsikringsselskap", iDB2DbType.iDB2Char)
                pForsikringsselskap.Direction = ParameterDirection.InputOutput
                pForsikringsselskap.Value = ""

                Dim pbrukerkode_1 As New iDB2Parameter("brukerkode_1", iDB2DbType.iDB2Char)
                pbrukerkode_1.Direction = ParameterDirection.InputOutput
                pbrukerkode_1.Value = ""

                Dim pbrukerkode_2 As New iDB2Parameter("brukerkode_2", iDB2DbType.iDB2Char)
                pbrukerkode_2.Direction = ParameterDirection.InputOutput
                pbrukerkode_2.Value = ""

                Dim pbrukerkode_3 As New iDB2Parameter("brukerkode_3", iDB2DbType.iDB2Char)
                pbrukerkode_3.Direction = ParameterDirection.InputOutput
                pbrukerkode_3.Value = ""

                Dim pbrukerkode_4 As New iDB2Parameter("brukerkode_4", iDB2DbType.iDB2Char)
                pbrukerkode_4.Direction = ParameterDirection.InputOutput
                pbrukerkode_4.Value = ""

                Dim pbrukerkode_5 As New iDB2Parameter("brukerkode_5", iDB2DbType.iDB2Char)
                pbrukerkode_5.Direction = ParameterDirection.InputOutput
                pbrukerkode_5.Value = ""

                Dim pVekt As New iDB2Parameter("vekt", iDB2DbType.iDB2Char)
                pVekt.Direction = ParameterDirection.InputOutput
                pVekt.Value = ""

                Dim pServicetabellkode As New iDB2Parameter("servicetabellkode", iDB2DbType.iDB2Char)
                pServicetabellkode.Direction = ParameterDirection.InputOutput
                pServicetabellkode.Value = ""

                Dim pLeasing_utlopsdato As New iDB2Parameter("leasing_utlopsdato", iDB2DbType.iDB2Char)
                pLeasing_utlopsdato.Direction = ParameterDirection.InputOutput
                pLeasing_utlopsdato.Value = ""

                Dim pgjenkjopsverdi As New iDB2Parameter("gjenkjopsverdi", iDB2DbType.iDB2Char)
                pgjenkjopsverdi.Direction = ParameterDirection.InputOutput
                pgjenkjopsverdi.Value = ""

                Dim pPrisKmOverkjort As New iDB2Parameter("prisKmOverkjort", iDB2DbType.iDB2Char)
                pPrisKmOverkjort.Direction = ParameterDirection.InputOutput
                pPrisKmOverkjort.Value = ""

                Dim pPrisKmUnderkjort As New iDB2Parameter("prisKmUnderkjort", iDB2DbType.iDB2Char)
                pPrisKmUnderkjort.Direction = ParameterDirection.InputOutput
                pPrisKmUnderkjort.Value = ""

                Dim pklassifiseringskode_EU As New iDB2Parameter("klassifiseringskode_EU", iDB2DbType.iDB2Char)
                pklassifiseringskode_EU.Direction = ParameterDirection.InputOutput
                pklassifiseringskode_EU.Value = ""

                Dim pinnkallingskode As New iDB2Parameter("innkallingskode", iDB2DbType.iDB2Char)
                pinnkallingskode.Direction = ParameterDirection.InputOutput
                pinnkallingskode.Value = ""

                Dim pCmdRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                pCmdRetur.Direction = ParameterDirection.InputOutput
                ' Seeded as in LastInn and read back into CmdRetur.
                pCmdRetur.Value = "01"

                Dim pFeltfeil As New iDB2Parameter("feilstatuskoder", iDB2DbType.iDB2Char)
                pFeltfeil.Direction = ParameterDirection.InputOutput
                pFeltfeil.Value = ""

                With cmd.Parameters
                    .Add(pRegnr)
                    .Add(pKundenr_eier)
                    .Add(pKundenr_leaser)
                    .Add(pKundenr_bruker)
                    .Add(pKundenr_betaler)
                    .Add(pMotorvolum)
                    .Add(pMotornr)
                    .Add(pGeartype)
                    .Add(pDrivhjulskode)
                    .Add(pBiltype)
                    .Add(pBilkode)
                    .Add(putstyr_fra_imp)
                    .Add(pChassisnr)
                    .Add(pModellkode)
                    .Add(pTeknisk_modellkode)
                    .Add(pModellbetegnelse)
                    .Add(pTeknisk_modellbetegnelse)
                    .Add(pSiste_kmstand)
                    .Add(pDekkdimensjon)
                    .Add(pForste_regdato)
                    .Add(pAarsmodell)
                    .Add(pNokkelnr)
                    .Add(pSiste_verkstedbesok)
                    .Add(pServiceavtalekode)
                    .Add(pLeasingkode)
                    .Add(pServiceavtale_til_dato)
                    .Add(pInternnr)
                    .Add(pUtv_farge)
                    .Add(pInnv_farge)
                    .Add(pTypegodkjennelse)
                    .Add(pBilmerke)
                    .Add(pForsikringsselskap)
                    .Add(pbrukerkode_1)
                    .Add(pbrukerkode_2)
                    .Add(pbrukerkode_3)
                    .Add(pbrukerkode_4)
                    .Add(pbrukerkode_5)
                    .Add(pVekt)
                    .Add(pServicetabellkode)
                    .Add(pLeasing_utlopsdato)
                    .Add(pgjenkjopsverdi)
                    .Add(pPrisKmOverkjort)
                    .Add(pPrisKmUnderkjort)
                    .Add(pklassifiseringskode_EU)
                    .Add(pinnkallingskode)
                    ' Here the return code follows innkallingskode directly, so the last two
                    ' positions sit one earlier than in LastInn.
                    .Add(pCmdRetur)
                    .Add(pFeltfeil)
                End With
                ' As in LastInn, a provider error propagates and no object is returned.
                cmd.ExecuteNonQuery()

                ' The copy-back matches LastInn's except that LeasingVerdikode is not assigned.
                With bsa2008r
                    .Regnr = pRegnr.Value.ToString.Trim
                    .Kundenr_eier = pKundenr_eier.Value.ToString.Trim
                    .Kundenr_leaser = pKundenr_leaser.Value.ToString.Trim
                    .Kundenr_bruker = pKundenr_bruker.Value.ToString.Trim
                    .Kundenr_betaler = pKundenr_betaler.Value.ToString.Trim
                    .Motorvolum = pMotorvolum.Value.ToString.Trim
                    .Motornr = pMotornr.Value.ToString.Trim
                    .Geartype = pGeartype.Value.ToString.Trim
                    .Drivhjulskode = pDrivhjulskode.Value.ToString.Trim
                    .Biltype = pBiltype.Value.ToString.Trim
                    .Bilkode = pBilkode.Value.ToString.Trim
                    .utstyr_fra_imp = putstyr_fra_imp.Value.ToString.Trim
                    .Chassisnr = pChassisnr.Value.ToString.Trim
                    .Modellkode = pModellkode.Value.ToString.Trim
                    .Teknisk_modellkode = pTeknisk_modellkode.Value.ToString.Trim
                    .Modellbetegnelse = pModellbetegnelse.Value.ToString.Trim
                    .Teknisk_modellbetegnelse = pTeknisk_modellbetegnelse.Value.ToString.Trim
                    .Siste_kmstand = pSiste_kmstand.Value.ToString.Trim
                    .Dekkdimensjon = pDekkdimensjon.Value.ToString.Trim
                    .Forste_regdato = pForste_regdato.Value.ToString.Trim
                    .Aarsmodell = pAarsmodell.Value.ToString.Trim
                    .Nokkelnr = pNokkelnr.Value.ToString.Trim
                    .Siste_verkstedbesok = pSiste_verkstedbesok.Value.ToString.Trim
                    .Serviceavtalekode = pServiceavtalekode.Value.ToString.Trim
                    .Leasingkode = pLeasingkode.Value.ToString.Trim
                    .Serviceavtale_til_dato = pServiceavtale_til_dato.Value.ToString.Trim
                    .Internnr = pInternnr.Value.ToString.Trim
                    .Utv_farge = pUtv_farge.Value.ToString.Trim
                    .Innv_farge = pInnv_farge.Value.ToString.Trim
                    .Typegodkjennelse = pTypegodkjennelse.Value.ToString.Trim
                    .Bilmerke = pBilmerke.Value.ToString.Trim
                    .Forsikringsselskap = pForsikringsselskap.Value.ToString.Trim
                    .Brukerkode_1 = pbrukerkode_1.Value.ToString.Trim
                    .Brukerkode_2 = pbrukerkode_2.Value.ToString.Trim
                    .Brukerkode_3 = pbrukerkode_3.Value.ToString.Trim
                    .Brukerkode_4 = pbrukerkode_4.Value.ToString.Trim
                    .Brukerkode_5 = pbrukerkode_5.Value.ToString.Trim
                    .Vekt = pVekt.Value.ToString.Trim
                    .Servicetabellkode = pServicetabellkode.Value.ToString.Trim
                    .Leasing_utlopsdato = pLeasing_utlopsdato.Value.ToString.Trim
                    .Gjenjkopsverdi = pgjenkjopsverdi.Value.ToString.Trim
                    .PrisKmOverkjort = pPrisKmOverkjort.Value.ToString.Trim
                    .PrisKmUnderkjort = pPrisKmUnderkjort.Value.ToString.Trim
                    .Klassifiseringskode_EU = pklassifiseringskode_EU.Value.ToString.Trim
                    .Innkallingskode = pinnkallingskode.Value.ToString.Trim
                    .FeltFeil = pFeltfeil.Value.ToString.Trim
                    .CmdRetur = pCmdRetur.Value.ToString.Trim
                End With
            End With
        End Using

        Return bsa2008r
    End Function

    ''' <summary>
    ''' Sets bbkdfb to nyKode in BREG for the given registration number, with both values bound as
    ''' parameters and Nothing sent as an empty string. Unlike OppdaterRegdato and
    ''' OppdaterKilometerstand there is no bkodfb &lt;&gt; 'U' filter, so rows with that code are
    ''' updated too, and the affected row count is not examined.
    ''' </summary>
    Public Shared Sub EndreBilKode(ByVal nyKode As String, ByVal regnr As String, ByVal server As Iseries.Server)
        Dim qry As String
        Dim breg As String = SystemSettings.LibPath & ".BREG"""


        qry = "update " & breg & " set bbkdfb=? where bregfb=?"
        Using cmd As New iDB2Command
            cmd.CommandText = qry
            Dim pNyKode As New iDB2Parameter("nykode", iDB2DbType.iDB2Char)
            pNyKode.Value = If(nyKode, "")
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Value = If(regnr, "")
            ' The two ? markers are positional, so nykode must be added before regnr to follow the
            ' SET-then-WHERE order of the statement.
            cmd.Parameters.Add(pNyKode)
            cmd.Parameters.Add(pRegnr)
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the trimmed sfkdfb of the newest BSLG row, the one with the highest sseqfb, for
    ''' regnr whose skodfb is not 'U', or "" when no such row exists or the column is null.
    ''' </summary>
    Public Shared Function FakturakodeSisteSalgsekvens(ByVal regnr As String, ByVal server As Iseries.Server) As String
        Dim qry As String
        Dim retur As String = ""
        Dim bslg As String = SystemSettings.LibPath & ".BSLG"""
        qry = "select sfkdfb from " & bslg & " where sregfb=? and skodfb <> 'U' order by sseqfb desc"
        Using cmd As New iDB2Command
            cmd.CommandText = qry
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Value = If(regnr, "")
            cmd.Parameters.Add(pRegnr)
            cmd.Connection = server.Connection
            ' Only the first row of the sorted result is read, which is the newest qualifying
            ' sequence.
            Dim rdr As iDB2DataReader = cmd.ExecuteReader
            If rdr.Read Then
                ' Trim removes the padding of the fixed-length column, unlike HentSisteRegdato
                ' which returns srgdfb untrimmed.
                retur = rdr("sfkdfb").ToString.Trim
            End If
            rdr.Close()
            rdr = Nothing
        End Using
        Return retur
    End Function

    ''' <summary>
    ''' Calls dbp201R for regnr and returns a new Lagerstatus carrying the trimmed values of all
    ''' seven slots: registration number, bilstatus, lagersekvens, solgtsekvens, antallAnmerkninger,
    ''' antallstyrskoder and the return code. Everything comes back as text, including the antall
    ''' values. The result is returned whatever Returkode says and nothing is stored on a LagerBil
    ''' instance.
    ''' </summary>
    Public Shared Function SjekkLagerStatus(ByVal regnr As String, ByVal server As Iseries.Server) As Lagerstatus
        Dim dbp201r As New Lagerstatus

        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dbp201R(?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                pRegnr.Direction = ParameterDirection.InputOutput
                ' Passed without a Nothing fallback; the other six slots are blank or seeded.
                pRegnr.Value = regnr

                Dim pBilstatus As New iDB2Parameter("bilstatus", iDB2DbType.iDB2Char)
                pBilstatus.Direction = ParameterDirection.InputOutput
                pBilstatus.Value = ""

                Dim pLagersekvens As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Char)
                pLagersekvens.Direction = ParameterDirection.InputOutput
                pLagersekvens.Value = ""

                Dim pSolgtsekvens As New iDB2Parameter("solgtsekvens", iDB2DbType.iDB2Char)
                pSolgtsekvens.Direction = ParameterDirection.InputOutput
                pSolgtsekvens.Value = ""

                Dim pAntallAnmerkninger As New iDB2Parameter("antallAnmerkninger", iDB2DbType.iDB2Char)
                pAntallAnmerkninger.Direction = ParameterDirection.InputOutput
                pAntallAnmerkninger.Value = ""

                Dim pAntallStyrskode As New iDB2Parameter("antallstyrskoder", iDB2DbType.iDB2Char)
                pAntallStyrskode.Direction = ParameterDirection.InputOutput
                pAntallStyrskode.Value = ""

                Dim pCmdRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                pCmdRetur.Direction = ParameterDirection.InputOutput
                ' Seeded "01" like the other read calls; the caller reads the returned code from
                ' Lagerstatus.Returkode.
                pCmdRetur.Value = "01"

                ' Inside the outer With cmd, .Parameters refers to cmd.Parameters, and the Add
                ' order fixes dbp201R's argument order.
                With .Parameters
                    .Add(pRegnr)
                    .Add(pBilstatus)
                    .Add(pLagersekvens)
                    .Add(pSolgtsekvens)
                    .Add(pAntallAnmerkninger)
                    .Add(pAntallStyrskode)
                    .Add(pCmdRetur)
                End With
                .ExecuteNonQuery()

                ' Each property is the trimmed returned text, so a blank or null slot gives an
                ' empty string.
                With dbp201r
                    .Regnr = pRegnr.Value.ToString.Trim
                    .Bilstatus = pBilstatus.Value.ToString.Trim
                    .Lagersekvens = pLagersekvens.Value.ToString.Trim
                    .Solgtsekvens = pSolgtsekvens.Value.ToString.Trim
                    .AntallAnmerkninger = pAntallAnmerkninger.Value.ToString.Trim
                    .AntallStyrskode = pAntallStyrskode.Value.ToString.Trim
                    .Returkode = pCmdRetur.Value.ToString.Trim
                End With
            End With
        End Using

        Return dbp201r
    End Function

    ''' <summary>
    ''' Calls dbp202R with the registration number and a return-code slot, and returns the trimmed
    ''' code the slot holds afterwards. The method does not interpret the code, and any provider
    ''' error is raised to the caller.
    ''' </summary>
    Public Shared Function OpprettLager(ByVal regnr As String, ByVal server As Iseries.Server) As String
        Dim retur As String = ""

        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dbp202R(?,?)"
                .Connection = server.Connection
                Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                pRegnr.Direction = ParameterDirection.InputOutput
                pRegnr.Value = regnr

                Dim pCmdRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                pCmdRetur.Direction = ParameterDirection.InputOutput
                ' The seed "22" differs from the "01" used by the read calls; the program receives
                ' it in the same slot it writes its result into.
                pCmdRetur.Value = "22"

                With cmd.Parameters
                    .Add(pRegnr)
                    .Add(pCmdRetur)
                End With
                .ExecuteNonQuery()

                ' A DBNull in the slot becomes an empty string.
                retur = pCmdRetur.Value.ToString.Trim
            End With
        End Using

        Return retur
    End Function

    ''' <summary>
    ''' Reads one BSLG row for regnr and sale sequence, skipping rows whose skodfb is 'U', and
    ''' returns a Salgsopplysninger with only Registrerings_dato filled, from srgdfb and untrimmed.
    ''' With no matching row every property stays at its default. The sequence arrives as a string
    ''' but is bound to a decimal parameter, so it has to be numeric text.
    ''' </summary>
    Public Shared Function HentSalgsopplysninger(ByVal regnr As String, ByVal salgsekvens As String, ByVal server As Iseries.Server) As Salgsopplysninger
        Dim bslg As String
        Dim sopp As New Salgsopplysninger
        bslg = SystemSettings.LibPath & ".BSLG"""
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "select * from " & bslg & " where skodfb <> 'U' and sregfb=? and sseqfb=?"
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Value = If(regnr, "")
            Dim pSalgsekvens As New iDB2Parameter("salgsekvens", iDB2DbType.iDB2Decimal)
            pSalgsekvens.Value = salgsekvens
            cmd.Parameters.Add(pRegnr)
            ' The two parameters are positional: regnr fills the sregfb marker and the sequence
            ' fills the sseqfb marker.
            cmd.Parameters.Add(pSalgsekvens)
            Dim rdr As iDB2DataReader = cmd.ExecuteReader
            ' Only the first matching row is used.
            If rdr.Read Then
                With sopp
                    ' srgdfb is the column HentSisteRegdato reads, here taken from one chosen
                    ' sequence instead of the newest.
                    .Registrerings_dato = rdr("srgdfb").ToString
                End With
            End If
            rdr.Close()
            rdr = Nothing
        End Using

        Return sopp
    End Function

    ''' <summary>
    ''' Loads the sale record for this object's Regnr and the given sequence from dbp205R into
    ''' Me.Salgsopplysninger. The property is replaced before the call, so a call that ends with a
    ''' code other than "00", or one where ExecuteNonQuery throws, leaves an empty Salgsopplysninger
    ''' rather than the previous one.
    ''' </summary>
    Public Sub LastInnSalgsopplysninger(ByVal server As Iseries.Server, ByVal salgekvens As String)

        Me.Salgsopplysninger = New Salgsopplysninger

        ' dbp205R reads the sale record with returkode "01": regnr, salgsekvens, the sale fields in the order held here and
        ' the rest of its 32 parameters, returkode (31st) and feilstatuskoder. The fields are filled only on "00".
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dbp205R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            ' The 32 parameters are created in a loop as Char, InputOutput and blank, then added
            ' in index order; their names p0 to p31 only have to be distinct because binding is by
            ' position.
            Dim p(31) As iDB2Parameter
            For i As Integer = 0 To 31
                p(i) = New iDB2Parameter("p" & i, iDB2DbType.iDB2Char)
                p(i).Direction = ParameterDirection.InputOutput
                p(i).Value = ""
                cmd.Parameters.Add(p(i))
            Next
            ' Slots 0 and 1 carry the keys in and slot 30 is the return-code slot seeded "01";
            ' every other slot goes in blank.
            p(0).Value = Regnr
            p(1).Value = salgekvens
            p(30).Value = "01"
            cmd.ExecuteNonQuery()
            ' Only slots 0 to 7 are copied; the other outputs, including the error codes in slot
            ' 31, are not read.
            If p(30).Value.ToString.Trim = "00" Then
                With Me.Salgsopplysninger
                    ' Regnr and Salgssekvens come from what the program returns in slots 0 and 1,
                    ' trimmed, not from the arguments.
                    .Regnr = p(0).Value.ToString.Trim
                    .Salgssekvens = p(1).Value.ToString.Trim
                    .Solgt_av_selgernr = p(2).Value.ToString.Trim
                    .Solgt_dato = p(3).Value.ToString.Trim
                    .Innbytte_regnr = p(4).Value.ToString.Trim
                    .Registrerings_dato = p(5).Value.ToString.Trim
                    .Kjoperkode = p(6).Value.ToString.Trim
                    .Betalingsmåtekode = p(7).Value.ToString.Trim
                End With
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Loads the stock record for this object's Regnr and the given lagersekvens through dbp204R's
    ''' 37 positional parameters and, only when the program leaves "00" in its return-code slot,
    ''' replaces Me.Lageropplysninger with a new object holding every trimmed output. On any other
    ''' code the property keeps what it had before, which is Nothing if nothing was loaded, and the
    ''' code itself is not passed back to the caller.
    ''' </summary>
    Public Sub LastInnLageropplysninger(ByVal server As Iseries.Server, ByVal lagersekvens As String)
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dbp204R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Direction = ParameterDirection.InputOutput
            ' Me.Regnr and lagersekvens go in unchanged; everything after them is seeded blank
            ' except the return code.
            pRegnr.Value = Regnr

            Dim pLagersekvens As New iDB2Parameter("lagersekvens", iDB2DbType.iDB2Char)
            pLagersekvens.Direction = ParameterDirection.InputOutput
            pLagersekvens.Value = lagersekvens

            Dim pLagersted As New iDB2Parameter("lagersted", iDB2DbType.iDB2Char)
            pLagersted.Direction = ParameterDirection.InputOutput
            pLagersted.Value = ""

            Dim pAnsvarlig_selgernr As New iDB2Parameter("ansvarlig_selgernr", iDB2DbType.iDB2Char)
            pAnsvarlig_selgernr.Direction = ParameterDirection.InputOutput
            pAnsvarlig_selgernr.Value = ""

            Dim pBestillingsnr_importor As New iDB2Parameter("bestillingsnr_importor", iDB2DbType.iDB2Char)
            pBestillingsnr_importor.Direction = ParameterDirection.InputOutput
            pBestillingsnr_importor.Value = ""

            Dim pBestilt_dato As New iDB2Parameter("bestilt_dato", iDB2DbType.iDB2Char)
            pBestilt_dato.Direction = ParameterDirection.InputOutput
            pBestilt_dato.Value = ""

            Dim pforventet_produksjonsuke As New iDB2Parameter("forventet_produksjonsuke", iDB2DbType.iDB2Char)
            pforventet_produksjonsuke.Direction = ParameterDirection.InputOutput
            pforventet_produksjonsuke.Value = ""

            Dim pForventet_leveringsdato As New iDB2Parameter("forventet_leveringsdato", iDB2DbType.iDB2Char)
            pForventet_leveringsdato.Direction = ParameterDirection.InputOutput
            pForventet_leveringsdato.Value = ""

            Dim pFakturanr_importor As New iDB2Parameter("fakturanr_importor", iDB2DbType.iDB2Char)
            pFakturanr_importor.Direction = ParameterDirection.InputOutput
            pFakturanr_importor.Value = ""

            Dim pfakturadato_importor As New iDB2Parameter("fakturadato_importor", iDB2DbType.iDB2Char)
            pfakturadato_importor.Direction = ParameterDirection.InputOutput
            pfakturadato_importor.Value = ""

            Dim panrkommet_lager_dato As New iDB2Parameter("ankommet_lager_dato", iDB2DbType.iDB2Char)
            panrkommet_lager_dato.Direction = ParameterDirection.InputOutput
            panrkommet_lager_dato.Value = ""

            Dim pFortollet_dato As New iDB2Parameter("fortollet_dato", iDB2DbType.iDB2Char)
            pFortollet_dato.Direction = ParameterDirection.InputOutput
            pFortollet_dato.Value = ""

            Dim ptollnotanr As New iDB2Parameter("tollnotanr", iDB2DbType.iDB2Char)
            ptollnotanr.Direction = ParameterDirection.InputOutput
            ptollnotanr.Value = ""

            Dim pReservert_til_dato As New iDB2Parameter("reservert_til_dato", iDB2DbType.iDB2Char)
            pReservert_til_dato.Direction = ParameterDirection.InputOutput
            pReservert_til_dato.Value = ""

            Dim pReservert_av_selgernr As New iDB2Parameter("reservert_av_selgernr", iDB2DbType.iDB2Char)
            pReservert_av_selgernr.Direction = ParameterDirection.InputOutput
            pReservert_av_selgernr.Value = ""

            Dim pStatus As New iDB2Parameter("status", iDB2DbType.iDB2Char)
            pStatus.Direction = ParameterDirection.InputOutput
            pStatus.Value = ""

            Dim pKlargjoringskode As New iDB2Parameter("klargjoringskode", iDB2DbType.iDB2Char)
            pKlargjoringskode.Direction = ParameterDirection.InputOutput
            pKlargjoringskode.Value = ""

            Dim plokalisering As New iDB2Parameter("lokalisering", iDB2DbType.iDB2Char)
            plokalisering.Direction = ParameterDirection.InputOutput
            plokalisering.Value = ""

            Dim pForventet_pris As New iDB2Parameter("forventet_pris", iDB2DbType.iDB2Char)
            pForventet_pris.Direction = ParameterDirection.InputOutput
            pForventet_pris.Value = ""

            Dim pSalgsmelding_sendt_dato As New iDB2Parameter("salgsmelding_sendt_dato", iDB2DbType.iDB2Char)
            pSalgsmelding_sendt_dato.Direction = ParameterDirection.InputOutput
            pSalgsmelding_sendt_dato.Value = ""

            Dim pAvgitt_til_forhandler_dato As New iDB2Parameter("avgitt_til_forhandler_dato", iDB2DbType.iDB2Char)
            pAvgitt_til_forhandler_dato.Direction = ParameterDirection.InputOutput
            pAvgitt_til_forhandler_dato.Value = ""

            Dim pAvgitt_til_forhandlernr As New iDB2Parameter("avgitt_til_forhandler_nr", iDB2DbType.iDB2Char)
            pAvgitt_til_forhandlernr.Direction = ParameterDirection.InputOutput
            pAvgitt_til_forhandlernr.Value = ""

            Dim pAvbestilt_dato As New iDB2Parameter("avbestilt_dato", iDB2DbType.iDB2Char)
            pAvbestilt_dato.Direction = ParameterDirection.InputOutput
            pAvbestilt_dato.Value = ""

            Dim pProdusert_dato As New iDB2Parameter("produsert_dato", iDB2DbType.iDB2Char)
            pProdusert_dato.Direction = ParameterDirection.InputOutput
            pProdusert_dato.Value = ""

            Dim pInnpris As New iDB2Parameter("innpris", iDB2DbType.iDB2Char)
            pInnpris.Direction = ParameterDirection.InputOutput
            pInnpris.Value = ""

            Dim pBonusfraimp As New iDB2Parameter("bonusfraimp", iDB2DbType.iDB2Char)
            pBonusfraimp.Direction = ParameterDirection.InputOutput
            pBonusfraimp.Value = ""

            Dim pEngangsavgift As New iDB2Parameter("engangsavgift", iDB2DbType.iDB2Char)
            pEngangsavgift.Direction = ParameterDirection.InputOutput
            pEngangsavgift.Value = ""

            Dim pEkstra1 As New iDB2Parameter("ekstra1", iDB2DbType.iDB2Char)
            pEkstra1.Direction = ParameterDirection.InputOutput
            pEkstra1.Value = ""

            Dim pEkstra2 As New iDB2Parameter("ekstra2", iDB2DbType.iDB2Char)
            pEkstra2.Direction = ParameterDirection.InputOutput
            pEkstra2.Value = ""

            Dim pEkstra3 As New iDB2Parameter("ekstra3", iDB2DbType.iDB2Char)
            pEkstra3.Direction = ParameterDirection.InputOutput
            pEkstra3.Value = ""

            Dim pEkstra4 As New iDB2Parameter("ekstra4", iDB2DbType.iDB2Char)
            pEkstra4.Direction = ParameterDirection.InputOutput
            pEkstra4.Value = ""

            Dim pEkstra5 As New iDB2Parameter("ekstra5", iDB2DbType.iDB2Char)
            pEkstra5.Direction = ParameterDirection.InputOutput
            pEkstra5.Value = ""

            Dim pEkstra6 As New iDB2Parameter("ekstra6", iDB2DbType.iDB2Char)
            pEkstra6.Direction = ParameterDirection.InputOutput
            pEkstra6.Value = ""

            Dim pEkstra7 As New iDB2Parameter("ekstra7", iDB2DbType.iDB2Char)
            pEkstra7.Direction = ParameterDirection.InputOutput
            pEkstra7.Value = ""

            Dim pEkstra8 As New iDB2Parameter("ekstra8", iDB2DbType.iDB2Char)
            pEkstra8.Direction = ParameterDirection.InputOutput
            pEkstra8.Value = ""

            ' Seeded "01" before the call; afterwards "00" is the only code that makes the method
            ' store anything.
            Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            pReturkode.Direction = ParameterDirection.InputOutput
            pReturkode.Value = "01"

            ' The error-status slot is the last argument; its value reaches the caller only
            ' through Lageropplysninger.Feilstatuskoder, and therefore only on "00".
            Dim pFeilstatuser As New iDB2Parameter("feilstatuser", iDB2DbType.iDB2Char)
            pFeilstatuser.Direction = ParameterDirection.InputOutput
            pFeilstatuser.Value = ""

            ' The Add order below is dbp204R's argument order, with the eight Ekstra slots placed
            ' between engangsavgift and the return code.
            With cmd.Parameters
                .Add(pRegnr)
                .Add(pLagersekvens)
                .Add(pLagersted)
                .Add(pAnsvarlig_selgernr)
                .Add(pBestillingsnr_importor)
                .Add(pBestilt_dato)
                .Add(pforventet_produksjonsuke)
                .Add(pForventet_leveringsdato)
                .Add(pFakturanr_importor)
                .Add(pfakturadato_importor)
                .Add(panrkommet_lager_dato)
                .Add(pFortollet_dato)
                .Add(ptollnotanr)
                .Add(pReservert_til_dato)
                .Add(pReservert_av_selgernr)
                .Add(pStatus)
                .Add(pKlargjoringskode)
                .Add(plokalisering)
                .Add(pForventet_pris)
                .Add(pSalgsmelding_sendt_dato)
                .Add(pAvgitt_til_forhandler_dato)
                .Add(pAvgitt_til_forhandlernr)
                .Add(pAvbestilt_dato)
                .Add(pProdusert_dato)
                .Add(pInnpris)
                .Add(pBonusfraimp)
                .Add(pEngangsavgift)
                .Add(pEkstra1)
                .Add(pEkstra2)
                .Add(pEkstra3)
                .Add(pEkstra4)
                .Add(pEkstra5)
                .Add(pEkstra6)
                .Add(pEkstra7)
                .Add(pEkstra8)
                .Add(pReturkode)
                .Add(pFeilstatuser)
            End With
            ' A provider error propagates and leaves Lageropplysninger untouched, because the
            ' property is only assigned after this call returns "00".
            cmd.ExecuteNonQuery()

            ' Comparing the trimmed text means padding in the Char slot does not prevent a match.
            If pReturkode.Value.ToString.Trim = "00" Then
                ' A new object is created on each successful load, so fields from an earlier load
                ' never mix with the current one.
                Me.Lageropplysninger = New Lageropplysninger

                With Me.Lageropplysninger
                    .Regnr = pRegnr.Value.ToString.Trim
                    .Lagersekvens = pLagersekvens.Value.ToString.Trim
                    .Lagersted = pLagersted.Value.ToString.Trim
                    .Ansvarlig_selgernr = pAnsvarlig_selgernr.Value.ToString.Trim
                    .Bestillingsnr_importor = pBestillingsnr_importor.Value.ToString.Trim
                    .Bestilt_dato = pBestilt_dato.Value.ToString.Trim
                    .forventet_produksjonsuke = pforventet_produksjonsuke.Value.ToString.Trim
                    .Forventet_leveringsdato = pForventet_leveringsdato.Value.ToString.Trim
                    .Fakturanr_importor = pFakturanr_importor.Value.ToString.Trim
                    .Fakturadato_importor = pfakturadato_importor.Value.ToString.Trim
                    .Ankommet_lager_dato = panrkommet_lager_dato.Value.ToString.Trim
                    .Fortollet_dato = pFortollet_dato.Value.ToString.Trim
                    .Tollnotanr = ptollnotanr.Value.ToString.Trim
                    .Reservert_til_dato = pReservert_til_dato.Value.ToString.Trim
                    .Reservert_av_selgernr = pReservert_av_selgernr.Value.ToString.Trim
                    .Status = pStatus.Value.ToString.Trim
                    .Klargjoringskode = pKlargjoringskode.Value.ToString.Trim
                    .Lokalisering = plokalisering.Value.ToString.Trim
                    .Forventet_pris = pForventet_pris.Value.ToString.Trim
                    .Salgsmelding_sendt_dato = pSalgsmelding_sendt_dato.Value.ToString.Trim
                    .Avgitt_til_forhandler_dato = pAvgitt_til_forhandler_dato.Value.ToString.Trim
                    .Avgitt_til_forhandlernr = pAvgitt_til_forhandlernr.Value.ToString.Trim
                    .Avbestilt_dato = pAvbestilt_dato.Value.ToString.Trim
                    .Produsert_dato = pProdusert_dato.Value.ToString.Trim
                    .Innpris = pInnpris.Value.ToString.Trim
                    .BonusFraImportor = pBonusfraimp.Value.ToString.Trim
                    .Engangsavgift = pEngangsavgift.Value.ToString.Trim
                    .Ekstra1 = pEkstra1.Value.ToString.Trim
                    .Ekstra2 = pEkstra2.Value.ToString.Trim
                    .Ekstra3 = pEkstra3.Value.ToString.Trim
                    .Ekstra4 = pEkstra4.Value.ToString.Trim
                    .Ekstra5 = pEkstra5.Value.ToString.Trim
                    .Ekstra6 = pEkstra6.Value.ToString.Trim
                    .Ekstra7 = pEkstra7.Value.ToString.Trim
                    .Ekstra8 = pEkstra8.Value.ToString.Trim
                    ' Because this branch only runs when the trimmed code is "00", the stored
                    ' Returkode is always "00".
                    .Returkode = pReturkode.Value.ToString.Trim
                    .Feilstatuskoder = pFeilstatuser.Value.ToString.Trim
                End With
            End If


        End Using

    End Sub
End Class


End Namespace
