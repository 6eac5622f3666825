' Represents workshop mechanics and the stored procedures on an IBM i server that read and change
' their jobs. Mechanic holds one mechanic's identity and asks the server for that mechanic's
' booked orders. CheckAvailability uses those orders to test whether a new order's time slot
' clashes with any of them. Mechanics and MechanicsAll each fill a list of Mechanic from a
' different procedure's result set and pad the department code to three digits. Every database
' call uses the Connection of the Server passed in, and that connection must be able to run
' commands.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Imports RentaTec.WorkShop

Namespace WorkShop
<Serializable()> Public Class Mechanic
    Private _name As String = ""
    Private _id As String = ""
    Private _dep As String = ""
    Private _status As String = ""
    ''' <summary>
    ''' Stays Nothing until a caller sets CurrentWorkList; no method here fills or reads it.
    ''' </summary>
    Private _currentWorkList As List(Of Order)


    ''' <summary>
    ''' Department and Status stay empty strings until they are set through their properties.
    ''' </summary>
    Sub New(ByVal name As String, ByVal id As String)
        _name = name
        _id = id
    End Sub


    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Id As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property


    Public Property Department As String
        Get
            Return _dep
        End Get
        Set(ByVal value As String)
            _dep = value
        End Set
    End Property


    Public Property Status As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

    Public Property CurrentWorkList As List(Of Order)
        Get
            Return _currentWorkList
        End Get
        Set(ByVal value As List(Of Order))
            _currentWorkList = value
        End Set
    End Property



    ''' <summary>
    ''' Calls procedure dtp212cl with twelve string parameters built from this mechanic's Id and an
    ''' optional order number; with the default orderid, the order number goes as an empty string.
    ''' Values returned through the InputOutput directions are not read back, so the call is made
    ''' only for its effect on the server.
    ''' </summary>
    Public Sub StampOutJobs(server As Server, Optional orderid As String = "")
        Dim dp As New List(Of iDB2Parameter)
        dp.Add(New iDB2Parameter("ordrenummer", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("ansattnummer", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("jobbtype", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("faktureringskode", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("avdeling", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("skiftkode", CType(7, iDB2DbType)) With {
                .Direction = ParameterDirection.InputOutput,
                .Value = ""})
        dp.Add(New iDB2Parameter("fradato", CType(7, iDB2DbType)) With {
               .Direction = ParameterDirection.InputOutput,
               .Value = ""})

        dp.Add(New iDB2Parameter("frakl", CType(7, iDB2DbType)) With {
            .Direction = ParameterDirection.InputOutput,
            .Value = ""})

        dp.Add(New iDB2Parameter("tildato", CType(7, iDB2DbType)) With {
            .Direction = ParameterDirection.InputOutput,
            .Value = ""})

        dp.Add(New iDB2Parameter("tilkl", CType(7, iDB2DbType)) With {
            .Direction = ParameterDirection.InputOutput,
            .Value = ""})

        dp.Add(New iDB2Parameter("lopenummer", CType(7, iDB2DbType)) With {
            .Direction = ParameterDirection.InputOutput,
            .Value = ""})

        dp.Add(New iDB2Parameter("kode", CType(7, iDB2DbType)) With {
            .Direction = ParameterDirection.InputOutput,
            .Value = ""})


        Using dbcmd As New iDB2Command
            ' The twelve markers are filled in the order the parameters are added below, so that
            ' order must match the procedure's parameter list.
            dbcmd.CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"
            dbcmd.Connection = server.Connection
            With dbcmd.Parameters
                ' Each Add returns the parameter it added, so the empty values set when dp was
                ' built are overwritten here by the values the procedure actually receives.
                .Add(dp(0)).Value = orderid
                .Add(dp(1)).Value = Id
                .Add(dp(2)).Value = ""
                .Add(dp(3)).Value = ""
                .Add(dp(4)).Value = ""
                .Add(dp(5)).Value = ""
                .Add(dp(6)).Value = "01/01/0001"
                .Add(dp(7)).Value = "00:00:00"
                .Add(dp(8)).Value = "01/01/0001"
                .Add(dp(9)).Value = "00:00:00"
                .Add(dp(10)).Value = ""
                .Add(dp(11)).Value = "6"
            End With

            dbcmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the orders booked for this mechanic between fromdate and todate; the strings are
    ''' passed unchanged, so their format is whatever dtp002r accepts. Each row's columns 1 to 4
    ''' feed an Order, and column 0 is not read. An empty result gives an empty list, not Nothing.
    ''' </summary>
    Public Function GetOrderList(server As Server, fromdate As String, todate As String) As List(Of Order)
        Dim x As New List(Of Order)
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' Gives the procedure up to 120 seconds before the provider times the command out.
            cmd.CommandTimeout = 120
            cmd.CommandText = "call ixneRa.dtp002r(?,?,?)"
            With cmd.Parameters
                .Add("EmpId", Id).Direction = ParameterDirection.InputOutput
                .Add("Start", fromdate).Direction = ParameterDirection.InputOutput
                .Add("End", todate).Direction = ParameterDirection.InputOutput
            End With
            Try
                Dim rdr = cmd.ExecuteReader
                Try
                    Do While rdr.Read = True
                        ' A non-numeric or null column 4 makes CInt throw, and the Catch below
                        ' rewraps that exception.
                        x.Add(New Order(rdr(1).ToString.Trim, rdr(2).ToString.Trim, rdr(3).ToString.Trim, CInt(rdr(4)), Me))
                    Loop
                Finally
                    rdr.Close()
                End Try
                rdr = Nothing
            Catch ex As Exception
                ' The new Exception carries the original's type, message and stack as text, but
                ' callers can no longer catch it by the original exception type.
                Throw New Exception(ex.ToString)
            End Try
        End Using

        Return x
    End Function

    ''' <summary>
    ''' Returns True when the order's window, from Start on OrderDate for MinuteRange minutes,
    ''' overlaps none of the mechanic's orders fetched for fromdate to todate; booked orders outside
    ''' that range are not checked. Example: a 10:30 order of 60 minutes against a booked 10:00 to
    ''' 11:00 job fails the first test, because 10:30 falls inside 10:00 to 11:00.
    ''' </summary>
    Public Function CheckAvailability(server As Server, order As Order, fromdate As String, todate As String)
        Dim DoBook As Boolean = True
        Dim x As List(Of Order) = GetOrderList(server, fromdate, todate)
        Dim arrListStr() As String = CDate(order.Start).ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture).Split(New Char() {":"c})
        Dim dateValue As Date = CDate(order.OrderDate)
        ' The order's Start is read as a time, "10:00" or "08:30:00", and written as HH:mm:ss;
        ' a booked order's Start is split on spaces and colons. Only the third- and second-to-last
        ' parts are read as hour and minute, so seconds are dropped. The day comes from OrderDate.
        Dim StartTime As New DateTime(dateValue.Year, dateValue.Month, dateValue.Day, CInt(arrListStr(arrListStr.Length - 3)), CInt(arrListStr(arrListStr.Length - 2)), 0)
        Dim EndTime As DateTime = StartTime.AddMinutes(order.MinuteRange)

        For Each ob In x
            ' Example: a Start of "08:30:00" splits into 08, 30 and 00, giving hour 8 and minute
            ' 30; a Start with fewer than three parts would index out of range.
            Dim arrListStr2() As String = ob.Start.Replace(" ", ":").Split(New Char() {":"c})
            Dim dateValue2 As Date = CDate(ob.OrderDate)
            Dim StartTime2 As New DateTime(dateValue2.Year, dateValue2.Month, dateValue2.Day, CInt(arrListStr2(arrListStr2.Length - 3)), CInt(arrListStr2(arrListStr2.Length - 2)), 0)
            Dim EndTime2 As DateTime = StartTime2.AddMinutes(ob.MinuteRange)


            ' These four tests reject any overlap. Touching ends are no clash: a new 08:00–09:00
            ' job fits before a booked 09:00–10:00 job. With no booked orders in the range the
            ' result stays True.
            If StartTime >= StartTime2 AndAlso StartTime < EndTime2 Then
                DoBook = False
            End If

            ' This test is strict at both ends. For jobs of positive length, a new job that ends
            ' exactly when a booked one ends is still caught by the first or third test, because
            ' their start times then overlap.
            If EndTime > StartTime2 AndAlso EndTime < EndTime2 Then
                DoBook = False
            End If

            If StartTime2 >= StartTime AndAlso StartTime2 < EndTime Then
                DoBook = False
            End If

            If EndTime2 > StartTime AndAlso EndTime2 < EndTime Then
                DoBook = False
            End If
        Next

        Return DoBook
    End Function


    ''' <summary>
    ''' Joins Id and Name with one space; for example, Id "12" and Name "A" give "12 A".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Id & " " & Name
    End Function

    ''' <summary>
    ''' Builds a full Mechanics list to look up the name, so each call runs dtp001r once. Ids are
    ''' compared after trimming both sides, the first match wins, and an unknown id returns an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetMechanicName(id As String, server As Server) As String
        Dim name As String = ""
        Dim x As New Mechanics(server)
        For Each x1 In x
            If x1.Id.Trim = id.Trim Then
                name = x1.Name.Trim
                Exit For
            End If
        Next

        Return name
    End Function

End Class


''' <summary>
''' A list of mechanics filled from dtp001r when it is constructed, optionally limited to one
''' department.
''' </summary>
Public Class Mechanics
    Inherits List(Of Mechanic)

    Sub New(server As Server, Optional department As String = "")
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp001r"
            Dim rdr = cmd.ExecuteReader
            Try
                Do While rdr.Read = True
                    ' Pads the department code to three characters: "5" becomes "005" and "12"
                    ' becomes "012". After the first pad the length is 3, so the second test then
                    ' fails. Empty codes and codes of three or more characters pass unchanged.
                    Dim dep As String = rdr(2).ToString.Trim
                    If dep.Length = 1 Then
                        dep = "00" & dep
                    End If
                    If dep.Length = 2 Then
                        dep = "0" & dep
                    End If

                    If department.Trim <> "" Then
                        ' The filter compares against the code without leading zeros, so
                        ' department "5" matches "005" while "05" matches nothing. When a filter
                        ' is given, an empty or non-numeric code makes CInt throw.
                        If department.Trim <> CInt(dep).ToString Then
                            Continue Do
                        End If
                    End If
                    ' Column 0 holds the id and column 1 the name, the reverse of the
                    ' constructor's parameter order.
                    Dim mech As New Mechanic(rdr(1).ToString.Trim, rdr(0).ToString.Trim)
                    mech.Department = dep
                    Me.Add(mech)
                Loop
            Finally
                rdr.Close()
            End Try
            rdr = Nothing
        End Using


    End Sub

End Class

''' <summary>
''' Builds the same kind of list as Mechanics but from dtp0011r, with the same three-digit
''' department padding and no department filter.
''' </summary>
Public Class MechanicsAll
    Inherits List(Of Mechanic)

    Sub New(server As Server)
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp0011r"
            Dim rdr = cmd.ExecuteReader
            Do While rdr.Read = True

                Dim mech As New Mechanic(rdr(1).ToString.Trim, rdr(0).ToString.Trim)
                Dim dep As String = rdr(2).ToString.Trim
                If dep.Length = 1 Then
                    dep = "00" & dep
                End If
                If dep.Length = 2 Then
                    dep = "0" & dep
                End If

                mech.Department = dep
                Me.Add(mech)
            Loop
            rdr.Close()
            rdr = Nothing
        End Using
    End Sub

End Class
End Namespace
