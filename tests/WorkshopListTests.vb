Imports RentaTec.Verksted
Imports RentaTec.Verksted.VerkstedRapport
Imports RentaTec.Verkstedordre
Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.WorkshopOrder
Imports RentaTec.Faktura

''' <summary>Workshop lists and printouts.</summary>
Public Class WorkshopListTests

    ' Parts sales of May 1999: an invoiced and an open workshop order (GHHD/GHDT, GHEAD/GDET) and an invoiced and an
    ' open parts order (DHHD/DHDT, DHEAD/DDET), one line each; part GV1 is in VARE.
    Private Shared Function Salg(s As Iseries.Server) As Iseries.Server
        ' Each entry joins a table name, the closing quote of its quoted name and its order-number
        ' column. That lets the one delete template below clear the 9203400 to 9203499 range from
        ' all eight header and detail tables. The doubled quote is an escaped quote inside the VB
        ' string.
        For Each t In {"GHHD"" where pon2fg", "GHEAD"" where pon2fg", "GHDT"" where qon2fg", "GDET"" where qon2fg",
                       "DHHD"" where ponrfv", "DHEAD"" where ponrfv", "DHDT"" where qonrfv", "DDET"" where qonrfv"}
            Exec(s, "delete from qs36f.""D." & t & " between 9203400 and 9203499")
        Next
        ' Part GV1 is recreated with brand TOY and group BR, which the sales list reads back as
        ' Merke and Vareguppe. GV2, DV1 and DV2 get no VARE row here, so DV1's brand is expected
        ' to be empty.
        Exec(s, "delete from qs36f.""D.VARE"" where vvnrff = 'GV1'")
        Exec(s, "insert into qs36f.""D.VARE"" (vvnrff, vmrkff, vgrnff) values ('GV1', 'TOY', 'BR')")
        For Each t In {"GHHD", "GHEAD"}
            ' The loop writes the invoiced workshop order 9203400 to GHHD/GHDT and the open order
            ' 9203410 to GHEAD/GDET. The open head gets 0 for both invoice date and invoice
            ' number.
            Dim nr = If(t = "GHHD", 9203400, 9203410)
            Exec(s, "insert into qs36f.""D." & t & """ (pon2fg, pfdtfg, podtfg, pfnrfg, pregfg) values (?, ?, 19990502, ?, 'IN34000')", nr, If(t = "GHHD", 19990510, 0), If(t = "GHHD", 9203401, 0))
            ' The sales list reads the invoiced line back as 2 bought, gross 400, discount 40,
            ' cost 150 and line sum 360. These follow from 2 × 200 = 400, 10% of 400 = 40 and 400
            ' − 40 = 360.
            Exec(s, "insert into qs36f.""D." & If(t = "GHHD", "GHDT", "GDET") & """ (qon2fg, qantfg, qlevfg, qrstfg, qvnrfg, qbelfg, qrabfg, qntifg, qsknfg, qtx2fg, qrecfg, qtdtfg) " &
                 "values (?, 3, 2, 1, ?, 200, 10, 150, 'V1', 'Bremsekloss', 'D', 19990505)", nr, If(t = "GHHD", "GV1", "GV2"))
        Next
        For Each t In {"DHHD", "DHEAD"}
            ' Parts orders follow the same pattern: 9203420 is invoiced on 19990511 with invoice
            ' number 9203421, while 9203430 is open with zeros.
            Dim nr = If(t = "DHHD", 9203420, 9203430)
            Exec(s, "insert into qs36f.""D." & t & """ (ponrfv, pfdtfv, podtfv, pfnrfv) values (?, ?, 19990504, ?)", nr, If(t = "DHHD", 19990511, 0), If(t = "DHHD", 9203421, 0))
            ' With 4 and 50 here, the parts line is reported with quantity 4 and gross 200, and
            ' the parts printout sums to 200,00.
            Exec(s, "insert into qs36f.""D." & If(t = "DHHD", "DHDT", "DDET") & """ (qonrfv, qlevfv, qvnrfv, qsprfv, qlsmfv, qtxtfv, qtrdfv) " &
                 "values (?, 4, ?, 50, 200, 'Pære', 19990507)", nr, If(t = "DHHD", "DV1", "DV2"))
        Next
        ' Deleting this user's saved report choices makes HentValg in the printout tests start
        ' from empty fields. Each printout then stores the choices it ran with.
        Exec(s, "delete from ixnera.rapportvalg where brukerid = 'LORDEVAN'")
        Return s
    End Function

    ' The part number (second column) of each printout line.
    Private Shared Function Deler(linjer As List(Of String)) As String()
        ' Splitting on runs of spaces and dropping empty entries means any amount of padding
        ' between columns is ignored before the second field is taken.
        Return linjer.Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)).ToArray
    End Function

    <Fact>
    Public Sub IN_J32_JournalEntriesInADateRange()
        Dim s = Connect()
        Exec(s, "delete from dagvdta.dsit001 where tdnrfs between 9203200 and 9203299")
        ' Only the first two rows fall in April 1999. The third is dated 1 May and has order
        ' number 0, so the list holds just the two order numbers.
        Exec(s, "insert into dagvdta.dsit001 (tdnrfs, ton2fs, tsd3fs, tsk3fs) values (9203210, 9203211, '1999-04-01', '08:30'), (9203220, 9203221, '1999-04-30', '14:15'), (9203230, 0, '1999-05-01', '09:00')")
        Dim list = New DagbokQry().HentFraDagbok("1999-04-01", "1999-04-30", s)
        Assert.Equal({"9203211", "9203221"}, list.Select(Function(d) d.Ordrenr))
        Assert.Equal("", list(1).Daboknr)
        ' CDate of a time-only string yields 1 January of year 1, so the expected check-in time
        ' carries that date with 14:15.
        Assert.Equal({New Date(1999, 4, 30), New Date(1, 1, 1, 14, 15, 0)}, {CDate(list(1).Inndato), CDate(list(1).Innkl)})
        ' A range whose start comes after its end gives an empty list rather than an error.
        Assert.Empty(New DagbokQry().HentFraDagbok("1999-04-30", "1999-04-01", s))
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J33_WorkshopPriceList()
        Dim s = Connect()
        ' The price-list rows carry a ZZ prefix, so the test can clear and filter its own entries
        ' apart from the real price list.
        Exec(s, "delete from lvsqldta.prlverk where prlvtekst like 'ZZ %'")
        Exec(s, "insert into lvsqldta.prlverk values ('ZZ Vask', 1, 450), ('ZZ Dekkskift', 4, 1250.5)")
        Dim list = PrislisteVerksted.HentPrisliste(s).Where(Function(p) p.Tekst.StartsWith("ZZ ")).ToList
        ' The list comes back ordered by text, so Dekkskift precedes Vask. TrimEnd removes any
        ' trailing padding on the text.
        Assert.Equal({"ZZ Dekkskift", "ZZ Vask"}, list.Select(Function(p) p.Tekst.TrimEnd))
        ' Quantity and price are formatted with a decimal comma and two decimals: 4 becomes 4,00
        ' and 1250.5 becomes 1250,50.
        Assert.Equal({"4,00", "1250,50"}, {list(0).Antall, list(0).Pris})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J34_PartsSalesList()
        Dim s = Salg(Connect())
        ' The end date carries 12:00, and all four May lines still come back; the order dates are
        ' 2 and 4 May.
        Dim r As New SalgsrapportDelerV2 With {.FraDato = New Date(1999, 5, 1), .TilDato = New Date(1999, 5, 31, 12, 0, 0)}
        Dim list = r.HentRapport(s)
        ' Workshop lines (system V) are listed before parts-sale lines (system D), and within each
        ' pair the invoiced order comes before the open one.
        Assert.Equal({"GV1 V", "GV2 V", "DV1 D", "DV2 D"}, list.Select(Function(i) i.Delenr.Trim & " " & i.System))
        Dim g = list(0)
        Assert.Equal({"TOY", "BR", "9203401", "9203400"}, {g.Merke, g.Vareguppe, g.Fakturanr, g.Ordrenr})
        Assert.Equal({400, 2, 400, 40, 150, 360}, {g.Bruttoverdi, g.AntallKjopt, g.SalgsprisTotalBrutto, g.RabattKr, g.Kostpris, g.Linjesum})
        ' An open order has invoice date 0, so FakturaDato comes back as Date.MinValue.
        Assert.Equal({New Date(1999, 5, 10), New Date(1999, 5, 2), Date.MinValue}, {g.FakturaDato, g.OrdreDato, list(1).FakturaDato})
        Assert.Equal({"", "4", "200"}, {list(2).Merke, list(2).Antall.ToString, list(2).Bruttoverdi.ToString})
        ' Avdeling and Ordrestatus narrow the same report. Delelager with Fakturert leaves only
        ' the invoiced parts order, Verksted with Ufakturert only the open workshop order, and
        ' Lager matches nothing.
        r.Avdeling = "Delelager"
        r.Ordrestatus = "Fakturert"
        Assert.Equal({"DV1"}, r.HentRapport(s).Select(Function(i) i.Delenr.Trim))
        r.Avdeling = "Verksted"
        r.Ordrestatus = "Ufakturert"
        Assert.Equal({"GV2"}, r.HentRapport(s).Select(Function(i) i.Delenr.Trim))
        r.Avdeling = "Lager"
        Assert.Empty(r.HentRapport(s))
        Exec(s, "delete from qs36f.""D.SKAN"" where kasdfg = 77")
        ' Department 77 is seeded with two sales channels, and the lookup returns code, text and
        ' department for each of them.
        Exec(s, "insert into qs36f.""D.SKAN"" values ('Q1', 'Disk', 77), ('Q2', 'Verksted', 77)")
        Assert.Equal({"Q1 Disk 77", "Q2 Verksted 77"}, SalgsrapportDelerV2.HentSalgskanalerForAvdelingDelesalg(77, s).Select(Function(k) k.Kode & " " & k.Tekst & " " & k.AvdelingSalgDeler))
        s.Close()
    End Sub

    ' An order made through the library (a journal made into an order, its header, a part line and a work line) and
    ' invoiced: its part line is in the sales report and in the invoices' text search, and its payment type, set while
    ' it was open, moved with it to the invoiced heads.
    <Fact>
    Public Sub IN_J34_WO_J28_J37_AnOrderMadeAndInvoicedThroughTheLibrary()
        Dim s = Connect()
        Kunde(s, 920034, "Rapport Kunde")
        ' Clearing earlier journals and orders of customer 920034 means TransferToOrder starts
        ' fresh and the later text search finds a single order.
        Exec(s, "delete from ixnera.dagbok where f[1] = '920034'")
        Exec(s, "delete from dagvdta.dsit001 where tknrfs = 920034")
        Dim j As New OrderJournal With {.Customer = New Customer.Customer With {.ID = "920034"}, .Car = New Car With {.RegNr = "IN34100"},
            .InDate = New Date(2001, 2, 12), .InTime = New Date(1, 1, 1, 8, 0, 0), .NoOutDate = True}
        ' TransferToOrder turns the journal into a workshop order and sets OrderId, which every
        ' later call here uses.
        Assert.True(j.TransferToOrder(s))
        Dim nr = j.OrderId
        ' ExecuteOrder stores the invoice date 14/02/2001, which the text search later returns as
        ' 20010214.
        Assert.Equal(ExecuteOrderReturnCode.Success_00, New WorkshopOrder().ExecuteOrder(New OrderSaveItem With {.Ordernr = nr, .Invoicedate = "14/02/2001"}, s))
        ' Two delivered discs at 850 give the line sum 2 × 850 = 1700 that is checked in the sales
        ' report.
        Assert.Equal(PartReturnCode.Success_00, AddPartLine(nr, "Bremseskive foran", "BS34", "850", "2", " ", "", "DLD", s,
                                                            New PartRequestInfo With {.DeliveredAmount = "2"}, tax:="1"))
        Dim arbeid As New WorkshopOrderlineData With {.amount = "1,5", .discount = "0", .price = "900", .text40 = "Skifte skiver"}
        Assert.Equal(PriceReturnCode.Success_00, AddPriceLine(nr, arbeid, "", s))
        ' The payment type is set while the order is still open. After invoicing it is read from
        ' the invoiced head GHHD.
        SettBetalingstype(nr, "K", s)
        ' HentFakturaInfo gathers the order for GenererFaktura. CmdRetur 00 goes with a made
        ' invoice, whose number is in f.Fakturanr.
        Dim f = VerkstedRutiner.GenererFaktura(VerkstedRutiner.HentFakturaInfo(nr, s), s)
        Assert.Equal("00", f.CmdRetur)
        ' From and to date are both the invoice day, and Single then picks the one line of this
        ' order.
        Dim r As New SalgsrapportDelerV2 With {.FraDato = New Date(2001, 2, 14), .TilDato = New Date(2001, 2, 14), .Ordrestatus = "Fakturert"}
        Dim g = r.HentRapport(s).Single(Function(i) i.Ordrenr = nr)
        Assert.Equal({"BS34", f.Fakturanr, "1700", "IN34100"}, {g.Delenr.Trim, g.Fakturanr, g.Linjesum.ToString, g.Regnr.Trim})
        ' The search text is lower case while the part text starts upper case, so the match
        ' ignores case. Single requires exactly one hit.
        Dim h = ServiceOrder.OrderDetailsTextSearch("bremseskive foran", s).Single
        Assert.Equal({nr, f.Fakturanr, "20010214", "920034"}, {h.ordrenr, h.fakturanr, h.fakturadato, h.betaler})
        Assert.Equal("K", Scalar(s, "select pek1fg from qs36f.""D.GHHD"" where pon2fg = ?", nr))
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J35_PartsSalesPrintout()
        Dim s = Salg(Connect())
        Dim r As New SalgsrapportDeler
        ' Because Salg cleared the choices, HentValg gives an empty from date, to date and system
        ' code.
        r.HentValg(s)
        Assert.Equal({"", "", ""}, {r.FraDato, r.TilDato, r.Dele_verksted_system_kode})
        r.FraDato = "01.05.1999"
        r.TilDato = "31.05.1999"
        r.Dele_verksted_system_kode = "D"
        ' The printout has one line per part, then a line starting with SUM whose last field is
        ' the total. Here that is 200,00 for the parts order DV1.
        Dim linjer = r.HentRapportUtskrift(s)
        Assert.Equal({"DV1", "200,00"}, {Deler(linjer)(0), linjer(1).Split(" "c).Last})
        Assert.StartsWith("SUM", linjer(1))
        Dim neste As New SalgsrapportDeler
        ' A fresh instance reads back the choices the printout stored.
        neste.HentValg(s)
        Assert.Equal({"01.05.1999", "31.05.1999", "D"}, {neste.FraDato, neste.TilDato, neste.Dele_verksted_system_kode})
        ' The older copies call dtp405r, whose choices are its own.
        neste.__HentValg(s)
        ' __HentValg reads its own choices, which the newer printout did not set, so the from date
        ' is still empty.
        Assert.Equal("", neste.FraDato)
        r.Dele_verksted_system_kode = "V"
        ' The older printout with system V gives the invoiced workshop part GV1 and its line sum
        ' 360,00.
        Dim gamle = r.__HentRapportUtskrift(s)
        Assert.Equal({"GV1", "360,00"}, {Deler(gamle)(0), gamle(1).Split(" "c).Last})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J36_CashSalesPrintout()
        Dim s = Salg(Connect())
        Dim k As New Kontantsalg
        ' Because Salg cleared the choices, HentValg for V gives empty dates.
        k.HentValg("V", s)
        Assert.Equal({"", ""}, {k.FraDato, k.TilDato})
        ' This report takes its dates in yyyymmdd form.
        k.FraDato = "19990501"
        k.TilDato = "19990531"
        Dim linjer = k.HentRapportUtskrift("V", s)
        Assert.Equal({"GV1", "360,00"}, {Deler(linjer)(0), linjer(1).Split(" "c).Last})
        ' The same dates with system D give the parts line DV1 first.
        Assert.Equal("DV1", Deler(k.HentRapportUtskrift("D", s))(0))
        Dim d As New Kontantsalg
        ' A fresh instance reading choices for D gets back the dates the printouts stored.
        d.HentValg("D", s)
        Assert.Equal({"19990501", "19990531"}, {d.FraDato, d.TilDato})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J37_SalesPrintout()
        Dim s = Salg(Connect())
        Dim r As New Salgsrapport
        r.HentValg(s)
        Assert.Equal({"", ""}, {r.FraDato, r.Listetype})
        ' The range uses ISO dates and ends on 10 May, the invoice date of the workshop order.
        ' With list type S only GV1 and the sum line come back, two lines with 360,00 as total.
        r.FraDato = "1999-05-01"
        r.TilDato = "1999-05-10"
        r.Listetype = "S"
        Dim linjer = r.HentRapportUtskrift(s)
        Assert.Equal({"GV1"}, Deler(linjer).Take(1))
        Assert.Equal({2, "360,00"}, {CObj(linjer.Count), linjer(1).Split(" "c).Last})
        r = New Salgsrapport
        ' A new instance reads back the date range and list type stored by the printout.
        r.HentValg(s)
        Assert.Equal({"1999-05-01", "1999-05-10", "S"}, {r.FraDato, r.TilDato, r.Listetype})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J38_VehicleWorkshopOrders()
        Dim s = Connect()
        Exec(s, "delete from dagvdta.dsit001 where tregfs = 'IN38000'")
        ' Three journal rows are written for the same car, and the third has order number 0.
        Exec(s, "insert into dagvdta.dsit001 (tdnrfs, tknrfs, tregfs, tsn1fs, tsd1fs, tsd3fs, ton2fs) values " &
             "(9203810, 920038, 'IN38000', '001', '1999-06-01', '1999-06-02', 9203811), (9203820, 920038, 'IN38000', '002', '1999-06-05', '1999-06-06', 9203821), " &
             "(9203830, 920038, 'IN38000', '001', '1999-06-07', '1999-06-07', 0)")
        Dim list = VerkstedordreHeading.HentOrdreliste("IN38000", s)
        ' Only rows with an order number come back, with the later order first.
        Assert.Equal({"9203821", "9203811"}, list.Select(Function(o) o.Ordrenr))
        Dim o1 = list(1)
        ' The dates are compared through Date.ToString, so the list's date strings must match the
        ' current culture's format.
        Assert.Equal({"9203810", "920038", "IN38000", "001", New Date(1999, 6, 1).ToString, New Date(1999, 6, 2).ToString},
                     {o1.Dagboknr, o1.Kundenr, o1.Regnr, o1.Selgernr, o1.Opprettetdato, o1.Inndato})
        ' A registration number with no orders gives an empty list.
        Assert.Empty(VerkstedordreHeading.HentOrdreliste("IN38999", s))
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J39_VehicleOfferHistory()
        Dim s = Connect()
        Exec(s, "delete from dagvdta.dsit002 where tregfs = 'IN39000'")
        Exec(s, "insert into dagvdta.dsit002 (tdnrfs, tknrfs, tregfs, tsn1fs, tsd1fs, ton2fs) values " &
             "(9203910, 920039, 'IN39000', '001', '1999-07-01', 9203911), (9203920, 920039, 'IN39000', '003', '1999-07-09', 9203921)")
        Dim list = Tilbud.HentTilbudHistorikkRegnr("IN39000", s)
        ' Offers come back with the later one, dated 9 July, first.
        Assert.Equal({"9203920", "9203910"}, list.Select(Function(t) t.TilbudNr))
        Assert.Equal({"9203921", "920039", "IN39000", "003", New Date(1999, 7, 9).ToString}, {list(0).Ordrenr, list(0).Kundenr, list(0).Regnr, list(0).Selgernr, list(0).LagetDato})
        ' A registration number with no offers gives an empty list.
        Assert.Empty(Tilbud.HentTilbudHistorikkRegnr("IN39999", s))
        s.Close()
    End Sub
End Class
