' Saves the detail record held in Opplysninger of the enclosing Bil by calling a stored procedure
' on an IBM i database through the iDB2 provider, and declares small data holders nested in Bil.
' Both save methods follow the same path: turn a Nothing Servicetabellkode into "", build one
' InputOutput char parameter per field with LagParameter on the given Server, add them in the
' fixed order the unnamed markers expect, execute, then read feilstatuskoder and returkode back
' into a BilOpplysningerFeilkoder. They read and partly write the shared Opplysninger state of the
' Bil instance and depend on the caller's Server for both the connection and the parameter
' factory. FormaterDatostring reorders an eight-character string, and the nested classes carry
' values with no logic beyond defaults.
Imports System.Data.OleDb
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Imports RentaTec.ClassFirmaBileier
Imports Newtonsoft.Json.Linq


Partial Public Class Biladministrasjon
    Partial Public Class Bil

        ''' <summary>
        ''' Sends every field of Opplysninger to ixneRa.dbp2031R in one call and returns the error
        ''' codes the procedure reports. Database exceptions are not caught here and reach the
        ''' caller. The command is disposed either way, but server.Connection is not opened or
        ''' closed here, so it must already be usable.
        ''' </summary>
        Public Function LagreBilOpplysninger(ByVal server As Server) As BilOpplysningerFeilkoder

            ' This writes back into Opplysninger, so the empty string stays on the object after
            ' the call returns. It only ensures the servicetabellkode parameter gets "" instead of
            ' Nothing. Every other field is passed exactly as it is held, Nothing included, with
            ' no trimming or conversion.
            If Opplysninger.Servicetabellkode Is Nothing Then Opplysninger.Servicetabellkode = ""

            Dim LagreBilOpplysninger_Err As New BilOpplysningerFeilkoder()

            Dim Sqlstr As String

            ' Counts as 9 + 9 + 9 + 9 + 12 = 48 markers, one for each parameter added below. The
            ' markers are unnamed, so the procedure receives values in the order the parameters
            ' are added, not by the names given to LagParameter. Adding or removing a field means
            ' changing this count and the Add order together.
            Sqlstr = "call ixneRa.dbp2031R(?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?,?,?,?)"

            Using command As New iDB2Command()
                command.CommandText = Sqlstr
                command.Connection = server.Connection

                ' Server here resolves to the server argument, because Visual Basic names are
                ' case-insensitive and the parameter shadows the type name. Each parameter is
                ' InputOutput and typed iDB2Char, so the procedure gets every value as text,
                ' whatever the field means.
                Dim p_regnr As iDB2Parameter = Server.LagParameter("regnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Regnr)

                ' The four customer numbers go in the order eier, leaser, bruker, betaler.
                ' Swapping two of their Add calls below would store one role's customer under
                ' another role without any error.
                Dim p_kundeeier As iDB2Parameter = Server.LagParameter("kundenr_eier", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_eier)
                Dim p_kundeleasinggiver As iDB2Parameter = Server.LagParameter("kundenr_leaser", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_leaser)
                Dim p_kundebruker As iDB2Parameter = Server.LagParameter("kundenr_bruker", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_bruker)
                Dim p_kundebetaler As iDB2Parameter = Server.LagParameter("kundenr_betaler", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_betaler)
                Dim p_motorvolum As iDB2Parameter = Server.LagParameter("motorvolum", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Motorvolum)
                Dim p_motornr As iDB2Parameter = Server.LagParameter("motornr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Motornr)
                Dim p_geartype As iDB2Parameter = Server.LagParameter("geartype", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Geartype)
                Dim p_drivhjulskode As iDB2Parameter = Server.LagParameter("drivhjulskode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Drivhjulskode)

                Dim p_biltype As iDB2Parameter = Server.LagParameter("biltype", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Biltype)
                Dim p_bilkode As iDB2Parameter = Server.LagParameter("bilkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Bilkode)

                ' The string passed to LagParameter can differ from the Opplysninger property
                ' name, as with utstyr_fra_importor and utstyr_fra_imp. That is harmless because
                ' only the position counts for binding.
                Dim p_utstyr_importor As iDB2Parameter = Server.LagParameter("utstyr_fra_importor", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.utstyr_fra_imp)
                Dim p_chassinr As iDB2Parameter = Server.LagParameter("chassisnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Chassisnr)
                Dim p_modellkode As iDB2Parameter = Server.LagParameter("modellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Modellkode)
                Dim p_teknisk_modellkode As iDB2Parameter = Server.LagParameter("teknisk_modellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Teknisk_modellkode)
                Dim p_modellbetegnelsen As iDB2Parameter = Server.LagParameter("modellbetegnelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Modellbetegnelse)
                Dim p_teknisk_modellbetegnelsen As iDB2Parameter = Server.LagParameter("teknisk_modellbetegnelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Teknisk_modellbetegnelse)
                ' Km reading, first registration date, model year and the dates further down are
                ' also sent as char. Any number or date format the procedure expects must already
                ' be in the Opplysninger strings, because this method converts nothing.
                Dim p_kmstand As iDB2Parameter = Server.LagParameter("siste_kmstand", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Siste_kmstand)
                Dim p_dekkdimensjon As iDB2Parameter = Server.LagParameter("dekkdimensjon", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Dekkdimensjon)
                Dim p_regdato As iDB2Parameter = Server.LagParameter("forste_regdato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Forste_regdato)
                Dim p_aarsmodell As iDB2Parameter = Server.LagParameter("aarsmodell", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Aarsmodell)
                Dim p_nokkelnr As iDB2Parameter = Server.LagParameter("nokkelnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Nokkelnr)
                Dim p_sisteverkstedbesok As iDB2Parameter = Server.LagParameter("siste_verk_besok", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Siste_verkstedbesok)
                Dim p_serviceavtalekode As iDB2Parameter = Server.LagParameter("serviceavtkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Serviceavtalekode)
                Dim p_leasingkode As iDB2Parameter = Server.LagParameter("leasingkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Leasingkode)
                Dim p_serviceavtaletildato As iDB2Parameter = Server.LagParameter("serviceavt_til_dato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Serviceavtale_til_dato)
                Dim p_internnr As iDB2Parameter = Server.LagParameter("internnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Internnr)
                Dim p_Utv_farge As iDB2Parameter = Server.LagParameter("utv_farge", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Utv_farge)
                Dim p_Innv_farge As iDB2Parameter = Server.LagParameter("innv_farge", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Innv_farge)

                Dim p_Typegodkjennelse As iDB2Parameter = Server.LagParameter("typegodkjennelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Typegodkjennelse)
                Dim p_Bilmerke As iDB2Parameter = Server.LagParameter("bilmerke", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Bilmerke)

                Dim p_Forsikringsselskap As iDB2Parameter = Server.LagParameter("forsikringselskap", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Forsikringsselskap)

                Dim p_Brukerkode_1 As iDB2Parameter = Server.LagParameter("brukerkode_1", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_1)

                Dim p_Brukerkode_2 As iDB2Parameter = Server.LagParameter("brukerkode_2", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_2)

                Dim p_Brukerkode_3 As iDB2Parameter = Server.LagParameter("brukerkode_3", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_3)

                Dim p_Brukerkode_4 As iDB2Parameter = Server.LagParameter("brukerkode_4", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_4)

                Dim p_Brukerkode_5 As iDB2Parameter = Server.LagParameter("brukerkode_5", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_5)

                Dim p_Vekt As iDB2Parameter = Server.LagParameter("vekt", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Vekt)

                Dim p_Servicetabellkode As iDB2Parameter = Server.LagParameter("servicetabellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Servicetabellkode)

                Dim p_Leasing_utlopsdato As iDB2Parameter = Server.LagParameter("leasing_utlopsdato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Leasing_utlopsdato)

                ' Buy-back value and the two per-km prices are also passed as text, not as
                ' decimals, so their format is whatever Opplysninger holds.
                Dim p_Gjenjkopsverdi As iDB2Parameter = Server.LagParameter("gjenkjopsverdi", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Gjenjkopsverdi)
                Dim p_PrisKmOverkjort As iDB2Parameter = Server.LagParameter("priskmoverkjort", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.PrisKmOverkjort)
                Dim p_PrisKmUnder As iDB2Parameter = Server.LagParameter("priskmunderkjort", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.PrisKmUnderkjort)

                Dim p_Klasskat_EU As iDB2Parameter = Server.LagParameter("klasskode_eu", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Klassifiseringskode_EU)

                Dim p_Innkallingskode As iDB2Parameter = Server.LagParameter("innkallingskode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Innkallingskode)

                ' LeasingVerdikode is the only input that LagreBilOpplysninger_old does not send.
                ' It sits after innkallingskode and before the two status parameters, which makes
                ' it the 46th marker.
                Dim p_leasingVerdikode As iDB2Parameter = Server.LagParameter("leasingVerdikode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.LeasingVerdikode)

                ' returkode starts at "21", and any trimmed value other than "00" after the call
                ' marks an error. If the procedure never writes this parameter, the initial "21"
                ' survives and the result is still flagged. For example, "00  " trims to "00" and
                ' is not flagged, while "21" is.
                Dim p_returkode As iDB2Parameter = Server.LagParameter("returkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, "21")
                ' feilstatuskoder starts empty and is an in/out slot for the procedure's
                ' error-code text. That text is parsed after the call by
                ' LesBilOpplysningFeilkoder.
                Dim p_feilstatuskoder As iDB2Parameter = Server.LagParameter("feilstatuskoder", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, "")

                ' The order of these Add calls is the contract with the procedure's parameter
                ' list: position n here fills marker n in Sqlstr. Inserting a field in the wrong
                ' place shifts every later value into the wrong column, and the mismatch is not
                ' visible on this side.
                With command.Parameters
                    .Add(p_regnr)

                    .Add(p_kundeeier)
                    .Add(p_kundeleasinggiver)
                    .Add(p_kundebruker)
                    .Add(p_kundebetaler)
                    .Add(p_motorvolum)
                    .Add(p_motornr)
                    .Add(p_geartype)
                    .Add(p_drivhjulskode)

                    .Add(p_biltype)
                    .Add(p_bilkode)

                    .Add(p_utstyr_importor)
                    .Add(p_chassinr)
                    .Add(p_modellkode)
                    .Add(p_teknisk_modellkode)
                    .Add(p_modellbetegnelsen)
                    .Add(p_teknisk_modellbetegnelsen)
                    .Add(p_kmstand)
                    .Add(p_dekkdimensjon)
                    .Add(p_regdato)
                    .Add(p_aarsmodell)
                    .Add(p_nokkelnr)
                    .Add(p_sisteverkstedbesok)
                    .Add(p_serviceavtalekode)
                    .Add(p_leasingkode)
                    .Add(p_serviceavtaletildato)
                    .Add(p_internnr)
                    .Add(p_Utv_farge)
                    .Add(p_Innv_farge)

                    .Add(p_Typegodkjennelse)
                    .Add(p_Bilmerke)

                    .Add(p_Forsikringsselskap)
                    .Add(p_Brukerkode_1)
                    .Add(p_Brukerkode_2)
                    .Add(p_Brukerkode_3)
                    .Add(p_Brukerkode_4)
                    .Add(p_Brukerkode_5)

                    .Add(p_Vekt)

                    .Add(p_Servicetabellkode)

                    .Add(p_Leasing_utlopsdato)

                    .Add(p_Gjenjkopsverdi)
                    .Add(p_PrisKmOverkjort)
                    .Add(p_PrisKmUnder)

                    .Add(p_Klasskat_EU)

                    .Add(p_Innkallingskode)
                    ' leasingVerdikode, returkode and feilstatuskoder are the 46th, 47th and 48th
                    ' parameters. The two status parameters are read back through their own
                    ' variables, so only the procedure side depends on them being last.
                    .Add(p_leasingVerdikode)

                    .Add(p_returkode)
                    .Add(p_feilstatuskoder)

                End With
                ' The results are read from the parameter objects themselves after this call. That
                ' works only because they were created InputOutput, so the procedure's values
                ' replace the ones sent.
                command.ExecuteNonQuery()

                ' Assigning to the function name sets the return value. It must happen before the
                ' next line, which sets a flag on this object and would fail on Nothing if the
                ' order were reversed.
                LagreBilOpplysninger = LesBilOpplysningFeilkoder(p_feilstatuskoder.Value.ToString())
                ' This only ever sets FeilFinnes to True and never clears it. With "00" the flag
                ' keeps whatever LesBilOpplysningFeilkoder produced from the status text, so an
                ' error can still be reported through feilstatuskoder alone.
                If p_returkode.Value.ToString().Trim() <> "00" Then LagreBilOpplysninger.FeilFinnes = True


            End Using

        End Function

        ''' <summary>
        ''' Same steps as LagreBilOpplysninger but calls ixneRa.dbp203R, which takes 47 parameters
        ''' and has no LeasingVerdikode. The returkode rule and the error parsing are identical.
        ''' </summary>
        Public Function LagreBilOpplysninger_old(ByVal server As Server) As BilOpplysningerFeilkoder

            ' This has the same write-back effect on Opplysninger as in LagreBilOpplysninger.
            If Opplysninger.Servicetabellkode Is Nothing Then Opplysninger.Servicetabellkode = ""

            Dim LagreBilOpplysninger_Err As New BilOpplysningerFeilkoder()

            Dim Sqlstr As String

            ' Counts as 9 + 9 + 9 + 9 + 11 = 47 markers, which must match the 47 Add calls below
            ' in number and order.
            Sqlstr = "call ixneRa.dbp203R(?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?" & _
               ",?,?,?,?,?,?,?,?,?,?,?)"

            Using command As New iDB2Command()
                command.CommandText = Sqlstr
                command.Connection = server.Connection

                Dim p_regnr As iDB2Parameter = Server.LagParameter("regnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Regnr)

                Dim p_kundeeier As iDB2Parameter = Server.LagParameter("kundenr_eier", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_eier)
                Dim p_kundeleasinggiver As iDB2Parameter = Server.LagParameter("kundenr_leaser", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_leaser)
                Dim p_kundebruker As iDB2Parameter = Server.LagParameter("kundenr_bruker", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_bruker)
                Dim p_kundebetaler As iDB2Parameter = Server.LagParameter("kundenr_betaler", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Kundenr_betaler)
                Dim p_motorvolum As iDB2Parameter = Server.LagParameter("motorvolum", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Motorvolum)
                Dim p_motornr As iDB2Parameter = Server.LagParameter("motornr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Motornr)
                Dim p_geartype As iDB2Parameter = Server.LagParameter("geartype", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Geartype)
                Dim p_drivhjulskode As iDB2Parameter = Server.LagParameter("drivhjulskode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Drivhjulskode)

                Dim p_biltype As iDB2Parameter = Server.LagParameter("biltype", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Biltype)
                Dim p_bilkode As iDB2Parameter = Server.LagParameter("bilkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Bilkode)

                Dim p_utstyr_importor As iDB2Parameter = Server.LagParameter("utstyr_fra_importor", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.utstyr_fra_imp)
                Dim p_chassinr As iDB2Parameter = Server.LagParameter("chassisnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Chassisnr)
                Dim p_modellkode As iDB2Parameter = Server.LagParameter("modellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Modellkode)
                Dim p_teknisk_modellkode As iDB2Parameter = Server.LagParameter("teknisk_modellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Teknisk_modellkode)
                Dim p_modellbetegnelsen As iDB2Parameter = Server.LagParameter("modellbetegnelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Modellbetegnelse)
                Dim p_teknisk_modellbetegnelsen As iDB2Parameter = Server.LagParameter("teknisk_modellbetegnelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Teknisk_modellbetegnelse)
                Dim p_kmstand As iDB2Parameter = Server.LagParameter("siste_kmstand", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Siste_kmstand)
                Dim p_dekkdimensjon As iDB2Parameter = Server.LagParameter("dekkdimensjon", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Dekkdimensjon)
                Dim p_regdato As iDB2Parameter = Server.LagParameter("forste_regdato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Forste_regdato)
                Dim p_aarsmodell As iDB2Parameter = Server.LagParameter("aarsmodell", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Aarsmodell)
                Dim p_nokkelnr As iDB2Parameter = Server.LagParameter("nokkelnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Nokkelnr)
                Dim p_sisteverkstedbesok As iDB2Parameter = Server.LagParameter("siste_verk_besok", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Siste_verkstedbesok)
                Dim p_serviceavtalekode As iDB2Parameter = Server.LagParameter("serviceavtkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Serviceavtalekode)
                Dim p_leasingkode As iDB2Parameter = Server.LagParameter("leasingkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Leasingkode)
                Dim p_serviceavtaletildato As iDB2Parameter = Server.LagParameter("serviceavt_til_dato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Serviceavtale_til_dato)
                Dim p_internnr As iDB2Parameter = Server.LagParameter("internnr", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Internnr)
                Dim p_Utv_farge As iDB2Parameter = Server.LagParameter("utv_farge", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Utv_farge)
                Dim p_Innv_farge As iDB2Parameter = Server.LagParameter("innv_farge", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Innv_farge)

                Dim p_Typegodkjennelse As iDB2Parameter = Server.LagParameter("typegodkjennelse", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Typegodkjennelse)
                Dim p_Bilmerke As iDB2Parameter = Server.LagParameter("bilmerke", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Bilmerke)

                Dim p_Forsikringsselskap As iDB2Parameter = Server.LagParameter("forsikringselskap", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Forsikringsselskap)

                Dim p_Brukerkode_1 As iDB2Parameter = Server.LagParameter("brukerkode_1", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_1)

                Dim p_Brukerkode_2 As iDB2Parameter = Server.LagParameter("brukerkode_2", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_2)

                Dim p_Brukerkode_3 As iDB2Parameter = Server.LagParameter("brukerkode_3", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_3)

                Dim p_Brukerkode_4 As iDB2Parameter = Server.LagParameter("brukerkode_4", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_4)

                Dim p_Brukerkode_5 As iDB2Parameter = Server.LagParameter("brukerkode_5", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Brukerkode_5)

                Dim p_Vekt As iDB2Parameter = Server.LagParameter("vekt", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Vekt)

                Dim p_Servicetabellkode As iDB2Parameter = Server.LagParameter("servicetabellkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Servicetabellkode)

                Dim p_Leasing_utlopsdato As iDB2Parameter = Server.LagParameter("leasing_utlopsdato", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Leasing_utlopsdato)

                Dim p_Gjenjkopsverdi As iDB2Parameter = Server.LagParameter("gjenkjopsverdi", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Gjenjkopsverdi)
                Dim p_PrisKmOverkjort As iDB2Parameter = Server.LagParameter("priskmoverkjort", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.PrisKmOverkjort)
                Dim p_PrisKmUnder As iDB2Parameter = Server.LagParameter("priskmunderkjort", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.PrisKmUnderkjort)

                Dim p_Klasskat_EU As iDB2Parameter = Server.LagParameter("klasskode_eu", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Klassifiseringskode_EU)

                Dim p_Innkallingskode As iDB2Parameter = Server.LagParameter("innkallingskode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, Opplysninger.Innkallingskode)

                ' These are the same status defaults as the newer method, so an untouched "21" is
                ' flagged as an error here too.
                Dim p_returkode As iDB2Parameter = Server.LagParameter("returkode", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, "21")
                Dim p_feilstatuskoder As iDB2Parameter = Server.LagParameter("feilstatuskoder", ParameterDirection.InputOutput, iDB2DbType.iDB2Char, "")

                With command.Parameters
                    .Add(p_regnr)

                    .Add(p_kundeeier)
                    .Add(p_kundeleasinggiver)
                    .Add(p_kundebruker)
                    .Add(p_kundebetaler)
                    .Add(p_motorvolum)
                    .Add(p_motornr)
                    .Add(p_geartype)
                    .Add(p_drivhjulskode)

                    .Add(p_biltype)
                    .Add(p_bilkode)

                    .Add(p_utstyr_importor)
                    .Add(p_chassinr)
                    .Add(p_modellkode)
                    .Add(p_teknisk_modellkode)
                    .Add(p_modellbetegnelsen)
                    .Add(p_teknisk_modellbetegnelsen)
                    .Add(p_kmstand)
                    .Add(p_dekkdimensjon)
                    .Add(p_regdato)
                    .Add(p_aarsmodell)
                    .Add(p_nokkelnr)
                    .Add(p_sisteverkstedbesok)
                    .Add(p_serviceavtalekode)
                    .Add(p_leasingkode)
                    .Add(p_serviceavtaletildato)
                    .Add(p_internnr)
                    .Add(p_Utv_farge)
                    .Add(p_Innv_farge)

                    .Add(p_Typegodkjennelse)
                    .Add(p_Bilmerke)

                    .Add(p_Forsikringsselskap)
                    .Add(p_Brukerkode_1)
                    .Add(p_Brukerkode_2)
                    .Add(p_Brukerkode_3)
                    .Add(p_Brukerkode_4)
                    .Add(p_Brukerkode_5)

                    .Add(p_Vekt)

                    .Add(p_Servicetabellkode)

                    .Add(p_Leasing_utlopsdato)

                    .Add(p_Gjenjkopsverdi)
                    .Add(p_PrisKmOverkjort)
                    .Add(p_PrisKmUnder)

                    .Add(p_Klasskat_EU)

                    .Add(p_Innkallingskode)

                    ' Without LeasingVerdikode, innkallingskode is the 45th parameter, and
                    ' returkode and feilstatuskoder become the 46th and 47th.
                    .Add(p_returkode)
                    .Add(p_feilstatuskoder)

                End With
                command.ExecuteNonQuery()

                ' The result is built from the returned status text first and then flagged on the
                ' next line, in the same order and for the same reason as in LagreBilOpplysninger.
                LagreBilOpplysninger_old = LesBilOpplysningFeilkoder(p_feilstatuskoder.Value.ToString())
                If p_returkode.Value.ToString().Trim() <> "00" Then LagreBilOpplysninger_old.FeilFinnes = True

            End Using

        End Function

        ''' <summary>
        ''' Rearranges an eight-character string from the positions 0-3, 4-5, 6-7 into 6-7 "/" 4-5
        ''' "/" 0-3. For example, "12345678" becomes "78/56/1234". The characters are not checked
        ''' for digits or valid ranges, so any eight characters are reordered.
        ''' </summary>
        Private Function FormaterDatostring(ByVal s As String) As String
            ' Any length other than 8, including the empty string, yields "". The input must not
            ' be Nothing, since Length is read before anything else.
            If (s.Length = 8) Then
                Return s.Substring(6, 2) + "/" + s.Substring(4, 2) + "/" + s.Substring(0, 4)
            Else
                Return ""
            End If
        End Function


        ''' <summary>
        ''' A note with a numeric ID. The text starts as an empty string, so Tekst returns Nothing only
        ''' if Nothing is assigned to it. ID starts at 0.
        ''' </summary>
        Public Class Merknad

            Public Sub New()
                m_merknad = ""
            End Sub

            Private m_merknad As String
            ''' <summary>
            ''' The getter and setter pass the text through unchanged, with no trimming or length
            ''' limit.
            ''' </summary>
            Public Property Tekst() As String
                Get
                    Return m_merknad
                End Get
                Set(ByVal Value As String)
                    m_merknad = Value
                End Set
            End Property
            Private m_id As Integer
            ''' <summary>
            ''' ID has no range check here, so any Integer, negative values included, is stored as
            ''' given.
            ''' </summary>
            Public Property ID() As Integer
                Get
                    Return m_id
                End Get
                Set(ByVal Value As Integer)
                    m_id = Value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Holds extra vehicle facts as plain public string fields. Measurements, weights, counts
        ''' and dates are all kept as text, and no units or formats are enforced.
        ''' </summary>
        Public Class Ekstrainfo
            ''' <summary>
            ''' All 18 fields start as "", so a new instance can be read or concatenated without
            ''' Nothing checks. Because the fields are public, a caller can still set any of them to
            ''' Nothing later.
            ''' </summary>
            Sub New()
                Motorytelse = ""
                Slagvolum = ""
                Drivstoffkode = ""
                Drivstoff = ""
                Lengde = ""
                Bredde = ""
                Totalvekt = ""
                Egenvekt = ""
                Varianten = ""
                Versjon = ""
                BruktimportertKode = ""
                Bruktimportert = ""
                AvregistrertDato = ""
                Co2Utslipp = ""
                RammeKarosseri = ""
                Omdreininger = ""
                Sitteplasser = ""
                ForsteRegDato = ""
            End Sub
            ''' <summary>
            ''' None of these values are parsed here. Lengde, Totalvekt, Co2Utslipp and Sitteplasser
            ''' stay strings, so callers that compute with them must convert them and handle ""
            ''' themselves.
            ''' </summary>
            Public Motorytelse As String
            Public Slagvolum As String
            Public Drivstoffkode As String
            Public Drivstoff As String
            Public Lengde As String
            Public Bredde As String
            Public Totalvekt As String
            Public Egenvekt As String
            Public Varianten As String
            Public Versjon As String
            Public BruktimportertKode As String
            Public Bruktimportert As String
            Public AvregistrertDato As String
            Public Co2Utslipp As String
            Public RammeKarosseri As String
            Public Omdreininger As String
            Public Sitteplasser As String
            Public ForsteRegDato As String
        End Class

        ''' <summary>
        ''' Unlike Ekstrainfo, this class has no constructor, so Status and Regnr are Nothing until
        ''' assigned.
        ''' </summary>
        Public Class RegnrInfoSok
            Public Status As String
            Public Regnr As String
        End Class
        ''' <summary>
        ''' Groups invoice and order numbers with the invoice's lines.
        ''' </summary>
        Public Class Bilfaktura
            Public Fakturanr As String
            Public Ordrenr As String
            ''' <summary>
            ''' Innhold is not created by this class and is Nothing until a caller assigns a list.
            ''' Adding lines to a fresh Bilfaktura without first assigning Innhold fails.
            ''' </summary>
            Public Innhold As List(Of Bilfakturalinje)
        End Class

        ''' <summary>
        ''' A single line of invoice content held as one Text string, which is Nothing until set.
        ''' </summary>
        Public Class Bilfakturalinje
            Public Text As String
        End Class

        ''' <summary>
        ''' Pairs a code with a registration number through properties backed by private fields. The
        ''' setters store values unchanged with no validation, and both values are Nothing until
        ''' set.
        ''' </summary>
        Public Class RegnrOppslagStatus
            Private _kode As String
            Private _regnr As String
            Public Property Kode As String
                Get
                    Return _kode
                End Get

                Set(Value As String)
                    _kode = Value
                End Set
            End Property

            Public Property Regnr As String
                Get
                    Return _regnr
                End Get
                Set(Value As String)
                    _regnr = Value
                End Set
            End Property
        End Class

    End Class

End Class
