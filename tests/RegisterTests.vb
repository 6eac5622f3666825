Imports RentaTec.Iseries

''' <summary>Settings, access and the code registers and pick lists.</summary>
Public Class RegisterTests

    <Fact>
    Public Sub SP_J1_LibrariesFromSystemRecordAndVersionWithoutRAndM()
        ' Opening and closing a connection is enough for the library settings to be read; the test
        ' needs no server afterwards.
        Connect().Close()
        Assert.Equal("QS36F.""D", SystemSettings.LibPath)
        ' The shared version value is saved and restored in Finally, because the setter changes
        ' state that other tests read.
        Dim version = SystemSettings.i5_wg_version
        Try
            ' Setting "V7R4M0" reads back as "V740": the R and M letters are dropped and the
            ' digits are kept.
            SystemSettings.i5_wg_version = "V7R4M0"
            Assert.Equal("V740", SystemSettings.i5_wg_version)
        Finally
            SystemSettings.i5_wg_version = version
        End Try
    End Sub

    <Fact>
    Public Sub SP_J2_SalesAccessPerUserAndSwitch()
        Dim server = Connect()
        ' Type 99 rows with keys starting SU_ hold per-user access, and key SA holds the on/off
        ' switch. Both kinds are cleared here.
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb='99' and (xkeyfb like 'SU\_%' or xkeyfb='SA')")
        SystemSettings.LeggInnBrukerTilgang("OLA", server)
        ' Adding the same user twice is expected to leave one entry; the sorted list shows each
        ' user only once.
        SystemSettings.LeggInnBrukerTilgang("OLA", server)
        SystemSettings.LeggInnBrukerTilgang("KARI", server)
        Assert.True(SystemSettings.SalgSjekkBrukerTilgang("OLA", server))
        Assert.False(SystemSettings.SalgSjekkBrukerTilgang("PER", server))
        Assert.Equal({"KARI", "OLA"}, SystemSettings.SalgBrukereMedTilgang(server).OrderBy(Function(b) b))
        SystemSettings.FjernBrukerTilgang("OLA", server)
        Assert.False(SystemSettings.SalgSjekkBrukerTilgang("OLA", server))
        ' Per-user rows alone do not switch access control on; it stays off until it is activated.
        Assert.False(SystemSettings.SalgTilgangskontrollAktivert(server))
        SystemSettings.SalgAktiverTilgangskontroll(server)
        ' Activating twice must still leave a single SA row, which the count checks.
        SystemSettings.SalgAktiverTilgangskontroll(server)
        Assert.True(SystemSettings.SalgTilgangskontrollAktivert(server))
        Assert.Equal(1L, Scalar(server, "select count(*) from qs36f.""D.BKOD"" where xtypfb='99' and xkeyfb='SA'"))
        SystemSettings.SalgFjernTilgangskontroll(server)
        Assert.False(SystemSettings.SalgTilgangskontrollAktivert(server))
        server.Close()
    End Sub

    ' The password check stays in force: this only shows a new password stored and wrong ones refused.
    <Fact>
    Public Sub SP_J3_NewPasswordStoredAndWrongOrOldRefused()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb='99' and xkeyfb='SP'")
        ' With no SP row present, any password is refused.
        Assert.False(SystemSettings.SalgPassordKorrekt("feil", server))
        SystemSettings.SalgLagNyttPassord("gammelt1", server)
        SystemSettings.SalgLagNyttPassord("nytt2", server)
        ' The second new password replaces the first, leaving one SP row that holds the new text.
        Assert.Equal(1L, Scalar(server, "select count(*) from qs36f.""D.BKOD"" where xtypfb='99' and xkeyfb='SP' and xtxtfb='nytt2'"))
        ' The old password is refused once it has been changed.
        Assert.False(SystemSettings.SalgPassordKorrekt("gammelt1", server))
        Assert.False(SystemSettings.SalgPassordKorrekt("feil", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J4_NoAgreementRowGivesNoEhfNumber()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb='DA' and xkeyfb='EHF'")
        ' Without a DA/EHF row the agreement number is an empty string, not Nothing.
        Assert.Equal("", LordeVanTilganger.EHFAvtalenr(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J5_Warehouses()
        Dim server = Connect()
        ' Warehouses are BKOD type D rows; each list entry is read as ID and Text.
        SetBkod(server, "D", "Z1", "Hovedlager", "Z2", "Bruktlager")
        Dim lager = Lagersteder.LagerstedList(server).Select(Function(l) l.ID & "=" & l.Text).ToList
        Assert.Contains("Z1=Hovedlager", lager)
        Assert.Contains("Z2=Bruktlager", lager)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J6_PaymentTermsUnderThreeNames()
        Dim server = Connect()
        ' Payment terms are BKOD type K rows, read here through three different readers.
        SetBkod(server, "K", "Z30", "30 dager netto", "ZKO", "Kontant")
        Dim terms = Koderegister.HentBetalingsmetoder(server).Select(Function(k) k.Kodetype & "/" & k.Kode & "=" & k.Tekst).ToList
        Assert.Contains("K/Z30=30 dager netto", terms)
        Assert.Contains("K/ZKO=Kontant", terms)
        ' Hentkoder returns codes without their text: ZKO is found with Tekst still Nothing.
        Dim koder As List(Of Koderegister.Kode) = Koderegister.Hentkoder(server)
        Assert.Contains(koder, Function(k) k.Kode = "ZKO" AndAlso k.Tekst Is Nothing)
        ' BetalingsbetingelseListe pads each id to 15 characters.
        Assert.Contains("Z30".PadRight(15) & "=30 dager netto", Specs.Betalingsbetingelser.BetalingsbetingelseListe(server).Select(Function(b) b.ID & "=" & b.Text))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J7_SalesDataCodeLists()
        Dim server = Connect()
        ' A Z key and a Y key are seeded for each of types H, E, F, C and O, so each list below
        ' can be checked against its own type.
        For Each t In {"H", "E", "F", "C", "O"}
            SetBkod(server, t, "Z" & t, "Tekst " & t, "Y" & t, "Annen " & t)
        Next
        ' Insurance companies come from type H, buyer codes from E, trade-in codes from F and
        ' statuses from C. Each ID is padded to 15 characters.
        Assert.Contains("ZH".PadRight(15) & "Tekst H", Specs.Forsikringselskaper.ForsikringselskapListe(server).Select(Function(x) x.ID & x.Text))
        Assert.Contains("YE".PadRight(15) & "Annen E", Specs.Kjoperkoder.KjoperkodeList(server).Select(Function(x) x.ID & x.Text))
        Assert.Contains("ZF".PadRight(15) & "Tekst F", Specs.Innbyttekoder.InnbyttekodeListe(server).Select(Function(x) x.ID & x.Text))
        Assert.Contains("YC".PadRight(15) & "Annen C", Specs.Statuser.StatusListe(server).Select(Function(x) x.ID & x.Text))
        Dim typer = Specs.Fakturatyper.FakturatypeListe(server).Select(Function(x) x.ID & x.Text).ToList
        Assert.Contains("ZO".PadRight(15) & "Tekst O", typer)
        ' Invoice types read type O only, so the type C row is absent.
        Assert.DoesNotContain("ZC".PadRight(15) & "Tekst C", typer)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J8_CarColourCodesInsideAndOutside()
        Dim server = Connect()
        ' Car colour codes are stored under BKOD types M and B.
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb in ('M','B') and xkeyfb like 'Z%'")
        Specs.FargerkoderBil.LagreFargekodeBil("ZR", "Rød", "I", server)
        Specs.FargerkoderBil.LagreFargekodeBil("ZA", "Antrasitt", "I", server)
        Specs.FargerkoderBil.LagreFargekodeBil("ZS", "Sort", "U", server)
        Assert.Equal({"ZA=Antrasitt", "ZR=Rød"}, Specs.FargerkoderBil.HentFargekoderBil("I", server).
                     Where(Function(f) f.Kode.StartsWith("Z")).Select(Function(f) f.Kode & "=" & f.Tekst))
        ' The apostrophe in "Z'S" is expected to be removed before the lookup, so ZS is still
        ' found.
        Assert.Equal("Sort", Specs.FargerkoderBil.HentFargekode("Z'S", "U", server).Tekst)
        ' Looking up ZS under the wrong kind gives an empty code.
        Assert.Equal("", Specs.FargerkoderBil.HentFargekode("ZS", "I", server).Kode)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J9_CarModelCodes()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb='A' and xkeyfb like 'ZT%'")
        ' A new code is stored trimmed and upper-cased as ZT1, and the save returns an empty
        ' string.
        Assert.Equal("", Specs.Bilmodeller.LagreBilmodellkode(" zt1 ", "Ztest en", server))
        ' Saving a code that exists returns "1" and keeps the first text, as the list check below
        ' shows.
        Assert.Equal("1", Specs.Bilmodeller.LagreBilmodellkode("ZT1", "Ztest annen", server))
        ' Availability is checked without regard to case: zt1 is taken, and ZT9 is free.
        Assert.False(Specs.Bilmodeller.SjekkKodeTilgj("zt1", server))
        Assert.True(Specs.Bilmodeller.SjekkKodeTilgj("ZT9", server))
        ' When the text already exists (ignoring case), its code ZT1 is returned instead of the
        ' proposed ZT5.
        Assert.Equal("ZT1", Specs.Bilmodeller.OpprettBilmodellkode("ZTEST EN", "ZT5", server))
        ' A new text with a free code returns the proposed code exactly as given.
        Assert.Equal("zt2", Specs.Bilmodeller.OpprettBilmodellkode("Ztest to", "zt2", server))
        ' A new text with a code that is taken returns an empty string and stores nothing.
        Assert.Equal("", Specs.Bilmodeller.OpprettBilmodellkode("Ztest tre", "ZT2", server))
        Assert.Equal("Ztest to", Specs.Bilmodeller.HentKodeTekst("zt2", server))
        Assert.Contains("ZT1=Ztest en", Specs.Bilmodeller.HentBilmodellListe("", server).Select(Function(m) m.Bilmodellkode & "=" & m.Bilmodelltekst))
        ' The ordered list puts each code in parentheses in front of its text.
        Assert.Contains("(ZT2) - Ztest to", Specs.Bilmodeller.HentBilmodellListeOrdered(server).Select(Function(m) m.Bilmodelltekst))
        Assert.True(Specs.Bilmodeller.HentBilmodellAutocompleteSource(server).Contains("Ztest to"))
        ' Two rows remain: ZT1 and the code created for "Ztest to".
        Assert.Equal(2L, Scalar(server, "select count(*) from qs36f.""D.BKOD"" where xtypfb='A' and xkeyfb like 'ZT%'"))
        server.Close()
    End Sub

    ''' <summary>
    ''' Each pick list is filled from its own source table or BKOD type. Several lists start with a
    ''' placeholder entry.
    ''' </summary>
    <Fact>
    Public Sub SP_J10_ProgramBackedPickLists()
        Dim server = Connect()
        SeedPickLists(server)
        PutRow(server, "ixnera.leverandor", "nr,navn", 99001, "Ztest leverandør")
        SetBkod(server, "AA", "991", "Ztest Selger")
        SetBkod(server, "P", "ZP", "Ztest leasing")
        SetBkod(server, "J", "ZMERKE", "Ztest merke")
        Dim sections As New Specs.Sections(server)
        ' Sections start with a " - Ikke valgt" placeholder whose code is blank.
        Assert.Equal(" - Ikke valgt", sections(0).DisplayMember)
        Assert.Contains("910 - Ztestavdeling", sections.Select(Function(s) s.DisplayMember))
        Assert.Contains("ZJ=Ztestjobb", New Specs.Jobtypes(server).Select(Function(j) j.Code & "=" & j.Desc))
        Assert.Contains("ZU1 - Ztestkode", New Specs.Usercodes(server).Select(Function(u) u.DisplayMember))
        Dim channels As New Specs.SalesChannels(server)
        Assert.Equal("Ikke valgt", channels(0).Desc)
        ' The seeded text "Del/Verksted" is shown as "Del - Verksted", so the slash is displayed
        ' as " - ".
        Assert.Contains("ZS=Del - Verksted/H/F1", channels.Select(Function(c) c.Code & "=" & c.Desc & "/" & c.Mva & "/" & c.FaktType))
        Dim layouts As New Specs.InvoiceLayouts(server)
        Assert.Equal("Ikke valgt", layouts(0).Desc)
        Assert.Contains("ZL=Ztestlayout", layouts.Select(Function(l) l.Code & "=" & l.Desc))
        Assert.Contains("ZO=Ztest fakturatype", New Specs.InvoiceTypes(server).Select(Function(l) l.Code & "=" & l.Desc))
        ' With True as the second argument, the first rep is an "Uendret" placeholder.
        Dim reps As New Specs.SalesRep(server, True)
        Assert.Equal("Uendret", reps(0).Name)
        Assert.Contains("991=Ztest Selger", reps.Select(Function(r) r.Nr & "=" & r.Name))
        Dim leasing As New Specs.LeasingVerdikoder(server)
        ' The leasing list starts with an entry whose code is empty.
        Assert.Equal("", leasing(0).Code)
        Assert.Contains("ZP=Ztest leasing", leasing.Select(Function(l) l.Code & "=" & l.Desc))
        ' Leverandorer is filled only by HentListe, so construction and loading are separate
        ' steps.
        Dim leverandorer As New Bestilling.Leverandorer
        leverandorer.HentListe(server)
        Assert.Contains("99001 - Ztest leverandør", leverandorer.Select(Function(l) l.DisplayMember.ToString))
        ' Brand codes show the key as their text as well, not the BKOD text.
        Assert.Contains("ZMERKE=ZMERKE", New Specs.BrandCodes(server).Select(Function(b) b.Code & "=" & b.Text))
        Assert.Contains("ZT1=Ztest service", New ServicetabellKoder().HentServicetabellList(server).Select(Function(s) s.Kode & "=" & s.Tekst))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J11_InvoiceLayoutDefaults()
        Dim server = Connect()
        PutRow(server, "ixnera.fakturalayout", "kode,tekst,salgskanal,momskode", "ZM", "Ztest med mva", "S1", "H")
        PutRow(server, "ixnera.fakturalayout", "kode,tekst,salgskanal,momskode", "ZF", "Ztest fritatt", "S2", "F")
        ' retur starts as "x" so the test can show that every call overwrites it.
        Dim kanal = "", mva = "", retur = "x"
        ' The results come back through the ByRef arguments kanal, mva and retur.
        Specs.InvoiceLayouts.GetLayoutOptions("ZM", kanal, mva, retur, server)
        Assert.Equal({"S1", "H", "00"}, {kanal, mva, retur})
        Specs.InvoiceLayouts.GetLayoutOptions("ZF", kanal, mva, retur, server)
        Assert.Equal({"S2", "F", "00"}, {kanal, mva, retur})
        ' An unknown layout clears both outputs and sets retur to "51".
        Specs.InvoiceLayouts.GetLayoutOptions("ZX", kanal, mva, retur, server)
        Assert.Equal({"", "", "51"}, {kanal, mva, retur})
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J12_HourlyRatesSalesAndInternal()
        Dim server = Connect()
        PutRow(server, "ixnera.timepris", "liste,p,v,l,a,t,r", "U", 650.5, 700, 800, 900, 1000, 1100)
        PutRow(server, "ixnera.timepris", "liste,p,v,l,a,t,r", "I", 400, 410, 420, 430, 440, 450.25)
        Dim u = Specs.Timepris.HentTimepriser(server)
        Assert.Equal({650.5, 700, 800, 900, 1000, 1100}, {u.P, u.V, u.L, u.A, u.T, u.R})
        Dim i = Specs.InnTimepris.HentInntimepriser(server)
        Assert.Equal({400, 410, 420, 430, 440, 450.25}, {i.P, i.V, i.L, i.A, i.T, i.R})
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J14_LoadAllCodeRegisters()
        Dim server = Connect()
        SeedPickLists(server)
        Dim register As New Specs.KodeRegister
        ' A single HentKoder call fills all six lists checked below.
        register.HentKoder(server)
        Assert.Contains("ZU1", register.Usercodes.Select(Function(x) x.Code))
        Assert.Contains("910", register.Sections.Select(Function(x) x.Code))
        Assert.Contains("ZS", register.SalesChannels.Select(Function(x) x.Code))
        Assert.Contains("ZJ", register.Jobtypes.Select(Function(x) x.Code))
        Assert.Contains("ZL", register.Invoicelayouts.Select(Function(x) x.Code))
        Assert.Contains("ZO", register.Invoicetypes.Select(Function(x) x.Code))
        server.Close()
    End Sub

    ''' <summary>
    ''' Seeds the rows with Z or 9xx keys that both the pick-list test and the code-register test
    ''' look for.
    ''' </summary>
    Private Sub SeedPickLists(server As Server)
        ' Department 910 goes into dtix001 with type 02, the table the staff tests also read
        ' departments from.
        PutRow(server, "tidrdta.dtix001", "xkeyft,xtypft,xtxtft", "910", "02", "Ztestavdeling")
        PutRow(server, "ixnera.jobbtype", "kode,tekst", "ZJ", "Ztestjobb")
        PutRow(server, "ixnera.servicekode", "kode,tekst", "ZU1", "Ztestkode")
        PutRow(server, "ixnera.salgskanal", "kode,tekst,mva,fakttype", "ZS", "Del/Verksted", "H", "F1")
        PutRow(server, "ixnera.fakturalayout", "kode,tekst", "ZL", "Ztestlayout")
        PutRow(server, "ixnera.servicetabell", "kode,navn", "ZT1", "Ztest service")
        SetBkod(server, "O", "ZO", "Ztest fakturatype")
    End Sub
End Class

''' <summary>Set-up rows for the register tests.</summary>
Friend Module RegisterRows
    ''' <summary>Puts BKOD rows of one type, given as key and text pairs, in place of any with those keys.</summary>
    Sub SetBkod(server As Server, type As String, ParamArray keyText() As String)
        ' Arguments are taken two at a time, key then text, so an even count is needed. Each pair
        ' is deleted and then inserted, so a rerun leaves one row per key.
        For i = 0 To keyText.Length - 1 Step 2
            Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb=? and xkeyfb=?", type, keyText(i))
            Exec(server, "insert into qs36f.""D.BKOD"" (xtypfb,xkeyfb,xtxtfb) values (?,?,?)", type, keyText(i), keyText(i + 1))
        Next
    End Sub

    ''' <summary>Puts one row in place of any with the same value in the first column.</summary>
    Sub PutRow(server As Server, table As String, cols As String, ParamArray values() As Object)
        ' Only the first column serves as the key: rows whose first column equals the first value
        ' are deleted.
        Exec(server, "delete from " & table & " where " & cols.Split(","c)(0) & "=?", values(0))
        ' One placeholder is written per value. For example, cols "kode,tekst" with two values
        ' gives "values (?,?)".
        Exec(server, "insert into " & table & " (" & cols & ") values (" & String.Join(",", values.Select(Function(v) "?")) & ")", values)
    End Sub
End Module
