Imports RentaTec.Iseries
Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.Parts

''' <summary>Workshop campaigns, fixed prices, invoice printing, the report, parts and the service menu.</summary>
Public Class JournalPartsTests

    ' Campaign JPK<x> rows for the given regnrs (period 2030), with the campaign's text.
    Private Shared Sub Campaign(server As Server, code As String, fra As Integer, til As Integer, ParamArray regnrs() As String)
        ' Removes every earlier row for the code, including its text in ixnera.kampanje, so a test
        ' adds the text only after calling this.
        Exec(server, "delete from qs36f.""D.GKMP"" where jkkdfg = ?", code)
        Exec(server, "delete from ixnera.kampanje where kode = ?", code)
        For Each r In regnrs
            ' One D.GKMP row per regnr, all sharing the code and period; the ? markers are bound
            ' in the order of the arguments after the SQL.
            Exec(server, "insert into qs36f.""D.GKMP"" (jregfg, jkkdfg, jkfdfg, jktdfg) values (?, ?, ?, ?)", r, code, fra, til)
        Next
    End Sub

    ' Cars JP12021 (customer 991221, class PB, PKK deadline 15.06.2030) and JP12022 (customer 991222).
    Private Shared Sub AddCars(server As Server)
        ' JP12021 has chassis KNA12021 and last workshop visit 20290301; JP12022 has 0 and an
        ' empty chassis, which the PKK tests use as the case with no data.
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb in ('JP12021', 'JP12022')")
        Exec(server, "insert into qs36f.""D.BREG"" (bregfb, bmrkfb, bmkdfb, bmarfb, bfrgfb, bbnrfb, bklkfb, bsvbfb, bchnfb) values " &
             "('JP12021', 'KIA', 'CEED', 2020, 20200115, 991221, 'PB', 20290301, 'KNA12021'), ('JP12022', 'KIA', 'RIO', 2019, 20190610, 991222, 'VB', 0, '')")
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr in (991221, 991222)")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr, radrfr, rpnrfr, rpadfr, rtl3fr, rrrsfr) values " &
             "(991221, 'Kari Kampanje', 'Vei 1', '0150', 'OSLO', '99112233', 'R'), (991222, 'Ola Kampanje', 'Vei 2', '5003', 'BERGEN', '', '')")
        Exec(server, "delete from qs36f.a_gpkk where sregfg in ('JP12021', 'JP12022')")
        ' The deadline follows 38 filler characters in the row's second column; JP12022 gets no
        ' row here.
        Exec(server, "insert into qs36f.a_gpkk values ('JP12021', ?)", New String("x"c, 38) & "20300615")
    End Sub

    ''' <summary>
    ''' Each car gets one entry per campaign row, with the text taken from ixnera.kampanje where
    ''' present and left blank where not (JPK2).
    ''' </summary>
    <Fact>
    Public Sub WJ_J30_VehicleCampaigns()
        Dim server = Connect()
        AddCars(server)
        ' All campaign rows of both cars are removed first, so only JPK1 and JPK2 are seen here.
        Exec(server, "delete from qs36f.""D.GKMP"" where jregfg in ('JP12021', 'JP12022')")
        Campaign(server, "JPK1", 20300101, 20300331, "JP12021")
        Campaign(server, "JPK2", 20300201, 20300430, "JP12021", "JP12022")
        Exec(server, "insert into ixnera.kampanje values ('JPK1', 20300101, 20300331, 'Airbag')")
        Dim list = Campaigne.GetCampaigneList("JP12021", server)
        Assert.Equal({"JP12021 JPK1 20300101 20300331  Airbag", "JP12021 JPK2 20300201 20300430  "},
                     list.Select(Function(c) String.Join(" ", c.Regnr, c.Code, c.PeriodeFrom, c.PeriodeTo, c.Flag, c.Text)))
        Assert.True(Campaigne.VehicleRegnrHasCampaigne("JP12021", server))
        ' With an empty regnr, the chassis number from D.BREG finds the same car.
        Assert.True(Campaigne.VehicleRegnrHasCampaigne("", server, "KNA12021"))
        ' Once both campaigns are done the car has none left ("51").
        list(0).UpdateStatus("X", server)
        Assert.True(Campaigne.VehicleRegnrHasCampaigne("JP12021", server))
        list(1).UpdateStatus("X", server)
        Assert.False(Campaigne.VehicleRegnrHasCampaigne("JP12021", server))
        Assert.Equal({"X", "X"}, Campaigne.GetCampaigneList("JP12021", server).Select(Function(c) c.Flag))
        ' Marking JPK2 done for JP12021 did not touch the JP12022 row of the same campaign.
        Assert.True(Campaigne.VehicleRegnrHasCampaigne("JP12022", server))
        ' An unknown regnr gives an empty list and False.
        Assert.Empty(Campaigne.GetCampaigneList("JP12999", server))
        Assert.False(Campaigne.VehicleRegnrHasCampaigne("JP12999", server))
    End Sub

    <Fact>
    Public Sub WJ_J31_FindCampaigns()
        Dim server = Connect()
        Campaign(server, "JPKA", 20300101, 20300331, "JP12031")
        Campaign(server, "JPKB", 20300201, 20300630, "JP12031", "JP12032")
        ' Only JPKA and JPKB are kept, so campaigns from other tests in the same tables do not
        ' disturb the order checks.
        Dim codes = Function(l As List(Of Kampanje)) l.Where(Function(k) k.KampanjeKode Like "JPK[AB]").
            Select(Function(k) k.KampanjeKode & " " & k.Fradato & " " & k.Tildato).ToArray
        Assert.Contains("JPKA", Kampanje.HentKampanjekoder(server))
        ' A campaign ending after the period's end is left out: ending the period at 20300531
        ' drops JPKB, which runs to 20300630.
        Assert.Equal({"JPKA 20300101 20300331", "JPKB 20300201 20300630"}, codes(Kampanje.HentKampanjekoder(20300101, 20300630, server)))
        Assert.Equal({"JPKA 20300101 20300331"}, codes(Kampanje.HentKampanjekoder(20300101, 20300531, server)))
        ' The one-date lookup gives the campaigns running on that date.
        Assert.Equal({"JPKA 20300101 20300331", "JPKB 20300201 20300630"}, codes(Kampanje.HentKampanjekoder(20300215, server)))
        ' On 20300501 JPKA, over since 20300331, is not running.
        Assert.Equal({"JPKB 20300201 20300630"}, codes(Kampanje.HentKampanjekoder(20300501, server)))
        ' The text search ignores case ("jpk" finds JPKA and JPKB); here JPKB comes first.
        Assert.Equal({"JPKB 20300201 20300630", "JPKA 20300101 20300331"}, codes(Kampanje.SokKampenjekode("jpk", server)))
        Assert.Empty(Kampanje.SokKampenjekode("JPKZZ", server))
        ' Eleven later campaigns: the ten latest come back, the latest first.
        For i = 1 To 11
            ' Codes JPS01 to JPS11 start on 20310101 to 20310111 (20310100 + i), one day apart.
            Campaign(server, "JPS" & i.ToString("00"), 20310100 + i, 20311231, "JP12031")
        Next
        ' Range(2, 10) is 2 to 11; reversed, it gives JPS11 down to JPS02, so the earliest, JPS01,
        ' is the one left out.
        Assert.Equal(Enumerable.Range(2, 10).Reverse.Select(Function(i) "JPS" & i.ToString("00")), Kampanje.SokSistBrukteKampanjer(server).Select(Function(k) k.KampanjeKode))
        ' Removed so that later runs are not given these as the latest campaigns.
        Exec(server, "delete from qs36f.""D.GKMP"" where jkkdfg like 'JPS%'")
    End Sub

    ''' <summary>
    ''' A campaign is written or rewritten for every regnr in D.GKMPR, with the period and text
    ''' given.
    ''' </summary>
    <Fact>
    Public Sub WJ_J32_StartRegnrListUpdateAndReadCampaign()
        Dim server = Connect()
        Campaign(server, "JPKC", 20290101, 20290131, "JP12033")
        Exec(server, "update qs36f.""D.GKMP"" set jskdfg = 'X' where jkkdfg = 'JPKC'")
        ' D.GKMPR is emptied entirely, so only the two regnrs inserted next feed the update.
        Exec(server, "delete from qs36f.""D.GKMPR""")
        Exec(server, "insert into qs36f.""D.GKMPR"" values ('JP12033'), ('JP12034')")
        ' Dates are passed as dd.MM.yyyy and stored as yyyymmdd, so 01.04.2030 becomes 20300401.
        Kampanje.StartRegnrListeKampanjeOppdatering("JPKC", "01.04.2030", "30.04.2030", "Bremser", SystemSettings.Sql_Read_Lib_Prefix, server)
        Dim k = Kampanje.HentKampanje("JPKC", server)
        Assert.Equal({"JPKC", "20300401", "20300430", "Bremser"}, {k.KampanjeKode.Trim, k.Fradato.Trim, k.Tildato.Trim, k.Beskrivelse.Trim})
        ' Both cars of the list are in it, the one already there keeping its done-code.
        Assert.Equal({"JP12033 X 20300401", "JP12034  20300401"}, {"JP12033", "JP12034"}.Select(
            Function(r) r & " " & Campaigne.GetCampaigneList(r, server).Single.Flag & " " & Campaigne.GetCampaigneList(r, server).Single.PeriodeFrom))
        ' An unknown campaign is handed back as sent.
        Dim none = Kampanje.HentKampanje("JPKNONE", server)
        Assert.Equal({"JPKNONE", "", ""}, {none.KampanjeKode.Trim, none.Fradato.Trim, none.Beskrivelse.Trim})
    End Sub

    ''' <summary>
    ''' Cars in a campaign are read in three shapes (contact data, service mailing and PKK), drawn
    ''' from the car, customer and PKK registers.
    ''' </summary>
    <Fact>
    Public Sub WJ_J33_CarsInACampaign()
        Dim server = Connect()
        AddCars(server)
        Campaign(server, "JPKD", 20300101, 20301231, "JP12021", "JP12022")
        ' Sorted by regnr so the asserts do not rest on the order the lookup returns.
        Dim cars = Kampanje.HentKampanjeBiler("JPKD", server).OrderBy(Function(c) c.Regnr).ToList
        Assert.Equal({"JP12021 991221 Kari Kampanje OSLO 99112233 KIA CEED 2020 20200115 PB", "JP12022 991222 Ola Kampanje BERGEN  KIA RIO 2019 20190610 VB"},
                     cars.Select(Function(c) String.Join(" ", c.Regnr, c.Custnr, c.Name, c.Postadr, c.Cellphone, c.Brand, c.Modell, c.YearModell, c.FirstRegDate, c.Classification)))
        Assert.Equal(New Date(Date.Now.Year, 1, 31), CDate(cars(0).PkkDate))
        Dim k As New Kampanje With {.KampanjeKode = "JPKD"}
        Dim service = Kampanje.HentKampanjeBilerService(k, server).OrderBy(Function(c) c.Regnr).ToList
        ' Postadresse joins postal number and place; R is the reservation code from D.RESK, and
        ' FregDatoAar is the year of first registration.
        Assert.Equal({"JP12021 991221 0150 OSLO R 2020", "JP12022 991222 5003 BERGEN  2019"},
                     service.Select(Function(c) String.Join(" ", c.Regnr, c.Kundenr, c.Postadresse, c.Reservasjonskode, c.FregDatoAar)))
        ' Each car with its PKK deadline as dd/mm/yyyy; a car not in the PKK register gets 01/01/1901.
        Dim pkk = Kampanje.HentKampanjeBilerPkk(k, server).OrderBy(Function(c) c.Regnr).ToList
        ' SistVerkstedBesok comes back raw as yyyymmdd here, while the PKK deadline is formatted.
        Assert.Equal({"JP12021", "15/06/2030", "20290301", "0150 OSLO"}, {pkk(0).Regnr, pkk(0).PkkDate, pkk(0).SistVerkstedBesok, pkk(0).Postadr})
        Assert.Equal({"JP12022", "01/01/1901"}, {pkk(1).Regnr, pkk(1).PkkDate})
        ' dtp0521r: one class, or all; no workshop visit ("0") gives a blank date.
        Dim pb = Kampanje.PKK_kampanje("PB", k, server).Single
        ' PKK_kampanje formats the last visit as dd/mm/yyyy (20290301 becomes 01/03/2029) and
        ' gives the postal number apart from the place.
        Assert.Equal({"JP12021", "15/06/2030", "01/03/2029", "0150", "R"}, {pb.Regnr.Trim, pb.PkkDate, pb.SistVerkstedBesok, pb.Postnr.Trim, pb.Reservasjonskode})
        Dim all = Kampanje.PKK_kampanje("", k, server)
        Assert.Equal({"JP12021", "JP12022"}, all.Select(Function(c) c.Regnr.Trim))
        ' Unlike HentKampanjeBilerPkk, a car without a PKK row gets a blank deadline here.
        Assert.Equal({"", ""}, {all(1).PkkDate.Trim, all(1).SistVerkstedBesok})
    End Sub

    ''' <summary>
    ''' HentPkkFrist reads the stored deadline, with 1901-01-01 standing for none;
    ''' HentPkkFristForRegnr takes no server and works from the regnr and a year alone.
    ''' </summary>
    <Fact>
    Public Sub WJ_J34_PkkDeadline()
        Dim server = Connect()
        AddCars(server)
        Assert.Equal(New Date(2030, 6, 15), Kampanje.HentPkkFrist(server, "JP12021"))
        Assert.Equal(New Date(1901, 1, 1), Kampanje.HentPkkFrist(server, "JP12022"))
        Assert.Equal(New Date(2030, 5, 31), Kampanje.HentPkkFristForRegnr("AB12345", 2030))
        ' Differing only in the last digit, AB12345 and AB12347 give the end of May and the end of
        ' November 2030.
        Assert.Equal(New Date(2030, 11, 30), Kampanje.HentPkkFristForRegnr("AB12347", 2030))
        ' A regnr with only four digits gives 1901-01-01.
        Assert.Equal(New Date(1901, 1, 1), Kampanje.HentPkkFristForRegnr("AB1234", 2030))
    End Sub

    ''' <summary>
    ''' Fixed workshop prices are read by category; the columns are written as text with decimal
    ''' commas.
    ''' </summary>
    <Fact>
    Public Sub WJ_J35_FixedWorkshopPrices()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.GOPR"" where okatfg = 'JPKAT'")
        Exec(server, "insert into qs36f.""D.GOPR"" (okatfg, omrkfg, oopkfg, omkdfg, osknfg, otidfg, otxtfg, ovkdfg, ofprfg, otprfg) values " &
             "('JPKAT', 'KIA', 'S10', 'CEED', 'V', '1,5', 'Service 10', 1, '2490,00', '995,00'), ('JPKAT', 'KIA', 'S20', 'RIO', 'V', '0,5', 'Hjulskift', 0, '450,00', '900,00')")
        Assert.Contains("JPKAT", FastpriserVerksted.HentKategorier(server))
        Dim prices = FastpriserVerksted.HentFastpriser("JPKAT", "", "", server).OrderBy(Function(f) f.Kode).ToList
        ' The amounts come back as numbers (2490,00 as 2490), the time as its text "1,5", and
        ' ovkdfg 1 or 0 as HarVarer True or False.
        Assert.Equal({"S10 CEED 1,5 Service 10 True 2490 995", "S20 RIO 0,5 Hjulskift False 450 900"},
                     prices.Select(Function(f) String.Join(" ", f.Kode.Trim, f.Modellkode.Trim, f.Tid, f.Tekst.Trim, f.HarVarer, f.Fastpris, f.Timepris)))
        Assert.Empty(FastpriserVerksted.HentFastpriser("JPKAT0", "", "", server))
    End Sub

    ''' <summary>
    ''' Invoice print requests are written and read back with GetPrintCopy.
    ''' </summary>
    <Fact>
    Public Sub WJ_J36_PrintAndReprintAnInvoice()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.GHEAD"" where pon2fg in (991231, 991232)")
        Exec(server, "delete from ixnera.fakturautskrift where ordrenr in (991231, 991232)")
        Exec(server, "insert into qs36f.""D.GHEAD"" (pon2fg, pkodfg) values (991231, ''), (991232, 'U')")
        Dim inv As New Invoice With {.Ordernr = "991231", .Formular_copy = "KF", .PrinterID = "PRT7", .Copies = "1"}
        Assert.Equal("00", inv.PrintTest(server))
        ' PrintTest leaves form and printer blank in the stored request; Print then writes them.
        Assert.Equal({"991231", "", ""}, Copy(inv, server))
        Assert.Equal("00", inv.Print(server))
        Assert.Equal({"991231", "KF", "PRT7"}, Copy(inv, server))
        ' PrintCopy replaces form and printer, and its third argument, 2, is read back in Drawer.
        Assert.Equal("00", inv.PrintCopy("KF2", "PRT8", "2", server))
        Assert.Equal({"991231", "KF2", "PRT8", "2"}, Copy(inv, server).Append(inv.GetPrintCopy(server).Drawer))
        ' A deleted or unknown order is not printed.
        For Each nr In {"991232", "991239"}
            Dim other As New Invoice With {.Ordernr = nr, .Formular_copy = "KF", .PrinterID = "PRT7"}
            Assert.Equal("51", other.Print(server))
            Assert.Equal("51", other.PrintTest(server))
        Next
    End Sub

    ''' <summary>
    ''' Reduces the stored print request to order number, form and printer for the asserts.
    ''' </summary>
    Private Shared Function Copy(inv As Invoice, server As Server) As String()
        Dim c = inv.GetPrintCopy(server)
        Return {c.Ordernr, c.Formular_copy, c.PrinterID}
    End Function

    ''' <summary>
    ''' Unsettled workshop orders are reported for a date range, and the options chosen are stored
    ''' and read back.
    ''' </summary>
    <Fact>
    Public Sub WJ_J37_UnsettledWorkshopOrdersReport()
        Dim server = Connect()
        AddCars(server)
        Exec(server, "delete from qs36f.""D.GHEAD"" where pon2fg between 991241 and 991244")
        ' 991241 and 991243 are plain; 991242 has pfnrfg 55 and 991244 code U, and both are left
        ' out.
        Exec(server, "insert into qs36f.""D.GHEAD"" (pon2fg, podtfg, pregfg, pfnrfg, pkodfg) values (991241, 20300310, 'JP12022', 0, ''), " &
             "(991242, 20300312, 'JP12021', 55, ''), (991243, 20300320, 'JP12021', 0, ''), (991244, 20300321, 'JP12021', 0, 'U')")
        Dim lines = Rapport.UoppgjorteVerkstedordrer.HentRapport(server, "01.03.2030", "31.03.2030", True, False, "b").
            Where(Function(l) l.StartsWith("99124")).ToArray
        Assert.Equal({"991241", "991243"}, lines.Select(Function(l) l.Substring(0, 6)))
        ' A line holds the order number, the date as dd.MM.yyyy and the regnr.
        Assert.StartsWith("991241  10.03.2030 JP12022", lines(0))
        Dim valg = Rapport.UoppgjorteVerkstedordrer.HentInnmelding(server)
        ' The last call's options are stored: True gives J, False gives S, and the sort key "b" is
        ' stored as "bilmerke".
        Assert.Equal({"01.03.2030", "31.03.2030", "J", "S", "bilmerke"}, {valg.Fradato, valg.Tildato, valg.A_deler, valg.Kostpris, valg.Sortering})
        ' No order of this test is dated 15 to 19 March (they are dated 10, 12, 20 and 21 March).
        Assert.Empty(Rapport.UoppgjorteVerkstedordrer.HentRapport(server, "15.03.2030", "19.03.2030", False, True, "").Where(Function(l) l.StartsWith("99124")))
        valg = Rapport.UoppgjorteVerkstedordrer.HentInnmelding(server)
        ' Here False gives N, True gives K, and an empty sort key is stored as Nothing.
        Assert.Equal({"N", "K", Nothing}, {valg.A_deler, valg.Kostpris, valg.Sortering})
    End Sub

    ' Parts JP12-<n> of brand JPB in store 01 (stock 5, cost 120, location A-12).
    Private Shared Sub AddPart(server As Server, nr As String, text As String, Optional brand As String = "JPB", Optional price As Decimal = 200)
        Exec(server, "delete from qs36f.""D.VARE"" where vvnrff = ?", nr)
        Exec(server, "delete from qs36f.""D.LAGER"" where lvnrfv = ?", nr)
        Exec(server, "delete from ixnera.henvisning where fra = ? or til = ?", nr, nr)
        Exec(server, "insert into qs36f.""D.VARE"" (vvnrff, vtxtff, vsprff, vmrkff, vgrnff) values (?, ?, ?, ?, 'G1')", nr, text, price, brand)
        Exec(server, "insert into qs36f.""D.LAGER"" (lvnrfv, llnrfv, lbehfv, lkstfv, llplfv) values (?, 1, 5, 120, 'A-12')", nr)
    End Sub

    <Fact>
    Public Sub WJ_J38_PartDetailsForAStore()
        Dim server = Connect()
        AddPart(server, "JP12-100", "Oljefilter")
        AddPart(server, "JP12-099", "Oljefilter gammel")
        Exec(server, "insert into ixnera.henvisning values ('JP12-099', 'JP12-100')")
        Exec(server, "delete from qs36f.""D.REST"" where evnrfv = 'JP12-100'")
        Exec(server, "insert into qs36f.""D.REST"" (evnrfv, eknrfv, erstfv) values ('JP12-100', 991223, 2)")
        Exec(server, "delete from ixnera.reservasjon where delenr = 'JP12-100'")
        Exec(server, "insert into ixnera.reservasjon values ('JP12-100', 'JP12021', '2030-03-01', 1, 991241)")
        Dim p As New Part
        p.Load("JP12-100", "01", server)
        ' The sales price is 200 with 25 % added (250.00), the available 4.00 matches stock 5 less
        ' the 1 reserved, and JP12-099 shows as the old number because the reference points from
        ' it to JP12-100.
        Assert.Equal({"JP12-100", "01", "Oljefilter", "A-12", "JP12-099", "", "200.00", "250.00", "5.00", "2.00", "1", "4.00", "120.00"},
                     {p.Partnumber, p.Storenumber, p.Parttext, p.Location, p.Old_Partnumber, p.New_Partnumber, p.Salesprice_No_Tax, p.Salesprice,
                      p.Stock_Amount, p.Rest_Customer, p.Reserved_Workshop, p.Disp_Amount, p.Costprice})
        ' Another store, or an unknown part, is handed back as sent.
        p.Load("JP12-100", "02", server)
        Assert.Equal({"JP12-100", "02", "", "0"}, {p.Partnumber, p.Storenumber, p.Parttext, p.Stock_Amount})
    End Sub

    <Fact>
    Public Sub WJ_J39_PartReferenceNumbers()
        Dim server = Connect()
        AddPart(server, "JP12-200", "Tennplugg")
        AddPart(server, "JP12-201", "Tennplugg ny")
        AddPart(server, "JP12-202", "Tennplugg nyest")
        ' The arguments are the part, its new number and its old number; the first link has no old
        ' number.
        Assert.Equal("00", Part.LeggTilHenvisningsNummer("JP12-200", "JP12-201", "", server))
        Assert.Equal("00", Part.LeggTilHenvisningsNummer("JP12-201", "JP12-202", "JP12-200", server))
        ' For the middle part, both neighbours come back with their texts, and returkode is 00.
        Dim h = Part.HentHenvisningsData("JP12-201", server)
        Assert.Equal({"JP12-201", "Tennplugg ny", "JP12-202", "Tennplugg nyest", "JP12-200", "Tennplugg", "00"},
                     {h.delenr, h.delenrtekst, h.nyttnr, h.nyttnrtekst, h.gammeltnr, h.gammeltnrtekst, h.returkode})
        Dim expected = {"JP12-201 Tennplugg ny", "JP12-202 Tennplugg nyest"}
        ' The list from the first part follows the chain forward: 201, then 202.
        Assert.Equal(expected, Part.VisHenvisningsListe("JP12-200", server).Select(Function(l) String.Join(" ", l)))
        Assert.Equal(expected, New Part().Henvisningsnr("JP12-200", server).Select(Function(l) String.Join(" ", l)))
        ' Numbers that are no part are refused ("51").
        Assert.Equal("51", Part.LeggTilHenvisningsNummer("JP12-200", "JP12-999", "", server))
        Assert.Equal("51", Part.HentHenvisningsData("JP12-999", server).returkode)
        Assert.Empty(Part.VisHenvisningsListe("JP12-999", server))
    End Sub

    <Fact>
    Public Sub WJ_J40_StockAndSupplierQuantities()
        Dim server = Connect()
        Exec(server, "delete from ixnera.leverandorlager")
        Exec(server, "insert into ixnera.leverandorlager values ('X', 'Importør X', 'JPB', 'JP12-300', 4), ('Y', 'Grossist Y', 'JPC', 'JP12-300', 3), " &
             "('Y', 'Grossist Y', 'JPC', 'JP12-301', 9)")
        Dim p As New Part With {.Partnumber = "JP12-300"}
        ' Each brand matches one supplier's rows: JPB gives X's 4 and JPC gives Y's 3, while X has
        ' no JP12-301 row, which gives 0.
        Assert.Equal({4, 3, 0}, {p.QueryDistr("JPB", server), p.QueryDistr("JPC", server), p.QueryDistr("JPB", server, "JP12-301")})
        Assert.Equal({"X", "Y"}, p.GetQueryExternalPrefixes(server))
        Dim firm As String = ""
        ' firm is filled by reference with the supplier's name.
        Assert.Equal(3, p.QueryExternalAmount("Y", server, firm))
        Assert.Equal("Grossist Y", firm)
        ' An empty prefix sums over all suppliers: 4 + 3 = 7.
        Assert.Equal(7, p.QueryExternalAmount("", server, firm))
        ' Every supplier appears, and one with no row for the part shows 0.
        Assert.Equal({"JP12-301 0 Importør X", "JP12-301 9 Grossist Y"},
                     p.QueryExternalAmountAll(server, "JP12-301").Select(Function(i) String.Join(" ", i.PartNr, i.Amount, i.FirmName)))
    End Sub

    <Fact>
    Public Sub WJ_J41_ReservationsBackOrdersAndPurchaseOrders()
        Dim server = Connect()
        AddCars(server)
        AddPart(server, "JP12-400", "Bremsevæske")
        Exec(server, "delete from ixnera.reservasjon where delenr = 'JP12-400'")
        Exec(server, "insert into ixnera.reservasjon values ('JP12-400', 'JP12021', '2030-03-02', 2, 991241), ('JP12-400', 'JP12022', '2030-03-01', 1, 991243)")
        Exec(server, "delete from qs36f.""D.REST"" where evnrfv = 'JP12-400'")
        Exec(server, "insert into qs36f.""D.REST"" (evnrfv, eknrfv, enrfv, ebesfv, elevfv, erstfv, edatfv, eflvfv, etxtfv, elnrfv, eeprfv) values " &
             "('JP12-400', 991221, 991251, 3, 1, 2, '2030-03-05', '2030-03-20', 'Bremsevæske', 1, 99.5), " &
             "('JP12-400', 991222, 991252, 1, 1, 0, '2030-03-06', '2030-03-06', 'Bremsevæske', 1, 99.5)")
        Exec(server, "delete from qs36f.""D.BESTR"" where ovnrfv = 'JP12-400'")
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, olnrfv, obnrfv, obtpfv, odatfv, oantfv, orstfv, olukfv, okodfv) values " &
             "('JP12-400', 1, 7001, 'L', 20300301, 10, 10, 12, ''), ('JP12-400', 1, 7002, 'L', 20300302, 5, 5, 12, 'U')")
        Dim reserved = Part.ReservertOrdrer("JP12-400", server)
        ' Here the reservation from 01.03 comes before the one from 02.03, although it was
        ' inserted second.
        Assert.Equal({"JP12022 01.03.2030 1 991243", "JP12021 02.03.2030 2 991241"},
                     reserved.Select(Function(r) String.Join(" ", r.Regnr.Trim, r.Indate, r.Amount, r.Ordernr)))
        Dim p As New Part With {.Partnumber = "JP12-400"}
        Assert.Equal(2, p.GetReservDetails(server).Count)
        ' Back orders still outstanding.
        Dim rest = Part.Restordrer("JP12-400", server).Single
        ' Only the order with 2 still outstanding is listed; 991252, delivered in full, is not.
        Assert.Equal({"991221", "05.03.2030", "2.00", "991251", "20.03.2030"}, {rest.CustId, rest.OrderDate, rest.Rest, rest.OrderID, rest.ExpDate})
        Assert.Single(p.GetRestCustomerDetails(server))
        ' Order 7002 has code U and is left out; quantities are formatted with two decimals.
        Dim order = p.GetOrderDetails(server).Single
        Assert.Equal({"7001", "L", "20300301", "10.00", "12"}, {order.Bestnr, order.Besttype, order.Bestdato, order.BestAnt, order.Leveringsuke})
        ' The back-order register, by part, by part and customer, and by customer.
        Dim lines = Part.RestBestillinger("JP12-400", "", server).OrderBy(Function(l) l.Ordrenr).ToList
        ' The register also lists lines with nothing left (991252), and gives the unit price with
        ' a decimal comma.
        Assert.Equal({"991251 991221 3 1 2 05.03.2030 20.03.2030 99,5", "991252 991222 1 1 0 06.03.2030 06.03.2030 99,5"},
                     lines.Select(Function(l) String.Join(" ", l.Ordrenr, l.Kundenr, l.AntallBestilt, l.AntallLevert, l.AntallRest,
                                                          l.Dato.ToString("dd.MM.yyyy"), l.ForventetLeveringsdato.ToString("dd.MM.yyyy"), l.Enhetspris)))
        Assert.Equal("991251", Part.RestBestillinger("JP12-400", "991221", server).Single.Ordrenr)
        Assert.Equal({"JP12-400"}, Part.RestBestillinger("", "991222", server).Select(Function(l) l.Varenummer))
        Assert.Empty(Part.RestBestillinger("JP12-999", "", server))
    End Sub

    <Fact>
    Public Sub WJ_J42_PartSearch()
        Dim server = Connect()
        AddPart(server, "JP12-500", "Bremsekloss foran")
        AddPart(server, "JP12-501", "Bremseskive bak")
        AddPart(server, "JP12-502", "Bremsekloss bak", "JPC")
        ' The partial number JP12-50 matches three parts, and brand JPB drops JP12-502 of brand
        ' JPC.
        Dim found = New PartSearch(PartSearchType.Number, "JP12-50", "JPB", server)
        Assert.Equal({"JP12-500 Bremsekloss foran 200.00 JPB 5.00 01 G1 A-12", "JP12-501 Bremseskive bak 200.00 JPB 5.00 01 G1 A-12"},
                     found.Select(Function(i) String.Join(" ", i.PartNr, i.PartText, i.PartPrice, i.PartBrandCode, i.PartAmount, i.PartLagernr, i.PartGroup, i.Lokalisering)))
        ' An empty brand searches all brands, and "kloss" is found inside longer texts.
        Dim byText = New PartSearch(PartSearchType.Text, "kloss", "", server).Where(Function(i) i.PartNr.StartsWith("JP12-"))
        Assert.Equal({"JP12-500", "JP12-502"}, byText.Select(Function(i) i.PartNr))
        ' A brand no part has gives nothing.
        Assert.Empty(New PartSearch(PartSearchType.Number, "JP12-50", "JPX", server))
    End Sub

    <Fact>
    Public Sub WJ_J43_RegisterANewPart()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.VARE"" where vvnrff = 'JP12-600'")
        Exec(server, "delete from qs36f.""D.LAGER"" where lvnrfv = 'JP12-600'")
        Dim item As New Item With {.ItemNr = "JP12-600", .Text = "Vindusvisker", .BrandCode = "JPB", .SalesPrice = "149,50", .GroupNr = "G2",
            .Storenr = "01", .StoreLocation = "B-3", .Costprice = "80"}
        Dim register As New RentaTec.WorkShop.Parts.Parts
        ' An empty string means the part was added.
        Assert.Equal("", register.AddItem(item, server))
        ' Registering the number again leaves the part as it was.
        item.Text = "Annen tekst"
        register.AddItem(item, server)
        Dim p As New Part
        p.Load("JP12-600", "01", server)
        ' The sales price given as 149,50 reads back as 149.50, and the cost price 80 as 80.00.
        Assert.Equal({"Vindusvisker", "B-3", "149.50", "80.00"}, {p.Parttext, p.Location, p.Salesprice_No_Tax, p.Costprice})
        Assert.Equal("G2", New PartSearch(PartSearchType.Number, "JP12-600", "JPB", server).Single.PartGroup)
    End Sub

    <Fact>
    Public Sub WJ_J44_OpenServiceMenuProgram()
        ' Two folders per brand are expected, under c:\<brand>EUR1\DMS.
        Dim folders = Function(brand As String) {"c:\" & brand & "EUR1\DMS\Vin", "c:\" & brand & "EUR1\DMS\SSMExport"}
        ' Both folders are made. The brand's program is not installed here (and Mono 6 ignores MONO_IOMAP, so VIN.TXT
        ' cannot be written under the folder made), so the start ends in the code's own message.
        Dim kia = Assert.Throws(Of Exception)(Sub() EPCIntegration.SuperServiceMenu.StartKia("AB12345"))
        Assert.Equal("Kunne ikke finne KIA Superservice Menus på dette systemet. Regnr AB12345", kia.Message)
        ' The folders exist after the failed start, so they are made before the program is looked
        ' for.
        Assert.All(folders("KIA"), Sub(d) Assert.True(IO.Directory.Exists(d)))
        Dim subaru = Assert.Throws(Of Exception)(Sub() EPCIntegration.SuperServiceMenu.StartSubaru("CD67890"))
        Assert.Equal("Kunne ikke finne Subaru Superservice Menus på dette systemet. Regnr CD67890", subaru.Message)
        Assert.All(folders("SUBA"), Sub(d) Assert.True(IO.Directory.Exists(d)))
        ' Where the path mapping lets the file be written, it holds the instruction.
        If IO.File.Exists("c:\KIAEUR1\DMS\Vin\VIN.TXT") Then
            Assert.Equal("REG" & vbCrLf & "AB12345", IO.File.ReadAllText("c:\KIAEUR1\DMS\Vin\VIN.TXT"))
        End If
    End Sub
End Class
