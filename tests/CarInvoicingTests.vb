Imports RentaTec.Iseries
Imports RentaTec.CyvetraInfo
Imports RentaTec.Fakturering
Imports RentaTec.Fakturering.BilFakturering

''' <summary>
''' Car-sales orders and invoices: orders made through dbp209CL and dbp212CL, invoiced
''' through dbp214cl, then read back by the order and invoice readers.
''' </summary>
Public Class CarInvoicingTests
    ''' <summary>
    ''' Customer number that every order from Ordre carries; it must equal the rktofr literal that
    ''' Start deletes and inserts in D.RESK, or FakturaStatus and HentOrdreStatus would find no
    ''' payer name.
    ''' </summary>
    Friend Const Kunde As String = "919001"

    ' Signs on, makes the program's own BILFAKTINF and BFAKTYPER with its own code, and sets up the
    ' customer and seller the orders use.
    Friend Shared Function Start() As Server
        Dim server = Connect()
        ' The info table is made and passed through both upgrade calls, in this order, before
        ' BFAKTYPER is made and before any order is saved; IN_J7 later reads bffnr, bfbetmet,
        ' bfavdtxt and bffakdat from it.
        SystemInfo.LagBilfaktEkstraTabell(server)
        SystemInfo.OppgraderBilfaktEkstraTabell(server)
        SystemInfo.OppgraderBilfaktEkstraTabell2(server)
        SystemInfo.LagBfaktyperTabell(server)
        ' Deleting before inserting leaves exactly one customer row with this number however often
        ' Start runs; the number matches Kunde.
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr = 919001")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (919001, 'Kari Kjøper')")
        ' Code type AA with key 919 is the Selgernr that Ordre sets, and IN_J7 expects its text
        ' back as the order's Selgernavn.
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'AA' and xkeyfb = '919'")
        Exec(server, "insert into qs36f.""D.BKOD"" (xtypfb, xkeyfb, xtxtfb) values ('AA', '919', 'Siri Selger')")
        Return server
    End Function

    ' Removes the orders and invoices of a regnr, with their lines and info rows.
    Friend Shared Sub Rydd(server As Server, regnr As String)
        ' Info rows go first because both subqueries find the order numbers through the heads;
        ' once the heads are gone, nothing could match them. ponrfb is cast to text because bfonr
        ' holds the order number as text, and the union covers both open (BHEAD) and invoiced
        ' (BHHD) orders.
        Exec(server, "delete from lvsqldta.bilfaktinf where bfonr in (select ponrfb::text from qs36f.""D.BHEAD"" where pregfb = ? " &
                     "union select ponrfb::text from qs36f.""D.BHHD"" where pregfb = ?)", regnr, regnr)
        ' Lines are removed before their heads for the same reason: BDET lines are found through
        ' BHEAD and BHDT lines through BHHD.
        Exec(server, "delete from qs36f.""D.BDET"" where qonrfb in (select ponrfb from qs36f.""D.BHEAD"" where pregfb = ?)", regnr)
        Exec(server, "delete from qs36f.""D.BHDT"" where qonrfb in (select ponrfb from qs36f.""D.BHHD"" where pregfb = ?)", regnr)
        Exec(server, "delete from qs36f.""D.BHEAD"" where pregfb = ?", regnr)
        Exec(server, "delete from qs36f.""D.BHHD"" where pregfb = ?", regnr)
    End Sub

    ' An order saved through Lagre, with a car price line (VAT) and a registration-fee line (no VAT,
    ' no quantity) added through LeggTilBelop.
    Friend Shared Function Ordre(server As Server, regnr As String, Optional kategori As String = "NB", Optional bilpris As String = "200000,00",
                                 Optional ordretype As String = "F", Optional antall As String = "1,00") As BilOrdre
        ' An empty Bilsalgsordrenr makes Lagre create a new order and fill in its number, which
        ' IN_J7 shows rising by one per order. Amounts are strings with a comma decimal.
        Dim o As New BilOrdre With {.Bilsalgsordrenr = "", .Kundenr = Kunde, .Ordredato = "15.03.2024", .Registreringsnr = regnr,
            .Selgernr = "919", .Ordretype = ordretype, .Ordrekategori = kategori, .Salgskanal = "10", .Momskode = "1",
            .Betalingsmetode = "K", .Salgsted = "01", .Innbytteregnr = "", .Bilpris = bilpris, .Engangsavgift = "5000,00",
            .Innbyttepris = "", .Innbyttetakst = "", .Betalingskode = "K", .Avdelingstekst = "Bilsalg Oslo", .Fakturadato = New Date(2024, 3, 15)}
        ' Lagre must succeed before lines are added, because LeggTilBelop needs an existing order
        ' number; an unknown one gives Ikke_funnet_51 (IN_J11).
        Assert.Equal(BilOrdre.BilOrdreDanningReturMelding.OK_00, o.Lagre(server))
        ' The car line has VAT code 1; the fee line has VAT code 0 and no quantity. For a price of
        ' 200000,00 this gives a net of 205000,00, VAT of 50000,00 on the car alone, and a total
        ' of 255000,00, as IN_J15 reads back.
        Linje(server, o, antall, bilpris, "1", "Bil", "BP")
        Linje(server, o, "", "5000,00", "0", "Engangsavgift", "EA")
        Return o
    End Function

    ''' <summary>
    ''' Returns the line object so that callers can read what LeggTilBelop filled in on it, such as
    ''' Datalinjenr 4 and Sekvensnr 3 for the third line in IN_J11.
    ''' </summary>
    Friend Shared Function Linje(server As Server, o As BilOrdre, antall As String, belop As String, mva As String, tekst As String,
                                 kode As String, Optional rabatt As String = "") As BilOrdre.Belopslinje
        Dim l As New BilOrdre.Belopslinje With {.Antall = antall, .Belop = belop, .Rabatt = rabatt, .Salgskanal = "10", .MvaKode = mva,
            .Tekst = tekst, .Belopkode = kode}
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.OK_00, o.LeggTilBelop(l, server))
        Return l
    End Function

    ' Invoices the order through Fakturer on the date given and returns the invoice number it got.
    Friend Shared Function Fakturer(server As Server, o As BilOrdre, dato As String) As String
        ' Returnstatus "00" is required; the invoice number is then read as text from the invoiced
        ' head table D.BHHD by order number.
        Assert.Equal("00", o.Fakturer(New BilOrdre.FaktureringsStatus With {.Fakturadato = dato}, server).Returstatus)
        Return CStr(Scalar(server, "select pfnrfb::text from qs36f.""D.BHHD"" where ponrfb = ?", o.Bilsalgsordrenr))
    End Function

    ''' <summary>
    ''' An order holding only its number, used to read existing orders or to probe unknown numbers
    ''' such as 9999999.
    ''' </summary>
    Private Shared Function Ny(ordrenr As String) As BilOrdre
        Return New BilOrdre With {.Bilsalgsordrenr = ordrenr}
    End Function

    <Fact>
    Public Sub IN_J1_ReRegistrationFeeByClassWeightAndYear()
        Dim server = Connect()
        ' The table is created only when it is missing, and only the INJ1 class rows are replaced.
        If Not SystemInfo.SjekkTabellFinnes(server, "OMREGAVG") Then SystemInfo.LagOmregAvgTabell(server)
        Exec(server, "delete from lvsqldta.omregavg where omrklasse = 'INJ1'")
        ' Two weight bands share the edge 1500. Weight 1500 gives 3000, so the edge belongs to the
        ' lower band; 1501 gives 4500. Year 2014 lies outside the year columns of both rows, so no
        ' row matches and the price is 0.
        Exec(server, "insert into lvsqldta.omregavg values ('INJ1', 0, 1500, 2030, 2015, 3000), ('INJ1', 1500, 2500, 2030, 2015, 4500)")
        Assert.Equal(3000, BilFakturering.HentOmregpris("INJ1", 1500, 2030, server))
        Assert.Equal(4500, BilFakturering.HentOmregpris("INJ1", 1501, 2015, server))
        Assert.Equal(0, BilFakturering.HentOmregpris("INJ1", 1200, 2014, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J2_TradeInStockRowReadAndWrittenBack()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BLAG"" where lregfb = 'INJ2A1'")
        ' Sequence 1 has a stock date and amounts, and sequence 2 has a zero date. The later
        ' asserts rely on exactly these two rows.
        Exec(server, "insert into qs36f.""D.BLAG"" (lregfb, lseqfb, lidtfb, linpfb, lb02fb, lfprfb, lkkdfb, laslfb) " &
                     "values ('INJ2A1', 1, 20240307, 90000, 95000, 120000, 'K1', '919'), ('INJ2A1', 2, 0, 1, 2, 3, 'K2', '920')")
        Dim info = BilFakturering.HentInnbytteKjoretoyInfo("INJ2A1", "1", server)
        ' Stored amounts come back with a comma and two decimals, and the numeric stock date comes
        ' back as a Date.
        Assert.Equal("90000,00|95000,00|120000,00|K1|919|07.03.2024", String.Join("|", info.Innpris, info.Takstpris, info.Salgspris,
                     info.Klargjoringskode, info.AnsvarligSelgernr, info.Lagerdato.ToString("dd.MM.yyyy")))
        ' A zero stock date is read as Date.MinValue, and a missing sequence gives Nothing rather
        ' than an empty object.
        Assert.Equal(Date.MinValue, BilFakturering.HentInnbytteKjoretoyInfo("INJ2A1", "2", server).Lagerdato)
        Assert.Null(BilFakturering.HentInnbytteKjoretoyInfo("INJ2A1", "3", server))
        ' The appraisal price is written back with the purchase price.
        info.Innpris = "91000,50" : info.Takstpris = "96000,00" : info.AnsvarligSelgernr = "921" : info.Lagerdato = New Date(2024, 4, 2)
        BilFakturering.OppdaterInnbytteKjoretoyInfo(info, server)
        ' Sequence 1 now has the new date, prices and seller, with its sales price untouched,
        ' while sequence 2 is unchanged; this shows the update is keyed on regnr and sequence.
        Assert.Equal("20240402 91000.50 96000.00 921 120000.00|0 1.00 2.00 920 3.00", Scalar(server, "select string_agg(concat_ws(' ', lidtfb, linpfb, lb02fb, laslfb, lfprfb), '|' order by lseqfb) from qs36f.""D.BLAG"" where lregfb = 'INJ2A1'"))
        ' A row without a stock date is written back without one.
        BilFakturering.OppdaterInnbytteKjoretoyInfo(BilFakturering.HentInnbytteKjoretoyInfo("INJ2A1", "2", server), server)
        ' Date.MinValue survives the round trip as a zero date, so it reads back as MinValue
        ' again.
        Assert.Equal(Date.MinValue, BilFakturering.HentInnbytteKjoretoyInfo("INJ2A1", "2", server).Lagerdato)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J3_FetchInvoiceByNumberAndByOrder()
        Dim server = Start()
        Rydd(server, "INJ3A1")
        ' With a price of 199999,60, VAT at 25 % is 49999,90, and net 204999,60 plus VAT gives
        ' 254999,50. This is rounded up by 0,50 to 255000,00, which is what the invoice read by
        ' number reports.
        Dim o = Ordre(server, "INJ3A1", bilpris:="199999,60")
        Dim fnr = Fakturer(server, o, "20.03.2024")
        Dim f = New BilFakturering().HentFakturanr(fnr, server)
        Assert.Equal(String.Join("|", o.Bilsalgsordrenr, fnr, "INJ3A1", Kunde, "F", "NB", "20240320", "199999,60", "5000,00", "204999,60", "49999,90", "0,50", "255000,00", "K", "Bilsalg Oslo"),
                     String.Join("|", f.Ordrenr, f.Fakturanr, f.Regnr, f.Kundenr, f.Ordretype, f.Ordrekategori, f.Fakturadato, f.Bilpris, f.Engangsavgift, f.Netto, f.MvaBelop, f.Oreavrunding, f.Totalbelop, f.BetalingKode, f.AvdelingTxt))
        Dim h = New BilFakturering().HentFaktura(o.Bilsalgsordrenr, server)
        ' Read by order number, the same invoice shows the unrounded 254999,50, the payment code,
        ' and sum-line sequence 2.
        Assert.Equal(String.Join("|", fnr, "254999,50", "", "K", "2"), String.Join("|", h.Fakturanr, h.Totalbelop, h.FakturertKode, h.BetalingKode, h.SumlinjeSekvens))
        ' A type that does not match the invoice, and an unknown order, both return an object
        ' whose Ordrenr is Nothing, not Nothing itself.
        Assert.Null(New BilFakturering().HentFakturanr(fnr, server, "C").Ordrenr)
        Assert.Null(New BilFakturering().HentFaktura("9999999", server).Ordrenr)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J4_NewestTradeInCreditNoteForRegnr()
        Dim server = Start()
        Rydd(server, "INJ4A1")
        ' Two trade-in credit orders with quantity -1 on different dates, then an ordinary invoice
        ' later. The newest credit note must win over both the older note and the later F invoice.
        Fakturer(server, Ordre(server, "INJ4A1", ordretype:="C", antall:="-1,00"), "10.03.2024")
        Dim nyeste = Fakturer(server, Ordre(server, "INJ4A1", ordretype:="C", antall:="-1,00"), "20.03.2024")
        Fakturer(server, Ordre(server, "INJ4A1"), "25.03.2024")
        Dim nota = BilFakturering.FinnSistInnbytteNota("INJ4A1", server)
        ' SumBelop is -200000,00 plus 25 % VAT (-250000,00), plus the fee line, which stays
        ' +5000,00 because its quantity is empty, giving -245000,00.
        Assert.Equal(nyeste & "|C|20240320|-245000,00", String.Join("|", nota.Fakturanr, nota.Fakturatype, nota.Fakturadato, nota.SumBelop))
        ' An unknown regnr gives an object with an empty Ordrenr rather than Nothing.
        Assert.Null(BilFakturering.FinnSistInnbytteNota("INJ4X9", server).Ordrenr)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J5_OrderLinesThenInvoicedLines()
        Dim server = Start()
        Rydd(server, "INJ5A1")
        Dim o = Ordre(server, "INJ5A1")
        ' 2 × 1500,00 with a 10 % discount gives a line total of 2700,00.
        Linje(server, o, "2,00", "1500,00", "1", "Vinterhjul", "TI", "10,00")
        o.LeggTilTekstLinje(New BilOrdre.Belopslinje With {.Tekst = "  Levering uke 12", .VisKunTilbud = True}, server)
        Dim vis = Function(l As BilOrdre.Belopslinje) String.Join(" ", l.Linjetype, l.Belopkode, l.Antall, l.Rabatt, l.BelopTotal, l.Tekst, l.VisKunTilbud)
        ' B marks amount lines and T text lines. The fee line has no quantity, the text line shows
        ' quantity 0,00, and the leading spaces of the text are kept.
        Assert.Equal({"B BP 1,00  200000,00 Bil False", "B EA   5000,00 Engangsavgift False", "B TI 2,00 10,00 2700,00 Vinterhjul False", "T  0,00   " & "  Levering uke 12 True"},
                     o.HentBelopslinjer(server).Select(vis))
        Dim faktura As New BilFaktura With {.Ordrenr = o.Bilsalgsordrenr}
        ' Before invoicing, a BilFaktura holding only the order number reads the same four lines,
        ' with an empty code on the text line.
        Assert.Equal({"BP", "EA", "TI", ""}, faktura.HentBelopslinjer(server).Select(Function(l) l.Belopkode))
        Dim bilpris = "", avgift = ""
        ' Both values come back through the ByRef arguments.
        o.HentBilPrisOgEngangsavgift(bilpris, avgift, server)
        Assert.Equal("200000,00 5000,00", bilpris & " " & avgift)
        Fakturer(server, o, "20.03.2024")
        ' After invoicing, Linjer drops the text line, and the fee line's empty quantity becomes
        ' 0,00.
        Assert.Equal({"Bil 1,00 200000,00 BP", "Engangsavgift 0,00 5000,00 EA", "Vinterhjul 2,00 2700,00 TI"},
                     faktura.Linjer(server).Select(Function(l) String.Join(" ", l.Tekst, l.Antall, l.Total, l.Belopkode)))
        ' Sorted by the numeric line number, because the invoiced lines are numbered 1, 3 and 4;
        ' the discount travels with the third line.
        Assert.Equal({"1  200000,00", "3  5000,00", "4 10,00 2700,00"},
                     faktura.HentFakturerteBelopslinjer(server).OrderBy(Function(l) CInt(l.Datalinjenr)).Select(Function(l) String.Join(" ", l.Datalinjenr, l.Rabatt, l.BelopTotal)))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J6_AutoCreditInvoiceThroughCreditOrder()
        Dim server = Start()
        Rydd(server, "INJ6A1")
        Dim o = Ordre(server, "INJ6A1")
        Linje(server, o, "2,00", "1500,00", "1", "Vinterhjul", "TI", "10,00")
        ' The internal code is set before invoicing, and the credit note created from the invoice
        ' carries it too.
        o.SettInternkode("I", server)
        Dim fnr = Fakturer(server, o, "20.03.2024")
        Dim res = New BilFakturering().HentFakturanr(fnr, server).AutoKrediter(server)
        Assert.Equal("KreditnotaLaget", res.Status)
        Dim kreditnota = res.Ordre
        Assert.NotEqual(o.Bilsalgsordrenr, kreditnota.Bilsalgsordrenr)
        Assert.Equal("F INJ6A1 919001", String.Join(" ", kreditnota.Ordretype, kreditnota.Registreringsnr, kreditnota.Kundenr))
        Assert.True(kreditnota.SjekkErIntern(server))
        ' Every quantity and total is negated; the rows are sorted ordinally because their order
        ' is not part of the check.
        Assert.Equal({"-1,00 -200000,00", "-1,00 -5000,00", "-2,00 -2700,00"},
                     kreditnota.HentBelopslinjer(server).Select(Function(l) l.Antall & " " & l.BelopTotal).OrderBy(Function(x) x, StringComparer.Ordinal))
        ' Net -207700,00, with VAT 25 % of -202700,00 (car and tyres, not the fee line) giving
        ' -50675,00, so the total is -258375,00.
        Assert.Equal("-258375,00", kreditnota.HentSumLinje(server).Total)
        server.Close()
    End Sub

    ' A credit started from an invoice read by order number gets the order type its category
    ' gives (C for a trade-in) and the invoice's internal code.
    <Fact>
    Public Sub IN_G1_AutoCreditFromOrderLookupKeepsTypeAndInternalCode()
        Dim server = Start()
        Rydd(server, "INJ6B1")
        Dim o = Ordre(server, "INJ6B1", kategori:="IB")
        o.SettInternkode("I", server)
        Fakturer(server, o, "20.03.2024")
        ' Same credit path as IN_J6, but starting from the invoice read by order number instead of
        ' by invoice number.
        Dim res = New BilFakturering().HentFaktura(o.Bilsalgsordrenr, server).AutoKrediter(server)
        Assert.Equal("KreditnotaLaget", res.Status)
        Assert.Equal("C IB", CStr(Scalar(server, "select ptypfb || ' ' || pftpfb from qs36f.""D.BHEAD"" where ponrfb = ?", res.Ordre.Bilsalgsordrenr)))
        Assert.True(res.Ordre.SjekkErIntern(server))
        server.Close()
    End Sub

    ' A credit order that dbp209CL refuses comes back with the reason, not an exception.
    <Fact>
    Public Sub IN_G2_RefusedCreditOrderReportsItsReason()
        Dim server = Start()
        ' An order that was never invoiced, carrying a customer number dbp209CL refuses.
        Dim faktura As New BilFaktura With {.Ordrenr = "0", .Kundenr = "X1", .Regnr = "INJ6C1", .Ordrekategori = "NB"}
        Dim res = faktura.AutoKrediter(server)
        ' The status is the fixed prefix followed by the refusal text, and the credit order is
        ' left without a number.
        Assert.Equal("Kunne ikke opprette kreditnota: Feil i kundenr.", res.Status)
        Assert.Equal("", res.Ordre.Bilsalgsordrenr)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J7_CreateAndChangeOrderHead()
        Dim server = Start()
        Rydd(server, "INJ7A1")
        Rydd(server, "INJ7B1")
        Dim a = Ordre(server, "INJ7A1")
        Dim b = Ordre(server, "INJ7B1", kategori:="BB")
        ' Holds only if nothing else creates an order between the two Lagre calls.
        Assert.Equal(CInt(a.Bilsalgsordrenr) + 1, CInt(b.Bilsalgsordrenr))
        Assert.Equal("Siri Selger|200000,00|5000,00|15.03.2024|BB", String.Join("|", a.Selgernavn, a.Bilpris, a.Engangsavgift, a.Ordredato, b.Ordrekategori))
        ' After Lagre, the info row has no invoice number yet, the payment method and department
        ' text from the order, and the invoice date in ISO form.
        Assert.Equal("|K|Bilsalg Oslo|2024-03-15", Scalar(server, "select concat_ws('|', bffnr, bfbetmet, bfavdtxt, bffakdat) from lvsqldta.bilfaktinf where bfonr = ?", a.Bilsalgsordrenr))
        ' The thousands separator in 210.000,00 is accepted; Oppdater stores 210000,00 and writes
        ' the new value back to the object.
        a.Bilpris = "210.000,00" : a.Betalingskode = "F" : a.Fakturadato = New Date(2024, 4, 1)
        Assert.Equal(BilOrdre.BilOrdreDanningReturMelding.OK_00, a.Oppdater(server))
        Assert.Equal("210000,00|919001", a.Bilpris & "|" & a.Kundenr)
        ' The head stores the price with a dot decimal, and the info row takes the new payment
        ' code and invoice date.
        Assert.Equal("210000.00|F|2024-04-01", Scalar(server, "select concat_ws('|', pb01fb, bfbetmet, bffakdat) from qs36f.""D.BHEAD"" join lvsqldta.bilfaktinf on bfonr = ponrfb::text where ponrfb = ?", a.Bilsalgsordrenr))
        ' Refusals map to their codes, and a refused new order writes no info row.
        Dim feil As New BilOrdre With {.Bilsalgsordrenr = "", .Kundenr = Kunde, .Ordredato = "15.03.2024", .Registreringsnr = "INJ7C1", .Ordretype = "X"}
        Assert.Equal(BilOrdre.BilOrdreDanningReturMelding.Feil_i_ordretype_66, feil.Lagre(server))
        a.Ordredato = "2024-04-01"
        ' On Oppdater, an order date in ISO form is refused with code 63, not converted.
        Assert.Equal(BilOrdre.BilOrdreDanningReturMelding.Feil_i_ordredato_63, a.Oppdater(server))
        Assert.Equal(BilOrdre.BilOrdreDanningReturMelding.Ikke_funnet_51, Ny("9999999").Oppdater(server))
        ' Clears any info row under this number, so later runs start without one.
        Exec(server, "delete from lvsqldta.bilfaktinf where bfonr = '9999999'")
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J8_LoadOrderHead()
        Dim server = Start()
        Rydd(server, "INJ8A1")
        Dim o = Ordre(server, "INJ8A1")
        Dim h = Ny(o.Bilsalgsordrenr)
        ' Hent fills every head field from the order number alone, including the seller's name
        ' from BKOD and the invoice date from the info row.
        Assert.Equal(BilOrdre.BilOrdreHentReturMelding.OK_00, h.Hent(server))
        Assert.Equal("INJ8A1|919001|Siri Selger|F|NB|200000,00|5000,00|Bilsalg Oslo|K|15.03.2024",
                     String.Join("|", h.Registreringsnr, h.Kundenr, h.Selgernavn, h.Ordretype, h.Ordrekategori, h.Bilpris, h.Engangsavgift,
                                 h.Avdelingstekst, h.Betalingskode, h.Fakturadato.ToString("dd.MM.yyyy")))
        Assert.Equal(BilOrdre.BilOrdreHentReturMelding.Ikke_funnet_51, Ny("9999999").Hent(server))
        ' An empty number is refused with its own code before any lookup, unlike an unknown
        ' number.
        Assert.Equal(BilOrdre.BilOrdreHentReturMelding.Ordrenr_ikke_angitt_01, Ny("").Hent(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J9_CancelAndDeleteOrder()
        Dim server = Start()
        Rydd(server, "INJ9A1")
        Rydd(server, "INJ9B1")
        Dim a = Ordre(server, "INJ9A1")
        Dim b = Ordre(server, "INJ9B1")
        Dim k = Ny(a.Bilsalgsordrenr)
        k.Hent(server)
        ' Cancelling keeps the head with its price in BHEAD but removes the order's info row, so
        ' the count is 0.
        k.KansellerOrdre(server)
        Assert.Equal("INJ9A1 200000.00 0", Scalar(server, "select concat_ws(' ', trim(pregfb), pb01fb, (select count(*) from lvsqldta.bilfaktinf where bfonr = ?)) from qs36f.""D.BHEAD"" where ponrfb = ?", a.Bilsalgsordrenr, a.Bilsalgsordrenr))
        ' A finished order is refused, and its info row stays.
        Exec(server, "update qs36f.""D.BHEAD"" set pstsfb = 'S' where ponrfb = ?", b.Bilsalgsordrenr)
        Dim f = Ny(b.Bilsalgsordrenr)
        f.Hent(server)
        ' The refusal is thrown as a plain Exception whose message carries the code.
        Assert.Equal("Feilkode 53 oppstod. Ordren ble ikke kansellert.", Assert.Throws(Of Exception)(Sub() f.KansellerOrdre(server)).Message)
        Assert.Equal(1L, Scalar(server, "select count(*) from lvsqldta.bilfaktinf where bfonr = ?", b.Bilsalgsordrenr))
        ' An order number with leading zeros still removes the order's info row.
        Ny(b.Bilsalgsordrenr.PadLeft(7, "0"c)).SlettOrdre(server)
        Assert.Equal(0L, Scalar(server, "select (select count(*) from qs36f.""D.BHEAD"" where ponrfb = ?) + (select count(*) from qs36f.""D.BDET"" where qonrfb = ?) + (select count(*) from lvsqldta.bilfaktinf where bfonr = ?)",
                                b.Bilsalgsordrenr, b.Bilsalgsordrenr, b.Bilsalgsordrenr))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J10_OrderExistsAndItsInvoiceNumber()
        Dim server = Start()
        Rydd(server, "INJ10A1")
        Rydd(server, "INJ10B1")
        Dim apen = Ordre(server, "INJ10A1")
        Dim fakturert = Ordre(server, "INJ10B1")
        Dim fnr = Fakturer(server, fakturert, "20.03.2024")
        ' FinnesOrdre is true only while the order is open; once invoiced, only FinnFakturenr
        ' finds it, and it gives an empty string for the open order.
        Assert.True(BilOrdre.FinnesOrdre(apen.Bilsalgsordrenr, server))
        Assert.False(BilOrdre.FinnesOrdre(fakturert.Bilsalgsordrenr, server))
        Assert.Equal(fnr, BilOrdre.FinnFakturenr(fakturert.Bilsalgsordrenr, server))
        Assert.Equal("", BilOrdre.FinnFakturenr(apen.Bilsalgsordrenr, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J11_AmountLineAddChangeDelete()
        Dim server = Start()
        Rydd(server, "INJ11A1")
        Dim o = Ordre(server, "INJ11A1")
        Dim l = Linje(server, o, "2,00", "1500,00", "1", "Vinterhjul", "TI", "10,00")
        Assert.Equal("4|3|2,00|10,00|1500,00|Vinterhjul|TI", String.Join("|", l.Datalinjenr, l.Sekvensnr, l.Antall, l.Rabatt, l.Belop, l.Tekst, l.Belopkode))
        l.Antall = "4,00" : l.Rabatt = ""
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.OK_00, o.EndreBelop(l, server))
        ' An empty discount is turned into 0,00, and the stored line sum is 4 × 1500,00 = 6000.00,
        ' read with data line number 4 as qseqfb.
        Assert.Equal("4,00 0,00 6000.00", l.Antall & " " & l.Rabatt & " " & CStr(Scalar(server, "select qlsmfb::text from qs36f.""D.BDET"" where qonrfb = ? and qseqfb = 4", o.Bilsalgsordrenr)))
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.OK_00, o.SletteBelop(l, server))
        Assert.Equal({"BP", "EA"}, o.HentBelopslinjer(server).Select(Function(x) x.Belopkode))
        ' A second delete of the same line reports it as already deleted instead of failing.
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.Tidligere_slettet_56, o.SletteBelop(l, server))
        ' A quantity that is not a number is refused with code 61; an unknown order gives 51.
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.Feil_i_antall_61, o.LeggTilBelop(New BilOrdre.Belopslinje With {.Antall = "to", .Belop = "1,00"}, server))
        Assert.Equal(BilOrdre.BelopslinjeReturMelding.Ikke_funnet_51, Ny("9999999").LeggTilBelop(New BilOrdre.Belopslinje With {.Antall = "1,00", .Belop = "1,00"}, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J12_TextLineAddChangeDelete()
        Dim server = Start()
        Rydd(server, "INJ12A1")
        Dim o = Ordre(server, "INJ12A1")
        Dim t As New BilOrdre.Belopslinje With {.Tekst = "Levering uke 12", .VisKunTilbud = True}
        ' Text-line methods return the code as a string, not as an enum.
        Assert.Equal("00", o.LeggTilTekstLinje(t, server))
        Assert.True(o.HentBelopslinjer(server).Last.VisKunTilbud)
        ' The same object is changed and sent back, so whatever LeggTilTekstLinje filled in on it
        ' identifies the line for EndreTekstlinje.
        t.Tekst = "Levering uke 13" : t.VisKunTilbud = False
        Assert.Equal("00", o.EndreTekstlinje(t, server))
        Dim tl As New BilOrdre.TekstLinje With {.Tekst = "Vinterdekk medfolger"}
        Assert.Equal("00", o.LeggTilTekst(tl, server))
        tl.Tekst = "Sommerdekk medfolger"
        Assert.Equal("00", o.EndreTekst(tl, server))
        Assert.Equal({"4 Levering uke 13 False", "5 Sommerdekk medfolger False"},
                     o.HentBelopslinjer(server).Where(Function(x) x.Linjetype = "T").Select(Function(x) x.Datalinjenr & " " & x.Tekst & " " & x.VisKunTilbud))
        Assert.Equal("00", o.SlettTekst(tl, server))
        ' Deleting the same text again gives 51, and only the first text line remains.
        Assert.Equal("51", o.SlettTekst(tl, server))
        Assert.Equal(1, o.HentBelopslinjer(server).Where(Function(x) x.Linjetype = "T").Count)
        Assert.Equal("51", Ny("9999999").LeggTilTekst(New BilOrdre.TekstLinje With {.Tekst = "x"}, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J13_OrderSumLine()
        Dim server = Start()
        Rydd(server, "INJ13A1")
        Dim o = Ordre(server, "INJ13A1")
        Linje(server, o, "1,00", "1234,56", "1", "Matter", "TI")
        Dim s = o.HentSumLinje(server)
        ' Net is 200000,00 + 5000,00 + 1234,56 = 206234,56. VAT is charged on 201234,56 (the fee
        ' line excluded): 25 % gives 50308,64, so the total is 256543,20, rounded by -0,20.
        Assert.Equal("2|206234,56|201234,56|50308,64|256543,20|-0,20", String.Join("|", s.Sekvensnr, s.Netto, s.Faktisk_Mvagrunnlag, s.Mvabelop, s.Total, s.Oresavrunding))
        ' With no order number, the sum line comes back with Netto "0" instead of an error.
        Assert.Equal("0", Ny("").HentSumLinje(server).Netto)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J14_StoreInvoiceNumberOnOrder()
        Dim server = Start()
        Rydd(server, "INJ14A1")
        Dim o = Ordre(server, "INJ14A1")
        o.LagreFakturanrPaaOrdre("123456", server)
        ' Only bffnr is written; the payment method saved by Lagre stays as it was.
        Assert.Equal("123456|K", Scalar(server, "select concat_ws('|', bffnr, bfbetmet) from lvsqldta.bilfaktinf where bfonr = ?", o.Bilsalgsordrenr))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J15_J19_InvoicingStatusThenInvoiceAndEhf()
        Dim server = Start()
        Rydd(server, "INJ15A1")
        Dim o = Ordre(server, "INJ15A1")
        Dim st = o.FakturaStatus(server)
        ' Before invoicing, the status gives code 00, the total incl. VAT, the payer's name from
        ' D.RESK, and an empty invoice number.
        Assert.Equal("00|255000,00|15.03.2024|F|INJ15A1|919001|Kari Kjøper|", String.Join("|", st.Returstatus, st.Belop, st.Ordredato, st.Ordretype, st.Regnr, st.BetalersKundenr, st.BetalersNavn, st.Fakturanr))
        st.Fakturadato = "20.03.2024"
        ' The status object returned by FakturaStatus is passed back in, with only the invoice
        ' date set.
        Dim r = o.Fakturer(st, server)
        ' The invoice number comes with the status.
        Dim fnr = CStr(Scalar(server, "select pfnrfb::text from qs36f.""D.BHHD"" where ponrfb = ?", o.Bilsalgsordrenr))
        Assert.Equal("00|" & fnr & "|20.03.2024|255000,00", String.Join("|", r.Returstatus, r.Fakturanr, r.Fakturadato, r.Belop))
        ' EHF processing of the invoice; the code reads nothing back.
        o.StartEhfBehandlingBilfaktura(o.Bilsalgsordrenr, fnr, "F", server)
        ' A second invoicing of the same order gives 54, and FakturaStatus then reports 54
        ' together with the existing invoice number.
        Assert.Equal("54", o.Fakturer(st, server).Returstatus)
        Assert.Equal("54 " & fnr, o.FakturaStatus(server).Returstatus & " " & o.FakturaStatus(server).Fakturanr)
        Assert.Equal("51", Ny("9999999").FakturaStatus(server).Returstatus)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J16_OrderStatusFinishAndReopen()
        Dim server = Start()
        Rydd(server, "INJ16A1")
        Dim o = Ordre(server, "INJ16A1")
        Dim s = o.HentOrdreStatus(server)
        ' An open order has an empty status.
        Assert.Equal("|255000,00|15.03.2024|F|INJ16A1|919001|Kari Kjøper", String.Join("|", s.Ordrestatus, s.Belop, s.Ordredato, s.Ordretype, s.Regnr, s.Kundenr, s.Kundenavn))
        Dim fs = o.FakturaStatus(server)
        ' Sluttmeld sets status S and OpphevSluttmelding clears it again; both take the status
        ' object from FakturaStatus.
        Assert.Equal(BilOrdre.SluttmeldReturMelding.OK_00, o.Sluttmeld(fs, server))
        Assert.Equal("S", o.HentOrdreStatus(server).Ordrestatus)
        Assert.Equal(BilOrdre.SluttmeldReturMelding.OK_00, o.OpphevSluttmelding(fs, server))
        Assert.Equal("", o.HentOrdreStatus(server).Ordrestatus)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J17_SetAndCheckInternalCode()
        Dim server = Start()
        Rydd(server, "INJ17A1")
        Dim o = Ordre(server, "INJ17A1")
        Assert.False(o.SjekkErIntern(server))
        o.SettInternkode("I", server)
        Assert.True(o.SjekkErIntern(server))
        ' An empty code clears the mark.
        o.SettInternkode("", server)
        Assert.False(o.SjekkErIntern(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J18_SetCarCodeOnOrder()
        Dim server = Start()
        Rydd(server, "INJ18A1")
        Dim o = Ordre(server, "INJ18A1")
        o.OppdaterBilkode("DEM", server)
        ' Trimmed because the stored code may carry trailing spaces.
        Assert.Equal("DEM", Scalar(server, "select trim(pbkdfb) from qs36f.""D.BHEAD"" where ponrfb = ?", o.Bilsalgsordrenr))
        server.Close()
    End Sub
End Class
