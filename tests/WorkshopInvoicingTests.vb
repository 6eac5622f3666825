Imports RentaTec.Faktura

''' <summary>Workshop invoicing: invoice log, sales channel check, payer, invoice details, invoices.</summary>
Public Class WorkshopInvoicingTests

    ' A customer's orders 92nnn00 with the stand-in's keeping for them cleared; lines: a text, a part, a work line.
    Private Shared Function Prepare(s As Iseries.Server, kundenr As Integer) As Iseries.Server
        For Each t In {"betaler_overstyrt where ordrenr", "mvaflytting where fraordre", "mvaflytting where tilordre"}
            ' Each entry gives a table and its order column. The concatenation clears overridden
            ' payers and VAT moves in both directions for every order of the customer, so earlier
            ' runs leave nothing behind.
            Exec(s, "delete from ixnera." & t & " in (select ordrenr from ixnera.ordre where kundenr = ?)", kundenr)
        Next
        Kunde(s, kundenr, "Faktura Kunde " & kundenr)
        ' This address makes the payer's postal address come out as "0150 OSLO".
        Exec(s, "update qs36f.""D.RESK"" set radrfr = 'Bakken 2', rpnrfr = '0150', rpadfr = 'OSLO' where rktofr = ?", kundenr)
        ' Returning the server lets a test write Prepare(Connect(), n) in one expression.
        Return s
    End Function

    Private Shared Sub Linjer(s As Iseries.Server, ordrenr As Integer, Optional mva As String = "1", Optional kanal As String = "")
        Linje(s, ordrenr, 1, "TXT", "Service 30000 km")
        ' Part line: 2 × 1150.50 = 2301.00.
        Linje(s, ordrenr, 2, "DLD", "Oljefilter", "OF1", 2, 1150.5D, mva)
        ' Work line: 1.5 × 900 = 1350.00. With the part line the net is 3651.00. The VAT code goes
        ' to these two lines only.
        Linje(s, ordrenr, 3, "BLB", "Arbeid", antall:=1.5D, pris:=900, mva:=mva)
        ' The sales channel, when given, is set on every line of the order.
        If kanal <> "" Then Exec(s, "update ixnera.ordrelinje set salgskanal = ? where ordrenr = ?", kanal, ordrenr)
    End Sub

    ' The order's journal (no vehicle): reference, arrival 15.03.1999 08:30:45 and km.
    Private Shared Sub Dagbok(s As Iseries.Server, dagboknr As Integer, ordrenr As Integer, kundenr As Integer)
        Exec(s, "delete from ixnera.dagbok where nr = ?", dagboknr)
        Exec(s, "delete from dagvdta.dsit001 where tdnrfs = ?", dagboknr)
        ' The journal row starts as an array of 30 empty strings. The update then fills slots 1,
        ' 3, 5, 11, 13 and 20 with customer, date, time, reference, order and km.
        Exec(s, "insert into ixnera.dagbok (nr, f) values (?, array_fill(''::text, array[30]))", dagboknr)
        Exec(s, "update ixnera.dagbok set f[1] = ?, f[3] = '15/03/1999', f[5] = '08:30:45', f[11] = 'Ref 9', f[13] = ?, f[20] = '45000' where nr = ?",
             kundenr.ToString, ordrenr.ToString, dagboknr)
        ' The dsit001 row ties the journal number to the customer and the order.
        Exec(s, "insert into dagvdta.dsit001 (tdnrfs, tknrfs, ton2fs) values (?, ?, ?)", dagboknr, kundenr, ordrenr)
    End Sub

    <Fact>
    Public Sub IN_J24_InvoiceLogSaveAndLoad()
        Dim s = Connect()
        Prepare(s, 920024)
        Ordre(s, 9202400, 920024, "", "status = 'F', fakturanr = 9202401, fakturadato = 19990316")
        Exec(s, "delete from ixnera.fakturalogg where fakturanr in ('9202401', '9202402')")
        ' Call is needed because a Visual Basic statement cannot begin with a New expression.
        Call New FakturaLog With {.Avdeling = "V", .Lagernr = "01", .Fakturanr = "9202401", .Kundenr = "920024", .EpostAdresse = "kari@example.no", .Type = "E"}.Save(s)
        Call New FakturaLog With {.Avdeling = "V", .Lagernr = "01", .Fakturanr = "9202402", .Kundenr = "920024", .EpostAdresse = "per@example.no", .Type = "P"}.Save(s)
        Dim log As New FakturaLog With {.Avdeling = "V", .Lagernr = "01", .Fakturanr = "9202401"}
        log.Load(s)
        ' Dato comes from the order's fakturadato, 19990316, shown as dd/MM/yyyy.
        Assert.Equal({"920024", "16/03/1999", "kari@example.no", "E"}, {log.Kundenr, log.Dato, log.EpostAdresse, log.Type})
        log = New FakturaLog With {.Avdeling = "V", .Lagernr = "01", .Fakturanr = "9202402"}
        log.Load(s)
        ' No order has invoice number 9202402, so Dato is empty, while the logged e-mail and type
        ' still load.
        Assert.Equal({"", "per@example.no", "P"}, {log.Dato, log.EpostAdresse, log.Type})
        ' Another store's entry is not there: the slots come back as sent.
        log = New FakturaLog With {.Avdeling = "V", .Lagernr = "02", .Fakturanr = "9202401", .Kundenr = "1"}
        log.Load(s)
        Assert.Equal({"", ""}, {log.Kundenr, log.EpostAdresse})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J25_SalesChannelCheck()
        Dim s = Prepare(Connect(), 920025)
        Exec(s, "delete from ixnera.salgskanal where kode in ('Z1', 'Z0')")
        ' Channel Z1 carries VAT code 1 and Z0 carries code 0.
        Exec(s, "insert into ixnera.salgskanal (kode, tekst, mva) values ('Z1', 'Med mva', '1'), ('Z0', 'Uten mva', '0')")
        Ordre(s, 9202500, 920025, "", "")
        Linjer(s, 9202500, kanal:="Z1")
        ' Order 9202501 is already invoiced (status F).
        Ordre(s, 9202501, 920025, "", "status = 'F'")
        Ordre(s, 9202502, 920025, "", "")
        ' Z0 expects code 0, but the lines carry 1.
        Linjer(s, 9202502, "1", "Z0")
        Ordre(s, 9202503, 920025, "", "intern = 'I'")
        Linjer(s, 9202503, kanal:="Z1")
        ' Both internal orders have lines consistent with Z1.
        Ordre(s, 9202504, 920025, "", "intern = 'I'")
        Linjer(s, 9202504, kanal:="Z1")
        ' Moves 225 in VAT from internal order 9202504 to 9202500.
        Exec(s, "insert into ixnera.mvaflytting values (9202504, 9202500, 225)")
        Dim r = VerkstedRutiner.FeilsjekkSalgskanal("9202500", s)
        Assert.False(r.HarFeil)
        r = VerkstedRutiner.FeilsjekkSalgskanal("9202502", s)
        Assert.Equal({True, True}, {r.HarFeil, r.AvvikMvakode})
        r = VerkstedRutiner.FeilsjekkSalgskanal("9202503", s)
        ' The internal order without a VAT move out is flagged with MvaFlyttetMenIntern. 9202504,
        ' which has one, passes.
        Assert.Equal({True, True}, {r.HarFeil, r.MvaFlyttetMenIntern})
        Assert.False(VerkstedRutiner.FeilsjekkSalgskanal("9202504", s).HarFeil)
        r = VerkstedRutiner.FeilsjekkSalgskanal("9202501", s)
        ' An invoiced order is reported as a fault in the order number, not in channel or VAT
        ' code.
        Assert.Equal({True, True, False}, {r.HarFeil, r.FeilOrdrenr, r.FeilSalgskanalEllerMvakode})
        ' An order number with no order is also reported through FeilOrdrenr.
        Assert.True(VerkstedRutiner.FeilsjekkSalgskanal("9299999", s).FeilOrdrenr)
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_G8_SalesChannelCheckNamesTheFaultyLine()
        Dim s = Prepare(Connect(), 920026)
        Ordre(s, 9202600, 920026, "", "")
        ' Lines without a sales channel give the channel-or-VAT-code fault.
        Linjer(s, 9202600)
        Dim r = VerkstedRutiner.FeilsjekkSalgskanal("9202600", s)
        Assert.Equal({True, True}, {r.HarFeil, r.FeilSalgskanalEllerMvakode})
        Assert.Equal({"20", "Oljefilter", "53"}, {r.LinjenrMedFeil, r.LinjetekstMedFeil, r.Feilkoder})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J26_OverridingPayer()
        Dim s = Prepare(Connect(), 920027)
        Ordre(s, 9202700, 920027, "", "")
        Ordre(s, 9202701, 920027, "", "")
        Dim retur = ""
        VerkstedRutiner.OverstyrBetalerOrdre2("9202700", "Firma AS", "Gate 1", "Postboks 2", "0150", "OSLO", "NO", retur, s)
        ' "00" is the success return code.
        Assert.Equal("00", retur)
        ' The older call takes postcode and place as one string, "5003 BERGEN".
        VerkstedRutiner.OverstyrBetalerOrdre("9202701", "Leasing AS", "Vei 3", "", "5003 BERGEN", retur, s)
        Dim navn = "", adr1 = "", adr2 = "", postnr = "", poststed = "", land = "", postadr = ""
        VerkstedRutiner.HentOverstyrtBetalerOrdre2("9202700", navn, adr1, adr2, postnr, poststed, land, retur, s)
        Assert.Equal({"Firma AS", "Gate 1", "Postboks 2", "0150", "OSLO", "NO", "00"}, {navn, adr1, adr2, postnr, poststed, land, retur})
        VerkstedRutiner.HentOverstyrtBetalerOrdre("9202700", navn, adr1, adr2, postadr, retur, s)
        ' The older reader joins postcode and place into one postal address.
        Assert.Equal({"Firma AS", "0150 OSLO"}, {navn, postadr})
        VerkstedRutiner.HentOverstyrtBetalerOrdre2("9202701", navn, adr1, adr2, postnr, poststed, land, retur, s)
        ' The combined "5003 BERGEN" comes back split into postcode and place, with an empty
        ' country.
        Assert.Equal({"Leasing AS", "5003", "BERGEN", ""}, {navn, postnr, poststed, land})
        VerkstedRutiner.HentOverstyrtBetalerOrdre2("9299999", navn, adr1, adr2, postnr, poststed, land, retur, s)
        ' "51" is returned for an order number with no order.
        Assert.Equal("51", retur)
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J27_InvoiceDetails()
        Dim s = Prepare(Connect(), 920028)
        Ordre(s, 9202800, 920028, "IN12345", "ordredato = 19990315, regnrbeskrivelse = 'Toyota Corolla'")
        Linjer(s, 9202800)
        Dim vfi = VerkstedRutiner.HentFakturaInfo("9202800", s)
        ' The amount is the net 3651,00, with a comma decimal and no thousands separator. The
        ' payer defaults to the order's own customer.
        Assert.Equal({"9202800", "15/03/1999", "3651,00", "A", "IN12345", "Toyota Corolla", "920028", "Faktura Kunde 920028", "00"},
                     {vfi.ordrenr, vfi.ordredato, vfi.belop, vfi.ordrestatus, vfi.regnr, vfi.regnrbeskrivelse, vfi.betalerskundenr, vfi.betalersnavn, vfi.cmdreturkode})
        ' An order number with no order gives "51" here too.
        Assert.Equal("51", VerkstedRutiner.HentFakturaInfo("9299999", s).cmdreturkode)
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J28_GenerateInvoice()
        Dim s = Prepare(Connect(), 920029)
        Ordre(s, 9202900, 920029, "IN12346", "")
        Linjer(s, 9202900)
        Dagbok(s, 9202901, 9202900, 920029)
        Ordre(s, 9202902, 920029, "IN12346", "")
        ' Order 9202902 gets a journal but no lines, for the refused case below.
        Dagbok(s, 9202903, 9202902, 920029)
        Exec(s, "delete from ixnera.fakturalayout where kode = 'Z8'")
        ' Layout code Z8's text becomes FakturatypeTekst.
        Exec(s, "insert into ixnera.fakturalayout (kode, tekst) values ('Z8', 'Kreditt 14 dager')")
        ' The invoice dates, due time and type sent are the invoice's.
        Dim vfi = VerkstedRutiner.HentFakturaInfo("9202900", s)
        vfi.fakturadato = "11/01/2022"
        vfi.forfallsdato = "25/01/2022"
        vfi.forfallstid = "14"
        vfi.fakturatype = "Z8"
        Dim f = VerkstedRutiner.GenererFaktura(vfi, s)
        Assert.Equal({"11/01/2022", "25/01/2022", "Kreditt 14 dager"}, {f.Fakturadato, f.Forfallsdato, f.FakturatypeTekst})
        vfi = VerkstedRutiner.HentFakturaInfo("9202900", s)
        ' Reading the order again shows that GenererFaktura saved the due time and the invoice
        ' type on it.
        Assert.Equal({"14", "Z8"}, {vfi.forfallstid, vfi.fakturatype})
        ' GenererFaktura gave the order an invoice number, which is read back to compare with
        ' f.Fakturanr.
        Dim nr = Scalar(s, "select fakturanr from ixnera.ordre where ordrenr = 9202900").ToString
        ' Net 3651.00, VAT at 25% is 912.75, and 4563.75 rounds to 4564.00 with 0,25 as SumOre.
        ' Work 1350.00 plus parts 2301.00 makes the net.
        Assert.Equal({"00", nr, "IN12346", "Faktura Kunde 920029", "0150 OSLO", "3.651,00", "912,75", "4.564,00", "0,25", "1.350,00", "2.301,00"},
                     {f.CmdRetur, f.Fakturanr, f.Regnr, f.Betalersnavn, f.Betalerspostadresse, f.SumNetto, f.SumMva, f.SumTotal, f.SumOre, f.SumArbeid, f.SumDeler})
        Assert.Matches("^\d\d:\d\d$", f.Utskriftsklokkeslett)
        ' The arrival is built from the journal's 15/03/1999 and 08:30:45 with the seconds
        ' dropped.
        Assert.Equal({"Ref 9", "45000", New Date(1999, 3, 15, 8, 30, 0).ToString}, {f.Referanse, f.Km, f.Inndato})
        ' The stored part type DLD shows as BDD, and a TFF footer line is appended after the
        ' order's three lines.
        Assert.Equal({"TXT", "BDD", "BLB", "TFF"}, f.Linjer.Select(Function(l) l.Type))
        ' Fakturalinjer holds only the order's lines, typed T, D and A. The text line has no part
        ' number and no total.
        Assert.Equal({"T  Service 30000 km ", "D OF1 Oljefilter 2.301,00", "A  Arbeid 1.350,00"},
                     f.Fakturalinjer.Select(Function(l) l.Linjetype & " " & l.Delenr & " " & l.Tekst & " " & l.Totalpris))
        Assert.Equal({"2,00", "1.150,50"}, {f.Delelinjer(0).Antall, f.Delelinjer(0).Pris})
        Assert.Equal({"1,50", "Arbeid"}, {f.Arbeidslinjer(0).Antall, f.Arbeidslinjer(0).Tekst})
        Assert.Single(f.Footerlinjer)
        ' An order without lines is not invoiced ("99"), and no invoice is read.
        Dim tom = VerkstedRutiner.GenererFaktura(VerkstedRutiner.HentFakturaInfo("9202902", s), s)
        ' The order's invoice number stays 0.
        Assert.Equal({"99", "0"}, {tom.CmdRetur, Scalar(s, "select fakturanr from ixnera.ordre where ordrenr = 9202902").ToString})
        Assert.Empty(tom.Linjer)
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_G6_GenerateInvoiceForAnOrderWithoutVehicle()
        Dim s = Prepare(Connect(), 920030)
        Ordre(s, 9203000, 920030, "", "")
        Linjer(s, 9203000)
        Dagbok(s, 9203001, 9203000, 920030)
        Dim f = VerkstedRutiner.GenererFaktura(VerkstedRutiner.HentFakturaInfo("9203000", s), s)
        Assert.Equal({"00", "4.564,00"}, {f.CmdRetur, f.SumTotal})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_G7_InvoiceAndCopyShowTheSameTotalsWhenVatIsMoved()
        Dim s = Prepare(Connect(), 920031)
        Ordre(s, 9203100, 920031, "", "")
        Linjer(s, 9203100)
        Ordre(s, 9203101, 920031, "", "intern = 'I'")
        Linjer(s, 9203101)
        Exec(s, "insert into ixnera.mvaflytting values (9203101, 9203100, 1225.5)")
        Dagbok(s, 9203102, 9203100, 920031)
        Dagbok(s, 9203103, 9203101, 920031)
        Dim til = VerkstedRutiner.GenererFaktura(VerkstedRutiner.HentFakturaInfo("9203100", s), s)
        Dim fra = VerkstedRutiner.GenererFaktura(VerkstedRutiner.HentFakturaInfo("9203101", s), s)
        ' The receiving order gets code H and the number of the order the VAT came from. The
        ' internal order gets F and the receiving order's number.
        Assert.Equal({"H", "9203101", "1.225,50", "F", "9203100"}, {til.KodeOverfortMva, til.OrdrenrMva, til.OverfortMvaBelop, fra.KodeOverfortMva, fra.OrdrenrMva})
        ' Both formatted as currency under the process's culture, ordinary spaces turned into dots.
        Assert.Equal({912.75 + 1225.5, 4564 + 1225.5, 912.75 - 1225.5, 4564 - 1225.5}.Select(Function(x) FormatCurrency(x).Replace(" ", ".")),
                     {til.SumMva, til.SumTotal, fra.SumMva, fra.SumTotal})
        Dim kopi = VerkstedRutiner.HentFakturaKopi("9203100", s)
        ' The copy repeats the moved-VAT totals of the invoice, 2138.25 VAT and 5789.50 total.
        Assert.Equal({til.SumMva, til.SumTotal}, {kopi.SumMva, kopi.SumTotal})
        s.Close()
    End Sub

    <Fact>
    Public Sub IN_J29_J30_J31_InvoiceCopyTestInvoiceAndEhf()
        Dim s = Prepare(Connect(), 920032)
        ' This order is already invoiced, with invoice number, invoice date and a due date stored
        ' in ISO form.
        Ordre(s, 9203200, 920032, "IN12347", "status = 'F', fakturanr = 9203201, fakturadato = 19990316, forfallsdato = '1999-03-30'")
        Linjer(s, 9203200)
        Dagbok(s, 9203202, 9203200, 920032)
        Ordre(s, 9203203, 920032, "IN12347", "")
        Linjer(s, 9203203)
        Dagbok(s, 9203204, 9203203, 920032)
        ' EHF processing and the EHF document of the invoiced order; the code reads nothing back.
        VerkstedRutiner.StartEhfBehandling("9203200", s)
        VerkstedRutiner.LagEhfFaktura("9203200", s)
        ' The overriding payer is set after invoicing and still shows on the copy.
        VerkstedRutiner.OverstyrBetalerOrdre2("9203200", "Firma AS", "Gate 1", "", "0150", "OSLO", "NO", "", s)
        Dim k = VerkstedRutiner.HentFakturaKopi("9203200", s)
        ' Both stored dates come back as dd/MM/yyyy. Reference "Ref 9" comes from the journal.
        Assert.Equal({"00", "9203201", "92032010", "16/03/1999", "30/03/1999", "Firma AS", "4.564,00", "Ref 9"},
                     {k.CmdRetur, k.Fakturanr, k.KID, k.Fakturadato, k.Forfallsdato, k.Betalersnavn, k.SumTotal, k.Referanse})
        Assert.Equal({"TXT", "BDD", "BLB", "TFF"}, k.Linjer.Select(Function(l) l.Type))
        Assert.Null(k.Bil)
        ' A test invoice of an open order masks the number and dates; a copy of it ("06") is refused.
        Dim t = VerkstedRutiner.HentFakturaKopi("9203203", s, True)
        ' The third argument asks for a test invoice. The number and dates are masked as "**",
        ' while the totals and all four lines are computed.
        Assert.Equal({"00", "**", "**", "**", "4.564,00"}, {t.CmdRetur, t.Fakturanr, t.Fakturadato, t.Forfallsdato, t.SumTotal})
        Assert.Equal(4, t.Linjer.Count)
        Dim ingen = VerkstedRutiner.HentFakturaKopi("9203203", s)
        ' Without that argument, an order not yet invoiced gives "52" and no lines.
        Assert.Equal("52", ingen.CmdRetur)
        Assert.Empty(ingen.Linjer)
        ' In the same session the overriding payer's invoice prints again, as does the customer's.
        Assert.Equal("Firma AS", VerkstedRutiner.HentFakturaKopi("9203200", s).Betalersnavn)
        ' The customer's own name is used for the order without an overriding payer.
        Assert.Equal("Faktura Kunde 920032", VerkstedRutiner.HentFakturaKopi("9203203", s, True).Betalersnavn)
        s.Close()
    End Sub
End Class
