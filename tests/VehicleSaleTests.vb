Imports RentaTec.Biladministrasjon
Imports RentaTec.Bilsalg

''' <summary>Vehicles part 1: sale records (solgt sekvens) and stock periods (lager sekvens).</summary>
Public Class VehicleSaleTests

    Private Shared Sub Clear(server As Iseries.Server, regnr As String)
        ' Removes the sale rows and the stock periods of the regnr, so each test's inserts start
        ' on empty sequences.
        Exec(server, "delete from qs36f.""D.BSLG"" where sregfb = ?", regnr)
        Exec(server, "delete from qs36f.""D.BLAG"" where lregfb = ?", regnr)
    End Sub

    <Fact>
    Public Sub VH_J13_ReadSaleRecordAllWays()
        Dim server = Connect()
        Clear(server, "VHJ13A1")
        Exec(server, "insert into qs36f.""D.BSLG"" (sregfb, sseqfb, ssasfb, ssdtfb, sfslfb, sefnfb, sftpfb, ssstfb) values " &
                     "('VHJ13A1', 1, '001', 20230510, 'GJE', '5001', 'K', '02'), ('VHJ13A1', 2, '002', 20240301, 'IF', '6001', 'L', '03')")
        ' The sequence is passed as a string and selects the second sale row. All eight fields
        ' come from that one row.
        Dim ss = Bil.Hentsolgtdata("VHJ13A1", "2", server)
        Assert.Equal("VHJ13A1 2 002 20240301 IF 6001 L 03", String.Join(" ", ss.Regnr, ss.Sekvens, ss.SolgtAv, ss.SolgtDato, ss.Forsikringselskap, ss.Fakturanr, ss.Fakturatype, ss.Salgsted))
        ' A sequence that does not exist gives a record with empty Regnr and SolgtDato, not
        ' Nothing.
        Assert.Equal("|", Bil.Hentsolgtdata("VHJ13A1", "9", server).Regnr & "|" & Bil.Hentsolgtdata("VHJ13A1", "9", server).SolgtDato)
        Dim kj As New Bil
        ' The list comes back with the highest sequence first.
        Assert.Equal({"2 L 03", "1 K 02"}, kj.HentSolgtSekvensListe("VHJ13A1", server).Select(Function(s) s.Sekvens & " " & s.Fakturatype & " " & s.Salgsted))
        ' The instance call fills kj.SolgtSekvens instead of returning a record.
        kj.HentSolgtSekvens("VHJ13A1", "1", server)
        Assert.Equal("20230510 GJE", kj.SolgtSekvens.SolgtDato & " " & kj.SolgtSekvens.Forsikringselskap.Trim)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J14_SaveSaleRecordAndReportWrongFields()
        Dim server = Connect()
        Clear(server, "VHJ14A1")
        Exec(server, "insert into qs36f.""D.BSLG"" (sregfb, sseqfb, ssdtfb, sftpfb, ssstfb) values ('VHJ14A1', 1, 20240401, 'K', '02')")
        Dim kj As New Bil
        Dim ss = Bil.Hentsolgtdata("VHJ14A1", "1", server)
        ss.SolgtDato = "20240415"
        ss.Forsikringselskap = "TRY"
        ' Fields not changed on ss, such as invoice type K and sale place 02, are written back
        ' with their loaded values.
        Dim feil = kj.OppdaterSolgtSekvens(ss, server)
        Assert.False(feil.FeilFinnes)
        Assert.Equal("", feil.SolgtDato & feil.Salgsted)
        Dim lagret = kj.HentSolgtSekvensListe("VHJ14A1", server).Single
        Assert.Equal("20240415 TRY K 02", lagret.SolgtDato & " " & lagret.Forsikringselskap & " " & lagret.Fakturatype & " " & lagret.Salgsted)

        ' Month 13 and "12a" are rejected: each bad field is marked "X" and the valid insurance
        ' code field stays empty.
        ss.SolgtDato = "20241345"
        ss.KmstandVedLevering = "12a"
        feil = kj.OppdaterSolgtSekvens(ss, server)
        Assert.True(feil.FeilFinnes)
        Assert.Equal("X|X|", feil.SolgtDato & "|" & feil.KmstandVedLevering & "|" & feil.Forsikringselskapkode)
        ' The column comes back as a Decimal, so it is compared with a D literal. The value is
        ' still the one saved before the failed update.
        Assert.Equal(20240415D, Scalar(server, "select ssdtfb from qs36f.""D.BSLG"" where sregfb = 'VHJ14A1'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J15_SetSaleDateAndRegistrationDate()
        Dim server = Connect()
        Clear(server, "VHJ15A1")
        Exec(server, "insert into qs36f.""D.BSLG"" (sregfb, sseqfb) values ('VHJ15A1', 1), ('VHJ15A1', 2)")
        ' Only sale sequence 1 gets the sale date.
        Bil.OppdaterSolgtDato(20240501, "VHJ15A1", 1, server)
        Dim kj As New Bil
        kj.Opplysninger.Regnr = "VHJ15A1"
        ' The registration date goes to the highest sale sequence, 2, and that sequence becomes
        ' SolgtSekvensGjeldende.
        kj.OppdaterSistRegdato(New Date(2024, 3, 5), server)
        Assert.Equal("2", kj.Opplysninger.SolgtSekvensGjeldende)
        Dim unsold As New Bil
        unsold.Opplysninger.Regnr = "VHJ15X9"
        ' With no sale rows there is no sequence to update, and the current sequence stays empty.
        unsold.OppdaterSistRegdato(New Date(2024, 3, 5), server)
        Assert.Equal("", unsold.Opplysninger.SolgtSekvensGjeldende)
        ' Sequence 1 received only the sale date and sequence 2 only the registration date; the
        ' other column stays 0 in each.
        Assert.Equal("1 20240501 0|2 0 20240305", Scalar(server, "select string_agg(concat_ws(' ', sseqfb, ssdtfb, srgdfb), '|' order by sseqfb) from qs36f.""D.BSLG"" where sregfb = 'VHJ15A1'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J16_BuildSaleSummaryBothWays()
        Dim server = Connect()
        Clear(server, "VHJ16A1")
        Exec(server, "delete from qs36f.""D.BHHD"" where pregfb = 'VHJ16A1'")
        Exec(server, "delete from qs36f.""D.BHDT"" where qonrfb in (716001, 716002)")
        Exec(server, "insert into qs36f.""D.BSLG"" (sregfb, sseqfb, ssasfb) values ('VHJ16A1', 1, '004')")
        ' Two invoice heads belong to sale 1, one of type F and one of type K. The K invoice's
        ' single line must not appear in the report.
        Exec(server, "insert into qs36f.""D.BHHD"" (ponrfb, pregfb, psssfb, ptypfb, pfnrfb, psqtfb) values (716001, 'VHJ16A1', 1, 'F', 88001, 3), (716002, 'VHJ16A1', 1, 'K', 88002, 1)")
        Exec(server, "insert into qs36f.""D.BHDT"" (qonrfb, qseqfb, qrecfb, qtotfb, qtxtfb) values (716001, 1, 'S', 100, 'Bil'), (716001, 2, 'S', -5, 'Rabatt'), " &
                     "(716001, 3, 'S', 125, 'Sum'), (716001, 4, 'T', 50, 'Tekst'), (716002, 1, 'S', 10, 'Kreditnota')")
        Dim rapport = Bil.HentSolgtRapport("VHJ16A1", "1", server)
        Assert.Equal("1 004 88001", rapport.SolgtSekvens.Sekvens & " " & rapport.SolgtSekvens.SolgtAv & " " & rapport.Faktura.Heading.Fakturanr)
        ' The shared variant lists only "Bil" and "Sum". It skips the negative line and the 'T'
        ' record.
        Assert.Equal({"Bil", "Sum"}, rapport.Faktura.Linjer.Select(Function(l) l.Fritekst.Trim))
        ' Sumlinje is the line whose sequence matches psqtfb (3), here "Sum".
        Assert.Equal("Sum", rapport.Faktura.Sumlinje.Fritekst.Trim)
        Dim kj As New Bil
        kj.Opplysninger.Regnr = "VHJ16A1"
        ' The instance variant takes the regnr from Opplysninger and returns three lines for the
        ' same sale.
        Assert.Equal(3, kj.HentSolgtRapport("1", server).Faktura.Linjer.Count)
        Dim tom = Bil.HentSolgtRapport("VHJ16A1", "9", server)
        ' A missing sequence gives a report with no heading, no lines and an empty sequence,
        ' instead of throwing.
        Assert.True(tom.Faktura.Heading Is Nothing AndAlso tom.Faktura.Linjer.Count = 0 AndAlso tom.SolgtSekvens.Sekvens = "")
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J17_SetInsuranceCompanyOnRegister()
        Dim server = Connect()
        VehicleTests.Car(server, "VHJ17A1")
        VehicleTests.Car(server, "VHJ17B1")
        Dim kj As New Bil
        kj.OppdaterSalgdataBilreg("VHJ17A1", "GJE", server)
        ' A call with Nothing changes no vehicle; VHJ17B1 keeps an empty insurance company.
        kj.OppdaterSalgdataBilreg(Nothing, Nothing, server)
        Assert.Equal("GJE|", Scalar(server, "select string_agg(trim(bfslfb), '|' order by bregfb) from qs36f.""D.BREG"" where bregfb like 'VHJ17%'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J18_MoveCarIntoAndOutOfStock()
        Dim server = Connect()
        Clear(server, "VHJ18A1")
        VehicleTests.Car(server, "VHJ18A1")
        Dim kj As New Bil, lager = "", solgt = ""
        ' A new stock period is created with status L. lager returns its sequence 1 and solgt
        ' returns 0.
        Assert.Equal("00", kj.EndreStatus("ny", "VHJ18A1", "L", server, lager, solgt))
        Assert.Equal("1|0", lager & "|" & solgt)
        ' A second "ny" adds sequence 2, and "endre" then changes that latest period to S. Period
        ' 1 keeps L.
        Assert.Equal("00", kj.EndreStatus("ny", "VHJ18A1", "L", server, lager, solgt))
        Assert.Equal("00", kj.EndreStatus("endre", "VHJ18A1", "S", server, lager, solgt))
        Assert.Equal("2", lager)
        Assert.Equal("1 L|2 S", Scalar(server, "select string_agg(lseqfb || ' ' || lskifb, '|' order by lseqfb) from qs36f.""D.BLAG"" where lregfb = 'VHJ18A1'"))
        ' An unregistered regnr gives "21" and clears lager.
        Assert.Equal("21", kj.EndreStatus("ny", "VHJ18X9", "L", server, lager, solgt))
        Assert.Equal("", lager)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J19_ReadStockPeriods()
        Dim server = Connect()
        Clear(server, "VHJ19A1")
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'AA' and xkeyfb = '907'")
        Exec(server, "insert into qs36f.""D.BKOD"" values ('AA', '907', 'Ola Nordmann')")
        Exec(server, "insert into qs36f.""D.BLAG"" (lregfb, lseqfb, laslfb, lidtfb, lflifb, lfpufb, linpfb, lfidfb) values " &
                     "('VHJ19A1', 1, '907', 20230110, 0, 202302, 250000.50, 20230105), ('VHJ19A1', 2, '999', 0, 20240601, 0, 0, 0)")
        Dim liste = Bil.HentTidligereLagersekvenser("VHJ19A1", server)
        ' The newest period comes first. The seller name comes from code type 'AA'. Production
        ' week 202302 is shown as 022023 and the price with a decimal comma. Solgtrapport is set
        ' on both periods.
        Assert.Equal({"2   0,00 False", "1 Ola Nordmann 022023 250000,50 False"},
                     liste.Select(Function(l) String.Join(" ", l.Sekvens, l.Ansvarlig_selger_navn, l.ForventetProduksjonsuke, l.Innpris, l.Solgtrapport Is Nothing)))
        ' Period 2 has lidtfb 0, and its date shows the lflifb value instead.
        Assert.Equal({"2 01.06.2024", "1 10.01.2023"}, Bil.HentLagerPerioder("VHJ19A1", server).Select(Function(p) p.Nr & " " & p.Lagerdato))
        Assert.Equal(2, Bil.TellLagersekvenser("VHJ19A1", server))
        Assert.Equal(0, Bil.TellLagersekvenser("VHJ19X9", server))
        ' HentLagerSekvensData gives raw codes and yyyymmdd dates, not the seller name.
        Assert.Equal("907 20230105", Bil.HentLagerSekvensData("VHJ19A1", "1", server).Ansvarlig_selger & " " & Bil.HentLagerSekvensData("VHJ19A1", "1", server).InngaendeFakturaDato)
        Dim kj As New Bil
        kj.HentLagerSekvens("VHJ19A1", "1", server)
        Assert.Equal("20230110 022023", kj.LagerSekvens.AnkommetLagerDato & " " & kj.LagerSekvens.ForventetProduksjonsuke)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J20_SaveStockPeriodAndReportWrongFields()
        Dim server = Connect()
        Clear(server, "VHJ20A1")
        Exec(server, "insert into qs36f.""D.BLAG"" (lregfb, lseqfb, lfidfb, lfpufb, linpfb, lskifb) values ('VHJ20A1', 1, 20230115, 202302, 1000.50, 'L')")
        Dim kj As New Bil
        kj.HentLagerSekvens("VHJ20A1", "1", server)
        kj.LagerSekvens.Lokalisering = "HALL B"
        kj.LagerSekvens.AnkommetLagerDato = "20230120"
        ' Fields not set here, such as the invoice date, production week, price and status L, are
        ' written back unchanged, as the next assertion shows.
        Dim feil = kj.OppdaterLagersekvens(kj.LagerSekvens, server)
        Assert.False(feil.FeilFinnes)
        Assert.Equal("", feil.AnkommetLagerDato & feil.ProdusertDato)
        Dim ls = Bil.HentLagerSekvensData("VHJ20A1", "1", server)
        Assert.Equal("HALL B 20230120 20230115 022023 1000,50 L", String.Join(" ", ls.Lokalisering, ls.AnkommetLagerDato, ls.InngaendeFakturaDato, ls.ForventetProduksjonsuke, ls.Innpris, ls.Status))

        ' Month 13 and "ca 200000" are rejected and marked "X", and the unchanged location gets no
        ' mark.
        ls.ReservertTilDato = "20231301"
        ls.ForventetSalgspris = "ca 200000"
        feil = kj.OppdaterLagersekvens(ls, server)
        Assert.True(feil.FeilFinnes)
        Assert.Equal("X|X|", feil.ReservertTilDato & "|" & feil.ForventetSalgspris & "|" & feil.Lokalisering)
        ' Nothing is written on error, so the reservation date is still 0.
        Assert.Equal(0D, Scalar(server, "select lrtdfb from qs36f.""D.BLAG"" where lregfb = 'VHJ20A1'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J21_SetStockDatesAndPrices()
        Dim server = Connect()
        Clear(server, "VHJ21A1")
        Exec(server, "insert into qs36f.""D.BLAG"" (lregfb, lseqfb) values ('VHJ21A1', 1), ('VHJ21A1', 2)")
        ' Each of these calls targets sequence 1 only; sequence 2 stays at zeros.
        Bil.OppdaterLagerDato(20240102, "VHJ21A1", 1, server)
        Bil.OppdaterForventetDato(20240201, "VHJ21A1", 1, server)
        Dim lagerbil As New LagerBil With {.Regnr = "VHJ21A1", .Lageropplysninger = New Lageropplysninger With {.Lagersekvens = "1"}}
        ' The purchase price is stored without its minus sign, as 1234,50.
        Bil.OppdaterBilInnpris(lagerbil, "-1234,50", server)
        ' A whole-number price is shown with two decimals, 99500,00.
        Bil.OppdaterBilSalgspris(lagerbil, "99500", server)
        Dim ls = Bil.HentLagerSekvensData("VHJ21A1", "1", server)
        Assert.Equal("20240102 20240201 1234,50 99500,00", String.Join(" ", ls.AnkommetLagerDato, ls.ForventetLevertDato, ls.Innpris, ls.ForventetSalgspris))
        ls = Bil.HentLagerSekvensData("VHJ21A1", "2", server)
        Assert.Equal("0 0 0,00 0,00", String.Join(" ", ls.AnkommetLagerDato, ls.ForventetLevertDato, ls.Innpris, ls.ForventetSalgspris))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J22_LayOutNewRegistrationNumber()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb in ('VHJ22A1', 'VHJ22B1')")
        Bil.LeggUtNyttRegnr("VHJ22A1", server)
        ' Laying out the same number twice does not create a second row; the register list holds
        ' each number once.
        Bil.LeggUtNyttRegnr("VHJ22A1", server)
        Bil.LeggUtNyttRegnr("VHJ22B1", server)
        Dim reg = Admin.AutosysSynkronisering.HentFraBilregister(server).Where(Function(b) b.Regnr.StartsWith("VHJ22"))
        Assert.Equal({"VHJ22A1", "VHJ22B1"}, reg.Select(Function(b) b.Regnr))
        server.Close()
    End Sub
End Class
