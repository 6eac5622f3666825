Imports RentaTec.Iseries
Imports RentaTec.SalesDesk
Imports S = LordeVan.Tests.SalesDeskTests

''' <summary>
''' The sales desk's print settings, KID, batch invoicing, invoice search, statistics, price update and web-shop offer,
''' on the keys of SalesDeskTests.
''' </summary>
Public Class SalesDeskPrintTests

    ''' <summary>
    ''' Prints a packing slip for one order with one part line, then checks that the print settings
    ''' it sends are stored and read back both by the object and by the Order helpers.
    ''' </summary>
    <Fact>
    Public Sub SL_J13_PackingSlip()
        Dim server = S.Start()
        Dim o = S.NyOrdre(server, "1701")
        S.Del(server, o, "SL17-1", "2")
        Dim p As New Pakkseddel With {.Ordrenr = o.OrderNr, .Utskriftstype = "E", .FormularkodeOriginal = "PAK1", .AntallKopier = "2", .SkriverId = "PRT01"}
        ' The layout is a header naming the order and customer, then one row per part line: part
        ' number padded to 20, text padded to 30, and the quantity right-aligned in 10, so an
        ' amount of 2 becomes "2,00" after six spaces.
        Assert.Equal({$"PAKKSEDDEL ORDRE {o.OrderNr}  Kari Nordmann", "SL17-1".PadRight(20) & "Oljefilter".PadRight(30) & "2,00".PadLeft(10)}, p.GetPrintLayout(server))
        ' Customer number and name are filled in from the order while the layout is built. The
        ' test expects them at fixed widths of 6 and 30 characters.
        Assert.Equal({"1701  ", "Kari Nordmann".PadRight(30)}, {p.Kundenr, p.Kundenavn})
        Assert.Equal("00", p.Print(server))
        ' The second print entry point is expected to give the same "00" reply as Print.
        Assert.Equal("00", p._Print(server))
        Dim lest As New Pakkseddel
        ' A fresh object loads the settings the print above saved. The order number is not among
        ' them, so it comes back as seven blanks.
        lest.GetProperties(server)
        Assert.Equal({"E", "PAK1      ", "2 ", "PRT01     ", "".PadRight(7)}, {lest.Utskriftstype, lest.FormularkodeOriginal, lest.AntallKopier, lest.SkriverId, lest.Ordrenr})
        Dim psup = Order.HentPakkseddelParameter(server)
        ' The same stored settings read through Order come back trimmed, unlike the padded fields
        ' on Pakkseddel.
        Assert.Equal({"E", "PAK1", "2", "PRT01", ""}, {psup.Utskriftstype, psup.FormKodeOriginal, psup.AntKopi, psup.Skriverid, psup.Ordrenr})
        psup.Ordrenr = o.OrderNr
        psup.AntKopi = "1"
        ' Printing through the order with one copy also stores that copy count, which the next
        ' read shows.
        Assert.Equal("00", o.PakkseddelUtskrift(psup, server))
        Assert.Equal("1", Order.HentPakkseddelParameter(server).AntKopi)
        psup.Ordrenr = "9999999"
        ' An order number with no order behind it is expected to give "51" instead of a print.
        Assert.Equal("51", o.PakkseddelUtskrift(psup, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J17_InvoiceKid()
        Dim server = S.Start()
        ' Removes the KID setting row so that the first check sees it absent; the insert that
        ' follows turns it on.
        Exec(server, "delete from ixnera.sd_oppsett where navn = 'KID'")
        Assert.False(Order.HarDelefakturaKid(server))
        Exec(server, "insert into ixnera.sd_oppsett values ('KID', array['1'])")
        Assert.True(Order.HarDelefakturaKid(server))
        Dim fnr = S.Fakturer(server, S.NyOrdre(server, "1701"))
        Dim kid = Order.FinnKidForDelefaktura(fnr, "1701", "01", server)
        ' The KID starts with the customer number padded to six with zeros and the invoice number
        ' padded to seven. For example, customer 1701 and invoice 123 give "0017010000123", and
        ' one more character follows.
        Assert.Equal("001701" & fnr.PadLeft(7, "0"c), kid.Substring(0, 13))
        Assert.Equal(14, kid.Length)
        ' An invoice asked for under the wrong customer gives an empty string, not an error.
        Assert.Equal("", Order.FinnKidForDelefaktura(fnr, "1702", "01", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J18_BatchInvoicing()
        Dim server = S.Start()
        Dim o1 = S.NyOrdre(server, "1701")
        S.Del(server, o1, "SL17-2", "1")
        ' The order marked "J" and the order of customer 1702 are both expected to stay open after
        ' the batch run for 1701.
        Dim enkelt = S.NyOrdre(server, "1701", enkelt:="J")
        Dim annen = S.NyOrdre(server, "1702")
        Dim b As New BuntInvoice With {.Utskriftstype = "P", .Kundenr = "1701", .FormularFaktura = "FAK1", .AntallKopier = "1", .FormularKopi = "", .Skriverid = "PRT01", .Betalersnavn = ""}
        Dim fakturaer = b.CreateInvoices(server)
        ' Only the order that has a line is invoiced. Its net 800,00 is one SL17-2 at the register
        ' price of 800.
        Assert.Equal({$"Faktura {DeleOrdreFunksjoner.FinnFakturanr(o1.OrderNr, server)} kunde 1701 ordre {o1.OrderNr} netto 800,00"}, fakturaer)
        Assert.Equal({"1701  ", "FAK1      "}, {b.Kundenr, b.FormularFaktura})
        ' Filtering on customers 1701-1702 keeps out orders from other tests that share the
        ' database.
        Assert.Equal({enkelt.OrderNr, annen.OrderNr}, Order.GetOrderlist(server).Where(Function(l) l.kundenr Like "170[12]").Select(Function(l) l.ordrenr))
        Assert.Equal("00", b.Print(server))
        Dim lest As New BuntInvoice
        lest.GetProperties(server)
        ' Settings read back are padded to their field widths: customer number to 6, printer to 10
        ' and copies to 2.
        Assert.Equal({"P", "1701  ", "PRT01     ", "1 "}, {lest.Utskriftstype, lest.Kundenr, lest.Skriverid, lest.AntallKopier})
        ' A customer with no open orders yields no invoices at all.
        Assert.Empty(New BuntInvoice With {.Kundenr = "1703"}.CreateInvoices(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J19_InvoiceSearch()
        Dim server = S.Start()
        Dim o1 = S.NyOrdre(server, "1701", "SL17003")
        S.Del(server, o1, "SL17-1", "1")
        Dim f1 = S.Fakturer(server, o1, "Firma AS")
        Dim o2 = S.NyOrdre(server, "1702", "SL17004")
        Dim f2 = S.Fakturer(server, o2)
        Dim sok As New FakturaSok
        ' Joins the fields of one search hit into a single string, so a whole row can be compared
        ' at once.
        Dim tekst = Function(i As FakturaSokItem) String.Join(" ", i.Fakturanr, i.Dato, i.Ordrenr, i.Kundenr, i.Kundenavn.Trim, i.Sum)
        ' The sum 250,00 is the single SL17-1 line at 250 before VAT. The registration number
        ' picks out only the first order.
        Assert.Equal({$"{f1} 20300320 {o1.OrderNr} 1701 Kari Nordmann 250,00"}, sok.SokFakturaRegnr("SL17003", server).Select(tekst))
        Assert.Empty(sok.SokFakturaRegnr("SL17999", server))
        Assert.Equal({f2}, sok.SokFakturaKundenr("1702", server).Select(Function(i) i.Fakturanr))
        ' Both invoices carry the same invoice date. The customer filter and the sort make the
        ' comparison independent of other invoices on that date.
        Assert.Equal({f1, f2}, sok.SokFakturaDato(#3/20/2030#, #3/20/2030#, server).Where(Function(i) i.Kundenr Like "170[12]").Select(Function(i) i.Fakturanr).OrderBy(Function(f) f))
        ' A from-date that lies after the to-date finds nothing.
        Assert.Empty(sok.SokFakturaDato(#3/21/2030#, #3/19/2030#, server))
        Assert.Equal(o2.OrderNr, sok.HentOrdrenrFraFaktura(f2, server))
        ' The newest invoices: the payer's name, where one was given, stands for the customer's.
        Assert.Equal({$"{f1} Firma AS", $"{f2} Per Hansen"}, sok.SokFakturaSiste(server).Where(Function(i) i.Kundenr Like "170[12]").Select(Function(i) i.Fakturanr & " " & i.Kundenavn.Trim).OrderBy(Function(x) x))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J20_StockIntakeStatistics()
        Dim server = S.Start()
        Exec(server, "delete from ixnera.sd_lagerinngang where varenr like 'SL17-%'")
        Exec(server, "insert into ixnera.sd_lagerinngang values (20300310, 'SL17-1', 'A', 5), (20300311, 'SL17-1', 'M', 2), (20300312, 'SL17-2', 'A', 4)")
        ' Only automatic intakes (type "A") are asked for, so the manual SL17-1 row stays out
        ' until Ta_med_manuell is set below.
        Dim valg As New LagerinngangStatistikk.Options With {.Fradato = "01.03.2030", .Tildato = "31.03.2030", .Ta_med_automatisk = True, .Varenummer1 = "SL17-1", .Varenummer2 = "SL17-2"}
        Dim linje = Function(dato As String, nr As String, tekst As String, type As String, antall As String) $"{dato} {nr.PadRight(20)}{tekst.PadRight(30)}{type}{antall.PadLeft(10)}" & vbCrLf
        Assert.Equal(linje("10.03.2030", "SL17-1", "Oljefilter", "A", "5,00") & linje("12.03.2030", "SL17-2", "Bremsekloss", "A", "4,00"),
                     LagerinngangStatistikk.HentStatistikk(server, valg))
        valg.Ta_med_manuell = True
        ' The brand filter "VW" keeps SL17-1 and drops SL17-2, whose part row carries brand "AUD".
        valg.Merkekode = "VW"
        Assert.Equal(linje("10.03.2030", "SL17-1", "Oljefilter", "A", "5,00") & linje("11.03.2030", "SL17-1", "Oljefilter", "M", "2,00"),
                     LagerinngangStatistikk.HentStatistikk(server, valg))
        valg.Fradato = "ikke en dato"
        ' A from-date that cannot be read as a date gives an empty string rather than an
        ' exception.
        Assert.Equal("", LagerinngangStatistikk.HentStatistikk(server, valg))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J21_PriceUpdate()
        Dim server = S.Start()
        Exec(server, "delete from ixnera.rutinestatus where rutine = 'DLP263CL'")
        ' Starting the price update returns Nothing and writes a status row "Startet" for the
        ' routine. The delete above ensures the row found afterwards is a new one.
        Assert.Null(Prisoppdatering.StartPrisoppdatering(server))
        Assert.Equal("Startet", Scalar(server, "select status from ixnera.rutinestatus where rutine = 'DLP263CL'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J22_WebShopOffer()
        Dim server = S.Start()
        ' The offer is made out to the customer it is called with.
        Dim kunde As New Customer.Customer("Kari Nordmann", "Gata 1", "0150", "OSLO") With {.ID = "1701"}
        Dim tilbud = CType(ShopOffer.Create(server, kunde), ShopOffer)
        ' The offer takes the customer's own fields, plus a seller "001" and a sales channel "DM"
        ' that Create sets.
        Assert.Equal({"1701", "Kari Nordmann", "Gata 1", "0150", "OSLO", "001", "DM"}, {tilbud.CustomerId, tilbud.CustomerName, tilbud.CustomerAddress1, tilbud.CustomerPostalcode, tilbud.CustomerCity, tilbud.SellerId, tilbud.Saleschannel})
        ' The new offer shows up as the customer's only open order, under the offer number.
        Assert.Equal({tilbud.OfferId}, Order.GetOrderlist(server, "1701").Select(Function(l) l.ordrenr))
        Dim anonymt = CType(ShopOffer.Create(server), ShopOffer)
        Assert.NotEqual("", anonymt.OfferId)
        ' The offer made without a customer is removed again so it does not stay in the order head
        ' table.
        Exec(server, "delete from qs36f.""D.DHEAD"" where ponrfv = ?", anonymt.OfferId)
        Assert.Equal("Feilkode 62 oppstod. Tilbud ble ikke opprettet.", Assert.Throws(Of Exception)(Function() ShopOffer.Create(server, New Customer.Customer("Ukjent") With {.ID = "1799"})).Message)
        Dim pris = ShopOffer.GetPriceInfo("1701", "sl17-1", server)
        ' The part number comes back as given, in lower case, padded to 20. The price is text
        ' padded to 11, and the store number is "01".
        Assert.Equal({"1701  ", "sl17-1".PadRight(20), "250,00".PadRight(11), "Oljefilter".PadRight(30), "01"}, {pris.CustomerId, pris.Partnumber, pris.Price, pris.Text, pris.Storenr})
        Assert.Equal("Feilkode 51 oppstod. Prisen ble ikke funnet.", Assert.Throws(Of Exception)(Function() ShopOffer.GetPriceInfo("1701", "SL17-9", server)).Message)
        server.Close()
    End Sub
End Class
