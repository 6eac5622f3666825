' Loads one journal's bookings from a stored procedure into this list, one JournalBooking per
' returned row. The constructor sends the journal id with a fixed code and reads each row into a
' new JournalBooking, which it appends to itself. The list is therefore complete once construction
' returns. JournalBooking is a plain holder for the four values taken from each row.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
    Public Class JournalBookings
        Inherits List(Of JournalBooking)

        Sub New(ByVal journalId As String, ByVal server As Iseries.Server)
            Using c As New iDB2Command
                c.Connection = server.Connection
                ' The two markers are bound by position to the parameters added below, and code is
                ' always "01" here.
                c.CommandText = "call ixneRa.dtp019R(?,?)"
                With c.Parameters
                    .Add("dagboknr", journalId).Direction = ParameterDirection.InputOutput
                    .Add("code", "01").Direction = ParameterDirection.InputOutput
                End With

                Dim dr As iDB2DataReader
                dr = c.ExecuteReader
                Try

                    Dim journal As JournalBooking
                    Do While dr.Read
                        journal = New JournalBooking
                        journal.MecId = dr.Item(0).ToString.Trim
                        journal.JournalId = dr.Item(1).ToString.Trim
                        ' Start joins the calendar day from column 3 with the hour and minute from
                        ' column 4, dropping seconds. For example, day 5 in column 3 and 14:37:22
                        ' in column 4 give day 5 at 14:37:00. Column 2 is never read.
                        Dim d1 As Date = CDate(dr.Item(3))
                        Dim d2 As Date = CDate(dr.Item(4))
                        Dim d3 As New Date(d1.Year, d1.Month, d1.Day, d2.Hour, d2.Minute, 0)
                        journal.Start = d3
                        ' A null in column 3, 4 or 5 makes CDate or CInt throw, which ends the
                        ' load.
                        journal.MinuteRange = CInt(dr.Item(5))
                        Me.Add(journal)
                    Loop
                Finally
                    dr.Close()
                End Try
                dr = Nothing
            End Using
        End Sub

    End Class

    Public Class JournalBooking

        Private _mecId As String
        Private _journalId As String
        Private _start As Date
        Private _minuteRange As Integer

        Public Property MecId() As String
            Get
                Return _mecId
            End Get
            Set(ByVal value As String)
                _mecId = value
            End Set
        End Property

        Public Property JournalId() As String
            Get
                Return _journalId
            End Get
            Set(ByVal value As String)
                _journalId = value
            End Set
        End Property

        Public Property Start() As Date
            Get
                Return _start
            End Get
            Set(ByVal value As Date)
                _start = value
            End Set
        End Property

        Public Property MinuteRange() As Integer
            Get
                Return _minuteRange
            End Get
            Set(ByVal value As Integer)
                _minuteRange = value
            End Set
        End Property
    End Class
End Namespace
