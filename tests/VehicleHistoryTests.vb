Imports RentaTec.Biladministrasjon

''' <summary>Vehicles part 2: costs, invoices and history.</summary>
Public Class VehicleHistoryTests

    ''' <summary>History lines (BHST) of a regnr: type, yyyymmdd, reference, amount, stock sequence (0 none), payer, record.</summary>
    Private Shared Sub History(server As Iseries.Server, regnr As String, ParamArray rows()() As Object)
        ' The regnr's history is cleared, and seller code 923 is recreated so the seller name can
        ' be joined in. Each row gets VAT code H and seller 923.
        Exec(server, "delete from qs36f.""D.BHST"" where hregfb = ?", regnr)
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'AA' and xkeyfb = '923'")
        Exec(server, "insert into qs36f.""D.BKOD"" values ('AA', '923', 'Ola Selger')")
        For Each r In rows
            Exec(server, "insert into qs36f.""D.BHST"" (hregfb, htkdfb, htdtfb, hrnrfb, hbelfb, hmvafb, hslgfb, hsnlfb, hbtkfb, hrecfb) values (?, ?, ?, ?, ?, 'H', '923', ?, ?, ?)",
                 regnr, r(0), r(1), r(2), r(3), r(4), r(5), r(6))
        Next
    End Sub

    <Fact>
    Public Sub VH_J23_ListInvoicesAndHistoryFiltered()
        Dim server = Connect()
        History(server, "VHJ23A1", {"VI", 20240105, "F1001", 1234.5, 1, 900001, 9230001}, {"VE", 20240210, "F1002", 500, 1, 900002, 9230002},
                {"BC", 20240301, "K1", 99000, 2, 0, 9230003}, {"VI", 20240401, "F1003", 250, 0, 0, 9230004})
        Dim linjer = Car.BilhistorikkVedlikehold("VHJ23A1", server)
        ' 1234.5 shows as "1234,50" and 20240105 as "05.01.2024"; Solgtsekvens stays blank.
        Assert.Equal("VI|05.01.2024|F1001|1234,50|H|923|Ola Selger|1||900001|9230001", String.Join("|", linjer(0).Transaksjonskode, linjer(0).Transaksjonsdato,
            linjer(0).Referansenr, linjer(0).Belop, linjer(0).Mvakode, linjer(0).SelgerNr, linjer(0).Selger_navn, linjer(0).Lagersekvens, linjer(0).Solgtsekvens, linjer(0).BetalerNr, linjer(0).Recordnr))
        ' All four rows are returned, whatever their type or sequence.
        Assert.Equal(4, linjer.Count)
        Assert.Equal(New Date(2024, 2, 10), Car.Bilhistorikk("VHJ23A1", server)(1).Dato)
        ' Row 2 is the BC row: 99000 shows as "99000,00".
        Assert.Equal("99000,00", New Car With {.RegNr = "VHJ23A1"}.ShowHistory(server)(2).Sum)
        Dim f = Function(l As List(Of Bil.FakturaListInfo)) String.Join(" ", l.Select(Function(x) x.Fakturatype & x.Fakturanr))
        ' The blank-sequence row no longer ends the list.
        Assert.Equal("VIF1001 VEF1002", f(Bil.HentBilhistorikkFraSekvens("VHJ23A1", "01", server)))
        ' "01" and "1" pick the same rows: the two VI/VE rows with stock sequence 1.
        Assert.Equal("VIF1001 VEF1002", f(Bil.HentFakturaerFraSekvens("VHJ23A1", "1", server)))
        ' Sequence 2 holds only the BC row, which is not an invoice, so nothing is returned.
        Assert.Equal("", f(Bil.HentFakturaerFraSekvens("VHJ23A1", "2", server)))
        ' The VI/VE rows are taken whatever their sequence, including F1003 with sequence 0.
        Assert.Equal("VIF1001 VEF1002 VIF1003", f(Bil.HentVerkstedfakturaer("VHJ23A1", server)))
        ' Only the VI rows come back, whatever their payer.
        Assert.Equal({"F1001", "F1003"}, Bil.HentInternFakturaer("VHJ23A1", server).Select(Function(x) x.Fakturanr))
        ' From 1 February: VE F1002 (10 Feb) and VI F1003 (1 Apr); BC is not an invoice.
        Assert.Equal("VEF1002 VIF1003", f(Bil.HentFakturaerFraDato("VHJ23A1", New Date(2024, 2, 1), server)))
        ' The history lookup keeps BC, and its date of 1 March counts as on or after the given
        ' date.
        Assert.Equal("BCK1 VIF1003", f(Bil.HentBilhistorikkFraDato("VHJ23A1", New Date(2024, 3, 1), server)))
        Dim v = Bil.HentBilhistorikkFraSekvens("VHJ23A1", "1", server)(0)
        ' Selger joins the seller's number and name, and BetalerKundenr is the payer column.
        Assert.Equal("1234,50|05.01.2024|923 Ola Selger|900001", String.Join("|", v.Belop, v.Dato, v.Selger, v.BetalerKundenr))
        ' An unknown regnr gives an empty list.
        Assert.Empty(Car.BilhistorikkVedlikehold("VHJ23X9", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J24_TotalInternalCost()
        Dim server = Connect()
        History(server, "VHJ24A1", {"VI", 20240105, "A", 1000, 1, 900001, 9240001}, {"VE", 20240110, "B", 500, 1, 924001, 9240002},
                {"VE", 20240115, "C", 300, 1, 900001, 9240003}, {"XK", 20231201, "D", 200, 2, 0, 9240004},
                {"XK", 20240120, "E", 100, 1, 0, 9240005}, {"VI", 20240125, "F", 999, 0, 900001, 9240006})
        RentaTec.CyvetraInfo.SystemInfo.LagInternknrTabell(server)
        FirmaOpplysninger.SlettInternkunde("924001", server)
        ' Deleting first keeps 924001 from being registered twice.
        FirmaOpplysninger.LeggTilInternkunde("924001", server)
        ' XK rows are counted with their sign turned by "-".
        Dim koder As New List(Of Admin.PaaKostSetting) From {New Admin.PaaKostSetting With {.Kode = "XK", .Belopbehandling = "-"}}
        ' A chosen code counts only in the stock period asked for: 1000 + 500 - 100.
        Assert.Equal("1400,00", Bil.HentKostSumRegnr("VHJ24A1", "1", server, koder))
        ' VE C (300) is left out because its payer 900001 is not internal, while VE B's payer is;
        ' VI F has sequence 0.
        Dim kj As New Bil
        kj.Opplysninger.Regnr = "VHJ24A1"
        Assert.Equal("1400,00", kj.HentKostSum("1", server, koder))
        ' Without codes, XK does not count: 1000 + 500.
        Assert.Equal("1500,00", Bil.HentKostSumRegnr("VHJ24A1", "1", server))
        ' A blank sequence gives "0", without decimals.
        Assert.Equal("0", Bil.HentKostSumRegnr("VHJ24A1", "", server))
        ' From a date: internal VE/VI rows and chosen codes, any period: 500 - 100.
        Assert.Equal("400,00", Bil.HentKostSumFraDatoRegnr("VHJ24A1", New Date(2024, 1, 1), server, koder))
        ' Unlike the sequence sum, VI A (1000) drops out here because its payer is not internal;
        ' XK D, from December 2023, is before the date.
        Assert.Equal("400,00", kj.HentKostSumFraDato(New Date(2024, 1, 1), server, koder))
        ' The internal customer is removed so that it does not outlast the test.
        FirmaOpplysninger.SlettInternkunde("924001", server)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J25_AddAndChangeHistoryLine()
        Dim server = Connect()
        ' No rows are given, so this only clears the regnr.
        History(server, "VHJ25A1")
        Dim linje As New BilhistorikkVedlikeholdLinje With {.Regnr = "VHJ25A1", .Transaksjonskode = "VI", .Transaksjonsdato = "05.03.2024",
            .Referansenr = "F25", .Belop = "1500,5", .Mvakode = "H", .SelgerNr = "923", .Lagersekvens = "1", .Historikk_budsjett = "H", .Bilmerke_modell = "VOLVO V70"}
        ' The add writes back into linje a formatted amount, the seller's name and the new
        ' Recordnr.
        Assert.Equal("00", Car.LeggtilHistorikklinje(linje, server))
        Assert.Equal("1500,50 Ola Selger", linje.Belop & " " & linje.Selger_navn)
        Assert.Equal(linje.Recordnr, Car.BilhistorikkVedlikehold("VHJ25A1", server).Single.Recordnr)
        linje.Belop = "2000"
        ' The update finds the row by Recordnr.
        Assert.Equal("00", Car.OppdaterHistorikklinje(linje, server))
        Assert.Equal("2000,00", Car.BilhistorikkVedlikehold("VHJ25A1", server).Single.Belop)
        linje.Transaksjonsdato = "31.02.2024"
        linje.Belop = "1"
        ' 31.02.2024 is not a date, so "99" is returned and linje keeps its fields unformatted:
        ' "1", not "1,00".
        Assert.Equal("99", Car.OppdaterHistorikklinje(linje, server))
        Assert.Equal("1|31.02.2024", linje.Belop & "|" & linje.Transaksjonsdato)
        linje.Transaksjonsdato = "01.03.2024"
        linje.Recordnr = "9999999"
        ' No row has that Recordnr, so "51".
        Assert.Equal("51", Car.OppdaterHistorikklinje(linje, server))
        ' Neither failed update changed the stored row.
        Assert.Equal("2000,00", Car.BilhistorikkVedlikehold("VHJ25A1", server).Single.Belop)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J26_ShowInvoiceCopy()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BHHD"" where ponrfb = 726101")
        Exec(server, "delete from qs36f.""D.BHDT"" where qonrfb = 726101")
        Exec(server, "insert into qs36f.""D.BHHD"" (ponrfb, pfnrfb, ptypfb, pfdtfb, pregfb) values (726101, 726001, 'F', 20240305, 'VHJ26A1')")
        ' The lines are inserted with sequence 2 before sequence 1.
        Exec(server, "insert into qs36f.""D.BHDT"" (qonrfb, qseqfb, qtxtfb, qtotfb) values (726101, 2, 'Olje', 300.5), (726101, 1, 'Service', 1500)")
        ' Found by invoice number alone, with the order number filled in from the header.
        Dim kopi = Bil.VisFakturakopi("", "726001", server)
        Assert.Equal("726101", kopi.Ordrenr)
        ' A header line comes first, then the lines in sequence order. Runs of spaces are
        ' collapsed, so column layout is not checked.
        Assert.Equal({"Faktura 726001 05.03.2024 VHJ26A1", "Service 1500,00", "Olje 300,50"},
                     kopi.Innhold.Select(Function(l) Text.RegularExpressions.Regex.Replace(l.Text.Trim, "\s+", " ")))
        ' Found by order number alone, with the same three lines.
        Assert.Equal(3, Bil.VisFakturakopi("726101", "", server).Innhold.Count)
        Dim ingen = Bil.VisFakturakopi("", "726001", server, "K")
        ' Type K does not match the header's F, so the order number is blank and there are no
        ' lines.
        Assert.Equal("|0", ingen.Ordrenr & "|" & ingen.Innhold.Count)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J27_ListInvoicesWithTextLines()
        Dim server = Connect()
        Kunde(server, 927001, "Faktura Kunde")
        ' The '?' markers take Ordre's extra arguments in order: invoice number, date, km.
        Dim felt = "status = 'F', fakturanr = ?, fakturadato = ?, km = ?"
        Ordre(server, 727101, 927001, "VHJ27A1", felt, 727001, 20240305, "45000")
        Ordre(server, 727102, 927001, "VHJ27A1", felt, 727002, 20240610, "52000")
        Linje(server, 727101, 1, "TXT", "Service", "", 1, 1800)
        Linje(server, 727101, 2, "BLD", "Olje")
        Linje(server, 727102, 1, "TXT", "Dekkskift", "", 1, 400)
        Dim fakturaer = New Car With {.RegNr = "VHJ27A1"}.GetInvoices(server)
        ' Newest first. The sum is 1800 × 1.25 = 2250,00 and 400 × 1.25 = 500,00. BLBList holds
        ' both TXT and BLD line texts.
        Assert.Equal({"727002 10/06/2024 52000 500,00 727102 Dekkskift", "727001 05/03/2024 45000 2250,00 727101 Service/Olje"},
                     fakturaer.Select(Function(i) String.Join(" ", i.Invoicenr, i.Invoicedate, i.Km, i.Invoicesum, i.Ordernr, String.Join("/", i.BLBList))))
        ' A regnr with no invoices gives an empty list.
        Assert.Empty(New Car With {.RegNr = "VHJ27X9"}.GetInvoices(server))
        server.Close()
    End Sub
End Class
