' Models one workshop booking, a mechanic's time slot for an order, and sends it to IBM i stored
' procedures through the IBM.Data.DB2.iSeries provider. Save, Delete, DeleteAll, ChangeOrderTime,
' ChangeOrderTimeNy and both shared delete helpers all call ixneRa.dtp201cl with seven InputOutput
' parameters bound by position: empid, orderid, orderdate, ordertime, orderminutes, action,
' result. They differ in the action code they send ("00", "05" or "03") and in where the values
' come from. The two change methods send the old slot with "05", then on a "00" result update this
' object and call Save, restoring and saving again if Save fails. CheckSave sends proposed values
' to dtp289cl, ChangeMechanic calls dtp214cl after Mechanic.CheckAvailability, and the remaining
' classes only hold values.
Imports RentaTec.Iseries
Imports RentaTec.Formats
Imports IBM.Data.DB2.iSeries


Namespace WorkShop
''' <summary>
''' Holds the booking state in plain properties; nothing is written to the database until one of the
''' methods below is called with a Server whose Connection is used for each command.
''' </summary>
Public Class Order

    ''' <summary>
    ''' Not created by the constructor, so OrderLines returns Nothing until a list is assigned.
    ''' </summary>
    Private m_orderlines As List(Of OrderLine)


#Region " Constructors "
    ''' <summary>
    ''' Copies every argument into its backing field with no checks. Mechanic defaults to Nothing,
    ''' but Save, Delete, DeleteAll, ChangeOrderTime and ChangeMechanic all read Mechanic.Id, so an
    ''' order built without one throws in those methods. orderid becomes Id, the key sent to the
    ''' procedures, while serviceorderid becomes the separate OrderId property.
    ''' </summary>
    Public Sub New(ByVal orderid As String, ByVal orderdate As String, ByVal orderstart As String,
                   ByVal orderminuterange As Integer,
                   Optional ByVal ordermechanic As Mechanic = Nothing,
                   Optional ByVal status As String = "",
                   Optional ByVal orderstatus As String = "",
                   Optional ByVal department As String = "",
                   Optional ByVal tidregcode As String = "",
                   Optional ByVal tidregmin As Integer = 0,
                   Optional ByVal serviceorderid As String = "",
                   Optional ByVal needsRental As Boolean = False,
                   Optional ByVal regnr As String = "",
                   Optional ByVal ankommet As String = "",
                   Optional ByVal ordreutskrevet As String = "",
                   Optional ByVal kundenavn As String = "",
                   Optional ByVal bilmerke As String = "",
                   Optional ByVal bilmodell As String = "",
                   Optional ByVal depstatus As String = "",
                   Optional ByVal depstatusbyuserid As String = "",
                   Optional ByVal kundeventer As Boolean = False,
                   Optional ByVal parkkode As String = "", Optional ByVal pkkkode As String = "")
        _id = orderid
        _date = orderdate
        _start = orderstart
        _minuterange = orderminuterange
        _mechanic = ordermechanic
        _status = status
        _orderstatus = orderstatus
        _department = department
        _tidregcode = tidregcode
        _tidregmin = tidregmin
        _orderId = serviceorderid
        _needsRental = needsRental
        _regnr = regnr
        _ankommetStatus = ankommet
        _ordreutskrevet = ordreutskrevet
        _kundenavn = kundenavn
        _bilmerke = bilmerke
        _bilmodell = bilmodell
        _depstatus = depstatus
        _depstatusByUserId = depstatusbyuserid
        _kundeventer = kundeventer
        _parkkode = parkkode
        _pkkkode = pkkkode

    End Sub

#End Region

    Public Sub EndreInnTid(ByVal nyInnTid As String, ByVal server As Server)

    End Sub
    ''' <summary>
    ''' Returns True only when the new mechanic reports the slot free and dtp214cl runs without
    ''' throwing; the Mechanic property of this object is left as it was, and none of the
    ''' InputOutput values are read back after the call.
    ''' </summary>
    Public Function ChangeMechanic(ByVal newMechanic As Mechanic, ByVal server As Server) As Boolean
        Dim changeDone As Boolean = False
        Dim startdato As String = ""
        Dim sluttdato As String = ""
        Dim command As iDB2Command
        Dim iefmica As iDB2Parameter
        ' Both strings are day/month/year with no zero padding, so day 5 of month 3 gives "5/3/"
        ' followed by the year. The end date adds one day to the parsed Date before splitting it,
        ' so the last day of a month rolls over to "1/" of the next month.
        startdato = CDate(OrderDate).Day & "/" & CDate(OrderDate).Month & "/" & CDate(OrderDate).Year
        sluttdato = CDate(OrderDate).AddDays(1).Day & "/" & CDate(OrderDate).AddDays(1).Month & "/" & CDate(OrderDate).AddDays(1).Year

        ' The availability check receives this order and the one-day range; when it returns False
        ' nothing is sent and the method returns False.
        If newMechanic.CheckAvailability(server, Me, startdato, sluttdato) Then
            command = New iDB2Command()
            Using command
                ' The three placeholders are filled in the order the parameters are added below,
                ' so the from-mechanic, to-mechanic and order key must stay in that sequence.
                command.CommandText = "call ixneRa.dtp214cl(?,?,?)"
                command.Connection = server.Connection
                With command.Parameters
                    iefmica = .Add("fraansatt", iDB2DbType.iDB2Numeric)
                    iefmica.Direction = ParameterDirection.InputOutput
                    ' The current mechanic's id, read before anything changes, is what the
                    ' procedure receives as the mechanic to move the order from.
                    iefmica.Value = Me.Mechanic.Id
                    iefmica = .Add("tilansatt", iDB2DbType.iDB2Numeric)
                    iefmica.Direction = ParameterDirection.InputOutput
                    iefmica.Value = newMechanic.Id
                    iefmica = .Add("dagboknr", iDB2DbType.iDB2Numeric)
                    iefmica.Direction = ParameterDirection.InputOutput
                    iefmica.Value = Me.Id
                End With
                command.ExecuteNonQuery()
                changeDone = True
            End Using
        End If

        Return changeDone

    End Function
    ''' <summary>
    ''' Works like ChangeOrderTime, but the first call describes the old slot from the caller's
    ''' gammel* arguments instead of from this object's current properties, so the slot sent can
    ''' differ from what this object holds.
    ''' </summary>
    Public Function ChangeOrderTimeNy(ByVal gammelDato As String, ByVal gammelStartKl As String, ByVal gammelAntallMin As String, ByVal gammelMek As String, ByVal newMec As Mechanic, ByVal newOrderDate As Date, ByVal newOrderTime As String, ByVal newOrderMinutes As String, ByVal server As Server) As String
        Dim result As String = ""
        ' The current MinuteRange is the default, used when newOrderMinutes is empty.
        Dim newMinutes As Integer = Me.MinuteRange
        If newOrderMinutes <> "" Then
            newMinutes = CType(newOrderMinutes, Integer)
        End If
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            ' The caller's old mechanic id is used here, not Me.Mechanic.Id, so this method also
            ' runs when this object's Mechanic is Nothing.
            Dim parEmpId As New iDB2Parameter("empid", gammelMek)
            parEmpId.Direction = ParameterDirection.InputOutput

            Dim parOrderId As New iDB2Parameter("orderid", Me.Id)
            parOrderId.Direction = ParameterDirection.InputOutput

            ' The old date text is parsed with CDate under the current culture and then
            ' reformatted by DateFormats.GetDateStr, the same formatting Save uses for OrderDate.
            Dim parOrderDate As New iDB2Parameter("orderdate", DateFormats.GetDateStr(CDate(gammelDato)))
            parOrderDate.Direction = ParameterDirection.InputOutput


            ' Only the hour and minute of the parsed time are kept. The Integer parts become text
            ' implicitly and are padded to two digits, so a start of 9:05 gives "9" and "5", then
            ' "09" and "05", then "09:05".
            Dim sTime As Date = CDate(gammelStartKl)
            Dim sHour As String
            Dim sMinutes As String
            Dim sTotTime As String = ""

            sHour = sTime.Hour
            sMinutes = sTime.Minute
            If sHour.Length = 1 Then
                sHour = "0" & sHour
            End If
            If sMinutes.Length = 1 Then
                sMinutes = "0" & sMinutes
            End If

            sTotTime = sHour & ":" & sMinutes

            Dim parOrderTime As New iDB2Parameter("ordertime", sTotTime)
            parOrderTime.Direction = ParameterDirection.InputOutput

            ' The old minute count goes through as the caller's text, without the conversion
            ' applied to newOrderMinutes.
            Dim parOrderMins As New iDB2Parameter("orderminutes", gammelAntallMin)
            parOrderMins.Direction = ParameterDirection.InputOutput

            ' The same action code Delete sends with the current slot.
            Dim parAction As New iDB2Parameter("action", "05")
            parAction.Direction = ParameterDirection.InputOutput

            Dim parResult As New iDB2Parameter("result", "00")
            parResult.Direction = ParameterDirection.InputOutput

            ' The procedure binds by position, so this Add order, not the parameter names, decides
            ' which value fills each placeholder.
            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            ' Trimmed so that padded output from the procedure still compares equal to "00" below.
            result = parResult.Value.ToString.Trim
        End Using

        ' Only a "00" from the procedure changes this object and calls Save. Any other code is
        ' returned as it came, and the object keeps its old values. When Save refuses the new
        ' slot, the old values are saved again, so the order keeps a slot.
        If result = "00" Then
            ' The restore values come from this object, not from the gammel* arguments, so a
            ' failed Save puts back whatever the object held before this call.
            Dim oldMec As Mechanic = Me.Mechanic
            Dim oldDate As String = Me.OrderDate
            Dim oldStart As String = Me.Start
            Dim oldMinutes As Integer = Me.MinuteRange
            Me.Mechanic = newMec
            ' newOrderDate is a Date assigned to a String property, so it is converted to text
            ' here and parsed back with CDate when Save builds its date parameter.
            Me.OrderDate = newOrderDate
            ' An empty newOrderTime or newOrderMinutes keeps the current value. The minutes were
            ' converted before the first call, so a non-numeric value throws before anything is sent.
            If newOrderTime <> "" Then
                Me.Start = newOrderTime
            End If
            If newOrderMinutes <> "" Then
                Me.MinuteRange = newMinutes
            End If

            ' Save's code replaces the first result, so on this path the caller sees Save's
            ' outcome rather than the first call's "00".
            result = Me.Save(server)
            If result.Trim <> "00" Then
                Me.Mechanic = oldMec
                Me.OrderDate = oldDate
                Me.Start = oldStart
                Me.MinuteRange = oldMinutes
                ' The result of this restoring Save is discarded; the caller still receives the
                ' failing code from the first Save.
                Me.Save(server)
            End If
        End If


        Return result

    End Function
    ''' <summary>
    ''' Method to changing a Order time. Before calling this method, check if change is possible by calling the Mechanic Class CheckAvailability method.
    ''' </summary>
    ''' <param name="newMec">Mechanic object for the order to be change</param>
    ''' <param name="newOrderDate">New date for the order to be changed to</param>
    ''' <param name="newOrderTime">New start time for the order to be changed to</param>
    ''' <param name="newOrderMinutes">New minutes of the order to be changed to</param>
    ''' <param name="server">Server object used for Iseries database access</param>
    ''' <returns>Returns 00 if it goes OK, any other number indictes error</returns>
    Public Function ChangeOrderTime(ByVal newMec As Mechanic, ByVal newOrderDate As Date, ByVal newOrderTime As String, ByVal newOrderMinutes As String, ByVal server As Server) As String

        ' The first call describes the slot as this object currently holds it, so Mechanic,
        ' OrderDate and Start must be set and parseable before calling.
        Dim result As String = ""
        Dim newMinutes As Integer = Me.MinuteRange
        If newOrderMinutes <> "" Then
            newMinutes = CType(newOrderMinutes, Integer)
        End If
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            ' Read from the current mechanic, so a Nothing Mechanic throws before anything is
            ' sent.
            Dim parEmpId As New iDB2Parameter("empid", Me.Mechanic.Id)
            parEmpId.Direction = ParameterDirection.InputOutput

            Dim parOrderId As New iDB2Parameter("orderid", Me.Id)
            parOrderId.Direction = ParameterDirection.InputOutput

            Dim parOrderDate As New iDB2Parameter("orderdate", DateFormats.GetDateStr(CDate(Me.OrderDate)))
            parOrderDate.Direction = ParameterDirection.InputOutput


            ' Formatted to two-digit "HH:mm" exactly as in ChangeOrderTimeNy; seconds and the date
            ' part of Start are ignored.
            Dim sTime As Date = CDate(Me.Start)
            Dim sHour As String
            Dim sMinutes As String
            Dim sTotTime As String = ""

            sHour = sTime.Hour
            sMinutes = sTime.Minute
            If sHour.Length = 1 Then
                sHour = "0" & sHour
            End If
            If sMinutes.Length = 1 Then
                sMinutes = "0" & sMinutes
            End If

            sTotTime = sHour & ":" & sMinutes

            Dim parOrderTime As New iDB2Parameter("ordertime", sTotTime)
            parOrderTime.Direction = ParameterDirection.InputOutput

            ' Sent as the Integer in MinuteRange, while ChangeOrderTimeNy passes its old minutes
            ' as text.
            Dim parOrderMins As New iDB2Parameter("orderminutes", Me.MinuteRange)
            parOrderMins.Direction = ParameterDirection.InputOutput

            Dim parAction As New iDB2Parameter("action", "05")
            parAction.Direction = ParameterDirection.InputOutput

            Dim parResult As New iDB2Parameter("result", "00")
            parResult.Direction = ParameterDirection.InputOutput

            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            result = parResult.Value.ToString.Trim
        End Using

        ' The new values are applied only after the first call returns "00", and they are rolled
        ' back and saved again if Save does not return "00", matching ChangeOrderTimeNy.
        If result = "00" Then
            Dim oldMec As Mechanic = Me.Mechanic
            Dim oldDate As String = Me.OrderDate
            Dim oldStart As String = Me.Start
            Dim oldMinutes As Integer = Me.MinuteRange
            Me.Mechanic = newMec
            Me.OrderDate = newOrderDate
            If newOrderTime <> "" Then
                Me.Start = newOrderTime
            End If
            If newOrderMinutes <> "" Then
                Me.MinuteRange = newMinutes
            End If

            result = Me.Save(server)
            If result.Trim <> "00" Then
                Me.Mechanic = oldMec
                Me.OrderDate = oldDate
                Me.Start = oldStart
                Me.MinuteRange = oldMinutes
                Me.Save(server)
            End If
        End If


        Return result

    End Function
    ''' <summary>
    ''' Shared, so it needs no Order instance; every value comes from the arguments and the result
    ''' code is returned trimmed.
    ''' </summary>
    Public Shared Function DeleteScheduleOrder(ByVal MecId As String, ByVal ID As String, ByVal fradato As String, ByVal fratid As String, ByVal server As Server) As String
        Dim result As String = ""

        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            ' Each parameter is declared numeric but given a string value, and fradato and fratid
            ' are passed as received, without the GetDateStr and "HH:mm" formatting the instance
            ' methods apply, so the caller must supply them in the form the procedure expects.
            Dim parEmpId As New iDB2Parameter("empid", iDB2DbType.iDB2Numeric)
            parEmpId.Direction = ParameterDirection.InputOutput
            parEmpId.Value = MecId

            Dim parOrderId As New iDB2Parameter("orderid", iDB2DbType.iDB2Numeric)
            parOrderId.Direction = ParameterDirection.InputOutput
            parOrderId.Value = ID

            Dim parOrderDate As New iDB2Parameter("orderdate", iDB2DbType.iDB2Numeric)
            parOrderDate.Direction = ParameterDirection.InputOutput
            parOrderDate.Value = fradato

            Dim parOrderTime As New iDB2Parameter("ordertime", iDB2DbType.iDB2Numeric)
            parOrderTime.Direction = ParameterDirection.InputOutput
            parOrderTime.Value = fratid

            Dim parOrderMins As New iDB2Parameter("orderminutes", iDB2DbType.iDB2Numeric)
            parOrderMins.Direction = ParameterDirection.InputOutput
            ' The minute count is always "0" here, whatever length the slot had.
            parOrderMins.Value = "0"

            ' Result is created before action, but the Add calls below put action sixth and result
            ' seventh, which is the position the procedure uses.
            Dim parResult As New iDB2Parameter("result", iDB2DbType.iDB2Numeric)
            parResult.Direction = ParameterDirection.InputOutput
            parResult.Value = "00"

            Dim parAction As New iDB2Parameter("action", iDB2DbType.iDB2Numeric)
            parAction.Direction = ParameterDirection.InputOutput
            parAction.Value = "05"


            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            result = parResult.Value.ToString.Trim
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Shared variant that passes all six caller strings straight through with action "05"; no
    ''' parsing or padding is done, so the caller must already have the date, time and minutes in
    ''' the procedure's format.
    ''' </summary>
    Public Shared Function DeleteOrderReservation(ByVal server As Server, ByVal empid As String, ByVal orderid As String, ByVal orderdate As String, ByVal ordertime As String, ByVal orderminutes As String) As String
        Dim result As String = ""
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            Dim parEmpId As New iDB2Parameter("empid", empid)
            parEmpId.Direction = ParameterDirection.InputOutput

            Dim parOrderId As New iDB2Parameter("orderid", orderid)
            parOrderId.Direction = ParameterDirection.InputOutput

            Dim parOrderDate As New iDB2Parameter("orderdate", orderdate)
            parOrderDate.Direction = ParameterDirection.InputOutput

            Dim parOrderTime As New iDB2Parameter("ordertime", ordertime)
            parOrderTime.Direction = ParameterDirection.InputOutput


            Dim parOrderMins As New iDB2Parameter("orderminutes", orderminutes)
            parOrderMins.Direction = ParameterDirection.InputOutput

            Dim parAction As New iDB2Parameter("action", "05")
            parAction.Direction = ParameterDirection.InputOutput

            Dim parResult As New iDB2Parameter("result", "00")
            parResult.Direction = ParameterDirection.InputOutput


            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            result = parResult.Value.ToString.Trim
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Sends this order's current slot exactly as Delete does, but with action "03"; this object is
    ''' not changed and the trimmed result code is returned.
    ''' </summary>
    Public Function DeleteAll(ByVal server As Server) As String
        Dim result As String = ""
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            Dim parEmpId As New iDB2Parameter("empid", Me.Mechanic.Id)
            parEmpId.Direction = ParameterDirection.InputOutput

            Dim parOrderId As New iDB2Parameter("orderid", Me.Id)
            parOrderId.Direction = ParameterDirection.InputOutput

            Dim parOrderDate As New iDB2Parameter("orderdate", DateFormats.GetDateStr(CDate(Me.OrderDate)))
            parOrderDate.Direction = ParameterDirection.InputOutput


            ' Same two-digit "HH:mm" build as Save, so the slot sent matches the one Save wrote
            ' when the properties have not changed since.
            Dim sTime As Date = CDate(Me.Start)
            Dim sHour As String
            Dim sMinutes As String
            Dim sTotTime As String = ""

            sHour = sTime.Hour
            sMinutes = sTime.Minute
            If sHour.Length = 1 Then
                sHour = "0" & sHour
            End If
            If sMinutes.Length = 1 Then
                sMinutes = "0" & sMinutes
            End If

            sTotTime = sHour & ":" & sMinutes

            Dim parOrderTime As New iDB2Parameter("ordertime", sTotTime)
            parOrderTime.Direction = ParameterDirection.InputOutput

            Dim parOrderMins As New iDB2Parameter("orderminutes", Me.MinuteRange)
            parOrderMins.Direction = ParameterDirection.InputOutput

            Dim parAction As New iDB2Parameter("action", "03")
            parAction.Direction = ParameterDirection.InputOutput

            Dim parResult As New iDB2Parameter("result", "00")
            parResult.Direction = ParameterDirection.InputOutput

            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            result = parResult.Value.ToString.Trim
        End Using

        Return result

    End Function
    ''' <summary>
    ''' Sends this order's current mechanic, date, start and minutes with action "05"; the object's
    ''' properties are left as they are, whatever the result.
    ''' </summary>
    Public Function Delete(ByVal server As Server) As String
        Dim result As String = ""
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            Dim parEmpId As New iDB2Parameter("empid", Me.Mechanic.Id)
            parEmpId.Direction = ParameterDirection.InputOutput

            Dim parOrderId As New iDB2Parameter("orderid", Me.Id)
            parOrderId.Direction = ParameterDirection.InputOutput

            Dim parOrderDate As New iDB2Parameter("orderdate", DateFormats.GetDateStr(CDate(Me.OrderDate)))
            parOrderDate.Direction = ParameterDirection.InputOutput


            Dim sTime As Date = CDate(Me.Start)
            Dim sHour As String
            Dim sMinutes As String
            Dim sTotTime As String = ""

            sHour = sTime.Hour
            sMinutes = sTime.Minute
            If sHour.Length = 1 Then
                sHour = "0" & sHour
            End If
            If sMinutes.Length = 1 Then
                sMinutes = "0" & sMinutes
            End If

            sTotTime = sHour & ":" & sMinutes

            Dim parOrderTime As New iDB2Parameter("ordertime", sTotTime)
            parOrderTime.Direction = ParameterDirection.InputOutput

            Dim parOrderMins As New iDB2Parameter("orderminutes", Me.MinuteRange)
            parOrderMins.Direction = ParameterDirection.InputOutput

            Dim parAction As New iDB2Parameter("action", "05")
            parAction.Direction = ParameterDirection.InputOutput

            Dim parResult As New iDB2Parameter("result", "00")
            parResult.Direction = ParameterDirection.InputOutput

            With command.Parameters
                .Add(parEmpId)
                .Add(parOrderId)
                .Add(parOrderDate)
                .Add(parOrderTime)
                .Add(parOrderMins)
                .Add(parAction)
                .Add(parResult)
            End With

            command.ExecuteNonQuery()

            result = parResult.Value.ToString.Trim
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Sends a proposed mechanic, date, time and minutes to dtp289cl with action "00" without
    ''' changing any property of this object, and returns the procedure's result code.
    ''' </summary>
    Public Function CheckSave(ByVal newMec As Mechanic, ByVal newOrderDate As Date, ByVal newOrderTime As String, ByVal newOrderMinutes As String, ByVal server As Server) As String

        Dim result As String = ""
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp289cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            With command.Parameters
                ' The proposed mechanic's id is sent, not the current one, so this object's
                ' Mechanic may be Nothing here.
                .Add("empid", newMec.Id).Direction = ParameterDirection.InputOutput
                .Add("orderid", Me.Id).Direction = ParameterDirection.InputOutput

                ' newOrderDate is already a Date, so it is formatted directly without the CDate
                ' parse the other methods apply to OrderDate.
                .Add("orderdate", DateFormats.GetDateStr(newOrderDate)).Direction = ParameterDirection.InputOutput

                ' An empty newOrderTime falls back to the current Start; either way only hour and
                ' minute are kept.
                Dim sTime As Date = CDate(Me.Start)
                If newOrderTime <> "" Then
                    sTime = CDate(newOrderTime)
                End If

                ' The parameter is passed ByVal, so filling it with the current MinuteRange,
                ' converted to text, changes only this local copy and not the caller's string.
                If newOrderMinutes = "" Then
                    newOrderMinutes = Me.MinuteRange
                End If

                Dim sTotTime As String = ""
                Dim sHour As String
                Dim sMinutes As String

                sHour = sTime.Hour
                sMinutes = sTime.Minute
                If sHour.Length = 1 Then
                    sHour = "0" & sHour
                End If
                If sMinutes.Length = 1 Then
                    sMinutes = "0" & sMinutes
                End If
                sTotTime = sHour & ":" & sMinutes

                .Add("ordertime", sTotTime).Direction = ParameterDirection.InputOutput
                .Add("orderminutes", newOrderMinutes).Direction = ParameterDirection.InputOutput
                ' The same action code Save sends, but to dtp289cl instead of dtp201cl.
                .Add("action", "00").Direction = ParameterDirection.InputOutput
                .Add("result", "00").Direction = ParameterDirection.InputOutput

            End With

            command.ExecuteNonQuery()

            ' Returned without Trim, unlike the results of the dtp201cl methods; ChangeOrderTime
            ' trims Save's result before comparing, and a caller comparing this value may need to
            ' do the same.
            result = command.Parameters("result").Value

        End Using

        Return result

    End Function

    ''' <summary>
    ''' Writes the current mechanic, date, start and minutes with action "00". OrderDate and Start
    ''' must parse with CDate, and Mechanic must be set, or it throws before the call.
    ''' </summary>
    Public Function Save(ByVal server As Server) As String
        Dim result As String = ""
        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dtp201cl(?,?,?,?,?,?,?)"
            command.Connection = server.Connection
            With command.Parameters
                .Add("empid", Me.Mechanic.Id).Direction = ParameterDirection.InputOutput
                .Add("orderid", Me.Id).Direction = ParameterDirection.InputOutput

                ' OrderDate is stored as text and is parsed here under the current culture before
                ' DateFormats.GetDateStr formats it for the procedure.
                .Add("orderdate", DateFormats.GetDateStr(CDate(Me.OrderDate))).Direction = ParameterDirection.InputOutput

                Dim sTime As Date = CDate(Me.Start)
                Dim sTotTime As String = ""
                Dim sHour As String
                Dim sMinutes As String

                ' Padding gives "HH:mm"; an hour of 14 and a minute of 0 become "14" and "00", so
                ' "14:00".
                sHour = sTime.Hour
                sMinutes = sTime.Minute
                If sHour.Length = 1 Then
                    sHour = "0" & sHour
                End If
                If sMinutes.Length = 1 Then
                    sMinutes = "0" & sMinutes
                End If
                sTotTime = sHour & ":" & sMinutes

                .Add("ordertime", sTotTime).Direction = ParameterDirection.InputOutput
                .Add("orderminutes", Me.MinuteRange).Direction = ParameterDirection.InputOutput
                .Add("action", "00").Direction = ParameterDirection.InputOutput
                .Add("result", "00").Direction = ParameterDirection.InputOutput

            End With

            command.ExecuteNonQuery()
            ' The booked status is set only when the procedure leaves "00" in result. An exception
            ' from ExecuteNonQuery skips it as well.
            If command.Parameters("result").Value.ToString.Trim = "00" Then
                VenteOrdre.SettStatusBooket(Id, server)
            End If
            ' The comparison above trims, but the value returned here is the raw parameter value
            ' converted to String.
            result = command.Parameters("result").Value

        End Using

        Return result

    End Function

#Region " Properties "
    ''' <summary>
    ''' Only the Id of this object is read by the methods above; the change methods replace the
    ''' reference and put the old one back on failure.
    ''' </summary>
    Private _mechanic As Mechanic
    Private _id As String
    Private _date As String
    Private _start As String
    Private _minuterange As Integer
    Private _status As String = ""
    Private _orderstatus As String = ""
    Private _department As String = ""
    Private _tidregcode As String = ""
    Private _tidregmin As Integer = 0
    ''' <summary>
    ''' Filled from the constructor's serviceorderid; no method here sends it to the database.
    ''' </summary>
    Private _orderId As String = ""
    Private _needsRental As Boolean = False
    Private _regnr As String = ""
    Private _ankommetStatus As String = ""
    Private _kundenavn As String = ""
    Private _bilmerke As String = ""
    Private _bilmodell As String = ""
    Private _ordreutskrevet As String = ""
    Private _depstatus As String = ""
    Private _depstatusByUserId As String = ""
    Private _kundeventer As Boolean = False
    Private _parkkode As String = ""
    Private _pkkkode As String = ""
    ''' <summary>
    ''' Separate from Id: Id is the order key passed to every procedure call, this one only carries
    ''' the service order number.
    ''' </summary>
    Public Property OrderId As String
        Get
            Return _orderId
        End Get
        Set(ByVal value As String)
            _orderId = value
        End Set
    End Property
    Public Property Mechanic() As Mechanic
        Get
            Return _mechanic
        End Get
        Set(ByVal value As Mechanic)
            _mechanic = value
        End Set
    End Property
    ''' <summary>
    ''' The value sent as orderid to dtp201cl and dtp289cl and as the third parameter to dtp214cl.
    ''' </summary>
    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    ''' <summary>
    ''' Held as text and parsed with CDate each time a method sends it, so it must stay parseable
    ''' under the current culture; assigning a Date stores its text form.
    ''' </summary>
    Public Property OrderDate() As String
        Get
            Return _date
        End Get
        Set(ByVal value As String)
            _date = value
        End Set
    End Property
    ''' <summary>
    ''' Parsed with CDate whenever it is sent, and only its hour and minute reach the procedure.
    ''' </summary>
    Public Property Start() As String
        Get
            Return _start
        End Get
        Set(ByVal value As String)
            _start = value
        End Set
    End Property
    ''' <summary>
    ''' Sent as orderminutes by Save, Delete and DeleteAll, and used as the default when a change
    ''' method gets empty minutes.
    ''' </summary>
    Public Property MinuteRange() As Integer
        Get
            Return _minuterange
        End Get
        Set(ByVal value As Integer)
            _minuterange = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _status, which the constructor fills from its status argument, not from
    ''' orderstatus.
    ''' </summary>
    Public Property OrderStatus As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored list itself, not a copy, so changes a caller makes to it are visible
    ''' through this order.
    ''' </summary>
    Public Property OrderLines As List(Of OrderLine)
        Get
            Return m_orderlines
        End Get
        Set(ByVal value As List(Of OrderLine))
            m_orderlines = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _orderstatus, which the constructor fills from its orderstatus argument.
    ''' </summary>
    Public Property OrderOStatus As String
        Get
            Return _orderstatus
        End Get
        Set(value As String)
            _orderstatus = value
        End Set
    End Property
    Public Property Department As String
        Get
            Return _department
        End Get
        Set(value As String)
            _department = value
        End Set
    End Property
    Public Property TidregCode As String
        Get
            Return _tidregcode
        End Get
        Set(value As String)
            _tidregcode = value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the constructor's tidregmin argument; none of the methods here read it.
    ''' </summary>
    Public Property TidregMin As Integer
        Get
            Return _tidregmin
        End Get
        Set(value As Integer)
            _tidregmin = value
        End Set
    End Property
    Public Property NeedsRental As Boolean
        Get
            Return _needsRental
        End Get
        Set(value As Boolean)
            _needsRental = value
        End Set
    End Property
    Public Property RegNr As String
        Get
            Return Me._regnr
        End Get
        Set(value As String)
            Me._regnr = value
        End Set
    End Property
    Public Property AnkommetStatus As String
        Get
            Return Me._ankommetStatus
        End Get
        Set(value As String)
            Me._ankommetStatus = value
        End Set
    End Property
    Public Property Ordreutskrevet As String
        Get
            Return Me._ordreutskrevet
        End Get
        Set(value As String)
            Me._ordreutskrevet = value
        End Set
    End Property
    Public Property Kundenavn As String
        Get
            Return Me._kundenavn
        End Get
        Set(value As String)
            Me._kundenavn = value
        End Set
    End Property
    Public Property Bilmerke As String
        Get
            Return Me._bilmerke
        End Get
        Set(value As String)
            Me._bilmerke = value
        End Set
    End Property
    Public Property Bilmodell As String
        Get
            Return Me._bilmodell
        End Get
        Set(value As String)
            Me._bilmodell = value
        End Set
    End Property
    Public Property DepStatus As String
        Get
            Return Me._depstatus
        End Get
        Set(value As String)
            Me._depstatus = value
        End Set
    End Property
    Public Property DepStatusByUserId As String
        Get
            Return Me._depstatusByUserId
        End Get
        Set(value As String)
            Me._depstatusByUserId = value
        End Set
    End Property
    Public Property KundeVenter As Boolean
        Get
            Return Me._kundeventer
        End Get
        Set(value As Boolean)
            Me._kundeventer = value
        End Set
    End Property
    Public Property ParkeringsKode As String
        Get
            Return Me._parkkode
        End Get
        Set(value As String)
            Me._parkkode = value
        End Set
    End Property
    Public Property PKKkode() As String
        Get
            Return _pkkkode
        End Get
        Set(value As String)
            _pkkkode = value
        End Set
    End Property
    ''' <summary>
    ''' Not set by the constructor and independent of Mechanic.Id, so it stays "" unless assigned
    ''' after construction.
    ''' </summary>
    Public Property MekanikerId As String = ""
    ''' <summary>
    ''' Not set by the constructor; starts as "" and no method here reads it.
    ''' </summary>
    Public Property FakturaKode As String = ""


#End Region

End Class


''' <summary>
''' Holds a code and a text for one line of an order; both stay Nothing until assigned, since the
''' constructor sets neither.
''' </summary>
Public Class OrderLine
    Public Sub New()

    End Sub
#Region " Properties "
    Private m_code As String
    Private m_text As String

    Public Property Code As String
        Get
            Return m_code
        End Get
        Set(ByVal value As String)
            m_code = value
        End Set
    End Property
    Public Property Text As String
        Get
            Return m_text
        End Get
        Set(ByVal value As String)
            m_text = value
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Pairs a display text with a code; the parameterless constructor leaves both Nothing.
''' </summary>
Public Class JobbListItem
    Public Sub New()
    End Sub
    Public Sub New(ByVal txt As String, ByVal code As String)
        Me.ItemText = txt
        Me.ItemCode = code
    End Sub

    ''' <summary>
    ''' Returns the text and not the code, so any display that calls ToString on the item shows
    ''' ItemText; with the parameterless constructor and no text assigned it returns Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ItemText
    End Function

#Region " Properties "
    Private m_itemText As String
    Private m_itemCode As String
    Public Property ItemText As String
        Get
            Return m_itemText
        End Get
        Set(ByVal value As String)
            m_itemText = value
        End Set
    End Property
    Public Property ItemCode As String
        Get
            Return m_itemCode
        End Get
        Set(ByVal value As String)
            m_itemCode = value
        End Set
    End Property

#End Region

End Class
''' <summary>
''' Holds a number and an amount as text; nothing here parses the amount, so any numeric use must
''' convert it first.
''' </summary>
Public Class TakstInfo
    Public Sub New()

    End Sub
#Region " Properties "
    Private _takstnr As String
    Private _takstbelop As String

    Public Property Takstnr As String
        Get
            Return _takstnr
        End Get
        Set(value As String)
            _takstnr = value
        End Set
    End Property
    Public Property Takstbelop As String
        Get
            Return _takstbelop
        End Get
        Set(value As String)
            _takstbelop = value
        End Set
    End Property
#End Region

End Class
End Namespace
