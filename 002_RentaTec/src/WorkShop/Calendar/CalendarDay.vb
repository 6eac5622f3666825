' Works out, for one mechanic and one date, the working minutes a day setting allows, the minutes
' taken by orders on that date, and the difference between the two. All three totals are computed
' once in the constructor, in that order, because the spare total needs the other two. They are
' then exposed read-only, so later changes to the order list or setting are not reflected.
Namespace WorkShop.Calendar
    Public Class CalendarDay
        Private _mec As Mechanic
        Private _dayDate As Date
        Private _worklist As OrderList

        Private _totalAvailableMinutes As Integer
        Private _totalWorkMinutes As Integer
        Private _totalSpareMinutes As Integer

        Public Sub New(ByVal calendarDayDate As Date, ByVal calendarDayMechanic As Mechanic, ByVal calendarDayWorklist As OrderList, ByVal calendarDaySetting As CalendarDaySetting)
            _dayDate = calendarDayDate
            _mec = calendarDayMechanic
            _worklist = calendarDayWorklist

            GetDayMinutes(calendarDaySetting)
            GetDayWorkMinutes()
            GetDaySpareMinutes()
        End Sub

        Private Sub GetDayMinutes(ByVal cdaysetting As CalendarDaySetting)
            Dim diffHours As Integer
            Dim diffLunchMinutes As Integer
            Dim diffLunchHours As Integer

            ' Day length minus lunch length, in minutes. Despite the names, diffLunchMinutes holds
            ' the lunch hour difference and diffLunchHours the lunch length in minutes. For
            ' example, 07:30–15:30 with lunch 11:30–12:00 gives 480 − 30 = 450.
            diffHours = CInt(cdaysetting.EndHour) - CInt(cdaysetting.StartHour)
            Dim diffminutes = ((diffHours * 60) + CInt(cdaysetting.EndMinute)) - CInt(cdaysetting.StartMinute)

            diffLunchMinutes = CInt(cdaysetting.LunchEndHour) - CInt(cdaysetting.LunchStartHour)
            diffLunchHours = (diffLunchMinutes * 60) + CInt(cdaysetting.LunchEndMinute) - CInt(cdaysetting.LunchStartMinute)

            _totalAvailableMinutes = diffminutes - diffLunchHours
        End Sub


        ''' <summary>
        ''' The minutes of the worklist's orders on this day.
        ''' </summary>
        Private Sub GetDayWorkMinutes()
            ' Only orders whose date equals this day are counted; the time part of OrderDate is
            ' ignored.
            For Each o As Order In _worklist
                If CDate(o.OrderDate).Date = _dayDate.Date Then _totalWorkMinutes += o.MinuteRange
            Next
        End Sub

        Private Sub GetDaySpareMinutes()
            ' Negative when the orders exceed the available time, e.g. 450 − 500 = −50.
            _totalSpareMinutes = _totalAvailableMinutes - _totalWorkMinutes
        End Sub

        Public ReadOnly Property TotalAvailableMinutes() As Integer
            Get
                Return _totalAvailableMinutes
            End Get
        End Property


        Public ReadOnly Property TotalWorkMinutes() As Integer
            Get
                Return _totalWorkMinutes
            End Get
        End Property

        Public ReadOnly Property TotalSpareMinutes() As Integer
            Get
                Return _totalSpareMinutes
            End Get
        End Property

    End Class


End Namespace
