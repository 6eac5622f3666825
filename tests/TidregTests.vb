Imports TR = RentaTec.Tidreg

''' <summary>
''' Time registration. Employees 9601-9699, orders 960000-969999 and journal numbers
''' 96000-96999 are this class's own keys.
''' </summary>
Public Class TidregTests

    ' Signs on and clears this class's clockings, then adds the employees given (department 10).
    Private Shared Function Start(ParamArray ansatte() As Integer) As Iseries.Server
        ' Notes in dtin001 are found through clocking numbers in dtds001, so they must go before
        ' those clockings do; the other way round, the subquery would find nothing.
        Dim server = Connect()
        Exec(server, "delete from tidrdta.dtin001 where nlnrft in (select slnrft from tidrdta.dtds001 where sansft between 9600 and 9699)")
        Exec(server, "delete from tidrdta.dtds001 where sansft between 9600 and 9699")
        Exec(server, "delete from tidrdta.dtia001 where aansft between 9600 and 9699")
        Exec(server, "delete from tidrdta.dtir001 where raonft between 960000 and 969999")
        For Each a In ansatte
            Exec(server, "insert into tidrdta.dtia001 (aansft, anvnft, aavdft) values (?, ?, 10)", a, "Mekaniker " & a)
        Next
        Return server
    End Function

    ' The running number of the employee's latest clocking on the order.
    Private Shared Function Lnr(server As Iseries.Server, ansatt As Integer, ordre As Integer) As String
        ' The number comes back as text, the form the Tidreg methods take running numbers in.
        Return Scalar(server, "select max(slnrft) from tidrdta.dtds001 where sansft = ? and saonft = ?", ansatt, ordre).ToString
    End Function

    <Fact>
    Public Sub CT_J22_ClockInNowAndWithGivenTimes()
        Dim server = Start(9601, 9602)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", {"Skift olje", "Sjekk dekk"}, server)
        ' 9602 is clocked in when registering past clockings: their notes go to the clocking registered.
        t.StempleInn("960003", "9602", "RE", "F", "10", Nothing, server)
        ' A past clocking from 07:30 to 09:15 counts 105 minutes.
        t.StempleInn("960002", "9602", "RE", "F", "10", #3/5/2024 7:30:00 AM#, #3/5/2024 9:15:00 AM#, {"Bremser"}, server)
        ' The string overload takes dd/MM/yyyy dates and a shift code: 08:00 to 08:45 gives 45
        ' minutes with shift A.
        t.StempleInn("960002", "9602", "DI", "F", "10", "06/03/2024", "08:00:00", "06/03/2024", "08:45:00", "A", Nothing, server)
        t.StempleInn("960001", "9699", "RE", "F", "10", {"Ukjent"}, server)
        Dim info = TR.Tidreg.HentStemplingsInfo("9601", server)
        Assert.Equal({"00", "I", "960001", "RE"}, {info.returkode, info.ansattstatus, info.ordrenr, info.arbeidstype})
        Dim sok = t.SokStemplinger(#3/1/2024#, #3/31/2024#, server, "9602", "9602")
        ' Only the two March clockings match; they come in date order, and the one with notes
        ' reports HasNote.
        Assert.Equal({"105", "45"}, sok.Select(Function(s) s.AntMinutter))
        Assert.Equal({"", "A"}, sok.Select(Function(s) s.SkiftKode))
        Assert.Equal({True, False}, sok.Select(Function(s) s.HasNote))
        Assert.Equal({"Skift olje", "Sjekk dekk"}, t.GetNotes(Lnr(server, 9601, 960001), server).Select(Function(n) n.note.Trim))
        Assert.Equal(0, CInt(Scalar(server, "select count(*) from tidrdta.dtds001 where sansft = 9699")))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J23_ClockOutAllFourWays()
        Dim server = Start(9601, 9602, 9603, 9604, 9605)
        Dim t As New TR.Tidreg
        For a = 1 To 5
            ' "96000" & a and "960" & a pair each employee 9601 to 9605 with its own order, 960001
            ' to 960005.
            t.StempleInn("96000" & a, "960" & a, "RE", "F", "10", Nothing, server)
        Next
        ' Clocked out at once, so the receipt counts 0 minutes and carries shift B.
        Dim kv = t.StempleUt("9601", server, "B")
        Assert.Equal({"OK", "9601", "960001", "RE", "B"}, {kv.status, kv.ansattnr, kv.ordrenr, kv.jobbtype, kv.skiftkode})
        Assert.Equal(0L, kv.antallminutter)
        ' A second clock-out returns a receipt whose status is Nothing, not an error.
        Assert.Null(t.StempleUt("9601", server).status)
        TR.Stempling.StempleUtMekaniker("9602", server)
        Dim mek As New WorkShop.Mechanic("Mekaniker 9603", "9603")
        ' A job number the mechanic is not clocked into leaves him clocked in; only 960003 ends
        ' it.
        mek.StampOutJobs(server, "960009")
        Assert.Equal("I", TR.Tidreg.HentStemplingsInfo("9603", server).ansattstatus)
        mek.StampOutJobs(server, "960003")
        ' Clocks out the range 9604 to 9605: "00" the first time, "01" once nobody in the range is
        ' left clocked in.
        Assert.Equal("00", t.KollektivUtstempling("9604", "9605", "", "", server))
        Assert.Equal("01", t.KollektivUtstempling("9604", "9605", "", "", server))
        ' Like "96##" keeps only this class's employees, all five of whom should now be out.
        Assert.Empty(TR.Tidreg.InnstempledeMekanikere(server).Where(Function(m) m.mekanikerid Like "96##"))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J24_CorrectDeleteAndAnnotate()
        Dim server = Start(9601)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", #3/5/2024 7:30:00 AM#, #3/5/2024 9:15:00 AM#, Nothing, server)
        t.StempleInn("960002", "9601", "RE", "F", "10", #3/6/2024 7:30:00 AM#, #3/6/2024 8:00:00 AM#, Nothing, server)
        Dim lnr1 = Lnr(server, 9601, 960001), lnr2 = Lnr(server, 9601, 960002)
        ' The correction rewrites clocking lnr1 completely, including order, job, department and
        ' times, and replaces its notes.
        t.StempleKorriger("960003", "9601", "DI", "F", "20", #3/5/2024 8:00:00 AM#, #3/5/2024 10:30:00 AM#, lnr1, {"Rettet"}, server)
        Dim d = t.HentStempling(lnr1, server)
        Assert.Equal({"960003", "DI", "20", "05/03/2024", "08:00:00", "10:30:00"}, {d.Ordrenummer, d.Jobbtype, d.Avdeling, d.Fradato, d.Frakl, d.Tilkl})
        Assert.Equal("Rettet", t.GetNotes(lnr1, server).Single.note.Trim)
        t.OppdaterNotatStempling({"Ny tekst", "Linje 2"}, lnr1, server)
        Assert.Equal({"Ny tekst", "Linje 2"}, t.GetNotes(lnr1, server).Select(Function(n) n.note.Trim))
        ' Marking needs both the order and the number to match: lnr1 now belongs to 960003 and is
        ' marked, but lnr2 belongs to 960002, so 960001 leaves it unmarked.
        TR.Tidreg.MerkSomImportert("960003", lnr1, server)
        TR.Tidreg.MerkSomImportert("960001", lnr2, server)
        Assert.Equal({True, False}, t.SokStemplinger(#3/1/2024#, #3/31/2024#, server, "9601", "9601").Select(Function(s) s.Importert))
        t.StempleInn("960004", "9601", "RE", "F", "10", Nothing, server)
        ' The note goes to the employee's running clocking, found by employee rather than by
        ' number.
        t.SkrivNotatAktivStempling({"Venter på deler"}, "9601", server)
        Assert.Equal("Venter på deler", t.GetNotes(Lnr(server, 9601, 960004), server).Single.note.Trim)
        t.SlettStempling(lnr1, server)
        ' A StemplingsInfo carrying only lopenr is enough to delete.
        t.SlettStempling(New TR.StemplingsInfo With {.lopenr = lnr2}, server)
        ' Nothing for both dates searches without a date limit, leaving only the running 960004.
        Assert.Equal({"960004"}, t.SokStemplinger(Nothing, Nothing, server, "9601", "9601").Select(Function(s) s.OrdreNrVerksted))
        ' The deleted clocking's notes are gone as well.
        Assert.Empty(t.GetNotes(lnr1, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J25_ReadOneClockingAndEmployeeState()
        Dim server = Start(9601, 9602)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", #3/5/2024 7:30:00 AM#, #3/5/2024 9:15:00 AM#, Nothing, server)
        Dim lnr1 = Lnr(server, 9601, 960001)
        Dim d = t.HentStempling(lnr1, server)
        ' Dates come as dd/MM/yyyy and times as HH:mm:ss strings.
        Assert.Equal({"960001", "9601", "RE", "F", "10", "05/03/2024", "07:30:00", "05/03/2024", "09:15:00", lnr1},
                     {d.Ordrenummer, d.Ansattnr, d.Jobbtype, d.Fakturakode, d.Avdeling, d.Fradato, d.Frakl, d.Tildato, d.Tilkl, d.Lopenummer})
        Dim u = t.HentUtStempletInfo(lnr1, server)
        ' The 105 minutes are 07:30 to 09:15.
        Assert.Equal({"9601", "RE", "10", "05/03/2024", "09:15:00", "105"}, {u.ansattnr, u.arbeidstype, u.avdnr, u.inndato, u.utkl, u.antallmin})
        t.StempleInn("960002", "9602", "DI", "F", "10", Nothing, server)
        ' The running clocking's start moves to 04/03/2024 07:05 and takes shift B; the result
        ' carries the new values.
        Dim e = TR.Tidreg.EndreStemplingsInfo("9602", "04/03/2024", "07:05:00", server, "B")
        Assert.Equal({"00", "I", "960002", "DI", "04/03/2024", "07:05:00", "B"}, {e.returkode, e.ansattstatus, e.ordrenr, e.arbeidstype, e.inndato, e.innkl, e.skiftkode})
        ' The time 25:00:00 is refused with "01".
        Assert.Equal("01", TR.Tidreg.EndreStemplingsInfo("9602", "04/03/2024", "25:00:00", server).returkode)
        ' 9601 has only a finished clocking and nothing running, so it also gets "01".
        Assert.Equal("01", TR.Tidreg.EndreStemplingsInfo("9601", "04/03/2024", "07:00:00", server).returkode)
        Dim s = TR.Tidreg.HentStemplingsInfo("9602", server)
        ' Read back separately, the new start shows the change was stored.
        Assert.Equal({"00", "04/03/2024", "07:05:00"}, {s.returkode, s.inndato, s.innkl})
        Assert.Equal("01", TR.Tidreg.HentStemplingsInfo("9699", server).returkode)
        server.Close()
    End Sub

    ' The running clocking holds the employee, so clocking it out names him; a blank number goes as 0.
    <Fact>
    Public Sub CT_J26_EmployeesClockingsAndTheRunningOne()
        Dim server = Start(9601)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", #3/5/2024 7:30:00 AM#, #3/5/2024 9:15:00 AM#, Nothing, server)
        t.StempleInn("960002", "9601", "DI", "F", "20", #3/6/2024 7:30:00 AM#, #3/6/2024 8:00:00 AM#, Nothing, server)
        ' Both finished clockings count.
        Assert.Equal(2, t.HentStemplinger("9601", server).Count)
        ' LopendeStempling stays Nothing until this object clocks in without times.
        Assert.Null(t.LopendeStempling)
        t.StempleInn("960003", "9601", "RE", "F", "10", Nothing, server)
        Dim list = t.HentStemplinger("9601", server)
        ' Newest first, and the running 960003 is not among them.
        Assert.Equal({"960002 9601 DI 06/03/2024 07:30:00 08:00:00", "960001 9601 RE 05/03/2024 07:30:00 09:15:00"},
                     list.Select(Function(s) String.Join(" ", s.OrderNr, s.MekId, s.Arbtype, s.StemplingDato, s.StemplingInnKl, s.StemplingUtKl)))
        Dim lop = t.LopendeStempling
        Assert.Equal({"960003", "9601", Lnr(server, 9601, 960003)}, {lop.OrderId, lop.MekId, lop.LopeNummer})
        lop.StempleUt(server)
        ' Clocking out the running one through its own object leaves 9601 with a blank status.
        Assert.Equal("", TR.Tidreg.HentStemplingsInfo("9601", server).ansattstatus)
        Assert.Empty(t.HentStemplinger("", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J27_WhoIsClockedInNow()
        Dim server = Start(9601, 9602, 9603)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", Nothing, server)
        t.StempleInn("960002", "9602", "DI", "F", "20", Nothing, server)
        t.StempleInn("960003", "9603", "RE", "F", "10", Nothing, server)
        ' 9603 is out again, so it is left out of the lists below.
        t.StempleUt("9603", server)
        ' 9604 gets an order, date and time in dtia001 but no clocking in dtds001, and both lists
        ' still report it as clocked in.
        Exec(server, "insert into tidrdta.dtia001 (aansft, anvnft, aavdft, aaonft, adaift, asklft) values (9604, 'Uten kode', 10, 960004, '2024-03-05', '07:00')")
        Dim mek = TR.Tidreg.InnstempledeMekanikere(server).Where(Function(m) m.mekanikerid Like "96##")
        Assert.Equal({"9601:960001", "9602:960002", "9604:960004"}, mek.Select(Function(m) m.mekanikerid & ":" & m.ordrenr))
        ' Sorted by employee so that the indexes below are fixed: inn(1) is 9602 and inn(2) is
        ' 9604.
        Dim inn = TR.Tidreg.HentInnstemplede(server).Where(Function(i) i.Ansattnr Like "96##").OrderBy(Function(i) i.Ansattnr).ToList
        Assert.Equal({"9601", "9602", "9604"}, inn.Select(Function(i) i.Ansattnr))
        Assert.Equal({Lnr(server, 9602, 960002), "20", "DI", "Mekaniker 9602"}, {inn(1).Lopenr, inn(1).Avdeling, inn(1).Jobb_type, inn(1).Ansattnavn.Trim})
        ' With no clocking row, 9604 has no running number; its '2024-03-05' is shown as
        ' 05.03.2024.
        Assert.Equal({Nothing, "05.03.2024"}, {inn(2).Lopenr, inn(2).Inn_dato})
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J28_HistoryAndSearch()
        Dim server = Start(9601, 9602)
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", #3/5/2024 7:30:00 AM#, #3/5/2024 9:15:00 AM#, {"Notat"}, server)
        t.StempleInn("960002", "9601", "MØ", "F", "10", #3/5/2024 10:00:00 AM#, #3/5/2024 10:30:00 AM#, Nothing, server)
        t.StempleInn("960002", "9601", "DI", "F", "20", #3/6/2024 7:30:00 AM#, #3/6/2024 8:00:00 AM#, Nothing, server)
        t.StempleInn("960003", "9602", "RE", "F", "10", #3/6/2024 9:00:00 AM#, #3/6/2024 9:20:00 AM#, Nothing, server)
        ' Takes dd.MM.yyyy dates. Only 30 minutes dated 06.03 show for 960002, so the 10:00 MØ
        ' clocking on 05.03 does not appear; rows come newest first.
        Dim h = TR.Tidreg.HentHistorikk(server, "05.03.2024", "06.03.2024", "9601")
        Assert.Equal({"960002:30:06.03.2024", "960001:105:05.03.2024"}, h.Select(Function(x) x.Ordrenr_verksted & ":" & x.StempletMinutter & ":" & x.Inn_dato))
        Assert.Equal("Mekaniker 9601", h(0).Ansattnavn)
        ' Without an employee: two rows for 9601 and one for 9602.
        Assert.Equal(3, TR.Tidreg.HentHistorikk(server, "05.03.2024", "06.03.2024").Where(Function(x) x.Ansattnr Like "96##").Count)
        Dim sist = TR.Tidreg.HentSistStemplingAnsatt("9601", "960001", server)
        Assert.Equal({"105", "RE"}, {sist.StempletMinutter.ToString, sist.Jobb_type})
        ' Takes dd/MM/yyyy dates and lists all three of 9601's clockings in time order. Anmerkning
        ' is 1 only on the one with a note.
        Dim v = TR.Tidreg.VisStemplingsHistorikk("05/03/2024", "06/03/2024", "9601", server)
        Assert.Equal({"RE:1:09:15:00", "MØ:0:10:30:00", "DI:0:08:00:00"}, v.Select(Function(x) x.Jobb_type & ":" & x.Anmerkning & ":" & x.Ut_klokken))
        Assert.Equal("Mekaniker 9601", v(0).Ansattnavn)
        ' Named arguments skip the employee range, so the order range alone finds 9602's clocking.
        Dim sok = t.SokStemplinger(#3/6/2024#, #3/6/2024#, server, fraOrdreNr:="960003", tilOrdreNr:="960003")
        Assert.Equal("9602", sok.Single.Ansattnr)
        Assert.Empty(t.SokStemplinger(#3/7/2024#, #3/8/2024#, server, "9601", "9601"))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J29_OrdersForTimeRegistration()
        Dim server = Start(9601)
        Exec(server, "delete from dagvdta.dsit001 where tdnrfs between 96000 and 96999")
        Exec(server, "delete from tidrdta.dtiq001 where qdnrft between 96000 and 96999")
        Exec(server, "insert into dagvdta.dsit001 (tdnrfs, tknrfs, tregfs, tsd3fs, ton2fs) values (96001, 1, 'AB12345', '2024-03-05', 960001), " &
             "(96002, 2, 'CD67890', '2024-03-06', 960002), (96003, 3, 'EF11111', '2024-03-06', 0), (96004, 4, 'GH22222', '2024-03-08', 960004)")
        ' 90 minutes are planned for 9601 on journal 96001.
        Exec(server, "insert into tidrdta.dtiq001 (qansft, qdnrft, qseqft, qidtft, qiklft, qtmnft) values (9601, 96001, 1, '2024-03-05', '08:00', 90)")
        Dim t As New TR.Tidreg
        t.StempleInn("960001", "9601", "RE", "F", "10", #3/5/2024 8:00:00 AM#, #3/5/2024 9:00:00 AM#, Nothing, server)
        ' The second clocking has a blank billing code: 60 + 30 = 90 minutes in total, 60 of them
        ' billable.
        t.StempleInn("960001", "9601", "RE", "", "10", #3/5/2024 9:00:00 AM#, #3/5/2024 9:30:00 AM#, Nothing, server)
        ' The running clocking on 960002 sets OrdreStempletInn.
        t.StempleInn("960002", "9601", "RE", "F", "10", Nothing, server)
        ' Integer division keeps journals 96000 to 96999 (96001 \ 1000 = 96); 96004, dated 8
        ' March, falls outside the range.
        Dim planlagt = TR.Tidreg.HentPlanlagteOrdrer(#3/5/2024#, #3/6/2024#, server).Where(Function(o) o.Dagboknr \ 1000 = 96).OrderBy(Function(o) o.Dagboknr)
        ' 96002 has no plan, so its mechanic is 0 with a blank name and it counts 0 minutes
        ' despite the running clocking. 96003 has order 0 and all zeros.
        Assert.Equal({"96001 960001 AB12345 9601 Mekaniker 9601 90 90 60 False", "96002 960002 CD67890 0  0 0 0 True", "96003 0 EF11111 0  0 0 0 False"},
                     planlagt.Select(Function(o) String.Join(" ", o.Dagboknr, o.Ordrenr, o.Regnr, o.MekanikerId, o.MekanikerNavn.Trim, o.TavleAntallMinutter,
                                                              o.TotaltStemplet, o.TotaltFakturerbartStemplet, o.OrdreStempletInn)))
        Dim oversikt = TR.Tidreg.HentOrdreOversikt(#3/5/2024#, #3/6/2024#, server).Where(Function(o) o.Ordrenr Like "96000#")
        ' 960002 shows no mechanic and 0 minutes but is running; 960001 has 90 minutes from 9601.
        Assert.Equal({"960002  0 True", "960001 9601 90 False"}, oversikt.Select(Function(o) String.Join(" ", o.Ordrenr, o.MekanikerId, o.TotaltStemplet, o.OrdreStempletInn)))
        ' January has no journals of this class.
        Assert.Empty(TR.Tidreg.HentOrdreOversikt(#1/1/2024#, #1/2/2024#, server).Where(Function(o) o.Ordrenr Like "96000#"))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J30_WorkMatrixAndCodeLists()
        Dim server = Connect()
        Exec(server, "delete from tidrdta.dtix001 where xkeyft like '96%'")
        Exec(server, "insert into tidrdta.dtix001 (xtypft, xkeyft, xtxtft) values ('02', '961', 'Verksted'), ('02', '962', 'Karosseri'), ('03', '96', 'Reparasjon')")
        Dim m = TR.Tidreg.HentArbeidsMatrise("29/02/2024", "02/03/2024", "07:00:00", "15:30:00", server)
        ' One row for each day in the range, both ends and the leap day included, with day and
        ' month without leading zeros. kode follows the weekday: 29 Feb 2024 is a Thursday (4), 1
        ' Mar a Friday (5), 2 Mar a Saturday (6).
        Assert.Equal({"29/2/2024 07:00:00 15:30:00 4", "1/3/2024 07:00:00 15:30:00 5", "2/3/2024 07:00:00 15:30:00 6"},
                     m.Select(Function(x) String.Join(" ", x.dato, x.frakl, x.tilkl, x.kode)))
        ' A range that runs backwards gives no rows.
        Assert.Empty(TR.Tidreg.HentArbeidsMatrise("02/03/2024", "29/02/2024", "07:00:00", "15:30:00", server))
        Assert.Equal({"961 Verksted", "962 Karosseri"}, TR.Tidreg.GetSections(server).Where(Function(s) s.Code Like "96*").Select(Function(s) s.Code & " " & s.Desc))
        Assert.Equal("Reparasjon", TR.Tidreg.GetJobTypes(server).Single(Function(j) j.Code = "96").Desc)
        server.Close()
    End Sub
End Class
