Imports RentaTec.Iseries
Imports RentaTec.WorkShop

''' <summary>The order journal (dagbok).</summary>
Public Class JournalTests

    ' Customers 990042 and 990043, car JT99042, employees 905-907 (907 with code U, its order 990024 left
    ' behind) with no clockings and an empty schedule.
    Private Shared Function Prepare(server As Server) As Server
        ' Each insert is preceded by a delete on the same keys, so a rerun does not meet rows left
        ' by an earlier run.
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr in (990042, 990043)")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr, radrfr, rpnrfr, rpadfr) values (990042, 'Kari Kunde', 'Bakken 2', '0150', 'OSLO'), (990043, 'Ola Bruker', '', '', '')")
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb = 'JT99042'")
        Exec(server, "insert into qs36f.""D.BREG"" (bregfb, bmrkfb, bmkdfb) values ('JT99042', 'TOYOTA', 'COROLLA')")
        ' The employee key is cast to text for this delete. The clocking and schedule deletes
        ' below filter it numerically with between, covering the three seeded employees.
        Exec(server, "delete from tidrdta.dtia001 where aansft::text in ('905','906','907')")
        Exec(server, "insert into tidrdta.dtia001 (aansft, anvnft, aavdft, akodft, aaonft) values ('905', 'Jon Mekaniker', 5, '', 0), ('906', 'Siv Mekaniker', 5, '', 0), ('907', 'Tor Sluttet', 5, 'U', 990024)")
        Exec(server, "delete from tidrdta.dtiq001 where qansft between 905 and 907")
        Exec(server, "delete from tidrdta.dtds001 where sansft between 905 and 907")
        ' The same server comes back, so calls chain as Prepare(Connect()).
        Return server
    End Function

    ''' <summary>
    ''' Every header field is set to a distinct value so the load test can check each one comes
    ''' back. The customer is only an ID, not a loaded record.
    ''' </summary>
    Private Shared Function Journal(ParamArray jobs() As String) As OrderJournal
        Dim oj As New OrderJournal With {.Customer = New Customer.Customer With {.ID = "990042"}, .InDate = New Date(2030, 3, 15),
            .InTime = New Date(1, 1, 1, 8, 30, 0), .NoOutDate = True, .CustRef = "Ref 7", .InvoiceType = "G", .SalesChannel = "V",
            .AlertAppointment = OrderJournal.AlertAppointmentType.Reminder, .AlertType = OrderJournal.CustAlertType.Email,
            .ChosenPaymentType = OrderJournal.PaymentType.Kort, .NeedsRentalCar = True, .KundeVenter = True,
            .Department = "5", .UserCode = "LORDEVAN"}
        For Each j In jobs
            ' Codes number from the list's current count, and VB's + binds tighter than &. With
            ' two texts, the first gets K1 (0 + 1) and the second K2.
            oj.JobList.Add(New JobbListItem(j, "K" & oj.JobList.Count + 1))
        Next
        Return oj
    End Function

    Private Shared Function Saved(server As Server, Optional offer As String = "") As OrderJournal
        Dim oj = Journal("Skift olje", "Bytt hjul")
        ' The assert fails the calling test at once if Save returns False. A non-empty offer code,
        ' "J" in these tests, is passed to Save.
        Assert.True(oj.Save(server, offer))
        Return oj
    End Function

    Private Shared Function Lines(server As Server, id As String, Optional offer As String = "") As String()
        ' Code and text are both trimmed, so column padding does not affect comparisons. The offer
        ' argument is passed through to the list.
        Return New Services.WorkDescriptionList(id, server, offer).Select(Function(w) w.Code.Trim & " " & w.Text.Trim).ToArray
    End Function

    <Fact>
    Public Sub WJ_J16_CreateAJournalWithJobsAndABooking()
        Dim server = Prepare(Connect())
        Dim oj = Journal("Skift olje", "Bytt hjul")
        ' A 60-minute booking for mechanic 905 rides along on TempOrder. The test expects Save to
        ' store it as the journal's only booking.
        oj.TempOrder = New Order("", "15.03.2030", "08:00", 60, New Mechanic("", "905"))
        Assert.True(oj.Save(server))
        Dim id = oj.JournalId
        Assert.True(CLng(id) > 0)
        ' After the first save the user customer defaults to the main customer and the salesrep
        ' number to 001.
        Assert.Equal({"990042", "990042", "001"}, {oj.Customer.ID, oj.CustIdUser, oj.SalesRepNr})
        ' Assert.Same checks reference identity, so the payer is the very Customer object, not an
        ' equal one.
        Assert.Same(oj.Customer, oj.CustomerPayer)
        Assert.Equal({"K1 Skift olje", "K2 Bytt hjul"}, Lines(server, id))
        Dim b = New JournalBookings(id, server).Single
        ' The colon is escaped so it is literal, not the culture's time separator.
        Assert.Equal({"905", "15.03.2030 08:00", "60"}, {b.MecId, b.Start.ToString("dd.MM.yyyy HH\:mm"), b.MinuteRange.ToString})
        ' Saving again updates the journal: the job list and the booking are left as they were.
        oj.JobList.Add(New JobbListItem("Vask", "K3"))
        oj.CustIdUser = "990043"
        Assert.True(oj.Save(server))
        Assert.Equal({id, "990043"}, {oj.JournalId, oj.CustomerUser.ID})
        ' Plain Save leaves the stored two lines even though K3 was added in memory. Only
        ' SaveJobList writes the list, giving three.
        Assert.Equal(2, Lines(server, id).Length)
        Assert.Single(New JournalBookings(id, server))
        Assert.True(oj.SaveJobList(server))
        Assert.Equal({"K1 Skift olje", "K2 Bytt hjul", "K3 Vask"}, Lines(server, id))
        ' Transferring to an order gives it an order number and rewrites the job list.
        oj.JobList.RemoveAt(0)
        ' K1 is removed first to show that the transfer rewrites the stored lines from the
        ' in-memory list while the journal number stays.
        Assert.True(oj.TransferToOrder(server))
        Assert.NotEqual("", oj.OrderId)
        Assert.Equal(id, oj.JournalId)
        Assert.Equal({"K2 Bytt hjul", "K3 Vask"}, Lines(server, id))
        Dim orderId = oj.OrderId
        oj.JobList.Add(New JobbListItem("Polering", "K4"))
        ' On a transferred journal, SaveWithAction with "21" keeps both numbers and stores the
        ' list. K2, K3 and the new K4 give three lines.
        Assert.True(oj.SaveWithAction(server, "21"))
        Assert.Equal({id, orderId}, {oj.JournalId, oj.OrderId})
        Assert.Equal(3, Lines(server, id).Length)
        ' Before version 01930 the journal goes out without utskriftkode.
        SystemSettings.i5_wg_version = "01920"
        ' The version setting is shared, so it is lowered inside Try and set back in Finally.
        ' Otherwise a failing assert would leave later tests on the lower value.
        Try
            Dim older = Journal("Gammel")
            Assert.True(older.Save(server))
            Assert.Equal({"K1 Gammel"}, Lines(server, older.JournalId))
        Finally
            SystemSettings.i5_wg_version = "01950"
        End Try
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J17_LoadAJournal()
        Dim server = Prepare(Connect())
        Dim id = Saved(server).JournalId
        Dim oj As New OrderJournal
        Assert.True(oj.Load(id, server))
        ' InTime was built on year 1, so only its HH:mm part is compared. The date is compared as
        ' a formatted string too.
        Assert.Equal({id, "990042", "15.03.2030", "08:30", "Ref 7", "G", "V", "5", "LORDEVAN", "001"},
                     {oj.JournalId, oj.Customer.ID, oj.InDate.ToString("dd.MM.yyyy"), oj.InTime.ToString("HH\:mm"), oj.CustRef,
                      oj.InvoiceType, oj.SalesChannel, oj.Department, oj.UserCode, oj.SalesRepNr})
        ' And evaluates all three flags, and the assert holds only if all are True.
        Assert.True(oj.NoOutDate And oj.NeedsRentalCar And oj.KundeVenter)
        Assert.Equal(OrderJournal.AlertAppointmentType.Reminder, oj.AlertAppointment)
        Assert.Equal(OrderJournal.CustAlertType.Email, oj.AlertType)
        Assert.Equal(OrderJournal.PaymentType.Kort, oj.ChosenPaymentType)
        Assert.Equal({"Skift olje", "Bytt hjul"}, oj.JobList.Select(Function(j) j.ItemText.Trim))
        ' The shared lookup works from the journal number alone, without a loaded instance.
        Assert.Equal("V", OrderJournal.hentSalgskanal(id, server))
        ' Load2 takes the customer and the car from the program's row.
        Dim withCar = Journal()
        withCar.Car = New Car With {.RegNr = "JT99042"}
        Assert.True(withCar.Save(server))
        oj = New OrderJournal
        ' The saved journal referenced customer and car only by ID and plate. Load2 is expected to
        ' fill name and city, brand and model from the rows seeded in Prepare.
        Assert.True(oj.Load2(withCar.JournalId, server))
        Assert.Equal({"990042", "Kari Kunde", "OSLO", "JT99042", "TOYOTA", "COROLLA"},
                     {oj.Customer.ID, oj.Customer.Name, oj.Customer.City, oj.Car.RegNr, oj.Car.Brand, oj.Car.ModelCode})
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J17_LoadAnOfferWithItsOwnJobLines()
        Dim server = Prepare(Connect())
        Dim offer = Journal("Tilbud bremser")
        Assert.True(offer.Save(server, "J"))
        Dim oj As New OrderJournal
        ' The offer is found only when Load gets the same code it was saved with.
        Assert.True(oj.Load(offer.JournalId, server, "J"))
        Assert.Equal("J", oj.Tilbud)
        Assert.Equal({"Tilbud bremser"}, oj.JobList.Select(Function(j) j.ItemText.Trim))
        ' Reading plain job lines for the offer's number gives nothing, so offer lines are kept
        ' apart from journal lines.
        Assert.Empty(Lines(server, offer.JournalId))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J18_DeleteAJournalOrAnOffer()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        Dim offer = Saved(server, "J")
        ' An offer is not deleted as a journal, nor a journal as an offer.
        Assert.Equal("Dagboknr ikke funnet.", Assert.Throws(Of Exception)(Function() offer.Delete(server)).Message)
        Assert.Throws(Of Exception)(Function() oj.DeleteTilbud(server))
        Assert.True(oj.Delete(server))
        Assert.True(offer.DeleteTilbud(server))
        ' A second delete of the same offer throws the not-found message instead of succeeding
        ' again.
        Assert.Equal("Dagboknr ikke funnet.", Assert.Throws(Of Exception)(Function() OrderJournal.DeleteTilbudDagbok(offer.JournalId, server)).Message)
        Assert.True(OrderJournal.DeleteTilbudDagbok(Saved(server, "J").JournalId, server))
        Dim ordered = Saved(server)
        ordered.TransferToOrder(server)
        ' Once a journal has been transferred to an order, Delete throws rather than removing it.
        Assert.Equal("Dagboknr er tilknyttet en verkstedordre.", Assert.Throws(Of Exception)(Function() ordered.Delete(server)).Message)
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J19_CarDeliveredAndParkedFlags()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        ' The status starts empty, becomes 81 after Set and 80 after UnSet. A cleared flag is
        ' therefore a stored value distinct from one never set.
        Assert.Equal("", oj.GetCarDeliveredStatus(server))
        oj.SetCarDelivered(server)
        Assert.Equal("81", oj.GetCarDeliveredStatus(server))
        oj.UnSetCarDelivered(server)
        Assert.Equal("80", oj.GetCarDeliveredStatus(server))
        oj.SetCarParked("P3", server)
        Assert.Equal("P3", oj.GetCarParked(server))
        Dim other = Saved(server)
        ' The optional journal number makes other write B1 onto oj's journal and leaves its own
        ' empty. CStr makes both results strings for the array compare.
        other.SetCarParked("B1", server, oj.JournalId)
        Assert.Equal({"B1", ""}, {CStr(other.GetCarParked(server, oj.JournalId)), CStr(other.GetCarParked(server))})
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J20_SendTheJournalToADepartment()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        Assert.Equal("", oj.GetSendStatus(server))
        ' Each call returns 00 on success, and the status afterwards shows the code it left.
        ' Partstore gives 2, customer center 1, work status 87 gives 7, and 40 clears it.
        Assert.Equal("00", oj.SendToPartstore(server))
        Assert.Equal("2", oj.GetSendStatus(server))
        Assert.Equal("00", oj.SendToCustomerCenter(server))
        Assert.Equal("1", oj.GetSendStatus(server))
        Assert.Equal("00", oj.SetWorkStatus(server, "87"))
        Assert.Equal("7", oj.GetSendStatus(server))
        Assert.Equal("00", oj.SetWorkStatus(server, "40"))
        Assert.Equal("", oj.GetSendStatus(server))
        Assert.Equal({"00", "00"}, {oj.SetSendToDepBoardStatus(server), oj.RemoveSendToDepBoardStatus(server)})
        ' A journal that is not there: the return code itself comes back.
        Dim gone As New OrderJournal With {.JournalId = "9999999"}
        ' For a number with no journal row, all three calls return 51 in place of a status or
        ' success code.
        Assert.Equal({"51", "51", "51"}, {gone.GetSendStatus(server), gone.SendToPartstore(server), gone.SetSendToDepBoardStatus(server)})
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J21_JournalNotes()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        ' A new journal has no notes; sequence numbers start at 1 and follow the order of adding.
        Assert.Empty(oj.GetNoteList(server))
        Assert.Equal("00", oj.NewNote(New Note With {.Tekst = "Kunden ringer tilbake"}, server))
        Assert.Equal("00", oj.NewNote(New Note With {.Tekst = "Deler bestilt"}, server))
        Assert.Equal({"1 Kunden ringer tilbake", "2 Deler bestilt"}, oj.GetNoteList(server).Select(Function(n) n.Sekvens & " " & n.Tekst))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J22_OrderConfirmationTexts()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        ' At 110 characters the text is forced to split. The test expects a 105-character line,
        ' then the remaining 5 (110 − 105), then the text after vbCrLf on its own line.
        Dim a = New String("a"c, 110)
        Assert.True(oj.LagreOrdrebekreftelse(a & vbCrLf & "Velkommen", "Hilsen verkstedet", server))
        Assert.Equal(String.Join(Environment.NewLine, a.Substring(0, 105), "aaaaa", "Velkommen"), oj.HentOrdrebekreftelsestekster("O1", server))
        ' O1 and O2 select the first and second text given to LagreOrdrebekreftelse.
        Assert.Equal("Hilsen verkstedet", oj.HentOrdrebekreftelsestekster("O2", server))
        ' Saving again replaces both texts.
        Assert.True(oj.LagreOrdrebekreftelse("Ny tekst", "", server))
        ' An empty second text reads back empty, so a second save overwrites the old greeting
        ' instead of keeping it.
        Assert.Equal({"Ny tekst", ""}, {oj.HentOrdrebekreftelsestekster("O1", server), oj.HentOrdrebekreftelsestekster("O2", server)})
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J23_AssessmentData()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        ' An amount with a comma decimal and one digit comes back with two, "1234,5" → "1234,50".
        Assert.Equal("00", oj.LagreTakstinfo(New TakstInfo With {.Takstnr = "77", .Takstbelop = "1234,5"}, server))
        Dim t = oj.HentTakstinfo(server)
        Assert.Equal({"77", "1234,50"}, {t.Takstnr, t.Takstbelop})
        ' The shared HentTakstinfo accepts the journal object, or after transfer its order number,
        ' and finds the same data.
        Assert.Equal("77", OrderJournal.HentTakstinfo(oj, server).Takstnr)
        oj.TransferToOrder(server)
        Assert.Equal("1234,50", OrderJournal.HentTakstinfo(oj.OrderId, server).Takstbelop)
        ' An invalid takstnr comes back as the error text in place of 00, not as an exception.
        Assert.Equal("Ugyldig verdi i takstnr eller takstbeløp.", oj.LagreTakstinfo(New TakstInfo With {.Takstnr = "x", .Takstbelop = "1"}, server))
        ' An instance with no journal number gives Nothing rather than an empty object.
        Assert.Null(New OrderJournal().HentTakstinfo(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J24_MechanicsOnAnOrderOrJournal()
        Dim server = Prepare(Connect())
        Dim t As New Tidreg.Tidreg
        ' Both mechanics stamp in on the same order and only 905 stamps out, leaving exactly one.
        t.StempleInn("990024", "905", "RE", "F", "5", Nothing, server)
        t.StempleInn("990024", "906", "RE", "F", "5", Nothing, server)
        t.StempleUt("905", server)
        Assert.Equal({"906 Siv Mekaniker"}, OrderJournal.GetStampedInMecList("990024", server).Select(Function(m) m.Id & " " & m.Name.Trim))
        Dim oj As New OrderJournal With {.OrderId = "990024"}
        ' Without an order number StampedInMec uses OrderId. With one it uses that number, and an
        ' order with no clockings gives an empty list.
        Assert.Equal("906", oj.StampedInMec(server).Single.Id)
        Assert.Equal("906", oj.StampedInMec("990024", server).Single.Id)
        Assert.Empty(oj.StampedInMec("990025", server))
        oj = Saved(server)
        ' Call is needed because a statement cannot begin with New. The bookings are saved
        ' straight under the journal number.
        Call New Order(oj.JournalId, "15.03.2030", "08:00", 60, New Mechanic("", "905")).Save(server)
        Call New Order(oj.JournalId, "15.03.2030", "10:00", 60, New Mechanic("", "907")).Save(server)
        ' Both booked mechanics are listed, in this order. 907 has code U in Prepare and comes
        ' back with a blank name although its row has one.
        Assert.Equal({"905 Jon Mekaniker", "907 "}, oj.GetMechanics(server).Select(Function(m) m.Id & " " & m.Name.Trim))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J25_InvoicePolicyDefaults()
        Dim server = Prepare(Connect())
        Exec(server, "delete from ixnera.fakturapolicy where fakturatype in ('G', 'Z')")
        ' The 19 policy values go in as one array literal. The test maps positions 1–6 and 13–19
        ' to the thirteen Fk fields and leaves 7–12 unchecked.
        Exec(server, "insert into ixnera.fakturapolicy values ('G', ?)", "{J,J,N,J,J,N,N,N,N,N,N,N,G,1,V,0,A,5,J}")
        Dim oj = Journal()
        ' oj(server) calls the class's default property with the server, giving the policy for the
        ' journal's invoice type.
        Dim p = oj(server)
        Assert.Equal({"", "G", "J", "J", "N", "J", "J", "N", "G", "1", "V", "0", "A", "5", "J"},
                     {p.Regnr, p.FakturaType, p.FkInndato, p.FkInnKl, p.FkKmstand, p.FkKlardato, p.FkKlarKl, p.FkSelgernr,
                      p.FkFaktype, p.FkLayout, p.FkSalgskanal, p.FkMvakode, p.FkArbtype, p.FkAvdeling, p.FkBrukerkode})
        oj.InvoiceType = "Z"
        oj.Car = New Car With {.RegNr = "JT99042"}
        p = oj(server)
        ' With no policy row for Z the Fk fields are empty, while Regnr and FakturaType still
        ' reflect the journal.
        Assert.Equal({"JT99042", "Z", "", ""}, {p.Regnr, p.FakturaType, p.FkInndato, p.FkKlarKl})
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J26_Firma2Flag()
        ' No Prepare is needed, since this test touches only the flag on its own order numbers.
        Dim server = Connect()
        Dim oj As New OrderJournal With {.OrderId = "990026"}
        oj.SetFirma2(True, server)
        ' The check also takes the department, and an order never flagged reads False.
        Assert.True(OrderJournal.isOrderFirma2("990026", "5", server))
        oj.SetFirma2(False, server)
        Assert.False(OrderJournal.isOrderFirma2("990026", "5", server))
        Assert.False(OrderJournal.isOrderFirma2("990027", "5", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J27_AttachAJournalToAScheduleSlot()
        Dim server = Prepare(Connect())
        Call New Order("990270", "15.03.2030", "09:00", 45, New Mechanic("", "905")).Save(server)
        ' OrderList takes slash dates while Order takes dots. Item(0) is 905's first slot that
        ' day, the one just saved after Prepare's cleanup.
        Dim slot = New OrderList(server, 905, "15/03/2030", "15/03/2030").Item(0)
        Dim oj = Saved(server)
        ' The status row must exist first; ConnectOrderToSchedule is expected to set its ostsfs to
        ' B.
        Exec(server, "insert into dagvdta.dsio001 (odnrfs, ostsfs) values (?, '')", oj.JournalId)
        Assert.True(oj.ConnectOrderToSchedule(oj.JournalId, slot, server))
        Assert.Equal("B", Scalar(server, "select ostsfs from dagvdta.dsio001 where odnrfs = ?", oj.JournalId))
        Assert.Equal({"905 09:00 45"}, New JournalBookings(oj.JournalId, server).Select(Function(b) b.MecId & " " & b.Start.ToString("HH\:mm") & " " & b.MinuteRange))
        ' A slot that is not in the schedule.
        Assert.False(oj.ConnectOrderToSchedule(oj.JournalId, New Order("", "15.03.2030", "13:00:00", 30, New Mechanic("", "905")), server))
        Assert.False(oj.ConnectOrderToSchedule(oj.JournalId, Nothing, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J28_PkkStatusOfTheCar()
        Dim server = Connect()
        Dim oj As New OrderJournal With {.OrderId = "5001", .Car = New Car With {.RegNr = "JT99042"}}
        oj.HentPkkStatus(server)
        ' Or evaluates both flags, and the assert needs both False. The next-PKK value is trimmed
        ' before comparing with empty.
        Assert.False(oj.PKKChecked Or oj.PKKPeriode)
        Assert.Equal("", oj.BilensNestePkk.Trim)
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J29_JournalListsAndLookups()
        Dim server = Prepare(Connect())
        Dim oj = Saved(server)
        oj.TransferToOrder(server)
        ' The in-date and time come back in the same slash format as the range, with the order
        ' number filled in after transfer.
        Dim item = New JournalList("15/03/2030", "15/03/2030", server).Single(Function(j) j.Journalid = oj.JournalId)
        Assert.Equal({"990042", "15/03/2030", "08:30", oj.OrderId}, {item.Custid, item.Indate, item.Intime, item.Ordernr})
        ' A range starting after the in-date leaves the journal out.
        Assert.DoesNotContain(New JournalList("16/03/2030", "20/03/2030", server), Function(j) j.Journalid = oj.JournalId)
        Assert.Equal(oj.JournalId, Search.FindJournalId(oj.OrderId, server))
        ' An unknown order number gives an empty string, not Nothing.
        Assert.Equal("", Search.FindJournalId("9999999", server))
        Dim created = Search.JournalCreatedList(server).Single(Function(j) j.JournalId = oj.JournalId)
        ' CreateDate is the day of saving, so this assert depends on the test running within a
        ' single day.
        Assert.Equal(Date.Today, created.CreateDate)
        Assert.Contains(Search.JournalCreatedSearch("", "990042", server), Function(j) j.JournalId = oj.JournalId)
        ' An unknown plate with no customer gives Nothing rather than an empty list, while a
        ' customer match returns the journal.
        Assert.Null(Search.JournalCreatedSearch("XX00000", "", server))
        server.Close()
    End Sub
End Class
