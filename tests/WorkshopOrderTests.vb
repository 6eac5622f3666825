Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.WorkshopOrder

''' <summary>Set-up rows for the workshop order tests: orders, their lines and the customer's name.</summary>
Friend Module WorkshopOrderRows
    ''' <summary>Removes a test customer's orders (with lines, time lines and locks) and makes its name.</summary>
    Sub Kunde(s As Iseries.Server, kundenr As Integer, navn As String)
        ' Child rows are deleted before the orders because they are found through a subquery on
        ' ixnera.ordre. Deleting the orders first would empty that subquery and leave the lines,
        ' time lines and locks behind. Both kundenr and betaler are matched, so orders where this
        ' customer only pays are cleared too.
        For Each t In {"ordrelinje", "tidlinje", "ordrelas"}
            Exec(s, "delete from ixnera." & t & " where ordrenr in (select ordrenr from ixnera.ordre where kundenr = ? or betaler = ?)", kundenr, kundenr)
        Next
        Exec(s, "delete from ixnera.ordre where kundenr = ? or betaler = ?", kundenr, kundenr)
        ' The name row is deleted and inserted again so a rerun never doubles it. The tests later
        ' read this name back as the order's customer or payer name.
        Exec(s, "delete from qs36f.""D.RESK"" where rktofr = ?", kundenr)
        Exec(s, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (?, ?)", kundenr, navn)
    End Sub

    ''' <summary>An order (in place of any order of that number); sett is an optional "col = ?, ..." list for the values that follow.</summary>
    Sub Ordre(s As Iseries.Server, ordrenr As Integer, kundenr As Integer, regnr As String, sett As String, ParamArray verdier() As Object)
        ' Only lines with an empty tilbud are removed. Offer lines stored under the same number
        ' with tilbud set survive when an order is rebuilt.
        Exec(s, "delete from ixnera.ordrelinje where ordrenr = ? and tilbud = ''", ordrenr)
        Exec(s, "delete from ixnera.ordre where ordrenr = ?", ordrenr)
        ' The payer starts equal to the customer; a test that needs a different payer overrides
        ' betaler through sett.
        Exec(s, "insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr) values (?, ?, ?, ?)", ordrenr, kundenr, kundenr, regnr)
        ' The sett fragment is pasted into the SQL, and its placeholders are filled from verdier
        ' in order. The order number is appended as a literal. For example, "status = 'F',
        ' fakturanr = ?" with 700001 has one placeholder and one value. An empty sett skips the
        ' update, leaving the other columns at their table defaults.
        If sett <> "" Then Exec(s, "update ixnera.ordre set " & sett & " where ordrenr = " & ordrenr, verdier)
    End Sub

    ''' <summary>A line at sequence 10 x its data line number, kept with its order (GDET, or GHDT when invoiced).</summary>
    Sub Linje(s As Iseries.Server, ordrenr As Integer, dl As Integer, type As String, tekst As String, Optional delenr As String = "",
              Optional antall As Decimal = 1, Optional pris As Decimal = 0, Optional mva As String = "", Optional skaffe As String = "",
              Optional rest As Decimal = 0, Optional tilbud As String = "")
        Exec(s, "insert into ixnera.ordrelinje (ordrenr, tilbud, datalinjenr, sekvensnr, linjetype, tekst, delenr, antall, pris, mvakode, skaffekode, antallrestnotert, status) " &
             "values (?,?,?,?,?,?,?,?,?,?,?,?,coalesce((select status from ixnera.ordre where ordrenr = ? and ? = ''), 'A'))",
             ordrenr, tilbud, dl, dl * 10, type, tekst, delenr, antall, pris, mva, skaffe, rest, ordrenr, tilbud)
    End Sub
End Module

''' <summary>
''' Each test works against a live connection. It first rebuilds its own rows with the module
''' helpers, using customer and order numbers no other test uses, then closes the connection.
''' </summary>
Public Class WorkshopOrderTests

    <Fact>
    Public Sub WO_J1_OpenOrdersFullList()
        Dim s = Connect()
        Kunde(s, 909001, "Kari Kunde")
        Ordre(s, 9001100, 909001, "ZZ10002", "booket = ?, innkl = ?, leiebilregnr = ?", "2024-03-05 14:30:15", "09:30", "LB11111")
        Ordre(s, 9001200, 909001, "ZZ10001", "")
        Ordre(s, 9001300, 909001, "ZZ10001", "status = 'F'")
        Linje(s, 9001100, 1, "DLD", "Filter", "F1", 2, 150)
        Dim w As New WorkshopOrder
        Dim list = w.OpenOrdersFullList(s, "909001", "")
        Assert.Equal({"9001100", "9001200"}, list.Select(Function(o) o.ordernr))
        ' The booked timestamp text is read back as a Date with its seconds kept.
        Assert.Equal(New Date(2024, 3, 5, 14, 30, 15), list(0).BookingTid)
        Assert.Equal({"0930", "Kari Kunde", "LB11111", "300,00"}, {list(0).innkl, list(0).navn, list(0).leiebilregnr, list(0).ordresum})
        Assert.Equal({"9001200", "9001100"}, w.OpenOrdersFullListSort2(s, "909001", "").Select(Function(o) o.ordernr))
        ' A registration number narrows the list to that vehicle's orders; an unknown number gives
        ' an empty list.
        Assert.Equal({"9001200"}, w.OpenOrdersFullList(s, "909001", "ZZ10001").Select(Function(o) o.ordernr))
        Assert.Empty(w.OpenOrdersFullList(s, "909001", "ZZ99999"))
        s.Close()
    End Sub

    ''' <summary>
    ''' Only the invoiced order comes back, with its invoice number and status. A customer id padded
    ''' with spaces still matches. Filtering by the open order's plate gives nothing.
    ''' </summary>
    <Fact>
    Public Sub WO_J2_ClosedOrdersFullList()
        Dim s = Connect()
        Kunde(s, 909002, "Per Lukket")
        Ordre(s, 9002100, 909002, "ZZ20001", "status = 'F', fakturanr = ?", 700001)
        Ordre(s, 9002200, 909002, "ZZ20002", "")
        Dim list = New WorkshopOrder().ClosedOrdersFullList(s, " 909002 ", "")
        Assert.Equal({"9002100"}, list.Select(Function(o) o.ordernr))
        Assert.Equal({"700001", "Per Lukket", "F"}, {list(0).fakturanr, list(0).navn, list(0).status})
        Assert.Empty(New WorkshopOrder().ClosedOrdersFullList(s, "909002", "ZZ20002"))
        s.Close()
    End Sub

    ''' <summary>
    ''' Both orders, including the one with eiendom 'S', come back by customer and by vehicle.
    ''' GetVehicleOpenOrders keeps only 9003100. In the quick list, column 10 shows "INTERN" for the
    ''' order with intern 'I' and "KUNDE" for the other.
    ''' </summary>
    <Fact>
    Public Sub WO_J3_OpenOrdersAsOrderItems()
        Dim s = Connect()
        Kunde(s, 909003, "Ola Åpen")
        Ordre(s, 9003100, 909003, "ZZ30001", "anmstatus = 'A', anmbruker = 'LORDEVAN', ankstatus = 'J', intern = 'I', delestatus = '2'")
        Ordre(s, 9003200, 909003, "ZZ30001", "eiendom = 'S', beskrivelse = 'Solgt bil'")
        Dim w As New WorkshopOrder
        Dim cust As New Customer.Customer With {.ID = "909003"}
        Dim items = w.GetOpenOrdersByCustomer(cust, s)
        Assert.Equal({"9003100", "9003200"}, items.Select(Function(o) o.Ordernr))
        Assert.Equal({"Ola Åpen", "2", "A"}, {items(0).Custname, items(0).PartstatusA, items(0).Orderstatus})
        Dim all = w.GetOpenOrdersAll(s).Where(Function(o) o.Ordernr = "9003100").Single
        Assert.Equal({"J", "A", "LORDEVAN"}, {all.AnkommetStatus, all.Anmstatus, all.AnmstatusUserId})
        ' The quick list holds every open order on the server as positional rows with the order
        ' number in column 0. The prefix filter keeps this test's two orders.
        Dim quick = w.GetOpenOrdersAllQuick(s).Where(Function(o) o(0).StartsWith("90032") OrElse o(0).StartsWith("90031")).ToList
        Assert.Equal({"INTERN", "KUNDE"}, quick.Select(Function(o) o(10)))
        Dim car As New Car With {.RegNr = "ZZ30001"}
        Assert.Equal(2, w.GetOpenOrdersByVehicle(car, s).Count)
        Dim kept = WorkshopOrder.GetVehicleOpenOrders(car, s)
        Assert.Equal({"9003100"}, kept.Select(Function(o) o(0)))
        ' A Car with no registration number yields an empty list.
        Assert.Empty(w.GetOpenOrdersByVehicle(New Car, s))
        s.Close()
    End Sub

    ''' <summary>
    ''' Lists are per stock location "01", so 9004300 on stock "02" is left out. Delestatus '1'
    ''' shows as unhandled and finished, and '4' as received; the to-handle list holds both.
    ''' Received rows give the out date as dd/MM/yyyy and the time as "1545".
    ''' </summary>
    <Fact>
    Public Sub WO_J4_PartsDeliveryLists()
        Dim s = Connect()
        Kunde(s, 909004, "Dele Venter")
        Ordre(s, 9004100, 909004, "ZZ40001", "delestatus = '1', lagernr = '01', anmbruker = 'LORDEVAN', ankstatus = 'J'")
        Ordre(s, 9004200, 909004, "ZZ40002", "delestatus = '4', lagernr = '01', utdato = '2024-05-06', utkl = '15:45'")
        Ordre(s, 9004300, 909004, "ZZ40003", "delestatus = '1', lagernr = '02'")
        Dim w As New WorkshopOrder
        ' Every list holds rows from the whole server, so this keeps only this test's 9004 orders.
        Dim mine = Function(l As List(Of OrdreStatusListe)) l.Where(Function(o) o.Ordrenr.StartsWith("9004")).ToList
        Dim ubeh = mine(w.HentDeleleveringsListe_ubehandlet("01", s))
        Assert.Equal({"9004100"}, ubeh.Select(Function(o) o.Ordrenr))
        Assert.Equal({"J", "Dele Venter"}, {ubeh(0).Ankomstatus, ubeh(0).Kundenavn})
        Dim mott = mine(w.HentDeleleveringsListe_mottatt("01", s))
        Assert.Equal({"9004200", "06/05/2024", "1545"}, {mott.Single.Ordrenr, mott.Single.Utdato, mott.Single.Utkl})
        Assert.Equal({"9004100"}, mine(w.HentDeleleveringsListe_ferdig("01", s)).Select(Function(o) o.Ordrenr))
        Assert.Equal({"9004100", "9004200"}, mine(w.HentDeleleveringsListe_tilbehandling("01", s)).Select(Function(o) o.Ordrenr))
        ' Before version 01930 the program takes no stock location, so both stocks' orders come back.
        SystemSettings.i5_wg_version = "01920"
        ' The version setting is shared and static. Setting it back to "01950" in Finally keeps
        ' later tests from running with the older value even when the assertion fails.
        Try
            Assert.Equal({"9004100", "9004300"}, mine(w.HentDeleleveringsListe_ubehandlet("01", s)).Select(Function(o) o.Ordrenr))
        Finally
            SystemSettings.i5_wg_version = "01950"
        End Try
        s.Close()
    End Sub

    ''' <summary>
    ''' The price "900,00" is 2 × 450, and the numeric order date 20240201 reads as "01/02/2024". An
    ''' unknown order gives an empty status rather than an exception.
    ''' </summary>
    <Fact>
    Public Sub WO_J5_J6_J7_OrderStatusSaveAndReopen()
        Dim s = Connect()
        Kunde(s, 909005, "Stine Status")
        Ordre(s, 9005100, 909005, "ZZ50001", "ordredato = 20240201, delestatus = '2', rekvisisjonsstatus = 'R'")
        Ordre(s, 9005200, 909005, "ZZ50002", "status = 'F', fakturanr = 700005")
        Linje(s, 9005100, 1, "BLB", "Arbeid", antall:=2, pris:=450)
        Dim w As New WorkshopOrder
        Dim st = w.GetOrderstatus("9005100", s)
        Assert.Equal({"A", "2", "R", "900,00", "01/02/2024", "ZZ50001", "909005", "Stine Status"},
                     {st.Orderstatus, st.PartstatusA, st.Rekvisjonstatus, st.Price, st.Orderdate, st.Regnr, st.Payerscustid, st.Custname})
        Assert.Equal("", w.GetOrderstatus("9005999", s).Orderstatus)

        ' The term date given as "15.04.2024" is written back into the item as "15/04/2024", and
        ' Custname is filled in from the order.
        Dim save As New OrderSaveItem With {.Ordernr = "9005100", .Invoicetype = "K", .Termindate = "15.04.2024", .Regnrdesc = "Varebil"}
        Assert.Equal(ExecuteOrderReturnCode.Success_00, w.ExecuteOrder(save, s))
        Assert.Equal({"K", "15/04/2024", "Varebil", "Stine Status"}, {save.Invoicetype, save.Termindate, save.Regnrdesc, save.Custname})
        Assert.Equal("K", w.GetOrderstatus("9005100", s).Invoicetype)
        ' Each failure has its own code: 61 for an impossible date such as 31 February, 32 for an
        ' invoiced order and 51 for an unknown order.
        Assert.Equal(ExecuteOrderReturnCode.ParameterError_61, w.ExecuteOrder(New OrderSaveItem With {.Ordernr = "9005100", .Invoicedate = "31/02/2024"}, s))
        Assert.Equal(ExecuteOrderReturnCode.EditNotAllowed_32, w.ExecuteOrder(New OrderSaveItem With {.Ordernr = "9005200"}, s))
        Assert.Equal(ExecuteOrderReturnCode.OrderNotFound_51, w.ExecuteOrder(New OrderSaveItem With {.Ordernr = "9005999"}, s))

        ' Only an invoiced order can be reopened. An open one gives 53, while the invoiced one
        ' succeeds and its status becomes "A".
        Assert.Equal(ExecuteOrderReturnCode.NotAllowed_53, w.ReOpenOrder("9005100", s))
        Assert.Equal(ExecuteOrderReturnCode.Success_00, w.ReOpenOrder("9005200", s))
        Assert.Equal("A", w.GetOrderstatus("9005200", s).Orderstatus)
        s.Close()
    End Sub

    ''' <summary>
    ''' The lines are parts of 4 × 1000.10 = 4000.40 with skaffe 'B', labour of 500, and a 100 fee
    ''' with mva '0'. Net is 4600.40, and the VAT base of 4500.40 leaves out the mva '0' line. VAT
    ''' of 1125.10 is 25 % of that base. 4600.40 + 1125.10 = 5725.50, shown as 5726.00 with 0.50
    ''' rounding. Labour is 500 + 100, and both parts sums are the one 'B' line. An unknown order
    ''' gives empty strings.
    ''' </summary>
    <Fact>
    Public Sub WO_J8_OrderSums()
        Dim s = Connect()
        Kunde(s, 909008, "Sum Kunde")
        Ordre(s, 9008100, 909008, "ZZ80001", "")
        Linje(s, 9008100, 1, "DLD", "Dekk", "D1", 4, 1000.1D, skaffe:="B")
        Linje(s, 9008100, 2, "BLB", "Arbeid", antall:=1, pris:=500)
        Linje(s, 9008100, 3, "BLB", "Gebyr", antall:=1, pris:=100, mva:="0")
        Dim sum = HentSumlinjeinfo("9008100", s)
        Assert.Equal({"4600,40", "4500,40", "1125,10", "5726,00", "0,50", "600,00", "4000,40", "4000,40"},
                     {sum.Nettobelop, sum.MVAgrunnlag, sum.MVAbelop, sum.Totalbelop, sum.Oresavrunding, sum.Sumarbeid, sum.Sumdeler, sum.Nettobelop_B_deler})
        Assert.Equal("", HentSumlinjeinfo("9008999", s).Nettobelop)
        s.Close()
    End Sub

    ''' <summary>
    ''' Text lines of both types TXT and TXR come back in sequence order, and the parts line is
    ''' skipped. An unknown order gives an empty list.
    ''' </summary>
    <Fact>
    Public Sub WO_J9_DescriptionLines()
        Dim s = Connect()
        Kunde(s, 909009, "Tekst Kunde")
        Ordre(s, 9009100, 909009, "ZZ90001", "")
        Linje(s, 9009100, 1, "TXT", "Service 30 000 km")
        Linje(s, 9009100, 2, "DLD", "Oljefilter", "OF1")
        Linje(s, 9009100, 3, "TXR", "Sjekk bremser")
        Assert.Equal({"Service 30 000 km", "Sjekk bremser"}, GetDescriptionLines("9009100", s))
        Assert.Empty(GetDescriptionLines("9009999", s))
        s.Close()
    End Sub

    ''' <summary>
    ''' D.BREG maps each plate to a chassis number, pkkdato holds two dates per chassis, and
    ''' pkkordre links plate ZZ10102 to order 9010200. The pkkdato insert has no column list, so it
    ''' depends on that table's column order.
    ''' </summary>
    <Fact>
    Public Sub WO_J10_PkkStatus()
        Dim s = Connect()
        Exec(s, "delete from qs36f.""D.BREG"" where bregfb in ('ZZ10101', 'ZZ10102')")
        Exec(s, "delete from ixnera.pkkdato where chassisnr in ('CH10101', 'CH10102')")
        Exec(s, "delete from ixnera.pkkordre where regnr = 'ZZ10102'")
        Exec(s, "insert into qs36f.""D.BREG"" (bregfb, bchnfb) values ('ZZ10101', 'CH10101'), ('ZZ10102', 'CH10102')")
        Exec(s, "insert into ixnera.pkkdato values ('CH10101', current_date - 700, current_date + 30), ('CH10102', '2025-01-10', '2027-01-10')")
        Exec(s, "insert into ixnera.pkkordre values ('ZZ10102', '9010200')")
        ' The first vehicle's second date is 30 days ahead and it has no pkkordre row. It is
        ' therefore in period but not checked.
        Dim p = GetPkkStatus("9010100", "ZZ10101", s)
        Assert.True(p.IPeriode)
        Assert.False(p.Checked)
        ' dd/MM/yyyy with InvariantCulture keeps the expected text independent of the machine's
        ' culture.
        Assert.Equal(Date.Today.AddDays(30).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), p.NextPkk)
        ' The pkkordre row for this plate and order makes it checked; NextPkk is that chassis's
        ' second date.
        p = GetPkkStatus("9010200", "ZZ10102", s)
        Assert.True(p.Checked)
        Assert.Equal("10/01/2027", p.NextPkk)
        ' With no plate, neither flag is set.
        p = GetPkkStatus("9010999", Nothing, s)
        Assert.False(p.Checked Or p.IPeriode)
        s.Close()
    End Sub

    ''' <summary>
    ''' Setting a lock on a free order returns "00" with the test's user and screen W1. The update
    ''' below hands the lock to another user and screen. Then check, set and remove all report "53"
    ''' with that holder. IgnoreLock takes the lock back, and RemoveLock then clears the user.
    ''' Unknown and invoiced orders get their own messages.
    ''' </summary>
    <Fact>
    Public Sub WO_J21_OrderLocks()
        Dim s = Connect()
        Kunde(s, 909021, "Lås Kunde")
        Ordre(s, 9021100, 909021, "ZZ21001", "")
        Ordre(s, 9021200, 909021, "ZZ21002", "status = 'F'")
        Dim l = SetLock("9021100", s)
        Assert.Equal({"00", "LORDEVAN", "W1", "Ikke låst."}, {l.returncode, l.userid, l.screenid, l.returnmessage})
        Assert.Equal("00", CheckLock("9021100", s).returncode)
        Exec(s, "update ixnera.ordrelas set brukerid = 'ANNEN', skjermid = 'W7' where ordrenr = 9021100")
        l = CheckLock("9021100", s)
        Assert.Equal({"53", "ANNEN", "W7", "I bruk av ordreregistrering verksted."}, {l.returncode, l.userid, l.screenid, l.returnmessage})
        Assert.Equal("53", SetLock("9021100", s).returncode)
        Assert.Equal("53", RemoveLock("9021100", s).returncode)
        Assert.Equal({"00", "LORDEVAN"}, {IgnoreLock("9021100", s).returncode, CheckLock("9021100", s).userid})
        l = RemoveLock("9021100", s)
        Assert.Equal({"00", ""}, {l.returncode, l.userid})
        Assert.Equal("Ordre finnes ikke.", CheckLock("9021999", s).returnmessage)
        Assert.Equal("Ordre er fakturert.", SetLock("9021200", s).returnmessage)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J22_J23_MileageAndOrderDate()
        Dim s = Connect()
        Kunde(s, 909022, "Km Kunde")
        Ordre(s, 9022100, 909022, "ZZ22001", "")
        ' A numeric mileage is accepted with "00"; text with letters is rejected with "61".
        Assert.Equal("00", UpdateOrderKm("9022100", "123456", s))
        Assert.Equal("123456", GetOrderKm("9022100", s))
        Assert.Equal("61", UpdateOrderKm("9022100", "12 km", s))
        ' Unknown orders read as an empty mileage. HentOrdredato, however, throws for an unknown
        ' order instead of returning an empty value.
        Assert.Equal("", GetOrderKm("9022999", s))
        Assert.Equal(New Date(2024, 3, 5), EndreOrdredato("9022100", New Date(2024, 3, 5), s))
        Assert.Equal(New Date(2024, 3, 5), HentOrdredato("9022100", s))
        Assert.ThrowsAny(Of Exception)(Function() HentOrdredato("9022999", s))
        s.Close()
    End Sub

    ''' <summary>
    ''' dsit001 pairs a journal number (tdnrfs) with an order number (ton2fs). GetJournalId returns
    ''' the journal number as text, or "" when no row matches.
    ''' </summary>
    <Fact>
    Public Sub WO_J24_JournalIdOfOrder()
        Dim s = Connect()
        Exec(s, "delete from dagvdta.dsit001 where tdnrfs in (902401, 902402)")
        Exec(s, "insert into dagvdta.dsit001 (tdnrfs, ton2fs) values (902401, 9024100), (902402, 9024200)")
        Assert.Equal("902401", GetJournalId("9024100", s))
        Assert.Equal("902402", GetJournalId("9024200", s))
        Assert.Equal("", GetJournalId("9024999", s))
        s.Close()
    End Sub

    ''' <summary>
    ''' UpdateStatus moves the part status from "01" to "02". The part list holds only the parts
    ''' line, as part number, text, quantity and price with decimal commas; the text line is
    ''' excluded.
    ''' </summary>
    <Fact>
    Public Sub WO_J25_PartsStatusAndList()
        Dim s = Connect()
        Kunde(s, 909025, "Del Kunde")
        Ordre(s, 9025100, 909025, "ZZ25001", "delestatus = '01'")
        Linje(s, 9025100, 1, "DLD", "Tennplugg", "TP4", 4)
        Linje(s, 9025100, 2, "TXT", "Tekst")
        Assert.Equal("01", GetPartStatus("9025100", s))
        UpdateStatus("9025100", s)
        Assert.Equal("02", GetPartStatus("9025100", s))
        Dim parts = GetPartList("9025100", s)
        Assert.Equal({"TP4", "Tennplugg", "4,00", "0,00"}, parts.Single)
        Assert.Empty(GetPartList("9025999", s))
        s.Close()
    End Sub

    ''' <summary>
    ''' The invoice type is changed from K to P before it is read back. The cost is the single 800
    ''' line, and the due date is shown as dd/MM/yyyy. An unknown order gives an item whose Ordernr
    ''' is Nothing.
    ''' </summary>
    <Fact>
    Public Sub WO_J26_J27_J28_InvoiceDetailsTypeAndPayment()
        Dim s = Connect()
        Kunde(s, 909026, "Faktura Kunde")
        Ordre(s, 9026100, 909026, "ZZ26001", "fakturatype = 'K', forfallsdato = '2024-06-30', regnrbeskrivelse = 'Personbil'")
        Linje(s, 9026100, 1, "BLB", "Arbeid", antall:=1, pris:=800)
        ChangeInvoicetype("9026100", "P", s)
        Dim inv = OrderInvoice("9026100", s)
        Assert.Equal({"9026100", "P", "800,00", "30/06/2024", "ZZ26001", "909026", "Faktura Kunde", "A"},
                     {inv.Ordernr, inv.Invoicetype, inv.Cost, inv.Terminaldate, inv.Regnr, inv.Payerscustid, inv.Payersname, inv.Orderstatus})
        Assert.Equal("Personbil", inv.RegnrDescription)
        Assert.Null(OrderInvoice("9026999", s).Ordernr)
        SettBetalingstype("9026100", "K", s)
        ' SettBetalingstype writes pek1fg in D.GHEAD for the row whose pon2fg is the order number;
        ' the test reads it directly.
        Assert.Equal("K", Scalar(s, "select pek1fg from qs36f.""D.GHEAD"" where pon2fg = 9026100"))
        s.Close()
    End Sub

    ''' <summary>
    ''' DeleteOrder answers Print for the order with a line and NoPrint for the one without.
    ''' Afterwards none of the customer's orders remain.
    ''' </summary>
    <Fact>
    Public Sub WO_J29_DeleteOrder()
        Dim s = Connect()
        Kunde(s, 909029, "Slett Kunde")
        Ordre(s, 9029100, 909029, "ZZ29001", "")
        Ordre(s, 9029200, 909029, "ZZ29002", "")
        Linje(s, 9029100, 1, "DLD", "Vindusvisker", "VV1")
        Assert.Equal(DeleOrderOption.Print, DeleteOrder("9029100", s))
        Assert.Equal(DeleOrderOption.NoPrint, DeleteOrder("9029200", s))
        Assert.Equal(0L, Scalar(s, "select count(*) from ixnera.ordre where kundenr = 909029"))
        s.Close()
    End Sub

    ''' <summary>
    ''' Invoice 703001 maps back to its order, and an unknown invoice gives "". Crediting with False
    ''' makes no new order, and the credit note's net is −600.00, the negative of 2 × 300. With True
    ''' a new open order is made, and trying to credit that open order gives "53".
    ''' </summary>
    <Fact>
    Public Sub WO_J30_CreditNote()
        Dim s = Connect()
        Kunde(s, 909030, "Kreditt Kunde")
        Ordre(s, 9030100, 909030, "ZZ30301", "status = 'F', fakturanr = 703001")
        Ordre(s, 9030200, 909030, "ZZ30302", "status = 'F', fakturanr = 703002")
        Linje(s, 9030100, 1, "BLB", "Arbeid", antall:=2, pris:=300)
        Assert.Equal("9030100", FinnOrdreNrFraFaktura("703001", s))
        Assert.Equal("", FinnOrdreNrFraFaktura("703999", s))
        Assert.Equal("00", DannKreditnota("9030100", False, s))
        Dim ny = "", kreditnota = ""
        HentNyttordrenrEtterKreditnota("9030100", ny, kreditnota, s)
        Assert.Equal("", ny)
        Assert.Equal("-600,00", HentSumlinjeinfo(kreditnota, s).Nettobelop)
        Assert.Equal("00", DannKreditnota("9030200", True, s, True))
        HentNyttordrenrEtterKreditnota("9030200", ny, kreditnota, s)
        Assert.Equal("A", New WorkshopOrder().GetOrderstatus(ny, s).Orderstatus)
        Assert.Equal("53", DannKreditnota(ny, False, s))
        s.Close()
    End Sub

    ''' <summary>
    ''' The first order has a mva '0' line and a line with rest 1, and gets 65 and 71. The second,
    ''' with neither, gets "00" twice.
    ''' </summary>
    <Fact>
    Public Sub WO_J31_J32_CloseOutCheckAndUsers()
        Dim s = Connect()
        Kunde(s, 909031, "Slutt Kunde")
        Ordre(s, 9031100, 909031, "ZZ31001", "betaler = 909032")
        Ordre(s, 9031200, 909031, "ZZ31002", "")
        Linje(s, 9031100, 1, "DLD", "Lyspære", "LP1", rest:=1)
        Linje(s, 9031100, 2, "BLB", "Gebyr", mva:="0")
        Linje(s, 9031200, 1, "BLB", "Arbeid")
        Dim st = SjekkSluttmeldStatus("9031100", s)
        Assert.Equal({"65", "71"}, {st.MomsStatus, st.RestStatus})
        st = SjekkSluttmeldStatus("9031200", s)
        Assert.Equal({"00", "00"}, {st.MomsStatus, st.RestStatus})
        Dim bruker = "", betaler = "", regnr = "", kode = ""
        ' The outputs are ByRef. The payer comes from the betaler override, not from kundenr.
        HentKunderOgRegnr("9031100", bruker, betaler, regnr, kode, s)
        Assert.Equal({"909031", "909032", "ZZ31001", "00"}, {bruker, betaler, regnr, kode})
        ' Only the code is checked here, because the other outputs still hold the previous call's
        ' values.
        HentKunderOgRegnr("9031999", bruker, betaler, regnr, kode, s)
        Assert.Equal("51", kode)
        s.Close()
    End Sub

    ''' <summary>
    ''' Offers live in ixnera.tilbud, and their lines sit in ordrelinje under the offer number with
    ''' tilbud 'A'. Kunde only clears lines tied to ixnera.ordre, so the offer lines are deleted
    ''' here.
    ''' </summary>
    <Fact>
    Public Sub WO_J33_Offers()
        Dim s = Connect()
        Kunde(s, 909033, "Tilbud Kunde")
        Exec(s, "delete from ixnera.ordrelinje where tilbud = 'A' and ordrenr in (903301, 903302)")
        Exec(s, "delete from ixnera.tilbud where tilbudsnr in (903301, 903302)")
        Exec(s, "insert into ixnera.tilbud (tilbudsnr, dagboknr, kundenr, regnr, opprettet) values (903301, 903300, 909033, 'ZZ33001', '2024-04-02 10:15'), (903302, 0, 909033, 'ZZ33002', '2024-04-03 08:00')")
        Linje(s, 903301, 1, "TXT", "Tilbud på service", tilbud:="A")
        Linje(s, 903301, 2, "DLD", "Bremseklosser", "BK1", 1, 900, skaffe:="B", tilbud:="A")
        Dim offers = GetOffersByCustomer("909033", s)
        Assert.Equal({"903301", "903302"}, offers.Select(Function(o) o.Tilbudsnr))
        ' The date and time come from the opprettet timestamp.
        Assert.Equal({"903300", "02/04/2024", "10:15"}, {offers(0).Dagboknr, offers(0).Dato, offers(0).Tidspunkt})
        Assert.Equal({"903302"}, GetOffersByVehicle("ZZ33002", s).Select(Function(o) o.Tilbudsnr))
        Assert.Contains(GetOffersAll(s), Function(o) o.Tilbudsnr = "903301")
        ' The print joins line type and text. With False only the text line remains.
        Assert.Equal({"TXT Tilbud på service", "DLD Bremseklosser"}, GetOfferPrint("903301", s))
        Assert.Equal({"TXT Tilbud på service"}, GetOfferPrint("903301", s, False))
        Assert.Empty(GetOffersByCustomer("909999", s))
        s.Close()
    End Sub
End Class
