Imports RentaTec.Iseries
Imports RentaTec.SalesDesk

''' <summary>
''' The parts sales desk: orders, lines, notes and invoices. Customers 1701-1703 and parts SL17-* are this
''' area's keys; the orders take their numbers from the stand-in.
''' </summary>
Public Class SalesDeskTests

    ' Signs on, removes the orders, invoices and notes of customers 1701-1703 and adds customers 1701-1702 and parts SL17-1/2.
    Friend Shared Function Start() As Server
        Dim server = Connect()
        ' The subquery collects the order numbers of customers 1701-1703 from both order head
        ' tables. It is appended to each delete in the loop below.
        Dim mine = " in (select ponrfv from qs36f.""D.DHEAD"" where pknrfv between 1701 and 1703 union select ponrfv from qs36f.""D.DHHD"" where pknrfv between 1701 and 1703)"
        ' Dependent rows (lines, addresses, notes, order rows) are deleted before the heads,
        ' because the subquery reads the heads. Deleting the heads first would leave these rows
        ' behind.
        For Each t In {"qs36f.""D.DDET"" where qonrfv", "qs36f.""D.DHDT"" where qonrfv", "qs36f.""D.ADRV"" where vonrfv", "ixnera.sd_notat where ordrenr", "ixnera.sd_ordre where ordrenr"}
            Exec(server, "delete from " & t & mine)
        Next
        ' Total rows are found through the invoice numbers held in D.DHHD, so they must be deleted
        ' before D.DHHD is cleared.
        Exec(server, "delete from qs36f.""D.DFTOT"" where tfnrfv in (select pfnrfv from qs36f.""D.DHHD"" where pknrfv between 1701 and 1703)")
        Exec(server, "delete from qs36f.""D.DHEAD"" where pknrfv between 1701 and 1703")
        Exec(server, "delete from qs36f.""D.DHHD"" where pknrfv between 1701 and 1703")
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr between 1701 and 1703")
        ' Only 1701 and 1702 are created again. Customer 1703 stays unknown, so tests can check
        ' for empty results and for create errors.
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (1701, 'Kari Nordmann'), (1702, 'Per Hansen')")
        Exec(server, "delete from qs36f.""D.VARE"" where vvnrff like 'SL17-%'")
        ' The prices 250 and 800, the brands VW and AUD, and the groups G1 and G2 are the figures
        ' that the expected sums and filters across the tests depend on.
        Exec(server, "insert into qs36f.""D.VARE"" (vvnrff, vtxtff, vsprff, vmrkff, vgrnff) values ('SL17-1', 'Oljefilter', 250, 'VW', 'G1'), ('SL17-2', 'Bremsekloss', 800, 'AUD', 'G2')")
        Return server
    End Function

    Friend Shared Function NyOrdre(server As Server, kunde As String, Optional regnr As String = "", Optional status As String = "", Optional enkelt As String = "") As Order
        ' Every test order gets tax code "1" and invoice type "K". Its fixed order date lets
        ' listed dates be compared as text.
        Dim o As New Order With {.CustNr = kunde, .OrderDate = "15.03.2030", .RegNr = regnr, .TaxCode = "1", .Orderstatus = status, .SingleInvoiceCode = enkelt, .InvoiceType = "K"}
        ' A create that does not return "00" fails the test at setup, before its own assertions
        ' run.
        Assert.Equal("00", o.Create(server))
        Return o
    End Function

    ' A part line; price and text come from the part register.
    Friend Shared Function Del(server As Server, o As Order, delenr As String, antall As String, Optional rabatt As String = "0") As OrderLine
        Dim l As New OrderLine With {.Partnr = delenr, .Amount = antall, .Discount = rabatt}
        ' CreatePartLine fills the line object with its numbers, price, text and status code,
        ' which callers read afterwards.
        o.CreatePartLine(server, l)
        Return l
    End Function

    ' Bills the order dated 20.03.2030 and returns its invoice number.
    Friend Shared Function Fakturer(server As Server, o As Order, Optional betaler As String = "") As String
        ' Sends return code "08" with the invoice. A payer name, when one is given, is what
        ' invoice search later reports in place of the customer name.
        o.BillOrder(New StoreInvoice With {.Ordernr = o.OrderNr, .Returkode = "08", .Fakturadato = "20.03.2030", .Betalersnavn = betaler}, server)
        Return DeleOrdreFunksjoner.FinnFakturanr(o.OrderNr, server)
    End Function

    ' Two orders of customer 1702 billed on one invoice by the batch run: SL17-1 x2, and SL17-2 at 10 % off to a delivery address.
    Friend Shared Function Bunt(server As Server, ByRef o1 As Order, ByRef o2 As Order) As String
        o1 = NyOrdre(server, "1702")
        Del(server, o1, "SL17-1", "2")
        o2 = New Order With {.CustNr = "1702", .OrderDate = "16.03.2030", .TaxCode = "1", .InvoiceType = "K", .DelAdrCustName = "Verksted AS", .DelAdr1 = "Veien 2", .DelPostnr = "5003", .DelSted = "BERGEN"}
        Assert.Equal("00", o2.Create(server))
        Del(server, o2, "SL17-2", "1", "10")
        ' Worked figures: SL17-1 at 2 x 250 = 500, plus SL17-2 at 800 less 10 % = 720, give a net
        ' of 1220 on one invoice that names both orders.
        Dim rader = New BuntInvoice With {.Kundenr = "1702", .Utskriftstype = "P"}.CreateInvoices(server)
        ' Both orders share the invoice, so looking it up through o1 is enough.
        Dim fnr = DeleOrdreFunksjoner.FinnFakturanr(o1.OrderNr, server)
        Assert.Equal({$"Faktura {fnr} kunde 1702 ordre {o1.OrderNr},{o2.OrderNr} netto 1220,00"}, rader)
        Return fnr
    End Function

    <Fact>
    Public Sub SL_J1_PurchaseHistory()
        Dim server = Start()
        Dim o1 = NyOrdre(server, "1701")
        Del(server, o1, "SL17-1", "2")
        Dim o2 = NyOrdre(server, "1701")
        ' Each order is billed on its own, giving customer 1701 two invoices. The 1702 order is
        ' billed only so it can be seen to stay out of the 1701 search.
        Dim f1 = Fakturer(server, o1), f2 = Fakturer(server, o2)
        Fakturer(server, NyOrdre(server, "1702"))
        Dim rader = New Search().GetPurchases("1701", "", server)
        ' Rows come in order-number order: o1 with 2 x 250 = 500,00, then the empty o2 with 0,00.
        Assert.Equal({$"{o1.OrderNr} 1701 Kari Nordmann 20.03.2030 500,00 {f1}", $"{o2.OrderNr} 1701 Kari Nordmann 20.03.2030 0,00 {f2}"},
                     rader.Select(Function(r) String.Join(" ", r)))
        ' Searching by invoice number alone, with a blank customer, returns only the order on that
        ' invoice.
        Assert.Equal({o2.OrderNr}, New Search().GetPurchases("", f2, server).Select(Function(r) r(0)))
        Assert.Empty(New Search().GetPurchases("1703", "", server))
        Dim ordrer = Order.VisOrdrenrForFaktura(f1, server)
        Assert.Equal({$"{o1.OrderNr} Kari Nordmann 20.03.2030 500,00"}, ordrer.Select(Function(x) String.Join(" ", x.Ordrenr, x.Kundenavn, x.Dato, x.Ordresum)))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J2_InvoicedParts()
        Dim server = Start()
        Dim o1 As Order = Nothing, o2 As Order = Nothing
        Dim fnr = Bunt(server, o1, o2)
        ' The parts list spans both orders on the batch invoice. The SL17-2 line shows discount
        ' 10,00 and a line sum of 720,00.
        Dim deler = New Order().VisDelerForFaktura(fnr, server)
        Assert.Equal({$"{o1.OrderNr} SL17-1 Oljefilter 2,00 250,00 0,00 500,00", $"{o2.OrderNr} SL17-2 Bremsekloss 1,00 800,00 10,00 720,00"},
                     deler.Select(Function(d) String.Join(" ", d.Ordrenr, d.Delenr, d.Tekst, d.Antall, d.Pris, d.Rabatt, d.Linjesum)))
        ' An unknown invoice gives an empty list rather than Nothing.
        Assert.Empty(New Order().VisDelerForFaktura("9999999", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J3_OrderLists()
        Dim server = Start()
        ' o1 has status "S". o3 belongs to another customer but shares o1's registration number.
        Dim o1 = NyOrdre(server, "1701", "SL17001", "S")
        Dim o2 = NyOrdre(server, "1701", "SL17002")
        Dim o3 = NyOrdre(server, "1702", "SL17001")
        Del(server, o1, "SL17-2", "1")
        Dim tekst = Function(l As OrderListItem) String.Join(" ", l.ordrenr, l.kundenr, l.navn, l.dato, l.ordresum, l.status, l.regnr)
        ' o2 has no status, which gives the double space in its expected row.
        Assert.Equal({$"{o1.OrderNr} 1701 Kari Nordmann 15.03.2030 800,00 S SL17001", $"{o2.OrderNr} 1701 Kari Nordmann 15.03.2030 0,00  SL17002"},
                     Order.GetOrderlist(server, "1701").Select(tekst))
        ' The registration search ignores case and finds orders across customers.
        Assert.Equal({o1.OrderNr, o3.OrderNr}, Order.GetOrderlist(server, regnr:="sl17001").Select(Function(l) l.ordrenr))
        ' A customer number that is not numeric gives an empty list.
        Assert.Empty(Order.GetOrderlist(server, "17x1"))
        ' ListOrders lists the orders with status S.
        Dim liste = Order.ListOrders(New Order.OrderSearchParameters, server).Where(Function(l) l.kundenr Like "170[12]")
        ' ListOrders gives the date as yyyymmdd and no customer name. Only o1 has status S.
        Assert.Equal({$"{o1.OrderNr} 1701  20300315 800,00 S SL17001"}, liste.Select(tekst))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J4_OrderHeader()
        Dim server = Start()
        Dim o As New Order With {.CustNr = "1701", .OrderDate = "15.03.2030", .CustPostnr = "0150", .CustSted = "OSLO", .RegNr = "SL17001",
            .DelAdrCustName = "Verksted AS", .DelPostnr = "5003", .RekvNr = "R-9", .SellerNr = "001"}
        Assert.Equal("00", o.Create(server))
        ' Create fills in the customer name from the register and builds CustPostalCode from the
        ' postcode and the place.
        Assert.Equal({"Kari Nordmann", "0150", "0150 OSLO", "SL17001", "Verksted AS"}, {o.CustName, o.CustPostnr, o.CustPostalCode, o.RegNr, o.DelAdrCustName})
        o.RekvNr = "R-10"
        Assert.Equal("00", o.Update(server))
        Dim lest = New Order().FetchOrder(o.OrderNr, server)
        ' The order sum is 0,00 because no lines were added. The read-back shows the updated
        ' requisition.
        Assert.Equal({o.OrderNr, "1701", "15.03.2030", "0,00", "R-10", "001", "5003"}, {lest.OrderNr, lest.CustNr, lest.OrderDate, lest.OrderSum, lest.RekvNr, lest.SellerNr, lest.DelPostnr})
        ' Failures come back as a code and a message joined by an underscore.
        Assert.Equal("62_Feil i kundenummer.", New Order With {.CustNr = "1799"}.Create(server))
        Assert.Equal("51_Ikke funnet.", New Order With {.OrderNr = "9999999", .CustNr = "1701"}.OppdaterOrdre(server))
        Assert.Null(New Order().HentOrdre("9999999", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J5_DeleteOrder()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Del(server, o, "SL17-1", "1")
        ' Deleting removes the order and its line; a second delete of the same order gives
        ' "55_24".
        Assert.Equal("00", Order.DeleteOrder(o.OrderNr, server))
        Assert.Equal("55_24", Order.DeleteOrder(o.OrderNr, server))
        ' An order number that never existed gives "51_24".
        Assert.Equal("51_24", Order.DeleteOrder("9999999", server))
        Assert.Empty(o.OrderLines(o.OrderNr, server))
        Dim f = NyOrdre(server, "1701")
        Fakturer(server, f)
        ' A billed order is refused with "54_24".
        Assert.Equal("54_24", Order.DeleteOrder(f.OrderNr, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J6_OrderLines()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Del(server, o, "SL17-1", "2")
        o.CreateTextLine(server, New OrderTextLine With {.OrderNr = o.OrderNr, .Tekst = "Hentes fredag"})
        Exec(server, "insert into qs36f.""D.DDET"" (qonrfv, qlinfv, qrecfv, qkomfv, qlsmfv) values (?, 9, 'F', 'Fakturagebyr 45,50', 45.5)", o.OrderNr)
        Dim linjer = o.OrderLines(o.OrderNr, server)
        ' OrderLines returns only the part line and leaves out the text line and the fee line. The
        ' net price equals the price, since none was set.
        Assert.Equal({$"{o.OrderNr} 1 1 SL17-1 Oljefilter 2,00 250,00 0,00 500,00 1 G1 250,00"},
                     linjer.Select(Function(l) String.Join(" ", l.Ordernr, l.OrderLineNr, l.DataLineNr, l.Partnr, l.Text, l.Amount, l.Price, l.Discount, l.Linjesum, l.Taxcode, l.Varegruppe, l.Nettopris)))
        Assert.Empty(o.OrderLines("9999999", server))
        Assert.Equal({"SL17-1 Oljefilter", "Hentes fredag"}, o.OrderLinesLayout(o.OrderNr, server).Select(Function(l) l.Text))
        ' The preview shows the order asked for, not the (blank) order of the object it is called on.
        Assert.Equal({"1 1 ", "2 2 T", "3 9 F"}, New Order().HentOrdreLinjerPreview(o.OrderNr, server).Select(Function(l) $"{l.OrderLineNr} {l.DataLineNr} {l.LineType}"))
        Dim fnr = Fakturer(server, o)
        ' The fee line keeps its fee word and a whole-krone amount.
        Dim alle = o.OrderAllLines(o.OrderNr, server).OrderBy(Function(l) CInt(l.OrderLineNr))
        Assert.Equal({"Oljefilter 500,00", "Hentes fredag 0,00", "Fakturagebyr 45,00"}, alle.Select(Function(l) l.Text & " " & l.Linjesum))
        ' The lines of an invoice.
        Assert.Equal(alle.Select(Function(l) l.Text), New Order().FakturaLinjer(CInt(fnr), server).OrderBy(Function(l) CInt(l.OrderLineNr)).Select(Function(l) l.Text))
        Assert.Empty(New Order().FakturaLinjer(9999999, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J7_PartLines()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        ' A lower-case part number is stored as "SL17-1". Text and price come from the register,
        ' and the discount of 10 is kept.
        Dim l1 = Del(server, o, "sl17-1", "2", "10")
        ' The order line number comes back as three digits ("001"), while the data line number has
        ' no padding.
        Assert.Equal({"001", "1", "SL17-1", "Oljefilter", "2,00", "250,00", "10,00", "00"}, {l1.OrderLineNr, l1.DataLineNr, l1.Partnr, l1.Text, l1.Amount, l1.Price, l1.Discount, l1.Statuskode})
        Dim l2 = Del(server, o, "SL17-2", "1")
        l2.Amount = "3"
        o.EditPartLine(server, l2)
        Assert.Equal({"002", "3,00", "00"}, {l2.OrderLineNr, l2.Amount, l2.Statuskode})
        ' The delete is sent once, so its own reply is kept.
        o.DeletePartLine(server, l1)
        Assert.Equal("00", l1.Statuskode)
        ' Editing a line that was already deleted sets Statuskode to "51".
        o.EditPartLine(server, l1)
        Assert.Equal("51", l1.Statuskode)
        Assert.Equal({"SL17-2 3,00 2400,00"}, o.OrderLines(o.OrderNr, server).Select(Function(l) $"{l.Partnr} {l.Amount} {l.Linjesum}"))
        ' The order sum follows the one remaining line: 3 x 800 = 2400,00.
        Assert.Equal("2400,00", New Order().FetchOrder(o.OrderNr, server).OrderSum)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J8_TextLines()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Dim t As New OrderTextLine With {.OrderNr = o.OrderNr, .Tekst = "Ring kunden"}
        o.CreateTextLine(server, t)
        Assert.Equal({"001", "00"}, {t.LinjeNr, t.Behandlingskode})
        t.Tekst = "Ring kunden i dag"
        o.EditTextLine(server, t)
        ' Reading needs only the order and line number; the call fills in the rest of the object.
        Dim r As New OrderTextLine With {.OrderNr = o.OrderNr, .LinjeNr = "1"}
        o.ReadTextLine(server, r)
        Assert.Equal({"Ring kunden i dag", "001", "00"}, {r.Tekst, r.LinjeNr, r.Behandlingskode})
        o.DeleteTextLine(server, t)
        Assert.Equal("00", t.Behandlingskode)
        o.ReadTextLine(server, r)
        ' After the delete, reading the same line gives "51".
        Assert.Equal("51", r.Behandlingskode)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J9_NetPriceAndGroup()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Del(server, o, "SL17-1", "1")
        Order.OppdaterNettoprisOgVaregruppe(o.OrderNr, "1", "199,50", "G9", server)
        ' The fetch hands back the line's values.
        Dim netto = "", gruppe = ""
        Order.HentNettoprisOgVaregruppe(o.OrderNr, "1", netto, gruppe, server)
        Assert.Equal({"199,50", "G9"}, {netto, gruppe})
        netto = "x"
        Order.HentNettoprisOgVaregruppe(o.OrderNr, "7", netto, gruppe, server)
        Assert.Equal("x", netto)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J10_Notes()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Assert.Equal("00", o.NewNote(New Note With {.Tekst = "Kunden ringer tilbake"}, server))
        Assert.Equal("00", o.NewNote(New Note With {.Tekst = "Delen er bestilt"}, server))
        ' Notes are numbered 1 and 2 in the order they were made. KortTekst holds the first 20
        ' characters, so the 21-character first text loses its last letter.
        Assert.Equal({"1 Kunden ringer tilbake Kunden ringer tilbak LORDEVAN", "2 Delen er bestilt Delen er bestilt LORDEVAN"},
                     o.GetNoteList(server).Select(Function(n) String.Join(" ", n.Sekvens, n.Tekst, n.KortTekst, n.OpprettetAv)))
        ' A note on an unknown order gives "51".
        Assert.Equal("51", New Order With {.OrderNr = "9999999"}.NewNote(New Note With {.Tekst = "x"}, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J11_Firma2()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        o.SetFirma2(True, server)
        ' The flag is read back through the workshop journal with order type "D".
        Assert.True(WorkShop.OrderJournal.isOrderFirma2(o.OrderNr, "D", server))
        o.SetFirma2(False, server)
        Assert.False(WorkShop.OrderJournal.isOrderFirma2(o.OrderNr, "D", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J12_PaymentType()
        Dim server = Start()
        Dim o1 = NyOrdre(server, "1701"), o2 = NyOrdre(server, "1701")
        Order.SettBetalingstype(o1.OrderNr, "K", server)
        ' Only the named order gets the payment type; the other order's column stays blank.
        Assert.Equal("K", Scalar(server, "select pid1fv from qs36f.""D.DHEAD"" where ponrfv = ?", o1.OrderNr).ToString.Trim)
        Assert.Equal("", Scalar(server, "select pid1fv from qs36f.""D.DHEAD"" where ponrfv = ?", o2.OrderNr).ToString.Trim)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J14_TillInvoice()
        Dim server = Start()
        Dim o = NyOrdre(server, "1701")
        Del(server, o, "SL17-1", "2")
        Dim kvittering As New StoreInvoice With {.Ordernr = o.OrderNr, .Fakturadato = "20.03.2030"}
        ' Execute readies the invoice: FakturaKlar then gives "85". The sum of 625 is 2 x 250 =
        ' 500 plus 125 VAT.
        o.Execute(kvittering, server)
        Assert.Equal("85", Order.FakturaKlar(o.OrderNr, server))
        Assert.Equal(625.0, New Order().HentFakturadata(o.OrderNr, server).FakturaSum)
        o.UndoExecute(kvittering, server)
        ' UndoExecute brings the order back to "52", the same code a new unbilled order gives, and
        ' removes its invoice data.
        Assert.Equal("52", Order.FakturaKlar(o.OrderNr, server))
        Assert.Null(New Order().HentFakturadata(o.OrderNr, server))
        ' The lines are back on the open order: invoicing it again bills them.
        Fakturer(server, o)
        Assert.Equal(625.0, New Order().HentFakturadata(o.OrderNr, server).FakturaSum)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J15_Invoicing()
        Dim server = Start()
        Dim o1 = NyOrdre(server, "1701")
        Del(server, o1, "SL17-1", "2")
        Dim inv As New StoreInvoice With {.Ordernr = o1.OrderNr, .Fakturadato = "20.03.2030"}
        ' A known order gives True with Returkode "00"; an unknown one gives False with "51".
        Assert.True(o1.FakturaKlargjortUtskrift(inv, server))
        Assert.Equal("00", inv.Returkode)
        Dim feil As New StoreInvoice With {.Ordernr = "9999999"}
        Assert.False(o1.FakturaKlargjortUtskrift(feil, server))
        Assert.Equal("51", feil.Returkode)
        Assert.True(o1.KlargjorEpostFaktura(New StoreInvoice With {.Ordernr = o1.OrderNr, .Returkode = "06"}, server))
        Dim o2 = NyOrdre(server, "1701", "SL17002")
        Del(server, o2, "SL17-2", "1")
        Dim ehf As New StoreInvoice With {.Ordernr = o2.OrderNr, .Returkode = "06", .Fakturadato = "20.03.2030", .Forfallstid = "10"}
        o2.BillOrder(ehf, server, True)
        ' Net 800 plus 200 VAT gives Belop 1000,00. Forfallstid 10 puts the due date ten days
        ' after the invoice date, and the payer number is the customer's own.
        Assert.Equal({"1000,00", "F", "K", "20.03.2030", "30.03.2030", "SL17002", "1701", "00"},
                     {ehf.Belop, ehf.Orderstatus, ehf.Fakturatype, ehf.Fakturadato, ehf.Forfallsdato, ehf.Regnr, ehf.Betalerskundenr, ehf.Returkode})
        o2.KjorEhf(o2.OrderNr, server)
        ' After KjorEhf the order reports "85", while a new unbilled order reports "52".
        Assert.Equal("85", Order.FakturaKlar(o2.OrderNr, server))
        Assert.Equal("52", Order.FakturaKlar(NyOrdre(server, "1701").OrderNr, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J16_InvoiceData()
        Dim server = Start()
        Dim o1 As Order = Nothing, o2 As Order = Nothing
        Dim fnr = Bunt(server, o1, o2)
        Dim fd = New Order().HentFakturadata(o1.OrderNr, server)
        Assert.Equal({fnr, "1702", "K"}, {fd.Fakturanr, fd.Kundenr, fd.Fakturatype})
        ' The gross of 1525 is the net of 1220 (500 + 720) plus 305 VAT, which is 25 % of the net.
        ' The amount to pay equals the gross.
        Assert.Equal({1525.0, 1220.0, 305.0, 1525.0}, {fd.FakturaSum, fd.FakturaSumNetto, fd.FakturaSumMva, fd.FakturaSumBetales})
        ' Only o2 carries a delivery address; its postal address joins the postcode and the place.
        Assert.Equal({$"{o1.OrderNr} False ", $"{o2.OrderNr} True Verksted AS 5003 BERGEN"},
                     fd.OrdreDataList.Select(Function(oi) $"{oi.Ordrenr} {oi.HarLeveringsadresse} {oi.Leveringsadresse_navn}{If(oi.HarLeveringsadresse, " " & oi.Leveringsadresse_postadresse, "")}"))
        ' Each line carries its own order's number.
        Assert.Equal({$"{o1.OrderNr} SL17-1", $"{o2.OrderNr} SL17-2"}, fd.OrdreDataList.SelectMany(Function(oi) oi.OrderLines).Select(Function(l) $"{l.Ordernr} {l.Partnr}"))
        Assert.Equal("K", New Order With {.OrderNr = o2.OrderNr}.HentFakturertInfo(server).Fakturatype)
        Assert.Null(New Order().HentFakturadata("9999999", server))
        server.Close()
    End Sub
End Class
