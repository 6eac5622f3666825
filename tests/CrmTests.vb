Imports RentaTec.CRM
Imports Ov = RentaTec.Iseries.Server.OppdateringsValg

''' <summary>
''' CRM lists and PKK recall. Customers 9700-9799 and vehicles CT97* are this class's own keys.
''' </summary>
Public Class CrmTests

    ' Signs on, clears this class's vehicles and adds two customers.
    Private Shared Function Start() As Iseries.Server
        Dim server = Connect()
        ' Clears this class's vehicles and its whole customer range before inserting, so a rerun
        ' meets no duplicate keys. Customer 9799 is left without a customer row, which CT_J31
        ' relies on.
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb like 'CT97%'")
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr between 9700 and 9799")
        ' Only 9701 and 9702 get customer rows. Their name, post code and place are what the list
        ' assertions below read back.
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr, radrfr, rpnrfr, rpadfr, rtl3fr) values " &
             "(9701, 'Kari Nordmann', 'Gata 1', '0150', '0150 OSLO', '99887766'), (9702, 'Per Hansen', 'Veien 2', '5003', '5003 BERGEN', '41234567')")
        Return server
    End Function

    ' A vehicle of the owner; dates as the register keeps them (yyyymmdd, 0 for none).
    Private Shared Sub Bil(server As Iseries.Server, regnr As String, eier As Integer, merke As String, klass As String, freg As Date,
                           besok As Date, nesteService As Date, km As Integer)
        ' Nothing for a Date is its default value, so an omitted date is written as "0". Any other
        ' date becomes eight digits: year, month, day.
        Dim ymd = Function(d As Date) If(d = Nothing, "0", d.ToString("yyyyMMdd"))
        ' The placeholders follow the column list. The model code is fixed to M1, its description
        ' is the brand plus " M1", and the registration year goes to bmarfb next to the full
        ' registration date.
        Exec(server, "insert into qs36f.""D.BREG"" (bregfb, benrfb, bmrkfb, bmkdfb, bmbtfb, bmarfb, bfrgfb, bsvbfb, bbdtfb, bkmsfb, bklkfb) " &
             "values (?, ?, ?, 'M1', ?, ?, ?, ?, ?, ?, ?)", regnr, eier, merke, merke & " M1", freg.Year, ymd(freg), ymd(besok), ymd(nesteService), km, klass)
    End Sub

    ''' <summary>
    ''' Builds the selection list, then shows that it is a stored snapshot that changes only when it
    ''' is rebuilt.
    ''' </summary>
    <Fact>
    Public Sub CT_J31_ContactList()
        Dim server = Start()
        Bil(server, "CT97001", 9701, "AUDI", "P1", Today.AddYears(-3), Today.AddMonths(-14), Nothing, 50000)
        Bil(server, "CT97002", 9702, "BMW", "P1", Today.AddYears(-2), Today.AddMonths(-2), Nothing, 20000)
        ' Owner 9799 has no customer row, so the assertion below expects this vehicle to be
        ' missing from the list.
        Bil(server, "CT97003", 9799, "FORD", "P1", Today.AddYears(-2), Nothing, Nothing, 10000)
        Dim sel As New Sel_CRM
        ' The rebuild fills the stored list, and GetSelList then reads what was stored.
        sel.UpdateSelCrmList(server)
        Dim list = sel.GetSelList(server).Where(Function(i) i.regnr Like "CT97*")
        ' Months since the last visit follow from the dates given to Bil: AddMonths(-14) reads
        ' back as 14 and AddMonths(-2) as 2. The kilometre values pass through unchanged.
        Assert.Equal({"CT97001 9701 Kari Nordmann 0150 OSLO 0150 AUDI 14 50000", "CT97002 9702 Per Hansen 5003 BERGEN 5003 BMW 2 20000"},
                     list.Select(Function(i) String.Join(" ", i.regnr, i.kundenr, i.eiersnavn, i.poststed, i.postnr, i.bilmerke, i.mnd_siden_verkbes, i.siste_kmstand)))
        ' Code U on CT97002 leaves the count at two until the next rebuild. So GetSelList reads
        ' the stored list, not the register.
        Exec(server, "update qs36f.""D.BREG"" set bkodfb = 'U' where bregfb = 'CT97002'")
        Assert.Equal(2, sel.GetSelList(server).Where(Function(i) i.regnr Like "CT97*").Count)
        ' After the rebuild the vehicle marked U is dropped.
        sel.UpdateSelCrmList(server)
        Assert.Equal({"CT97001"}, sel.GetSelList(server).Where(Function(i) i.regnr Like "CT97*").Select(Function(i) i.regnr))
        server.Close()
    End Sub

    ''' <summary>
    ''' Stores the recall limits, builds the service list, then checks the generation status and the
    ''' reported period.
    ''' </summary>
    <Fact>
    Public Sub CT_J32_ServiceFollowUp()
        Dim server = Start()
        ' With limits of 0–30 days, 100000 km and 12 months: CT97001 is due in 10 days, CT97002
        ' has 120000 km, CT97003 was last visited 20 months ago, and CT97004 meets none of the
        ' limits.
        Bil(server, "CT97001", 9701, "AUDI", "P1", Today.AddYears(-3), Today.AddMonths(-5), Today.AddDays(10), 20000)
        Bil(server, "CT97002", 9702, "BMW", "P1", Today.AddYears(-2), Today.AddMonths(-2), Today.AddDays(200), 120000)
        Bil(server, "CT97003", 9702, "VOLVO", "P1", Today.AddYears(-5), Today.AddMonths(-20), Nothing, 30000)
        Bil(server, "CT97004", 9701, "AUDI", "P1", Today.AddYears(-1), Today.AddMonths(-1), Today.AddDays(300), 5000)
        Dim s As New Service_CRM
        Dim valg As New ServiceInnkallingsValg With {.DagerTilServiceFra = "0", .DagerTilServiceTil = "30", .MaksKm = "100000", .MaksMndSiden = "12"}
        Assert.Equal("00", s.Innkallingsvalg(Ov.Update, valg, server))
        ' A non-numeric kilometre limit is refused with "01". The fetch below shows that the
        ' earlier limits are still the stored ones.
        Assert.Equal("01", s.Innkallingsvalg(Ov.Update, New ServiceInnkallingsValg With {.MaksKm = "mange"}, server))
        Dim lest As New ServiceInnkallingsValg
        Assert.Equal("00", s.Innkallingsvalg(Ov.Fetch, lest, server))
        ' MerkeFra was never set, so it reads back empty.
        Assert.Equal({"0", "30", "100000", "12", ""}, {lest.DagerTilServiceFra, lest.DagerTilServiceTil, lest.MaksKm, lest.MaksMndSiden, lest.MerkeFra})
        s.UpdateServiceCustomers(server)
        ' An empty code returns the vehicles for every reason.
        Dim liste = s.GetServiceList("", server).Where(Function(r) r.Regnr Like "CT97*")
        ' The year follows Bil's dates: three years back for CT97001, two for CT97002 (one later)
        ' and five for CT97003 (two earlier).
        Dim aar = Today.AddYears(-3).Year
        ' The reason codes match the traced limits: 1 for the due date, 2 for the distance, 3 for
        ' the months since the visit. CT97004 is absent.
        Assert.Equal({$"CT97001 1 9701 Kari Nordmann 0150 OSLO 0150 {aar}", $"CT97002 2 9702 Per Hansen 5003 BERGEN 5003 {aar + 1}", $"CT97003 3 9702 Per Hansen 5003 BERGEN 5003 {aar - 2}"},
                     liste.Select(Function(r) String.Join(" ", r.Regnr, r.Aarsakskode, r.Kundenr, r.Navn, r.Poststed, r.Postnr, r.FregDatoAar)))
        ' Code "2" keeps only the distance reason.
        Assert.Equal({"CT97002"}, s.GetServiceList("2", server).Where(Function(r) r.Regnr Like "CT97*").Select(Function(r) r.Regnr))
        ' Removing the routine's status row makes the check report the list as not finished until
        ' GenererListe runs.
        Exec(server, "delete from ixnera.rutinestatus where rutine = 'DGH200H'")
        Assert.False(s.SjekkListeGenFerdig(server))
        Assert.Equal("00", s.GenererListe(server))
        Assert.True(s.SjekkListeGenFerdig(server))
        ' The period is month and year, MMyyyy. Month 13 is refused with "01" and leaves the first
        ' period stored, as the fetch shows.
        Assert.Equal("00", s.SettPeriode("012024", "062024", server))
        Assert.Equal("01", s.SettPeriode("132024", "062024", server))
        Dim p = s.HentInnmeldtPeriode(server)
        Assert.Equal({"012024", "062024"}, {p.Fra, p.Til})
        server.Close()
    End Sub

    ''' <summary>
    ''' Runs the PKK selection with brand range A–M and a three-month horizon, then reads the recall
    ''' list for each vehicle class.
    ''' </summary>
    <Fact>
    Public Sub CT_J33_PkkRecall()
        Dim server = Start()
        ' Clears the stored criteria of both programs and the run status, so the refused run below
        ' cannot read back data from an earlier run.
        Exec(server, "delete from ixnera.crm_lagret where program in ('DTP307R', 'DTP308R')")
        Exec(server, "delete from ixnera.rutinestatus where rutine = 'DGH230'")
        ' freg1 is four years back plus one month, so its four-year date lies one month ahead. eu2
        ' is two years back plus two months, so two years later falls two months ahead. Both are
        ' inside the three months.
        Dim freg1 = Today.AddYears(-4).AddMonths(1), eu2 = Today.AddYears(-2).AddMonths(2), besok1 = Today.AddMonths(-3)
        Bil(server, "CT97001", 9701, "AUDI", "P1", freg1, besok1, Nothing, 40000)
        Bil(server, "CT97002", 9702, "BMW", "P1", Today.AddYears(-10), Nothing, Nothing, 150000)
        ' CT97002 gets a control date, so its expected PKK date is that date plus two years, not a
        ' date from its ten-year-old registration.
        Exec(server, "update qs36f.""D.BREG"" set bksdfb = ? where bregfb = 'CT97002'", eu2.ToString("yyyyMMdd"))
        ' CT97003's four-year date is a year away. CT97004's brand starts with V, outside A–M.
        ' CT97005 is class P2, so only the P2 list should hold it.
        Bil(server, "CT97003", 9702, "FORD", "P1", Today.AddYears(-3), Nothing, Nothing, 30000)
        Bil(server, "CT97004", 9701, "VOLVO", "P1", freg1, Nothing, Nothing, 40000)
        Bil(server, "CT97005", 9701, "AUDI", "P2", freg1, Nothing, Nothing, 40000)
        Dim recall As New PKK
        Dim uv As New PKK.UtplukkValg With {.Utskriftskode = "P", .Epost = "J", .EpostAdresse = "verksted@lordevan.no"}
        ' "tre" is not a number, so nothing is stored and the status lookup below finds no status.
        recall.KjorPkkUtvelgelseKriterier(New PKK.PkkUtvelgelseKriterier With {.BilmerkeFra = "A", .BilmerkeTil = "M", .AntallMndTilInnkalling = "tre"}, uv, server)
        Assert.False(recall.HentPkkUtvelgelseKriterier(server).HarData)
        Assert.Null(PKK.CheckKjorStatus("QS36F", "D", server).Status)
        recall.KjorPkkUtvelgelseKriterier(New PKK.PkkUtvelgelseKriterier With {.BilmerkeFra = "A", .BilmerkeTil = "M", .AntallMndTilInnkalling = "3"}, uv, server)
        Dim k = recall.HentPkkUtvelgelseKriterier(server)
        ' HarData is turned into text so that all five values fit one string array.
        Assert.Equal({"True", "A", "M", "3", ""}, {k.HarData.ToString, k.BilmerkeFra, k.BilmerkeTil, k.AntallMndTilInnkalling, k.Postnr01Fra})
        ' After a valid run, the status row of routine DGH230 reads as finished.
        Dim status = PKK.CheckKjorStatus(SystemSettings.Sql_Read_Lib, SystemSettings.Sql_Read_Lib_Prefix, server)
        Assert.Equal({"DGH230", "Fullført", "LORDEVAN"}, {status.Rutine, status.Status, status.BrukerID})
        Dim utplukk = recall.HentPkkUtplukkValg(server)
        Assert.Equal({"P", "J", "verksted@lordevan.no"}, {utplukk.Utskriftskode, utplukk.Epost, utplukk.EpostAdresse})
        recall.UpdatePkkCustomers(server)
        ' The escaped slash keeps "/" as a literal separator in every culture. CT97002 has no
        ' visit date, which leaves the double space.
        Assert.Equal({$"CT97001 9701 {freg1.AddYears(4):dd\/MM\/yyyy} {besok1:dd\/MM\/yyyy} Kari Nordmann", $"CT97002 9702 {eu2.AddYears(2):dd\/MM\/yyyy}  Per Hansen"},
                     recall.GetPkkList("P1", server).Where(Function(r) r.Regnr Like "CT97*").Select(Function(r) String.Join(" ", r.Regnr, r.Custnr, r.PkkDate, r.SistVerkstedBesok, r.Name)))
        Assert.Equal({"CT97005"}, recall.GetPkkList("P2", server).Where(Function(r) r.Regnr Like "CT97*").Select(Function(r) r.Regnr))
        ' A badly formed row (a short last-visit date) reaches the caller instead of cutting the list short.
        Exec(server, "update ixnera.crm_pkk set sist_verkstedbesok = '2024' where regnr = 'CT97005'")
        Assert.ThrowsAny(Of ArgumentException)(Function() recall.GetPkkList("P2", server))
        server.Close()
    End Sub
End Class
