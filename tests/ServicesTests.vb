Imports RentaTec.Lorvitra
Imports RentaTec.Remarks
Imports RentaTec.RestAPI
Imports RentaTec.Services
Imports RentaTec.ralteNia
Imports RentaTec.DekkHotell
Imports RentaTec.Diverse
Imports RentaTec.MenuPricingIntegration

' The outside services' stand-ins (stubs/LorvitraApi, stubs/ConsentApi, stubs/PostnrSqlServer) run
' as .ci/run starts them; tests/App.config points the code at them.
Public Class ServicesTests
    Const Redirect As String = "http://localhost/lordevan/auth"

    ''' <summary>
    ''' Removes the link rows for the three test users, keyed by their upper-case ids because saved
    ''' links store the user in upper case. Each link test calls it first, so counts and "not
    ''' linked" checks do not depend on earlier runs.
    ''' </summary>
    Private Shared Sub ClearLinks(server As RentaTec.Iseries.Server)
        Exec(server, "delete from dsb_mazd.dsia002 where adusfs in ('OLA', 'KARI', 'PER')")
    End Sub

    <Fact>
    Public Sub SA_J1_LinkUsersToDealerService()
        Dim server = Connect()
        ClearLinks(server)
        Dim api As New LorvitraAPI
        For Each user In {"ola", "kari", "ola"}
            Dim r = api.Authorize("kode-" & user, Redirect)
            ' The values from the authorization reply are stored for the user together with a
            ' dealer number built from the user id.
            api.SaveApiAuth(server, user, "D-" & user, r.Domain, r.AccessToken, r.RefreshToken, r.ExpiresIn)
            Dim p = api.GetConnectionPropertis(server, user)
            ' The test expects the token and dealer number back as saved, the user in upper case,
            ' and a creation date of today, compared in short date form.
            Assert.Equal({r.AccessToken, user.ToUpper, "D-" & user, Date.Today.ToString("d")}, {p.AccessToken, r.User, p.DealerNr, p.Created_at.ToString("d")})
            Assert.Equal(3600, p.Expires_in_seconds)
        Next
        ' The lookup uses the upper-case id for a link saved with a lower-case id, so the test
        ' expects lookups to ignore case.
        Assert.Equal("lordevan-verksted", api.GetConnectionPropertis(server, "KARI").Domain)
        ' The user saved twice still has exactly one row, so a second save replaces the first.
        Assert.Equal(1L, CLng(Scalar(server, "select count(*) from dsb_mazd.dsia002 where adusfs = 'OLA'")))
        ' The authorization code for the third user is refused, and the refusal surfaces as a
        ' WebException instead of a reply object.
        Assert.Throws(Of Net.WebException)(Function() api.Authorize("kode-per", Redirect))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J2_ReadStoredLinkAndWhetherLive()
        Dim server = Connect()
        ClearLinks(server)
        Dim api As New LorvitraAPI
        api.SaveApiAuth(server, "per", "D9", "lordevan-bil", "tok-1", "ref-1", 3600)
        ' The link is read with a mixed-case id after being saved in lower case.
        Dim p = api.GetConnectionPropertis(server, "Per")
        Assert.Equal({"tok-1", "lordevan-bil", "D9"}, {p.AccessToken, p.Domain, p.DealerNr})
        ' A fresh link saved with 3600 seconds to live is not yet due for refresh.
        Assert.False(p.NeedsRefresh())
        Assert.True(api.ApiConnected(server, "per"))
        ' Saving with a lifetime of 0 marks the same link as due for refresh at once.
        api.SaveApiAuth(server, "per", "D9", "lordevan-bil", "tok-1", "ref-1", 0)
        Assert.True(api.GetConnectionPropertis(server, "per").NeedsRefresh())
        ' A save with all token fields set to Nothing leaves the user counted as not connected,
        ' even with a positive lifetime.
        api.SaveApiAuth(server, "per", Nothing, Nothing, Nothing, Nothing, 3600)
        Assert.False(api.ApiConnected(server, "per"))
        ' A user with no stored link still gets an object, not Nothing: its token is empty and it
        ' reports that it needs a refresh.
        Dim none = api.GetConnectionPropertis(server, "kari")
        Assert.Equal("", none.AccessToken)
        Assert.True(none.NeedsRefresh())
        Assert.False(api.ApiConnected(server, "kari"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J3_RenewToken()
        Dim server = Connect()
        ClearLinks(server)
        Dim api As New LorvitraAPI
        Dim first = api.Authorize("kode-ola", Redirect)
        api.SaveApiAuth(server, "ola", "D1", first.Domain, first.AccessToken, first.RefreshToken, first.ExpiresIn)
        ' Renew reads the stored refresh token for the user and returns a new access token without
        ' saving it.
        Dim renewed = api.Renew(server, "ola")
        Assert.NotEqual(first.AccessToken, renewed.AccessToken)
        Assert.Equal({"OLA", "lordevan-bil"}, {renewed.User, renewed.Domain})
        ' The service takes each refresh token once: the result must be stored before the next renewal.
        Assert.Throws(Of Net.WebException)(Function() api.Renew(server, "ola"))
        api.SaveApiAuth(server, "ola", "D1", renewed.Domain, renewed.AccessToken, renewed.RefreshToken, renewed.ExpiresIn)
        Assert.NotEqual(renewed.AccessToken, api.Renew(server, "ola").AccessToken)
        ' A user with no stored link cannot renew, and the failure surfaces as a WebException.
        Assert.Throws(Of Net.WebException)(Function() api.Renew(server, "kari"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J4_UnlinkUser()
        Dim server = Connect()
        ClearLinks(server)
        Dim api As New LorvitraAPI
        api.SaveApiAuth(server, "kari", "D2", "lordevan-verksted", "tok-2", "ref-2", 3600)
        api.SaveApiAuth(server, "per", "D9", "lordevan-bil", "tok-9", "ref-9", 3600)
        ' Two links are saved, and one is removed using a mixed-case id. The other user's link
        ' must stay connected.
        api.DisconnectApiAuth(server, "Kari")
        Assert.False(api.ApiConnected(server, "kari"))
        Assert.Equal("", api.GetConnectionPropertis(server, "kari").AccessToken)
        Assert.True(api.ApiConnected(server, "per"))
        ' Removing a link that is already gone must not throw.
        api.DisconnectApiAuth(server, "kari")
        server.Close()
    End Sub

    ''' <summary>
    ''' Wraps the event-based campaign call so a test can use it like a call that returns a value.
    ''' It subscribes before the request starts so the reply cannot be missed, then blocks until the
    ''' handler has stored the reply and set the event.
    ''' </summary>
    Private Shared Function Campaigns(token As String, vin As String, Optional filter As LorvitraKampanje.FilterStatus = LorvitraKampanje.FilterStatus.RECALL_ALL) As LorvitraKampanje.KampanjeResponse
        Dim k As New LorvitraKampanje(New ApiProperties(token, "lordevan-bil"))
        Dim result As LorvitraKampanje.KampanjeResponse = Nothing
        Dim done As New Threading.ManualResetEventSlim()
        AddHandler k.CampaignesReturned, Sub(sender, data)
                                             result = data
                                             done.Set()
                                         End Sub
        ' GetCampaignes returns True when the request starts. The result arrives later through
        ' CampaignesReturned.
        Assert.True(k.GetCampaignes(vin, filter))
        ' Waits up to 10 seconds; a reply that never comes fails the test here instead of
        ' returning Nothing.
        Assert.True(done.Wait(10000))
        Return result
    End Function

    <Fact>
    Public Sub SA_J5_FetchServiceCampaigns()
        ' The access token from Authorize is used directly, without saving a link.
        Dim token = New LorvitraAPI().Authorize("kode-kari", Redirect).AccessToken
        Dim all = Campaigns(token, "LDVTEST1234567890")
        Assert.Equal("200", all.http_resp_code)
        Assert.Equal({"3A21", "4B07"}, all.Kampanjer.Select(Function(c) c.campaignNumber))
        Dim second = all.Kampanjer(1)
        Assert.Equal({"Programvareoppdatering motor", "no-NO"}, {second.campaignDescriptions.description, second.campaignDescriptions.locale})
        ' Within the first variant of the second campaign, the first operation is required and the
        ' second is optional.
        Assert.Equal({False, True}, second.campaignVariants(0).campaignOperations.Select(Function(o) o.isOptional))
        ' With the filter that keeps only campaigns not yet serviced, exactly one campaign is left
        ' for the same vehicle.
        Dim open = Campaigns(token, "LDVTEST1234567890", LorvitraKampanje.FilterStatus.RECALL_NOT_SERVICED_YET)
        Assert.Equal("LV-100-2001", open.Kampanjer.Single().campaignVariants(0).campaignParts(0).partNumber)
        ' When no campaign passes the filter, the list is empty rather than Nothing.
        Assert.Empty(Campaigns(token, "LDVTEST0987654321", LorvitraKampanje.FilterStatus.RECALL_NOT_SERVICED_YET).Kampanjer)
    End Sub

    <Fact>
    Public Sub SA_J5_ServiceErrorsComeBackAsApiResponse()
        Dim token = New LorvitraAPI().Authorize("kode-kari", Redirect).AccessToken
        Dim missing = Campaigns(token, "LDVTEST0000000000")
        ' An unknown vehicle does not throw. The HTTP status, the service's own status code and
        ' the failing field all come back inside the response.
        Assert.Equal({"NotFound", "404", "vin"}, {missing.http_resp_code, missing.statusCode, missing.errors(0).field})
        Assert.Null(missing.Kampanjer)
        ' A token the service rejects gives a response whose code is Unauthorized, again without
        ' an exception.
        Assert.Equal("Unauthorized", Campaigns("utlopt", "LDVTEST1234567890").http_resp_code)
    End Sub

    <Fact>
    Public Sub SA_J6_ImportMenuPricingFile()
        ' Builds fixed-width lines: a 23-character code, one space, an 81-character description,
        ' then a time right-aligned in 10 characters and an amount right-aligned in 20. Time
        ' starts at column 105 and amount at column 115, counting from 0.
        Dim line = Function(code As String, desc As String, time As String, amount As String) code.PadRight(23) & " " & desc.PadRight(81) & time.PadLeft(10) & amount.PadLeft(20)
        Dim file = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "menupricing.dat")
        ' Around the data lines, the file holds a header line, a section marker before and after
        ' the data, a blank line and a footer. The file is written in the system default encoding.
        IO.File.WriteAllText(file, String.Join(vbCrLf, {
            "Eksport fra menyprising, versjon 2",
            "MENU PRICINGS",
            line("OLJESKIFT_A", "Oljeskift med filter (bensin)", "1.20", "0.00"),
            "",
            line("LV_OLJEFILTER#01", "Oljefilter, diesel", "0.00", "189.50"),
            line("BREMSESJEKK", "Bremsekontroll", "0.50", "").TrimEnd,
            "MENU PRICINGS",
            "Slutt på eksporten: 2 linjer, ingen feil"}), Text.Encoding.Default)
        ' The section name is passed in lower case while the file has it in upper case. The test
        ' expects the three data lines to be found anyway, so the marker match ignores case.
        Dim items = New LorvitraMenuPricing().ImportMenuPricing(file, "menu pricings")
        ' In the second line both the underscore and the hash sign are removed from the code,
        ' while the first line keeps its underscore.
        Assert.Equal({"OLJESKIFT_A", "LVOLJEFILTER01", "BREMSESJEKK"}, items.Select(Function(i) i.ItemCode.Trim))
        ' The parentheses are dropped from the first description; commas are kept.
        Assert.Equal({"Oljeskift med filter bensin", "Oljefilter, diesel", "Bremsekontroll"}, items.Select(Function(i) i.ItemDesc))
        ' Times written with a dot, such as 1.20, come back with a decimal comma, as 1,20.
        Assert.Equal({"1,20", "0,00", "0,50"}, items.Select(Function(i) i.ItemTimeValue.Trim))
        ' The third line was trimmed before its amount column, so its amount stays empty instead
        ' of becoming 0,00.
        Assert.Equal({"0,00", "189,50", ""}, items.Select(Function(i) i.ItemAmount.Trim))
        ' Only the first line, which has a time of 1.20 and a zero amount, is typed as Work; the
        ' other two are typed Part.
        Assert.Equal({"Work", "Part", "Part"}, items.Select(Function(i) i.ItemType.ToString))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SA_J7_AddListEditDeleteRemarks()
        Dim server = Connect()
        ' Clears earlier remarks on this customer or vehicle so that sequence numbers and list
        ' contents start from nothing.
        Exec(server, "delete from ixnera.merknad where kundenr = '80001' or regnr = 'SA80001'")
        Dim onBoth = Remark.AddRemark("80001", "SA80001", "Kunden vil ha bilen vasket", "J", server)
        ' An empty registration number gives a remark on the customer only.
        Dim onCustomer = Remark.AddRemark("80001", "", "Ring før levering", "N", server)
        ' The first remark for this pair gets sequence 001.
        Assert.Equal({"80001", "SA80001", "001", "Kunden vil ha bilen vasket", "J"}, {onBoth.CustomerID, onBoth.Regnr, onBoth.Sequence, onBoth.Text, onBoth.Displaycode})
        Dim list = Remark.GetRemarks("80001", "SA80001", server)
        ' Asking with both keys returns the customer-only remark first, then the remark on both
        ' keys.
        Assert.Equal({"Ring før levering", "Kunden vil ha bilen vasket"}, list.Select(Function(r) r.Text))
        ' The edit passes empty customer and vehicle keys. The later read shows the remark keeps
        ' both of its original keys, so empty arguments leave the keys unchanged.
        list(1).Edit("", "", "Kunden vil ha bilen vasket innvendig", "N", server)
        onCustomer.Delete(server)
        ' After the customer-only remark is deleted, a lookup by vehicle alone finds the edited
        ' remark with its new text and display code.
        list = Remark.GetRemarks("", "SA80001", server)
        Assert.Equal({"SA80001", "80001", "001", "N", "Kunden vil ha bilen vasket innvendig"}, {list(0).Regnr, list(0).CustomerID, list(0).Sequence, list(0).Displaycode, list(0).Text})
        ' A lookup by customer alone now finds only the remark stored on both keys.
        Assert.Single(Remark.GetRemarks("80001", "", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J7_RemarksExistsMapsReplyCodes()
        Dim server = Connect()
        Exec(server, "delete from ixnera.merknad where kundenr in ('80002', '80003') or regnr in ('SA80002', 'SA80003')")
        Remark.AddRemark("80002", "SA80002", "Begge", "J", server)
        Remark.AddRemark("", "SA80003", "Bare bil", "J", server)
        ' Remarks are stored on the first customer and first vehicle together, and on the second
        ' vehicle alone.
        Assert.Equal(Remark.RemarkExistsStatus.RemarksOnRegnrAndCustId, Remark.RemarksExists("80002", "SA80002", server))
        ' The second customer has no remark of its own; its vehicle has one, so only the vehicle
        ' is reported.
        Assert.Equal(Remark.RemarkExistsStatus.RemarksOnRegnr, Remark.RemarksExists("80003", "SA80003", server))
        ' A vehicle with no remarks, paired with a customer that has one, reports only the
        ' customer.
        Assert.Equal(Remark.RemarkExistsStatus.RemarksOnCustId, Remark.RemarksExists("80002", "SA80003X", server))
        Assert.Equal(Remark.RemarkExistsStatus.NoRemarks, Remark.RemarksExists("80003", "", server))
        ' Both keys empty is the one case expected to give the error status, not NoRemarks.
        Assert.Equal(Remark.RemarkExistsStatus.Error_99, Remark.RemarksExists("", "", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J8_CustomerConsentThroughWebService()
        Dim server = Connect()
        Exec(server, "delete from ixnera.apinokkel where id = 'gdpr_skjema'")
        ' With its key row deleted, GetToken returns an empty string rather than throwing.
        Assert.Equal("", Consent.GetToken(server))
        Exec(server, "insert into ixnera.apinokkel values ('gdpr_skjema', 'gdpr-nokkel-lordevan')")
        Dim token = Consent.GetToken(server)
        Assert.Equal("gdpr-nokkel-lordevan", token)
        Dim c As New Consent
        ' Picks the account, the customer and the seven consent flags, which come back as the
        ' strings "1" or "0".
        Dim flags = Function(o As Consent.ConsentOptions) {o.AccountID, o.CustomerID, o.SMS, o.Email, o.Marketing, o.DigitalMarketing, o.PKK_Notification, o.Service_Notification, o.Tier_Notification}
        Assert.Equal({"lordevan", "10001", "1", "1", "0", "0", "1", "1", "0"}, flags(c.GetConsent("lordevan", "10001", token)))
        Assert.Equal({"lordevan", "10002", "0", "1", "1", "1", "0", "0", "1"}, flags(c.GetConsent("lordevan", "10002", token)))
        ' A wrong key still returns an options object, but its flags are Nothing.
        Assert.Null(c.GetConsent("lordevan", "10001", "feil-nokkel").SMS)
        ' Three links in a row: each reply must let go of its connection.
        For Each cust In {"10003", "10004", "10005"}
            Assert.Equal("http://127.0.0.1:8109/skjema/lordevan/" & cust, c.GetConsentLinkUrl("lordevan", cust, token))
        Next
        ' An unknown account gives an empty link string rather than an exception.
        Assert.Equal("", c.GetConsentLinkUrl("ukjent", "10003", token))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J8_CreateAccountSendsItsFields()
        Dim c As New Consent
        ' The form text holds an ampersand and the privacy URL holds a query string, so the round
        ' trip checks that these characters arrive unchanged.
        Dim account As New Consent.ConsentAccount With {.UrlNamespace = "lordevan-sor", .FirmaNavn = "LordeVan Sør AS", .OrgNr = "999777555",
            .Epost = "sor@lordevan.example", .Telefon = "+47 38000000", .SkjemaTekst = "Samtykke & personvern", .PersonvernUrl = "https://lordevan.example/p?a=1", .VilkaarUrl = "https://lordevan.example/v"}
        ' On success, CreateAccount returns the form URL for the new namespace.
        Assert.Equal("http://127.0.0.1:8109/skjema/lordevan-sor", c.CreateAccount(account, "gdpr-nokkel-lordevan"))
        Dim back = c.GetAccount("lordevan-sor", "gdpr-nokkel-lordevan")
        Assert.Equal({"lordevan-sor", "LordeVan Sør AS", "999777555", "sor@lordevan.example", "+47 38000000", "Samtykke & personvern", "https://lordevan.example/p?a=1", "https://lordevan.example/v"},
                     {back.UrlNamespace, back.FirmaNavn, back.OrgNr, back.Epost, back.Telefon, back.SkjemaTekst, back.PersonvernUrl, back.VilkaarUrl})
        ' An account with no fields set is not created, and the result is an empty string.
        Assert.Equal("", c.CreateAccount(New Consent.ConsentAccount, "gdpr-nokkel-lordevan"))
        ' An unknown namespace still returns an object, with its fields left as Nothing.
        Assert.Null(c.GetAccount("ukjent", "gdpr-nokkel-lordevan").FirmaNavn)
    End Sub

    <Fact>
    Public Sub SA_J9_ServiceAndWorkDescriptionCodeLists()
        Dim server = Connect()
        Exec(server, "delete from ixnera.servicekode where kode in ('S81', 'S82')")
        ' The test codes start with S8, so the list checks below can filter out all other codes in
        ' the table.
        Exec(server, "insert into ixnera.servicekode values ('S81', 'Service 15 000 km'), ('S82', 'Service 30 000 km')")
        Exec(server, "delete from ixnera.dagbok_linje where nr = 880001")
        ' Journal 880001 gets three lines: B2 at position 2, S81 at position 1, and T1 flagged J.
        Exec(server, "insert into ixnera.dagbok_linje values (880001, '', 2, 'B2', 'Skift bremseklosser'), (880001, '', 1, 'S81', 'Service'), (880001, 'J', 1, 'T1', 'Tilbud dekk')")
        ' ServiceList can be enumerated; it is filtered by prefix because the table holds other
        ' codes too.
        Dim services = New ServiceList(server).Where(Function(s) s.Code.StartsWith("S8")).ToList()
        Assert.Equal({"S81", "S82"}, services.Select(Function(s) s.Code))
        ' DisplayMember joins code and text with a tab.
        Assert.Equal("S81" & vbTab & "Service 15 000 km", services(0).DisplayMember)
        Dim descriptions As New WorkDescriptionList(server)
        ' The test expects the two service codes first, followed by three entries with code 0, so
        ' the list is built from the service codes plus further entries.
        Assert.Equal({"S81", "S82", "0", "0", "0"}, descriptions.Select(Function(d) d.Code).Where(Function(d) d.StartsWith("S8") OrElse d = "0"))
        Assert.Equal("Skift luftfilter", descriptions.Last.Text)
        ' The journal list with an empty flag skips the J line and sorts by the position column,
        ' so S81 at position 1 comes before B2 at position 2.
        Dim journal As New WorkDescriptionList("880001", server, "")
        Assert.Equal({"S81", "B2"}, journal.Select(Function(d) d.Code.Trim))
        ' Texts from journal lines come back padded with spaces to 60 characters.
        Assert.Equal("Skift bremseklosser".PadRight(60), journal(1).Text)
        ' With the flag J, only the line flagged J is returned.
        Assert.Equal("T1", New WorkDescriptionList("880001", server, "J").Single.Code.Trim)
        ' A journal number that is not numeric is expected to throw.
        Assert.Throws(Of Exception)(Function() New WorkDescriptionList("dagbok 1", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J10_DealerLoginAndPartSearch()
        ' The dealer-login IBM i's fixed address is mapped to this machine for the provider.
        Dim map = Environment.GetEnvironmentVariable("IBMI_HOST_MAP")
        ' A comma is put in front of the map so that the first entry is also matched by the
        ' comma-key-equals pattern. The mapping is added only when missing, and the existing
        ' entries are kept.
        If Not ("," & map).Contains(",172.19.200.5=") Then Environment.SetEnvironmentVariable("IBMI_HOST_MAP", If(map = "", "", map & ",") & "172.19.200.5=127.0.0.1")
        Dim server = Connect()
        Exec(server, "delete from devdata.forhid where forhid in ('SA81', 'SA82')")
        Exec(server, "insert into devdata.forhid (forhid, forhpwd) values ('SA81', 'hemmelig'), ('SA82', 'annet')")
        Assert.True(RalteniaLogin.Login("SA81", "hemmelig"))
        Assert.True(RalteniaLogin.Login("SA82", "annet"))
        ' A known dealer with the other dealer's password is refused, so the check is per dealer.
        Assert.False(RalteniaLogin.Login("SA81", "annet"))
        Exec(server, "delete from kimdata.deledata where forhid in ('SA81', 'SA82')")
        Exec(server, "delete from kimdata.forhid where forhid in ('SA81', 'SA82')")
        Exec(server, "insert into kimdata.forhid (forhid, forhtxt, forhadr, forheadr, forht01) values ('SA81', 'Bil Nord AS', 'Storgata 1, 9008 Tromsø', 'nord@bil.example', '77000000'), ('SA82', 'Bil Sør AS', 'Kaia 2, 4610 Kristiansand', 'sor@bil.example', '38000000')")
        Exec(server, "insert into kimdata.deledata (forhid, lvnrfv, vtxtff, vsprff, vmrkff, lbehfv) values ('SA81', 'SA8-1001', 'Oljefilter SA8', 189.5, 'LV', 4), ('SA82', 'SA8-1001', 'Oljefilter SA8', 179, 'LV', 1), ('SA82', 'SA8-2002', 'Luftfilter SA8', 250, 'LV', 0)")
        Dim search As New ralteniaSearch
        Dim hits = search.Search("OLJEFILTER SA8", "", server)
        ' The name search matches the same part at both dealers and gives one hit per dealer row.
        Assert.Equal({"Bil Nord AS", "Bil Sør AS"}, hits.Select(Function(h) h.DealerName).OrderBy(Function(n) n))
        Dim south = hits.Single(Function(h) h.DealerName = "Bil Sør AS")
        ' A price stored as 179 comes back as text with two decimals and a comma. Stock comes back
        ' as text, and the dealer fields are joined from the dealer table.
        Assert.Equal({"SA8-1001", "179,00", "LV", "1", "Kaia 2, 4610 Kristiansand", "sor@bil.example", "38000000"},
                     {south.PartNumber, south.PartPrice, south.PartBrand, south.DealerPartStockAmount, south.DealerAddress, south.DealerEmail, south.DealerPhone})
        ' With an empty name, a part-number prefix alone selects only the part whose number starts
        ' with that prefix.
        Assert.Equal({"Luftfilter SA8"}, search.Search("", "SA8-2", server).Select(Function(h) h.PartName))
        ' This name matches one row and the number prefix matches two others, so 3 hits means a
        ' row is returned when either criterion matches.
        Assert.Equal(3, search.Search("LUFTFILTER SA8", "SA8-1", server).Count)
        ' The upper-case name above finds rows, but the same name in lower case finds none.
        Assert.Empty(search.Search("oljefilter sa8", "", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J11_TyreHotelForVehicle()
        Dim server = Connect()
        ' Each string holds a table name and its key column; the delete statement is finished by
        ' appending the list of test plates.
        For Each t In {"dekklagcx where dc_regnr", "dekklager where dl_regnr"}
            Exec(server, "delete from lvsqldta." & t & " in ('SA81111', 'SA82222')")
        Next
        Exec(server, "insert into lvsqldta.dekklagcx (dc_regnr) values ('SA81111')")
        Exec(server, "insert into lvsqldta.dekklager (dl_regnr, dl_tosettm, dl_komment, dl_dekkin2, dl_sd_dim, dl_sd_lokr, dl_vd_dim, dl_vd_pigf) values ('SA81111', 'X', 'Felger med riper', 'V', '205/55 R16 91V', 'R1', '205/55 R16 94T', 'PF')")
        Dim hotel As New Dekkhotell
        Assert.True(hotel.RegnrHarDekkhotell("SA81111", server))
        Assert.False(hotel.RegnrHarDekkhotell("SA82222", server))
        Dim data = hotel.HentDekkhotellData("SA81111", server)
        ' The test expects the middle part of the summer size and the last part of the winter size
        ' to be split out of the stored strings.
        Assert.Equal({"SA81111", "Felger med riper", "V", "R16", "R1", "94T"}, {data.Regnr, data.Kommentar, data.DekkInneKode, data.Sommerdekk.Dimensjon1B, data.Sommerdekk.LokasjonReol, data.Vinterdekk.Dimensjon1C})
        ' An X in the two-piece nut column reads as True, PF reads as stud-free, and the inside
        ' code V leaves the summer set not inside.
        Assert.Equal({True, True, True, False}, {data.HarData, data.ToSettMutter, data.Vinterdekk.Piggfri, data.Sommerdekk.Inne})
        data.DekkInneKode = "S"
        data.Vinterdekk.Piggfri = False
        data.Sommerdekk.MonsterdybdeForan = "6,5"
        ' Update writes back the changed inside code, stud flag and front tread depth, and returns
        ' True on success.
        Assert.True(data.Update(server))
        data = hotel.HentDekkhotellData("SA81111", server)
        ' After the inside code changes to S, the summer set reads as inside and the winter set as
        ' outside.
        Assert.Equal({True, False, False}, {data.Sommerdekk.Inne, data.Vinterdekk.Inne, data.Vinterdekk.Piggfri})
        Assert.Equal("6,5", data.Sommerdekk.MonsterdybdeForan)
        ' A plate with no row gives an object whose HarData is False, not Nothing.
        Assert.False(hotel.HentDekkhotellData("SA82222", server).HarData)
        Exec(server, "delete from lvsqldta.dekklaglo where do_tekst like 'SA8%'")
        Exec(server, "insert into lvsqldta.dekklaglo (do_type, do_tekst) values (0, 'SA8 Reol B'), (1, 'SA8 Gammel'), (0, 'SA8 Container A')")
        ' Only locations of type 0 are returned, sorted by text, so the location inserted last
        ' comes first.
        Assert.Equal({"SA8 Container A", "SA8 Reol B"}, hotel.HentLokasjoner(server).Where(Function(l) l.StartsWith("SA8")))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J11_TwoPieceNutFlagSurvivesSave()
        Dim server = Connect()
        Exec(server, "delete from lvsqldta.dekklager where dl_regnr = 'SA83333'")
        Exec(server, "insert into lvsqldta.dekklager (dl_regnr, dl_tosettm) values ('SA83333', 'X')")
        Dim hotel As New Dekkhotell
        ' The row starts with the flag set, so the first pass checks that clearing it is saved and
        ' the second checks that setting it again is saved.
        For Each flag In {False, True}
            Dim data = hotel.HentDekkhotellData("SA83333", server)
            data.ToSettMutter = flag
            Assert.True(data.Update(server))
            Assert.Equal(flag, hotel.HentDekkhotellData("SA83333", server).ToSettMutter)
        Next
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J12_CodeLookupsFromBkod()
        Dim server = Connect()
        ' The table name contains a dot, so it must be quoted as an identifier.
        Exec(server, "delete from qs36f.""D.BKOD"" where xkeyfb like 'SA8%'")
        Exec(server, "insert into qs36f.""D.BKOD"" (xtypfb, xkeyfb, xtxtfb) values ('P', 'SA8P1', 'Restverdi 36 mnd'), ('P', 'SA8P2', 'Restverdi 48 mnd'), ('H', 'SA8H1', 'Trygg Forsikring'), ('H', 'SA8H2', 'Sikker Skade')")
        ' Rows of type P form the leasing value codes, and rows of type H form the insurance
        ' companies.
        Assert.Equal({"SA8P1 Restverdi 36 mnd", "SA8P2 Restverdi 48 mnd"}, Oppslag.HentLeasingVerdikoder(server).Where(Function(k) k.Kode.StartsWith("SA8")).Select(Function(k) k.Kode & " " & k.Tekst))
        Assert.Equal({"SA8H1 Trygg Forsikring", "SA8H2 Sikker Skade"}, Oppslag.HentForsikringselskap(server).Where(Function(k) k.Kode.StartsWith("SA8")).Select(Function(k) k.Kode & " " & k.Tekst))
        ' Spaces around the code are ignored in the lookup.
        Assert.Equal("Sikker Skade", Oppslag.Forsikringselskaptekst(" SA8H2 ", server))
        ' A code stored under the other type gives an empty text, so the lookup is limited to
        ' insurance rows.
        Assert.Equal("", Oppslag.Forsikringselskaptekst("SA8P1", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SA_J13_PostalPlaceBothOverloads()
        Dim server = Connect()
        Exec(server, "delete from ixnera_f.postdb where pn_pnr in ('8801', '8802')")
        Exec(server, "insert into ixnera_f.postdb (pn_pnr, pn_pnavn) values ('8801', 'STAND-IN NORD'), ('8802', 'STAND-IN SØR')")
        ' The overload that takes a connection reads the rows inserted here, and an unknown postal
        ' code gives an empty string.
        Assert.Equal({"STAND-IN NORD", "STAND-IN SØR", ""}, {"8801", "8802", "8803"}.Select(Function(p) Oppslag.Poststed(p, server)))
        ' The overload without a connection returns names for postal codes this test never
        ' inserted, and an empty string for an unknown code.
        Assert.Equal({"OSLO", "TROMSØ", ""}, {"0150", "9008", "0000"}.Select(Function(p) Oppslag.Poststed(p)))
        server.Close()
    End Sub
End Class
