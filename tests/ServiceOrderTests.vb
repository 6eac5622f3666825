Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.ServiceOrderDataLine

''' <summary>Service orders and an order made from an offer.</summary>
Public Class ServiceOrderTests

    Private Shared Function Linjefelt(s As Iseries.Server, ordrenr As Integer, dl As Integer, felt As String) As String
        ' Reads one column of an ordinary order line (empty tilbud) as text. The column name is
        ' put into the SQL as given.
        Return CStr(Scalar(s, "select " & felt & "::text from ixnera.ordrelinje where ordrenr = ? and tilbud = '' and datalinjenr = ?", ordrenr, dl))
    End Function

    <Fact>
    Public Sub WO_J33_CreateOrderFromOffer()
        Dim s = Connect()
        Kunde(s, 909133, "Tilbud Ordre")
        ' Clears this customer's earlier journal rows so the journal saved below is the one the
        ' offer points to.
        Exec(s, "delete from ixnera.dagbok where f[1] = '909133'")
        Exec(s, "delete from dagvdta.dsit001 where tknrfs = 909133")
        Dim j As New OrderJournal With {.Customer = New Customer.Customer With {.ID = "909133"}, .InDate = New Date(2030, 4, 2),
            .InTime = New Date(1, 1, 1, 9, 0, 0), .NoOutDate = True}
        ' Saving with "J" gives the journal the JournalId that the offer row then refers to.
        Assert.True(j.Save(s, "J"))
        ' Old offer lines and the old offer row are removed, so the offer can be made again under
        ' the same number.
        Exec(s, "delete from ixnera.ordrelinje where ordrenr = 903303 and tilbud = 'A'")
        Exec(s, "delete from ixnera.tilbud where tilbudsnr = 903303")
        Exec(s, "insert into ixnera.tilbud (tilbudsnr, dagboknr, kundenr, regnr) values (903303, ?, 909133, 'ZZ33003')", j.JournalId)
        ' The offer line is stored under offer code "A", apart from the order's own lines.
        Linje(s, 903303, 1, "BLD", "Vindusvisker", "VV1", 2, 120, tilbud:="A")
        ' Making the order returns the offer's journal, writes the new order number back to the
        ' offer row, and copies the offer line to the order with an empty tilbud.
        Dim oj = WorkshopOrder.CreateOrderFromOffer("903303", s)
        Assert.Equal(j.JournalId, oj.JournalId)
        Assert.Equal(Scalar(s, "select ordrenr::text from ixnera.tilbud where tilbudsnr = 903303"), oj.OrderId)
        Assert.Equal("Vindusvisker", Linjefelt(s, CInt(oj.OrderId), 1, "tekst"))
        ' Made into an order before: the same order's journal comes back.
        Assert.Equal(oj.OrderId, WorkshopOrder.CreateOrderFromOffer("903303", s).OrderId)
        ' An offer number with no offer row throws an Exception whose message carries code 51.
        Assert.Equal("Feilkode 51 oppstod. Ordre ble ikke opprettet.", Assert.Throws(Of Exception)(Function() WorkshopOrder.CreateOrderFromOffer("903399", s)).Message)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J34_ServiceOrderPartLines()
        Dim s = Connect()
        Kunde(s, 909034, "Del Kunde")
        Ordre(s, 9034100, 909034, "ZZ34001", "")
        Linje(s, 9034100, 1, "TXT", "Service")
        Linje(s, 9034100, 2, "BLD", "Olje", "OL1", 4, 100)
        Exec(s, "delete from ixnera.miljoavgift where delenr = 'DK34'")
        ' Links part DK34 to fee code MA34, so inserting that part takes the fee path below.
        Exec(s, "insert into ixnera.miljoavgift values ('DK34', 'MA34')")
        ' Placed at line 20: the data line number comes back in Sequence and the place in Line, as the other calls send them.
        Dim p As New ServiceOrderPartLine With {.Ordernr = "9034100", .Line = "20", .Partnr = "FI34", .Text = "Oljefilter til motor og mer tekst", .Amount = "2", .Price = "150"}
        Assert.Equal("00", ServiceOrder.InsertServiceOrderPartline(p, s))
        Assert.Equal({"3", "20", "Oljefilter til motor og m", "2,00", "150,00", "BLD"}, {p.Sequence, p.Line, p.Text, p.Amount, p.Price, Linjefelt(s, 9034100, 3, "linjetype")})
        ' The line that held place 20 is expected to move to 21 to make room for the new one.
        Assert.Equal("21", Linjefelt(s, 9034100, 2, "sekvensnr"))
        p.Amount = "3"
        Assert.Equal("00", ServiceOrder.EditServiceOrderPartline(p, s))
        p.Price = "175"
        ' Edit and Update both save the line, and the object keeps place 20 through both.
        Assert.Equal("00", ServiceOrder.UpdateServiceOrderPartline(p, s))
        Assert.Equal({"3,00", "175,00", "20"}, {p.Amount, p.Price, p.Line})
        Dim kept = p
        ' Delete takes the line ByRef and sets the caller's variable to Nothing. A second delete
        ' through the kept reference gives "56_Tidligere slettet".
        Assert.Equal("00", ServiceOrder.DeleteServiceOrderPartline(p, s))
        Assert.Null(p)
        Assert.Equal("56_Tidligere slettet", ServiceOrder.DeleteServiceOrderPartline(kept, s))
        ' A part with an environmental fee is stored and read back (84); a bad amount and an unknown order are not.
        Dim fee As New ServiceOrderPartLine With {.Ordernr = "9034100", .Partnr = "DK34", .Text = "Dekk", .Amount = "4"}
        Assert.Equal("84_Miljøavgift", ServiceOrder.InsertServiceOrderPartline(fee, s))
        Assert.Equal({"4", "MA34"}, {fee.Sequence, fee.Programdata})
        ' A non-numeric amount is refused with "64_Feil i antall".
        Assert.Equal("64_Feil i antall", ServiceOrder.InsertServiceOrderPartline(New ServiceOrderPartLine With {.Ordernr = "9034100", .Partnr = "X", .Amount = "to"}, s))
        Dim gone As New ServiceOrderPartLine With {.Ordernr = "9034999", .Sequence = "1"}
        ' An unknown order gives "51_Ikke funnet" and leaves Ordernr as it was given.
        Assert.Equal("51_Ikke funnet", ServiceOrder.EditServiceOrderPartline(gone, s))
        Assert.Equal("9034999", gone.Ordernr)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J35_ListPartLines()
        Dim s = Connect()
        Kunde(s, 909035, "Liste Kunde")
        Ordre(s, 9035100, 909035, "ZZ35001", "selgernr = '007'")
        Linje(s, 9035100, 1, "TXT", "Service")
        Linje(s, 9035100, 2, "BLD", "Olje", "450", 2, 100)
        Linje(s, 9035100, 3, "BLD", "Filter", "123", 1, 80)
        Linje(s, 9035100, 4, "BLD", "Pakning", "PK1234", 1, 20)
        Exec(s, "update ixnera.ordrelinje set rabatt = 10, kunpaafaktura = 'F', nettopris = 70 where ordrenr = 9035100 and datalinjenr = 3")
        Dim so As New ServiceOrder
        Dim all = so.GetServiceOrderPartLines(s, "9035100")
        Assert.Equal({"450", "123", "PK1234"}, all.Select(Function(l) l.Partnr))
        Dim f = all(1)
        Assert.Equal({"3", "30", "Filter", "72,00", "007", "F", "70,00", "72,00"}, {f.Sequence, f.Line, f.Text, f.SumLine, f.Seller, f.OnlyOnInvoice, f.Nettopris, f.Netpris})
        ' The workshop list keeps parts 400-499 and other than three digits; the other list only three digits outside 400-499.
        Assert.Equal({"450", "PK1234"}, so.GetServiceOrderPartLines(s, "9035100", True).Select(Function(l) l.Partnr))
        Assert.Equal({"123"}, so.GetServiceOrderPartLinesKrarb(s, "9035100").Select(Function(l) l.Partnr))
        ' An unknown order gives an empty list.
        Assert.Empty(so.GetServiceOrderPartLines(s, "9035999"))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J36_ListOrderLinesWithPartStatus()
        Dim s = Connect()
        Kunde(s, 909036, "Status Kunde")
        Ordre(s, 9036100, 909036, "ZZ36001", "")
        Linje(s, 9036100, 1, "TXT", "Service")
        Linje(s, 9036100, 2, "BLD", "Olje", "OL1", skaffe:="A")
        Linje(s, 9036100, 3, "BLD", "Dekk", "DK1", skaffe:="B", rest:=2)
        Linje(s, 9036100, 4, "BLD", "Filter", "FI1", rest:=1)
        Dim lines = New ServiceOrder().GetServiceOrderLines(s, "9036100")
        Assert.Equal({"Service", "Olje", "Dekk", "Filter"}, lines.Select(Function(l) l.Description))
        ' Status follows the skaffe code and the rest: "A" alone gives A, "B" with a rest gives
        ' B_DeliveryFault, a rest with no skaffe code gives DeliveryFault, and the text line gets
        ' NoStatus.
        Assert.Equal({"NoStatus", "A", "B_DeliveryFault", "DeliveryFault"}, lines.Select(Function(l) l.PartLineStatus.ToString))
        Assert.Equal({"3", "30", "31"}, {lines(2).DatafileLineNr, lines(2).LineNr, lines(2).LineInfo})
        Assert.Empty(New ServiceOrder().GetServiceOrderLines(s, "9036100", "A"))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J37_InvoiceAndSalesHistory()
        Dim s = Connect()
        Kunde(s, 909037, "Historikk Betaler")
        Kunde(s, 909137, "Historikk Bruker")
        ' Head fields shared by the two billed orders; the invoice number and date fill the
        ' placeholders for each order.
        Dim felt = "status = 'F', betaler = 909037, fakturanr = ?, fakturadato = ?, km = '12345', fakturatype = 'K', layout = '01', selgernr = '001', brukerkode = 'LORDEVAN'"
        Ordre(s, 9037100, 909137, "ZZ37001", felt, 703701, 20240502)
        Ordre(s, 9037200, 909137, "ZZ37001", felt, 703702, 20240601)
        ' The third order with the same registration is unbilled, so it stays out of the invoice
        ' history.
        Ordre(s, 9037300, 909137, "ZZ37001", "")
        Linje(s, 9037100, 1, "TXT", "Service")
        Linje(s, 9037100, 2, "BLD", "Motorolje", "OL1", 2, 100)
        Exec(s, "update ixnera.ordrelinje set opkode = 'K1' where ordrenr = 9037100 and datalinjenr = 1")
        Dim h = ServiceOrder.HentFakturaHistorikk("ZZ37001", s)
        ' Invoices come newest first.
        Assert.Equal({"703702", "703701"}, h.Select(Function(f) f.fakturanr))
        Dim f1 = h(1)
        ' The date comes back as dd/MM/yyyy. The sum 250,00 is 2 x 100 plus 25 % VAT, and the
        ' payer's and the user's names are both looked up.
        Assert.Equal({"02/05/2024", "250,00", "12345", "K", "01", "9037100", "909037", "001", "LORDEVAN", "K1", "909137", "Historikk Betaler", "Historikk Bruker"},
                     {f1.fakturadato, f1.fakturasum, f1.km, f1.fakturatype, f1.layoutkode, f1.ordrenr, f1.betaler, f1.selger, f1.brukerkode, f1.opkoder, f1.bruker, f1.betalerNavn, f1.brukerNavn})
        ' An invoice's items include both its text line and its part line.
        Assert.Equal({"TXT Service", "BLD Motorolje"}, f1.items.Select(Function(i) i.linjetype & " " & i.tekst))
        Dim one = ServiceOrder.HentFaktura("703701", s).Single
        Assert.Equal({"9037100", "2"}, {one.ordrenr, one.items.Count.ToString})
        Dim k = ServiceOrder.HentFakturaHistorikkKundenr("909037", s)
        Assert.Equal({"703702", "703701"}, k.Select(Function(f) f.fakturanr))
        ' Searching by payer number still reports the user, with that user's own name, separately
        ' from the payer.
        Assert.Equal({"909137", "Historikk Bruker", "Historikk Betaler"}, {k(1).bruker, k(1).brukerNavn, k(1).betalerNavn})
        Assert.Equal(2, ServiceOrder.SalesHistory(False, "ZZ37001", s).Tables(0).Rows.Count)
        ' With True the sales history has four rows, against two with False.
        Assert.Equal(4, ServiceOrder.SalesHistory(True, "ZZ37001", s).Tables(0).Rows.Count)
        Assert.Empty(ServiceOrder.HentFakturaHistorikk("ZZ37999", s))
        ' The text search reads the invoiced orders' heads and lines (GHHD/GHDT).
        Dim found = ServiceOrder.OrderDetailsTextSearch("motorolj", s).Single
        ' The search text is lower case and partial, yet it finds the billed "Motorolje" line,
        ' together with that invoice's head fields.
        Assert.Equal({"9037100", "20240502", "703701", "12345", "909037"}, {found.ordrenr, found.fakturadato, found.fakturanr, found.km, found.betaler})
        Assert.Empty(ServiceOrder.OrderDetailsTextSearch("ingen slik tekst 37", s))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J38_NetPriceAndProductGroup()
        Dim s = Connect()
        Kunde(s, 909038, "Netto Kunde")
        Ordre(s, 9038100, 909038, "ZZ38001", "")
        Linje(s, 9038100, 1, "BLD", "Olje", "OL1", 2, 100)
        ' A second line with data line number 1, stored under offer "A" next to the order line.
        Linje(s, 9038100, 1, "BLD", "Olje tilbud", "OL1", 2, 90, tilbud:="A")
        ServiceOrder.OppdaterNettoprisOgVaregruppe("9038100", "1", "85,5", "VG1", s)
        ' The extra True sends the update to the offer line and leaves the order line's values
        ' alone.
        ServiceOrder.OppdaterNettoprisOgVaregruppe("9038100", "1", "40", "VG2", s, True)
        Dim np = "", vg = ""
        ServiceOrder.HentNettoprisOgVaregruppe("9038100", "1", np, vg, s)
        Assert.Equal({"85,50", "VG1"}, {np, vg})
        ServiceOrder.HentNettoprisOgVaregruppe("9038100", "1", np, vg, s, True)
        Assert.Equal({"40,00", "VG2"}, {np, vg})
        ServiceOrder.HentNettoprisOgVaregruppe("9038100", "9", np, vg, s)
        ' A missing line clears both ByRef values to "", unlike the sales desk's version, which
        ' leaves them untouched.
        Assert.Equal({"", ""}, {np, vg})
        s.Close()
    End Sub
End Class

''' <summary>One order line as an object.</summary>
Public Class ServiceOrderDataLineTests

    Private Shared Function Felt(s As Iseries.Server, ordrenr As Integer, dl As Integer, navn As String, Optional tilbud As String = "") As String
        ' Like Linjefelt, but the offer code can be chosen, so offer lines can be read too.
        Return CStr(Scalar(s, "select " & navn & "::text from ixnera.ordrelinje where ordrenr = ? and tilbud = ? and datalinjenr = ?", ordrenr, tilbud, dl))
    End Function

    <Fact>
    Public Sub WO_J39_LoadAndSaveALine()
        Dim s = Connect()
        Kunde(s, 909039, "Objekt Kunde")
        Ordre(s, 9039100, 909039, "ZZ39001", "")
        Linje(s, 9039100, 1, "BLD", "Olje", "OL1", 2, 100, "1", "S")
        Linje(s, 9039100, 2, "TXT", "Service")
        Exec(s, "update ixnera.ordrelinje set kunpaafaktura = 'F', deleprioritet = 'A' where ordrenr = 9039100 and datalinjenr = 1")
        Dim d As New ServiceOrderDataLine
        ' Saving a line that was never loaded throws.
        Assert.Throws(Of Exception)(Sub() d.Save(s))
        d.Load(s, "9039100", "2")
        Assert.Equal({"TXT", "Service", "20"}, {d.LineType, d.Text67, d.Sequencenr})
        d.Load(s, "9039100", "1")
        Assert.Equal({"OL1", "2,00", "100,00"}, {d.Partnr, d.Amount, d.Price})
        ' Kunpaafaktura "F" maps to OnlyOnInvoice; the other three enum values are read from the
        ' row's columns.
        Assert.Equal(New Object() {LineVisibility.OnlyOnInvoice, PartStatus.NotInStock, PartPriority.Reserve, MvaOption.DontAddMva},
                     New Object() {d.LineVisible, d.StockStatus, d.PartPri, d.Mva})
        ' Saved and read back, the line keeps who sees it, both for invoice only and for order only.
        d.Amount = "3"
        d.Save(s)
        ' The save writes the new amount and keeps kunpaafaktura at "F".
        Assert.Equal({"3,00", "F"}, {d.Amount, Felt(s, 9039100, 1, "kunpaafaktura")})
        Assert.Equal(LineVisibility.OnlyOnInvoice, d.LineVisible)
        d.LineVisible = LineVisibility.OnlyOnOrder
        d.Save(s)
        Assert.Equal(LineVisibility.OnlyOnOrder, d.LineVisible)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J40_TextLinesThroughTheObject()
        Dim s = Connect()
        Kunde(s, 909040, "Tekst Kunde")
        Ordre(s, 9040100, 909040, "ZZ40001", "")
        Linje(s, 9040100, 1, "TXT", "Første")
        Exec(s, "update ixnera.ordrelinje set opnr = '05' where ordrenr = 9040100")
        Dim d As New ServiceOrderDataLine
        d.CreateTextDataLine(s, "9040100", "", "", ServiceOrderDataLine.TextLineType.TXTCanEditAndDelete, LineVisibility.OnlyOnInvoice, "Ny tekst", True)
        Assert.Equal({"2", "TXT", "Ny tekst", "11"}, {d.DataLinenr, d.LineType, d.Text67, d.Sequencenr})
        Assert.True(d.ErstattTxt)
        Assert.Equal(LineVisibility.OnlyOnInvoice, d.LineVisible)
        d.UpdateTextDataLine(s, "9040100", "1", "", ServiceOrderDataLine.TextLineType.TXFCanDelete, LineVisibility.OnInvoiceAndOrder, "Endret", False)
        Assert.Equal({"1", "TXF", "Endret", "05"}, {d.DataLinenr, d.LineType, d.Text67, d.OperationCodenr})
        d.DeleteTextDataLine(s, "9040100", "2", "", ServiceOrderDataLine.TextLineType.TXTCanEditAndDelete)
        ' Delete marks the row with slettet "U" instead of removing it.
        Assert.Equal("U", Felt(s, 9040100, 2, "slettet"))
        ' An offer's line is read back from the offer.
        Exec(s, "delete from ixnera.ordrelinje where ordrenr = 904001")
        Exec(s, "delete from ixnera.tilbud where tilbudsnr = 904001")
        Exec(s, "insert into ixnera.tilbud (tilbudsnr, kundenr) values (904001, 909040)")
        Dim o As New ServiceOrderDataLine
        o.CreateTextDataLine(s, "904001", "", "", ServiceOrderDataLine.TextLineType.TXTCanEditAndDelete, LineVisibility.OnInvoiceAndOrder, "Tilbudstekst", False, "A")
        ' With offer code "A" the line is created under the offer, as its first data line.
        Assert.Equal({"1", "Tilbudstekst"}, {o.DataLinenr, o.Text67})
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J41_PartLinesThroughTheObject()
        Dim s = Connect()
        Kunde(s, 909041, "Delobjekt Kunde")
        Ordre(s, 9041100, 909041, "ZZ41001", "")
        Linje(s, 9041100, 1, "TXT", "Service")
        Dim part As New PartsOrderLine With {.PartNumber = "BR41", .Amount = 2, .PartDescription = "Bremseklosser", .OnlyOnInvoice = True,
            .PartStockStatus = PartsOrderLine.StockStatus.A_Reserve}
        Dim d As New ServiceOrderDataLine
        Assert.Equal("00", d.CreatePartsDataLine(s, "9041100", "", "", part))
        ' Price and discount that were not given come back as 0,00.
        Assert.Equal({"BR41", "Bremseklosser", "0,00", "0,00"}, {part.PartNumber, part.PartDescription, part.Price, part.Discount})
        ' A_Reserve is stored as skaffekode "A" and OnlyOnInvoice as "F". The table shows amounts
        ' with a dot, while the objects use a comma.
        Assert.Equal({"A", "F", "2.00", "BLD"}, {Felt(s, 9041100, 2, "skaffekode"), Felt(s, 9041100, 2, "kunpaafaktura"), Felt(s, 9041100, 2, "antall"), Felt(s, 9041100, 2, "linjetype")})
        ' A loaded line is saved with a blank discount or price (kept as they were), and with the skaffekode chosen.
        d.Load(s, "9041100", "2")
        d.SkaffeKode = SkaffeKodeEnum.B_TrengsKanskje
        d.Amount = "5"
        d.Price = "320"
        d.Discount = ""
        Assert.Equal("00", d.SavePartsDataLine(s))
        ' The blank discount leaves the stored discount as it was, and B_TrengsKanskje is stored
        ' as "B".
        Assert.Equal({"B", "5.00", "320.00", "F"}, {Felt(s, 9041100, 2, "skaffekode"), Felt(s, 9041100, 2, "antall"), Felt(s, 9041100, 2, "pris"), Felt(s, 9041100, 2, "kunpaafaktura")})
        d.Price = ""
        d.Amount = "6"
        Assert.Equal("00", d.SavePartsDataLine(s))
        ' A blank price keeps the stored 320.00 while the new amount is saved.
        Assert.Equal({"6.00", "320.00"}, {Felt(s, 9041100, 2, "antall"), Felt(s, 9041100, 2, "pris")})
        ' A line loaded afresh keeps its skaffekode and VAT code through a save.
        Exec(s, "update ixnera.ordrelinje set mvakode = '1' where ordrenr = 9041100 and datalinjenr = 2")
        Dim e As New ServiceOrderDataLine
        e.Load(s, "9041100", "2")
        e.Amount = "7"
        Assert.Equal("00", e.SavePartsDataLine(s))
        ' Both the skaffekode and the mvakode set directly on the row survive the load and save.
        Assert.Equal({"B", "1", "7.00"}, {Felt(s, 9041100, 2, "skaffekode"), Felt(s, 9041100, 2, "mvakode"), Felt(s, 9041100, 2, "antall")})
        ' An unknown order is refused with "51".
        Assert.Equal("51", d.CreatePartsDataLine(s, "9041999", "", "", New PartsOrderLine With {.PartNumber = "BR41", .Amount = 1}))
        s.Close()
    End Sub
End Class
