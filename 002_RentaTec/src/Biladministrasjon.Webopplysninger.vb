' Looks up a vehicle's periodic inspection (EU-kontroll/PKK) dates and service data from three
' kinds of source: HTML pages fetched by registration number, JSON APIs queried by chassis number,
' and IBM i stored procedures. The page readers fetch the HTML and flatten it into a normalized
' string. They then cut values out between fixed text markers with hentfrastring or
' hentfrastringNy and fill a BilWebInfo. The JSON lookups fill a BilAPI_Info and set HarData. When
' a server is passed, HentPKKDataNy also sends its result to the procedure dtp8013r.
' HentServicedata does not depend on the web lookups and copies 18 procedure parameters back into
' a Servicedata.
Imports RentaTec.RestAPI
Imports IBM.Data.DB2.iSeries
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Net

Partial Public Class Biladministrasjon

    Partial Public Class Bil

        '''''''''''''''''''''''' Info fra Vegvesenets side ''''''''''''''''''''''
        Public Shared Function HentFraVegvesenside(ByVal regnr As String) As BilWebInfo
            ' The host comes from VEGVESEN_URL when it is set, otherwise from the public default.
            ' regnr is appended exactly as given, with no URL encoding.
            Dim src = If(Environment.GetEnvironmentVariable("VEGVESEN_URL"), "https://www.vegvesen.no") & "/Kjoretoy/Kjop+og+salg/Kj%C3%B8ret%C3%B8yopplysninger?registreringsnummer=" & regnr
            Dim srequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(src)
            srequest.UseDefaultCredentials = True
            srequest.UserAgent = "Mozilla/5.0 (Windows NT 6.3; Trident/7.0; rv:11.0) like Gecko"
            ' Only the reading and normalizing below sit inside the Try, so exceptions from
            ' WebRequest.Create or GetResponse go straight to the caller.
            Dim sresponse As System.Net.WebResponse = srequest.GetResponse()
            Dim bilfilstream As Stream = sresponse.GetResponseStream()
            Dim strsource As String = ""
            Dim source2 As String = ""
            Try
                Dim bilstreamreader As New System.IO.StreamReader(bilfilstream)
                strsource = bilstreamreader.ReadToEnd()
                ' source2 keeps the page before normalization, and that raw text is what ends up
                ' in BilWebInfo.source.
                source2 = strsource
                ' Every marker searched later is written in this normalized form: quotes become ¤,
                ' spaces and LF are removed, and the text is lower-cased. For example, <h3
                ' style="margin-bottom:0;">Avregistrert</h3> becomes
                ' <h3style=¤margin-bottom:0;¤>avregistrert</h3>.
                strsource = strsource.Replace("""", "¤")
                strsource = strsource.Replace(" ", "")
                strsource = strsource.Replace(vbLf, "")
                strsource = strsource.ToLower()
                bilstreamreader.Close()
                bilstreamreader = Nothing
                sresponse.Close()
                sresponse = Nothing
                srequest = Nothing
            Catch e As Exception
                strsource = "" ' Dette vil innebære at det ikke finnes noen info på web om dette regnr
            End Try

            ' BilWebInfo is filled here whether or not the page was read.
            Dim binfo As New BilWebInfo
            With binfo
                .source = source2
                ' An empty text (a failed read or an empty body) gives "-" for both dates and
                ' leaves funnet at its default.
                If strsource = "" Then
                    .sistEuKontrollert = "-"
                    .eukontrollFrist = "-"
                Else

                    Dim avreg As Boolean = False
                    ' When the deregistered heading is present, the deadline is reported as
                    ' "Avregistrert" and the page is not parsed for a date.
                    If strsource.Contains("<h3style=¤margin-bottom:0;¤>avregistrert</h3>") Then avreg = True
                    Dim eukont = ""
                    If avreg Then
                        eukont = "Avregistrert"
                    Else
                        ' The marker is "Neste frist for godkjent EU-kontroll</dt><dd>" in
                        ' normalized form. hentfrastringNy returns the <dd> content, or "-" when
                        ' the heading is absent.
                        eukont = hentfrastringNy("nestefristforgodkjenteu-kontroll</dt><dd>", "</dd>", strsource)
                    End If

                    ' This fallback only runs when the deadline heading was missing. It takes the
                    ' text from "førstekontroller" up to the next </p>, which is again "-" if that
                    ' text is also absent. "Avregistrert" never reaches this branch.
                    If eukont = "-" Then
                        eukont = hentfrastringNy("førstekontroller", "</p>", strsource)
                    End If

                    .eukontrollFrist = eukont
                    ' The marker is "Sist EU-godkjent</dt><dd>" with the space removed and the
                    ' text lower-cased.
                    .sistEuKontrollert = hentfrastringNy("sisteu-godkjent</dt><dd>", "</dd>", strsource)
                    ' funnet is True whenever any page text was read, even if every extracted
                    ' value is "-".
                    .funnet = True

                End If

            End With


            Return binfo
        End Function

        Public Shared Function VvEnkeltgodkjentUnderstellAPI(ByVal understellsnr As String) As BilAPI_Info
            Dim resultat As BilAPI_Info
            Return resultat
        End Function

        ''' <summary>
        ''' Looks up inspection data by chassis number through the JSON vehicle API. HarData tells
        ''' whether the response held an inspection block.
        ''' </summary>
        Public Shared Function HentPKKDataNy(ByVal understellsnr As String, Optional ByVal server As Iseries.Server = Nothing) As BilAPI_Info
            Dim result As New BilAPI_Info
            ' An empty chassis number returns a fresh BilAPI_Info without any request, so HarData
            ' keeps its default.
            If understellsnr = "" Then Return result

            ' The host comes from VEGVESEN_URL or the default. The chassis number is appended
            ' without encoding.
            Dim url As String = If(Environment.GetEnvironmentVariable("VEGVESEN_URL"), "https://www.vegvesen.no") & "/ws/no/vegvesen/kjoretoy/felles/datautlevering/enkeltoppslag/kjoretoydata?understellsnummer=" & understellsnr
            Dim restapi As New RestHelpers("YOUR_API_KEY")
            restapi.svvauth = True
            ' GetRest returning "" is treated as no answer: nothing is parsed and HarData keeps
            ' its default.
            Dim jsonstring As String = restapi.GetRest(url)

            If jsonstring <> "" Then
                Dim jObj As JObject = JObject.Parse(jsonstring)
                ' Only the first vehicle in kjoretoydataListe is used. A missing or empty list, or a
                ' missing inspection block, gives HarData = False, and nothing is written.
                If jObj.Count = 0 OrElse jObj("kjoretoydataListe") Is Nothing OrElse Not jObj("kjoretoydataListe").HasValues OrElse jObj("kjoretoydataListe")(0)("periodiskKjoretoyKontroll") Is Nothing Then
                    result.HarData = False
                Else
                    If Not jObj("kjoretoydataListe")(0)("periodiskKjoretoyKontroll")("sistGodkjent") Is Nothing Then
                        ' Each date is copied from the token as returned. A missing key gives ""
                        ' instead of leaving the field unset.
                        result.Sist_pkk_godkjent = jObj("kjoretoydataListe")(0)("periodiskKjoretoyKontroll")("sistGodkjent")
                    Else
                        result.Sist_pkk_godkjent = ""
                    End If

                    If Not jObj("kjoretoydataListe")(0)("periodiskKjoretoyKontroll")("kontrollfrist") Is Nothing Then
                        result.Neste_pkk = jObj("kjoretoydataListe")(0)("periodiskKjoretoyKontroll")("kontrollfrist")
                    Else
                        result.Neste_pkk = ""
                    End If

                    result.Understellsnr = understellsnr
                    ' Here Avreg_dato holds a flag, not a date. It starts at "0" and becomes "1"
                    ' further down when the vehicle is deregistered.
                    result.Avreg_dato = "0"
                    result.HarData = True
                End If

                If result.HarData Then
                    ' The status code of the first vehicle is compared exactly with
                    ' "AVREGISTRERT". This only runs when an inspection block was found.
                    If jObj("kjoretoydataListe")(0)("registrering")("registreringsstatus")("kodeVerdi") = "AVREGISTRERT" Then
                        result.Avreg_dato = "1"
                    End If

                    ' The database call is optional. The returned result is the same whether or
                    ' not a server is passed.
                    If server IsNot Nothing Then
                        Using iCmd As New iDB2Command
                            ' The four ? markers are bound by position in the order the parameters
                            ' are added below: chassis number, last date, next date, code.
                            ' Changing the Add order changes what the procedure receives.
                            iCmd.CommandText = "call ixneRa.dtp8013r(?,?,?,?)"
                            iCmd.Connection = server.Connection
                            Dim chassisnr As New iDB2Parameter("chassisnr", iDB2DbType.iDB2Char)
                            chassisnr.Direction = ParameterDirection.InputOutput
                            chassisnr.Value = result.Understellsnr

                            Dim sist_pkk_dato As New iDB2Parameter("sist_pkk_dato", iDB2DbType.iDB2Char)
                            sist_pkk_dato.Direction = ParameterDirection.InputOutput
                            ' PkkGodkjentDato and NestePkkDato are separate members of
                            ' BilAPI_Info; they are not the Sist_pkk_godkjent and Neste_pkk
                            ' strings set above.
                            sist_pkk_dato.Value = result.PkkGodkjentDato

                            Dim neste_pkk_dato As New iDB2Parameter("neste_pkk_dato", iDB2DbType.iDB2Char)
                            neste_pkk_dato.Direction = ParameterDirection.InputOutput
                            neste_pkk_dato.Value = result.NestePkkDato

                            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                            kode.Direction = ParameterDirection.InputOutput
                            ' The procedure is always called with the code "21" from this method.
                            kode.Value = "21"

                            With iCmd.Parameters
                                .Add(chassisnr)
                                .Add(sist_pkk_dato)
                                .Add(neste_pkk_dato)
                                .Add(kode)
                            End With

                            ' The parameters are declared InputOutput, but their values are not
                            ' read back after the call. Disposing the command leaves the server's
                            ' connection as it was.
                            iCmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            End If
            Return result
        End Function

        Public Shared Function HentPkkData(ByVal understellsnr As String, Optional ByVal server As Iseries.Server = Nothing) As BilAPI_Info
            ' Delegates unchanged to HentPKKDataNy, so both names give the same result for the
            ' same arguments.
            Return HentPKKDataNy(understellsnr, server)
        End Function
        Public Shared Function VvTypegodkjentUnderstellAPI(ByVal understellsnr As String) As BilAPI_Info

            Dim result As New BilAPI_Info
            ' An empty chassis number returns a fresh BilAPI_Info without any request.
            If understellsnr = "" Then Return result
            Dim serie = understellsnr
            Dim url As String = "https://hotell.difi.no/api/json/vegvesen/utek?query=" & serie
            ' The request goes to the DIFI_URL host or the default, filtering the utek dataset on
            ' understellsnr.
            url = If(Environment.GetEnvironmentVariable("DIFI_URL"), "https://hotell.difi.no") & "/api/json/vegvesen/utek?understellsnr=" & serie

            ' RestHelpers is created with an empty key and without svvauth, unlike the vehicle API
            ' call above.
            Dim restapi As New RestHelpers("")
            Dim jsonstring As String = restapi.GetRest(url)

            If jsonstring <> "" Then
                Dim jObj As JObject = JObject.Parse(jsonstring)
                ' Only the first entry is read. SelectToken returns Nothing for a missing path, so
                ' with no entries these fields end up Nothing. Avreg_dato here is the dataset's
                ' own value, not the "0"/"1" flag used by HentPKKDataNy.
                result.Neste_pkk = jObj.SelectToken("entries[0].neste_pkk")
                result.Sist_pkk_godkjent = jObj.SelectToken("entries[0].sist_pkk_godkjent")

                result.Reg_forsteg_norge = jObj.SelectToken("entries[0].reg_forsteg_norge")
                result.Reg1g = jObj.SelectToken("entries[0].reg1g")
                result.Siste_reg_dato = jObj.SelectToken("entries[0].siste_reg_dato")
                result.Typegodkjenningsnr = jObj.SelectToken("entries[0].typegodkjenningsnr")
                result.Understellsnr = jObj.SelectToken("entries[0].understellsnr")
                result.Vrakpant_utbetalt = jObj.SelectToken("entries[0].vrakpant_utbetalt")
                result.Reg_aar = jObj.SelectToken("entries[0].reg_aar")
                result.Farge = jObj.SelectToken("entries[0].farge")
                result.Avreg_dato = jObj.SelectToken("entries[0].avreg_dato")
                result.Bruktimportert = jObj.SelectToken("entries[0].bruktimportert")
                result.Modellbetegnelse = jObj.SelectToken("entries[0].modellbetegnelse")

                ' HarData depends only on the "posts" count, and the fields above are assigned
                ' before this check. With posts "0", HarData is False while the fields hold
                ' whatever the missing entry gave.
                If jObj.SelectToken("posts") = "0" Then
                    result.HarData = False
                Else
                    result.HarData = True
                End If
            End If
            Return result

        End Function
        ''' <summary>
        ''' Follows the same fetch, normalize and cut pattern as HentFraVegvesenside, but reads the
        ''' REGNRINFO_URL site with its own markers and does not keep the raw page.
        ''' </summary>
        Public Shared Function HentFraRegnrInfoWebside(ByVal regnr As String) As BilWebInfo
            Dim src = If(Environment.GetEnvironmentVariable("REGNRINFO_URL"), "https://regnr.info") & "/" & regnr
            Dim srequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(src)
            srequest.UseDefaultCredentials = True
            srequest.UserAgent = "Mozilla/5.0 (Windows NT 6.3; Trident/7.0; rv:11.0) like Gecko"

            Dim sresponse As System.Net.WebResponse = srequest.GetResponse()
            Dim bilfilstream As Stream = sresponse.GetResponseStream()
            Dim strsource As String = ""
            Try
                Dim bilstreamreader As New System.IO.StreamReader(bilfilstream)
                strsource = bilstreamreader.ReadToEnd()
                ' Same normalization as HentFraVegvesenside, so the markers below are lower-case,
                ' have no spaces, and use ¤ for quotes.
                strsource = strsource.Replace("""", "¤")

                strsource = strsource.Replace(" ", "")

                strsource = strsource.Replace(vbLf, "")
                strsource = strsource.ToLower()
                bilstreamreader.Close()
                bilstreamreader = Nothing
                sresponse.Close()
                sresponse = Nothing
                srequest = Nothing
            Catch e As Exception
                strsource = "" ' Dette vil innebære at det ikke finnes noen info på web om dette regnr
            End Try

            Dim binfo As New BilWebInfo
            With binfo
                ' Empty text gives "-" for both dates, and funnet keeps its default.
                If strsource = "" Then
                    .sistEuKontrollert = "-"
                    .eukontrollFrist = "-"
                Else

                    Dim avreg As Boolean = False
                    If strsource.Contains("<h3style=¤margin-bottom:0;¤>avregistrert</h3>") Then avreg = True
                    Dim eukont = ""
                    If avreg Then
                        eukont = "Avregistrert"
                    Else
                        ' The deadline is the text after the "Neste frister" heading (normalized)
                        ' up to the next </p>.
                        eukont = hentfrastringNy("nestefrister", "</p>", strsource)
                    End If

                    If eukont = "-" Then
                        eukont = hentfrastringNy("førstekontroller", "</p>", strsource)
                    End If

                    .eukontrollFrist = eukont
                    ' The last-approved value is read from a title attribute. For example,
                    ' <td>EU-kontroll</td><td title="x1"> becomes
                    ' <td>eu-kontroll</td><tdtitle=¤x1¤>, and the cut returns "x1".
                    .sistEuKontrollert = hentfrastringNy("<td>eu-kontroll</td><tdtitle=¤", "¤>", strsource)


                    ' funnet is True whenever page text was read, even if the values are "-".
                    .funnet = True

                End If

            End With
            Return binfo
        End Function

        ''' <summary>
        ''' An older variant. It has no Try, sets no User-Agent or credentials, and uses the http
        ''' default host. Any failure while fetching or reading goes to the caller.
        ''' </summary>
        Public Shared Function HentInfoFraWeb(ByVal regnr As String) As BilWebInfo
            Dim src = If(Environment.GetEnvironmentVariable("VEGVESEN_URL"), "http://www.vegvesen.no") & "/Kjoretoy/Eie+og+vedlikeholde/EU-kontroll/Kontrollfrist?registreringsnummer=" & regnr
            Dim srequest As System.Net.WebRequest = System.Net.WebRequest.Create(src)
            Dim sresponse As System.Net.WebResponse = srequest.GetResponse()
            Dim bilfilstream As Stream = sresponse.GetResponseStream()
            Dim strsource As String = ""
            Dim bilstreamreader As New System.IO.StreamReader(bilfilstream)

            strsource = bilstreamreader.ReadToEnd()

            bilstreamreader.Close()
            bilstreamreader = Nothing
            sresponse.Close()
            sresponse = Nothing
            srequest = Nothing
            ' Only quotes are replaced. Spaces and case are kept, and hentfrastring matches
            ' markers without regard to case.
            strsource = strsource.Replace("""", "¤")
            ' Removing this class attribute turns <td class="utlopt"> into <td>, so the start
            ' markers below match whether or not the cell carries that class.
            strsource = strsource.Replace(" class=¤utlopt¤", "")

            Dim binfo As New BilWebInfo
            With binfo
                ' The stop marker is a long piece of the markup that follows the value.
                ' hentfrastring searches for it from the start of the whole text, so it must not
                ' occur before the start marker.
                .eukontrollFrist = hentfrastring("Neste frist for godkjent EU-kontroll</th><td>", "</td></tr></table></div></div><a class=¤nyheter-linkframe¤ href=¤http://www.vegvesen.no/Kjoretoy/Kjop+og+salg/Kj%C3%B8ret%C3%B8yopplysninger?", strsource)
                .sistEuKontrollert = hentfrastring("Sist EU-godkjent</th><td>", "</td></tr><tr id=¤fristforkontroll¤><th>Neste frist for godkjent EU-kontroll", strsource)

                ' funnet is always True here, because parsing failures throw instead of returning
                ' "-".
                .funnet = True
            End With

            Return binfo
        End Function

        ''' <summary>
        ''' Reads service history and estimates for a registration number through the procedure
        ''' dtp314r. server must not be Nothing, because its Connection is used directly.
        ''' </summary>
        Public Shared Function HentServicedata(ByVal regnr As String, ByVal server As Iseries.Server) As Servicedata
            Dim result As New Servicedata

            Using iCmd As New iDB2Command
                iCmd.Connection = server.Connection
                ' There are 18 ? markers, bound by position to the 18 parameters in the order they
                ' are added below. Adding or moving a parameter requires the same change on both
                ' sides.
                iCmd.CommandText = "call ixneRa.dtp314r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim regnr0 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                regnr0.Direction = ParameterDirection.InputOutput
                ' regnr is the only real input; all the other parameters start as "".
                regnr0.Value = regnr

                Dim siste_servicekode_gj_servicetabell As New iDB2Parameter("siste_servicekode_gj_servicetabell", iDB2DbType.iDB2Char)
                siste_servicekode_gj_servicetabell.Direction = ParameterDirection.InputOutput
                siste_servicekode_gj_servicetabell.Value = ""

                Dim tekst_servicekode_gj_servicetabell As New iDB2Parameter("tekst_servicekode_gj_servicetabell", iDB2DbType.iDB2Char)
                tekst_servicekode_gj_servicetabell.Direction = ParameterDirection.InputOutput
                tekst_servicekode_gj_servicetabell.Value = ""

                Dim dato_siste_service_gj_servicetabell As New iDB2Parameter("dato_siste_service_gj_servicetabell", iDB2DbType.iDB2Char)
                dato_siste_service_gj_servicetabell.Direction = ParameterDirection.InputOutput
                dato_siste_service_gj_servicetabell.Value = ""

                Dim siste_servicekode_alle_servicetabeller As New iDB2Parameter("siste_servicekode_alle_servicetabeller", iDB2DbType.iDB2Char)
                siste_servicekode_alle_servicetabeller.Direction = ParameterDirection.InputOutput
                siste_servicekode_alle_servicetabeller.Value = ""

                Dim tekst_servicekode_alle_servicetabeller As New iDB2Parameter("tekst_servicekode_alle_servicetabeller", iDB2DbType.iDB2Char)
                tekst_servicekode_alle_servicetabeller.Direction = ParameterDirection.InputOutput
                tekst_servicekode_alle_servicetabeller.Value = ""

                Dim dato_siste_service_alle_servicetabeller As New iDB2Parameter("dato_siste_service_alle_servicetabeller", iDB2DbType.iDB2Char)
                dato_siste_service_alle_servicetabeller.Direction = ParameterDirection.InputOutput
                dato_siste_service_alle_servicetabeller.Value = ""

                Dim beregnet_neste_servicekode As New iDB2Parameter("beregnet_neste_servicekode", iDB2DbType.iDB2Char)
                beregnet_neste_servicekode.Direction = ParameterDirection.InputOutput
                beregnet_neste_servicekode.Value = ""

                Dim beregnet_neste_servicetekst As New iDB2Parameter("beregnet_neste_servicetekst", iDB2DbType.iDB2Char)
                beregnet_neste_servicetekst.Direction = ParameterDirection.InputOutput
                beregnet_neste_servicetekst.Value = ""

                Dim beregnet_neste_service_dato As New iDB2Parameter("beregnet_neste_service_dato", iDB2DbType.iDB2Char)
                beregnet_neste_service_dato.Direction = ParameterDirection.InputOutput
                beregnet_neste_service_dato.Value = ""

                Dim servicetabell As New iDB2Parameter("servicetabell", iDB2DbType.iDB2Char)
                servicetabell.Direction = ParameterDirection.InputOutput
                servicetabell.Value = ""

                Dim aarsakskode As New iDB2Parameter("aarsakskode", iDB2DbType.iDB2Char)
                aarsakskode.Direction = ParameterDirection.InputOutput
                aarsakskode.Value = ""

                Dim faktisk_kmstand As New iDB2Parameter("faktisk_kmstand", iDB2DbType.iDB2Char)
                faktisk_kmstand.Direction = ParameterDirection.InputOutput
                faktisk_kmstand.Value = ""

                Dim dato_faktisk_kmstand As New iDB2Parameter("dato_faktisk_kmstand", iDB2DbType.iDB2Char)
                dato_faktisk_kmstand.Direction = ParameterDirection.InputOutput
                dato_faktisk_kmstand.Value = ""

                Dim beregnet_kmstand As New iDB2Parameter("beregnet_kmstand", iDB2DbType.iDB2Char)
                beregnet_kmstand.Direction = ParameterDirection.InputOutput
                beregnet_kmstand.Value = ""

                Dim aarservice_tekst As New iDB2Parameter("aarsservice_tekst", iDB2DbType.iDB2Char)
                aarservice_tekst.Direction = ParameterDirection.InputOutput
                aarservice_tekst.Value = ""

                Dim aarservice_dato As New iDB2Parameter("aarsservice_dato", iDB2DbType.iDB2Char)
                aarservice_dato.Direction = ParameterDirection.InputOutput
                aarservice_dato.Value = ""

                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                ' returkode is sent as "01". Its value after the call is not copied into the
                ' result.
                returkode.Value = "01"

                With iCmd.Parameters
                    .Add(regnr0)
                    .Add(siste_servicekode_gj_servicetabell)
                    .Add(tekst_servicekode_gj_servicetabell)
                    .Add(dato_siste_service_gj_servicetabell)

                    .Add(siste_servicekode_alle_servicetabeller)
                    .Add(tekst_servicekode_alle_servicetabeller)
                    .Add(dato_siste_service_alle_servicetabeller)

                    .Add(beregnet_neste_servicekode)
                    .Add(beregnet_neste_servicetekst)
                    .Add(beregnet_neste_service_dato)

                    .Add(servicetabell)
                    .Add(aarsakskode)
                    .Add(faktisk_kmstand)
                    .Add(dato_faktisk_kmstand)
                    .Add(beregnet_kmstand)

                    .Add(aarservice_tekst)
                    .Add(aarservice_dato)
                    .Add(returkode)

                End With
                ' The values are read back from the same parameter objects after the call, because
                ' they are all InputOutput.
                iCmd.ExecuteNonQuery()
                With result
                    ' Trim removes the trailing blanks of fixed-length CHAR values. A DBNull value
                    ' becomes "" through ToString.
                    .Regnr = regnr0.Value.ToString.Trim
                    .Siste_servicekode_gjeldende_servicetabell = siste_servicekode_gj_servicetabell.Value.ToString.Trim
                    .Tekst_servicekode_gjeldende_servicetabell = tekst_servicekode_gj_servicetabell.Value.ToString.Trim
                    .Dato_siste_service_gjeldende_servicetabell = dato_siste_service_gj_servicetabell.Value.ToString.Trim

                    .Siste_servicekode_alle_servicetabeller = siste_servicekode_alle_servicetabeller.Value.ToString.Trim
                    .Tekst_servicekode_alle_servicetabeller = tekst_servicekode_alle_servicetabeller.Value.ToString.Trim
                    .Dato_siste_service_alle_servicetabeller = dato_siste_service_alle_servicetabeller.Value.ToString.Trim

                    .Beregnet_neste_servicekode = beregnet_neste_servicekode.Value.ToString.Trim
                    .Beregnet_neste_servicetekst = beregnet_neste_servicetekst.Value.ToString.Trim
                    .Beregnet_neste_service_dato = beregnet_neste_service_dato.Value.ToString.Trim

                    .Servicetabell = servicetabell.Value.ToString.Trim
                    .Aarsakskode = aarsakskode.Value.ToString.Trim
                    .Faktisk_kmstand = faktisk_kmstand.Value.ToString.Trim
                    .Dato_faktisk_kmstand = dato_faktisk_kmstand.Value.ToString.Trim
                    .Beregnet_kmstand = beregnet_kmstand.Value.ToString.Trim
                    .Aarservice_tekst = aarservice_tekst.Value.ToString.Trim
                    .Aarservice_dato = aarservice_dato.Value.ToString.Trim

                End With

            End Using


            Return result
        End Function

        ''' <summary>
        ''' Returns the text between the first case-insensitive match of sstring and the first match
        ''' of stopstring in the whole text. Example: for "xab12]" with "ab" and "]", InStr gives 2,
        ''' so startpos = 2 + 1 = 3, and stoppos = 6. lengde = 6 - 3 - 1 = 2, so the result is
        ''' Substring(3, 2) = "12".
        ''' </summary>
        Private Shared Function hentfrastring(ByVal sstring As String, ByVal stopstring As String, ByVal fullstring As String) As String
            Dim lengde As Integer
            Dim startpos As Integer = 0
            Dim stoppos As Integer = 0
            startpos = InStr(fullstring.ToUpper, sstring.ToUpper)
            stoppos = InStr(fullstring.ToUpper, stopstring.ToUpper)
            ' InStr is 1-based, so adding Length - 1 gives the 0-based index just past sstring.
            startpos = startpos + (sstring.Length - 1)
            lengde = stoppos - startpos - 1
            ' If stopstring is missing or appears before the start, lengde is negative and
            ' Substring throws ArgumentOutOfRangeException.
            Return fullstring.Substring(startpos, lengde)
        End Function
        ''' <summary>
        ''' Returns the text after the first sstring and before the next stopstring, or "-" when
        ''' sstring is absent. Example: for "xab12]" with "ab" and "]", InStr gives 2, so sub1 =
        ''' "b12]" and stoppos = 4. The result is sub1.Substring(1, 4 - 2) = "12".
        ''' </summary>
        Private Shared Function hentfrastringNy(ByVal sstring As String, ByVal stopstring As String, ByVal fullstring As String) As String
            ' Contains is case-sensitive while InStr below works on upper-cased copies. The two
            ' agree here because every caller passes lower-cased text and lower-case markers.
            If Not fullstring.Contains(sstring) Then
                Return "-"
            Else
                Dim lengde As Integer
                Dim startpos As Integer = 0
                Dim stoppos As Integer = 0
                startpos = InStr(fullstring.ToUpper, sstring.ToUpper)
                ' Because InStr is 1-based and Substring is 0-based, sub1 starts at the second
                ' character of sstring. The stop search therefore only looks past the start of the
                ' marker.
                Dim sub1 As String = fullstring.Substring(startpos)
                stoppos = InStr(sub1.ToUpper, stopstring.ToUpper)
                startpos = startpos + (sstring.Length - 1)
                lengde = stoppos - startpos - 1

                ' In sub1, the rest of sstring takes indices 0 to L-2, so the value starts at L-1.
                ' The stop marker sits at stoppos-1, which makes the length stoppos - L. A
                ' stopstring missing from sub1 makes this length negative, and Substring throws.
                Return sub1.Substring(sstring.Length - 1, stoppos - (sstring.Length))
            End If

        End Function

    End Class

End Class
