' Represents a mechanic's calendar absence and moves it between .NET and the IBM i database
' through the DB2 iSeries provider. An Absence instance holds one entry. Save and Delete send all
' of its fields to the same stored procedure and return the code that procedure writes back, while
' CheckAbsenceOnDate reads a single entry straight from a table. AllAbsenceList, AbsenceList and
' AbsenceDictionary each run a listing procedure in their constructor and fill themselves with one
' Absence per returned row, reading the nine columns by position in the same order. Every call
' uses the connection held by the passed Server, and none of them opens or closes it.
Imports RentaTec.Iseries
Imports RentaTec.Iseries.SystemSettings
Imports RentaTec.System
Imports IBM.Data.DB2.iSeries


Namespace WorkShop.Calendar
    ''' <summary>
    ''' Holds one absence entry. The properties wrap the private fields with no checks, so any
    ''' value, including Nothing for the strings, reaches the database calls unchanged.
    ''' </summary>
    Public Class Absence
        Private m_mecid As String
        Private m_date As Date
        ''' <summary>
        ''' Save and Delete use only the hour and minute of FromTime and ToTime; the date part is
        ''' ignored when sending.
        ''' </summary>
        Private m_fromTime As Date
        Private m_toTime As Date
        Private m_absencetype As String
        Private m_recurringtype As String
        Private m_recurringcode As String
        ''' <summary>
        ''' Stays at Date.MinValue when no end of repetition was set; Save and Delete send that case
        ''' as a fixed literal instead of passing it to the date formatter.
        ''' </summary>
        Private m_recurringToDate As Date
        ''' <summary>
        ''' Starts as an empty string, so an unset description is sent as "" rather than Nothing.
        ''' </summary>
        Private m_shortdescription As String = "" ' bemerk

        Public Property ShortDescription() As String                  ' bemerk
            Get
                Return m_shortdescription
            End Get
            Set(value As String)
                m_shortdescription = value
            End Set
        End Property

        Public Property MecId() As String
            Get
                Return m_mecid
            End Get
            Set(value As String)
                m_mecid = value
            End Set
        End Property

        Public Property AbsenceDate() As Date
            Get
                Return m_date
            End Get
            Set(value As Date)
                m_date = value
            End Set
        End Property

        Public Property FromTime() As Date
            Get
                Return m_fromTime
            End Get
            Set(value As Date)
                m_fromTime = value
            End Set
        End Property
        Public Property ToTime() As Date
            Get
                Return m_toTime
            End Get
            Set(value As Date)
                m_toTime = value
            End Set
        End Property

        Public Property Absencetype() As String
            Get
                Return m_absencetype
            End Get
            Set(value As String)
                m_absencetype = value
            End Set
        End Property

        Public Property Recurringtype() As String
            Get
                Return m_recurringtype
            End Get
            Set(value As String)
                m_recurringtype = value
            End Set
        End Property

        Public Property Recurringcode() As String
            Get
                Return m_recurringcode
            End Get
            Set(value As String)
                m_recurringcode = value
            End Set
        End Property

        Public Property RecurringToDate() As Date
            Get
                Return m_recurringToDate
            End Get
            Set(value As Date)
                m_recurringToDate = value
            End Set
        End Property

        ''' <summary>
        ''' Sends the entry's fields to the procedure and returns, trimmed, the code the procedure
        ''' writes back into the last parameter. Apart from the starting value of that parameter,
        ''' this method matches Save line for line, so any change to the parameter list must be made
        ''' in both.
        ''' </summary>
        Public Function Delete(ByVal server As Server) As String
            ' retkode = 20 OK
            Dim retkode As String = ""
            Using Cmd As New iDB2Command
                Cmd.Connection = server.Connection
                ' The ten placeholders are bound by position, so the order of the Add calls below
                ' decides which value lands where; the parameter names do not.
                Cmd.CommandText = "call ixneRa.dtp221r" & _
                                 "(?,?,?,?,?,?,?,?,?,?)"

                Dim Parmansattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2VarChar)
                ' Every parameter is InputOutput, so the procedure may write back into any of
                ' them, but only the return code is read afterwards.
                Parmansattnr.Direction = ParameterDirection.InputOutput
                Parmansattnr.Value = MecId

                Dim Parmfradato As New iDB2Parameter("fradato", iDB2DbType.iDB2VarChar)
                Parmfradato.Direction = ParameterDirection.InputOutput
                Parmfradato.Value = Formats.DateFormats.GetDateStr(AbsenceDate)

                Dim Parmfrakl As New iDB2Parameter("frakl", iDB2DbType.iDB2VarChar)
                Parmfrakl.Direction = ParameterDirection.InputOutput
                ' Built as HH:mm through TwoDigit, so 8:05 becomes "08:05" and 14:30 stays
                ' "14:30".
                Parmfrakl.Value = TwoDigit(FromTime.Hour) & ":" & TwoDigit(FromTime.Minute)

                Dim Parmtilkl As New iDB2Parameter("tilkl", iDB2DbType.iDB2VarChar)
                Parmtilkl.Direction = ParameterDirection.InputOutput
                Parmtilkl.Value = TwoDigit(ToTime.Hour) & ":" & TwoDigit(ToTime.Minute)

                Dim Parmfravarskode As New iDB2Parameter("fravarskode", iDB2DbType.iDB2VarChar)
                Parmfravarskode.Direction = ParameterDirection.InputOutput
                Parmfravarskode.Value = Absencetype

                Dim Parmgjentakelsetype As New iDB2Parameter("gjentakelsetype", iDB2DbType.iDB2VarChar)
                Parmgjentakelsetype.Direction = ParameterDirection.InputOutput
                Parmgjentakelsetype.Value = Recurringtype

                Dim Parmgjentakelsekode As New iDB2Parameter("gjentakelsekode", iDB2DbType.iDB2VarChar)
                Parmgjentakelsekode.Direction = ParameterDirection.InputOutput
                Parmgjentakelsekode.Value = Recurringcode

                Dim Parmgjentatildato As New iDB2Parameter("gjentatildato", iDB2DbType.iDB2VarChar)
                Parmgjentatildato.Direction = ParameterDirection.InputOutput
                ' A Date.MinValue end date means none was set; it is sent as the literal
                ' "01/01/0001" and never reaches the formatter.
                If RecurringToDate = Date.MinValue Then
                    Parmgjentatildato.Value = "01/01/0001"
                Else
                    Parmgjentatildato.Value = Formats.DateFormats.GetDateStr(RecurringToDate)
                End If


                Dim Parmshortdescription As New iDB2Parameter("description", iDB2DbType.iDB2VarChar)
                Parmshortdescription.Direction = ParameterDirection.InputOutput
                Parmshortdescription.Value = ShortDescription

                ' Retkode
                Dim Parmreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                Parmreturkode.Direction = ParameterDirection.InputOutput
                ' Seeded with "23" before the call, whereas Save seeds it with "21"; this is the
                ' only input that differs between the two methods.
                Parmreturkode.Value = "23"

                With Cmd.Parameters
                    .Add(Parmansattnr)
                    .Add(Parmfradato)
                    .Add(Parmfrakl)
                    .Add(Parmtilkl)
                    .Add(Parmfravarskode)
                    .Add(Parmgjentakelsetype)
                    .Add(Parmgjentakelsekode)
                    .Add(Parmgjentatildato)
                    .Add(Parmshortdescription)
                    .Add(Parmreturkode)
                End With

                Cmd.ExecuteNonQuery()
                ' The value the procedure left in the parameter is read back as text and trimmed,
                ' so surrounding blanks do not stop it comparing equal to a code such as "20".
                retkode = Parmreturkode.Value.ToString.Trim

            End Using
            Return retkode


        End Function

        ''' <summary>
        ''' Writes the entry through the same procedure and the same ten positional parameters as
        ''' Delete; only the seed in the return-code parameter differs, and the trimmed code
        ''' returned by the procedure is the result.
        ''' </summary>
        Public Function Save(ByVal server As Server) As String
            ' returkode = 20 OK
            Dim retkode As String = ""
            Using Cmd As New iDB2Command
                Cmd.Connection = server.Connection
                Cmd.CommandText = "call ixneRa.dtp221r" & _
                                 "(?,?,?,?,?,?,?,?,?,?)"

                Dim Parmansattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2VarChar)
                Parmansattnr.Direction = ParameterDirection.InputOutput
                Parmansattnr.Value = MecId

                Dim Parmfradato As New iDB2Parameter("fradato", iDB2DbType.iDB2VarChar)
                Parmfradato.Direction = ParameterDirection.InputOutput
                Parmfradato.Value = Formats.DateFormats.GetDateStr(AbsenceDate)

                Dim Parmfrakl As New iDB2Parameter("frakl", iDB2DbType.iDB2VarChar)
                Parmfrakl.Direction = ParameterDirection.InputOutput
                Parmfrakl.Value = TwoDigit(FromTime.Hour) & ":" & TwoDigit(FromTime.Minute)

                Dim Parmtilkl As New iDB2Parameter("tilkl", iDB2DbType.iDB2VarChar)
                Parmtilkl.Direction = ParameterDirection.InputOutput
                Parmtilkl.Value = TwoDigit(ToTime.Hour) & ":" & TwoDigit(ToTime.Minute)

                Dim Parmfravarskode As New iDB2Parameter("fravarskode", iDB2DbType.iDB2VarChar)
                Parmfravarskode.Direction = ParameterDirection.InputOutput
                Parmfravarskode.Value = Absencetype

                Dim Parmgjentakelsetype As New iDB2Parameter("gjentakelsetype", iDB2DbType.iDB2VarChar)
                Parmgjentakelsetype.Direction = ParameterDirection.InputOutput
                Parmgjentakelsetype.Value = Recurringtype

                Dim Parmgjentakelsekode As New iDB2Parameter("gjentakelsekode", iDB2DbType.iDB2VarChar)
                Parmgjentakelsekode.Direction = ParameterDirection.InputOutput
                Parmgjentakelsekode.Value = Recurringcode

                Dim Parmgjentatildato As New iDB2Parameter("gjentatildato", iDB2DbType.iDB2VarChar)
                Parmgjentatildato.Direction = ParameterDirection.InputOutput
                If RecurringToDate = Date.MinValue Then
                    Parmgjentatildato.Value = "01/01/0001"
                Else
                    Parmgjentatildato.Value = Formats.DateFormats.GetDateStr(RecurringToDate)
                End If


                Dim Parmshortdescription As New iDB2Parameter("description", iDB2DbType.iDB2VarChar)
                Parmshortdescription.Direction = ParameterDirection.InputOutput
                Parmshortdescription.Value = ShortDescription

                ' Retkode
                Dim Parmreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                Parmreturkode.Direction = ParameterDirection.InputOutput
                ' Seeded with "21" rather than Delete's "23"; the procedure receives it like every
                ' other InputOutput value.
                Parmreturkode.Value = "21"

                With Cmd.Parameters
                    .Add(Parmansattnr)
                    .Add(Parmfradato)
                    .Add(Parmfrakl)
                    .Add(Parmtilkl)
                    .Add(Parmfravarskode)
                    .Add(Parmgjentakelsetype)
                    .Add(Parmgjentakelsekode)
                    .Add(Parmgjentatildato)
                    .Add(Parmshortdescription)
                    .Add(Parmreturkode)
                End With

                ' An exception from the procedure call is not caught here; it leaves the Using
                ' block, which disposes the command, and reaches the caller.
                Cmd.ExecuteNonQuery()
                retkode = Parmreturkode.Value.ToString.Trim

            End Using
            Return retkode
        End Function

        ''' <summary>
        ''' Left-pads a one-character result with "0", so 7 gives "07" and 23 stays "23". Only the
        ''' length is checked, which is enough for the 0–23 hours and 0–59 minutes passed in here.
        ''' </summary>
        Private Function TwoDigit(ByVal number As Integer) As String
            Dim numberASstring As String
            numberASstring = CStr(number)
            If numberASstring.Length = 1 Then
                numberASstring = "0" & numberASstring
            End If
            Return numberASstring
        End Function

        ''' <summary>
        ''' Looks up one absence for the mechanic whose span covers the given date: uidtft must be
        ''' on or before dato and urtdft on or after it, with urtpft equal to 1 or 2. Only the first
        ''' row read is used. If no row matches, a fresh Absence with default values is returned
        ''' rather than Nothing.
        ''' </summary>
        Public Shared Function CheckAbsenceOnDate(ByVal meknr As String, _
                                             ByVal dato As Date, _
                                             ByVal server As Server) As Absence
            Dim Absence As New Absence
            ' The library name comes from system settings and is concatenated into the SQL, so the
            ' table is read from whichever library that setting names.
            Dim LibTidr As String = SystemSettings.Sql_Tidr_Lib
            Using Cmd As New iDB2Command
                Dim sql As String
                ' The mechanic id is bound as a parameter, but the date is inserted as text from
                ' ToShortDateString, which follows the current culture's short date pattern.
                sql = "select * from " & LibTidr & ".dtiu001 where uansft=? " _
                    & "and (urtpft=1 or urtpft=2) " _
                    & "and uidtft <= '" & dato.ToShortDateString & "' " _
                    & "and urtdft >= '" & dato.ToShortDateString & "'"
                Cmd.CommandText = sql
                Cmd.Connection = server.Connection
                Dim ParmMecId As New iDB2Parameter("uansft", iDB2DbType.iDB2VarChar)
                ParmMecId.Value = meknr
                Cmd.Parameters.Add(ParmMecId)
                Dim reader As iDB2DataReader
                reader = Cmd.ExecuteReader

                ' Columns are read by name here, unlike the list classes, which read them by
                ' position.
                If reader.Read Then
                    With Absence
                        .AbsenceDate = reader("uidtft")
                        .Absencetype = reader("ustsft")
                        .FromTime = reader("ufklft")
                        .MecId = reader("uansft")
                        .Recurringcode = reader("urkdft")
                        ' RecurringToDate is filled from the same urtdft the filter checked, so
                        ' for a matched row it is never before the searched date.
                        .RecurringToDate = reader("urtdft")
                        .Recurringtype = reader("urtpft")
                        .ShortDescription = reader("utxtft")
                        .ToTime = reader("utklft")
                    End With

                End If

            End Using
            Return Absence
        End Function
    End Class


    ''' <summary>
    ''' A list of all mechanics' absences in a date range, filled once by its constructor. There is
    ''' no reload, so a new instance is needed to get fresh data.
    ''' </summary>
    Public Class AllAbsenceList
        Inherits List(Of Absence)

        Public Sub New(ByVal fromdate As Date, _
                       ByVal todate As Date, _
                       ByVal server As Server,
                       Optional findRecurrings As Boolean = False)

            ' Recurings 1 : Dagsmelding
            '           2 : Periodemelding
            Dim RecurringFrom As String = ""
            Dim RecurringTo As String = ""
            ' When findRecurrings is set, the recurring-type range "1" to "2" is passed. Otherwise
            ' both bounds are sent as empty strings, as the status and code ranges below always
            ' are.
            If findRecurrings = True Then
                RecurringFrom = "1"
                RecurringTo = "2"
            End If


            Using Cmd As New iDB2Command
                Cmd.Connection = server.Connection
                ' Eight positional parameters: date range, status range, recurring-type range and
                ' recurring-code range, each passed as a from/to pair in that order.
                Cmd.CommandText = "call ixneRa.dtp065R" & _
                                  "(?,?,?,?,?,?,?,?)"
                Dim ParmFromDate As New iDB2Parameter("fradato", iDB2DbType.iDB2VarChar)
                ParmFromDate.Direction = ParameterDirection.InputOutput
                ' Both dates go through the same formatter that Save and Delete use, so the
                ' procedure receives them in the same text form.
                ParmFromDate.Value = Formats.DateFormats.GetDateStr(fromdate)

                Dim ParmToDate As New iDB2Parameter("tildato", iDB2DbType.iDB2VarChar)
                ParmToDate.Direction = ParameterDirection.InputOutput
                ParmToDate.Value = Formats.DateFormats.GetDateStr(todate)

                Dim ParmFromStatus As New iDB2Parameter("frastatus", iDB2DbType.iDB2VarChar)
                ParmFromStatus.Direction = ParameterDirection.InputOutput
                ParmFromStatus.Value = ""

                Dim ParmToStatus As New iDB2Parameter("tilstatus", iDB2DbType.iDB2VarChar)
                ParmToStatus.Direction = ParameterDirection.InputOutput
                ParmToStatus.Value = ""

                Dim ParmReptypeFra As New iDB2Parameter("frareptype", iDB2DbType.iDB2VarChar)
                ParmReptypeFra.Direction = ParameterDirection.InputOutput
                ParmReptypeFra.Value = RecurringFrom

                Dim ParmReptypeTil As New iDB2Parameter("tilreptype", iDB2DbType.iDB2VarChar)
                ParmReptypeTil.Direction = ParameterDirection.InputOutput
                ParmReptypeTil.Value = RecurringTo

                Dim ParmRepkodeFra As New iDB2Parameter("frarepkode", iDB2DbType.iDB2VarChar)
                ParmRepkodeFra.Direction = ParameterDirection.InputOutput
                ParmRepkodeFra.Value = ""

                Dim ParmRepkodeTil As New iDB2Parameter("tilrepkode", iDB2DbType.iDB2VarChar)
                ParmRepkodeTil.Direction = ParameterDirection.InputOutput
                ParmRepkodeTil.Value = ""

                With Cmd.Parameters
                    .Add(ParmFromDate)
                    .Add(ParmToDate)
                    .Add(ParmFromStatus)
                    .Add(ParmToStatus)
                    .Add(ParmReptypeFra)
                    .Add(ParmReptypeTil)
                    .Add(ParmRepkodeFra)
                    .Add(ParmRepkodeTil)
                End With

                ' Only the execution and reading are inside Try. Any exception there is swallowed,
                ' leaving the list with whatever rows were added before it, possibly none.
                Try
                    Dim reader As iDB2DataReader

                    reader = Cmd.ExecuteReader
                    Dim Absence As Absence

                    Do While reader.Read

                        Absence = New Absence
                        ' Columns are taken by position 0 to 8, so the procedure must return them
                        ' in this order; AbsenceList and AbsenceDictionary rely on the same
                        ' layout.
                        Absence.MecId = reader(0)
                        Absence.AbsenceDate = reader(1)
                        Absence.FromTime = reader(2)
                        Absence.ToTime = reader(3)
                        Absence.Absencetype = reader(4)
                        Absence.Recurringtype = reader(5)
                        Absence.Recurringcode = reader(6)
                        Absence.RecurringToDate = reader(7)
                        Absence.ShortDescription = reader(8)

                        Me.Add(Absence)

                    Loop
                    reader.Close()
                    reader = Nothing

                Catch ex As Exception

                End Try



            End Using

        End Sub

    End Class

    ''' <summary>
    ''' Works like AllAbsenceList but is limited to one mechanic, using a procedure with nine
    ''' parameters where the mechanic id comes first.
    ''' </summary>
    Public Class AbsenceList
        Inherits List(Of Absence)


        Public Sub New(ByVal MecId As String, _
                       ByVal fromdate As Date, _
                       ByVal todate As Date, _
                       ByVal server As Server, _
                       Optional findRecurrings As Boolean = False)

            Dim RecurringFrom As String = ""
            Dim RecurringTo As String = ""
            If findRecurrings = True Then
                RecurringFrom = "1"
                RecurringTo = "2"
            End If


            Using Cmd As New iDB2Command
                Cmd.Connection = server.Connection
                ' The mechanic id is placed in front of the same eight range parameters that
                ' AllAbsenceList sends.
                Cmd.CommandText = "call ixneRa.dtp028R" & _
                                  "(?,?,?,?,?,?,?,?,?)"
                Dim ParmMechanic As New iDB2Parameter("mekaniker", iDB2DbType.iDB2VarChar)
                ParmMechanic.Direction = ParameterDirection.InputOutput
                ParmMechanic.Value = MecId

                Dim ParmFromDate As New iDB2Parameter("fradato", iDB2DbType.iDB2VarChar)
                ParmFromDate.Direction = ParameterDirection.InputOutput
                ParmFromDate.Value = Formats.DateFormats.GetDateStr(fromdate)

                Dim ParmToDate As New iDB2Parameter("tildato", iDB2DbType.iDB2VarChar)
                ParmToDate.Direction = ParameterDirection.InputOutput
                ParmToDate.Value = Formats.DateFormats.GetDateStr(todate)

                Dim ParmFromStatus As New iDB2Parameter("frastatus", iDB2DbType.iDB2VarChar)
                ParmFromStatus.Direction = ParameterDirection.InputOutput
                ParmFromStatus.Value = ""

                Dim ParmToStatus As New iDB2Parameter("tilstatus", iDB2DbType.iDB2VarChar)
                ParmToStatus.Direction = ParameterDirection.InputOutput
                ParmToStatus.Value = ""

                Dim ParmReptypeFra As New iDB2Parameter("frareptype", iDB2DbType.iDB2VarChar)
                ParmReptypeFra.Direction = ParameterDirection.InputOutput
                ParmReptypeFra.Value = RecurringFrom

                Dim ParmReptypeTil As New iDB2Parameter("tilreptype", iDB2DbType.iDB2VarChar)
                ParmReptypeTil.Direction = ParameterDirection.InputOutput
                ParmReptypeTil.Value = RecurringTo

                Dim ParmRepkodeFra As New iDB2Parameter("frarepkode", iDB2DbType.iDB2VarChar)
                ParmRepkodeFra.Direction = ParameterDirection.InputOutput
                ParmRepkodeFra.Value = ""

                Dim ParmRepkodeTil As New iDB2Parameter("tilrepkode", iDB2DbType.iDB2VarChar)
                ParmRepkodeTil.Direction = ParameterDirection.InputOutput
                ParmRepkodeTil.Value = ""

                With Cmd.Parameters
                    .Add(ParmMechanic)
                    .Add(ParmFromDate)
                    .Add(ParmToDate)
                    .Add(ParmFromStatus)
                    .Add(ParmToStatus)
                    .Add(ParmReptypeFra)
                    .Add(ParmReptypeTil)
                    .Add(ParmRepkodeFra)
                    .Add(ParmRepkodeTil)
                End With

                ' As in AllAbsenceList, any exception during execution or reading is swallowed,
                ' and the list keeps only the rows added before it.
                Try
                    Dim reader As iDB2DataReader

                    reader = Cmd.ExecuteReader
                    Dim Absence As Absence

                    Do While reader.Read


                        Absence = New Absence
                        Absence.MecId = reader(0)
                        Absence.AbsenceDate = reader(1)
                        Absence.FromTime = reader(2)
                        Absence.ToTime = reader(3)
                        Absence.Absencetype = reader(4)
                        Absence.Recurringtype = reader(5)
                        Absence.Recurringcode = reader(6)
                        Absence.RecurringToDate = reader(7)
                        Absence.ShortDescription = reader(8)

                        Me.Add(Absence)

                    Loop
                    reader.Close()
                    reader = Nothing

                Catch ex As Exception

                End Try



            End Using

        End Sub

    End Class

    ''' <summary>
    ''' Holds one mechanic's absences keyed by mechanic id, date and a per-date sequence number, so
    ''' several absences on the same day are stored under the suffixes _0, _1 and so on.
    ''' </summary>
    Public Class AbsenceDictionary
        Inherits Dictionary(Of String, Absence)

        Public Sub New(ByVal MecId As String, _
                       ByVal fromdate As Date, _
                       ByVal todate As Date, _
                       ByVal server As Server, _
                       Optional findRecurrings As Boolean = False)

            ' Here the whole load, including command setup, is inside Try, so any exception
            ' silently ends filling and keeps the entries added so far.
            Try
                Dim RecurringFrom As String = ""
                Dim RecurringTo As String = ""
                If findRecurrings = True Then
                    RecurringFrom = "1"
                    RecurringTo = "2"
                End If


                Using Cmd As New iDB2Command
                    Cmd.Connection = server.Connection
                    Cmd.CommandText = "call ixneRa.dtp028R" & _
                                      "(?,?,?,?,?,?,?,?,?)"
                    Dim ParmMechanic As New iDB2Parameter("mekaniker", iDB2DbType.iDB2VarChar)
                    ParmMechanic.Direction = ParameterDirection.InputOutput
                    ParmMechanic.Value = MecId

                    Dim ParmFromDate As New iDB2Parameter("fradato", iDB2DbType.iDB2VarChar)
                    ParmFromDate.Direction = ParameterDirection.InputOutput
                    ParmFromDate.Value = Formats.DateFormats.GetDateStr(fromdate)

                    Dim ParmToDate As New iDB2Parameter("tildato", iDB2DbType.iDB2VarChar)
                    ParmToDate.Direction = ParameterDirection.InputOutput
                    ParmToDate.Value = Formats.DateFormats.GetDateStr(todate)

                    Dim ParmFromStatus As New iDB2Parameter("frastatus", iDB2DbType.iDB2VarChar)
                    ParmFromStatus.Direction = ParameterDirection.InputOutput
                    ParmFromStatus.Value = ""

                    Dim ParmToStatus As New iDB2Parameter("tilstatus", iDB2DbType.iDB2VarChar)
                    ParmToStatus.Direction = ParameterDirection.InputOutput
                    ParmToStatus.Value = ""

                    Dim ParmReptypeFra As New iDB2Parameter("frareptype", iDB2DbType.iDB2VarChar)
                    ParmReptypeFra.Direction = ParameterDirection.InputOutput
                    ParmReptypeFra.Value = RecurringFrom

                    Dim ParmReptypeTil As New iDB2Parameter("tilreptype", iDB2DbType.iDB2VarChar)
                    ParmReptypeTil.Direction = ParameterDirection.InputOutput
                    ParmReptypeTil.Value = RecurringTo

                    Dim ParmRepkodeFra As New iDB2Parameter("frarepkode", iDB2DbType.iDB2VarChar)
                    ParmRepkodeFra.Direction = ParameterDirection.InputOutput
                    ParmRepkodeFra.Value = ""

                    Dim ParmRepkodeTil As New iDB2Parameter("tilrepkode", iDB2DbType.iDB2VarChar)
                    ParmRepkodeTil.Direction = ParameterDirection.InputOutput
                    ParmRepkodeTil.Value = ""

                    With Cmd.Parameters
                        .Add(ParmMechanic)
                        .Add(ParmFromDate)
                        .Add(ParmToDate)
                        .Add(ParmFromStatus)
                        .Add(ParmToStatus)
                        .Add(ParmReptypeFra)
                        .Add(ParmReptypeTil)
                        .Add(ParmRepkodeFra)
                        .Add(ParmRepkodeTil)
                    End With


                    Dim reader As iDB2DataReader

                    reader = Cmd.ExecuteReader
                    Dim Absence As Absence
                    Dim DayString As String
                    Dim MonthString As String
                    ' A single sequence counter shared by all rows; it restarts at 0 whenever a
                    ' row's date has no _0 key yet.
                    Dim cntr As Integer = 0

                    Do While reader.Read

                        Absence = New Absence
                        Absence.MecId = reader(0)
                        Absence.AbsenceDate = reader(1)
                        Absence.FromTime = reader(2)
                        Absence.ToTime = reader(3)
                        Absence.Absencetype = reader(4)
                        Absence.Recurringtype = reader(5)
                        Absence.Recurringcode = reader(6)
                        Absence.RecurringToDate = reader(7)
                        Absence.ShortDescription = reader(8)


                        ' Day and month are zero-padded to two digits, so mechanic "M1" on day 5
                        ' of month 3 gets "M1_0503", then the four-digit year, then "_0".
                        DayString = Absence.AbsenceDate.Day.ToString
                        If DayString.Length = 1 Then DayString = "0" & DayString
                        MonthString = Absence.AbsenceDate.Month.ToString
                        If MonthString.Length = 1 Then MonthString = "0" & MonthString
                        ' The _0 key shows whether this date already has an entry. If it does, the
                        ' counter is raised and used; otherwise it restarts at 0. The numbering
                        ' stays unique only if the procedure returns same-date rows together: rows
                        ' A, A, B, A give A_0, A_1, B_0 and then A_1 again, so Add throws and the
                        ' outer Try ends the load.
                        If Me.ContainsKey(Absence.MecId.ToString & "_" & DayString & MonthString & Absence.AbsenceDate.Year.ToString & "_0") Then
                            cntr += 1
                            Me.Add(Absence.MecId.ToString & "_" & DayString & MonthString & Absence.AbsenceDate.Year.ToString & "_" & cntr, Absence)
                        Else
                            cntr = 0
                            Me.Add(Absence.MecId.ToString & "_" & DayString & MonthString & Absence.AbsenceDate.Year.ToString & "_" & cntr, Absence)
                        End If

                    Loop
                    reader.Close()
                    reader = Nothing


                End Using
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Namespace
