' Looks up one vehicle's registry record by registration number on an IBM i server and copies it
' into an AutosysData object. One stored procedure is called through the iSeries DB2 provider with
' two parameters that it can both read and write. The first row of the result is read column by
' column into matching properties, and every value stays text. The object is created before the
' call, so the caller always gets an instance back. Funnet is set True only when a row arrived, so
' callers should test it before using the other fields.
Imports IBM.Data.DB2.iSeries

Namespace AutoSys

''' <summary>
''' Holds only a shared method, so it is used without creating an instance.
''' </summary>
Public Class IxneRays
    ''' <summary>
    ''' Runs on the connection held by server as it is given: nothing here opens or closes it. With
    ''' no row the result is a new AutosysData that carries only what its constructor set, with
    ''' FraSystem and Funnet untouched.
    ''' </summary>
    Public Shared Function HentAutoSysData(regnr As String, server As Iseries.Server) As AutosysData
        ' Created before the call so that the "not found" case still returns a usable object
        ' instead of Nothing.
        Dim tmp_autosys As New AutosysData

        Using cmd As New iDB2Command
            ' The two ? markers are bound by position, in the order the parameters are added
            ' below: first regnr, then returkode.
            cmd.CommandText = "call ixneRa.dtp2081r(?,?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            ' InputOutput lets the procedure write the registration number back, but the value
            ' written back is never read here.
            p1.Direction = ParameterDirection.InputOutput
            p1.Value = regnr
            Dim p2 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            p2.Direction = ParameterDirection.InputOutput
            ' The return code starts as "21" and is not read after the call, so success is judged
            ' only by whether a row comes back.
            p2.Value = "21"
            cmd.Parameters.Add(p1)
            cmd.Parameters.Add(p2)

            Dim reader As iDB2DataReader = cmd.ExecuteReader

            ' Only the first row is used: if the procedure returns more, the others are ignored
            ' when the reader is closed.
            If reader.Read Then
                With tmp_autosys
                    ' This is the only place Funnet is set True, which marks that the fields below
                    ' came from the database.
                    .Funnet = True

                    ' ------------------------------------------------------------
                    ' Autosys verdier
                    ' ------------------------------------------------------------
                    Dim Tmp_Regnr As String = reader("TOTREG").ToString.Trim
                    ' Every column is read by name, so a renamed or missing column raises an
                    ' exception instead of leaving a field empty. ToString turns a database NULL
                    ' (DBNull) into an empty string. Trim strips the blank padding of fixed-width
                    ' char columns.
                    .Regnr = Tmp_Regnr
                    Dim tmp_understellsnr As String = reader("TOTUNI").ToString.Trim
                    .Understellsnr = tmp_understellsnr
                    ' The model year is kept as the text the procedure returns, with no conversion
                    ' to a number.
                    Dim tmp_aarsmodell As String = reader("TOTAMD").ToString.Trim
                    .Aarsmodell = tmp_aarsmodell
                    ' Dates such as this one, the inspection dates and the deregistration date are
                    ' stored as raw strings. Any parsing or formatting is left to whoever reads
                    ' AutosysData.
                    Dim tmp_Forste_Regdato_Norge As String = reader("TOTRFN").ToString.Trim
                    .ForsteRegdatoNorge = tmp_Forste_Regdato_Norge
                    Dim tmp_Farge As String = reader("TOTFRG").ToString.Trim
                    .Farge = tmp_Farge
                    Dim tmp_Merkekode As String = reader("TOTMRK").ToString.Trim
                    .Merkekode = tmp_Merkekode
                    Dim tmp_Merketekst As String = reader("TOTMRT").ToString.Trim
                    .Merketekst = tmp_Merketekst
                    Dim tmp_Modellbetegnelse As String = reader("TOTMBT").ToString.Trim
                    .Modellbetegnelse = tmp_Modellbetegnelse
                    Dim tmp_biltype As String = reader("TOTBTP").ToString.Trim
                    .Biltype = tmp_biltype
                    Dim tmp_Typebetegnelse As String = reader("TOTTBT").ToString.Trim
                    .Typebetegnelse = tmp_Typebetegnelse
                    Dim tmp_Kjoretoygruppe As String = reader("TOTKGR").ToString.Trim
                    .Kjoretoygruppe = tmp_Kjoretoygruppe
                    Dim tmp_Motorytelse As String = reader("TOTMYT").ToString.Trim
                    .Motorytelse = tmp_Motorytelse
                    Dim tmp_Slagvolum As String = reader("TOTSVO").ToString.Trim
                    ' Size, weight and count columns such as this one are kept as text too, so
                    ' empty or non-numeric values pass through without error.
                    .Slagvolum = tmp_Slagvolum
                    Dim tmp_Drivstoffkode As String = reader("TOTDSK").ToString.Trim
                    .Drivstoffkode = tmp_Drivstoffkode
                    Dim tmp_Drivstoff As String = reader("TOTDST").ToString.Trim
                    .Drivstoff = tmp_Drivstoff
                    Dim tmp_Lengde As String = reader("TOTLEN").ToString.Trim
                    .Lengde = tmp_Lengde
                    Dim tmp_Bredde As String = reader("TOTBRE").ToString.Trim
                    .Bredde = tmp_Bredde
                    Dim tmp_DekkdimensjonForan As String = reader("TOTSDF").ToString.Trim
                    .DekkdimensjonForan = tmp_DekkdimensjonForan
                    Dim tmp_DekkdimensjonBak As String = reader("TOTSDB").ToString.Trim
                    .DekkdimensjonBak = tmp_DekkdimensjonBak
                    Dim tmp_FelgdimensjonForan As String = reader("TOTSFF").ToString.Trim
                    .FelgdimensjonForan = tmp_FelgdimensjonForan
                    Dim tmp_FelgdimensjonBak As String = reader("TOTSFB").ToString.Trim
                    .FelgdimensjonBak = tmp_FelgdimensjonBak
                    Dim tmp_Li_Foran As String = reader("TOTMLF").ToString.Trim
                    .LiForan = tmp_Li_Foran
                    Dim tmp_Li_Bak As String = reader("TOTMLB").ToString.Trim
                    ' The property name is used exactly as it stands, including its lowercase
                    ' first letter.
                    .liBak = tmp_Li_Bak
                    Dim tmp_Minhast_Foran As String = reader("TOTMHF").ToString.Trim
                    .MinHastForan = tmp_Minhast_Foran
                    Dim tmp_Minhast_Bak As String = reader("TOTMHB").ToString.Trim
                    .MinHastBak = tmp_Minhast_Bak
                    Dim tmp_Min_Innpress_Foran As String = reader("TOTMIF").ToString.Trim
                    .MinInnpressForan = tmp_Min_Innpress_Foran
                    Dim tmp_Min_Innpress_Bak As String = reader("TOTMIB").ToString.Trim
                    .MinInnpressBak = tmp_Min_Innpress_Bak
                    Dim tmp_Maks_Sporb_Foran As String = reader("TOTMSF").ToString.Trim
                    .MaksSporvForan = tmp_Maks_Sporb_Foran
                    Dim tmp_Maks_Sporb_Bak As String = reader("TOTMSB").ToString.Trim
                    .MaksSporvBak = tmp_Maks_Sporb_Bak
                    Dim tmp_Totalvekt As String = reader("TOTTVK").ToString.Trim
                    .Totalvekt = tmp_Totalvekt
                    Dim tmp_Egenvekt As String = reader("TOTEVK").ToString.Trim
                    .Egenvekt = tmp_Egenvekt
                    Dim tmp_Tilh_kult_Framelast As String = reader("TOTTFL").ToString.Trim
                    .TillattForakselLast = tmp_Tilh_kult_Framelast
                    Dim tmp_Tilh_kult_Belast As String = reader("TOTTBL").ToString.Trim
                    .TillattBakakselLast = tmp_Tilh_kult_Belast
                    Dim tmp_Variant As String = reader("TOTVAT").ToString.Trim
                    ' Variant is a reserved keyword in VB.NET, which is why the property carries a
                    ' trailing underscore.
                    .Variant_ = tmp_Variant
                    Dim tmp_Versjon As String = reader("TOTVER").ToString.Trim
                    .Versjon = tmp_Versjon
                    Dim tmp_bruktimp As String = reader("TOTBIM").ToString.Trim
                    .Bruktimportert = tmp_bruktimp
                    Dim tmp_bruktimp2 As String = reader("TOTBIT").ToString.Trim
                    .Bruktimportert2 = tmp_bruktimp2
                    Dim tmp_avreg_dato As String = reader("TOTARD").ToString.Trim
                    .AvregDato = tmp_avreg_dato
                    Dim tmp_antall_aksler As String = reader("TOTAKA").ToString.Trim
                    .AntallAksler = tmp_antall_aksler
                    Dim tmp_antall_aksler_med_drift As String = reader("TOTAKD").ToString.Trim
                    .AntallAkslerMedDrift = tmp_antall_aksler_med_drift
                    Dim TL2Tilh_Vekt_Med_Brems As String = reader("TOTTVM").ToString.Trim
                    ' Towing limits, coupling length and train weight are copied one to one from
                    ' their columns, like every other field in this block.
                    .TilhengerVektMedBrems = TL2Tilh_Vekt_Med_Brems
                    Dim TL2Tilh_Vekt_UtenBrems As String = reader("TOTTVU").ToString.Trim
                    .TilhengerVektUtenBrems = TL2Tilh_Vekt_UtenBrems
                    Dim TL2Lengdetil_Tilh_Koblng As String = reader("TOTTLE").ToString.Trim
                    .LengdeTilTilhengerkobling = TL2Lengdetil_Tilh_Koblng
                    Dim tmp_Maks_Belast_Tilhenger As String = reader("TOTTMB").ToString.Trim
                    .MaksBelastningTilhenger = tmp_Maks_Belast_Tilhenger
                    Dim tmp_Maks_Taklast As String = reader("TOTMTL").ToString.Trim
                    .MaksTaklast = tmp_Maks_Taklast
                    Dim TL2Vogntogvekt As String = reader("TOTVTV").ToString.Trim
                    .VogntogVekt = TL2Vogntogvekt
                    Dim TL2Ytelsmaal_Kode As String = reader("TOTYMK").ToString.Trim
                    .YtelsesmaalKode = TL2Ytelsmaal_Kode
                    Dim TL2Ytelsmaal_Tekst As String = reader("TOTYMT").ToString.Trim
                    .YtelsesmaalTekst = TL2Ytelsmaal_Tekst
                    Dim tmp_PKKDato_Sist_Godkj As String = reader("TOTSPK").ToString.Trim
                    .PKKDatoSistGodkjent = tmp_PKKDato_Sist_Godkj
                    Dim tmp_PKKDato_Neste_Frist As String = reader("TOTNPK").ToString.Trim
                    .PKKDatoNesteFrist = tmp_PKKDato_Neste_Frist
                    Dim tmp_Siste_Regdato_Norge As String = reader("TOTSRD").ToString.Trim
                    .SistRegdato = tmp_Siste_Regdato_Norge
                    Dim tmp_Reg1Almind_Dag As String = reader("TOTRMD").ToString.Trim
                    .Reg1GmndDag = tmp_Reg1Almind_Dag
                    Dim tmp_Co2Utslipp As String = reader("TOTCO2").ToString.Trim
                    .Co2Utslipp = tmp_Co2Utslipp
                    Dim tmp_EuroNorm As String = reader("TOTEUN").ToString.Trim
                    .EuroNorm = tmp_EuroNorm
                    Dim tmp_Sitteplasser_Totalt As String = reader("TOTSPT").ToString.Trim
                    .SitteplasserTotalt = tmp_Sitteplasser_Totalt
                    Dim tmp_Fabm_Partikkelfilter As String = reader("TOTFPF").ToString.Trim
                    .FabmontertPartikkelfilter = tmp_Fabm_Partikkelfilter
                    Dim tmp_Fabm_Partikkelfilter2 As String = reader("TOTFPT").ToString.Trim
                    .FabmontertPartikkelfilter2 = tmp_Fabm_Partikkelfilter2
                    Dim tmp_Typegodkjenningsnr As String = reader("TOTTGN").ToString.Trim
                    .Typegodkjenningsnr = tmp_Typegodkjenningsnr
                    Dim tmp_EuHovednr As String = reader("TOTEUH").ToString.Trim
                    .EuHovednr = tmp_EuHovednr
                    Dim tmp_Rammekaross As String = reader("TOTRKA").ToString.Trim
                    .Rammekarosseri = tmp_Rammekaross
                    Dim tmp_Motormerking As String = reader("TOTMMR").ToString.Trim
                    .Motormerking = tmp_Motormerking
                    Dim tmp_Girkasse As String = reader("TOTGKS").ToString.Trim
                    .Girkasse = tmp_Girkasse
                    Dim tmp_Stand_DBA As String = reader("TOTDBA").ToString.Trim
                    .StanddBa = tmp_Stand_DBA
                    Dim tmp_Omdreininger As String = reader("TOTOMD").ToString.Trim
                    .Omdreininger = tmp_Omdreininger
                    Dim tmp_GyldfraU_Nr As String = reader("TOTGUN").ToString.Trim
                    .GyldigFraUnr = tmp_GyldfraU_Nr
                    Dim tmp_DrivendeHjul As String = reader("TOTDHJ").ToString.Trim
                    .DrivendeHjul = tmp_DrivendeHjul
                    Dim tmp_VognkortAnm As String = reader("TOTVKA").ToString.Trim
                    .VognkortAnm = tmp_VognkortAnm
                    Dim tmp_IdentitetAnm As String = reader("TOTIDA").ToString.Trim
                    .IdentitetAnm = tmp_IdentitetAnm
                    ' ------------------------------------------------------------
                    ' sett fragsystem
                    ' ------------------------------------------------------------
                    .FraSystem = "AutoSys"
                End With
                ' Assigning to the function name sets the same object that the final Return gives
                ' back, so both paths return tmp_autosys.
                HentAutoSysData = tmp_autosys
            End If

            ' Closing the reader releases the result set before the command is disposed at End
            ' Using. Setting it to Nothing has no further effect.
            reader.Close()
            reader = Nothing
        End Using

        ' Returns the filled object when a row was found, otherwise the fresh one whose Funnet was
        ' never set True.
        Return tmp_autosys

    End Function


End Class

End Namespace
