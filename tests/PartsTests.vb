Imports RentaTec.Iseries
Imports RentaTec.SQL.QUERIES

''' <summary>Test rows for the parts and stock jobs: parts (VARE), stock rows (LAGER), the part's stored dlp206R fields.</summary>
Friend Module PartRows
    ''' <summary>A part with its text, brand and sales price, without stock rows, barcodes, kits or references.</summary>
    Sub SetPart(server As Server, nr As String, tekst As String, merke As String, pris As Decimal)
        ' Clears every table that can hold rows for the number, so the part starts with no stock,
        ' barcodes, kit lines, referrals, movements or orders left by earlier runs.
        For Each setning In {"delete from qs36f.""D.VARE"" where vvnrff=?", "delete from qs36f.""D.LAGER"" where lvnrfv=?",
                         "delete from ixnera.delefelt where delenr=?", "delete from qs36f.""D.VEAN"" where cvnrff=?",
                         "delete from qs36f.""D.VARM"" where mfvnfv=?", "delete from qs36f.""D.ALTN"" where avnrff=?",
                         "delete from ixnera.henvisning where fra=?", "delete from ixnera.lagerbevegelse where delenr=?",
                         "delete from qs36f.""D.REST"" where evnrfv=?", "delete from qs36f.""D.BESTR"" where ovnrfv=?"}
            Exec(server, setning, nr)
        Next
        ' The part number is written to both vvnrff and vsorff.
        Exec(server, "insert into qs36f.""D.VARE"" (vvnrff, vtxtff, vmrkff, vsprff, vsorff) values (?,?,?,?,?)", nr, tekst, merke, pris, nr)
    End Sub

    ''' <summary>A stock row of a part in a store.</summary>
    Sub SetStock(server As Server, nr As String, lager As Integer, beholdning As Decimal, plass As String, Optional kost As Decimal = 0)
        ' lsbdfv is set to today as yyyyMMdd, so a KjopSolgtFor cutoff in the past leaves the row
        ' out unless a test moves the date back.
        Exec(server, "insert into qs36f.""D.LAGER"" (lvnrfv, llnrfv, lbehfv, llplfv, lkstfv, lsbdfv) values (?,?,?,?,?,?)",
             nr, lager, beholdning, plass, kost, Date.Today.ToString("yyyyMMdd"))
    End Sub

    ''' <summary>dlp206R fields (1-based position, value) of a part in a store, as the part record stores them.</summary>
    Sub SetFields(server As Server, nr As String, lager As Integer, ParamArray felt() As Object)
        ' One empty string for each of the 34 fields. Each (position, value) pair then fills one
        ' slot, so SetFields(…, 11, "PG1", 26, "91603") sets f(10) and f(25) and leaves the rest
        ' empty.
        Dim f = Enumerable.Repeat("", 34).ToArray
        ' felt is read in pairs. An odd count makes felt(i + 1) index past the end.
        For i = 0 To felt.Length - 1 Step 2
            f(CInt(felt(i)) - 1) = CStr(felt(i + 1))
        Next
        ' The old row for this part and store is removed first, so each (delenr, lagernr) keeps a
        ' single field row.
        Exec(server, "delete from ixnera.delefelt where delenr=? and lagernr=?", nr, lager)
        ' The fields travel as one "|"-joined string that string_to_array splits back into an
        ' array. A value that contains "|" would therefore become more than one element.
        Exec(server, "insert into ixnera.delefelt values (?, ?, string_to_array(?, '|'))", nr, lager, String.Join("|", f))
    End Sub

    ''' <summary>The stock list as a print controller runs it (no printer here): begin, pages while more, end.
    ''' SistSide holds the last page printed.</summary>
    Class Liste
        Inherits Inventory.BeholdningslisteVarer
        ''' <summary>
        ''' The 1100 × 850 size is used both for the page and margin rectangles in SkrivUt and for
        ''' the comparison bitmap in Viser.
        ''' </summary>
        ReadOnly Property SistSide As New Drawing.Bitmap(1100, 850)
        Function SkrivUt() As Integer
            Dim sider = 0
            ' One Graphics is reused and cleared to white before each page, so only the last page
            ' drawn survives in SistSide.
            Using g = Drawing.Graphics.FromImage(SistSide)
                OnBeginPrint(New Drawing.Printing.PrintEventArgs)
                Dim side As Drawing.Printing.PrintPageEventArgs
                Do
                    g.Clear(Drawing.Color.White)
                    ' A fresh PrintPageEventArgs starts with HasMorePages false, so the loop ends
                    ' unless OnPrintPage asks for another page.
                    side = New Drawing.Printing.PrintPageEventArgs(g, New Drawing.Rectangle(0, 0, 1100, 850), New Drawing.Rectangle(0, 0, 1100, 850), DefaultPageSettings)
                    OnPrintPage(side)
                    sider += 1
                Loop While side.HasMorePages
                OnEndPrint(New Drawing.Printing.PrintEventArgs)
            End Using
            ' Returns how many times OnPrintPage ran, including the last page.
            Return sider
        End Function

        ''' <summary>Whether the last page shows the text at y as the list draws its column headings.</summary>
        Function Viser(tekst As String, y As Integer) As Boolean
            ' Draws the expected text on a blank page of the same size, in Arial 9 bold at the
            ' same y.
            Using ventet As New Drawing.Bitmap(1100, 850), g = Drawing.Graphics.FromImage(ventet), f As New Drawing.Font("Arial", 9, Drawing.FontStyle.Bold)
                g.Clear(Drawing.Color.White)
                g.DrawString(tekst, f, Drawing.Brushes.Black, 0, y)
                ' Compares a band 25 pixels high and the full 1100 pixels wide, starting at y.
                ' Index i maps to column i Mod 1100 and row y + i \ 1100, so i = 2201 checks x 1
                ' on row y + 2. Any other ink in the band fails the match, and y must stay at or
                ' below 825.
                Return Enumerable.Range(0, 1100 * 25).All(Function(i) ventet.GetPixel(i Mod 1100, y + i \ 1100).ToArgb = SistSide.GetPixel(i Mod 1100, y + i \ 1100).ToArgb)
            End Using
        End Function
    End Class

    Function Stock(server As Server, nr As String, Optional lager As Integer = 1) As Decimal
        ' Reads lbehfv for the part in the given store, which is store 1 unless another is passed.
        Return CDec(Scalar(server, "select lbehfv from qs36f.""D.LAGER"" where lvnrfv=? and llnrfv=?", nr, lager))
    End Function
End Module

''' <summary>Parts: record, note, stock lists, sales history, barcodes, kits, references, quick lookup and
''' alternative numbers.</summary>
Public Class PartsTests

    <Fact>
    Public Sub SP_J34_PartRecordCreatedReadSavedAndDeleted()
        Dim server = Connect()
        ' SetPart clears the related tables for SP16-100 only. Its VARE row and the rows of
        ' SP16-101 are then removed so that NewPart creates both parts from nothing.
        SetPart(server, "SP16-100", "x", "", 0)
        Exec(server, "delete from qs36f.""D.VARE"" where vvnrff in ('SP16-100', 'SP16-101')")
        Exec(server, "delete from qs36f.""D.LAGER"" where lvnrfv = 'SP16-101'")
        Dim code = ""
        For Each nr In {"SP16-100", "SP16-101"}
            Dim p As New Part With {.Partnr = nr, .Text = "Oljefilter " & nr, .Brandcode = "VOL", .SalesPrice = "189,50", .NettoPrice = "95",
                .Unit = "STK", .Storenr = "01", .Storeroom = "A-12", .Costprice = "101,25", .Bestpunkt = "4", .Bestant = "10"}
            ' NewPart reports through code: "00" on success. A new part gets today's date as
            ' yyMMdd for its price update date.
            p.NewPart(server, code)
            Assert.Equal("00", code)
            Assert.Equal(Date.Today.ToString("yyMMdd"), p.PriceUpdateDate)
        Next
        ' A number that is already a part is refused.
        Dim dup As New Part With {.Partnr = "SP16-100", .Text = "Annen", .Storenr = "01"}
        dup.NewPart(server, code)
        ' "51" is the code for a part number that already exists.
        Assert.Equal("51", code)

        Dim read = Part.GetPart("SP16-100", server, code)
        Assert.Equal("00", code)
        ' The sales price comes back as "189,5" with the trailing zero dropped, and the store
        ' comes back as the two-digit "01".
        Assert.Equal({"SP16-100", "Oljefilter SP16-100", "STK", "VOL", "95", "189,5", "01", "A-12", "101,25", "4", "10"},
                     {read.Partnr, read.Text, read.Unit, read.Brandcode, read.NettoPrice, read.SalesPrice, read.Storenr, read.Storeroom,
                      read.Costprice, read.Bestpunkt, read.Bestant})
        ' Backdates field 8 directly in the table. The asserts below show that PriceUpdateDate
        ' reads this field.
        Exec(server, "update ixnera.delefelt set felt[8] = '010101' where delenr = 'SP16-100'")
        read.Text = "Oljefilter ny"
        read.Save(server, code)
        ' Saving with only the text changed leaves the backdated price date as it was.
        Assert.Equal({"00", "010101"}, {code, read.PriceUpdateDate})
        read.SalesPrice = "199"
        read.Save(server, code)
        ' Changing the sales price moves the price update date back to today.
        Assert.Equal(Date.Today.ToString("yyMMdd"), read.PriceUpdateDate)
        ' The store-query read for store "1" sees the text and price just saved.
        Dim sporring = Part.GetPartLagersporring("SP16-100", server, code, "1")
        Assert.Equal({"Oljefilter ny", "199", "00"}, {sporring.Text, sporring.SalesPrice, code})

        ' Delete returns its code instead of setting a ByRef argument. Deleting one part leaves
        ' the other part readable.
        Assert.Equal("00", read.Delete(server))
        Part.GetPart("SP16-100", server, code)
        Assert.Equal("51", code)
        Assert.Equal("SP16-101", Part.GetPart("SP16-101", server, code).Partnr)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J35_PartNotes()
        Dim server = Connect()
        ' Removes notes left from earlier runs so that the part without a note really has none.
        Exec(server, "delete from ixnera.deleinfo where delenr like 'SP16-11%'")
        Dim a As New Part With {.Partnr = "SP16-110"}, b As New Part With {.Partnr = "SP16-111"}, c As New Part With {.Partnr = "SP16-112"}
        a.UpdateInfo("Selges bare i par", server)
        b.UpdateInfo("Utgått, se SP16-110", server)
        a.UpdateInfo("Selges i par", server)
        ' The second UpdateInfo replaces the first note rather than adding to it. A part with no
        ' note gives "".
        Assert.Equal({"Selges i par", "Utgått, se SP16-110", ""}, {a.FetchInfo(server), b.FetchInfo(server), c.FetchInfo(server)})
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J36_StockListFixedAndFiltered()
        Dim server = Connect()
        SetPart(server, "SP16-120", "Tennplugg", "VOL", 59)
        SetStock(server, "SP16-120", 1, 12, "B-01", 30)
        SetStock(server, "SP16-120", 2, 3, "C-01", 30)
        SetPart(server, "SP16-121", "Viskerblad", "FOR", 129)
        SetStock(server, "SP16-121", 1, 2.5D, "B-07", 70)
        SetPart(server, "SP16-122", "Lyspære", "VOL", 15)
        SetStock(server, "SP16-122", 1, 0, "B-02")
        ' Without options, the list holds only the store 1 rows with stock. The store 2 row of
        ' SP16-120 and the zero-stock SP16-122 are left out. Decimals print with a comma here, as
        ' in "2,5".
        Dim fast = Part.HentBeholdningsliste(server).Where(Function(l) l.Varenr.StartsWith("SP16-12")).ToList
        Assert.Equal({"SP16-120 1 12 59 30 B-01", "SP16-121 1 2,5 129 70 B-07"},
                     fast.Select(Function(l) String.Join(" ", l.Varenr, l.Lagernr, l.Beholdning, l.Salgspris, l.Kostpris, l.Lagerplass)).OrderBy(Function(s) s))
        ' Brand, store range either way round, location range (its upper bound taking in C-01) and a minimum stock.
        Dim valg As New Part.BeholdningslisteValg With {.Merke = "VOL", .Lagernr = "2", .LagernrTil = "1", .LokaliseringFra = "b-00", .LokaliseringTil = "C", .MinBeh = 2.5D}
        Dim filtrert = Part.HentBeholdningsliste(server, valg).Where(Function(l) l.Varenr.StartsWith("SP16-12")).ToList
        ' SP16-121 falls out on brand and SP16-122 on stock. Both stores of SP16-120 pass, with 12
        ' and 3 at or above the 2.5 minimum, even though the store range is given backwards.
        Assert.Equal({"SP16-120/1", "SP16-120/2"}, filtrert.Select(Function(l) l.Varenr & "/" & l.Lagernr).OrderBy(Function(s) s))
        ' Bought or sold before a day: the stock moved since then drops out.
        Exec(server, "update qs36f.""D.LAGER"" set lsbdfv = 20240215 where lvnrfv = 'SP16-120' and llnrfv = 1")
        valg.KjopSolgtFor = New Date(2024, 3, 1)
        ' The store 1 row, now dated 15 Feb 2024, is before the 1 Mar cutoff and stays in. The
        ' store 2 row is dated today and drops out.
        Assert.Equal({"SP16-120/1"}, Part.HentBeholdningsliste(server, valg).Where(Function(l) l.Varenr.StartsWith("SP16-12")).Select(Function(l) l.Varenr & "/" & l.Lagernr))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J37_PrintedStockListReadsItsOwnConnection()
        Dim server = Connect()
        SetPart(server, "SP16-130", "Bremsekloss", "SPX", 450)
        SetStock(server, "SP16-130", 1, 4, "D-01", 200)
        SetPart(server, "SP16-131", "Bremsekloss bak", "SPX", 350)
        SetStock(server, "SP16-131", 1, 0.5D, "D-02", 150)
        SetPart(server, "SP16-132", "Bremseskive", "SPX", 900)
        SetStock(server, "SP16-132", 1, 2, "D-03", 612.5D)
        For i = 1 To 50
            SetPart(server, "SP16-2" & i.ToString("00"), "Filter", "SPY", 10)
            SetStock(server, "SP16-2" & i.ToString("00"), 1, 1, "E-01", 5)
        Next
        ' The test connection is closed before printing, so the list can only read through the
        ' address, user and password set on it.
        server.Close()
        Dim liste As New Liste With {.ServerAdresse = StandIn.Address, .ServerBrukernavn = StandIn.UserId,
            .ServerPassord = StandIn.Password, .MinBeholdning = "1", .Merke = "SPX"}
        ' One page of rows (the two parts with at least 1 in stock), then the totals page with their values.
        Assert.Equal(2, liste.SkrivUt())
        ' Cost value is 4 × 200 + 2 × 612.5 = 800 + 1225 = 2025,00. The totals lines are drawn at
        ' y 50 and y 80.
        Assert.True(liste.Viser("Selekterte/utskrevede varers verdi etter kostpris:" & vbTab & "2025,00" & vbTab & "Ekskl. mva.", 50))
        ' Sales value is 4 × 450 + 2 × 900 = 1800 + 1800 = 3600,00.
        Assert.True(liste.Viser("Selekterte/utskrevede varers verdi etter utsalgspris:" & vbTab & "3600,00" & vbTab & "Ekskl. mva.", 80))
        ' At most 3 in stock: the part with 4 drops out.
        liste.MaksBeholdning = "3"
        Assert.Equal(2, liste.SkrivUt())
        ' Only SP16-132 is left, worth 2 × 612.5 = 1225,00 at cost.
        Assert.True(liste.Viser("Selekterte/utskrevede varers verdi etter kostpris:" & vbTab & "1225,00" & vbTab & "Ekskl. mva.", 50))
        ' Clears the maximum so the next run is limited by the minimum alone.
        liste.MaksBeholdning = ""
        ' Exactly one full page of rows: the totals page still follows.
        liste.Merke = "SPY"
        Assert.Equal(2, liste.SkrivUt())
        ' Fifty SPY parts, each with 1 in stock at a cost of 5, give 250,00.
        Assert.True(liste.Viser("Selekterte/utskrevede varers verdi etter kostpris:" & vbTab & "250,00" & vbTab & "Ekskl. mva.", 50))
    End Sub

    <Fact>
    Public Sub SP_J38_SalesHistoryOfPartPerCustomer()
        Dim server = Connect()
        ' Removes the order lines, order heads and customer left by earlier runs, so the history
        ' holds only the rows inserted here.
        Exec(server, "delete from qs36f.""D.DHDT"" where qonrfv in (9160001, 9160002, 9160003)")
        Exec(server, "delete from qs36f.""D.DHHD"" where ponrfv in (9160001, 9160002, 9160003)")
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr = 916001")
        ' Only customer 916001 gets a name row, so only its lines have a Kundenavn to check.
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (916001, 'Kari Kunde')")
        Exec(server, "insert into qs36f.""D.DHHD"" (ponrfv, pknrfv, pfnrfv, pfdtfv) values (9160001, 916001, 9161001, 20240105), " &
             "(9160002, 916002, 9161002, 20240210), (9160003, 916001, 9161003, 20240301)")
        Exec(server, "insert into qs36f.""D.DHDT"" (qonrfv, qvnrfv, qlevfv, qkodfv) values (9160001, 'SP16-140', 2, ''), " &
             "(9160002, 'SP16-140', 1, ''), (9160003, 'SP16-140', 5, 'U')")
        ' An empty customer number returns lines for every customer. Here that is all three
        ' orders, ordered by date with the newest first.
        Dim alle = Part.HentSalgshistorikk("SP16-140", "", server)
        ' Newest first, deleted lines too (the code always asks for them).
        Assert.Equal({"9160003 916001 5 9161003 20240301 U", "9160002 916002 1 9161002 20240210 ", "9160001 916001 2 9161001 20240105 "},
                     alle.Select(Function(l) String.Join(" ", l.Ordrenr, l.Kundenr, l.Antall, l.Fakturanr, l.Timestamp, l.Utmeldtkode)))
        ' Filtering on customer 916001 keeps its two orders and fills in the name from D.RESK.
        Assert.Equal({"Kari Kunde", "Kari Kunde"}, Part.HentSalgshistorikk("SP16-140", "916001", server).Select(Function(l) l.Kundenavn))
        ' A part with no sales gives an empty list, not Nothing.
        Assert.Empty(Part.HentSalgshistorikk("SP16-149", "", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J39_BarcodesLookedUpAndUpdated()
        Dim server = Connect()
        SetPart(server, "SP16-150", "Pære", "", 10)
        SetPart(server, "SP16-151", "Sikring", "", 5)
        ' Clears barcodes starting with 7016, so that the lookups below see only the rows made
        ' here.
        Exec(server, "delete from qs36f.""D.VEAN"" where ceanff like '7016%'")
        Dim p As New Part With {.Partnr = "SP16-150"}
        p.OppdaterEAN("7016000000011", server)
        Part.OppdaterEAN("SP16-151", "7016000000028", server)
        ' When the part has no barcode row, both updates create one. SjekEAN returns the part
        ' number padded, hence the Trim, and returns "" for an unknown barcode.
        Assert.Equal({"SP16-150", "SP16-151", ""}, {Part.SjekEAN("7016000000011", server).Trim, Part.SjekEAN("7016000000028", server).Trim, Part.SjekEAN("7016999", server)})
        ' The instance update changes the row it read; the shared one every row of the part.
        Exec(server, "insert into qs36f.""D.VEAN"" (ceanff, cvnrff) values ('7016000000035', 'SP16-150'), ('7016000000042', 'SP16-151')")
        p.OppdaterEAN("7016000000059", server)
        ' The instance replaced the barcode it had set earlier with ...059 and left ...035 alone,
        ' so the part keeps two rows.
        Assert.Equal(2L, Scalar(server, "select count(*) from qs36f.""D.VEAN"" where cvnrff = 'SP16-150' and ceanff in ('7016000000059', '7016000000035')"))
        Part.OppdaterEAN("SP16-151", "7016000000066", server)
        ' The shared update rewrote both rows of SP16-151, so two rows now hold ...066.
        Assert.Equal(2L, Scalar(server, "select count(*) from qs36f.""D.VEAN"" where cvnrff = 'SP16-151' and ceanff = '7016000000066'"))
        Assert.Equal("7016000000066", Part.EAN("SP16-151", server).Trim)
        ' A part with no barcode row gives "".
        Assert.Equal("", New Part With {.Partnr = "SP16-152"}.EAN(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J40_KitsBuiltListedAndRead()
        Dim server = Connect()
        SetPart(server, "SP16-160", "Servicesett", "", 990)
        SetPart(server, "SP16-161", "Oljefilter", "", 120)
        SetStock(server, "SP16-161", 1, 6, "A-01")
        SetPart(server, "SP16-162", "Luftfilter", "", 210)
        Assert.Equal("00", Part.LeggTilDelepakke("SP16-160", "SP16-161", "1", server))
        Assert.Equal("00", Part.LeggTilDelepakke("SP16-160", "SP16-162", "2", server))
        ' "51" when the part to be added to the kit does not exist.
        Assert.Equal("51", Part.LeggTilDelepakke("SP16-160", "SP16-169", "1", server))
        Assert.Equal("00", Part.LeggTilDelepakke("SP16-160", "SP16-162", "3", server, "2"))
        Dim pakke = Part.DelepakkeListe(server).Single(Function(k) k.Delepakkenr = "SP16-160")
        ' Quantities are trimmed of zeros and separators for comparison, so "3,00" becomes "3".
        Assert.Equal({"1 SP16-161 1", "2 SP16-162 3"}, pakke.Deler.Select(Function(d) String.Join(" ", d.Sekvens, d.Varenr, d.Antall.Trim("0"c, "."c, ","c))))
        Dim lest = Part.HentDelepakke("SP16-160", server)
        ' HentDelepakke adds each part's text, location, stock and store. SP16-162 has no stock
        ' row, so its location and store are blank and its stock is 0.
        Assert.Equal({"SP16-161 Oljefilter A-01 6 1 1 1", "SP16-162 Luftfilter  0  3 2"},
                     lest.Deler.Select(Function(d) String.Join(" ", d.Varenr, d.Varetekst, d.Lagerplass, d.Beholdning, d.Lager, d.Antall, d.Sekvens)))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J41_ReferralsListedAndQuantityAndStoreNotSwapped()
        Dim server = Connect()
        SetPart(server, "SP16-170", "Filter gml", "", 100)
        SetStock(server, "SP16-170", 1, 2, "A-01")
        SetPart(server, "SP16-171", "Filter", "", 110)
        SetStock(server, "SP16-171", 1, 7, "A-02")
        SetPart(server, "SP16-172", "Filter ny", "", 120)
        ' Makes a chain of referrals from SP16-170 to SP16-171 and from SP16-171 to SP16-172.
        Exec(server, "insert into ixnera.henvisning values ('SP16-170', 'SP16-171'), ('SP16-171', 'SP16-172')")
        Dim liste = Part.HentHenvisningsliste("SP16-170", server)
        ' The list starts with the part asked for and follows the chain. SP16-172 has no stock row
        ' and shows a blank location, 0 stock and a blank store.
        Assert.Equal({"SP16-170 A-01 2 1", "SP16-171 A-02 7 1", "SP16-172  0 "},
                     liste.Select(Function(h) String.Join(" ", h.Varenr, h.Lagerplass, h.Beholdning, h.Lager)))
        Dim info = Part.HentHenvisningsInfo("SP16-170", "3", server)
        ' The quantity asked for is echoed back as "3". Stores come back with two digits, and the
        ' available amounts are the stock held: 2 for the part and 7 for the first referral.
        Assert.Equal({"Filter gml", "3", "01", "2", "SP16-171", "Filter", "01", "7", "SP16-172", "Filter ny", "00"},
                     {info.Tekst, info.Antall, info.Lagernr, info.DispAntall, info.Henvisning1, info.Henvisning1Tekst, info.Henvisning1Lagernr,
                      info.Henvisning1DispAntall, info.Henvisning2, info.Henvisning2Tekst, info.Retur})
        ' "51" for a part that does not exist.
        Assert.Equal("51", Part.HentHenvisningsInfo("SP16-179", "1", server).Retur)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J42_QuickLookupOfPartPriceAndStock()
        Dim server = Connect()
        SetPart(server, "SP16-180", "Hjulbolt", "VOL", 12.5D)
        ' Sets the two sales channel codes that the quick search returns.
        Exec(server, "update qs36f.""D.VARE"" set vvkaff = 'E1', vvkiff = 'I1' where vvnrff = 'SP16-180'")
        SetStock(server, "SP16-180", 1, 40, "E-01")
        SetStock(server, "SP16-180", 2, 8, "E-02")
        Dim q = InventoryQry.PartQuickSearch("SP16-180", server)
        ' The price is compared after replacing a comma with a point, so the test passes whichever
        ' decimal separator the culture uses. It always has two decimals.
        Assert.Equal({"SP16-180", "Hjulbolt", "VOL", "12.50", "E1", "I1"}, {q.Partnr, q.Parttext, q.Merke, q.Salgspris.Replace(",", "."), q.SalgskanalEksternVerksted, q.SalgskanalInternVerksted})
        ' An unknown part still returns an object, but with Partnr left as Nothing.
        Assert.Null(InventoryQry.PartQuickSearch("SP16-189", server).Partnr)
        Assert.Equal("12.50", InventoryQry.PartQuickPriceSearch("SP16-180", server).Replace(",", "."))
        ' The result is 40, the stock of store 1, not 48, the total of both stores.
        Assert.Equal("40.00", InventoryQry.PartQuickBeholdningSearch("SP16-180", server).Replace(",", "."))
        ' An unknown part gives the plain "0".
        Assert.Equal("0", InventoryQry.PartQuickBeholdningSearch("SP16-189", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J43_AlternativeNumbersAddedListedAndDeleted()
        Dim server = Connect()
        SetPart(server, "SP16-190", "Bremseskive", "", 800)
        SetPart(server, "SP16-191", "Bremseskive alt. A", "", 700)
        SetStock(server, "SP16-191", 1, 1, "F-01")
        SetPart(server, "SP16-192", "Bremseskive alt. B", "", 650)
        SetStock(server, "SP16-192", 1, 1, "F-02")
        Dim a = InventoryManager.AlternativtNr.LeggTilAlternativtNr("SP16-190", "SP16-191", server)
        Dim b = InventoryManager.AlternativtNr.LeggTilAlternativtNr("SP16-190", "SP16-192", server)
        ' Sequences are handed out in order, 1 then 2. Text is the alternative part's own text.
        Assert.Equal({"Bremseskive alt. A", "1", "2"}, {a.Text, a.DbSequence, b.DbSequence})
        ' The main part's vseqff holds the highest sequence given out so far.
        Assert.Equal(2D, CDec(Scalar(server, "select vseqff from qs36f.""D.VARE"" where vvnrff = 'SP16-190'")))
        Dim liste = InventoryManager.AlternativtNr.AlternativtNrListe("SP16-190", server)
        Assert.Equal({"1 SP16-191 Bremseskive alt. A", "2 SP16-192 Bremseskive alt. B"}, liste.Select(Function(x) String.Join(" ", x.DbSequence, x.Varenr, x.Text)))
        ' Deletes the second alternative, SP16-192.
        liste(1).Slett(server)
        Assert.Equal({"SP16-191"}, InventoryManager.AlternativtNr.AlternativtNrListe("SP16-190", server).Select(Function(x) x.Varenr))
        ' After the deletion, vsmnff on the main part holds 1.
        Assert.Equal(1D, CDec(Scalar(server, "select vsmnff from qs36f.""D.VARE"" where vvnrff = 'SP16-190'")))
        ' A part with no alternatives gives an empty list.
        Assert.Empty(InventoryManager.AlternativtNr.AlternativtNrListe("SP16-199", server))
        server.Close()
    End Sub
End Class
