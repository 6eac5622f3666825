''' <summary>Car sales and stock: stock and sold-car lists, reservations, stock status, car records, order overview, printouts, suppliers.</summary>
Public Class CarSalesTests

    ' Set-up rows: a car in the register with its stock periods, sales and invoices; codes and customers.
    ''' <summary>Removes a test car's rows and registers it again; sett is "col = ?, ..." for the values that follow.</summary>
    Private Shared Sub NyBil(s As Iseries.Server, regnr As String, sett As String, ParamArray verdier() As Object)
        ' The invoice lines go first, since they are found through the BHHD heads that the loop
        ' removes.
        Exec(s, "delete from qs36f.""D.BHDT"" where qonrfb in (select ponrfb from qs36f.""D.BHHD"" where pregfb = ?)", regnr)
        ' Each string closes the quoted table name and names its regnr column, so the
        ' concatenation builds a statement of the form delete from qs36f."D.BLAG" where lregfb =
        ' ?.
        For Each t In {"BLAG"" where lregfb", "BSLG"" where sregfb", "BMRK"" where mregfb", "BHHD"" where pregfb", "BHEAD"" where pregfb", "BREG"" where bregfb"}
            Exec(s, "delete from qs36f.""D." & t & " = ?", regnr)
        Next
        ' The car is registered afresh with only its regnr, and all other columns start from their
        ' defaults.
        Exec(s, "insert into qs36f.""D.BREG"" (bregfb) values (?)", regnr)
        ' sett is spliced into the SQL, so its placeholders come first and regnr is appended last
        ' for the where clause; an empty sett skips the update.
        If sett <> "" Then Exec(s, "update qs36f.""D.BREG"" set " & sett & " where bregfb = ?", verdier.Concat({regnr}).ToArray)
    End Sub

    ''' <summary>A row of a qs36f table ("D.BLAG", "D.BSLG", ...): columns and their values.</summary>
    Private Shared Sub Rad(s As Iseries.Server, tabell As String, kolonner As String, ParamArray verdier() As Object)
        ' One placeholder per value, so kolonner must name exactly as many columns as there are
        ' values. The table name is quoted, so names containing dots work.
        Exec(s, "insert into qs36f.""" & tabell & """ (" & kolonner & ") values (" & String.Join(",", verdier.Select(Function(v) "?")) & ")", verdier)
    End Sub

    ''' <summary>A code (BKOD) of one type, replacing the one with that key.</summary>
    Private Shared Sub Kode(s As Iseries.Server, type As String, nokkel As String, tekst As String, Optional kode As String = "")
        ' Delete then insert keeps a single code per type and key; a kode of U marks a retired
        ' entry (SL_J26).
        Exec(s, "delete from qs36f.""D.BKOD"" where xtypfb = ? and xkeyfb = ?", type, nokkel)
        Rad(s, "D.BKOD", "xtypfb, xkeyfb, xtxtfb, xkodfb", type, nokkel, tekst, kode)
    End Sub

    Private Shared Sub Kunde(s As Iseries.Server, nr As Integer, navn As String, Optional postadresse As String = "")
        Exec(s, "delete from qs36f.""D.RESK"" where rktofr = ?", nr)
        ' radrfr is built from the number, so each test customer gets a distinct street line.
        Rad(s, "D.RESK", "rktofr, rnvnfr, rpadfr, radrfr", nr, navn, postadresse, "Gate " & nr)
    End Sub

    <Fact>
    Public Sub SL_J23_SoldCarStatistics()
        Dim server = Connect()
        ' These statistics read the bilsalg tables, not qs36f.
        Exec(server, "delete from bilsalg.biler2 where merke = 'ZJ23'")
        Exec(server, "delete from bilsalg.bilfakt where pregfb like 'SLJ23%'")
        Exec(server, "delete from bilsalg.kunder where rktofr in (92301, 92302)")
        Exec(server, "insert into bilsalg.biler2 (bregfs, merke, modellnavn, bmdtfs, bmrkfs, bmdkfs) values ('SLJ23A', 'ZJ23', 'M1', 'M1 Sport', 'ZJ', 'M1'), " &
                     "('SLJ23B', 'ZJ23', 'M2', 'M2 Base', 'ZJ', 'M2'), ('SLJ23C', 'ZJ23', 'M3', 'M3 Usolgt', 'ZJ', 'M3')")
        ' Two F invoices and one T row, and the T row is for a customer who also bought the other
        ' car.
        Exec(server, "insert into bilsalg.bilfakt values ('SLJ23A', 92301, 'F'), ('SLJ23B', 92302, 'F'), ('SLJ23B', 92301, 'T')")
        Exec(server, "insert into bilsalg.kunder (rktofr, rnvnfr, rpstfr) values (92301, 'Berit Kjøper', 'OSLO'), (92302, 'Anders Kjøper', 'BERGEN')")
        Dim b As New Salg.Bilsalg
        ' The brand appears once, though two of its cars are sold.
        Assert.Single(b.SolgteMerker(server).Where(Function(m) m = "ZJ23"))
        ' SLJ23C has no invoice, so its model is not a sold one.
        Assert.Equal({"M1", "M2"}, b.SolgteModellkoder(server, "ZJ23"))
        Assert.Equal({"M2 Base"}, b.SolgteModellbetegnelser(server, "ZJ23", "M2"))
        Assert.Contains("M1 Sport", b.SolgteModellbetegnelser(server, modellkode:="M1"))
        ' Buyers come from invoices of type F only: the offer ('T') to Berit on SLJ23B is left out.
        Dim kjopere = Function(ds As DataSet) ds.Tables(0).Rows.Cast(Of DataRow).Where(Function(r) r("bregfs").ToString.StartsWith("SLJ23")).Select(Function(r) r("rnvnfr") & " " & r("bregfs") & " " & r("rpstfr"))
        Assert.Equal({"Anders Kjøper SLJ23B BERGEN", "Berit Kjøper SLJ23A OSLO"}, kjopere(b.BilsalgKunder(server, "ZJ23")))
        Assert.Equal({"Berit Kjøper SLJ23A OSLO"}, kjopere(b.BilsalgKunder(server, "ZJ23", "M1", "M1 Sport")))
        Assert.Equal({"Anders Kjøper SLJ23B BERGEN"}, kjopere(b.BilsalgKunder(server, modellkode:="M2")))
        Assert.Equal(2, kjopere(b.BilsalgKunder(server)).Count)
        server.Close()
    End Sub

    Private Shared Sub Lagerbiler(server As Iseries.Server)
        ' Brand (J), model (A) and location (BA) codes, whose texts the stock lists show.
        Kode(server, "J", "ZJ24", "Zeta Motors")
        Kode(server, "A", "ZM24", "Zeta Model X")
        Kode(server, "BA", "93", "Lager Test")
        Kunde(server, 92401, "Eier Test")
        ' SLJ24N is a new car on stock at period 2 with an owner; SLJ24B is a used car expected
        ' in, with a model code that has no A text; SLJ24U carries bkodfb U.
        NyBil(server, "SLJ24N", "bskdfb = 'L', bbkdfb = 'N', bmrkfb = 'ZJ24', bmkdfb = 'ZM24', bmbtfb = 'X 2.0', bmarfb = 2024, benrfb = 92401, bslsfb = 2, bchnfb = 'CH24N'")
        NyBil(server, "SLJ24B", "bskdfb = 'F', bbkdfb = 'B', bmrkfb = 'ZJ24', bmkdfb = 'ZQ', bmbtfb = 'Q 1.4', bmarfb = 2018, bslsfb = 1, bfkufb = 'R01', bfkifb = 'S01', bnnrfb = 'K7', bfrgfb = 20180301")
        NyBil(server, "SLJ24U", "bskdfb = 'L', bbkdfb = 'N', bmrkfb = 'ZJ24', bmbtfb = 'X 2.0', bkodfb = 'U', bslsfb = 1")
        ' SLJ24N has two periods, with the second as its current one; SLJ24B's only period has an
        ' expected date in lflifb and no arrival date.
        Rad(server, "D.BLAG", "lregfb, lseqfb, lidtfb, lfprfb", "SLJ24N", 1, 20200101, 199000)
        Rad(server, "D.BLAG", "lregfb, lseqfb, lidtfb, lfprfb, lkkdfb, linpfb, lb01fb, llstfb", "SLJ24N", 2, 29991231, 350000, "2", 300000, 5000, "A1")
        Rad(server, "D.BLAG", "lregfb, lseqfb, lflifb, lfprfb, linpfb", "SLJ24B", 1, 29991230, 150000, 120000)
        Rad(server, "D.BLAG", "lregfb, lseqfb, lidtfb", "SLJ24U", 1, 29991231)
        ' An invoiced head at location 93, which gives the "[93]" entry in LagerSolgteBiler.
        Rad(server, "D.BHHD", "ponrfb, pregfb, plnrfb", 924001, "SLJ24B", "93")
    End Sub

    <Fact>
    Public Sub SL_J24_StockListsAndLookups()
        Dim server = Connect()
        Lagerbiler(server)
        Dim bl As New Salg.BilLager
        ' Keeps only the test cars, with their regnr trimmed.
        Dim mine = Function(l As IEnumerable(Of Salg.BilLager.LagerListeEnhet)) l.Where(Function(x) x.Regnr.StartsWith("SLJ24")).Select(Function(x) x.Regnr.Trim).ToArray
        ' Fullest: the current period of each car, status text, BKOD texts (or the code), owner; the deregistered car is left out.
        Dim alle = Salg.BilLager.HentAlleLager(server).Where(Function(x) x.Regnr.StartsWith("SLJ24"))
        ' SLJ24B has no BA-coded owner and no arrival date, so owner is empty and Ankommet is 0;
        ' its model shows the code ZQ because no text exists.
        Assert.Equal({"SLJ24N|På lager|Zeta Motors|Zeta Model X|Eier Test|2|29991231|2024", "SLJ24B|Forventet|Zeta Motors|ZQ|||0|2018"},
                     alle.Select(Function(x) String.Join("|", x.Regnr.Trim, x.Ankommetstatus, x.Merkebetegnelse, x.Modellbetegnelse, x.SisteEier, x.LagerStatus, x.Ankommet, x.Aarsmodell)))
        Assert.Equal({"SLJ24N", "SLJ24B"}, mine(Salg.BilLager.PaaLagerSiste10(server)).Take(2))
        ' One row per stock period of the cars counted on stock: SLJ24N twice and SLJ24U once, but
        ' not the expected SLJ24B.
        Assert.Equal({"SLJ24N", "SLJ24N", "SLJ24U"}, mine(bl.HentLagerListe(server)).OrderBy(Function(r) r))
        ' All four stock periods of the three cars.
        Assert.Equal(4, mine(bl.HentLagerListeAlle(server)).Length)
        Assert.Equal({"SLJ24B", "SLJ24N", "SLJ24U"}, mine(bl.BilerPaaLager(server)).OrderBy(Function(r) r))
        Assert.Equal({"SLJ24N"}, mine(bl.HentLagerListeNye(server)))
        ' With a brand list and "l", both periods of SLJ24N come back, while the plain call gives
        ' one row.
        Assert.Equal({"SLJ24N", "SLJ24N"}, mine(bl.HentLagerListeNye(New List(Of String) From {"ZJ24"}, server, "l")))
        Dim brukt = bl.HentLagerListeBrukte(server).Single(Function(x) x.Regnr.StartsWith("SLJ24"))
        ' The used-car list gives the current period's purchase price with a comma decimal, and
        ' status F.
        Assert.Equal("SLJ24B|K7|20180301|R01|S01|120000,00|1|F", String.Join("|", brukt.Regnr.Trim, brukt.Nokkelnr, brukt.ForsteRegDato, brukt.FargeKodeUtvendig, brukt.FargeKodeInnvendig, brukt.Innpris, brukt.GjeldendeSekvens, brukt.Ankommetstatus))
        ' Only Regnr is set; the method fills in the current period's location, prices and the
        ' chassis number.
        Dim ny = bl.HentLagerListeNyeBil(New Salg.BilLager.LagerListeEnhet With {.Regnr = "SLJ24N"}, server)
        Assert.Equal("Zeta Motors|A1|300000,00|5000,00|CH24N", String.Join("|", ny.Merkebetegnelse, ny.Lagersted, ny.Innpris, ny.Engangsavgift, ny.Chassis))
        Dim b = bl.HentLagerListeBrukteBil(New Salg.BilLager.LagerListeEnhet With {.Regnr = "SLJ24B"}, server)
        Assert.Equal("1|ZQ|S01", b.GjeldendeSekvens & "|" & b.Modellbetegnelse & "|" & b.FargeKodeInnvendig)
        Assert.Contains("ZJ24", bl.HentAlleNyMerker(server))
        Assert.Equal({"X 2.0"}, bl.HentAlleNyModeller(New List(Of String) From {"ZJ24"}, server))
        ' Each entry prints as the brand text in upper case, two spaces and a count in brackets.
        Assert.Contains("ZETA MOTORS  (2)", bl.HentLagerListeMerker("N,B", server).Select(Function(m) m.ToString))
        Assert.Contains("[93] Lager Test", bl.LagerSolgteBiler(server).Select(Function(l) l.ToString))
        server.Close()
    End Sub

    Private Shared Sub Solgtebiler(server As Iseries.Server)
        Kode(server, "J", "ZJ25", "Zulu Bil")
        Kode(server, "A", "ZM25", "Zulu One")
        ' Seller code 951 is used as ssasfb in both sales, and SolgtSiste10 shows its text as
        ' SolgtAv.
        Kode(server, "AA", "951", "Sara Selger")
        Kunde(server, 92501, "Kari Kjøper", "0150 OSLO")
        Kunde(server, 92502, "Per Kjøper", "5003 BERGEN")
        ' An R01.Z row with sequence 1 supplies the buyer's e-mail.
        Exec(server, "delete from qs36f.""R01.Z"" where zktofr = 92501")
        Rad(server, "R01.Z", "zktofr, zseqfr, ztxtfr", 92501, 1, "kari@example.no")
        NyBil(server, "SLJ25N", "bskdfb = 'S', bbkdfb = 'N', bmrkfb = 'ZJ25', bmkdfb = 'ZM25', bmbtfb = 'One 1.6', bmarfb = 2021, bchnfb = 'CH25N'")
        NyBil(server, "SLJ25B", "bskdfb = 'S', bbkdfb = 'B', bmrkfb = 'ZJ25', bmkdfb = 'ZT25', bmbtfb = 'Two 2.0', bmarfb = 2016")
        Dim k = "sregfb, sseqfb, sfakfb, sefnfb, ssdtfb, sedtfb, ssasfb, srgdfb"
        ' Both cars were sold within one quarter; only the new car has a registration date.
        Rad(server, "D.BSLG", k, "SLJ25N", 1, "92501", "925001", 20980110, 20980112, "951", 20980111)
        Rad(server, "D.BSLG", k, "SLJ25B", 1, "92502", "925002", 20980305, 20980306, "951", 0)
        k = "ponrfb, pfnrfb, ptypfb, pftpfb, pknrfb, pregfb, pfdtfb, plnrfb, psqtfb, pslsfb"
        ' Invoiced heads, with the sum on line sequence 3 in BHDT, matching psqtfb 3.
        Rad(server, "D.BHHD", k, 925101, 925001, "F", "NB", 92501, "SLJ25N", 20980112, "93", 3, 1)
        Rad(server, "D.BHHD", k, 925102, 925002, "F", "BB", 92502, "SLJ25B", 20980306, "93", 3, 1)
        Rad(server, "D.BHDT", "qonrfb, qseqfb, qtotfb", 925101, 3, 250000)
        Rad(server, "D.BHDT", "qonrfb, qseqfb, qtotfb", 925102, 3, 99000)
    End Sub

    <Fact>
    Public Sub SL_J25_SoldListsAndSearch()
        Dim server = Connect()
        Solgtebiler(server)
        Dim bl As New Salg.BilLager
        Dim mine = Function(l As IEnumerable(Of Salg.BilLager.SolgtEnhet)) l.Where(Function(x) x.Regnr.StartsWith("SLJ25")).ToArray
        ' Fullest: the invoiced sales in a period (on the invoice date), newest sale first, with buyer, e-mail and invoice.
        Dim solgt = mine(bl.HentSolgteBiler("01.01.2098", "31.03.2098", server))
        ' The used car's sale is later, so it comes first.
        Assert.Equal({"SLJ25B", "SLJ25N"}, solgt.Select(Function(x) x.Regnr.Trim))
        Dim n = solgt(1)
        Assert.Equal("Kari Kjøper|kari@example.no|0150 OSLO|925001|Zulu Bil|Zulu One|One 1.6|1|1|20980111|NB|93|20980110",
                     String.Join("|", n.KundenavnSolgtTil, n.KundeEpost, n.KundepoststedSolgtTil, n.Fakturanr, n.Merkebetegnelse.Trim, n.Modellbetegnelse.Trim, n.Modellbeskrivelse, n.Lagersekvens, n.Solgtsekvens, n.OmregDato, n.Fakturatype, n.Lagernr, n.Solgtdato))
        Assert.Empty(mine(bl.HentSolgteBiler("01.01.2097", "31.12.2097", server)))
        ' The used car's model has no A text, so the code ZT25 is shown.
        Assert.Equal({"SLJ25B|Sara Selger|925002|Zulu Bil|ZT25", "SLJ25N|Sara Selger|925001|Zulu Bil|Zulu One"},
                     mine(Salg.BilLager.SolgtSiste10(server)).Select(Function(x) String.Join("|", x.Regnr.Trim, x.SolgtAv, x.Fakturanr, x.Merkebetegnelse.Trim, x.Modellbetegnelse.Trim)))
        ' Sorted here because the list's own order is not checked.
        Assert.Equal({"SLJ25B|Per Kjøper", "SLJ25N|Kari Kjøper"}, mine(bl.HentSolgtListe(server)).Select(Function(x) x.Regnr & "|" & x.KundenavnSolgtTil).OrderBy(Function(x) x))
        ' New and used are split by bbkdfb N and B.
        Assert.Equal({"SLJ25N"}, mine(bl.HentSolgtListeNye(server)).Select(Function(x) x.Regnr))
        Assert.Equal({"SLJ25B"}, mine(bl.HentSolgtListeBrukte(server)).Select(Function(x) x.Regnr))
        Assert.Equal({"SLJ25B", "SLJ25N"}, mine(bl.HentSolgteBilerSiste(server)).Select(Function(x) x.Regnr))
        Assert.Contains("ZULU BIL  (2)", bl.HentAlleSolgtMerker(server, "01.01.2098", "31.03.2098").Select(Function(m) m.ToString.ToUpper))
        Assert.Contains("5003 BERGEN", bl.HentAlleSolgtPostnr(server))
        Assert.Contains("Kari Kjøper", bl.HentAlleSolgtKundenavn(server))
        ' A brand given by its text, the car code and the model years; a text that is no date sets no bound.
        Assert.Equal({"SLJ25B|Per Kjøper|2016"}, mine(bl.SokPaaSolgte(New List(Of String) From {"Zulu Bil"}, "B", "2015", "2020", "ikke dato", "", server)).Select(Function(x) x.Regnr & "|" & x.KundenavnSolgtTil & "|" & x.Aarsmodell))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J25_SoldModelsNamesAndSaleDateBounds()
        Dim server = Connect()
        Solgtebiler(server)
        Dim bl As New Salg.BilLager
        Dim sok = Function(fra As String, til As String) bl.SokPaaSolgte(New List(Of String) From {"ZJ25"}, "", "", "", fra, til, server).Select(Function(x) x.Regnr).ToArray
        ' From and to bound the invoice date from below and from above.
        Assert.Equal({"SLJ25N"}, sok("01.01.2098", "31.01.2098"))
        Assert.Equal({"SLJ25B"}, sok("01.03.2098", ""))
        Assert.Equal({"SLJ25N"}, sok("", "12.01.2098"))
        ' Each sold model carries its text; the buyers' names of the sold cars.
        Assert.Contains("One 1.6  (0)", bl.HentAlleSolgtModeller(server).Select(Function(m) m.ToString))
        Assert.Contains("Two 2.0", bl.HentAlleSolgtModeller(server).Select(Function(m) m.Modelltekst))
        Dim navn = bl.HentSolgtNavneliste(server)
        Assert.Contains("Kari Kjøper", navn)
        Assert.Contains("Per Kjøper", navn)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J26_SalespersonPickList()
        Dim server = Connect()
        Kode(server, "AA", "026", "Ola Nordmann Langnavnesen")
        Kode(server, "AA", "027", "Utmeldt Selger", "U")
        Dim selgere = Salg.BilLager.HentSelgere(server)
        ' Key 026 is shown without its leading zero, and the 25-character text is cut to 24
        ' characters.
        Assert.Contains("[26] Ola Nordmann Langnavnese", selgere)
        ' A code marked U is left out.
        Assert.DoesNotContain(selgere, Function(s) s.Contains("Utmeldt Selger"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J27_ReserveCarForSalesperson()
        Dim server = Connect()
        NyBil(server, "SLJ27", "bslsfb = 2")
        Rad(server, "D.BLAG", "lregfb, lseqfb", "SLJ27", 1)
        Rad(server, "D.BLAG", "lregfb, lseqfb", "SLJ27", 2)
        ' With bslsfb 2, only period 2 gets the seller and the reservation date; period 1 stays
        ' blank with a zero date.
        Assert.True(New Salg.BilLager.LagerListeEnhet With {.Regnr = "SLJ27"}.Reserver("005", "20250630", server))
        Assert.Equal({"1||0", "2|005|20250630"}, LagerRader(server, "SLJ27", "lrasfb, lrtdfb"))
        ' A car that is not in the register is not reserved.
        Assert.False(New Salg.BilLager.LagerListeEnhet With {.Regnr = "SLJ27X"}.Reserver("005", "20250630", server))
        server.Close()
    End Sub

    ''' <summary>The stock periods of a car, "seq|col|col", in sequence order.</summary>
    Private Shared Function LagerRader(server As Iseries.Server, regnr As String, kolonner As String) As String()
        Dim rader As New List(Of String)
        ' lseqfb is always the first field, and kolonner is spliced in as written.
        Using c As New iDB2Command("select lseqfb, " & kolonner & " from qs36f.""D.BLAG"" where lregfb = ? order by lseqfb", server.Connection)
            ' The parameter is positional, so it has no name.
            c.Parameters.AddWithValue("", regnr)
            Using r = c.ExecuteReader()
                While r.Read()
                    ' Every field is trimmed, and a NULL becomes an empty string through DBNull's
                    ' ToString.
                    rader.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) r(i).ToString.Trim)))
                End While
            End Using
        End Using
        Return rader.ToArray
    End Function

    <Fact>
    Public Sub SL_J28_SetStockStatusAndPreparation()
        Dim server = Connect()
        ' bslsfb 2 makes period 2 the current one.
        NyBil(server, "SLJ28", "bskdfb = 'F', bslsfb = 2, bsssfb = 4")
        Rad(server, "D.BLAG", "lregfb, lseqfb", "SLJ28", 1)
        Rad(server, "D.BLAG", "lregfb, lseqfb", "SLJ28", 2)
        Dim enhet As New Salg.BilLager.LagerListeEnhet
        ' Both calls also write to enhet, so the in-memory unit matches the rows without a new
        ' read.
        Bilsalg.Lager.OppdaterKlargjoringsStatus("3", "SLJ28", server, enhet)
        Bilsalg.Lager.OppdaterLagerstatus("SLJ28", "L", New Date(2025, 3, 7), server, enhet)
        Assert.Equal("3|L|20250307", enhet.LagerStatus & "|" & enhet.Lstatuskode & "|" & enhet.Ankommet)
        Bilsalg.Lager.OppdaterLagerstatus("SLJ28", "F", New Date(2025, 4, 1), server)
        ' L wrote the arrival date and F the expected date, both on period 2 only, and F kept the
        ' date L wrote.
        Assert.Equal({"1||0|0", "2|3|20250307|20250401"}, LagerRader(server, "SLJ28", "lkkdfb, lidtfb, lflifb"))
        ' A status other than L or F changes the register alone.
        Bilsalg.Lager.OppdaterLagerstatus("SLJ28", "S", New Date(2025, 5, 1), server)
        Assert.Equal("S", Scalar(server, "select bskdfb from qs36f.""D.BREG"" where bregfb = 'SLJ28'"))
        Assert.Equal({"1||0|0", "2|3|20250307|20250401"}, LagerRader(server, "SLJ28", "lkkdfb, lidtfb, lflifb"))
        ' dbp206R: "21" opens the next stock period with the status, "29" sets the status of the current one.
        Dim bil As New Bilsalg.LagerBil With {.Regnr = "SLJ28"}
        Dim sekvens = ""
        ' The new sequence comes back through the ByRef argument.
        Assert.Equal("00", bil.EndreStatus("K", server, True, sekvens))
        Assert.Equal("4", sekvens)
        Assert.Equal("00", bil.EndreStatus("M", server, False))
        ' The second call overwrote the status of the period opened by the first, and periods 1
        ' and 2 keep an empty lskifb.
        Assert.Equal({"1|", "2|", "3|M"}, LagerRader(server, "SLJ28", "lskifb"))
        ' The reply is handed on unjudged: for a car not in the register the code comes back as sent.
        Assert.Equal("21", New Bilsalg.LagerBil With {.Regnr = "SLJ28X"}.EndreStatus("K", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J29_SimpleStockList()
        Dim server = Connect()
        NyBil(server, "SLJ29", "bskdfb = 'L', bmrkfb = 'ZJ29', bmbtfb = 'Stasjonsvogn', bmarfb = 2019")
        Rad(server, "D.BLAG", "lregfb, lseqfb, lidtfb", "SLJ29", 1, 20250102)
        NyBil(server, "SLJ29S", "bskdfb = 'S'")
        Rad(server, "D.BLAG", "lregfb, lseqfb", "SLJ29S", 1)
        ' The model year is the register's BMARFB.
        Dim l = Bilsalg.Lager.HentLagerListe(server).Where(Function(x) x.regnr.StartsWith("SLJ29")).ToArray
        ' The S-status car is absent, and forventetlevert is 0 when it is never set.
        Assert.Equal({"SLJ29|ZJ29|Stasjonsvogn|2019|L|20250102|0"}, l.Select(Function(x) String.Join("|", x.regnr.Trim, x.merke.Trim, x.modell.Trim, x.aarsmodell, x.status, x.ankommetlagerdato, x.forventetlevert)))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J30_LoadCarMasterData()
        Dim server = Connect()
        Kunde(server, 93001, "Eier Tretti")
        NyBil(server, "SLJ30", "benrfb = 93001, bdnrfb = 93002, bmnrfb = 'MOT30', bbkdfb = 'B', bchnfb = 'CH30', bmkdfb = 'ZM30', bmbtfb = 'Tretti GT', " &
            "bkmsfb = 45000, bfrgfb = 20190415, bmarfb = 2019, bnnrfb = 'N30', binrfb = 'I30', bmrkfb = 'ZJ30', bbk5fb = 'B5', bgkvfb = 125000.5, bklsfb = 'K30', bvkdfb = 'LV'")
        ' CmdRetur "00" means the read succeeded; the repurchase value keeps a dot decimal with
        ' two places.
        Dim b = Bilsalg.LagerBil.LastInn("SLJ30", server)
        Assert.Equal("00|SLJ30|93001|93002|MOT30|B|CH30|ZM30|Tretti GT|45000|20190415|2019|N30|I30|ZJ30|B5|125000.50|K30|LV",
                     String.Join("|", b.CmdRetur, b.Regnr, b.Kundenr_eier, b.Kundenr_leaser, b.Motornr, b.Bilkode, b.Chassisnr, b.Modellkode, b.Modellbetegnelse,
                                 b.Siste_kmstand, b.Forste_regdato, b.Aarsmodell, b.Nokkelnr, b.Internnr, b.Bilmerke, b.Brukerkode_5, b.Gjenjkopsverdi, b.Innkallingskode, b.LeasingVerdikode))
        Dim gammel = Bilsalg.LagerBil.LastInn_old("SLJ30", server)
        ' The older loader fills the chassis and recall code but leaves LeasingVerdikode empty.
        Assert.Equal("00|CH30|K30|", gammel.CmdRetur & "|" & gammel.Chassisnr & "|" & gammel.Innkallingskode & "|" & gammel.LeasingVerdikode)
        ' Nothing is judged: a car not in the register comes back as sent, with the read code the caller checks.
        Dim ukjent = Bilsalg.LagerBil.LastInn("SLJ30X", server)
        Assert.Equal("01|SLJ30X|", ukjent.CmdRetur & "|" & ukjent.Regnr & "|" & ukjent.Chassisnr)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J31_StockStatusAndCreateStockEntry()
        Dim server = Connect()
        NyBil(server, "SLJ31", "bskdfb = 'L', bslsfb = 3, bsssfb = 2")
        Rad(server, "D.BMRK", "mregfb, mseqfb, manmfb, mkodfb", "SLJ31", 1, "Ripe i lakk", "")
        Rad(server, "D.BMRK", "mregfb, mseqfb, manmfb, mkodfb", "SLJ31", 2, "Bulk", "")
        Rad(server, "D.BMRK", "mregfb, mseqfb, manmfb, mkodfb", "SLJ31", 3, "Slettet", "U")
        Dim s = Bilsalg.LagerBil.SjekkLagerStatus("SLJ31", server)
        ' The stock and sales sequences come from bslsfb and bsssfb, and a remark with mkodfb U is
        ' not counted.
        Assert.Equal("SLJ31|L|3|2|2|00", String.Join("|", s.Regnr, s.Bilstatus, s.Lagersekvens, s.Solgtsekvens, s.AntallAnmerkninger, s.Returkode))
        ' An unknown car gives "01" and an empty status.
        Assert.Equal("01|", Bilsalg.LagerBil.SjekkLagerStatus("SLJ31X", server).Returkode & "|" & Bilsalg.LagerBil.SjekkLagerStatus("SLJ31X", server).Bilstatus)
        ' dbp202R lays out a new regnr ("00"); one already in the register keeps the code sent.
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb = 'SLJ31N'")
        Assert.Equal("00", Bilsalg.LagerBil.OpprettLager("SLJ31N", server))
        Assert.Equal("22", Bilsalg.LagerBil.OpprettLager("SLJ31N", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J32_StockPeriodDetails()
        Dim server = Connect()
        NyBil(server, "SLJ32", "bslsfb = 1")
        ' lfpufb holds the expected production week as 202514.
        Rad(server, "D.BLAG", "lregfb, lseqfb, llstfb, laslfb, lbdifb, lfpufb, lidtfb, lrasfb, lkkdfb, lfprfb, linpfb, lb01fb, lb09fb",
            "SLJ32", 1, "A1", "005", 20250110, 202514, 20250301, "007", "2", 349900, 300000, 12500, 10)
        Dim bil As New Bilsalg.LagerBil With {.Regnr = "SLJ32"}
        bil.LastInnLageropplysninger(server, "1")
        Dim l = bil.Lageropplysninger
        ' The week comes back as 142025, with week before year; amounts keep a dot decimal;
        ' Ekstra8 is the lb09fb value.
        Assert.Equal("SLJ32|1|A1|005|20250110|142025|20250301|007|2|349900.00|300000.00|12500.00|10.00|00",
                     String.Join("|", l.Regnr, l.Lagersekvens, l.Lagersted, l.Ansvarlig_selgernr, l.Bestilt_dato, l.forventet_produksjonsuke, l.Ankommet_lager_dato,
                                 l.Reservert_av_selgernr, l.Klargjoringskode, l.Forventet_pris, l.Innpris, l.Engangsavgift, l.Ekstra8, l.Returkode))
        l.Lagersted = "B2"
        l.Forventet_pris = "339900"
        Assert.Equal("00", l.Lagre(server))
        bil.LastInnLageropplysninger(server, "1")
        ' The changes are stored, and the week keeps the same swapped form after a save and
        ' reload.
        Assert.Equal("B2|339900.00|142025", bil.Lageropplysninger.Lagersted & "|" & bil.Lageropplysninger.Forventet_pris & "|" & bil.Lageropplysninger.forventet_produksjonsuke)
        ' A wrong date is refused ("99") and nothing is saved; an unknown period loads nothing.
        l.Lagersted = "C3"
        l.Bestilt_dato = "20251350"
        Assert.Equal("99", l.Lagre(server))
        Dim annen As New Bilsalg.LagerBil With {.Regnr = "SLJ32"}
        annen.LastInnLageropplysninger(server, "9")
        Assert.Null(annen.Lageropplysninger)
        ' The location is still B2, so the refused save wrote none of its changes.
        Assert.Equal({"1|B2"}, LagerRader(server, "SLJ32", "llstfb"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J33_SmallCarRecordReadsAndWrites()
        Dim server = Connect()
        NyBil(server, "SLJ33", "bkmsfb = 1000, bbkdfb = 'N'")
        Dim k = "sregfb, sseqfb, srgdfb, sfkdfb, skodfb, ssasfb, ssdtfb, sibnfb, skjkfb, sbbkfb"
        ' Three sales, where the third carries skodfb U and no registration date.
        Rad(server, "D.BSLG", k, "SLJ33", 1, 20200101, "A", "", "003", 20191220, "", "P", "K")
        Rad(server, "D.BSLG", k, "SLJ33", 2, 20240202, "B", "", "005", 20240115, "INN33", "F", "L")
        Rad(server, "D.BSLG", k, "SLJ33", 3, 0, "C", "U", "", 0, "", "", "")
        Dim bil As New Bilsalg.LagerBil With {.Regnr = "SLJ33"}
        ' Gives "0" here although sequence 2 has a registration date.
        Assert.Equal("0", bil.HentSisteRegdato(server))
        ' Gives B from sequence 2, not C from sequence 3, which carries skodfb U.
        Assert.Equal("B", Bilsalg.LagerBil.FakturakodeSisteSalgsekvens("SLJ33", server))
        Assert.Equal("20240202", Bilsalg.LagerBil.HentSalgsopplysninger("SLJ33", "2", server).Registrerings_dato)
        ' Sequence 3 has a zero registration date, and it reads as Nothing.
        Assert.Null(Bilsalg.LagerBil.HentSalgsopplysninger("SLJ33", "3", server).Registrerings_dato)
        ' Only the date part is stored; the time of day is dropped.
        bil.OppdaterRegdato(New Date(2024, 2, 5, 13, 30, 0), server)
        bil.OppdaterKilometerstand("45678", server)
        ' A distance that is not a number leaves the stored 45678.
        bil.OppdaterKilometerstand("mange", server)
        Bilsalg.LagerBil.EndreBilKode("B", "SLJ33", server)
        Assert.Equal("20240205|45678|B", Scalar(server, "select bfrgfb || '|' || bkmsfb || '|' || bbkdfb from qs36f.""D.BREG"" where bregfb = 'SLJ33'").ToString)
        ' The sale details of a sale sequence, read through dbp205R; an unknown sequence leaves them blank.
        bil.LastInnSalgsopplysninger(server, "2")
        Dim s = bil.Salgsopplysninger
        Assert.Equal("SLJ33|2|005|20240115|INN33|20240202|F|L", String.Join("|", s.Regnr, s.Salgssekvens, s.Solgt_av_selgernr, s.Solgt_dato, s.Innbytte_regnr, s.Registrerings_dato, s.Kjoperkode, s.Betalingsmåtekode))
        bil.LastInnSalgsopplysninger(server, "9")
        Assert.Null(bil.Salgsopplysninger.Solgt_dato)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J34_CarSalesOrderOverview()
        Dim server = Connect()
        ' The info table must exist before its department text can be joined in.
        RentaTec.CyvetraInfo.SystemInfo.LagBilfaktEkstraTabell(server)
        Exec(server, "delete from lvsqldta.bilfaktinf where bfonr in ('934101', '934102')")
        Exec(server, "insert into lvsqldta.bilfaktinf (bfonr, bfavdtxt) values ('934101', 'Avdeling Nord')")
        Kunde(server, 93401, "Ordre Kunde")
        NyBil(server, "SLJ34", "bmrkfb = 'ZJ34', bmarfb = 2022, binrfb = 'INT34'")
        Dim k = "ponrfb, pfnrfb, ptypfb, pftpfb, pknrfb, pregfb, pfdtfb, psqtfb, psnrfb"
        ' An F and a C head inside the date range and a third F from the previous year; only the F
        ' head has a BHDT sum line.
        Rad(server, "D.BHHD", k, 934101, 934501, "F", "NB", 93401, "SLJ34", 20250110, 2, "051")
        Rad(server, "D.BHHD", k, 934102, 934502, "C", "NB", 93401, "SLJ34", 20250220, 2, "051")
        Rad(server, "D.BHHD", k, 934103, 934503, "F", "NB", 93401, "SLJ34", 20240220, 2, "051")
        Rad(server, "D.BHDT", "qonrfb, qseqfb, qtotfb", 934101, 2, 250000)
        Dim o = Bilsalg.OrdreOversikt.OppgjorteOrdrer("SLJ34", "", New Date(2025, 1, 1), New Date(2025, 2, 20), server)
        ' Newest first; the end date is inclusive, as the C head dated on it shows. The C head has
        ' no sum line, so Ordresum is empty, and the department text comes from the info row.
        Assert.Equal({"C|934102|934502|||INT34", "F|934101|934501|250000,00|Avdeling Nord|INT34"}, o.Select(Function(x) String.Join("|", x.Ordretype, x.Ordrenr, x.Fakturanr, x.Ordresum, x.AvdelingTxt, x.Internnr)))
        Assert.Equal("Ordre Kunde|2022|ZJ34|051", o(1).Kundenavn & "|" & o(1).Bilaarsmodell & "|" & o(1).Bilmerkekode & "|" & o(1).Selgernr)
        ' Filtered by customer over the whole year, the older head still falls outside.
        Assert.Equal(2, Bilsalg.OrdreOversikt.OppgjorteOrdrer("", "93401", New Date(2025, 1, 1), New Date(2025, 12, 31), server).Count)
        ' An invoice-number prefix overrides the other filters.
        Assert.Equal({"934503"}, Bilsalg.OrdreOversikt.OppgjorteOrdrer("X", "1", Date.Today, Date.Today, server, "934503").Select(Function(x) x.Fakturanr))
        Assert.Equal("934502", Bilsalg.OrdreOversikt.FinnFakturanrFraOrdrenr("934102", server))
        Assert.Equal("", Bilsalg.OrdreOversikt.FinnFakturanrFraOrdrenr("934199", server))
        ' The final digit is left open in the pattern, so only the part before it is checked.
        Assert.Matches("^0934010934501\d$", Bilsalg.OrdreOversikt.FinnKidForBilfaktura("934501", "93401", "01", server))
        Assert.Equal("", Bilsalg.OrdreOversikt.FinnKidForBilfaktura("934599", "93401", "01", server))
        ' Open orders and offers (BHEAD, BDET).
        k = "ponrfb, ptypfb, pknrfb, pregfb, podtfb, psqtfb"
        Rad(server, "D.BHEAD", k, 934201, "T", 93401, "SLJ34", 20250301, 1)
        Rad(server, "D.BHEAD", k, 934202, "F", 93401, "SLJ34", 20250302, 1)
        Rad(server, "D.BHEAD", k, 934203, "C", 93401, "SLJ34", 20250303, 1)
        ' BDET rows are cleared here because Rad only inserts.
        Exec(server, "delete from qs36f.""D.BDET"" where qonrfb between 934201 and 934203")
        Rad(server, "D.BDET", "qonrfb, qseqfb, qtotfb", 934201, 1, 199000)
        ' Only the T head counts as an offer, with its sum from BDET.
        Assert.Equal({"934201|20250301|199000,00|Ordre Kunde"}, Bilsalg.OrdreOversikt.HentBilTilbudOrdrer("SLJ34", "93401", server).Select(Function(x) x.Ordrenr & "|" & x.Ordredato & "|" & x.Ordresum & "|" & x.Kundenavn))
        ' The F and C heads, newest first.
        Assert.Equal({"934203", "934202"}, Bilsalg.OrdreOversikt.UoppgjorteOrdrer("SLJ34", "", server).Select(Function(x) x.Ordrenr))
        Assert.Equal(2, Bilsalg.OrdreOversikt.UoppgjorteOrdrer("", "93401", server).Count)
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J35_OrderPrintoutAsText()
        Dim server = Connect()
        ' Time lines and order lines are removed before their order.
        Exec(server, "delete from ixnera.tidlinje where ordrenr = 935100")
        Exec(server, "delete from ixnera.ordrelinje where ordrenr = 935100")
        Exec(server, "delete from ixnera.ordre where ordrenr = 935100")
        Kunde(server, 93501, "Print Kunde")
        Exec(server, "insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr, beskrivelse) values (935100, 93501, 93501, 'SLJ35', 'Service')")
        ' Operation, part and text lines, in sequence order.
        Exec(server, "insert into ixnera.ordrelinje (ordrenr, datalinjenr, sekvensnr, linjetype, tekst, delenr, antall, pris, opkode) values " &
                     "(935100, 1, 1, 'A', 'Skift olje', '', 1, 0, 'OP1'), (935100, 2, 2, 'D', 'Oljefilter', 'F100', 1, 189.5, ''), (935100, 3, 3, 'T', 'Kunden venter', '', 0, 0, '')")
        Exec(server, "insert into ixnera.tidlinje (ordrenr, datalinjenr, sekvensnr, mekanikernr, timer_effektiv, dato) values (935100, 1, 1, '12', 1.5, current_date)")
        Dim tekst = Prints.OrderPrint.GetOrderPrint("935100", server, False, True)
        Dim linjer = tekst.Split({vbCrLf}, StringSplitOptions.None)
        ' Compression drops the blank lines above the first rule and keeps those after it; marker lines are left out.
        Assert.Equal({"Arbeidsordre 935100", "Kunde: 93501 Print Kunde", "Regnr: SLJ35", "Service", New String("-"c, 50),
                      "Skift olje".PadRight(40) & "1,00 x 0,00", "  12 1,50 t", "Oljefilter".PadRight(40) & "1,00 x 189,50",
                      "Kunden venter", New String("-"c, 50), "", ""}, linjer)
        ' With the first flag true, the time lines are left out.
        Assert.DoesNotContain("  12 1,50 t", Prints.OrderPrint.GetOrderPrint("935100", server, True).Split({vbCrLf}, StringSplitOptions.None))
        Dim obnezo = Prints.OrderPrint.GetOrderPrintObnezo("935100", server).Split({vbCrLf}, StringSplitOptions.None)
        ' Fourteen lines, and none of them is the operation marker.
        Assert.Equal(14, obnezo.Length)
        Assert.DoesNotContain("  *Operasjon", obnezo)
        ' An unknown order gives an empty text, not an error.
        Assert.Equal("", Prints.OrderPrint.GetOrderPrint("935199", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SL_J36_SupplierRegister()
        Dim server = Connect()
        ' Removes every supplier from 93600 up, so the next free number is known.
        Exec(server, "delete from qs36f.""D.RESKL"" where rktofrl >= 93600")
        Rad(server, "D.RESKL", "rktofrl, rnvnfrl", 93600, "Finnes Fra Før")
        ' The next number is one above the highest used.
        Assert.Equal(93601, Shop.Leverandor.NesteLeverandorNummer(server))
        Assert.True(Shop.Leverandor.LeverandorNummerLedig(93601, server))
        Dim lev As New Shop.Leverandor With {.LevNr = "93601", .LevNavn = " Bildeler AS ", .LevAdresse = "Delveien 1", .LevEpost = "post@bildeler.no"}
        lev.Opprett(server)
        Assert.False(Shop.Leverandor.LeverandorNummerLedig(93601, server))
        Dim l = Shop.Leverandor.Leveandorliste(server).Single(Function(x) x.LevNr = "93601")
        Assert.Equal("Bildeler AS|Delveien 1|post@bildeler.no", l.LevNavn.Trim & "|" & l.LevAdresse.Trim & "|" & l.LevEpost.Trim)
        l.LevNavn = "Aabil Deler AS"
        l.LevTelefonMobil = "41234567"
        l.Lagre(server)
        ' The autocomplete entry is the number, " - " and the name as saved by Lagre.
        Assert.Contains("93601 - Aabil Deler AS", Shop.Leverandor.LeverandorAutoCompListe(server).Cast(Of String))
        Assert.Equal(93602, Shop.Leverandor.NesteLeverandorNummer(server))
        ' Deregistering only marks the row: the number stays taken, lists leave it out unless asked.
        l.Slett(server)
        Assert.Equal(93602, Shop.Leverandor.NesteLeverandorNummer(server))
        Assert.False(Shop.Leverandor.LeverandorNummerLedig(93601, server))
        Assert.DoesNotContain(Shop.Leverandor.Leveandorliste(server), Function(x) x.LevNr = "93601")
        Assert.True(Shop.Leverandor.Leveandorliste(server, True).Single(Function(x) x.LevNr = "93601").LevUtmeldt)
        ' Tilbakefor puts the supplier back in the list, and the mobile number saved before
        ' deregistration is still there.
        l.Tilbakefor(server)
        Assert.Equal("41234567", Shop.Leverandor.Leveandorliste(server).Single(Function(x) x.LevNr = "93601").LevTelefonMobil.Trim)
        server.Close()
    End Sub
End Class
