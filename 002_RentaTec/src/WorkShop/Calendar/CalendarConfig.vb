' Loads a workshop week calendar from the IBM i procedure dtp000r, keeps it as a list of per-day
' settings, and writes it back through dtp202r. CalendarConfig's constructor reads one row, takes
' five, six or seven days according to the row's type code, and builds a CalendarDaySetting for
' each day from the row's time columns. Each setting splits its start, end and lunch times into
' two-digit hour and minute strings. The CountModus property adds or removes weekend entries when
' the mode changes. save then joins the hour and minute strings back into "HH:MM" text, reading
' the list by position, with index 0 for Monday up to index 6 for Sunday.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Imports System.Data


Namespace WorkShop.Calendar
    ''' <summary>
    ''' Holds one weekday's working hours and lunch as text. The split hour and minute fields are
    ''' what save sends, while DayStart, DayEnd, LunchStart and LunchEnd keep the values as they
    ''' were given to the constructor.
    ''' </summary>
    Public Class CalendarDaySetting
        Public Name As String
        Public StartHour As String
        Public StartMinute As String
        Public EndHour As String
        Public EndMinute As String
        Public DayStart As String
        Public DayEnd As String
        Public LunchStartHour As String
        Public LunchStartMinute As String
        Public LunchEndHour As String
        Public LunchEndMinute As String
        Public LunchStart As String
        Public LunchEnd As String
        Public BreakStartHour As String
        Public BreakStartMinute As String
        Public BreakEndHour As String
        Public BreakEndMinute As String

        ''' <summary>
        ''' Leaves every field Nothing. The split hour and minute fields that save joins are not
        ''' filled here.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Splits the time strings into two-digit parts through GetHour and GetMinute. Because
        ''' their parameters are Date, each string goes through the language's implicit
        ''' string-to-Date conversion, so a value that does not convert throws here. For example,
        ''' daystart "07:30" gives StartHour "07" and StartMinute "30". The day's start and end have
        ''' no "0" shortcut, unlike the lunch times.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal daystart As String, ByVal dayend As String, ByVal lunchStart As String, ByVal lunchEnd As String)
            Me.Name = name
            Me.DayStart = daystart
            Me.DayEnd = dayend
            Me.LunchStart = lunchStart
            Me.LunchEnd = lunchEnd
            Me.StartHour = Me.GetHour(Me.DayStart)
            Me.StartMinute = Me.GetMinute(Me.DayStart)
            Me.EndHour = Me.GetHour(Me.DayEnd)
            Me.EndMinute = Me.GetMinute(Me.DayEnd)

            ' A lunch value of "0" means no lunch. It skips the Date conversion and stores "00"
            ' for both hour and minute, so save later sends "00:00" for it.
            If LunchStart <> "0" Then
                Me.LunchStartHour = Me.GetHour(Me.LunchStart)
                Me.LunchStartMinute = Me.GetMinute(Me.LunchStart)
            Else
                LunchStartHour = "00"
                LunchStartMinute = "00"
            End If
            ' The lunch end is tested on its own, so a lunch with only one side set to "0" still
            ' converts the other side.
            If LunchEnd <> "0" Then
                Me.LunchEndHour = Me.GetHour(Me.LunchEnd)
                Me.LunchEndMinute = Me.GetMinute(Me.LunchEnd)
            Else
                LunchEndHour = "00"
                LunchEndMinute = "00"
            End If

        End Sub

        ''' <summary>
        ''' Pads a single-digit hour with a leading zero: 8 gives "08" and 14 stays "14". Hour is
        ''' always 0 to 23, so the result always has two characters.
        ''' </summary>
        Private Function GetHour(ByVal d As Date) As String
            Dim res As String = d.Hour.ToString
            If res.Length = 1 Then res = "0" + res
            Return res
        End Function

        ''' <summary>
        ''' Same padding for the minute, which is 0 to 59: 5 gives "05" and 45 stays "45".
        ''' </summary>
        Private Function GetMinute(ByVal d As Date) As String
            Dim res As String = d.Minute.ToString
            If res.Length = 1 Then res = "0" + res
            Return res
        End Function


    End Class


    ''' <summary>
    ''' CalendarDays is created only in the constructor below, so every instance starts from the row
    ''' that dtp000r returns.
    ''' </summary>
    Public Class CalendarConfig

        ''' <summary>
        ''' save sends these modes as type codes "1", "2" and "3", in declaration order. The
        ''' constructor maps the same codes back from column 0.
        ''' </summary>
        Public Enum DayCountModus
            MondayToFriday
            MondayToSaturday
            MondayToSunday
        End Enum

        ''' <summary>
        ''' Defaults to five days. The constructor writes this field directly instead of going
        ''' through the property, so loading does not run the setter's weekend appends. A row with
        ''' an unknown type code keeps this default.
        ''' </summary>
        Private m_CountModus As DayCountModus = DayCountModus.MondayToFriday


        ''' <summary>
        ''' Assigning a mode also edits CalendarDays. Saturday and Sunday are appended at 08:00 to
        ''' 16:00 with no lunch, and switching to five days removes the weekend entries. The appends
        ''' expect the list to hold only the five weekdays, because save reads Saturday at index 5
        ''' and Sunday at index 6.
        ''' </summary>
        Public Property CountModus As DayCountModus
            Get
                Return m_CountModus
            End Get
            Set(ByVal value As DayCountModus)
                ' The branch below runs on every assignment, with no comparison against the
                ' previous mode.
                m_CountModus = value
                If m_CountModus = DayCountModus.MondayToSaturday Then
                    ' The weekend defaults use the first day of year 1, so only the time of day
                    ' matters. Passed to the String parameters of CalendarDaySetting, each
                    ' DateTime is turned into text and then converted back to a Date inside
                    ' GetHour and GetMinute. So 08:00 becomes StartHour "08" and StartMinute "00",
                    ' and the midnight lunch values become "00".
                    Dim n As DateTime = New DateTime(1, 1, 1, 8, 0, 0)
                    Dim s As DateTime = New DateTime(1, 1, 1, 16, 0, 0)
                    Dim n1 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)
                    Dim s1 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)
                    CalendarDays.Add(New CalendarDaySetting("Lørdag", n, s, n1, s1))

                ElseIf m_CountModus = DayCountModus.MondayToSunday Then
                    Dim n As DateTime = New DateTime(1, 1, 1, 8, 0, 0)
                    Dim n1 As DateTime = New DateTime(1, 1, 1, 8, 0, 0)
                    Dim s As DateTime = New DateTime(1, 1, 1, 16, 0, 0)
                    Dim s1 As DateTime = New DateTime(1, 1, 1, 16, 0, 0)
                    Dim n2 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)
                    Dim s2 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)
                    Dim n3 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)
                    Dim s3 As DateTime = New DateTime(1, 1, 1, 0, 0, 0)

                    ' Saturday is added only to a five-day list. Switching from the six-day mode,
                    ' whose list already ends with Saturday, adds just Sunday. Either way the list
                    ' ends with seven entries.
                    If CalendarDays.Count = 5 Then CalendarDays.Add(New CalendarDaySetting("Lørdag", n, s, n2, s2))
                    CalendarDays.Add(New CalendarDaySetting("Søndag", n1, s1, n3, s3))
                ElseIf m_CountModus = DayCountModus.MondayToFriday Then
                    ' The weekend entries go: Sunday and Saturday from a seven-day list, Saturday
                    ' from a six-day list.
                    If CalendarDays.Count = 7 Then
                        ' Index 6 is removed before index 5. Removing index 5 first would shift
                        ' Sunday down to index 5, and the second removal at index 6 would then be
                        ' out of range.
                        CalendarDays.RemoveAt(6)
                        CalendarDays.RemoveAt(5)
                    ElseIf CalendarDays.Count = 6 Then
                        CalendarDays.RemoveAt(5)
                    End If

                End If
            End Set
        End Property

        ''' <summary>
        ''' Monday comes first. save always reads indexes 0 to 4, reads index 5 in the six- and
        ''' seven-day modes, and reads index 6 only in the seven-day mode. A shorter list makes save
        ''' fail and return False.
        ''' </summary>
        Public CalendarDays As List(Of CalendarDaySetting)


        ''' <summary>
        ''' Writes the mode, hours and lunches through dtp202r. Days outside the mode are sent with
        ''' fixed defaults, so all thirty parameters are always filled. Returns False when the
        ''' procedure answers "99" or an exception is raised.
        ''' </summary>
        Public Function save(ByVal server As Server) As Boolean


            Try
                ' The command is disposed when the Using block ends. The connection is taken from
                ' server and is not opened or closed here.
                Using c As New iDB2Command()
                    c.Connection = server.Connection
                    ' The thirty markers are the type code, fourteen day start and end times,
                    ' fourteen lunch start and end times, and the return code. They are bound in
                    ' the order the parameters are added below.
                    c.CommandText = "call ixneRa.dtp202r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                    Dim calType As New iDB2Parameter("calendertype", iDB2DbType.iDB2Char)
                    calType.Direction = ParameterDirection.InputOutput
                    Select Case CountModus
                        Case DayCountModus.MondayToFriday
                            calType.Value = "1"
                            Exit Select
                        Case DayCountModus.MondayToSaturday
                            calType.Value = "2"
                            Exit Select
                        Case DayCountModus.MondayToSunday
                            calType.Value = "3"
                            Exit Select
                    End Select
                    Dim mandFra As New iDB2Parameter("day1from", iDB2DbType.iDB2Char)
                    mandFra.Direction = ParameterDirection.InputOutput
                    ' Times go out as "HH:MM" built from the two-digit parts, so "07" and "30"
                    ' give "07:30".
                    mandFra.Value = Me.CalendarDays(0).StartHour + ":" + Me.CalendarDays(0).StartMinute

                    Dim mandTil As New iDB2Parameter("day1to", iDB2DbType.iDB2Char)
                    mandTil.Direction = ParameterDirection.InputOutput
                    mandTil.Value = Me.CalendarDays(0).EndHour + ":" + Me.CalendarDays(0).EndMinute

                    ' For Tuesday to Sunday, the names ending in Til/to carry the start time and
                    ' those ending in Fra/from carry the end time, the reverse of Monday. Binding
                    ' is by position, and each day's start is added before its end. So the
                    ' procedure sees every day in the same start-then-end order.
                    Dim tirTil As New iDB2Parameter("day2to", iDB2DbType.iDB2Char)
                    tirTil.Direction = ParameterDirection.InputOutput
                    tirTil.Value = Me.CalendarDays(1).StartHour + ":" + Me.CalendarDays(1).StartMinute

                    Dim tirFra As New iDB2Parameter("day2from", iDB2DbType.iDB2Char)
                    tirFra.Direction = ParameterDirection.InputOutput
                    tirFra.Value = Me.CalendarDays(1).EndHour + ":" + Me.CalendarDays(1).EndMinute

                    Dim onsTil As New iDB2Parameter("day3to", iDB2DbType.iDB2Char)
                    onsTil.Direction = ParameterDirection.InputOutput
                    onsTil.Value = Me.CalendarDays(2).StartHour + ":" + Me.CalendarDays(2).StartMinute

                    Dim onsFra As New iDB2Parameter("day3from", iDB2DbType.iDB2Char)
                    onsFra.Direction = ParameterDirection.InputOutput
                    onsFra.Value = Me.CalendarDays(2).EndHour + ":" + Me.CalendarDays(2).EndMinute

                    Dim torsTil As New iDB2Parameter("day4to", iDB2DbType.iDB2Char)
                    torsTil.Direction = ParameterDirection.InputOutput
                    torsTil.Value = Me.CalendarDays(3).StartHour + ":" + Me.CalendarDays(3).StartMinute

                    Dim torsFra As New iDB2Parameter("day4from", iDB2DbType.iDB2Char)
                    torsFra.Direction = ParameterDirection.InputOutput
                    torsFra.Value = Me.CalendarDays(3).EndHour + ":" + Me.CalendarDays(3).EndMinute

                    Dim fredTil As New iDB2Parameter("day5to", iDB2DbType.iDB2Char)
                    fredTil.Direction = ParameterDirection.InputOutput
                    fredTil.Value = Me.CalendarDays(4).StartHour + ":" + Me.CalendarDays(4).StartMinute

                    Dim fredFra As New iDB2Parameter("day5from", iDB2DbType.iDB2Char)
                    fredFra.Direction = ParameterDirection.InputOutput
                    fredFra.Value = Me.CalendarDays(4).EndHour + ":" + Me.CalendarDays(4).EndMinute

                    ' Saturday defaults to 08:00 to 16:00, so these parameters are filled even in
                    ' the five-day mode. The list's values replace them below when the mode
                    ' includes Saturday.
                    Dim lordTil As New iDB2Parameter("day6to", iDB2DbType.iDB2Char)
                    lordTil.Direction = ParameterDirection.InputOutput
                    lordTil.Value = "08:00"
                    Dim lordFra As New iDB2Parameter("day6from", iDB2DbType.iDB2Char)
                    lordFra.Direction = ParameterDirection.InputOutput
                    lordFra.Value = "16:00"

                    ' In both the six- and the seven-day modes, index 5 is Saturday.
                    If Me.CountModus = DayCountModus.MondayToSaturday Or Me.CountModus = DayCountModus.MondayToSunday Then
                        lordTil.Value = Me.CalendarDays(5).StartHour + ":" + Me.CalendarDays(5).StartMinute
                        lordFra.Value = Me.CalendarDays(5).EndHour + ":" + Me.CalendarDays(5).EndMinute
                    End If

                    ' Sunday has the same 08:00 to 16:00 default, and only the seven-day mode
                    ' overrides it, from index 6.
                    Dim sondTil As New iDB2Parameter("day7to", iDB2DbType.iDB2Char)
                    sondTil.Direction = ParameterDirection.InputOutput
                    sondTil.Value = "08:00"
                    Dim sondFra As New iDB2Parameter("day7from", iDB2DbType.iDB2Char)
                    sondFra.Direction = ParameterDirection.InputOutput
                    sondFra.Value = "16:00"

                    If Me.CountModus = DayCountModus.MondayToSunday Then
                        sondTil.Value = Me.CalendarDays(6).StartHour + ":" + Me.CalendarDays(6).StartMinute
                        sondFra.Value = Me.CalendarDays(6).EndHour + ":" + Me.CalendarDays(6).EndMinute
                    End If


                    Dim day1LunsjStart As New iDB2Parameter("day1LunsjStart", iDB2DbType.iDB2Char)
                    day1LunsjStart.Direction = ParameterDirection.InputOutput
                    day1LunsjStart.Value = Me.CalendarDays(0).LunchStartHour + ":" + Me.CalendarDays(0).LunchStartMinute

                    Dim day1LunsjSlutt As New iDB2Parameter("day1LunsjSlutt", iDB2DbType.iDB2Char)
                    day1LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day1LunsjSlutt.Value = Me.CalendarDays(0).LunchEndHour + ":" + Me.CalendarDays(0).LunchEndMinute

                    Dim day2LunsjStart As New iDB2Parameter("day2LunsjStart", iDB2DbType.iDB2Char)
                    day2LunsjStart.Direction = ParameterDirection.InputOutput
                    day2LunsjStart.Value = Me.CalendarDays(1).LunchStartHour + ":" + Me.CalendarDays(1).LunchStartMinute

                    Dim day2LunsjSlutt As New iDB2Parameter("day2LunsjSlutt", iDB2DbType.iDB2Char)
                    day2LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day2LunsjSlutt.Value = Me.CalendarDays(1).LunchEndHour + ":" + Me.CalendarDays(1).LunchEndMinute

                    Dim day3LunsjStart As New iDB2Parameter("day3LunsjStart", iDB2DbType.iDB2Char)
                    day3LunsjStart.Direction = ParameterDirection.InputOutput
                    day3LunsjStart.Value = Me.CalendarDays(2).LunchStartHour + ":" + Me.CalendarDays(2).LunchStartMinute

                    Dim day3LunsjSlutt As New iDB2Parameter("day3LunsjSlutt", iDB2DbType.iDB2Char)
                    day3LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day3LunsjSlutt.Value = Me.CalendarDays(2).LunchEndHour + ":" + Me.CalendarDays(2).LunchEndMinute

                    Dim day4LunsjStart As New iDB2Parameter("day4LunsjStart", iDB2DbType.iDB2Char)
                    day4LunsjStart.Direction = ParameterDirection.InputOutput
                    day4LunsjStart.Value = Me.CalendarDays(3).LunchStartHour + ":" + Me.CalendarDays(3).LunchStartMinute

                    Dim day4LunsjSlutt As New iDB2Parameter("day4LunsjSlutt", iDB2DbType.iDB2Char)
                    day4LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day4LunsjSlutt.Value = Me.CalendarDays(3).LunchEndHour + ":" + Me.CalendarDays(3).LunchEndMinute

                    Dim day5LunsjStart As New iDB2Parameter("day5LunsjStart", iDB2DbType.iDB2Char)
                    day5LunsjStart.Direction = ParameterDirection.InputOutput
                    day5LunsjStart.Value = Me.CalendarDays(4).LunchStartHour + ":" + Me.CalendarDays(4).LunchStartMinute

                    Dim day5LunsjSlutt As New iDB2Parameter("day5LunsjSlutt", iDB2DbType.iDB2Char)
                    day5LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day5LunsjSlutt.Value = Me.CalendarDays(4).LunchEndHour + ":" + Me.CalendarDays(4).LunchEndMinute


                    ' Weekend lunches default to "00:00", the same text a "0" lunch produces. They
                    ' are overwritten only when the mode includes those days.
                    Dim day6LunsjStart As New iDB2Parameter("day6LunsjStart", iDB2DbType.iDB2Char)
                    day6LunsjStart.Direction = ParameterDirection.InputOutput
                    day6LunsjStart.Value = "00:00"
                    Dim day6LunsjSlutt As New iDB2Parameter("day6LunsjSlutt", iDB2DbType.iDB2Char)
                    day6LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day6LunsjSlutt.Value = "00:00"

                    Dim day7LunsjStart As New iDB2Parameter("day7LunsjStart", iDB2DbType.iDB2Char)
                    day7LunsjStart.Direction = ParameterDirection.InputOutput
                    day7LunsjStart.Value = "00:00"
                    Dim day7LunsjSlutt As New iDB2Parameter("day7LunsjSlutt", iDB2DbType.iDB2Char)
                    day7LunsjSlutt.Direction = ParameterDirection.InputOutput
                    day7LunsjSlutt.Value = "00:00"


                    If Me.CountModus = DayCountModus.MondayToSaturday Then
                        day6LunsjStart.Value = Me.CalendarDays(5).LunchStartHour + ":" + Me.CalendarDays(5).LunchStartMinute
                        day6LunsjSlutt.Value = Me.CalendarDays(5).LunchEndHour + ":" + Me.CalendarDays(5).LunchEndMinute
                    ElseIf Me.CountModus = DayCountModus.MondayToSunday Then
                        day6LunsjStart.Value = Me.CalendarDays(5).LunchStartHour + ":" + Me.CalendarDays(5).LunchStartMinute
                        day6LunsjSlutt.Value = Me.CalendarDays(5).LunchEndHour + ":" + Me.CalendarDays(5).LunchEndMinute
                        day7LunsjStart.Value = Me.CalendarDays(6).LunchStartHour + ":" + Me.CalendarDays(6).LunchStartMinute
                        day7LunsjSlutt.Value = Me.CalendarDays(6).LunchEndHour + ":" + Me.CalendarDays(6).LunchEndMinute
                    End If

                    ' Sent empty. A returned "99" makes save return False, and any other value
                    ' counts as success.
                    Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    returkode.Direction = ParameterDirection.InputOutput
                    returkode.Value = ""

                    ' The order of these Add calls is the binding order for the thirty markers.
                    ' Moving one shifts every later value into a different parameter.
                    With c.Parameters
                        .Add(calType)
                        .Add(mandFra)
                        .Add(mandTil)
                        .Add(tirTil)
                        .Add(tirFra)
                        .Add(onsTil)
                        .Add(onsFra)
                        .Add(torsTil)
                        .Add(torsFra)
                        .Add(fredTil)
                        .Add(fredFra)
                        .Add(lordTil)
                        .Add(lordFra)
                        .Add(sondTil)
                        .Add(sondFra)
                        .Add(day1LunsjStart)
                        .Add(day1LunsjSlutt)
                        .Add(day2LunsjStart)
                        .Add(day2LunsjSlutt)
                        .Add(day3LunsjStart)
                        .Add(day3LunsjSlutt)
                        .Add(day4LunsjStart)
                        .Add(day4LunsjSlutt)
                        .Add(day5LunsjStart)
                        .Add(day5LunsjSlutt)
                        .Add(day6LunsjStart)
                        .Add(day6LunsjSlutt)
                        .Add(day7LunsjStart)
                        .Add(day7LunsjSlutt)
                        .Add(returkode)
                    End With

                    ' Only the return code is read back after the call; the other InputOutput
                    ' parameters are ignored.
                    c.ExecuteNonQuery()
                    If returkode.Value = "99" Then
                        Return False
                    End If
                End Using
            Catch ex As Exception
                ' Any exception, including a missing day or a connection error, is shown in a
                ' message box, and save then returns False.
                MsgBox(ex.ToString)
                Return False
            End Try

            ' Reached when the call completes and the return code is anything other than "99",
            ' including an empty value.
            Return True
        End Function

        ''' <summary>
        ''' Calls dtp000r and reads its first row. Column 0 holds the type code, columns 1 to 14
        ''' hold start and end pairs for Monday to Sunday, and columns 15 to 28 hold the lunch start
        ''' and end pairs in the same day order. For example, Tuesday is built from columns 3 and 4
        ''' and lunch columns 17 and 18. Database and time-conversion errors are not caught here and
        ''' reach the caller.
        ''' </summary>
        Public Sub New(ByVal server As Server)
            CalendarDays = New List(Of CalendarDaySetting)

            Me.CalendarDays.Clear()


            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp000r"
                ' The reader is closed in the Finally block below, even when building a day
                ' throws.
                Dim dtp As iDB2DataReader = cmd.ExecuteReader
                Try
                    dtp.Read()
                    ' With no row, the list stays empty and the mode stays at its five-day
                    ' default. A later save then fails on index 0 and returns False.
                    If dtp.HasRows Then
                        Dim type As String = dtp.Item(0).ToString.Trim
                        ' The code is trimmed before the comparison. Any code other than "1", "2"
                        ' or "3" leaves the mode unchanged and falls into the five-day branch
                        ' below.
                        If type = "1" Then
                            Me.m_CountModus = CalendarConfig.DayCountModus.MondayToFriday
                        ElseIf type = "2" Then
                            Me.m_CountModus = CalendarConfig.DayCountModus.MondayToSaturday
                        ElseIf type = "3" Then
                            Me.m_CountModus = CalendarConfig.DayCountModus.MondayToSunday
                        End If

                        With Me.CalendarDays
                            ' Each day always reads the same columns. The modes differ only in how
                            ' many days are taken, and the weekend columns of a shorter mode are
                            ' ignored.
                            If Me.CountModus = CalendarConfig.DayCountModus.MondayToSaturday Then
                                .Add(New CalendarDaySetting("Mandag", dtp.Item(1).ToString.Trim, dtp.Item(2).ToString.Trim, dtp.Item(15).ToString.Trim, dtp.Item(16).ToString.Trim))
                                .Add(New CalendarDaySetting("Tirsdag", dtp.Item(3).ToString.Trim, dtp.Item(4).ToString.Trim, dtp.Item(17).ToString.Trim, dtp.Item(18).ToString.Trim))
                                .Add(New CalendarDaySetting("Onsdag", dtp.Item(5).ToString.Trim, dtp.Item(6).ToString.Trim, dtp.Item(19).ToString.Trim, dtp.Item(20).ToString.Trim))
                                .Add(New CalendarDaySetting("Torsdag", dtp.Item(7).ToString.Trim, dtp.Item(8).ToString.Trim, dtp.Item(21).ToString.Trim, dtp.Item(22).ToString.Trim))
                                .Add(New CalendarDaySetting("Fredag", dtp.Item(9).ToString.Trim, dtp.Item(10).ToString.Trim, dtp.Item(23).ToString.Trim, dtp.Item(24).ToString.Trim))
                                .Add(New CalendarDaySetting("Lørdag", dtp.Item(11).ToString.Trim, dtp.Item(12).ToString.Trim, dtp.Item(25).ToString.Trim, dtp.Item(26).ToString.Trim))
                            ElseIf Me.CountModus = CalendarConfig.DayCountModus.MondayToSunday Then
                                .Add(New CalendarDaySetting("Mandag", dtp.Item(1).ToString.Trim, dtp.Item(2).ToString.Trim, dtp.Item(15).ToString.Trim, dtp.Item(16).ToString.Trim))
                                .Add(New CalendarDaySetting("Tirsdag", dtp.Item(3).ToString.Trim, dtp.Item(4).ToString.Trim, dtp.Item(17).ToString.Trim, dtp.Item(18).ToString.Trim))
                                .Add(New CalendarDaySetting("Onsdag", dtp.Item(5).ToString.Trim, dtp.Item(6).ToString.Trim, dtp.Item(19).ToString.Trim, dtp.Item(20).ToString.Trim))
                                .Add(New CalendarDaySetting("Torsdag", dtp.Item(7).ToString.Trim, dtp.Item(8).ToString.Trim, dtp.Item(21).ToString.Trim, dtp.Item(22).ToString.Trim))
                                .Add(New CalendarDaySetting("Fredag", dtp.Item(9).ToString.Trim, dtp.Item(10).ToString.Trim, dtp.Item(23).ToString.Trim, dtp.Item(24).ToString.Trim))
                                .Add(New CalendarDaySetting("Lørdag", dtp.Item(11).ToString.Trim, dtp.Item(12).ToString.Trim, dtp.Item(25).ToString.Trim, dtp.Item(26).ToString.Trim))
                                .Add(New CalendarDaySetting("Søndag", dtp.Item(13).ToString.Trim, dtp.Item(14).ToString.Trim, dtp.Item(27).ToString.Trim, dtp.Item(28).ToString.Trim))
                            Else
                                ' Covers the five-day code "1" and any unrecognised code.
                                .Add(New CalendarDaySetting("Mandag", dtp.Item(1).ToString.Trim, dtp.Item(2).ToString.Trim, dtp.Item(15).ToString.Trim, dtp.Item(16).ToString.Trim))
                                .Add(New CalendarDaySetting("Tirsdag", dtp.Item(3).ToString.Trim, dtp.Item(4).ToString.Trim, dtp.Item(17).ToString.Trim, dtp.Item(18).ToString.Trim))
                                .Add(New CalendarDaySetting("Onsdag", dtp.Item(5).ToString.Trim, dtp.Item(6).ToString.Trim, dtp.Item(19).ToString.Trim, dtp.Item(20).ToString.Trim))
                                .Add(New CalendarDaySetting("Torsdag", dtp.Item(7).ToString.Trim, dtp.Item(8).ToString.Trim, dtp.Item(21).ToString.Trim, dtp.Item(22).ToString.Trim))
                                .Add(New CalendarDaySetting("Fredag", dtp.Item(9).ToString.Trim, dtp.Item(10).ToString.Trim, dtp.Item(23).ToString.Trim, dtp.Item(24).ToString.Trim))
                            End If
                        End With

                    End If

                Finally
                    dtp.Close()
                    dtp = Nothing
                End Try

            End Using

        End Sub
    End Class
End Namespace
