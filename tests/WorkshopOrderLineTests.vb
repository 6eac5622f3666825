Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.WorkshopOrder

Public Class WorkshopOrderLineTests

    ''' <summary>
    ''' Loads the whole order through WorkshopOrder and returns its line items. Loading also writes
    ''' to the server, as the hidden *BELOP line shows.
    ''' </summary>
    Private Shared Function Lines(s As Iseries.Server, ordrenr As String) As List(Of WorkshopOrderLinesItem)
        Dim w As New WorkshopOrder
        w.Load(ordrenr, s)
        Return w.Items
    End Function

    <Fact>
    Public Sub WO_J11_ShowOrderLines()
        Dim s = Connect()
        Kunde(s, 909011, "Linje Kunde")
        Ordre(s, 9011100, 909011, "ZZ11001", "")
        Linje(s, 9011100, 1, "TXT", "Service")
        Linje(s, 9011100, 2, "DLD", "Bremseskive", "BS1", 2, 750, skaffe:="B")
        Linje(s, 9011100, 3, "BVB", "Fastpris")
        ' This amount line's text starts with *Belop, so loading hides it and marks it deleted.
        Linje(s, 9011100, 4, "BLB", "  *Belop 1200")
        Linje(s, 9011100, 5, "TXR", "Merknad")
        Linje(s, 9011100, 6, "XYZ", "Annet")
        Dim items = Lines(s, "9011100")
        Assert.Equal({"Service", "Bremseskive", "Fastpris", "Merknad", "Annet"}, items.Select(Function(i) i.Txt))
        ' TXT and TXR both map to TextLine, DLD to PartLine and BVB to PriceLine. The unknown type
        ' XYZ maps to Other and keeps its code in LineTypeTxt.
        Assert.Equal({"TextLine", "PartLine", "PriceLine", "TextLine", "Other"}, items.Select(Function(i) i.LineType.ToString))
        Assert.Equal({"20", "2", "30", "2,00 x 750,00", "XYZ"}, {items(1).Sequencenr, items(1).Datalinenr, items(1).Lineinfo, items(1).LineExtraInfo, items(4).LineTypeTxt})
        ' Price and remark lines are not editable, while the part line can be both edited and
        ' deleted.
        Assert.False(items(2).Permit.CanEdit)
        Assert.False(items(3).Permit.CanEdit)
        Assert.True(items(1).Permit.CanEdit And items(1).Permit.CanDelete)
        ' The hidden *BELOP line was deleted on the server.
        Assert.Equal("U", Scalar(s, "select slettet from ixnera.ordrelinje where ordrenr = 9011100 and datalinjenr = 4"))
        ' A second load still gives five lines, so the line deleted on the first load stays out.
        Assert.Equal(5, Lines(s, "9011100").Count)
        ' An order number with no lines gives an empty list.
        Assert.Empty(Lines(s, "9011999"))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J12_ReadOneOrderLine()
        Dim s = Connect()
        Kunde(s, 909012, "Les Kunde")
        Ordre(s, 9012100, 909012, "ZZ12001", "")
        Linje(s, 9012100, 1, "DLD", "Luftfilter til motor, original del", "LF1", 2, 150.5D, "1")
        Linje(s, 9012100, 1, "BLB", "Tilbudspris", pris:=99, tilbud:="A")
        Dim d = GetOrderLine("9012100", "1", s)
        ' text25 cuts the text to its first 25 characters, while text67 keeps all of it. Amount
        ' and price come back with two decimals.
        Assert.Equal({"10", "DLD", "LF1", "2,00", "150,50", "1", "Luftfilter til motor, ori"}, {d.sequencenr, d.linetype, d.partnr, d.amount, d.price, d.taxCode, d.text25})
        Assert.Equal("Luftfilter til motor, original del", d.text67)
        ' Passing offer A selects the offer row, which has type BLB at 99,00.
        Assert.Equal({"BLB", "99,00"}, {GetOrderLine("9012100", "1", s, "A").linetype, GetOrderLine("9012100", "1", s, "A").price})
        ' A missing data line returns a record with an empty linetype instead of failing.
        Assert.Equal("", GetOrderLine("9012100", "7", s).linetype)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J13_J17_PartLines()
        Dim s = Connect()
        Kunde(s, 909013, "Del Kunde")
        Ordre(s, 9013100, 909013, "ZZ13001", "")
        Exec(s, "delete from ixnera.miljoavgift where delenr = 'BATT13'")
        Exec(s, "insert into ixnera.miljoavgift values ('BATT13', 'MILJO13')")
        ' A part with an environmental fee answers 84, and the fee's part is added on the next line.
        Dim info As New PartRequestInfo With {.Price = "1500"}
        Assert.Equal(PartReturnCode.EnvironementTax_84, AddPartLine("9013100", "1", "DLD", "BATT13", info, s, parttext:="Batteri"))
        Assert.Equal({"MILJO13", "S", "0,00"}, {info.PartNumber, GetOrderLine("9013100", "2", s).partorderCode, info.Price})
        Dim info2 As New PartRequestInfo
        ' The full-argument overload is used here. showOnlyOnInvoice stores display option F,
        ' which is read back on the third line.
        Assert.Equal(PartReturnCode.Success_00, AddPartLine("9013100", "Olje 5W30", "OL530", "129,90", "4", " ", "", "DLD", s, info2, showOnlyOnInvoice:=True, tax:="1"))
        Assert.Equal({"129,90", "Olje 5W30"}, {info2.Price, info2.PartText})
        ' The lines come back in the order BATT13, MILJO13, OL530, so index 2 is the oil line.
        Assert.Equal({"BATT13", "MILJO13", "OL530"}, Lines(s, "9013100").Select(Function(i) GetOrderLine("9013100", i.Datalinenr, s).partnr))
        Dim item = Lines(s, "9013100")(2)
        Dim data = GetOrderLine("9013100", item.Datalinenr, s)
        Assert.Equal({"F", "1"}, {data.displayOption, data.taxCode})
        ' Only the amount changes. EditPartLine writes it to the server and also reformats
        ' data.amount in place to 5,00.
        data.amount = "5"
        Assert.Equal(PartReturnCode.Success_00, EditPartLine("9013100", item, data, info2, s))
        Assert.Equal({"5,00", "5,00"}, {data.amount, GetOrderLine("9013100", item.Datalinenr, s).amount})
        Assert.Equal(PartReturnCode.Success_00, DeletePartLine("9013100", item.Datalinenr, item.Sequencenr, "DLD", s))
        Assert.Equal(PartReturnCode.Deleted_56, DeletePartLine("9013100", item.Datalinenr, item.Sequencenr, "DLD", s))
        Assert.Equal(PartReturnCode.NotFound_51, DeletePartLine("9013100", "99", "1", "DLD", s))
        Assert.Equal(PartReturnCode.PartnumberError_63, AddPartLine("9013100", "", "DLD", "", New PartRequestInfo, s))

        Dim req As New ServicePartRequest With {.ordernr = "9013100", .datalinenr = "", .sequencenr = "", .linetype = "DLD",
            .partnr = "LONG13", .amount = "1", .price = "", .parttxt = New String("x"c, 60), .offer = ""}
        ' NewPartLine returns the request filled in: status 00, the empty price as 0,00 and the
        ' 60-character text cut to 47. It also sets datalinenr, so UpdatePartLine and GetOrderLine
        ' reach the same line.
        req = NewPartLine(req, s)
        Assert.Equal({"00", "0,00", New String("x"c, 47)}, {req.returnedstatus, req.price, req.parttxt})
        req.amount = "3"
        Assert.Equal({"00", "3,00"}, {UpdatePartLine(req, s).returnedstatus, GetOrderLine("9013100", req.datalinenr, s).amount})
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J14_PriceLines()
        Dim s = Connect()
        Kunde(s, 909014, "Pris Kunde")
        Ordre(s, 9014100, 909014, "ZZ14001", "")
        ' The test starts with no line locks for the user, so add and edit are allowed.
        Exec(s, "delete from ixnera.linjesperre where brukerid = 'LORDEVAN'")
        ' The price text 1*250 is stored as 1250,00.
        Dim data As New WorkshopOrderlineData With {.amount = "1", .discount = "0", .price = "1*250", .text40 = "Arbeid", .opcode = "OP14", .opnr = "1"}
        Assert.Equal(PriceReturnCode.Success_00, AddPriceLine("9014100", data, "", s))
        Dim item = Lines(s, "9014100").Single
        Assert.Equal({"BLB", "Arbeid", "1250,00"}, {item.LineTypeTxt, item.Txt, GetOrderLine("9014100", item.Datalinenr, s).price})
        data = GetOrderLine("9014100", item.Datalinenr, s)
        data.price = "300"
        Assert.Equal(PriceReturnCode.Success_00, EditPriceLine("9014100", data, item, s))
        Assert.Equal("300,00", GetOrderLine("9014100", item.Datalinenr, s).price)
        ' A user barred from deleting price lines gets code 33 back in behkode.
        Exec(s, "insert into ixnera.linjesperre values ('LORDEVAN', '23')")
        Assert.Equal(PriceReturnCode.SlettingIkkeTillattForBruker_33, DeletePriceLine("9014100", data, item, "BLB", s))
        Exec(s, "delete from ixnera.linjesperre where brukerid = 'LORDEVAN'")
        Assert.Equal(PriceReturnCode.Success_00, DeletePriceLine("9014100", data, item, "BLB", s))
        ' The overload taking sequence and data line numbers reports 56 for a line that is already
        ' deleted.
        Assert.Equal(PriceReturnCode.Deleted_56, DeletePriceLine("9014100", item.Sequencenr, item.Datalinenr, s))

        Dim req As New ServicePriceRequest With {.ordernr = "9014100", .datalinenr = "", .sequencenr = "", .linetype = "BLF",
            .onlyinvoice = "", .amount = "2", .discount = "10", .price = "100", .saleschannel = "", .taxcode = "", .text = "Vask",
            .operationcode = "", .operationnr = "", .offer = ""}
        ' The request form answers with string codes and formatted values: amount 2 and discount
        ' 10 come back as 2,00 and 10,00.
        req = NewPriceLine(req, s)
        Assert.Equal({"00", "2,00", "10,00"}, {req.returnedstatus, req.amount, req.discount})
        req.price = "120"
        Assert.Equal({"00", "120,00"}, {UpdatePriceLine(req, s).returnedstatus, req.price})
        ' RemovePriceLine returns 00 on the first delete and 56 on the second.
        Assert.Equal("00", RemovePriceLine(req, s).returnedstatus)
        Assert.Equal("56", RemovePriceLine(req, s).returnedstatus)
        ' An operation line with an empty line type is refused with 54.
        req = NewPriceOperationLine(New ServicePriceRequest With {.ordernr = "9014100", .linetype = "", .amount = "1", .discount = "", .price = "1", .text = "Op"}, s)
        Assert.Equal("54", req.returnedstatus)
        s.Close()
    End Sub

    ' An order invoiced through the library takes no new part, work or text line: the order's lines stay as invoiced.
    <Fact>
    Public Sub WO_J13_J14_J15_NoNewLinesOnAnInvoicedOrder()
        Dim s = Connect()
        Kunde(s, 909113, "Fakturert Kunde")
        ' Clearing earlier journals and orders of this customer means the order is made from a
        ' fresh journal.
        Exec(s, "delete from ixnera.dagbok where f[1] = '909113'")
        Exec(s, "delete from dagvdta.dsit001 where tknrfs = 909113")
        Dim j As New OrderJournal With {.Customer = New Customer.Customer With {.ID = "909113"}, .Car = New Car With {.RegNr = "ZZ13002"},
            .InDate = New Date(2001, 3, 12), .InTime = New Date(1, 1, 1, 8, 0, 0), .NoOutDate = True}
        Assert.True(j.TransferToOrder(s))
        Dim nr = j.OrderId
        Assert.Equal(PartReturnCode.Success_00, AddPartLine(nr, "Tennplugg", "TP13", "95", "4", " ", "", "DLD", s, New PartRequestInfo, tax:="1"))
        ' Once the order is invoiced, adding a part line or a price line answers 53.
        Assert.Equal("00", Faktura.VerkstedRutiner.GenererFaktura(Faktura.VerkstedRutiner.HentFakturaInfo(nr, s), s).CmdRetur)
        Assert.Equal(PartReturnCode.NotAllowed_53, AddPartLine(nr, "", "DLD", "OL13", New PartRequestInfo, s))
        Assert.Equal(PriceReturnCode.NotAllowed_53, AddPriceLine(nr, New WorkshopOrderlineData With {.amount = "1", .discount = "0", .price = "500", .text40 = "Arbeid"}, "", s))
        ' AddTextLine returns nothing, so the refusal shows only in the line list, which still
        ' holds just the part line.
        AddTextLine("Etter faktura", "", nr, s)
        Assert.Equal({"Tennplugg"}, Lines(s, nr).Select(Function(i) i.Txt))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J15_TextLines()
        Dim s = Connect()
        Kunde(s, 909015, "Tekst Kunde")
        Ordre(s, 9015100, 909015, "ZZ15001", "")
        ' The en dash is stored as a plain hyphen.
        AddTextLine("Bytt – olje", "", "9015100", s)
        ' The second argument 1 puts the TXF line first, ahead of the line added before it.
        AddTextLine("Først", "1", "9015100", s, linetype:="TXF")
        Dim items = Lines(s, "9015100")
        Assert.Equal({"Først", "Bytt - olje"}, items.Select(Function(i) i.Txt))
        EditTextLine("Bytt olje og filter", items(1).Sequencenr, items(1).Datalinenr, "9015100", s)
        Assert.Equal("Bytt olje og filter", Lines(s, "9015100")(1).Txt)
        ' DeleteTextLine returns True when it deletes and False when the line is already gone.
        Assert.True(DeleteTextLine("9015100", items(0).Datalinenr, items(0).Sequencenr, "TXF", s))
        Assert.False(DeleteTextLine("9015100", items(0).Datalinenr, items(0).Sequencenr, "TXF", s))

        Dim req As New ServiceTextRequest With {.ordernr = "9015100", .datalinenr = "", .sequencenr = "", .linetype = "TXT",
            .onlyinvoice = "", .text = "Ny linje", .replacetxt = "", .offer = ""}
        ' NewTextLine fills both the status code and its text, and Ingen feil. goes with 00.
        req = NewTextLine(req, s)
        Assert.Equal({"00", "Ingen feil.", "Ny linje"}, {req.returnedstatus, req.ReturnedStatusText, req.text})
        ' An 80-character text is cut to 67 characters on update.
        req.text = New String("y"c, 80)
        req = UpdateTextLine(req, s)
        Assert.Equal({"00", New String("y"c, 67)}, {req.returnedstatus, Lines(s, "9015100").Last.Txt})
        ' Pointing the request at the deleted first line gives the status text Tidligere slettet.
        req.datalinenr = items(0).Datalinenr
        Assert.Equal("Tidligere slettet.", UpdateTextLine(req, s).ReturnedStatusText)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J16_MoveAndCopyLines()
        Dim s = Connect()
        Kunde(s, 909016, "Flytt Kunde")
        Ordre(s, 9016100, 909016, "ZZ16001", "")
        Ordre(s, 9016200, 909016, "ZZ16002", "")
        Linje(s, 9016100, 1, "TXT", "En")
        Linje(s, 9016100, 2, "TXT", "To")
        Linje(s, 9016100, 3, "DLD", "Tre", "D3", mva:="1")
        Linje(s, 9016200, 1, "TXT", "Mål")
        ' The lines are reordered within the order, and En moves from first to last.
        MoveOrderLine("9016100", "20", "30", "0", s)
        Assert.Equal({"To", "Tre", "En"}, Lines(s, "9016100").Select(Function(i) i.Txt))
        Dim ret = ""
        ' The outcome comes back through ret. The moved line Tre becomes the first line of the
        ' other order, with sales channel 5 and tax code 0.
        FlyttOrdrelineTilAnnenOrdre("9016100", "2", "9016200", "1", "5", "0", "", s, ret)
        Assert.Equal("00", ret)
        Assert.Equal({"To", "En"}, Lines(s, "9016100").Select(Function(i) i.Txt))
        Dim moved = Lines(s, "9016200")(0)
        Assert.Equal({"Tre", "5"}, {moved.Txt, moved.Salgskanal})
        Assert.Equal("0", GetOrderLine("9016200", moved.Datalinenr, s).taxCode)
        ' A data line that does not exist gives 51 in ret.
        FlyttOrdrelineTilAnnenOrdre("9016100", "9", "9016200", "1", "", "", "", s, ret)
        Assert.Equal("51", ret)
        ' Copying leaves the source order unchanged and appends the copy, To, after the target's
        ' existing lines.
        KopierOrdrelinjeTilAnnenOrdre("9016100", "1", "9016200", "0", "", s)
        Assert.Equal({"To", "En"}, Lines(s, "9016100").Select(Function(i) i.Txt))
        Assert.Equal({"Tre", "Mål", "To"}, Lines(s, "9016200").Select(Function(i) i.Txt))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J18_J19_VatSalesChannelAndSubOperations()
        Dim s = Connect()
        Kunde(s, 909018, "Mva Kunde")
        Ordre(s, 9018100, 909018, "ZZ18001", "")
        Linje(s, 9018100, 1, "BLB", "Arbeid", mva:="1")
        Dim ret = ""
        EndreMvaOgSalgskanal("9018100", "1", "0", "3", "", s, ret)
        Assert.Equal("00", ret)
        Dim d = GetOrderLine("9018100", "1", s)
        Assert.Equal({"0", "3"}, {d.taxCode, d.saleschannel})
        ' A data line that does not exist gives 51.
        EndreMvaOgSalgskanal("9018100", "8", "0", "3", "", s, ret)
        Assert.Equal("51", ret)

        Exec(s, "delete from ixnera.deloperasjon where opkode in ('OP19', 'OP20')")
        ' OP20 is seeded beside OP19, so the lookup has to filter by operation code. Each result
        ' carries its code and text.
        Exec(s, "insert into ixnera.deloperasjon values ('OP19', '01', '', 'Demonter'), ('OP19', '02', '', 'Monter'), ('OP20', '01', '', 'Annet')")
        Dim ops = GetSubOperations("OP19", s)
        Assert.Equal({"01", "02"}, ops.Select(Function(o) o.code))
        Assert.Equal({"Demonter", "Monter"}, ops.Select(Function(o) o.text))
        ' An operation code with no sub-operations gives an empty list.
        Assert.Empty(GetSubOperations("OP99", s))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J20_TimeLines()
        Dim s = Connect()
        Kunde(s, 909020, "Tid Kunde")
        Ordre(s, 9020100, 909020, "ZZ20101", "")
        Linje(s, 9020100, 1, "BLB", "Arbeid")
        Linje(s, 9020100, 2, "BLB", "Arbeid 2")
        ' The dates are given as dd.mm.yyyy here and in ISO form for t2. The first comes back as
        ' 01/02/2024.
        Dim t As New Tidlinje With {.Ordrenr = "9020100", .DatalinjeNummer = "1", .MekanikerNr = "M1", .MekanikerTekst = "Mek En",
            .Timer_Effektiv_Tid = "1,5", .Timer_Fakturert_Tid = "2", .Timepris = "900", .Dato = "01.02.2024"}
        ' Adding fills SekvensNummer with 1 and Sum_Effektiv_Tid with 1,50 for the line.
        Assert.Equal(TidlinjeReturkode.Ingen_feil_00, LeggTilTidlinje(t, s))
        Assert.Equal({"1", "1,50", "01/02/2024"}, {t.SekvensNummer, t.Sum_Effektiv_Tid, t.Dato})
        Dim t2 As New Tidlinje With {.Ordrenr = "9020100", .DatalinjeNummer = "2", .MekanikerNr = "M2", .Timer_Effektiv_Tid = "1", .Timer_Fakturert_Tid = "1", .Dato = "2024-02-02"}
        LeggTilTidlinje(t2, s)
        t.Timer_Effektiv_Tid = "3"
        ' Changing the effective hours to 3 updates both the line's hours and its sum to 3,00.
        Assert.Equal(TidlinjeReturkode.Ingen_feil_00, EndreTidlinje(t, s))
        Dim h = HentTidlinjeData("9020100", "1", s)
        Assert.Equal({"1", "M1", "Mek En", "3,00", "3,00", "900,00"}, {h.SekvensNummer, h.MekanikerNr, h.MekanikerTekst, h.Timer_Effektiv_Tid, h.Sum_Effektiv_Tid, h.Timepris})
        ' The order totals add up the lines: effective 3 + 1 = 4,00 and invoiced 2 + 1 = 3,00.
        Dim sum = HentTidlinjeSum("9020100", s)
        Assert.Equal({"4,00", "3,00"}, {sum.Sum_Effektiv_Tid, sum.Sum_Fakturert_Tid})
        t2.MekanikerNr = ""
        ' An empty mechanic number gives 61 and day 32 gives 62. Each check runs with the other
        ' field valid.
        Assert.Equal(TidlinjeReturkode.Feil_i_mekanikernr_61, EndreTidlinje(t2, s))
        t2.MekanikerNr = "M2"
        t2.Dato = "32.01.2024"
        Assert.Equal(TidlinjeReturkode.Feil_i_dato_62, EndreTidlinje(t2, s))
        ' Deleting twice gives 00 and then 51, and the total drops to t2's 1,00.
        Assert.Equal(TidlinjeReturkode.Ingen_feil_00, SletteTidlinje(t, s))
        Assert.Equal(TidlinjeReturkode.Ikke_funnet_51, SletteTidlinje(t, s))
        Assert.Equal("1,00", HentTidlinjeSum("9020100", s).Sum_Effektiv_Tid)
        s.Close()
    End Sub
End Class
