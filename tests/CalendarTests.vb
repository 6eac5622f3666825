Imports RentaTec.Iseries
Imports RentaTec.WorkShop
Imports RentaTec.WorkShop.Calendar
Imports RentaTec.WorkShop.AlertSettings

''' <summary>Workshop calendar, absences, mechanics and the schedule.</summary>
Public Class CalendarTests

    ''' <summary>
    ''' 15 March 2030 is a Friday, so Day and Day.AddDays(1) match the Fredag and Lørdag settings
    ''' used in WJ_J3, and the dates asserted as 15.03.2030 or 2030-03-15 follow from it.
    ''' </summary>
    Private Shared ReadOnly Day As New Date(2030, 3, 15)

    ' The calendar row that dtp000r answers with: mode, 7 x start/end, 7 x lunch start/end.
    Private Shared Sub Calendar(server As Server, mode As String)
        ' Clearing the table first leaves the inserted row, with id 1, as its only row, so
        ' CalendarConfig reads exactly the values below.
        Exec(server, "delete from ixnera.kalender")
        ' Traced through the array: Monday to Thursday run 07:30–15:30, Friday 07:30–14:00,
        ' Saturday 09:00–13:00 and Sunday 00:00–00:00; the lunch pairs give 11:30–12:00 for Monday
        ' to Thursday and 0,0 for Friday to Sunday.
        Exec(server, "insert into ixnera.kalender values (1, ?)", "{" & mode & ",07:30,15:30,07:30,15:30,07:30,15:30,07:30,15:30,07:30,14:00,09:00,13:00,00:00,00:00," &
             "11:30,12:00,11:30,12:00,11:30,12:00,11:30,12:00,0,0,0,0,0,0}")
    End Sub

    ' Employees 901-904 with an empty schedule, no absences and no clockings.
    Private Shared Function Staff(server As Server) As Server
        ' These deletes remove the test employees and their dtiq001, dtiu001 and dtds001 rows, so
        ' slots, absences or clockings from earlier runs cannot change what a test counts or
        ' lists.
        Exec(server, "delete from tidrdta.dtia001 where aansft::text in ('901','902','903','904')")
        Exec(server, "delete from tidrdta.dtiq001 where qansft between 901 and 904")
        Exec(server, "delete from tidrdta.dtiu001 where uansft between 901 and 904")
        Exec(server, "delete from tidrdta.dtds001 where sansft between 901 and 904")
        ' The columns are employee number, name, department, code and aaonft. WJ_J9 expects 903,
        ' with code U, and 904, in department 901, only from MechanicsAll, while 901 and 902 also
        ' come from Mechanics.
        For Each m In {({"901", "Ola Mekaniker", "5", "", "5001"}), ({"902", "Kari Mekaniker", "12", "", "0"}),
                       ({"903", "Per Sluttet", "5", "U", "5001"}), ({"904", "Lise Kontor", "901", "", "0"})}
            Exec(server, "insert into tidrdta.dtia001 (aansft, anvnft, aavdft, akodft, aaonft) values (?,?,?,?,?)", m(0), m(1), m(2), m(3), m(4))
        Next
        Return server
    End Function

    ''' <summary>
    ''' Books mechanic mec on orderDate (dd.MM.yyyy) from start for the given minutes. journal
    ''' becomes the order's Id, as WJ_J10 reads back. The status from Order.Save is returned, but
    ''' every caller here ignores it.
    ''' </summary>
    Private Shared Function Booking(server As Server, journal As String, mec As String, orderDate As String, start As String, minutes As Integer) As String
        Return New Order(journal, orderDate, start, minutes, New Mechanic("", mec)).Save(server)
    End Function

    ''' <summary>
    ''' Loads the mode-2 row and checks the six day names and Monday's times split into two-digit
    ''' hour and minute strings. It then checks Friday's lunch of 0 and how the day list follows a
    ''' changed or unknown mode.
    ''' </summary>
    <Fact>
    Public Sub WJ_J1_ReadOpeningHoursAndLunch()
        Dim server = Connect()
        Calendar(server, "2")
        Dim cc As New CalendarConfig(server)
        Assert.Equal(CalendarConfig.DayCountModus.MondayToSaturday, cc.CountModus)
        Assert.Equal({"Mandag", "Tirsdag", "Onsdag", "Torsdag", "Fredag", "Lørdag"}, cc.CalendarDays.Select(Function(d) d.Name))
        Assert.Equal({"07", "30", "15", "30", "11", "30", "12", "00"}, {cc.CalendarDays(0).StartHour, cc.CalendarDays(0).StartMinute,
                     cc.CalendarDays(0).EndHour, cc.CalendarDays(0).EndMinute, cc.CalendarDays(0).LunchStartHour,
                     cc.CalendarDays(0).LunchStartMinute, cc.CalendarDays(0).LunchEndHour, cc.CalendarDays(0).LunchEndMinute})
        ' A lunch of "0" is no lunch.
        Assert.Equal({"14", "00", "00", "00"}, {cc.CalendarDays(4).EndHour, cc.CalendarDays(4).EndMinute, cc.CalendarDays(4).LunchStartHour, cc.CalendarDays(4).LunchEndHour})
        ' Seven days adds Sunday only: the loaded Saturday stays at index 5.
        cc.CountModus = CalendarConfig.DayCountModus.MondayToSunday
        ' Sunday's stored 00:00 is not used. The added day starts at 08, while Saturday keeps its
        ' stored 09.
        Assert.Equal({"Lørdag 09", "Søndag 08"}, cc.CalendarDays.Skip(5).Select(Function(d) d.Name & " " & d.StartHour))
        ' An unknown mode code keeps Monday to Friday.
        Calendar(server, "9")
        cc = New CalendarConfig(server)
        Assert.Equal(CalendarConfig.DayCountModus.MondayToFriday, cc.CountModus)
        Assert.Equal(5, cc.CalendarDays.Count)
        server.Close()
    End Sub

    ''' <summary>
    ''' Saves a changed Monday and day mode, reloads them, and then reads the stored text directly
    ''' to see the mode code that MondayToFriday is written as.
    ''' </summary>
    <Fact>
    Public Sub WJ_J2_SaveOpeningHoursAndDayMode()
        Dim server = Connect()
        Calendar(server, "1")
        Dim cc As New CalendarConfig(server)
        cc.CountModus = CalendarConfig.DayCountModus.MondayToSunday
        ' The lunch 12:00–12:30 replaces Monday's 11:30–12:00, so after the reload the lunch start
        ' hour reads 12 and the lunch end minute 30.
        cc.CalendarDays(0) = New CalendarDaySetting("Mandag", "08:15", "16:45", "12:00", "12:30")
        Assert.True(cc.save(server))
        cc = New CalendarConfig(server)
        Assert.Equal(CalendarConfig.DayCountModus.MondayToSunday, cc.CountModus)
        Assert.Equal({"08", "15", "16", "45", "12", "30"}, {cc.CalendarDays(0).StartHour, cc.CalendarDays(0).StartMinute, cc.CalendarDays(0).EndHour,
                     cc.CalendarDays(0).EndMinute, cc.CalendarDays(0).LunchStartHour, cc.CalendarDays(0).LunchEndMinute})
        ' Sunday came from the mode change rather than the loaded row, and it comes back after the
        ' save as 08 to 16.
        Assert.Equal({"Søndag", "08", "16"}, {cc.CalendarDays(6).Name, cc.CalendarDays(6).StartHour, cc.CalendarDays(6).EndHour})
        ' Back to five days: the weekend goes out with its defaults and is not loaded again.
        cc.CountModus = CalendarConfig.DayCountModus.MondayToFriday
        Assert.Equal(5, cc.CalendarDays.Count)
        Assert.True(cc.save(server))
        cc = New CalendarConfig(server)
        Assert.Equal(CalendarConfig.DayCountModus.MondayToFriday, cc.CountModus)
        Assert.Equal(5, cc.CalendarDays.Count)
        ' left(..., 14) takes the brace, the mode code, a comma and Monday's start and end: 1 + 1
        ' + 1 + 5 + 1 + 5 = 14 characters. So MondayToFriday is stored as code 1, and Monday's
        ' 08:15–16:45 survived the second save.
        Assert.Equal("{1,08:15,16:45", CStr(Scalar(server, "select left(verdier::text, 14) from ixnera.kalender")))
        server.Close()
    End Sub

    ''' <summary>
    ''' Available minutes are the opening hours less lunch, work minutes are the sum of that date's
    ''' bookings, and spare minutes are the difference.
    ''' </summary>
    <Fact>
    Public Sub WJ_J3_MinutesOfAMechanicsDay()
        Dim server = Staff(Connect())
        Booking(server, "990301", "901", "15.03.2030", "08:00", 60)
        Booking(server, "990302", "901", "15.03.2030", "13:00", 30)
        Booking(server, "990303", "901", "16.03.2030", "08:00", 120)
        Dim work As New OrderList(server, 901, "15/03/2030", "16/03/2030")
        Dim setting As New CalendarDaySetting("Fredag", "07:30", "15:30", "11:30", "12:00")
        Dim cd As New CalendarDay(Day, New Mechanic("", "901"), work, setting)
        ' Friday 07:30–15:30 is 480 minutes less the 30-minute lunch, giving 450. The 08:00 and
        ' 13:00 bookings give 60 + 30 = 90, and 450 − 90 = 360. The Saturday booking in the same
        ' OrderList is not counted here.
        Assert.Equal({450, 90, 360}, {cd.TotalAvailableMinutes, cd.TotalWorkMinutes, cd.TotalSpareMinutes})
        cd = New CalendarDay(Day.AddDays(1), New Mechanic("", "901"), work, New CalendarDaySetting("Lørdag", "08:00", "12:00", "0", "0"))
        ' Saturday 08:00–12:00 is 240 minutes with no lunch, and its one 120-minute booking leaves
        ' 120.
        Assert.Equal({240, 120, 120}, {cd.TotalAvailableMinutes, cd.TotalWorkMinutes, cd.TotalSpareMinutes})
        server.Close()
    End Sub

    ''' <summary>
    ''' Builds a one-day absence (repeat type 1) on d from fromHour to toHour, or a period (repeat
    ''' type 2) up to repeatTo when repeatTo is given. Nothing for a Date is Date.MinValue, and that
    ''' is the value the If compares against.
    ''' </summary>
    Private Shared Function Away(mec As String, d As Date, fromHour As Integer, toHour As Integer, type As String, Optional repeatTo As Date = Nothing) As Absence
        Return New Absence With {.MecId = mec, .AbsenceDate = d, .FromTime = d.AddHours(fromHour), .ToTime = d.AddHours(toHour),
                                 .Absencetype = type, .Recurringtype = If(repeatTo = Nothing, "1", "2"), .Recurringcode = "",
                                 .RecurringToDate = repeatTo, .ShortDescription = "Kurs " & type}
    End Function

    <Fact>
    Public Sub WJ_J4_SaveAndDeleteAnAbsence()
        Dim server = Staff(Connect())
        ' Both a one-day absence and a period save with status 20.
        Assert.Equal("20", Away("901", Day, 8, 12, "S").Save(server))
        Assert.Equal("20", Away("902", Day, 8, 16, "F", Day.AddDays(5)).Save(server))
        ' Range(901, 2) yields 901 and 902. urtdft holds 15 March for the one-day absence and 20
        ' March, the repeat-to date, for the period.
        Assert.Equal({"2030-03-15", "2030-03-20"}, Enumerable.Range(901, 2).Select(Function(m) CStr(Scalar(server, "select urtdft::text from tidrdta.dtiu001 where uansft=?", m))))
        ' A new Absence built with the same values deletes the saved one and answers 20.
        Assert.Equal("20", Away("901", Day, 8, 12, "S").Delete(server))
        ' Deleting it again finds nothing.
        Assert.Equal("51", Away("901", Day, 8, 12, "S").Delete(server))
        ' Only 902's period is left after 901's absence was deleted.
        Assert.Equal(1L, CLng(Scalar(server, "select count(*) from tidrdta.dtiu001 where uansft between 901 and 902")))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J5_IsAMechanicAbsentOnADate()
        Dim server = Staff(Connect())
        Away("902", Day, 8, 16, "F", Day.AddDays(5)).Save(server)
        Away("901", Day.AddDays(1), 9, 11, "S").Save(server)
        ' Day + 2 lies inside 902's period from Day to Day + 5, so the period itself comes back
        ' with its first date, its repeat-to date and its 08–16 hours.
        Dim a = Absence.CheckAbsenceOnDate("902", Day.AddDays(2), server)
        Assert.Equal({"902", "F", "2", "Kurs F"}, {a.MecId.ToString, a.Absencetype.Trim, a.Recurringtype, a.ShortDescription.Trim})
        Assert.Equal({Day, Day.AddDays(5)}, {a.AbsenceDate, a.RecurringToDate})
        Assert.Equal({8, 16}, {a.FromTime.Hour, a.ToTime.Hour})
        ' A day absence is found on its day.
        a = Absence.CheckAbsenceOnDate("901", Day.AddDays(1), server)
        Assert.Equal({"901", "S", "1", "9"}, {a.MecId.ToString, a.Absencetype.Trim, a.Recurringtype, a.FromTime.Hour.ToString})
        ' The day after the period or the day, and another mechanic, find nothing.
        Assert.Null(Absence.CheckAbsenceOnDate("902", Day.AddDays(6), server).MecId)
        Assert.Null(Absence.CheckAbsenceOnDate("901", Day.AddDays(2), server).MecId)
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J6_ListAbsencesInAPeriod()
        Dim server = Staff(Connect())
        Away("901", Day, 8, 10, "S").Save(server)
        Away("901", Day, 13, 14, "L").Save(server)
        Away("902", Day.AddDays(-3), 8, 16, "F", Day.AddDays(1)).Save(server)
        Away("901", Day.AddDays(9), 8, 9, "S").Save(server)
        ' The Day to Day + 1 list includes 902's period that began three days earlier and leaves
        ' out 901's absence on Day + 9. Filtering on ids starting with 90 compares only the test
        ' employees.
        Dim all = New AllAbsenceList(Day, Day.AddDays(1), server).Where(Function(a) a.MecId.ToString.StartsWith("90")).ToList
        Assert.Equal({"901 08", "901 13", "902 08"}, all.Select(Function(a) a.MecId.ToString & " " & a.FromTime.ToString("HH")))
        ' Both of 901's absences on Day come back, the 08:00 one before the 13:00 one.
        Assert.Equal({"S", "L"}, New AbsenceList("901", Day, Day, server).Select(Function(a) a.Absencetype.Trim))
        ' Only period absences (repeat type 1 or 2) when asked for; all of them have one here.
        Assert.Single(New AbsenceList("902", Day, Day, server, True))
        Dim dict As New AbsenceDictionary("901", Day, Day.AddDays(10), server)
        ' Keys are the mechanic, the date as ddMMyyyy and a running number within that date. The
        ' two absences on 15 March get 0 and 1, and the one on 24 March (Day + 9, inside the range
        ' to Day + 10) gets 0.
        Assert.Equal({"901_15032030_0", "901_15032030_1", "901_24032030_0"}, dict.Keys)
        Assert.Equal("L", dict("901_15032030_1").Absencetype.Trim)
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J7_CheckASlotForADoubleBooking()
        Dim server = Staff(Connect())
        Booking(server, "990701", "901", "15.03.2030", "08:00", 60)
        ' Sjekk answers the Id of the overlapping booking, or an empty string. 08:30 for 30
        ' minutes lies inside 08:00–09:00, and 07:30 for 45 minutes ends at 08:15, after the
        ' booking starts.
        Assert.Equal("990701", SjekkDobbelbooking.Sjekk("901", "15/03/2030", "08:30", "30", server))
        Assert.Equal("990701", SjekkDobbelbooking.Sjekk("901", "15/03/2030", "07:30", "45", server))
        ' 09:00 starts exactly when the booking ends, so it does not clash. The same 08:30 slot is
        ' free for 902.
        Assert.Equal("", SjekkDobbelbooking.Sjekk("901", "15/03/2030", "09:00", "30", server))
        Assert.Equal("", SjekkDobbelbooking.Sjekk("902", "15/03/2030", "08:30", "30", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J8_AlertTypeAndMediumChoices()
        ' These choice lists need no server. The alert types start with an empty code, followed by
        ' P and X.
        Assert.Equal({"", "P", "X"}, New AlertTypes().Select(Function(a) a.AlertCode))
        Assert.Equal({"S", "E"}, New AlertMedias().Select(Function(a) a.AlertMediaCode))
    End Sub

    <Fact>
    Public Sub WJ_J9_ListMechanicsAndLookUpAName()
        Dim server = Staff(Connect())
        ' Like "90[1-4]" keeps only ids 901 to 904. Department reads back as three digits, so
        ' department 5 shows as 005.
        Dim ours = Function(l As List(Of Mechanic)) l.Where(Function(m) m.Id Like "90[1-4]").Select(Function(m) m.Id & " " & m.Name.Trim & " " & m.Department).ToArray
        Assert.Equal({"901 Ola Mekaniker 005", "902 Kari Mekaniker 012"}, ours(New Mechanics(server)))
        ' The department filter 5 returns 901 but not 903, which is also in department 5 but
        ' absent from Mechanics altogether.
        Assert.Equal({"901 Ola Mekaniker 005"}, ours(New Mechanics(server, "5")))
        Assert.Equal({"901 Ola Mekaniker 005", "902 Kari Mekaniker 012", "903 Per Sluttet 005", "904 Lise Kontor 901"}, ours(New MechanicsAll(server)))
        ' An id with a leading space still finds 902, while 903 gets an empty name.
        Assert.Equal("Kari Mekaniker", Mechanic.GetMechanicName(" 902", server))
        Assert.Equal("", Mechanic.GetMechanicName("903", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J10_AMechanicsBookedSlots()
        Dim server = Staff(Connect())
        Booking(server, "991001", "901", "15.03.2030", "08:00", 60)
        Booking(server, "991002", "901", "16.03.2030", "10:30", 45)
        Booking(server, "991003", "902", "15.03.2030", "08:00", 30)
        Booking(server, "991004", "901", "18.03.2030", "08:00", 30)
        Dim list As New OrderList(server, 901, "15/03/2030", "16/03/2030")
        ' The range 15–16 March includes both days, while 902's booking and the 18 March one are
        ' left out. Start gains seconds, and Department is 5, the same as 901's department in
        ' Staff.
        Assert.Equal({"991001 15.03.2030 08:00:00 60 5", "991002 16.03.2030 10:30:00 45 5"},
                     list.Select(Function(o) o.Id & " " & o.OrderDate & " " & o.Start & " " & o.MinuteRange & " " & o.Department))
        Assert.Equal("901", list(0).Mechanic.Id)
        ' The last argument filters on department: 7 gives nothing, and 5 keeps both bookings.
        Assert.Empty(New OrderList(server, 901, "15/03/2030", "16/03/2030", "7"))
        Assert.Equal(2, New OrderList(server, 901, "15/03/2030", "16/03/2030", "5").Count)
        ' GetOrderList runs to 18 March, so the third booking is included, and the orders carry
        ' the name Ola given to the calling Mechanic.
        Dim own = New Mechanic("Ola", "901").GetOrderList(server, "15/03/2030", "18/03/2030")
        Assert.Equal({"991001", "991002", "991004"}, own.Select(Function(o) o.Id))
        Assert.Equal("Ola", own(2).Mechanic.Name)
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J11_IsAMechanicFreeForASlot()
        Dim server = Staff(Connect())
        Booking(server, "991101", "901", "15.03.2030", "08:00", 60)
        Dim mec As New Mechanic("", "901")
        ' 08:30–09:00 falls inside the booked 08:00–09:00, so 901 is not free.
        Assert.False(mec.CheckAvailability(server, New Order("991102", "15.03.2030", "08:30:00", 30), "15/03/2030", "16/03/2030"))
        ' A job that starts as the booked one ends, or ends as it starts, fits.
        Assert.True(mec.CheckAvailability(server, New Order("991102", "15.03.2030", "09:00:00", 30), "15/03/2030", "16/03/2030"))
        Assert.True(mec.CheckAvailability(server, New Order("991102", "15.03.2030", "07:30:00", 30), "15/03/2030", "16/03/2030"))
        ' A start without seconds, as ChangeOrderTime sets it.
        Assert.False(mec.CheckAvailability(server, New Order("991102", "15.03.2030", "08:45", 30), "15/03/2030", "16/03/2030"))
        ' 09:15 is clear of the booking, and 902 has no booking at all.
        Assert.True(mec.CheckAvailability(server, New Order("991102", "15.03.2030", "09:15:00", 30), "15/03/2030", "16/03/2030"))
        Assert.True(New Mechanic("", "902").CheckAvailability(server, New Order("991102", "15.03.2030", "08:30:00", 30), "15/03/2030", "16/03/2030"))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J12_StampOutAMechanicsJobs()
        Dim server = Staff(Connect())
        Dim t As New Tidreg.Tidreg
        ' Clocks mechanic 901 in on two orders, 5001 and 5002.
        t.StempleInn("5001", "901", "RE", "F", "5", Nothing, server)
        t.StempleInn("5002", "901", "RE", "F", "5", Nothing, server)
        Dim clockedIn = Function() Tidreg.Tidreg.InnstempledeMekanikere(server).Where(Function(m) m.mekanikerid = "901").Select(Function(m) m.ordrenr)
        Dim mec As New Mechanic("Ola", "901")
        ' Passing an order number stamps out only that job, so 5001 stays clocked in. Without it,
        ' every remaining job of the mechanic is stamped out.
        mec.StampOutJobs(server, "5002")
        Assert.Equal({"5001"}, clockedIn())
        mec.StampOutJobs(server)
        Assert.Empty(clockedIn())
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J13_BookCheckAndMoveASlot()
        Dim server = Staff(Connect())
        ' The order's dsio001 row starts with an empty status, so the test can see that Save sets
        ' it to B.
        Exec(server, "delete from dagvdta.dsio001 where odnrfs = 991301")
        Exec(server, "insert into dagvdta.dsio001 (odnrfs, ostsfs) values (991301, '')")
        Dim o As New Order("991301", "15.03.2030", "08:00", 60, New Mechanic("", "901"))
        Assert.Equal("00", o.Save(server))
        Assert.Equal("B", Scalar(server, "select ostsfs from dagvdta.dsio001 where odnrfs = 991301"))
        Dim other As New Order("991302", "15.03.2030", "12:00", 30, New Mechanic("", "901"))
        ' CheckSave for the other order answers 71 when 08:30 collides with o's 08:00–09:00 slot
        ' for the same mechanic, and 00 when no start is given.
        Assert.Equal("71", other.CheckSave(o.Mechanic, Day, "08:30", "", server))
        Assert.Equal("00", other.CheckSave(o.Mechanic, Day, "", "", server))
        ' Moves o to 902 on 16 March at 10:00 for 45 minutes. The two lists below show that it
        ' left 901.
        Assert.Equal("00", o.ChangeOrderTime(New Mechanic("", "902"), Day.AddDays(1), "10:00", "45", server))
        Assert.Equal({"991301 16.03.2030 10:00:00 45"}, New OrderList(server, 902, "15/03/2030", "16/03/2030").Select(Function(x) x.Id & " " & x.OrderDate & " " & x.Start & " " & x.MinuteRange))
        Assert.Empty(New OrderList(server, 901, "15/03/2030", "16/03/2030"))
        ' The old slot is not where the caller says: nothing moves.
        Assert.Equal("51", o.ChangeOrderTimeNy("15.03.2030", "10:00", "45", "902", New Mechanic("", "901"), Day, "07:00", "30", server))
        ' The arguments are the old date, start, minutes and mechanic id, then the new mechanic,
        ' date, start and minutes. With the right old slot on 16 March, the order moves back to
        ' 901 at 07:00 for 30 minutes.
        Assert.Equal("00", o.ChangeOrderTimeNy("16.03.2030", "10:00", "45", "902", New Mechanic("", "901"), Day, "07:00", "30", server))
        Assert.Equal({"991301 07:00:00 30"}, New OrderList(server, 901, "15/03/2030", "15/03/2030").Select(Function(x) x.Id & " " & x.Start & " " & x.MinuteRange))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J13_DeleteSlots()
        Dim server = Staff(Connect())
        ' The same order gets two slots for 901, 08:00 through o and 13:00 through Booking. Delete
        ' removes only o's own slot, and it answers 51 once that slot is gone.
        Dim o As New Order("991311", "15.03.2030", "08:00", 60, New Mechanic("", "901"))
        o.Save(server)
        Booking(server, "991311", "901", "15.03.2030", "13:00", 60)
        Assert.Equal("00", o.Delete(server))
        Assert.Equal("51", o.Delete(server))
        Assert.Equal({"13:00:00"}, New OrderList(server, 901, "15/03/2030", "15/03/2030").Select(Function(x) x.Start))
        Booking(server, "991311", "902", "15.03.2030", "08:00", 60)
        ' DeleteAll removes every dtiq001 row of the order, including the one just booked for 902.
        Assert.Equal("00", o.DeleteAll(server))
        Assert.Equal(0L, CLng(Scalar(server, "select count(*) from tidrdta.dtiq001 where qdnrft = 991311")))
        Booking(server, "991312", "901", "15.03.2030", "08:00", 60)
        Booking(server, "991313", "901", "15.03.2030", "10:00", 60)
        ' DeleteScheduleOrder answers a single-digit 0, and it takes the date with slashes.
        ' DeleteOrderReservation takes dots and seconds, and it answers 00 and then 51 for the
        ' same slot.
        Assert.Equal("0", Order.DeleteScheduleOrder("901", "991312", "15/03/2030", "08:00", server))
        Assert.Equal("00", Order.DeleteOrderReservation(server, "901", "991313", "15.03.2030", "10:00:00", "60"))
        Assert.Equal("51", Order.DeleteOrderReservation(server, "901", "991313", "15.03.2030", "10:00:00", "60"))
        Assert.Empty(New OrderList(server, 901, "15/03/2030", "15/03/2030"))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J14_MoveABookingToAnotherMechanic()
        Dim server = Staff(Connect())
        Booking(server, "991401", "902", "15.03.2030", "09:00", 60)
        Booking(server, "991402", "901", "15.03.2030", "08:30", 60)
        Dim o = New OrderList(server, 901, "15/03/2030", "15/03/2030").Item(0)
        ' Mechanic 902 is busy from 09:00.
        Assert.False(o.ChangeMechanic(New Mechanic("", "902"), server))
        ' 903 has no bookings and is accepted even though it is absent from Mechanics. The order
        ' keeps its 08:30 start.
        Assert.True(o.ChangeMechanic(New Mechanic("", "903"), server))
        Assert.Equal({"991402 08:30:00"}, New OrderList(server, 903, "15/03/2030", "15/03/2030").Select(Function(x) x.Id & " " & x.Start))
        Assert.Empty(New OrderList(server, 901, "15/03/2030", "15/03/2030"))
        server.Close()
    End Sub

    <Fact>
    Public Sub WJ_J15_ChangeAJournalsArrivalTime()
        Dim server = Connect()
        ' InTime carries only the time of day, on the first day of year 1.
        Dim oj As New OrderJournal With {.Customer = New Customer.Customer With {.ID = "990042"}, .InDate = Day,
            .InTime = New Date(1, 1, 1, 8, 30, 0), .NoOutDate = True}
        Assert.True(oj.Save(server) And oj.TransferToOrder(server))
        ' Dates are dd/MM/yyyy. An impossible date such as 31 February and a time that is not a
        ' time both answer 63.
        Assert.Equal("00", OrderJournal.EndreInntidspunktOrdre(oj.OrderId, "18/03/2030", "10:15", server))
        Assert.Equal("63", OrderJournal.EndreInntidspunktOrdre(oj.OrderId, "31/02/2030", "10:15", server))
        Assert.Equal("63", OrderJournal.EndreInntidspunktOrdre(oj.OrderId, "19/03/2030", "xx", server))
        Dim back As New OrderJournal
        ' Reloading by JournalId shows the 18 March 10:15 set by the successful call, so the two
        ' rejected calls changed nothing.
        Assert.True(back.Load(oj.JournalId, server))
        Assert.Equal("18.03.2030 10:15", back.InDate.ToString("dd.MM.yyyy") & " " & back.InTime.ToString("HH\:mm"))
        ' An unknown order number answers 51.
        Assert.Equal("51", OrderJournal.EndreInntidspunktOrdre("9915999", "18/03/2030", "10:15", server))
        server.Close()
    End Sub
End Class
