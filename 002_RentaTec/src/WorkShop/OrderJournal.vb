Imports RentaTec.ModelsDB
Imports IBM.Data.DB2.iSeries
imports RentaTec.Services
imports Newtonsoft.Json


Namespace WorkShop
''' <summary>
''' One entry in the workshop order journal (dagbok), keyed by JournalId; OrderId is the workshop
''' order number tied to it. Every database call here goes through server.Connection, which this
''' class never opens or closes. Most stored procedures take InputOutput Char parameters and write
''' their results back into the same objects. A return-code parameter carries an action code in and
''' a status code out.
''' </summary>
Public Class OrderJournal
#Region "Variables Private"
    ''' <summary>
    ''' Backs NoInDate. Neither Save nor the loads ever assign it, so it changes only when a caller
    ''' sets NoInDate. An object reused for another entry keeps whatever value was set last, and
    ''' every later save sends the placeholder date and time as long as it stays True.
    ''' </summary>
    Private m_noInDate As Boolean = False
    ''' <summary>
    ''' Backs NoOutDate and starts False, so a new object sends OutDate and OutTime as they stand.
    ''' An OutDate that was never assigned is the default Date, year 1, month 1, day 1 at midnight.
    ''' ConvertDate turns that into "01/01/1" and ConvertTime into "00:00", which differs from the
    ''' "01/01/0001" placeholder that the flag would send.
    ''' </summary>
    Private m_noOutDate As Boolean = False
    ''' <summary>
    ''' Backs JournalId. The empty string is what Save treats as "no entry yet": it then sends
    ''' return code "22" and afterwards takes the number the procedure writes back. Several methods
    ''' splice this text straight into SQL or convert it to Long, so once it is set it should hold
    ''' digits only.
    ''' </summary>
    Private m_journalId As String = ""
    ''' <summary>
    ''' The main customer. Save and SaveWithAction read its ID without a Nothing check. After each
    ''' save or Load it is replaced by a freshly loaded instance whenever the procedure returns a
    ''' customer number, so any reference a caller kept to the earlier object goes stale.
    ''' </summary>
    Private m_customer As Customer.Customer
    ''' <summary>
    ''' The user customer. After a save or Load this is the very same instance as Customer when the
    ''' user number is zero or numerically equal to the main number. In that case a change made
    ''' through one reference shows through the other.
    ''' </summary>
    Private m_customerUser As Customer.Customer
    ''' <summary>
    ''' The paying customer. It shares the Customer instance in the same cases as the user customer,
    ''' and it is otherwise loaded separately from the returned payer number.
    ''' </summary>
    Private m_customerPayer As Customer.Customer
    ''' <summary>
    ''' May stay Nothing. Save then sends a single space as the registration number and skips the
    ''' PKK refresh. HentPkkStatus reads Car.RegNr directly, so it needs a car to be present.
    ''' </summary>
    Private m_car As Car
    ''' <summary>
    ''' When this is set, a Save that creates a new journal entry also books this order into the
    ''' schedule through dtp201cl, using its mechanic, date, start and minute range. Saving an entry
    ''' that already has a number ignores it.
    ''' </summary>
    Private m_tempOrder As Order
    ''' <summary>
    ''' Only the day, month and year of InDate are sent; ConvertDate ignores any time part. The time
    ''' of day travels separately, through m_inTime.
    ''' </summary>
    Private m_inDate As Date
    Private m_outDate As Date
    ''' <summary>
    ''' Only hour and minute of this value are sent, and its date part plays no role when saving.
    ''' Load fills it through ConvertStringTime, so for a text holding only a time the date part is
    ''' year 1, month 1, day 1.
    ''' </summary>
    Private m_inTime As Date
    Private m_outTime As Date
    ''' <summary>
    ''' Starts at NoAlert, which Save sends as an empty code. Load leaves it unchanged when the
    ''' stored code is not "", "P" or "X".
    ''' </summary>
    Private m_alertAppointment As AlertAppointmentType = AlertAppointmentType.NoAlert
    ''' <summary>
    ''' Combined with m_kundeventer into a single onskerleiebil code on save, so the two flags are
    ''' always written and read as a pair.
    ''' </summary>
    Private m_needsRentalCar As Boolean
    Private m_kundeventer As Boolean
    ''' <summary>
    ''' Starts at None, which goes out as an empty varselmailsms code.
    ''' </summary>
    Private m_alertType As CustAlertType = CustAlertType.None
    ''' <summary>
    ''' Starts at None, which goes out as an empty onsketbetalmaate code.
    ''' </summary>
    Private m_chosenPaymentType As PaymentType = PaymentType.None
    Private m_custRef As String = ""
    Private m_serviceConsultant As String = ""
    ''' <summary>
    ''' The workshop order number. SaveWithAction overwrites it with whatever dtp210cl returns, and
    ''' the send-status procedures pass it together with JournalId. ServiceOrderId and OrderIdNr
    ''' split it into all but the last two characters and those last two characters.
    ''' </summary>
    Private m_orderId As String = ""
    ''' <summary>
    ''' An Integer that is handed to a Char parameter on save, so the provider turns it into text.
    ''' Load changes it only when the returned text is numeric, so a blank value leaves the previous
    ''' count in place.
    ''' </summary>
    Private m_expectedJobHours As Integer
    ''' <summary>
    ''' Kept as text and sent unchanged. The default "0" means a fresh object sends a zero maximum
    ''' rather than a blank one.
    ''' </summary>
    Private m_maxPayment As String = "0"
    ''' <summary>
    ''' User and payer customer numbers are kept as text. Save and the loads store them padded to
    ''' six digits with ConvertTo6Digits, so after a load "42" reads back as "000042".
    ''' </summary>
    Private m_custIdUser As String = ""
    Private m_custIdPayer As String = ""
    Private m_serviceAgreementCode As String = ""
    Private m_serviceAgreementDate As String = ""
    ''' <summary>
    ''' No initial value, so this is Nothing until set or loaded; saving turns Nothing into a single
    ''' space.
    ''' </summary>
    Private m_calcKm As String
    ''' <summary>
    ''' Before sending, Save and SaveWithAction replace an empty invoice type and an empty sales
    ''' channel with one space. Unlike CalcKm, the properties themselves keep the empty string.
    ''' </summary>
    Private m_invoiceType As String = ""
    Private m_invoiceLayout As String = ""
    Private m_saleschannel As String = ""
    Private m_taxcode As String = ""
    Private m_jobtype As String = ""
    Private m_department As String = ""
    Private m_userCode As String = ""
    Private m_createdDate As String = ""
    ''' <summary>
    ''' Holds the long text for a known one-letter code; see the Status setter for the mapping.
    ''' </summary>
    Private m_status As String = ""
    Private m_salesrepnr As String = ""
    ''' <summary>
    ''' Created with the object, so JobList is never Nothing unless a caller assigns Nothing. Save,
    ''' SaveJobList and SaveWithAction walk it in list order and number the lines from 1.
    ''' </summary>
    Private m_joblist As New List(Of JobbListItem)
    ''' <summary>
    ''' Four spaces, the same width the Projectnr setter pads to.
    ''' </summary>
    Private m_projectnr As String = "    "
    ''' <summary>
    ''' PKKChecked, BilensNestePkk and PKKPeriode are filled together by HentPkkStatus. Save,
    ''' SaveWithAction and Load call it after their main work when the car has a registration
    ''' number.
    ''' </summary>
    Private m_PKKChecked As Boolean
    Private m_bilensNestePkk As String
    Private m_pkkperiode As Boolean
    ''' <summary>
    ''' Sent as utskriftkode only when the version test selects the 32-parameter call. Load and
    ''' Load2 always read it back, whatever that test gives.
    ''' </summary>
    Private m_utskriftkode As String = ""
#End Region
#Region "Properties"
    Public Property Utskriftkode() As String
        Get
            Return m_utskriftkode
        End Get
        Set(value As String)
            m_utskriftkode = value
        End Set
    End Property
    Public Property PKKChecked() As Boolean
        Get
            Return m_PKKChecked
        End Get
        Set(value As Boolean)
            m_PKKChecked = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing and stays Nothing until HentPkkStatus runs.
    ''' </summary>
    Public Property BilensNestePkk() As String
        Get
            Return m_bilensNestePkk
        End Get
        Set(value As String)
            m_bilensNestePkk = value
        End Set
    End Property
    Public Property PKKPeriode() As Boolean
        Get
            Return m_pkkperiode
        End Get
        Set(value As Boolean)
            m_pkkperiode = value
        End Set
    End Property
    ''' <summary>
    ''' Sets code "B" for OrderId through dap211r with type "V" when isOn is True, or sends a blank
    ''' code otherwise; isOrderFirma2 reads the same code back.
    ''' </summary>
    Public Sub SetFirma2(ByVal isOn As Boolean, server As Iseries.Server)
        Using c As New iDB2Command()
            c.Connection = server.Connection
            ' The four markers are bound in the order of the Add calls further down: ordrenr,
            ' kode, type, returkode. The type position carries "V" here but a department in
            ' isOrderFirma2, so the same procedure serves both to write the code and to read it.
            c.CommandText = "Call ixnera.dap211r(?,?,?,?)"
            Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordrenr.Direction = ParameterDirection.InputOutput
            ' The order number comes from OrderId, not JournalId, so OrderId must be set before
            ' this call.
            ordrenr.Value = OrderId
            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            If isOn Then
                kode.Value = "B"
            Else
                ' An empty code clears the marker, after which isOrderFirma2 no longer finds "B"
                ' for the order.
                kode.Value = ""
            End If
            Dim _type As New iDB2Parameter("type", iDB2DbType.iDB2Char)
            _type.Direction = ParameterDirection.InputOutput
            _type.Value = "V"
            Dim retur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            ' Nothing is read back after the call. The return code the procedure writes is
            ' dropped, so the caller cannot tell whether the code was stored.
            retur.Value = "21"
            c.Parameters.Add(ordrenr)
            c.Parameters.Add(kode)
            c.Parameters.Add(_type)
            c.Parameters.Add(retur)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' True only when dap211r writes kode "B" back for the order; department goes in the type
    ''' position and the return code is sent as "01".
    ''' </summary>
    Public Shared Function isOrderFirma2(orderid As String, department As String, server As Iseries.Server) As Boolean
        Dim b As Boolean = False
        Using c As New iDB2Command()
            c.Connection = server.Connection
            c.CommandText = "Call ixnera.dap211r(?,?,?,?)"
            Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordrenr.Direction = ParameterDirection.InputOutput
            ordrenr.Value = orderid
            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            ' Sent blank and read after the call; this is where the procedure places the stored
            ' code.
            kode.Value = ""
            Dim _type As New iDB2Parameter("type", iDB2DbType.iDB2Char)
            _type.Direction = ParameterDirection.InputOutput
            _type.Value = department
            Dim retur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "01"
            c.Parameters.Add(ordrenr)
            c.Parameters.Add(kode)
            c.Parameters.Add(_type)
            c.Parameters.Add(retur)
            c.ExecuteNonQuery()
            ' The written-back value is compared exactly as returned, without trimming.
            If kode.Value.ToString = "B" Then
                b = True
            End If
        End Using
        Return b
    End Function
    ''' <summary>
    ''' Copies the PKK fields for OrderId and the car's registration number; Car must be set.
    ''' </summary>
    Public Sub HentPkkStatus(server As Iseries.Server)
        Dim pkk As WorkshopOrder.PKKStatus
        ' Car must not be Nothing here, or reading RegNr throws. Save and Load check the car and
        ' its registration number before they call this.
        pkk = WorkshopOrder.GetPkkStatus(Me.OrderId, Car.RegNr, server)
        PKKChecked = pkk.Checked
        BilensNestePkk = pkk.NextPkk
        PKKPeriode = pkk.IPeriode
        pkk = Nothing
    End Sub
    ''' <summary>
    ''' Returns "00" on success, a Norwegian message when either value is not numeric, or the
    ''' exception text when the update fails. Takstnr goes into the SQL as a whole number and
    ''' Takstbelop as a Double. The row is matched on JournalId, which must be numeric; an update
    ''' that matches no row still returns "00".
    ''' </summary>
    Public Function LagreTakstinfo(ti As TakstInfo, server As Iseries.Server) As String

        Dim RetStatus As String = "00"
        ' Or evaluates both tests. If either value is Nothing, IsNumeric gives False, so the
        ' method returns the message before any SQL runs.
        If Not IsNumeric(ti.Takstnr) Or Not IsNumeric(ti.Takstbelop) Then
            RetStatus = "Ugyldig verdi i takstnr eller takstbeløp."
            Return RetStatus
        End If
        Dim sql As String
        Dim Err As Exception
        Dim sqlTmp As String
        Try
            sql = SystemSettings.Sql_Dagv_Lib
            Using comm As New iDB2Command()
                comm.Connection = server.Connection
                ' Takstnr passes through a Long conversion, so a numeric text with a decimal part
                ' is rounded to a whole number. Takstbelop is parsed as a Double under the current
                ' culture and written with the invariant culture, so the SQL always uses a point:
                ' "1234,5" parsed under a comma culture goes out as 1234.5. JournalId follows as
                ' bare text, so a blank one produces an invalid statement that ends in the Catch.
                sqlTmp = "Update " & sql & ".DSIT001 set TTANFS=" & CType(ti.Takstnr, Long) & _
                    ", TTABFS=" & CType(ti.Takstbelop, Double).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                    " where TDNRFS=" & JournalId
                comm.CommandText = sqlTmp
                comm.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Err = ex
            ' The full exception text becomes the status, so callers can tell success from failure
            ' only by comparing with "00".
            RetStatus = Err.ToString.Trim
        End Try
        Return RetStatus
    End Function
    ''' <summary>
    ''' Returns Nothing for a blank JournalId. Otherwise it returns a TakstInfo, left at its
    ''' defaults when DSIT001 has no row for the journal.
    ''' </summary>
    Public Function HentTakstinfo(server As Iseries.Server) As TakstInfo
        ' A JournalId that is Nothing throws on Trim instead of returning Nothing.
        If JournalId.Trim = "" Then Return Nothing
        Dim sql As String = SystemSettings.Sql_Dagv_Lib
        Dim ts As New TakstInfo
        Using sc As New iDB2Command()
            sc.Connection = server.Connection
            ' JournalId goes into the SQL as an unquoted number, so it must hold digits only.
            ' TDNRFS and TON2FS are selected but never read.
            sc.CommandText = "select TDNRFS,TON2FS,TTANFS,TTABFS from " & sql & ".DSIT001 where TDNRFS=" & JournalId
            Dim read As iDB2DataReader = sc.ExecuteReader

            ' Only the first matching row is used; any further rows for the same journal number
            ' are ignored.
            If read.Read = True Then
                ' Both values are kept as trimmed text, the same form LagreTakstinfo checks with
                ' IsNumeric before it writes them.
                ts.Takstnr = read("TTANFS").ToString.Trim
                ts.Takstbelop = read("TTABFS").ToString.Trim
            End If
            read.Close()
            read = Nothing
        End Using

        Return ts
    End Function
    ''' <summary>
    ''' Delegates to the instance method, so the same blank-JournalId rule applies. oj must not be
    ''' Nothing.
    ''' </summary>
    Public Shared Function HentTakstinfo(oj As OrderJournal, server As Iseries.Server) As TakstInfo
        Return oj.HentTakstinfo(server)
    End Function
    ''' <summary>
    ''' The same DSIT001 fields for the journal of an order number.
    ''' </summary>
    Public Shared Function HentTakstinfo(ordrenr As String, server As Iseries.Server) As TakstInfo
        Dim ts As New TakstInfo
        Using sc As New iDB2Command()
            sc.Connection = server.Connection
            sc.CommandText = "select TDNRFS,TON2FS,TTANFS,TTABFS from " & SystemSettings.Sql_Dagv_Lib & ".DSIT001 where TON2FS=?"
            ' Here the order number is bound as a parameter rather than spliced into the SQL.
            ' Unlike the instance method, a blank value still runs the query, and with no matching
            ' row the defaults come back.
            sc.Parameters.Add(New iDB2Parameter("ordrenr", ordrenr))
            Dim read As iDB2DataReader = sc.ExecuteReader
            If read.Read = True Then
                ts.Takstnr = read("TTANFS").ToString.Trim
                ts.Takstbelop = read("TTABFS").ToString.Trim
            End If
            read.Close()
        End Using
        Return ts
    End Function
    Public Shared Function OppdaterVarlingTid(ordrenr As String, server As Iseries.Server) As String
        Dim res As String = ""

        Return res
    End Function
    Public Property Projectnr() As String
        Get
            Return m_projectnr
        End Get
        Set(ByVal value As String)
            ' Setting Projectnr also rewrites UserCode. The project number is padded with spaces
            ' to at least 4 characters. UserCode is padded or cut to exactly 11 characters, and
            ' the project number is inserted at position 11. Example: UserCode "AB" and Projectnr
            ' "7" give Projectnr "7" plus three spaces, and UserCode "AB" plus nine spaces
            ' followed by that project number, 15 characters in all. A project number longer than
            ' 4 characters is inserted whole. Assigning Nothing throws, because Length is read on
            ' it.
            m_projectnr = value
            While m_projectnr.Length < 4
                m_projectnr = m_projectnr & " "
            End While
            While m_userCode.Length < 11
                m_userCode = m_userCode & " "
            End While
            ' The cut to 11 characters runs before the insert, so setting Projectnr again replaces
            ' the earlier project number instead of stacking a second one. Setting UserCode
            ' afterwards drops the project number altogether.
            If m_userCode.Length > 11 Then

                m_userCode = m_userCode.Remove(11, m_userCode.Length - 11)
            End If
            m_userCode = m_userCode.Insert(11, m_projectnr)
        End Set
    End Property
    ''' <summary>
    ''' Indicate whether the Order has an indate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NoInDate() As Boolean
        Get
            ' True means Save and SaveWithAction send "01/01/0001" and "00:00" instead of InDate
            ' and InTime.
            Return m_noInDate
        End Get
        Set(ByVal value As Boolean)
            m_noInDate = value
        End Set
    End Property
    ''' <summary>
    ''' Indicate whether the Order has an Outdate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NoOutDate() As Boolean
        Get
            ' True means "01/01/0001" and "00:00" go out instead of OutDate and OutTime. The loads
            ' set this to True, never back to False.
            Return m_noOutDate
        End Get
        Set(ByVal value As Boolean)
            m_noOutDate = value
        End Set
    End Property
    ''' <summary>
    ''' Written back from selgernr, trimmed, after Save, SaveWithAction and both loads.
    ''' </summary>
    Public Property SalesRepNr() As String
        Get
            Return m_salesrepnr
        End Get
        Set(ByVal value As String)
            m_salesrepnr = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return m_status
        End Get
        Set(ByVal value As String)
            m_status = value
            ' Single-letter codes are stored as their Norwegian text, so the getter returns
            ' "Fakturert" after "F" is set. Spaces around the code are ignored when matching. Any
            ' other value is stored as given, and assigning Nothing throws because ToString is
            ' called on it.
            Select Case value.ToString.Trim
                Case "F"
                    m_status = "Fakturert"
                Case "O"
                    m_status = "Ordre dannet"
                Case "S"
                    m_status = "Sluttmeldt"
                Case "U"
                    m_status = "Utmeldt"
                Case Else
                    m_status = value
            End Select

        End Set
    End Property
    Public Property CreatedDate() As String
        Get
            Return m_createdDate
        End Get
        Set(ByVal value As String)
            m_createdDate = value
        End Set
    End Property
#End Region
#Region "Methods Shared"
    ''' <summary>
    ''' Changes an order's start date and time through dtp288r and returns the trimmed return code.
    ''' Both texts are passed unchanged.
    ''' </summary>
    Public Shared Function EndreInntidspunktOrdre(ordrenr As String, startdato As String, startklokken As String, server As Iseries.Server) As String

        Dim retur As String = ""
        Using c As New iDB2Command
            c.CommandText = "call ixneRa.dtp288r(?,?,?,?)"
            c.Connection = server.Connection
            Dim p_ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            p_ordrenr.Direction = ParameterDirection.InputOutput
            p_ordrenr.Value = ordrenr
            Dim p_startdato As New iDB2Parameter("startdato", iDB2DbType.iDB2Char)
            p_startdato.Direction = ParameterDirection.InputOutput
            p_startdato.Value = startdato
            Dim p_startklokke As New iDB2Parameter("startklokke", iDB2DbType.iDB2Char)
            p_startklokke.Direction = ParameterDirection.InputOutput
            p_startklokke.Value = startklokken
            Dim p_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            p_returkode.Direction = ParameterDirection.InputOutput
            ' The return code goes in as "21" and comes back with the procedure's result. The
            ' method only returns it trimmed; deciding what counts as success is left to the
            ' caller.
            p_returkode.Value = "21"
            c.Parameters.Add(p_ordrenr)
            c.Parameters.Add(p_startdato)
            c.Parameters.Add(p_startklokke)
            c.Parameters.Add(p_returkode)
            c.ExecuteNonQuery()
            retur = p_returkode.Value.ToString.Trim
        End Using
        Return retur
    End Function
    ''' <summary>
    ''' Lists mechanics returned by dtp029R for the order, keeping only rows whose first column is
    ''' blank; each Mechanic is built from columns 3 and 1.
    ''' </summary>
    Public Overloads Shared Function GetStampedInMecList(ByVal orderid As String, server As Iseries.Server) As List(Of Mechanic)
        Dim mecs As New List(Of Mechanic)
        ' The With block is used only to supply .Connection; server is not otherwise touched.
        With server
            Using c As New iDB2Command
                Dim r As iDB2DataReader
                c.CommandText = "call ixneRa.dtp029R(?)"
                c.Connection = .Connection
                ' This parameter is built with property setters instead of the constructor used
                ' elsewhere. Both forms give an InputOutput Char parameter named ordrenr.
                Dim ordrenr As New iDB2Parameter
                With ordrenr
                    .Direction = ParameterDirection.InputOutput
                    .ParameterName = "ordrenr"
                    .iDB2DbType = iDB2DbType.iDB2Char
                    .Value = orderid
                End With
                c.Parameters.Add(ordrenr)
                ' The procedure returns a result set, so ExecuteReader is used instead of
                ' ExecuteNonQuery.
                r = c.ExecuteReader

                Dim m As Mechanic
                While r.Read
                    ' Rows with anything in the first column are skipped. An empty result set
                    ' gives an empty list, never Nothing.
                    If r.Item(0).ToString.Trim = "" Then
                        m = New Mechanic(r.Item(3), r.Item(1))
                        mecs.Add(m)
                    End If

                End While
                ' The reader is closed before End Using disposes the command.
                r.Close()
                r = Nothing

            End Using
        End With

        Return mecs
    End Function
#End Region
#Region "Methods"
    ''' <summary>
    ''' Same query as GetStampedInMecList; the orderid argument is used, not this object's OrderId.
    ''' </summary>
    Public Function StampedInMec(ByVal orderid As String, server As Iseries.Server) As List(Of Mechanic)
        ' The body is the same as the shared GetStampedInMecList, so a change to the filter or to
        ' the columns used has to be made in all three copies.
        Dim mecs As New List(Of Mechanic)
        With server
            Using c As New iDB2Command
                Dim r As iDB2DataReader
                c.CommandText = "call ixneRa.dtp029R(?)"
                c.Connection = .Connection
                Dim ordrenr As New iDB2Parameter
                With ordrenr
                    .Direction = ParameterDirection.InputOutput
                    .ParameterName = "ordrenr"
                    .iDB2DbType = iDB2DbType.iDB2Char
                    .Value = orderid
                End With
                c.Parameters.Add(ordrenr)
                r = c.ExecuteReader

                Dim m As Mechanic
                While r.Read
                    If r.Item(0).ToString.Trim = "" Then
                        m = New Mechanic(r.Item(3), r.Item(1))
                        mecs.Add(m)
                    End If

                End While
                r.Close()
                r = Nothing

            End Using
        End With

        Return mecs
    End Function
    ''' <summary>
    ''' Same query for this object's OrderId.
    ''' </summary>
    Public Function StampedInMec(ByVal server As Iseries.Server) As List(Of Mechanic)
        ' The only difference from the other overload is that this object's OrderId fills the
        ' parameter. An empty OrderId still makes the call.
        Dim mecs As New List(Of Mechanic)
        With server
            Using c As New iDB2Command
                Dim r As iDB2DataReader
                c.CommandText = "call ixneRa.dtp029R(?)"
                c.Connection = .Connection
                Dim ordrenr As New iDB2Parameter
                With ordrenr
                    .Direction = ParameterDirection.InputOutput
                    .ParameterName = "ordrenr"
                    .iDB2DbType = iDB2DbType.iDB2Char
                    .Value = OrderId
                End With
                c.Parameters.Add(ordrenr)
                r = c.ExecuteReader

                Dim m As Mechanic
                While r.Read
                    If r.Item(0).ToString.Trim = "" Then
                        m = New Mechanic(r.Item(3), r.Item(1))
                        mecs.Add(m)
                    End If

                End While
                r.Close()
                r = Nothing

            End Using
        End With

        Return mecs
    End Function
    ''' <summary>
    ''' Convert DateTime to string
    ''' </summary>
    ''' <param name="d">DateTime</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function ConvertDate(ByVal d As Date) As String
        ' Day and month are zero-padded to two digits, e.g. day 5 and month 3 give "05/03/"
        ' followed by the year. The year is not padded, so year 1 gives "01/01/1".
        Dim md As String = d.Day
        If md.Length = 1 Then
            md = "0" & md
        End If
        Dim mm As String = d.Month
        If mm.Length = 1 Then
            mm = "0" & mm
        End If
        Dim my As String = d.Year

        Return md & "/" & mm & "/" & my
    End Function
    ''' <summary>
    ''' Convert DateTime to time string format
    ''' </summary>
    ''' <param name="d">DateTime</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function ConvertTime(ByVal d As Date) As String

        Dim t1, t2, tid As String
        ' Hour uses the 0 to 23 clock, both parts are zero-padded and seconds are dropped: 9:05
        ' gives "09:05", 14:30:59 gives "14:30".
        t1 = d.Hour
        If t1.Length = 1 Then
            t1 = "0" & t1
        End If
        t2 = d.Minute
        If t2.Length = 1 Then
            t2 = "0" & t2
        End If
        tid = t1 & ":" & t2
        Return tid
    End Function
    ''' <summary>
    ''' Parses "d/m/y" text split on "/"; one-digit parts are accepted, so "1/01/0001" gives year 1,
    ''' month 1, day 1 at midnight. Any failure returns year 1, month 1, day 1 at 01:01:01: a
    ''' missing part, a non-numeric part, or an impossible date such as day 31 of month 2. That
    ''' sentinel is not equal to Date.MinValue.
    ''' </summary>
    Private Function ConvertStringDate(ByVal d As String) As Date

        Dim Result As Date
        Try


            ' The "/" argument becomes a Char separator. Parts beyond the third are ignored, so
            ' "5/3/10/9" still gives day 5, month 3, year 10. Fewer than three parts make the
            ' array index throw, which yields the sentinel.
            Dim strarr() As String = d.Split("/")
            ' Day comes first, then month, then year, matching the dd/MM/yyyy text that
            ' ConvertDate produces. So "05/03/0010" reads back as day 5, month 3, year 10.
            Dim dag As Integer = CType(strarr(0).Trim, Integer)
            Dim mnd As Integer = CType(strarr(1).Trim, Integer)
            Dim ar As Integer = CType(strarr(2).Trim, Integer)
            Result = New Date(ar, mnd, dag)
        Catch ex As Exception
            Result = New Date(1, 1, 1, 1, 1, 1)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Converts with VB's CDate rules, which follow the current culture. Failure returns the same
    ''' 01:01:01 sentinel as ConvertStringDate.
    ''' </summary>
    Private Function ConvertStringTime(ByVal d As String) As Date
        Dim Result As Date
        Try
            ' A text holding only a time, such as "08:30", converts to that time on year 1, month
            ' 1, day 1, and that is the date part InTime and OutTime then carry. An empty text
            ' cannot be converted and yields the sentinel, whose 01:01 ConvertTime would later
            ' send out as "01:01".
            Result = CType(d, Date)
        Catch ex As Exception
            Result = New Date(1, 1, 1, 1, 1, 1)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Moves an order in the schedule with handling "04". The entry is marked as booked right after
    ''' the call, before the return code is checked, and it stays marked even when the result is
    ''' False. Any exception, including one from that marking, gives False.
    ''' </summary>
    Public Function ConnectOrderToSchedule(ByVal orderId As String, scheduleOrder As Order, server As Iseries.Server) As Boolean
        Try
            Using comm As New iDB2Command()
                comm.Connection = server.Connection
                comm.CommandText = "call IxneRa.dtp201cl(?,?,?,?,?,?,?)"
                Dim mekid, dagboknr, dato, tidspunkt, minutter, handling, returkode As iDB2Parameter
                mekid = New iDB2Parameter("mekid", iDB2DbType.iDB2Char)
                mekid.Direction = ParameterDirection.InputOutput
                ' scheduleOrder and its Mechanic must be set. A Nothing here raises inside the
                ' Try, so the method returns False without calling the server.
                mekid.Value = scheduleOrder.Mechanic.Id.ToString

                dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagboknr.Direction = ParameterDirection.InputOutput
                ' The orderId argument, not JournalId, fills the dagboknr position, and the same
                ' argument is the one marked as booked after the call.
                dagboknr.Value = orderId

                dato = New iDB2Parameter("dato", iDB2DbType.iDB2Char)
                dato.Direction = ParameterDirection.InputOutput
                dato.Value = scheduleOrder.OrderDate

                tidspunkt = New iDB2Parameter("tidspunkt", iDB2DbType.iDB2Char)
                tidspunkt.Direction = ParameterDirection.InputOutput
                tidspunkt.Value = scheduleOrder.Start

                minutter = New iDB2Parameter("minutter", iDB2DbType.iDB2Char)
                minutter.Direction = ParameterDirection.InputOutput
                ' MinuteRange is sent as its ToString text. OrderDate and Start are passed as
                ' values and left to the provider to convert for the Char parameters.
                minutter.Value = scheduleOrder.MinuteRange.ToString

                handling = New iDB2Parameter("handling", iDB2DbType.iDB2Char)
                handling.Direction = ParameterDirection.InputOutput
                handling.Value = "04"

                returkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                ' Sent as "00" and compared with "00" afterwards, so a call that leaves this
                ' parameter untouched counts as success.
                returkode.Value = "00"

                'handling = 04: endring
                With comm.Parameters
                    .Add(mekid)
                    .Add(dagboknr)
                    .Add(dato)
                    .Add(tidspunkt)
                    .Add(minutter)
                    .Add(handling)
                    .Add(returkode)
                End With
                comm.ExecuteNonQuery()
                Call VenteOrdre.SettStatusBooket(orderId, server)
                Dim ReturStatus As String = returkode.Value.ToString.Trim
                If ReturStatus = "00" Then
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Left-pads with zeros to seven characters: 123 gives "0000123". Seven or more characters come
    ''' back unchanged. A negative number keeps its sign inside the zeros, e.g. -5 gives "00000-5".
    ''' </summary>
    Private Function Format7Digit(ByVal digit As Integer) As String
        Dim digitstring As String = digit.ToString

        Select Case digitstring.Length
            Case 6
                digitstring = "0" & digitstring
            Case 5
                digitstring = "00" & digitstring
            Case 4
                digitstring = "000" & digitstring
            Case 3
                digitstring = "0000" & digitstring
            Case 2
                digitstring = "00000" & digitstring
            Case 1
                digitstring = "000000" & digitstring
            Case 0
                digitstring = "0000000" & digitstring
        End Select
        Return digitstring
    End Function
    ''' <summary>
    ''' Creates or updates the journal entry through dtp210cl. With no JournalId a new entry is made
    ''' and its number is written back, followed by the job list and, when TempOrder is set, a
    ''' schedule booking. offerPar goes into the tilbud parameter of the main call and of every job
    ''' line. Errors from the main call are shown in a message box and not thrown.
    ''' </summary>
    Public Function Save(ByVal server As Iseries.Server, Optional ByVal offerPar As String = "") As Boolean
        ' Also marks whether the journal already existed. It is set True before the call only when
        ' JournalId is non-empty, and it is read again by the error handler and by the block that
        ' writes the job list.
        Dim ReturnValue As Boolean = False

        Try
            Using comm As New iDB2Command
                comm.Connection = server.Connection

                ' i5_wg_version is compared as text, character by character, so the result is only
                ' ordered correctly while both sides keep the same five-digit zero-padded form.
                ' "01930" and later use 32 markers; earlier versions use 31. This test, the one
                ' that fills utskriftkode and the one that adds it must always agree, or the
                ' marker count and the parameter count differ.
                If SystemSettings.i5_wg_version >= "01930" Then
                    comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Else
                    comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                End If
                ' paraUtskriftkode is declared for both call forms, but it is filled and added to
                ' the collection only for the 32-marker form.
                Dim paraDagboknr, paraKundenr, paraRegnr, paraInndato, paraUtdato, paraInnKl, paraUtKl, paraVarsel, paraBil, _
                paraKunderef, paraServiceRaadgiver, paraOrderNr, paraAntattAntYtimer, _
                paraMaksbelop, paraBrKundeNr, paraBetKundeNr, paraServAvtKode, paraServiceAvtaleDato, paraBeregnetKM, paraFakturaType, _
                paraFakturaLayout, paraSalgsKanal, paraMomskode, paraArbeidsType, paraAvdeling, paraBrukerKode, paraSelgerNr, _
                paraRetur, paraUtskriftkode As iDB2Parameter
                ' These two are added right after onskerleiebil rather than next to the other
                ' alert and payment values, because the positional order of dtp210cl puts them
                ' there.
                Dim varselKode, betalingskode As iDB2Parameter
                ' Every parameter is InputOutput because the procedure writes its results into the
                ' same objects. The values this method reads after the call all come from these
                ' parameters.
                paraDagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                paraDagboknr.Direction = ParameterDirection.InputOutput

                varselKode = New iDB2Parameter("varselmailsms", iDB2DbType.iDB2Char)
                varselKode.Direction = ParameterDirection.InputOutput

                betalingskode = New iDB2Parameter("onsketbetalmaate", iDB2DbType.iDB2Char)
                betalingskode.Direction = ParameterDirection.InputOutput

                paraKundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                paraKundenr.Direction = ParameterDirection.InputOutput

                paraRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                paraRegnr.Direction = ParameterDirection.InputOutput



                paraInndato = New iDB2Parameter("inndato", iDB2DbType.iDB2Char)
                paraInndato.Direction = ParameterDirection.InputOutput

                paraUtdato = New iDB2Parameter("hentesdato", iDB2DbType.iDB2Char)
                paraUtdato.Direction = ParameterDirection.InputOutput

                paraInnKl = New iDB2Parameter("innklokken", iDB2DbType.iDB2Char)
                paraInnKl.Direction = ParameterDirection.InputOutput

                paraUtKl = New iDB2Parameter("hentesklokken", iDB2DbType.iDB2Char)
                paraUtKl.Direction = ParameterDirection.InputOutput

                paraVarsel = New iDB2Parameter("varselomtime", iDB2DbType.iDB2Char)
                paraVarsel.Direction = ParameterDirection.InputOutput

                paraBil = New iDB2Parameter("onskerleiebil", iDB2DbType.iDB2Char)
                paraBil.Direction = ParameterDirection.InputOutput

                paraKunderef = New iDB2Parameter("kunderef", iDB2DbType.iDB2Char)
                paraKunderef.Direction = ParameterDirection.InputOutput

                paraServiceRaadgiver = New iDB2Parameter("serviceraadgiver", iDB2DbType.iDB2Char)
                paraServiceRaadgiver.Direction = ParameterDirection.InputOutput

                paraOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paraOrderNr.Direction = ParameterDirection.InputOutput

                paraAntattAntYtimer = New iDB2Parameter("antattantalltimer", iDB2DbType.iDB2Char)
                paraAntattAntYtimer.Direction = ParameterDirection.InputOutput

                paraMaksbelop = New iDB2Parameter("maksbelop", iDB2DbType.iDB2Char)
                paraMaksbelop.Direction = ParameterDirection.InputOutput

                paraBrKundeNr = New iDB2Parameter("brkundenr", iDB2DbType.iDB2Char)
                paraBrKundeNr.Direction = ParameterDirection.InputOutput

                paraBetKundeNr = New iDB2Parameter("betkundenr", iDB2DbType.iDB2Char)
                paraBetKundeNr.Direction = ParameterDirection.InputOutput

                paraServAvtKode = New iDB2Parameter("servavtkode", iDB2DbType.iDB2Char)
                paraServAvtKode.Direction = ParameterDirection.InputOutput

                paraServiceAvtaleDato = New iDB2Parameter("servavtdato", iDB2DbType.iDB2Char)
                paraServiceAvtaleDato.Direction = ParameterDirection.InputOutput

                paraBeregnetKM = New iDB2Parameter("beregnetkm", iDB2DbType.iDB2Char)
                paraBeregnetKM.Direction = ParameterDirection.InputOutput

                paraFakturaType = New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                paraFakturaType.Direction = ParameterDirection.InputOutput

                paraFakturaLayout = New iDB2Parameter("fakturalayout", iDB2DbType.iDB2Char)
                paraFakturaLayout.Direction = ParameterDirection.InputOutput

                paraSalgsKanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paraSalgsKanal.Direction = ParameterDirection.InputOutput

                paraMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                paraMomskode.Direction = ParameterDirection.InputOutput

                paraArbeidsType = New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char)
                paraArbeidsType.Direction = ParameterDirection.InputOutput

                paraAvdeling = New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                paraAvdeling.Direction = ParameterDirection.InputOutput

                paraBrukerKode = New iDB2Parameter("brukerkode", iDB2DbType.iDB2Char)
                paraBrukerKode.Direction = ParameterDirection.InputOutput


                paraSelgerNr = New iDB2Parameter("selgernr", iDB2DbType.iDB2Char)
                paraSelgerNr.Direction = ParameterDirection.InputOutput

                paraRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paraRetur.Direction = ParameterDirection.InputOutput

                Dim paraTilbud As iDB2Parameter
                paraTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paraTilbud.Direction = ParameterDirection.InputOutput

                paraUtskriftkode = New iDB2Parameter("utskriftkode", iDB2DbType.iDB2Char)
                paraUtskriftkode.Direction = ParameterDirection.InputOutput

                paraDagboknr.Value = JournalId
                ' Customer must be set before saving; its ID is read without a check.
                paraKundenr.Value = Formats.StringFormats.FormatCustomerId(Me.Customer.ID, 6)
                ' A missing car or registration number is sent as a single space here;
                ' SaveWithAction sends "" in the same case.
                If Not Car Is Nothing Then
                    If Not Car.RegNr Is Nothing Then
                        paraRegnr.Value = Car.RegNr
                    Else
                        paraRegnr.Value = " "
                    End If
                Else
                    paraRegnr.Value = " "
                End If
                ' With NoInDate set, "01/01/0001" and "00:00" go out instead of InDate and InTime;
                ' NoOutDate works the same way for OutDate and OutTime. Otherwise dates go as
                ' dd/MM/yyyy and times as HH:mm.
                If NoInDate = True Then
                    paraInndato.Value = "01/01/0001"
                Else
                    ' InDate contributes only its date and InTime only its time, so the moment is
                    ' given by the two together. For example, day 5 of month 3 with InTime at 9:05
                    ' goes out as "05/03/" plus the year, and "09:05".
                    paraInndato.Value = ConvertDate(InDate)
                End If
                If NoOutDate = True Then
                    paraUtdato.Value = "01/01/0001"
                Else
                    paraUtdato.Value = ConvertDate(OutDate)
                End If
                If NoInDate = True Then
                    paraInnKl.Value = "00:00"
                Else
                    paraInnKl.Value = ConvertTime(InTime)
                End If
                If NoOutDate = True Then
                    paraUtKl.Value = "00:00"
                Else
                    paraUtKl.Value = ConvertTime(OutTime)
                End If
                Select Case AlertAppointment
                    Case AlertAppointmentType.NoAlert
                        paraVarsel.Value = ""
                    Case AlertAppointmentType.Reminder
                        paraVarsel.Value = "P"
                    Case AlertAppointmentType.ReminderAndConfirmation
                        paraVarsel.Value = "X"
                    Case Else
                        paraVarsel.Value = ""
                End Select
                ' The two flags map to one code. Rental car and customer waiting give "3", rental
                ' car only "1", waiting only "2", neither "". The loads read these back and also
                ' read "X" as rental car only, so a stored "X" becomes "1" after a load and a
                ' save.
                If NeedsRentalCar = True And KundeVenter = True Then
                    paraBil.Value = "3"
                End If
                If NeedsRentalCar = True And KundeVenter = False Then
                    paraBil.Value = "1"
                End If
                If NeedsRentalCar = False And KundeVenter = True Then
                    paraBil.Value = "2"
                End If
                If NeedsRentalCar = False And KundeVenter = False Then
                    paraBil.Value = ""
                End If
                ' There is no Case Else here, so an AlertType value outside the three members
                ' leaves varselKode without a value.
                Select Case AlertType
                    Case CustAlertType.Email
                        varselKode.Value = "E"
                    Case CustAlertType.None
                        varselKode.Value = ""
                    Case CustAlertType.SMS
                        varselKode.Value = "S"
                End Select
                ' Letters are chosen by enum name, not numeric value: Internt "I", Kontant "K",
                ' Kort "C", Kreditt "A", None or anything else "".
                Select Case ChosenPaymentType
                    Case PaymentType.Internt
                        betalingskode.Value = "I"
                    Case PaymentType.Kontant
                        betalingskode.Value = "K"
                    Case PaymentType.Kort
                        betalingskode.Value = "C"
                    Case PaymentType.Kreditt
                        betalingskode.Value = "A"
                    Case PaymentType.None
                        betalingskode.Value = ""
                    Case Else
                        betalingskode.Value = ""
                End Select
                paraKunderef.Value = CustRef
                paraServiceRaadgiver.Value = ServiceConsultant
                ' Save sends the OrderId it holds, while SaveWithAction sends this position blank
                ' and takes OrderId from what comes back.
                paraOrderNr.Value = OrderId
                paraAntattAntYtimer.Value = ExpectedJobHours
                paraMaksbelop.Value = MaxPayment
                ' User and payer customer numbers go out padded to six digits, e.g. "42" becomes
                ' "000042".
                paraBrKundeNr.Value = ConvertTo6Digits(CustIdUser.Trim)
                paraBetKundeNr.Value = ConvertTo6Digits(CustIdPayer.Trim)
                paraServAvtKode.Value = ServiceAgreementCode
                ' An empty service agreement date goes out as "1/01/0001", with a one-digit day,
                ' unlike the "01/01/0001" used for in and out dates.
                If ServiceAgreementDate = "" Then
                    paraServiceAvtaleDato.Value = "1/01/0001"
                Else
                    paraServiceAvtaleDato.Value = ServiceAgreementDate
                End If
                ' This changes the CalcKm property itself to a single space, not just the
                ' parameter. A CalcKm that is Nothing counts as "" in this VB string comparison
                ' and gets the same treatment.
                If CalcKm = "" Then
                    CalcKm = " "
                    paraBeregnetKM.Value = CalcKm
                Else
                    paraBeregnetKM.Value = CalcKm
                End If
                ' Unlike CalcKm just above, only the parameter gets the single space; the
                ' InvoiceType property keeps the empty string. SalesChannel below works the same
                ' way.
                If InvoiceType = "" Then
                    paraFakturaType.Value = " "
                Else
                    paraFakturaType.Value = InvoiceType
                End If
                paraFakturaLayout.Value = InvoiceLayout
                If SalesChannel = "" Then
                    paraSalgsKanal.Value = " "
                Else
                    paraSalgsKanal.Value = SalesChannel
                End If
                ' TaxCode, JobType and Department go out exactly as they are held, empty or not,
                ' with no blank substitution.
                paraMomskode.Value = TaxCode
                paraArbeidsType.Value = JobType
                paraAvdeling.Value = Me.Department
                ' Sent trimmed, which removes the trailing spaces of the padded project number
                ' that Projectnr appends. SaveWithAction sends UserCode as stored.
                paraBrukerKode.Value = UserCode.Trim
                paraSelgerNr.Value = SalesRepNr
                paraTilbud.Value = offerPar

                If SystemSettings.i5_wg_version >= "01930" Then
                    paraUtskriftkode.Value = Me.Utskriftkode
                End If
                ' The return code is sent as input: "22" when there is no journal number yet, "21"
                ' when there is one. ReturnValue stays False only in the first case, and that is
                ' what makes the job list and TempOrder get written further down.
                If JournalId.ToString = "" Then
                    paraRetur.Value = "22"
                Else
                    paraRetur.Value = "21"
                    ReturnValue = True
                End If


                ' The ? markers are bound in the order the parameters are added, not by name, so
                ' this list must follow the procedure's parameter order exactly. When utskriftkode
                ' is present it goes just before returkode.
                With comm.Parameters
                    .Add(paraDagboknr)
                    .Add(paraKundenr)
                    .Add(paraRegnr)
                    .Add(paraInndato)
                    .Add(paraUtdato)
                    .Add(paraInnKl)
                    .Add(paraUtKl)
                    .Add(paraVarsel)
                    .Add(paraBil)
                    .Add(varselKode)
                    .Add(betalingskode)
                    .Add(paraKunderef)
                    .Add(paraServiceRaadgiver)
                    .Add(paraOrderNr)
                    .Add(paraAntattAntYtimer)
                    .Add(paraMaksbelop)
                    .Add(paraBrKundeNr)
                    .Add(paraBetKundeNr)
                    .Add(paraServAvtKode)
                    .Add(paraServiceAvtaleDato)
                    .Add(paraBeregnetKM)
                    .Add(paraFakturaType)
                    .Add(paraFakturaLayout)
                    .Add(paraSalgsKanal)
                    .Add(paraMomskode)
                    .Add(paraArbeidsType)
                    .Add(paraAvdeling)
                    .Add(paraBrukerKode)
                    .Add(paraSelgerNr)
                    .Add(paraTilbud)

                    If SystemSettings.i5_wg_version >= "01930" Then
                        .Add(paraUtskriftkode)
                    End If
                    .Add(paraRetur)

                End With
                ' An exception from here on, including one from the customer loads below, jumps to
                ' the handler. By then JournalId may already hold the returned number.
                comm.ExecuteNonQuery()
                ' The journal number is read back first. For a new entry this parameter is the
                ' only source of the number, and every step after this one relies on it.
                JournalId = paraDagboknr.Value.ToString.Trim
                ' Customer is replaced only when a customer number comes back. That number must be
                ' numeric, or the conversion to Integer throws.
                If Not paraKundenr.Value.ToString.Trim = "" Then
                    ' This is an implicit String-to-Integer conversion, so "000123" becomes 123,
                    ' while a non-numeric value throws into the handler.
                    Dim cid As Integer = paraKundenr.Value.ToString.Trim
                    Customer = New Customer.Customer
                    Customer.Load(cid, server)
                End If
                Me.CustIdUser = ConvertTo6Digits(paraBrKundeNr.Value.ToString.Trim)
                ' CustomerUser is the main Customer when both numbers are equal as numbers, e.g.
                ' "000123" and 123; otherwise the user customer is loaded on its own.
                If CType(CustIdUser, Long) <> CType(Customer.ID, Long) Then
                    ' Worked case: brkundenr comes back blank, ConvertTo6Digits turns it into
                    ' "000000", and that is 0 as a Long. With a main customer numbered 123 the
                    ' outer test is true, and the zero test here makes CustomerUser the main
                    ' Customer instance.
                    If CustIdUser.ToString.Trim = "" Or CType(CustIdUser, Long) = 0 Then
                        CustomerUser = Customer
                    Else
                        CustomerUser = New Customer.Customer
                        CustomerUser.Load(CustIdUser, server)
                    End If

                Else
                    CustomerUser = Customer
                End If
                Me.CustIdPayer = ConvertTo6Digits(paraBetKundeNr.Value.ToString.Trim)
                ' Same rule for the payer customer.
                If CType(CustIdPayer, Long) <> CType(Customer.ID, Long) Then
                    If CustIdPayer.ToString.Trim = "" Or CType(CustIdPayer, Long) = 0 Then
                        CustomerPayer = Customer
                    Else
                        CustomerPayer = New Customer.Customer
                        CustomerPayer.Load(CustIdPayer, server)
                    End If

                Else
                    CustomerPayer = Customer
                End If
                Try
                    ' Parsing as Long strips leading zeros, e.g. "000450" becomes "450". Blank or
                    ' non-numeric text makes the conversion throw and is kept as trimmed text
                    ' instead, so a blank comes back as "".
                    Me.CalcKm = CType(paraBeregnetKM.Value.ToString.Trim, Long).ToString
                Catch ex As Exception
                    CalcKm = paraBeregnetKM.Value.ToString.Trim
                End Try
                SalesRepNr = paraSelgerNr.Value.ToString.Trim
                ' Tilbud takes whatever the procedure wrote into the tilbud parameter, which can
                ' differ from offerPar.
                Tilbud = paraTilbud.Value.ToString.Trim
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' A failure while creating a new entry does not return here. Control falls through to
            ' the JournalId check, and if the number had already been read back before the error,
            ' the job lines and booking are still written and Save returns True.
            If ReturnValue = True Then
                Return False
            End If
        End Try

        ' An empty JournalId here means no entry was created or known. This includes the case
        ' where the call above raised while JournalId was still empty. Apart from an error while
        ' updating an existing journal, this is the only path that returns False.
        If JournalId.ToString.Trim = "" Then
            Return False
        End If

        ' Runs only when Save started without a journal number. The job lines and the schedule
        ' booking use the number the procedure just wrote back into JournalId. For an existing
        ' journal nothing in this block runs, so job-list changes then need SaveJobList or
        ' SaveWithAction.
        If ReturnValue = False Then
            ' This parameter is named dagboknr and carries the journal number, whatever the
            ' variable is called.
            Dim action As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            action.Direction = ParameterDirection.InputOutput
            Dim sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            sekvens.Direction = ParameterDirection.InputOutput
            Dim tekstkode As New iDB2Parameter("tekstkode", iDB2DbType.iDB2Char)
            tekstkode.Direction = ParameterDirection.InputOutput
            Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
            tekst.Direction = ParameterDirection.InputOutput
            Dim tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            tilbud.Direction = ParameterDirection.InputOutput
            Dim retur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            Using comm As New iDB2Command()
                ' Six markers, bound in order: journal number, sequence, text code, text, tilbud
                ' and return code.
                comm.CommandText = "call ixneRa.dtp211cl(?,?,?,?,?,?)"
                comm.Connection = server.Connection
                Dim i As Integer = 1
                ' An empty JobList makes no calls and is not treated as an error.
                For Each a As JobbListItem In JobList
                    ' A failed line is reported and ends the loop. Lines already sent stay written
                    ' and later lines are not sent. i only advances after a successful call, so
                    ' numbering has no gaps.
                    Try
                        With comm.Parameters
                            ' The same six parameter objects are cleared and added again on each
                            ' pass, so every call binds the same positions.
                            .Clear()
                            .Add(action)
                            .Add(sekvens)
                            .Add(tekstkode)
                            .Add(tekst)
                            .Add(tilbud)
                            .Add(retur)
                        End With
                        ' Sequence numbers start at 1 on every save and are padded to four digits:
                        ' 1 gives "0001", 12 gives "0012". From 10000 on, the number goes out as
                        ' is, five digits or more.
                        Dim strNr As String = i.ToString
                        Select Case strNr.Length
                            Case 1
                                strNr = "000" & strNr
                            Case 2
                                strNr = "00" & strNr
                            Case 3
                                strNr = "0" & strNr
                            Case 4
                                strNr = strNr
                        End Select
                        ' All values are set again on every pass because the parameters are
                        ' InputOutput and still hold whatever the procedure wrote on the previous
                        ' call. returkode in particular is reset to "21" each time.
                        action.Value = JournalId
                        ' The sequence travels as a four-character text when below 10000, as
                        ' traced above.
                        sekvens.Value = strNr
                        tekstkode.Value = a.ItemCode.Trim
                        tekst.Value = a.ItemText.Trim
                        tilbud.Value = offerPar
                        retur.Value = "21"
                        ' The return code dtp211cl writes back is not checked; only an exception
                        ' counts as a failed line.
                        comm.ExecuteNonQuery()
                        i += 1
                    Catch ex As Exception
                        MsgBox("En feil oppstod ved lagring av arbeidsbeskrivelse. En eller flere arbeidsbeskrivelser ble ikke lagret riktig." & vbNewLine & _
                               "Dagbokoppføring må oppdateres på nytt." & ex.ToString, MsgBoxStyle.Critical, "Feil under lagring")
                        Exit For
                    End Try
                Next
            End Using
            ' The booking uses handling "00", while ConnectOrderToSchedule uses "04". The return
            ' code of this call is not read, and the entry is marked as booked whatever the call
            ' returned.
            If Not TempOrder Is Nothing Then
                ' This booking and the PKK refresh below sit outside the method's error handler.
                ' An exception here, including one caused by a missing TempOrder.Mechanic, reaches
                ' the caller instead of becoming False.
                Using comm As New iDB2Command()
                    comm.Connection = server.Connection
                    comm.CommandText = "call IxneRa.dtp201cl(?,?,?,?,?,?,?)"

                    Dim mekid, dagboknr, dato, tidspunkt, minutter, handling, returkode As iDB2Parameter
                    mekid = New iDB2Parameter("mekid", iDB2DbType.iDB2Char)
                    mekid.Direction = ParameterDirection.InputOutput
                    mekid.Value = TempOrder.Mechanic.Id.ToString

                    dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                    dagboknr.Direction = ParameterDirection.InputOutput
                    ' JournalId here is the number the main call has just written back.
                    dagboknr.Value = JournalId

                    dato = New iDB2Parameter("dato", iDB2DbType.iDB2Char)
                    dato.Direction = ParameterDirection.InputOutput
                    dato.Value = TempOrder.OrderDate

                    tidspunkt = New iDB2Parameter("tidspunkt", iDB2DbType.iDB2Char)
                    tidspunkt.Direction = ParameterDirection.InputOutput
                    tidspunkt.Value = TempOrder.Start

                    minutter = New iDB2Parameter("minutter", iDB2DbType.iDB2Char)
                    minutter.Direction = ParameterDirection.InputOutput
                    minutter.Value = TempOrder.MinuteRange.ToString

                    handling = New iDB2Parameter("handling", iDB2DbType.iDB2Char)
                    handling.Direction = ParameterDirection.InputOutput
                    handling.Value = "00"

                    returkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    returkode.Direction = ParameterDirection.InputOutput
                    returkode.Value = "00"
                    With comm.Parameters
                        .Add(mekid)
                        .Add(dagboknr)
                        .Add(dato)
                        .Add(tidspunkt)
                        .Add(minutter)
                        .Add(handling)
                        .Add(returkode)
                    End With
                    comm.ExecuteNonQuery()
                    ' Marked with JournalId, whereas ConnectOrderToSchedule marks the orderId
                    ' argument it was given.
                    Call VenteOrdre.SettStatusBooket(JournalId, server)
                End Using
            End If

        End If
        ' PKK status is refreshed after every save when the car has a non-blank registration
        ' number.
        If Not Me.Car Is Nothing AndAlso Not Me.Car.RegNr Is Nothing Then
            If Not Me.Car.RegNr.Trim = "" Then
                HentPkkStatus(server)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Writes the job list for the current JournalId, one dtp211cl call per item, numbered from 1.
    ''' There is no per-item handler, so a failing item throws after the earlier items were written.
    ''' Returns True whenever no exception occurs; the return code is not read.
    ''' </summary>
    Public Function SaveJobList(ByVal server As Iseries.Server, Optional ByVal offerPar As String = "") As Boolean
        Dim retur As Boolean = False
        Dim action As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
        action.Direction = ParameterDirection.InputOutput
        Dim sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
        sekvens.Direction = ParameterDirection.InputOutput
        Dim tekstkode As New iDB2Parameter("tekstkode", iDB2DbType.iDB2Char)
        tekstkode.Direction = ParameterDirection.InputOutput
        Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
        tekst.Direction = ParameterDirection.InputOutput
        Dim tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
        tilbud.Direction = ParameterDirection.InputOutput
        Dim ReturKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
        ReturKode.Direction = ParameterDirection.InputOutput
        Using comm As New iDB2Command()
            comm.CommandText = "call ixneRa.dtp211cl(?,?,?,?,?,?)"
            comm.Connection = server.Connection
            Dim i As Integer = 1
            ' JournalId must already be set. An empty one is sent as it is, and an empty JobList
            ' makes no calls yet still returns True.
            For Each a As JobbListItem In JobList
                With comm.Parameters
                    .Clear()
                    .Add(action)
                    .Add(sekvens)
                    .Add(tekstkode)
                    .Add(tekst)
                    .Add(tilbud)
                    .Add(ReturKode)
                End With
                Dim strNr As String = i.ToString
                Select Case strNr.Length
                    Case 1
                        strNr = "000" & strNr
                    Case 2
                        strNr = "00" & strNr
                    Case 3
                        strNr = "0" & strNr
                    Case 4
                        strNr = strNr
                End Select
                ' JournalId is sent as text here. GetMechanics, Delete and DeleteTilbud instead
                ' convert it to a plain number first.
                action.Value = JournalId
                sekvens.Value = strNr
                tekstkode.Value = a.ItemCode.Trim
                ' The en dash becomes a plain hyphen before sending. The loops in Save and in
                ' SaveWithAction's non-"23" path send the text unchanged.
                tekst.Value = a.ItemText.Trim.Replace("–", "-")
                tilbud.Value = offerPar
                ReturKode.Value = "21"

                comm.ExecuteNonQuery()
                i += 1
            Next
        End Using
        retur = True
        Return retur


    End Function
    ''' <summary>
    ''' Saves the journal with a caller-chosen action code placed in the return-code parameter. It
    ''' differs from Save in several ways. ordrenr always goes in blank and OrderId is taken from
    ''' what comes back. A missing regnr goes as "" rather than " ". UserCode is sent untrimmed, and
    ''' utskriftkode is typed VarChar. True means no exception reached the outer handler; the return
    ''' code written back is not read, and a failed job line only ends the job-list loop.
    ''' </summary>
    Public Function SaveWithAction(ByVal server As Iseries.Server, ByVal actionParameter As String, Optional ByVal offerPar As String = "", Optional ByVal savejoblist As Boolean = True) As Boolean
        ' One handler covers the whole method. Any exception not caught per job line is shown in a
        ' message box and gives False.
        Try
            ' For action "23" the job lines are written before the main call, under the JournalId
            ' the object already holds. For any other action they are written after it, under the
            ' JournalId the call returned. savejoblist False skips both.
            If savejoblist = True And actionParameter = "23" Then
                Dim action As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                action.Direction = ParameterDirection.InputOutput
                Dim sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
                sekvens.Direction = ParameterDirection.InputOutput
                Dim tekstkode As New iDB2Parameter("tekstkode", iDB2DbType.iDB2Char)
                tekstkode.Direction = ParameterDirection.InputOutput
                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                Dim tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                tilbud.Direction = ParameterDirection.InputOutput
                Dim ReturKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                ReturKode.Direction = ParameterDirection.InputOutput
                ' For action "23" the lines go out under the JournalId this object holds before
                ' the call; a blank JournalId is sent blank.
                Using comm As New iDB2Command()
                    comm.CommandText = "call ixneRa.dtp211cl(?,?,?,?,?,?)"
                    comm.Connection = server.Connection
                    Dim i As Integer = 1
                    For Each a As JobbListItem In JobList
                        Try
                            With comm.Parameters
                                .Clear()
                                .Add(action)
                                .Add(sekvens)
                                .Add(tekstkode)
                                .Add(tekst)
                                .Add(tilbud)
                                .Add(ReturKode)
                            End With
                            Dim strNr As String = i.ToString
                            Select Case strNr.Length
                                Case 1
                                    strNr = "000" & strNr
                                Case 2
                                    strNr = "00" & strNr
                                Case 3
                                    strNr = "0" & strNr
                                Case 4
                                    strNr = strNr
                            End Select
                            action.Value = JournalId
                            sekvens.Value = strNr
                            tekstkode.Value = a.ItemCode.Trim
                            ' Same dash replacement as SaveJobList.
                            tekst.Value = a.ItemText.Trim.Replace("–", "-")
                            tilbud.Value = offerPar
                            ReturKode.Value = "21"

                            comm.ExecuteNonQuery()
                            i += 1
                        Catch ex As Exception
                            MsgBox("En feil oppstod ved lagring av arbeidsbeskrivelse. En eller flere arbeidsbeskrivelser ble ikke lagret riktig." & vbNewLine & _
                                   "Dagbokoppføring må oppdateres på nytt." & ex.ToString, MsgBoxStyle.Critical, "Feil under lagring")
                            Exit For
                        End Try
                    Next
                End Using
            End If

            ' The main call uses the same positional layout and version test as Save; only the
            ' values differ.
            Using comm As New iDB2Command
                comm.Connection = server.Connection
                If SystemSettings.i5_wg_version >= "01930" Then
                    comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Else
                    comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                End If

                Dim paraDagboknr, paraKundenr, paraRegnr, paraInndato, paraUtdato, paraInnKl, paraUtKl, paraVarsel, paraBil, _
                paraKunderef, paraServiceRaadgiver, paraOrderNr, paraAntattAntYtimer, _
                paraMaksbelop, paraBrKundeNr, paraBetKundeNr, paraServAvtKode, paraServiceAvtaleDato, paraBeregnetKM, paraFakturaType, _
                paraFakturaLayout, paraSalgsKanal, paraMomskode, paraArbeidsType, paraAvdeling, paraBrukerKode, paraSelgerNr, paraRetur, paraUtskriftkode As iDB2Parameter
                Dim varselKode, betalingskode As iDB2Parameter

                paraDagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                paraDagboknr.Direction = ParameterDirection.InputOutput

                varselKode = New iDB2Parameter("varselmailsms", iDB2DbType.iDB2Char)
                varselKode.Direction = ParameterDirection.InputOutput

                betalingskode = New iDB2Parameter("onsketbetalmaate", iDB2DbType.iDB2Char)
                betalingskode.Direction = ParameterDirection.InputOutput

                paraKundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                paraKundenr.Direction = ParameterDirection.InputOutput

                paraRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                paraRegnr.Direction = ParameterDirection.InputOutput

                paraInndato = New iDB2Parameter("inndato", iDB2DbType.iDB2Char)
                paraInndato.Direction = ParameterDirection.InputOutput

                paraUtdato = New iDB2Parameter("hentesdato", iDB2DbType.iDB2Char)
                paraUtdato.Direction = ParameterDirection.InputOutput

                paraInnKl = New iDB2Parameter("innklokken", iDB2DbType.iDB2Char)
                paraInnKl.Direction = ParameterDirection.InputOutput

                paraUtKl = New iDB2Parameter("hentesklokken", iDB2DbType.iDB2Char)
                paraUtKl.Direction = ParameterDirection.InputOutput

                paraVarsel = New iDB2Parameter("varselomtime", iDB2DbType.iDB2Char)
                paraVarsel.Direction = ParameterDirection.InputOutput

                paraBil = New iDB2Parameter("onskerleiebil", iDB2DbType.iDB2Char)
                paraBil.Direction = ParameterDirection.InputOutput

                paraKunderef = New iDB2Parameter("kunderef", iDB2DbType.iDB2Char)
                paraKunderef.Direction = ParameterDirection.InputOutput

                paraServiceRaadgiver = New iDB2Parameter("serviceraadgiver", iDB2DbType.iDB2Char)
                paraServiceRaadgiver.Direction = ParameterDirection.InputOutput

                paraOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paraOrderNr.Direction = ParameterDirection.InputOutput

                paraAntattAntYtimer = New iDB2Parameter("antattantalltimer", iDB2DbType.iDB2Char)
                paraAntattAntYtimer.Direction = ParameterDirection.InputOutput

                paraMaksbelop = New iDB2Parameter("maksbelop", iDB2DbType.iDB2Char)
                paraMaksbelop.Direction = ParameterDirection.InputOutput

                paraBrKundeNr = New iDB2Parameter("brkundenr", iDB2DbType.iDB2Char)
                paraBrKundeNr.Direction = ParameterDirection.InputOutput

                paraBetKundeNr = New iDB2Parameter("betkundenr", iDB2DbType.iDB2Char)
                paraBetKundeNr.Direction = ParameterDirection.InputOutput

                paraServAvtKode = New iDB2Parameter("servavtkode", iDB2DbType.iDB2Char)
                paraServAvtKode.Direction = ParameterDirection.InputOutput

                paraServiceAvtaleDato = New iDB2Parameter("servavtdato", iDB2DbType.iDB2Char)
                paraServiceAvtaleDato.Direction = ParameterDirection.InputOutput

                paraBeregnetKM = New iDB2Parameter("beregnetkm", iDB2DbType.iDB2Char)
                paraBeregnetKM.Direction = ParameterDirection.InputOutput

                paraFakturaType = New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                paraFakturaType.Direction = ParameterDirection.InputOutput

                paraFakturaLayout = New iDB2Parameter("fakturalayout", iDB2DbType.iDB2Char)
                paraFakturaLayout.Direction = ParameterDirection.InputOutput

                paraSalgsKanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paraSalgsKanal.Direction = ParameterDirection.InputOutput

                paraMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                paraMomskode.Direction = ParameterDirection.InputOutput

                paraArbeidsType = New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char)
                paraArbeidsType.Direction = ParameterDirection.InputOutput

                paraAvdeling = New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                paraAvdeling.Direction = ParameterDirection.InputOutput

                paraBrukerKode = New iDB2Parameter("brukerkode", iDB2DbType.iDB2Char)
                paraBrukerKode.Direction = ParameterDirection.InputOutput


                paraSelgerNr = New iDB2Parameter("selgernr", iDB2DbType.iDB2Char)
                paraSelgerNr.Direction = ParameterDirection.InputOutput

                Dim paraTilbud As iDB2Parameter
                paraTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paraTilbud.Direction = ParameterDirection.InputOutput

                paraUtskriftkode = New iDB2Parameter("utskriftkode", iDB2DbType.iDB2VarChar)
                paraUtskriftkode.Direction = ParameterDirection.InputOutput

                paraRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paraRetur.Direction = ParameterDirection.InputOutput


                paraDagboknr.Value = JournalId

                paraKundenr.Value = Formats.StringFormats.FormatCustomerId(Customer.ID, 6)
                If Not Car Is Nothing Then
                    If Not Car.RegNr Is Nothing Then
                        paraRegnr.Value = Car.RegNr
                    Else
                        paraRegnr.Value = ""
                    End If
                Else
                    paraRegnr.Value = ""
                End If

                If NoInDate = True Then
                    paraInndato.Value = "01/01/0001"
                Else
                    paraInndato.Value = ConvertDate(InDate)
                End If
                If NoOutDate = True Then
                    paraUtdato.Value = "01/01/0001"
                Else
                    paraUtdato.Value = ConvertDate(OutDate)
                End If
                If NoInDate = True Then
                    paraInnKl.Value = "00:00"
                Else
                    paraInnKl.Value = ConvertTime(InTime)
                End If
                If NoOutDate = True Then
                    paraUtKl.Value = "00:00"
                Else
                    paraUtKl.Value = ConvertTime(OutTime)
                End If
                Select Case AlertAppointment
                    Case AlertAppointmentType.NoAlert
                        paraVarsel.Value = ""
                    Case AlertAppointmentType.Reminder
                        paraVarsel.Value = "P"
                    Case AlertAppointmentType.ReminderAndConfirmation
                        paraVarsel.Value = "X"
                    Case Else
                        paraVarsel.Value = ""
                End Select
                If NeedsRentalCar = True And KundeVenter = True Then
                    paraBil.Value = "3"
                End If
                If NeedsRentalCar = True And KundeVenter = False Then
                    paraBil.Value = "1"
                End If
                If NeedsRentalCar = False And KundeVenter = True Then
                    paraBil.Value = "2"
                End If
                If NeedsRentalCar = False And KundeVenter = False Then
                    paraBil.Value = ""
                End If
                Select Case AlertType
                    Case CustAlertType.Email
                        varselKode.Value = "E"
                    Case CustAlertType.None
                        varselKode.Value = ""
                    Case CustAlertType.SMS
                        varselKode.Value = "S"
                End Select
                Select Case ChosenPaymentType
                    Case PaymentType.Internt
                        betalingskode.Value = "I"
                    Case PaymentType.Kontant
                        betalingskode.Value = "K"
                    Case PaymentType.Kort
                        betalingskode.Value = "C"
                    Case PaymentType.Kreditt
                        betalingskode.Value = "A"
                    Case PaymentType.None
                        betalingskode.Value = ""
                    Case Else
                        betalingskode.Value = ""
                End Select
                paraKunderef.Value = CustRef
                paraServiceRaadgiver.Value = ServiceConsultant
                paraOrderNr.Value = ""
                paraAntattAntYtimer.Value = ExpectedJobHours
                paraMaksbelop.Value = MaxPayment
                paraBrKundeNr.Value = ConvertTo6Digits(CustIdUser.Trim)
                paraBetKundeNr.Value = ConvertTo6Digits(CustIdPayer.Trim)
                paraServAvtKode.Value = ServiceAgreementCode
                If ServiceAgreementDate = "" Then
                    paraServiceAvtaleDato.Value = "1/01/0001"
                Else
                    paraServiceAvtaleDato.Value = ServiceAgreementDate
                End If
                If CalcKm = "" Then
                    CalcKm = " "
                    paraBeregnetKM.Value = CalcKm
                Else
                    paraBeregnetKM.Value = CalcKm
                End If
                If InvoiceType = "" Then
                    paraFakturaType.Value = " "
                Else
                    paraFakturaType.Value = InvoiceType
                End If
                paraFakturaLayout.Value = InvoiceLayout
                If SalesChannel = "" Then
                    paraSalgsKanal.Value = " "
                Else
                    paraSalgsKanal.Value = SalesChannel
                End If
                paraMomskode.Value = TaxCode
                paraArbeidsType.Value = JobType
                paraAvdeling.Value = Me.Department
                ' With UserCode "AB" and Projectnr "7", this sends all 15 characters including the
                ' three trailing spaces, whereas Save sends 12.
                paraBrukerKode.Value = UserCode
                paraSelgerNr.Value = SalesRepNr
                paraTilbud.Value = offerPar


                If SystemSettings.i5_wg_version >= "01930" Then
                    paraUtskriftkode.Value = Me.Utskriftkode
                End If

                ' actionParameter travels in the return-code position; TransferToOrder passes
                ' "23".
                paraRetur.Value = actionParameter
                With comm.Parameters
                    .Add(paraDagboknr)
                    .Add(paraKundenr)
                    .Add(paraRegnr)
                    .Add(paraInndato)
                    .Add(paraUtdato)
                    .Add(paraInnKl)
                    .Add(paraUtKl)
                    .Add(paraVarsel)
                    .Add(paraBil)
                    .Add(varselKode)
                    .Add(betalingskode)
                    .Add(paraKunderef)
                    .Add(paraServiceRaadgiver)
                    .Add(paraOrderNr)
                    .Add(paraAntattAntYtimer)
                    .Add(paraMaksbelop)
                    .Add(paraBrKundeNr)
                    .Add(paraBetKundeNr)
                    .Add(paraServAvtKode)
                    .Add(paraServiceAvtaleDato)
                    .Add(paraBeregnetKM)
                    .Add(paraFakturaType)
                    .Add(paraFakturaLayout)
                    .Add(paraSalgsKanal)
                    .Add(paraMomskode)
                    .Add(paraArbeidsType)
                    .Add(paraAvdeling)
                    .Add(paraBrukerKode)
                    .Add(paraSelgerNr)
                    .Add(paraTilbud)

                    If SystemSettings.i5_wg_version >= "01930" Then
                        .Add(paraUtskriftkode)
                    End If
                    .Add(paraRetur)

                End With
                comm.ExecuteNonQuery()
                ' OrderId is overwritten on every call, with "" when the procedure returns a blank
                ' order number.
                OrderId = paraOrderNr.Value.ToString.Trim
                ' JournalId is overwritten as well. A blank return leaves the object without a
                ' journal number, and the job lines that follow then go out with an empty one.
                JournalId = paraDagboknr.Value.ToString.Trim
                If Not paraKundenr.Value.ToString.Trim = "" Then
                    Dim cid As Integer = paraKundenr.Value.ToString.Trim
                    Customer = New Customer.Customer
                    Customer.Load(cid, server)

                End If
                Me.CustIdUser = ConvertTo6Digits(paraBrKundeNr.Value.ToString.Trim)
                ' The same customer matching as in Save. Customer must not be Nothing here, or
                ' reading Customer.ID throws into the outer handler and the method returns False.
                If CType(CustIdUser, Long) <> CType(Customer.ID, Long) Then
                    If CustIdUser.ToString.Trim = "" Or CustIdUser.ToString.Trim = "0" Then
                        CustomerUser = Customer
                    Else
                        CustomerUser = New Customer.Customer
                        CustomerUser.Load(CustIdUser, server)
                    End If
                Else
                    CustomerUser = Customer
                End If
                Me.CustIdPayer = ConvertTo6Digits(paraBetKundeNr.Value.ToString.Trim)
                If CType(CustIdPayer, Long) <> CType(Customer.ID, Long) Then
                    If CustIdPayer.ToString.Trim = "" Or CustIdPayer.ToString.Trim = "0" Then
                        CustomerPayer = Customer
                    Else
                        CustomerPayer = New Customer.Customer
                        CustomerPayer.Load(CustIdPayer, server)
                    End If
                Else
                    CustomerPayer = Customer
                End If
                Try
                    Me.CalcKm = CType(paraBeregnetKM.Value.ToString.Trim, Long).ToString
                Catch ex As Exception
                    CalcKm = paraBeregnetKM.Value.ToString.Trim
                End Try
                SalesRepNr = paraSelgerNr.Value.ToString.Trim
                Tilbud = paraTilbud.Value.ToString.Trim
            End Using
            If savejoblist = True And Not actionParameter = "23" Then
                Dim action As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                action.Direction = ParameterDirection.InputOutput
                Dim sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
                sekvens.Direction = ParameterDirection.InputOutput
                Dim tekstkode As New iDB2Parameter("tekstkode", iDB2DbType.iDB2Char)
                tekstkode.Direction = ParameterDirection.InputOutput
                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                Dim tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                tilbud.Direction = ParameterDirection.InputOutput
                Dim ReturKode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                ReturKode.Direction = ParameterDirection.InputOutput
                Using comm As New iDB2Command()
                    comm.CommandText = "call ixneRa.dtp211cl(?,?,?,?,?,?)"
                    comm.Connection = server.Connection
                    Dim i As Integer = 1
                    For Each a As JobbListItem In JobList
                        Try
                            With comm.Parameters
                                .Clear()
                                .Add(action)
                                .Add(sekvens)
                                .Add(tekstkode)
                                .Add(tekst)
                                .Add(tilbud)
                                .Add(ReturKode)
                            End With
                            Dim strNr As String = i.ToString
                            Select Case strNr.Length
                                Case 1
                                    strNr = "000" & strNr
                                Case 2
                                    strNr = "00" & strNr
                                Case 3
                                    strNr = "0" & strNr
                                Case 4
                                    strNr = strNr
                            End Select
                            action.Value = JournalId
                            sekvens.Value = strNr
                            tekstkode.Value = a.ItemCode.Trim
                            tekst.Value = a.ItemText.Trim
                            tilbud.Value = offerPar
                            ReturKode.Value = "21"

                            comm.ExecuteNonQuery()
                            i += 1
                        Catch ex As Exception
                            MsgBox("En feil oppstod ved lagring av arbeidsbeskrivelse. En eller flere arbeidsbeskrivelser ble ikke lagret riktig." & vbNewLine & _
                                   "Dagbokoppføring må oppdateres på nytt." & ex.ToString, MsgBoxStyle.Critical, "Feil under lagring")
                            Exit For
                        End Try
                    Next
                End Using
            End If

            If Not Me.Car Is Nothing Then
                If Not Me.Car.RegNr.Trim = "" Then
                    HentPkkStatus(server)
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Reads the status code for this journal from dtp267r, sending return code "01".
    ''' SetCarDelivered writes "81" and UnSetCarDelivered writes "80" through the same procedure
    ''' with "02". The return code is not checked here.
    ''' </summary>
    Public Function GetCarDeliveredStatus(ByVal server As Iseries.Server) As String
        Dim res As String = ""
        Using comm As New iDB2Command
            Dim dagboknr, statuskode, retur As iDB2Parameter
            With comm
                .CommandText = "call ixneRa.dtp267r(?,?,?)"
                .Connection = server.Connection
                dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagboknr.Direction = ParameterDirection.InputOutput
                dagboknr.Value = JournalId
                statuskode = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
                statuskode.Direction = ParameterDirection.InputOutput
                ' Sent blank and read after the call; the procedure puts the current status code
                ' here.
                statuskode.Value = ""
                retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "01"
                .Parameters.Add(dagboknr)
                .Parameters.Add(statuskode)
                .Parameters.Add(retur)
                .ExecuteNonQuery()
                res = statuskode.Value.ToString.Trim
            End With
        End Using
        Return res
    End Function
    ''' <summary>
    ''' Writes status "81" for this journal with action "02". Nothing is read back, so a failure
    ''' reported in the return code goes unseen.
    ''' </summary>
    Public Sub SetCarDelivered(ByVal server As Iseries.Server)
        Using comm As New iDB2Command
            Dim dagboknr, statuskode, retur As iDB2Parameter
            With comm
                .CommandText = "call ixneRa.dtp267r(?,?,?)"
                .Connection = server.Connection
                dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagboknr.Direction = ParameterDirection.InputOutput
                dagboknr.Value = JournalId
                statuskode = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
                statuskode.Direction = ParameterDirection.InputOutput
                statuskode.Value = "81"
                retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "02"
                .Parameters.Add(dagboknr)
                .Parameters.Add(statuskode)
                .Parameters.Add(retur)
                .ExecuteNonQuery()
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Declared without a return type, so under VB's rules it returns Object holding the trimmed
    ''' parking code. A blank dagboknr means this entry's JournalId.
    ''' </summary>
    Public Function GetCarParked(ByVal server As Iseries.Server, Optional ByVal dagboknr As String = "")
        ' Declared as String, but it is returned through a function typed Object, so callers
        ' receive a String boxed in an Object.
        Dim res As String = ""
        Dim jno As String = ""
        ' A dagboknr of Nothing also equals "" in this VB comparison, so it too selects JournalId.
        If dagboknr = "" Then
            jno = JournalId
        Else
            jno = dagboknr
        End If
        Using comm As New iDB2Command
            Dim dagbok, kode, retur As iDB2Parameter
            With comm
                .CommandText = "call ixneRa.dtp325r(?,?,?)"
                .Connection = server.Connection
                dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagbok.Direction = ParameterDirection.InputOutput
                dagbok.Value = jno
                kode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = ""
                retur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                ' Action "01" reads the code into kode. SetCarParked sends "02" together with the
                ' code to store.
                retur.Value = "01"
                .Parameters.Add(dagbok)
                .Parameters.Add(kode)
                .Parameters.Add(retur)
                .ExecuteNonQuery()
                res = kode.Value.ToString.Trim
            End With
        End Using
        Return res
    End Function
    ''' <summary>
    ''' Writes code as the parking code for dagboknr, or for JournalId when dagboknr is blank; the
    ''' return code is not read.
    ''' </summary>
    Public Sub SetCarParked(ByVal code As String, ByVal server As Iseries.Server, Optional ByVal dagboknr As String = "")
        ' The same choice of journal number as GetCarParked, so Nothing or "" both mean JournalId.
        Dim jno As String = ""
        If dagboknr = "" Then
            jno = JournalId
        Else
            jno = dagboknr
        End If

        Using comm As New iDB2Command
            Dim dagbok, kode, retur As iDB2Parameter
            With comm
                .CommandText = "call ixneRa.dtp325r(?,?,?)"
                .Connection = server.Connection
                dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagbok.Direction = ParameterDirection.InputOutput
                dagbok.Value = jno
                kode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = code
                retur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "02"
                .Parameters.Add(dagbok)
                .Parameters.Add(kode)
                .Parameters.Add(retur)
                .ExecuteNonQuery()
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Writes status "80" with action "02", the reverse of SetCarDelivered. As there, nothing is
    ''' read back.
    ''' </summary>
    Public Sub UnSetCarDelivered(ByVal server As Iseries.Server)
        Using comm As New iDB2Command
            Dim dagboknr, statuskode, retur As iDB2Parameter
            With comm
                .CommandText = "call ixneRa.dtp267r(?,?,?)"
                .Connection = server.Connection
                dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                dagboknr.Direction = ParameterDirection.InputOutput
                dagboknr.Value = JournalId
                statuskode = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
                statuskode.Direction = ParameterDirection.InputOutput
                statuskode.Value = "80"
                retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "02"


                .Parameters.Add(dagboknr)
                .Parameters.Add(statuskode)
                .Parameters.Add(retur)
                .ExecuteNonQuery()
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Delete from the Dagbok files as a Tilbud, not as an Order
    ''' </summary>
    ''' <param name="dagboknr">String</param>
    ''' <param name="server">Iseries</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteTilbudDagbok(ByVal dagboknr As String, server As Iseries.Server) As Boolean
        ' Same as DeleteTilbud, but for any journal number, which is sent unchanged without
        ' numeric normalisation; it returns True or throws.
        Dim b As Boolean = False
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp241R(?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ret As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            ' Sent exactly as passed, so "000456" and "456" reach the procedure as different
            ' texts.
            dagbok.Value = dagboknr
            ret = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ret.Value = "25"

            comm.Parameters.Add(dagbok)
            comm.Parameters.Add(ret)
            comm.ExecuteNonQuery()
            Dim returnstatus As String = ret.Value.ToString.Trim
            ' Every non-"00" outcome throws, so True is the only value that ever comes back. The
            ' False assignments before each Throw are never returned.
            If returnstatus = "00" Then
                b = True
            ElseIf returnstatus = "51" Then
                b = False
                Throw New Exception("Dagboknr ikke funnet.")
            ElseIf returnstatus = "52" Then
                b = False
                Throw New Exception("Dagboknr er tilknyttet en verkstedordre.")
            Else
                b = False
                Throw New Exception("Ukjent feil.")
            End If
        End Using
        Return b
    End Function
    ''' <summary>
    ''' Delete from the Dagbok files as a Tilbud, not as an Order
    ''' </summary>
    ''' <param name="server">iSeries</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function DeleteTilbud(server As Iseries.Server) As Boolean
        ' Same contract as Delete, with action "25": True on "00", otherwise an exception.
        Dim b As Boolean = False
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp241R(?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ret As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            ' CType to Long drops leading zeros, so "000456" becomes "456". A blank JournalId
            ' throws before the call.
            dagbok.Value = CStr(CType(JournalId, Long))
            ret = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ret.Value = "25"

            comm.Parameters.Add(dagbok)
            comm.Parameters.Add(ret)
            comm.ExecuteNonQuery()
            Dim returnstatus As String = ret.Value.ToString.Trim
            If returnstatus = "00" Then
                b = True
            ElseIf returnstatus = "51" Then
                b = False
                Throw New Exception("Dagboknr ikke funnet.")
            ElseIf returnstatus = "52" Then
                b = False
                Throw New Exception("Dagboknr er tilknyttet en verkstedordre.")
            Else
                b = False
                Throw New Exception("Ukjent feil.")
            End If
        End Using
        Return b
    End Function
    ''' <summary>
    ''' Deletes the journal entry with action "24"; DeleteTilbud uses "25" with the same procedure.
    ''' Returns True on "00" and throws on anything else, so False never reaches the caller. "51"
    ''' and "52" raise the messages below, and any other code raises "Ukjent feil.".
    ''' </summary>
    Public Function Delete(server As Iseries.Server) As Boolean
        Dim b As Boolean = False
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp241R(?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ret As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            ' Leading zeros are dropped before sending, as in DeleteTilbud; a blank or non-numeric
            ' JournalId throws here.
            dagbok.Value = CStr(CType(JournalId, Long))
            ret = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ret.Value = "24"

            comm.Parameters.Add(dagbok)
            comm.Parameters.Add(ret)
            comm.ExecuteNonQuery()
            Dim returnstatus As String = ret.Value.ToString.Trim
            If returnstatus = "00" Then
                b = True
            ElseIf returnstatus = "51" Then
                b = False
                Throw New Exception("Dagboknr ikke funnet.")
            ElseIf returnstatus = "52" Then
                b = False
                Throw New Exception("Dagboknr er tilknyttet en verkstedordre.")
            Else
                b = False
                Throw New Exception("Ukjent feil.")
            End If
        End Using
        Return b
    End Function
    ''' <summary>
    ''' Info about the salgs kanal of the Journal with the parameter id
    ''' </summary>
    ''' <param name="id">String</param>
    ''' <param name="server">Iseries</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Shared Function hentSalgskanal(ByVal id As String, ByVal server As Iseries.Server) As String
        ' Runs the read form of dtp210cl, always with 32 parameters, and keeps only the sales
        ' channel. The return code is not checked.
        Dim retur As String = ""
        Dim retstatus As String = ""

        Using comm As New iDB2Command
            comm.Connection = server.Connection
            comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim paraDagboknr, paraKundenr, paraRegnr, paraInndato, paraUtdato, paraInnKl, paraUtKl, paraVarsel, paraBil, _
                paraKunderef, paraServiceRaadgiver, paraOrderNr, paraAntattAntYtimer, _
                paraMaksbelop, paraBrKundeNr, paraBetKundeNr, paraServAvtKode, paraServiceAvtaleDato, paraBeregnetKM, paraFakturaType, _
                paraFakturaLayout, paraSalgsKanal, paraMomskode, paraArbeidsType, paraAvdeling, paraBrukerKode, paraSelgerNr, _
                paraTilbud, paraUtskriftkode, paraRetur As iDB2Parameter
            Dim varselKode, betalingskode As iDB2Parameter
            paraDagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            paraDagboknr.Direction = ParameterDirection.InputOutput
            ' The journal number is sent unchanged, without numeric normalisation.
            paraDagboknr.Value = id

            paraKundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            paraKundenr.Direction = ParameterDirection.InputOutput
            paraKundenr.Value = ""

            paraRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            paraRegnr.Direction = ParameterDirection.InputOutput
            paraRegnr.Value = ""

            paraInndato = New iDB2Parameter("inndato", iDB2DbType.iDB2Char)
            paraInndato.Direction = ParameterDirection.InputOutput
            paraInndato.Value = ""

            paraUtdato = New iDB2Parameter("hentesdato", iDB2DbType.iDB2Char)
            paraUtdato.Direction = ParameterDirection.InputOutput
            paraUtdato.Value = ""

            paraInnKl = New iDB2Parameter("innklokken", iDB2DbType.iDB2Char)
            paraInnKl.Direction = ParameterDirection.InputOutput
            paraInnKl.Value = ""

            paraUtKl = New iDB2Parameter("hentesklokken", iDB2DbType.iDB2Char)
            paraUtKl.Direction = ParameterDirection.InputOutput
            paraUtKl.Value = ""

            paraVarsel = New iDB2Parameter("varselomtime", iDB2DbType.iDB2Char)
            paraVarsel.Direction = ParameterDirection.InputOutput
            paraVarsel.Value = ""

            paraBil = New iDB2Parameter("onskerleiebil", iDB2DbType.iDB2Char)
            paraBil.Direction = ParameterDirection.InputOutput
            paraBil.Value = ""

            varselKode = New iDB2Parameter("varselmailsms", iDB2DbType.iDB2Char)
            varselKode.Direction = ParameterDirection.InputOutput
            varselKode.Value = ""

            betalingskode = New iDB2Parameter("onsketbetalmaate", iDB2DbType.iDB2Char)
            betalingskode.Direction = ParameterDirection.InputOutput
            betalingskode.Value = ""

            paraKunderef = New iDB2Parameter("kunderef", iDB2DbType.iDB2Char)
            paraKunderef.Direction = ParameterDirection.InputOutput
            paraKunderef.Value = ""

            paraServiceRaadgiver = New iDB2Parameter("serviceraadgiver", iDB2DbType.iDB2Char)
            paraServiceRaadgiver.Direction = ParameterDirection.InputOutput
            paraServiceRaadgiver.Value = ""

            paraOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            paraOrderNr.Direction = ParameterDirection.InputOutput
            paraOrderNr.Value = ""

            paraAntattAntYtimer = New iDB2Parameter("antattantalltimer", iDB2DbType.iDB2Char)
            paraAntattAntYtimer.Direction = ParameterDirection.InputOutput
            paraAntattAntYtimer.Value = ""

            paraMaksbelop = New iDB2Parameter("maksbelop", iDB2DbType.iDB2Char)
            paraMaksbelop.Direction = ParameterDirection.InputOutput
            paraMaksbelop.Value = ""

            paraBrKundeNr = New iDB2Parameter("brkundenr", iDB2DbType.iDB2Char)
            paraBrKundeNr.Direction = ParameterDirection.InputOutput
            paraBrKundeNr.Value = ""

            paraBetKundeNr = New iDB2Parameter("betkundenr", iDB2DbType.iDB2Char)
            paraBetKundeNr.Direction = ParameterDirection.InputOutput
            paraBetKundeNr.Value = ""

            paraServAvtKode = New iDB2Parameter("servavtkode", iDB2DbType.iDB2Char)
            paraServAvtKode.Direction = ParameterDirection.InputOutput
            paraServAvtKode.Value = ""

            paraServiceAvtaleDato = New iDB2Parameter("servavtdato", iDB2DbType.iDB2Char)
            paraServiceAvtaleDato.Direction = ParameterDirection.InputOutput
            paraServiceAvtaleDato.Value = ""

            paraBeregnetKM = New iDB2Parameter("beregnetkm", iDB2DbType.iDB2Char)
            paraBeregnetKM.Direction = ParameterDirection.InputOutput
            paraBeregnetKM.Value = ""

            paraFakturaType = New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
            paraFakturaType.Direction = ParameterDirection.InputOutput
            paraFakturaType.Value = ""

            paraFakturaLayout = New iDB2Parameter("fakturalayout", iDB2DbType.iDB2Char)
            paraFakturaLayout.Direction = ParameterDirection.InputOutput
            paraFakturaLayout.Value = ""

            paraSalgsKanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
            paraSalgsKanal.Direction = ParameterDirection.InputOutput
            paraSalgsKanal.Value = ""

            paraMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
            paraMomskode.Direction = ParameterDirection.InputOutput
            paraMomskode.Value = ""

            paraArbeidsType = New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char)
            paraArbeidsType.Direction = ParameterDirection.InputOutput
            paraArbeidsType.Value = ""

            paraAvdeling = New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
            paraAvdeling.Direction = ParameterDirection.InputOutput
            paraAvdeling.Value = ""

            paraBrukerKode = New iDB2Parameter("brukerkode", iDB2DbType.iDB2Char)
            paraBrukerKode.Direction = ParameterDirection.InputOutput
            paraBrukerKode.Value = ""


            paraSelgerNr = New iDB2Parameter("selgernr", iDB2DbType.iDB2Char)
            paraSelgerNr.Direction = ParameterDirection.InputOutput
            paraSelgerNr.Value = ""


            paraTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            paraTilbud.Direction = ParameterDirection.InputOutput
            paraTilbud.Value = ""


            paraUtskriftkode = New iDB2Parameter("utskriftkode", iDB2DbType.iDB2Char)
            paraUtskriftkode.Direction = ParameterDirection.InputOutput
            paraUtskriftkode.Value = ""

            paraRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            paraRetur.Direction = ParameterDirection.InputOutput
            ' Action "01" is the same read form Load sends, after which the parameters hold the
            ' stored entry's values.
            paraRetur.Value = "01"

            With comm.Parameters
                .Add(paraDagboknr)
                .Add(paraKundenr)
                .Add(paraRegnr)
                .Add(paraInndato)
                .Add(paraUtdato)
                .Add(paraInnKl)
                .Add(paraUtKl)
                .Add(paraVarsel)
                .Add(paraBil)
                .Add(varselKode)
                .Add(betalingskode)
                .Add(paraKunderef)
                .Add(paraServiceRaadgiver)
                .Add(paraOrderNr)
                .Add(paraAntattAntYtimer)
                .Add(paraMaksbelop)
                .Add(paraBrKundeNr)
                .Add(paraBetKundeNr)
                .Add(paraServAvtKode)
                .Add(paraServiceAvtaleDato)
                .Add(paraBeregnetKM)
                .Add(paraFakturaType)
                .Add(paraFakturaLayout)
                .Add(paraSalgsKanal)
                .Add(paraMomskode)
                .Add(paraArbeidsType)
                .Add(paraAvdeling)
                .Add(paraBrukerKode)
                .Add(paraSelgerNr)
                .Add(paraTilbud)

                .Add(paraUtskriftkode)
                .Add(paraRetur)

            End With

            comm.ExecuteNonQuery()
            ' Only the sales channel is kept; every other value written back is discarded.
            retur = paraSalgsKanal.Value.ToString.Trim
            retstatus = paraRetur.Value.ToString.Trim

        End Using

        Return retur

    End Function
    Private Function CustomerObject(properties As String()) As Customer.Customer

    End Function
    Private Function CarObject(propertyies As String()) As Car

    End Function
    ''' <summary>
    ''' Reads the same journal fields as Load, but through dtp2101r, which also returns a result set
    ''' whose first row holds customer and car columns. Those fill Customer and Car directly instead
    ''' of through separate loads. Unlike Load, it does not set CustomerUser or CustomerPayer, does
    ''' not reload the job list or PKK status, and returns True whenever no exception occurs.
    ''' </summary>
    Public Function Load2(id As String, server As Iseries.Server, Optional offerPar As String = "") As Boolean
        Dim success As Boolean = False
        Using comm As New iDB2Command
            comm.Connection = server.Connection
            ' The same 32-marker layout and parameter order as Load's dtp210cl call, so the two
            ' lists must change together.
            comm.CommandText = "call ixneRa.dtp2101r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim paraDagboknr, paraKundenr, paraRegnr, paraInndato, paraUtdato, paraInnKl, paraUtKl, paraVarsel, paraBil, _
                paraKunderef, paraServiceRaadgiver, paraOrderNr, paraAntattAntYtimer, _
                paraMaksbelop, paraBrKundeNr, paraBetKundeNr, paraServAvtKode, paraServiceAvtaleDato, paraBeregnetKM, paraFakturaType, _
                paraFakturaLayout, paraSalgsKanal, paraMomskode, paraArbeidsType, paraAvdeling, paraBrukerKode, paraSelgerNr, paraTilbud, paraUtskriftkode, paraRetur As iDB2Parameter
            Dim varselKode, betalingskode As iDB2Parameter
            paraDagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            paraDagboknr.Direction = ParameterDirection.InputOutput
            paraDagboknr.Value = id

            paraKundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            paraKundenr.Direction = ParameterDirection.InputOutput
            paraKundenr.Value = ""

            paraRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            paraRegnr.Direction = ParameterDirection.InputOutput
            paraRegnr.Value = ""

            paraInndato = New iDB2Parameter("inndato", iDB2DbType.iDB2Char)
            paraInndato.Direction = ParameterDirection.InputOutput
            paraInndato.Value = ""

            paraUtdato = New iDB2Parameter("hentesdato", iDB2DbType.iDB2Char)
            paraUtdato.Direction = ParameterDirection.InputOutput
            paraUtdato.Value = ""

            paraInnKl = New iDB2Parameter("innklokken", iDB2DbType.iDB2Char)
            paraInnKl.Direction = ParameterDirection.InputOutput
            paraInnKl.Value = ""

            paraUtKl = New iDB2Parameter("hentesklokken", iDB2DbType.iDB2Char)
            paraUtKl.Direction = ParameterDirection.InputOutput
            paraUtKl.Value = ""

            paraVarsel = New iDB2Parameter("varselomtime", iDB2DbType.iDB2Char)
            paraVarsel.Direction = ParameterDirection.InputOutput
            paraVarsel.Value = ""

            paraBil = New iDB2Parameter("onskerleiebil", iDB2DbType.iDB2Char)
            paraBil.Direction = ParameterDirection.InputOutput
            paraBil.Value = ""

            varselKode = New iDB2Parameter("varselmailsms", iDB2DbType.iDB2Char)
            varselKode.Direction = ParameterDirection.InputOutput
            varselKode.Value = ""

            betalingskode = New iDB2Parameter("onsketbetalmaate", iDB2DbType.iDB2Char)
            betalingskode.Direction = ParameterDirection.InputOutput
            betalingskode.Value = ""

            paraKunderef = New iDB2Parameter("kunderef", iDB2DbType.iDB2Char)
            paraKunderef.Direction = ParameterDirection.InputOutput
            paraKunderef.Value = ""

            paraServiceRaadgiver = New iDB2Parameter("serviceraadgiver", iDB2DbType.iDB2Char)
            paraServiceRaadgiver.Direction = ParameterDirection.InputOutput
            paraServiceRaadgiver.Value = ""

            paraOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            paraOrderNr.Direction = ParameterDirection.InputOutput
            paraOrderNr.Value = ""

            paraAntattAntYtimer = New iDB2Parameter("antattantalltimer", iDB2DbType.iDB2Char)
            paraAntattAntYtimer.Direction = ParameterDirection.InputOutput
            paraAntattAntYtimer.Value = ""

            paraMaksbelop = New iDB2Parameter("maksbelop", iDB2DbType.iDB2Char)
            paraMaksbelop.Direction = ParameterDirection.InputOutput
            paraMaksbelop.Value = ""

            paraBrKundeNr = New iDB2Parameter("brkundenr", iDB2DbType.iDB2Char)
            paraBrKundeNr.Direction = ParameterDirection.InputOutput
            paraBrKundeNr.Value = ""

            paraBetKundeNr = New iDB2Parameter("betkundenr", iDB2DbType.iDB2Char)
            paraBetKundeNr.Direction = ParameterDirection.InputOutput
            paraBetKundeNr.Value = ""

            paraServAvtKode = New iDB2Parameter("servavtkode", iDB2DbType.iDB2Char)
            paraServAvtKode.Direction = ParameterDirection.InputOutput
            paraServAvtKode.Value = ""

            paraServiceAvtaleDato = New iDB2Parameter("servavtdato", iDB2DbType.iDB2Char)
            paraServiceAvtaleDato.Direction = ParameterDirection.InputOutput
            paraServiceAvtaleDato.Value = ""

            paraBeregnetKM = New iDB2Parameter("beregnetkm", iDB2DbType.iDB2Char)
            paraBeregnetKM.Direction = ParameterDirection.InputOutput
            paraBeregnetKM.Value = ""

            paraFakturaType = New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
            paraFakturaType.Direction = ParameterDirection.InputOutput
            paraFakturaType.Value = ""

            paraFakturaLayout = New iDB2Parameter("fakturalayout", iDB2DbType.iDB2Char)
            paraFakturaLayout.Direction = ParameterDirection.InputOutput
            paraFakturaLayout.Value = ""

            paraSalgsKanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
            paraSalgsKanal.Direction = ParameterDirection.InputOutput
            paraSalgsKanal.Value = ""

            paraMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
            paraMomskode.Direction = ParameterDirection.InputOutput
            paraMomskode.Value = ""

            paraArbeidsType = New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char)
            paraArbeidsType.Direction = ParameterDirection.InputOutput
            paraArbeidsType.Value = ""

            paraAvdeling = New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
            paraAvdeling.Direction = ParameterDirection.InputOutput
            paraAvdeling.Value = ""

            paraBrukerKode = New iDB2Parameter("brukerkode", iDB2DbType.iDB2Char)
            paraBrukerKode.Direction = ParameterDirection.InputOutput
            paraBrukerKode.Value = ""

            paraSelgerNr = New iDB2Parameter("selgernr", iDB2DbType.iDB2Char)
            paraSelgerNr.Direction = ParameterDirection.InputOutput
            paraSelgerNr.Value = ""

            paraTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            paraTilbud.Direction = ParameterDirection.InputOutput
            ' offerPar goes into tilbud as input, and afterwards Tilbud holds whatever came back
            ' there.
            paraTilbud.Value = offerPar

            paraUtskriftkode = New iDB2Parameter("utskriftkode", iDB2DbType.iDB2Char)
            paraUtskriftkode.Direction = ParameterDirection.InputOutput
            paraUtskriftkode.Value = ""

            paraRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            paraRetur.Direction = ParameterDirection.InputOutput
            paraRetur.Value = "01"
            With comm.Parameters
                .Add(paraDagboknr)
                .Add(paraKundenr)
                .Add(paraRegnr)
                .Add(paraInndato)
                .Add(paraUtdato)
                .Add(paraInnKl)
                .Add(paraUtKl)
                .Add(paraVarsel)
                .Add(paraBil)
                .Add(varselKode)
                .Add(betalingskode)
                .Add(paraKunderef)
                .Add(paraServiceRaadgiver)
                .Add(paraOrderNr)
                .Add(paraAntattAntYtimer)
                .Add(paraMaksbelop)
                .Add(paraBrKundeNr)
                .Add(paraBetKundeNr)
                .Add(paraServAvtKode)
                .Add(paraServiceAvtaleDato)
                .Add(paraBeregnetKM)
                .Add(paraFakturaType)
                .Add(paraFakturaLayout)
                .Add(paraSalgsKanal)
                .Add(paraMomskode)
                .Add(paraArbeidsType)
                .Add(paraAvdeling)
                .Add(paraBrukerKode)
                .Add(paraSelgerNr)
                .Add(paraTilbud)
                .Add(paraUtskriftkode)
                .Add(paraRetur)
            End With
            Dim c As Customer.Customer
            Dim ca As Car
            Dim read As iDB2DataReader
            ' ExecuteReader is needed because this procedure returns a result set in addition to
            ' its parameters.
            read = comm.ExecuteReader
            Try
                ' Only the first row is read. With no row, both c and ca stay Nothing.
                If read.Read = True Then
                    c = New Customer.Customer
                    With c
                        ' Every value is trimmed text; the Customer and Car properties receive it
                        ' as it is.
                        .ID = read("KUNDENR").ToString.Trim
                        .SearchTerm = read("SOKEBEGREP").ToString.Trim
                        .Name = read("NAVN").ToString.Trim
                        .Address1 = read("ADRESSE1").ToString.Trim
                        .Address2 = read("ADRESSE2").ToString.Trim
                        .ZipCode = read("POSTNR").ToString.Trim
                        .City = read("POSTSTED").ToString.Trim
                        .Countrycode = read("LAND").ToString.Trim
                        .PhoneHome = read("TELEFONPRIVAT").ToString.Trim
                        .PhoneWork = read("TELEFONARBEID").ToString.Trim
                        .CellPhone = read("TELEFONMOBIL").ToString.Trim
                        .FaxHome = read("FAXPRIV").ToString.Trim
                        .FaxWork = read("FAXARB").ToString.Trim
                        .BankAccount = read("BANKGIRONR").ToString.Trim
                        .PersonNumber = read("PERSONNR").ToString.Trim
                        .Catcode = read("KUNDEKATEGORI").ToString.Trim
                        .SamlefakturaKode = read("SAMLEFAKTURA").ToString.Trim
                        .Enkeltfakturakode = read("ENKELTFAKTURA").ToString.Trim
                    End With

                    ca = New Car
                    With ca
                        .RegNr = read("REGNR").ToString.Trim
                        .Brand = read("MERKE").ToString.Trim
                        .ModelCode = read("MODELLKOD").ToString.Trim
                        .ModelDesc = read("MODELLBET").ToString.Trim
                        .ColorCodeExt = read("FARGEKUTVENDIG").ToString.Trim
                        .ColorCodeInt = read("FARGEKINNVEND").ToString.Trim
                        .Equipment = read("UTSTYRFRAIMP").ToString.Trim
                        .ModelYear = read("ARSMOD").ToString.Trim
                        .Weight = read("VEKT").ToString.Trim
                        ' Dates in the result set are day/month/year text; unparsable ones become the
                        ' 01:01:01 sentinel.
                        .FirstRegDate = ConvertStringDate(read("FORSTEREGD").ToString.Trim)
                        .Km = read("KILOMETERSTAND").ToString.Trim
                        .TechModelCode = read("TEKNISKMMODELLK").ToString.Trim
                        .VIN = read("CHASSISNUMMER").ToString.Trim
                        .InternalNumber = read("INTERNNUMMER").ToString.Trim
                        .CarType = read("BILTYPE").ToString.Trim
                        .CarCode = read("BILKODE").ToString.Trim
                        .ClassCode = read("KLASSIFKODE").ToString.Trim
                        .ServiceAppointementCode = read("SERVICEAVTALE").ToString.Trim
                        .ServiceAppointementDate = ConvertStringDate(read("SERVICADATO").ToString.Trim)
                        .TypeApproval = read("TYPEGODKJENNELSE").ToString.Trim
                        .MotorVolum = read("MOTORVOLUM").ToString.Trim
                        .WheelDimension = read("DEKKDIMENSJON").ToString.Trim
                        .WheelDrive = read("DRIVHJUL").ToString.Trim
                        ' NokkelNr gets the raw column value, neither converted with ToString nor
                        ' trimmed, unlike the other columns here.
                        .NokkelNr = read("NOKKELNUMMER")
                    End With

                End If
            Finally
                ' The reader is closed before the output parameters are read; in ADO.NET, output
                ' values are only available once the reader is closed.
                read.Close()
            End Try
            read = Nothing

            ' These parameter reads come after the reader is closed in the Finally block above.
            Utskriftkode = paraUtskriftkode.Value.ToString.Trim
            Tilbud = paraTilbud.Value.ToString.Trim

            JournalId = paraDagboknr.Value.ToString.Trim
            If Not paraKundenr.Value.ToString.Trim = "" Then
                Dim cid As Integer = paraKundenr.Value.ToString.Trim

                ' With no row in the result set, c is Nothing, so Customer becomes Nothing
                ' whenever a customer number was returned; Car is handled the same way below.
                Customer = c
            End If
            ' With a blank registration number Car keeps its previous value. Otherwise it becomes
            ' the car from the result set, or Nothing when there was no row.
            Dim strReg As String = paraRegnr.Value.ToString.Trim
            If strReg.Trim <> "" Then
                Car = ca
            End If


            ' The written-back value is an Object and is converted to String on its way into
            ' ConvertStringDate.
            InDate = ConvertStringDate(paraInndato.Value)
            InTime = ConvertStringTime(paraInnKl.Value)
            If paraUtdato.Value.ToString.Trim = "1/01/0001" Then
                NoOutDate = True
            End If
            OutDate = ConvertStringDate(paraUtdato.Value)
            OutTime = ConvertStringTime(paraUtKl.Value)
            Dim strVarsel As String = paraVarsel.Value.ToString.Trim
            If strVarsel = "" Then
                AlertAppointment = AlertAppointmentType.NoAlert
            ElseIf strVarsel = "P" Then
                AlertAppointment = AlertAppointmentType.Reminder
            ElseIf strVarsel = "X" Then
                AlertAppointment = AlertAppointmentType.ReminderAndConfirmation
            End If
            Dim strBil As String = paraBil.Value.ToString.Trim
            If strBil = "" Then
                NeedsRentalCar = False
                KundeVenter = False
            ElseIf strBil = "X" Then
                NeedsRentalCar = True
                KundeVenter = False
            ElseIf strBil = "1" Then
                NeedsRentalCar = True
                KundeVenter = False
            ElseIf strBil = "2" Then
                NeedsRentalCar = False
                KundeVenter = True
            ElseIf strBil = "3" Then
                NeedsRentalCar = True
                KundeVenter = True
            End If

            Dim strVarselKode As String = varselKode.Value.ToString.Trim
            If strVarselKode = "E" Then
                AlertType = CustAlertType.Email
            ElseIf strVarselKode = "S" Then
                AlertType = CustAlertType.SMS
            ElseIf strVarselKode = "" Then
                AlertType = CustAlertType.None
            End If
            Dim strBetaling As String = betalingskode.Value.ToString.Trim
            If strBetaling = "I" Then
                ChosenPaymentType = PaymentType.Internt
            ElseIf strBetaling = "K" Then
                ChosenPaymentType = PaymentType.Kontant
            ElseIf strBetaling = "C" Then
                ChosenPaymentType = PaymentType.Kort
            ElseIf strBetaling = "A" Then
                ChosenPaymentType = PaymentType.Kreditt
            ElseIf strBetaling = "" Then
                ChosenPaymentType = PaymentType.None
            End If
            CustRef = paraKunderef.Value.ToString.Trim
            ServiceConsultant = paraServiceRaadgiver.Value.ToString.Trim
            OrderId = paraOrderNr.Value.ToString.Trim
            If IsNumeric(paraAntattAntYtimer.Value) Then
                ExpectedJobHours = CType(paraAntattAntYtimer.Value.ToString.Trim, Integer)
            End If

            MaxPayment = paraMaksbelop.Value.ToString.Trim
            ' Padded to six digits as in Load, but no CustomerUser or CustomerPayer is built from
            ' these numbers.
            CustIdUser = ConvertTo6Digits(paraBrKundeNr.Value.ToString.Trim)
            CustIdPayer = ConvertTo6Digits(paraBetKundeNr.Value.ToString.Trim)
            ServiceAgreementCode = paraServAvtKode.Value.ToString.Trim
            ServiceAgreementDate = paraServiceAvtaleDato.Value.ToString.Trim
            Try
                Me.CalcKm = CType(paraBeregnetKM.Value.ToString.Trim, Long).ToString
            Catch ex As Exception
                CalcKm = paraBeregnetKM.Value.ToString.Trim
            End Try

            InvoiceType = paraFakturaType.Value.ToString.Trim
            InvoiceLayout = paraFakturaLayout.Value.ToString.Trim
            SalesChannel = paraSalgsKanal.Value.ToString.Trim
            TaxCode = paraMomskode.Value.ToString.Trim
            JobType = paraArbeidsType.Value.ToString.Trim
            Department = paraAvdeling.Value.ToString.Trim
            ' UserCode takes the trimmed text that came back, and Projectnr keeps whatever this
            ' object held before, since nothing rebuilds it from UserCode.
            UserCode = paraBrukerKode.Value.ToString.Trim
            SalesRepNr = paraSelgerNr.Value.ToString.Trim

            Dim strReturn As Object = paraRetur.Value.ToString.Trim
            success = True
        End Using
        Return success
    End Function
    ''' <summary>
    ''' Reads one journal entry by number with dtp210cl, sending return code "01". It then loads
    ''' Customer, Car, the user and payer customers, the job list and PKK status with further calls.
    ''' Returns True only when the procedure returns "00". Exceptions are shown in a message box and
    ''' give False.
    ''' </summary>
    Public Function Load(Id As String, server As Iseries.Server, Optional offerPar As String = "") As Boolean
        Dim success As Boolean = False
        Dim returnstatus As String = ""
        Try
            Using comm As New iDB2Command
                comm.Connection = server.Connection
                ' Always the 32-marker form, whatever i5_wg_version says, so this read always
                ' includes utskriftkode.
                comm.CommandText = "call ixneRa.dtp210cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim paraDagboknr, paraKundenr, paraRegnr, paraInndato, paraUtdato, paraInnKl, paraUtKl, paraVarsel, paraBil, _
                    paraKunderef, paraServiceRaadgiver, paraOrderNr, paraAntattAntYtimer, _
                    paraMaksbelop, paraBrKundeNr, paraBetKundeNr, paraServAvtKode, paraServiceAvtaleDato, paraBeregnetKM, paraFakturaType, _
                    paraFakturaLayout, paraSalgsKanal, paraMomskode, paraArbeidsType, paraAvdeling, paraBrukerKode, paraSelgerNr, paraTilbud, paraUtskriftkode, paraRetur As iDB2Parameter
                Dim varselKode, betalingskode As iDB2Parameter
                paraDagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
                paraDagboknr.Direction = ParameterDirection.InputOutput
                paraDagboknr.Value = Id

                paraKundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                paraKundenr.Direction = ParameterDirection.InputOutput
                paraKundenr.Value = ""

                paraRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                paraRegnr.Direction = ParameterDirection.InputOutput
                paraRegnr.Value = ""

                paraInndato = New iDB2Parameter("inndato", iDB2DbType.iDB2Char)
                paraInndato.Direction = ParameterDirection.InputOutput
                paraInndato.Value = ""

                paraUtdato = New iDB2Parameter("hentesdato", iDB2DbType.iDB2Char)
                paraUtdato.Direction = ParameterDirection.InputOutput
                paraUtdato.Value = ""

                paraInnKl = New iDB2Parameter("innklokken", iDB2DbType.iDB2Char)
                paraInnKl.Direction = ParameterDirection.InputOutput
                paraInnKl.Value = ""

                paraUtKl = New iDB2Parameter("hentesklokken", iDB2DbType.iDB2Char)
                paraUtKl.Direction = ParameterDirection.InputOutput
                paraUtKl.Value = ""

                paraVarsel = New iDB2Parameter("varselomtime", iDB2DbType.iDB2Char)
                paraVarsel.Direction = ParameterDirection.InputOutput
                paraVarsel.Value = ""

                paraBil = New iDB2Parameter("onskerleiebil", iDB2DbType.iDB2Char)
                paraBil.Direction = ParameterDirection.InputOutput
                paraBil.Value = ""

                varselKode = New iDB2Parameter("varselmailsms", iDB2DbType.iDB2Char)
                varselKode.Direction = ParameterDirection.InputOutput
                varselKode.Value = ""

                betalingskode = New iDB2Parameter("onsketbetalmaate", iDB2DbType.iDB2Char)
                betalingskode.Direction = ParameterDirection.InputOutput
                betalingskode.Value = ""

                paraKunderef = New iDB2Parameter("kunderef", iDB2DbType.iDB2Char)
                paraKunderef.Direction = ParameterDirection.InputOutput
                paraKunderef.Value = ""

                paraServiceRaadgiver = New iDB2Parameter("serviceraadgiver", iDB2DbType.iDB2Char)
                paraServiceRaadgiver.Direction = ParameterDirection.InputOutput
                paraServiceRaadgiver.Value = ""

                paraOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paraOrderNr.Direction = ParameterDirection.InputOutput
                paraOrderNr.Value = ""

                paraAntattAntYtimer = New iDB2Parameter("antattantalltimer", iDB2DbType.iDB2Char)
                paraAntattAntYtimer.Direction = ParameterDirection.InputOutput
                paraAntattAntYtimer.Value = ""

                paraMaksbelop = New iDB2Parameter("maksbelop", iDB2DbType.iDB2Char)
                paraMaksbelop.Direction = ParameterDirection.InputOutput
                paraMaksbelop.Value = ""

                paraBrKundeNr = New iDB2Parameter("brkundenr", iDB2DbType.iDB2Char)
                paraBrKundeNr.Direction = ParameterDirection.InputOutput
                paraBrKundeNr.Value = ""

                paraBetKundeNr = New iDB2Parameter("betkundenr", iDB2DbType.iDB2Char)
                paraBetKundeNr.Direction = ParameterDirection.InputOutput
                paraBetKundeNr.Value = ""

                paraServAvtKode = New iDB2Parameter("servavtkode", iDB2DbType.iDB2Char)
                paraServAvtKode.Direction = ParameterDirection.InputOutput
                paraServAvtKode.Value = ""

                paraServiceAvtaleDato = New iDB2Parameter("servavtdato", iDB2DbType.iDB2Char)
                paraServiceAvtaleDato.Direction = ParameterDirection.InputOutput
                paraServiceAvtaleDato.Value = ""

                paraBeregnetKM = New iDB2Parameter("beregnetkm", iDB2DbType.iDB2Char)
                paraBeregnetKM.Direction = ParameterDirection.InputOutput
                paraBeregnetKM.Value = ""

                paraFakturaType = New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                paraFakturaType.Direction = ParameterDirection.InputOutput
                paraFakturaType.Value = ""

                paraFakturaLayout = New iDB2Parameter("fakturalayout", iDB2DbType.iDB2Char)
                paraFakturaLayout.Direction = ParameterDirection.InputOutput
                paraFakturaLayout.Value = ""

                paraSalgsKanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paraSalgsKanal.Direction = ParameterDirection.InputOutput
                paraSalgsKanal.Value = ""

                paraMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                paraMomskode.Direction = ParameterDirection.InputOutput
                paraMomskode.Value = ""

                paraArbeidsType = New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char)
                paraArbeidsType.Direction = ParameterDirection.InputOutput
                paraArbeidsType.Value = ""

                paraAvdeling = New iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                paraAvdeling.Direction = ParameterDirection.InputOutput
                paraAvdeling.Value = ""

                paraBrukerKode = New iDB2Parameter("brukerkode", iDB2DbType.iDB2Char)
                paraBrukerKode.Direction = ParameterDirection.InputOutput
                paraBrukerKode.Value = ""

                paraSelgerNr = New iDB2Parameter("selgernr", iDB2DbType.iDB2Char)
                paraSelgerNr.Direction = ParameterDirection.InputOutput
                paraSelgerNr.Value = ""

                paraTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paraTilbud.Direction = ParameterDirection.InputOutput
                paraTilbud.Value = offerPar

                paraUtskriftkode = New iDB2Parameter("utskriftkode", iDB2DbType.iDB2Char)
                paraUtskriftkode.Direction = ParameterDirection.InputOutput
                paraUtskriftkode.Value = ""

                paraRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paraRetur.Direction = ParameterDirection.InputOutput
                ' Action "01" is the read. On return the same parameter holds the result code,
                ' which decides True or False at the end.
                paraRetur.Value = "01"
                With comm.Parameters
                    .Add(paraDagboknr)
                    .Add(paraKundenr)
                    .Add(paraRegnr)
                    .Add(paraInndato)
                    .Add(paraUtdato)
                    .Add(paraInnKl)
                    .Add(paraUtKl)
                    .Add(paraVarsel)
                    .Add(paraBil)
                    .Add(varselKode)
                    .Add(betalingskode)
                    .Add(paraKunderef)
                    .Add(paraServiceRaadgiver)
                    .Add(paraOrderNr)
                    .Add(paraAntattAntYtimer)
                    .Add(paraMaksbelop)
                    .Add(paraBrKundeNr)
                    .Add(paraBetKundeNr)
                    .Add(paraServAvtKode)
                    .Add(paraServiceAvtaleDato)
                    .Add(paraBeregnetKM)
                    .Add(paraFakturaType)
                    .Add(paraFakturaLayout)
                    .Add(paraSalgsKanal)
                    .Add(paraMomskode)
                    .Add(paraArbeidsType)
                    .Add(paraAvdeling)
                    .Add(paraBrukerKode)
                    .Add(paraSelgerNr)
                    .Add(paraTilbud)
                    .Add(paraUtskriftkode)
                    .Add(paraRetur)
                End With
                ' ExecuteNonQuery is enough here, because dtp210cl returns everything through its
                ' parameters.
                comm.ExecuteNonQuery()
                Utskriftkode = paraUtskriftkode.Value.ToString.Trim
                Tilbud = paraTilbud.Value.ToString.Trim

                ' JournalId takes the number as written back and trimmed, which may differ in
                ' padding from the Id passed in. Later calls use this returned form.
                JournalId = paraDagboknr.Value.ToString.Trim
                ' If no customer number comes back, Customer keeps whatever this object held
                ' before, and the comparisons below read its ID.
                If Not paraKundenr.Value.ToString.Trim = "" Then
                    Dim cid As Integer = paraKundenr.Value.ToString.Trim
                    Customer = New Customer.Customer
                    Customer.Load(cid, server)
                End If
                Dim strReg As String = paraRegnr.Value.ToString.Trim
                If strReg.Trim <> "" Then
                    Car = New Car
                    ' The car is loaded by registration number with a False third argument. With a
                    ' blank number Car keeps its previous value.
                    Car.load(strReg, server, False)
                End If


                ' A date that does not parse as day/month/year becomes the 01:01:01 sentinel from
                ' ConvertStringDate instead of raising.
                InDate = ConvertStringDate(paraInndato.Value)
                InTime = ConvertStringTime(paraInnKl.Value)
                ' Only the exact text "1/01/0001" sets NoOutDate. Load never sets it back to False
                ' and never touches NoInDate, so an object reused for another entry keeps the
                ' earlier flags.
                If paraUtdato.Value.ToString.Trim = "1/01/0001" Then
                    NoOutDate = True
                End If
                OutDate = ConvertStringDate(paraUtdato.Value)
                OutTime = ConvertStringTime(paraUtKl.Value)
                ' An unknown code leaves AlertAppointment at its previous value; the same holds
                ' for the alert type and payment codes below.
                Dim strVarsel As String = paraVarsel.Value.ToString.Trim
                If strVarsel = "" Then
                    AlertAppointment = AlertAppointmentType.NoAlert
                ElseIf strVarsel = "P" Then
                    AlertAppointment = AlertAppointmentType.Reminder
                ElseIf strVarsel = "X" Then
                    AlertAppointment = AlertAppointmentType.ReminderAndConfirmation
                End If
                ' Any code other than these five leaves both flags unchanged, so on a reused
                ' object they carry over from the previous entry.
                Dim strBil As String = paraBil.Value.ToString.Trim
                If strBil = "" Then
                    NeedsRentalCar = False
                    KundeVenter = False
                ElseIf strBil = "X" Then
                    NeedsRentalCar = True
                    KundeVenter = False
                ElseIf strBil = "1" Then
                    NeedsRentalCar = True
                    KundeVenter = False
                ElseIf strBil = "2" Then
                    NeedsRentalCar = False
                    KundeVenter = True
                ElseIf strBil = "3" Then
                    NeedsRentalCar = True
                    KundeVenter = True
                End If

                ' Only "E", "S" and "" are recognised. A returned "E" sets Email, which Save sends
                ' back as "E".
                Dim strVarselKode As String = varselKode.Value.ToString.Trim
                If strVarselKode = "E" Then
                    AlertType = CustAlertType.Email
                ElseIf strVarselKode = "S" Then
                    AlertType = CustAlertType.SMS
                ElseIf strVarselKode = "" Then
                    AlertType = CustAlertType.None
                End If
                Dim strBetaling As String = betalingskode.Value.ToString.Trim
                If strBetaling = "I" Then
                    ChosenPaymentType = PaymentType.Internt
                ElseIf strBetaling = "K" Then
                    ChosenPaymentType = PaymentType.Kontant
                ElseIf strBetaling = "C" Then
                    ChosenPaymentType = PaymentType.Kort
                ElseIf strBetaling = "A" Then
                    ChosenPaymentType = PaymentType.Kreditt
                ElseIf strBetaling = "" Then
                    ChosenPaymentType = PaymentType.None
                End If
                CustRef = paraKunderef.Value.ToString.Trim
                ServiceConsultant = paraServiceRaadgiver.Value.ToString.Trim
                OrderId = paraOrderNr.Value.ToString.Trim
                ' Non-numeric text leaves ExpectedJobHours at its previous value.
                If IsNumeric(paraAntattAntYtimer.Value) Then
                    ExpectedJobHours = CType(paraAntattAntYtimer.Value.ToString.Trim, Integer)
                End If

                MaxPayment = paraMaksbelop.Value.ToString.Trim
                CustIdUser = ConvertTo6Digits(paraBrKundeNr.Value.ToString.Trim)
                ' Customer must not be Nothing by now. If no customer number came back and none
                ' was held before, reading Customer.ID throws, and the handler returns False.
                If CType(CustIdUser, Long) <> CType(Customer.ID, Long) Then
                    If CustIdUser.ToString.Trim = "" Or CType(CustIdUser, Long) = 0 Then
                        CustomerUser = Customer
                    Else
                        CustomerUser = New Customer.Customer
                        CustomerUser.Load(CustIdUser, server)
                    End If
                Else
                    CustomerUser = Customer
                End If
                Me.CustIdPayer = ConvertTo6Digits(paraBetKundeNr.Value.ToString.Trim)
                If CType(CustIdPayer, Long) <> CType(Customer.ID, Long) Then
                    If CustIdPayer.ToString.Trim = "" Or CustIdPayer.ToString.Trim = "0" Then
                        CustomerPayer = Customer
                    Else
                        CustomerPayer = New Customer.Customer
                        CustomerPayer.Load(CustIdPayer, server)
                    End If
                Else
                    CustomerPayer = Customer
                End If
                Me.ServiceAgreementCode = paraServAvtKode.Value.ToString.Trim
                ServiceAgreementDate = paraServiceAvtaleDato.Value.ToString.Trim
                Try
                    Me.CalcKm = CType(paraBeregnetKM.Value.ToString.Trim, Long).ToString
                Catch ex As Exception
                    CalcKm = paraBeregnetKM.Value.ToString.Trim
                End Try
                InvoiceType = paraFakturaType.Value.ToString.Trim
                InvoiceLayout = paraFakturaLayout.Value.ToString.Trim
                SalesChannel = paraSalgsKanal.Value.ToString.Trim
                TaxCode = paraMomskode.Value.ToString.Trim
                JobType = paraArbeidsType.Value.ToString.Trim
                Me.Department = paraAvdeling.Value.ToString.Trim
                ' As in Load2, Projectnr is not rebuilt from the loaded UserCode.
                UserCode = paraBrukerKode.Value.ToString.Trim
                SalesRepNr = paraSelgerNr.Value.ToString.Trim

                returnstatus = paraRetur.Value.ToString.Trim

            End Using
            ' The job list is rebuilt from WorkDescriptionList even when the return code is not
            ' "00".
            JobList.Clear()
            ' The job list is read by the Id argument and offerPar, not by the JournalId written
            ' back above.
            Dim waList As New WorkDescriptionList(Id, server, offerPar)
            For Each a As WorkDescription In waList
                ' JobbListItem receives the text first and then the code, the reverse of the order
                ' in which the save loops send code and text.
                JobList.Add(New JobbListItem(a.Text, a.Code))
            Next
            If Not Me.Car Is Nothing Then
                If Not Me.Car.RegNr Is Nothing Then
                    If Not Me.Car.RegNr.Trim = "" Then
                        HentPkkStatus(server)
                    End If
                End If
            End If
            ' The properties above are filled from the parameters whatever the return code; only
            ' the result reports it.
            If returnstatus = "00" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Pads to six characters with leading zeros: "42" gives "000042" and "" gives "000000". The
    ''' length is measured after trimming, but the zeros go in front of d as passed, so callers trim
    ''' first. Six or more characters come back unchanged.
    ''' </summary>
    Private Function ConvertTo6Digits(ByVal d As String) As String
        Dim pre As String = d
        Select Case d.Trim.Length

            Case 0
                pre = "000000"
            Case 1
                pre = "00000" & pre
            Case 2
                pre = "0000" & pre
            Case 3
                pre = "000" & pre
            Case 4
                pre = "00" & pre
            Case 5
                pre = "0" & pre
            Case Else
                pre = pre
        End Select
        Return pre
    End Function
    ''' <summary>
    ''' Lists the mechanics tied to this journal through dtp019R. Each returned id is swapped for
    ''' the full Mechanic from the Mechanics list when one matches. Unmatched ids stay as a Mechanic
    ''' with only the id set.
    ''' </summary>
    Public Function GetMechanics(server As Iseries.Server) As List(Of Mechanic)
        ' The full mechanic list is fetched on every call and is used only to replace the bare ids
        ' returned below.
        Dim meccsOrder As New Mechanics(server, "")
        Dim mecs As New List(Of Mechanic)
        Using c As New iDB2Command
            c.Connection = server.Connection
            c.CommandText = "call ixneRa.dtp019R(?,?)"
            Dim dagboknr As iDB2Parameter
            Dim returnCode As iDB2Parameter
            dagboknr = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagboknr.Direction = ParameterDirection.InputOutput
            ' JournalId is sent as a plain number with leading zeros dropped, e.g. "000456"
            ' becomes "456". A blank or non-numeric JournalId throws here.
            dagboknr.Value = CType(JournalId, Long).ToString
            returnCode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            returnCode.Direction = ParameterDirection.InputOutput
            ' Action "01", as in the other reads in this class.
            returnCode.Value = "01"
            With c.Parameters
                .Add(dagboknr)
                .Add(returnCode)
            End With
            Dim r As iDB2DataReader = c.ExecuteReader
            Dim m As Mechanic
            While r.Read
                ' A placeholder Mechanic holding an empty first argument and the returned id. It
                ' is kept as it is when no entry in the list matches.
                m = New Mechanic("", r.Item(0).ToString)
                ' The loop does not stop at the first match, so if an id repeats in the list the
                ' last match wins.
                For Each a As Mechanic In meccsOrder
                    If a.Id = m.Id Then
                        m = a
                    End If
                Next
                mecs.Add(m)
            End While
            r.Close()
            r = Nothing

        End Using

        Return mecs
    End Function
    ''' <summary>
    ''' SaveWithAction with action "23", so the job list, when saved, is written before the journal
    ''' call.
    ''' </summary>
    Public Function TransferToOrder(ByVal server As Iseries.Server, Optional ByVal offerPar As String = "", Optional savejoblist As Boolean = True) As Boolean
        Dim retur As Boolean = False
        ' savejoblist is passed straight through; with False no job lines are written at all.
        retur = SaveWithAction(server, "23", offerPar, savejoblist)
        Return retur
    End Function
    Public ReadOnly Property ServiceOrderId As Integer
        Get
            ' OrderId without its last two characters, as a number: "12345601" gives 123456, while
            ' OrderIdNr gives "01". An OrderId shorter than two characters makes Remove throw;
            ' exactly two characters leave "" and the conversion throws.
            Dim tmp As String = OrderId.ToString.Trim
            Dim tmp2 As String = tmp.Remove(tmp.Length - 2, 2)
            Return CType(tmp2, Integer)
        End Get
    End Property
    ''' <summary>
    ''' Filled from the tilbud parameter after Save, SaveWithAction and the loads.
    ''' </summary>
    Private m_tilbud As String = ""
    Public Property Tilbud() As String
        Get
            Return m_tilbud
        End Get
        Set(ByVal value As String)
            m_tilbud = value
        End Set
    End Property
#End Region

#Region "MasterDB Properties"
    Public Property TempOrder() As Order
        Get
            Return m_tempOrder
        End Get
        Set(ByVal value As Order)
            m_tempOrder = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the list instance; Load clears and refills whichever instance is
    ''' current.
    ''' </summary>
    Public Property JobList() As List(Of JobbListItem)
        Get
            Return m_joblist
        End Get
        Set(ByVal value As List(Of JobbListItem))
            m_joblist = value
        End Set
    End Property
    Public Property UserCode() As String
        Get
            Return m_userCode
        End Get
        Set(ByVal value As String)
            ' Replaces the whole value, including any project number added by Projectnr.
            m_userCode = value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return m_department
        End Get
        Set(ByVal value As String)
            m_department = value
        End Set
    End Property
    Public Property JobType() As String
        Get
            Return m_jobtype
        End Get
        Set(ByVal value As String)
            m_jobtype = value
        End Set
    End Property
    Public Property TaxCode() As String
        Get
            Return m_taxcode
        End Get
        Set(ByVal value As String)
            m_taxcode = value
        End Set
    End Property
    Public Property SalesChannel() As String
        Get
            Return m_saleschannel
        End Get
        Set(ByVal value As String)
            m_saleschannel = value
        End Set
    End Property
    Public Property InvoiceLayout() As String
        Get
            Return m_invoiceLayout
        End Get
        Set(ByVal value As String)
            m_invoiceLayout = value
        End Set
    End Property
    Public Property InvoiceType() As String
        Get
            Return m_invoiceType
        End Get
        Set(ByVal value As String)
            m_invoiceType = value
        End Set
    End Property
    Public Property CalcKm() As String
        Get
            Return m_calcKm
        End Get
        Set(ByVal value As String)
            m_calcKm = value
        End Set
    End Property
    Public Property ServiceAgreementDate() As String
        Get
            Return m_serviceAgreementDate
        End Get
        Set(ByVal value As String)
            m_serviceAgreementDate = value
        End Set
    End Property
    Public Property ServiceAgreementCode() As String
        Get
            Return m_serviceAgreementCode
        End Get
        Set(ByVal value As String)
            m_serviceAgreementCode = value
        End Set
    End Property
    Public Property CustIdPayer() As String
        Get
            Return m_custIdPayer
        End Get
        Set(ByVal value As String)
            m_custIdPayer = value
        End Set
    End Property
    Public Property CustIdUser() As String
        Get
            Return m_custIdUser
        End Get
        Set(ByVal value As String)
            m_custIdUser = value
        End Set
    End Property
    Public Property MaxPayment() As String
        Get
            Return m_maxPayment
        End Get
        Set(ByVal value As String)
            m_maxPayment = value
        End Set
    End Property
    Public Property ExpectedJobHours() As Integer
        Get
            Return m_expectedJobHours
        End Get
        Set(ByVal value As Integer)
            m_expectedJobHours = value
        End Set
    End Property
    Public Property OrderId() As String
        Get
            Return m_orderId
        End Get
        Set(ByVal value As String)
            m_orderId = value
        End Set
    End Property
    Public ReadOnly Property OrderIdNr As String
        Get
            ' The last two characters of OrderId; the part before them is ServiceOrderId.
            Return Right(OrderId, 2)
        End Get
    End Property
    ''' <summary>
    ''' Typed Object but kept in a String field, so an assigned value is converted to its string
    ''' form and is sent as is to serviceraadgiver.
    ''' </summary>
    Public Property ServiceConsultant() As Object
        Get
            Return m_serviceConsultant
        End Get
        Set(ByVal value As Object)
            m_serviceConsultant = value
        End Set
    End Property
    Public Property CustRef() As String
        Get
            Return m_custRef
        End Get
        Set(ByVal value As String)
            m_custRef = value
        End Set
    End Property
    Public Property ChosenPaymentType() As PaymentType
        Get
            Return m_chosenPaymentType
        End Get
        Set(ByVal value As PaymentType)
            m_chosenPaymentType = value
        End Set
    End Property
    Public Property AlertType() As CustAlertType
        Get
            Return m_alertType
        End Get
        Set(ByVal value As CustAlertType)
            m_alertType = value
        End Set
    End Property
    Public Property NeedsRentalCar() As Boolean
        Get
            Return m_needsRentalCar
        End Get
        Set(ByVal value As Boolean)
            m_needsRentalCar = value
        End Set
    End Property
    Public Property KundeVenter() As Boolean
        Get
            Return m_kundeventer
        End Get
        Set(ByVal value As Boolean)
            m_kundeventer = value
        End Set
    End Property
    Public Property AlertAppointment() As AlertAppointmentType
        Get
            Return m_alertAppointment
        End Get
        Set(ByVal value As AlertAppointmentType)
            m_alertAppointment = value
        End Set
    End Property
    ''' <summary>
    ''' Holds text, and nothing here keeps it numeric, although Delete, DeleteTilbud and
    ''' GetMechanics convert it to Long and several SQL statements embed it unquoted.
    ''' </summary>
    Public Property JournalId() As String
        Get
            Return m_journalId
        End Get
        Set(ByVal value As String)
            m_journalId = value
        End Set
    End Property
    ''' <summary>
    ''' Assigned by the saves and by Load, with a loaded instance, whenever a customer number comes
    ''' back. Load2 assigns the customer built from the result set instead.
    ''' </summary>
    Public Property Customer() As Customer.Customer
        Get
            Return m_customer
        End Get
        Set(ByVal value As Customer.Customer)
            m_customer = value
        End Set
    End Property
    Public Property CustomerUser() As Customer.Customer
        Get
            Return m_customerUser
        End Get
        Set(ByVal value As Customer.Customer)
            m_customerUser = value
        End Set
    End Property
    Public Property CustomerPayer() As Customer.Customer
        Get
            Return m_customerPayer
        End Get
        Set(ByVal value As Customer.Customer)
            m_customerPayer = value
        End Set
    End Property
    Public Property Car() As Car
        Get
            Return m_car
        End Get
        Set(ByVal value As Car)
            m_car = value
        End Set
    End Property
    Public Property InDate() As Date
        Get
            Return m_inDate
        End Get
        Set(ByVal value As Date)
            m_inDate = value
        End Set
    End Property
    Public Property OutDate() As Date
        Get
            Return m_outDate
        End Get
        Set(ByVal value As Date)
            m_outDate = value
        End Set
    End Property
    Public Property InTime() As Date
        Get
            Return m_inTime
        End Get
        Set(ByVal value As Date)
            m_inTime = value
        End Set
    End Property
    Public Property OutTime() As Date
        Get
            Return m_outTime
        End Get
        Set(ByVal value As Date)
            m_outTime = value
        End Set
    End Property
    Default Public ReadOnly Property Policy(ByVal server As Iseries.Server) As OrderPolicy
        Get
            ' Default property, used as oj(server). It runs dtp255r for the car and the invoice
            ' type and returns what the procedure writes back. Any failure reading Car.RegNr,
            ' including a missing car, is swallowed and a blank regnr is sent.
            Dim pol As OrderPolicy
            Dim regnr As String = ""
            Try
                regnr = Me.Car.RegNr
            Catch ex As Exception
            End Try
            pol = New OrderPolicy
            Using comm As New iDB2Command
                ' 22 markers, matched by position to the 22 parameters added below.
                comm.CommandText = "call ixneRa.dtp255r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm.Connection = server.Connection
                Dim paraRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                paraRegnr.Direction = ParameterDirection.InputOutput
                paraRegnr.Value = regnr

                Dim paraFakturaType As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                paraFakturaType.Direction = ParameterDirection.InputOutput
                paraFakturaType.Value = InvoiceType

                Dim paraFkInndato As New iDB2Parameter("fkinndato", iDB2DbType.iDB2Char)
                paraFkInndato.Direction = ParameterDirection.InputOutput
                paraFkInndato.Value = ""

                Dim paraFkInnKl As New iDB2Parameter("fkinnkl", iDB2DbType.iDB2Char)
                paraFkInnKl.Direction = ParameterDirection.InputOutput
                paraFkInnKl.Value = ""

                Dim paraFkKmstand As New iDB2Parameter("fkkmstand", iDB2DbType.iDB2Char)
                paraFkKmstand.Direction = ParameterDirection.InputOutput
                paraFkKmstand.Value = ""

                Dim paraFkKlardato As New iDB2Parameter("fkklardato", iDB2DbType.iDB2Char)
                paraFkKlardato.Direction = ParameterDirection.InputOutput
                paraFkKlardato.Value = ""

                Dim paraFkKlarKl As New iDB2Parameter("fkklarkl", iDB2DbType.iDB2Char)
                paraFkKlarKl.Direction = ParameterDirection.InputOutput
                paraFkKlarKl.Value = ""

                Dim paraFkSelgernr As New iDB2Parameter("fkselgernr", iDB2DbType.iDB2Char)
                paraFkSelgernr.Direction = ParameterDirection.InputOutput
                paraFkSelgernr.Value = ""

                Dim paraFkLagerplass As New iDB2Parameter("fklagerplass", iDB2DbType.iDB2Char)
                paraFkLagerplass.Direction = ParameterDirection.InputOutput
                paraFkLagerplass.Value = ""

                Dim paraFkBrukerKnr As New iDB2Parameter("fkbrukerknr", iDB2DbType.iDB2Char)
                paraFkBrukerKnr.Direction = ParameterDirection.InputOutput
                paraFkBrukerKnr.Value = ""

                Dim paraFkEgenandel As New iDB2Parameter("fkegenandel", iDB2DbType.iDB2Char)
                paraFkEgenandel.Direction = ParameterDirection.InputOutput
                paraFkEgenandel.Value = ""

                Dim paraFkKunderef As New iDB2Parameter("fkkunderef", iDB2DbType.iDB2Char)
                paraFkKunderef.Direction = ParameterDirection.InputOutput
                paraFkKunderef.Value = ""

                Dim paraFkBetalerKnr As New iDB2Parameter("fkbetalerknr", iDB2DbType.iDB2Char)
                paraFkBetalerKnr.Direction = ParameterDirection.InputOutput
                paraFkBetalerKnr.Value = ""

                Dim paraFkMaksbelop As New iDB2Parameter("fkmaksbelop", iDB2DbType.iDB2Char)
                paraFkMaksbelop.Direction = ParameterDirection.InputOutput
                paraFkMaksbelop.Value = ""

                Dim paraFkFaktype As New iDB2Parameter("fkfakturatype", iDB2DbType.iDB2Char)
                paraFkFaktype.Direction = ParameterDirection.InputOutput
                paraFkFaktype.Value = ""

                Dim paraFkLayout As New iDB2Parameter("fklayout", iDB2DbType.iDB2Char)
                paraFkLayout.Direction = ParameterDirection.InputOutput
                paraFkLayout.Value = ""

                Dim paraFkSalgskanal As New iDB2Parameter("fksalgskanal", iDB2DbType.iDB2Char)
                paraFkSalgskanal.Direction = ParameterDirection.InputOutput
                paraFkSalgskanal.Value = ""

                Dim paraFkMvakode As New iDB2Parameter("fkmvakode", iDB2DbType.iDB2Char)
                paraFkMvakode.Direction = ParameterDirection.InputOutput
                paraFkMvakode.Value = ""

                Dim paraFkArbtype As New iDB2Parameter("fkarbtype", iDB2DbType.iDB2Char)
                paraFkArbtype.Direction = ParameterDirection.InputOutput
                paraFkArbtype.Value = ""

                Dim paraFkAvdeling As New iDB2Parameter("fkavdeling", iDB2DbType.iDB2Char)
                paraFkAvdeling.Direction = ParameterDirection.InputOutput
                paraFkAvdeling.Value = ""

                Dim paraFkBrukerkode As New iDB2Parameter("fkbrukerkode", iDB2DbType.iDB2Char)
                paraFkBrukerkode.Direction = ParameterDirection.InputOutput
                paraFkBrukerkode.Value = ""

                Dim paraRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paraRetur.Direction = ParameterDirection.InputOutput
                ' Sent empty, and whatever the procedure writes back here is not read.
                paraRetur.Value = ""

                With comm.Parameters
                    .Add(paraRegnr)
                    .Add(paraFakturaType)
                    .Add(paraFkInndato)
                    .Add(paraFkInnKl)
                    .Add(paraFkKmstand)
                    .Add(paraFkKlardato)
                    .Add(paraFkKlarKl)
                    .Add(paraFkSelgernr)
                    .Add(paraFkLagerplass)
                    .Add(paraFkBrukerKnr)
                    .Add(paraFkEgenandel)
                    .Add(paraFkKunderef)
                    .Add(paraFkBetalerKnr)
                    .Add(paraFkMaksbelop)
                    .Add(paraFkFaktype)
                    .Add(paraFkLayout)
                    .Add(paraFkSalgskanal)
                    .Add(paraFkMvakode)
                    .Add(paraFkArbtype)
                    .Add(paraFkAvdeling)
                    .Add(paraFkBrukerkode)
                    .Add(paraRetur)
                End With
                ' The return code is not checked. FakturaType and Regnr come from InputOutput
                ' parameters, so they can differ from what was sent.
                comm.ExecuteNonQuery()
                pol.FakturaType = paraFakturaType.Value.ToString.Trim
                pol.FkArbtype = paraFkArbtype.Value.ToString.Trim
                pol.FkAvdeling = paraFkAvdeling.Value.ToString.Trim
                pol.FkBetalerKnr = paraFkBetalerKnr.Value.ToString.Trim
                pol.FkBrukerKnr = paraFkBrukerKnr.Value.ToString.Trim
                pol.FkBrukerkode = paraFkBrukerkode.Value.ToString.Trim
                pol.FkEgenandel = paraFkEgenandel.Value.ToString.Trim
                pol.FkFaktype = paraFkFaktype.Value.ToString.Trim
                pol.FkInndato = paraFkInndato.Value.ToString.Trim
                pol.FkInnKl = paraFkInnKl.Value.ToString.Trim
                pol.FkKlardato = paraFkKlardato.Value.ToString.Trim
                pol.FkKlarKl = paraFkKlarKl.Value.ToString.Trim
                pol.FkKmstand = paraFkKmstand.Value.ToString.Trim
                pol.FkKunderef = paraFkKunderef.Value.ToString.Trim
                pol.FkLagerplass = paraFkLagerplass.Value.ToString.Trim
                pol.FkLayout = paraFkLayout.Value.ToString.Trim
                pol.FkMaksbelop = paraFkMaksbelop.Value.ToString.Trim
                pol.FkMvakode = paraFkMvakode.Value.ToString.Trim
                pol.FkSalgskanal = paraFkSalgskanal.Value.ToString.Trim
                pol.FkSelgernr = paraFkSelgernr.Value.ToString.Trim
                pol.Regnr = paraRegnr.Value.ToString.Trim
            End Using
            Return pol
        End Get
    End Property
    ''' <summary>
    ''' Save, SaveWithAction and the loads map members to stored letters by name, so the numeric
    ''' order of these members never reaches the database.
    ''' </summary>
    Public Enum PaymentType
        None
        Kreditt
        Kort
        Kontant
        Internt
    End Enum
    ''' <summary>
    ''' Sent as "S" for SMS, "E" for Email and "" for None.
    ''' </summary>
    Public Enum CustAlertType
        None
        SMS
        Email
    End Enum
    ''' <summary>
    ''' Sent as "P" for Reminder, "X" for ReminderAndConfirmation and "" for NoAlert.
    ''' </summary>
    Public Enum AlertAppointmentType
        NoAlert
        Reminder
        ReminderAndConfirmation
    End Enum
    ''' <summary>
    ''' Reads the send status of this journal and order through dtp264r, sending return code "01".
    ''' Status "81" to "88" comes back as its last digit, "1" to "8", and any other status with
    ''' return code "00" gives "". A return code other than "00" is returned itself, and an
    ''' exception gives "". Example: after SendToPartstore writes "82", this reports "2".
    ''' </summary>
    Public Function GetSendStatus(server As Iseries.Server) As String
        Dim res As String = ""
        Dim retStatus As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp264r(?,?,?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ordre, status, retur As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            ordre = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordre.Direction = ParameterDirection.InputOutput
            ' Both JournalId and OrderId are sent; an empty OrderId still makes the call.
            ordre.Value = OrderId
            status = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
            status.Direction = ParameterDirection.InputOutput
            status.Value = ""
            retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "01"

            comm.Parameters.Add(dagbok)
            comm.Parameters.Add(ordre)
            comm.Parameters.Add(status)
            comm.Parameters.Add(retur)
            Try
                ' An exception from the call gives "", the same result as a valid status outside
                ' 81 to 88, so callers cannot tell those two cases apart.
                comm.ExecuteNonQuery()
                If retur.Value.ToString.Trim = "00" Then
                    Select Case status.Value.ToString.Trim
                        Case "82"
                            res = "2"
                        Case "81"
                            res = "1"
                        Case "83"
                            res = "3"
                        Case "84"
                            res = "4"
                        Case "85"
                            res = "5"
                        Case "86"
                            res = "6"
                        Case "87"
                            res = "7"
                        Case "88"
                            res = "8"
                    End Select
                Else
                    ' The trimmed return code itself comes back in the same string that otherwise
                    ' carries a status digit.
                    res = retur.Value.ToString.Trim
                End If
            Catch ex As Exception
                res = ""
            End Try
        End Using

        Return res
    End Function
    Public Function SendToPartstore(ByVal server As Iseries.Server) As String
        Return SendToDep(server, "82")
    End Function
    ''' <summary>
    ''' Status "81"; GetSendStatus then reports "1", provided the procedure stored it.
    ''' </summary>
    Public Function SendToCustomerCenter(ByVal server As Iseries.Server) As String
        Return SendToDep(server, "81")
    End Function
    ''' <summary>
    ''' Writes any status code through the same procedure SendToPartstore and SendToCustomerCenter
    ''' use, with return code "02" in, and returns the trimmed return code.
    ''' </summary>
    Public Function SetWorkStatus(ByVal server As Iseries.Server, ByVal status As String) As String
        Dim retCode As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp264r(?,?,?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ordre, pstatus, retur As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            ordre = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordre.Direction = ParameterDirection.InputOutput
            ordre.Value = OrderId
            pstatus = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
            pstatus.Direction = ParameterDirection.InputOutput
            pstatus.Value = status
            retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "02"
            With comm.Parameters
                .Add(dagbok)
                .Add(ordre)
                .Add(pstatus)
                .Add(retur)
            End With
            comm.ExecuteNonQuery()
            retCode = retur.Value.ToString.Trim
        End Using

        Return retCode
    End Function
    ''' <summary>
    ''' Writes depnr as the status code for this journal and order; GetSendStatus reads it back.
    ''' </summary>
    Private Function SendToDep(ByVal server As Iseries.Server, ByVal depnr As String) As String
        Dim retur As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp264r(?,?,?,?)"
            comm.Connection = server.Connection
            Dim dagbok, ordre, status, retn As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            ordre = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ordre.Direction = ParameterDirection.InputOutput
            ordre.Value = OrderId
            status = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
            status.Direction = ParameterDirection.InputOutput
            status.Value = depnr
            retn = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retn.Direction = ParameterDirection.InputOutput
            retn.Value = "02"

            comm.Parameters.Add(dagbok)
            comm.Parameters.Add(ordre)
            comm.Parameters.Add(status)
            comm.Parameters.Add(retn)
            comm.ExecuteNonQuery()
            retur = retn.Value.ToString.Trim
        End Using
        Return retur
    End Function
    ''' <summary>
    ''' Sets status "81" through dtp273r; RemoveSendToDepBoardStatus sends "80" to the same
    ''' procedure. Both return the trimmed return code.
    ''' </summary>
    Public Function SetSendToDepBoardStatus(ByVal server As Iseries.Server) As String
        Dim retCode As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp273r(?,?,?)"
            comm.Connection = server.Connection

            Dim dagbok, status, retur As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            status = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
            status.Direction = ParameterDirection.InputOutput
            status.Value = "81"
            retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "02"
            With comm.Parameters
                .Add(dagbok)
                .Add(status)
                .Add(retur)
            End With

            comm.ExecuteNonQuery()

            retCode = retur.Value.ToString.Trim
        End Using

        Return retCode
    End Function
    Public Function RemoveSendToDepBoardStatus(ByVal server As Iseries.Server) As String
        Dim retCode As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp273r(?,?,?)"
            comm.Connection = server.Connection

            Dim dagbok, status, retur As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            status = New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
            status.Direction = ParameterDirection.InputOutput
            status.Value = "80"
            retur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "02"
            With comm.Parameters
                .Add(dagbok)
                .Add(status)
                .Add(retur)
            End With

            comm.ExecuteNonQuery()

            retCode = retur.Value.ToString.Trim
        End Using

        Return retCode
    End Function
    ''' <summary>
    ''' Columns are read by position 1 to 7 and column 0 is skipped, so this depends on the column
    ''' order dtp060r returns. Values are not trimmed.
    ''' </summary>
    Public Function GetNoteList(server As Iseries.Server) As List(Of Note)
        Dim nl As New List(Of Note)
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp060r(?)"
            comm.Connection = server.Connection
            Dim dagbok As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            ' JournalId is bound as a parameter here rather than spliced into SQL text.
            dagbok.Value = JournalId
            comm.Parameters.Add(dagbok)
            Dim read As iDB2DataReader
            read = comm.ExecuteReader
            Dim n As Note
            ' Each row gives a new Note, and an empty result set gives an empty list.
            Do While read.Read = True
                n = New Note
                n.Sekvens = read(1).ToString
                n.Tekst = read(2).ToString
                n.KortTekst = read(3).ToString
                n.Endrekode = read(4).ToString
                n.OpprettetAv = read(5).ToString
                n.SkrevetTil = read(6).ToString
                n.LestAv = read(7).ToString
                nl.Add(n)
            Loop
            read.Close()
            read = Nothing
        End Using
        Return nl
    End Function
    ''' <summary>
    ''' Joins the DSIN001 lines of this journal with the given text code in sequence order,
    ''' separated by Environment.NewLine, with each line trimmed at both ends. No rows give "".
    ''' JournalId is placed in the SQL text as a number, so it must be numeric.
    ''' </summary>
    Public Function HentOrdrebekreftelsestekster(ByVal bodykode As String, server As Iseries.Server) As String
        Dim retur As String = ""
        Dim sql As String = SystemSettings.Sql_Dagv_Lib
        Using comm As New iDB2Command
            comm.Connection = server.Connection
            ' bodykode is bound as a parameter, while JournalId is spliced in. Lines come back in
            ' nseqfs order, which LagreOrdrebekreftelse numbers from 1 for each text code.
            comm.CommandText = "select * from " & sql & ".DSIN001 where ntnrfs=" & JournalId & " and ntkdfs=? order by nseqfs asc"
            Dim paraKode As New iDB2Parameter("ntkdfs", iDB2DbType.iDB2Char)
            paraKode.Value = bodykode
            comm.Parameters.Add(paraKode)
            Dim r As iDB2DataReader = comm.ExecuteReader
            While r.Read
                ' Whether the accumulated text is still empty decides if a separator is added, so
                ' blank leading lines vanish. Rows "" then "A" give "A", while rows "A", "" and
                ' "B" give "A", an empty line, then "B".
                If retur = "" Then
                    retur = r("ntxtfs").ToString.Trim
                Else
                    retur = retur & Environment.NewLine & r("ntxtfs").ToString.Trim
                End If
            End While
            r.Close()
            r = Nothing
        End Using
        Return retur
    End Function
    ''' <summary>
    ''' Replaces the order confirmation texts. bodytext1 is stored as lines with code "O1" and
    ''' bodytext2 as lines with code "O2". Each set is numbered from 1 within its code.
    ''' </summary>
    Public Function LagreOrdrebekreftelse(ByVal bodytext1 As String, ByVal bodytext2 As String, ByVal server As Iseries.Server) As Boolean
        Dim sql As String = SystemSettings.Sql_Dagv_Lib
        Dim retur As Boolean = False
        Using comm As New iDB2Command
            comm.Connection = server.Connection
            ' Each text is split by TextLineWrap with width 105, and every resulting line becomes
            ' one row.
            Dim strarr1 = Formats.StringFormats.TextLineWrap(bodytext1, 105).ToArray
            Dim strarr2 = Formats.StringFormats.TextLineWrap(bodytext2, 105).ToArray
            ' Removes every DSIN001 row of the journal, whatever its text code, not only O1 and O2
            ' lines, before anything is inserted.
            Dim tmp1 As String = "delete from " & sql & ".DSIN001 where ntnrfs=" & JournalId
            comm.CommandText = tmp1
            comm.ExecuteNonQuery()
            Dim nr As Integer = 1
            For Each s As String In strarr1
                ' JournalId and the running number are spliced in, and only the text line is
                ' bound. For example, the third O1 line goes in with nseqfs 3.
                Dim tmp As String = "insert into " & sql & ".DSIN001 (ntnrfs,nseqfs,ntkdfs,ntxtfs) values (" & JournalId & "," & nr & ",'O1',?)"
                comm.CommandText = tmp
                comm.Parameters.Clear()
                ' A new parameter object is created for each line, because Parameters.Clear
                ' removed the previous one.
                Dim paraTekst As New iDB2Parameter("ntxtfs", iDB2DbType.iDB2Char)
                paraTekst.Value = s
                comm.Parameters.Add(paraTekst)
                comm.ExecuteNonQuery()
                nr = nr + 1
            Next
            ' Numbering restarts at 1 for the O2 lines, so O1 and O2 rows can share sequence
            ' numbers and are told apart by ntkdfs.
            nr = 1
            For Each s As String In strarr2
                Dim tmp As String = "insert into " & sql & ".DSIN001 (ntnrfs,nseqfs,ntkdfs,ntxtfs) values (" & JournalId & "," & nr & ",'O2',?)"
                comm.CommandText = tmp
                comm.Parameters.Clear()
                Dim paraTekst As New iDB2Parameter("ntxtfs", iDB2DbType.iDB2Char)
                paraTekst.Value = s
                comm.Parameters.Add(paraTekst)
                comm.ExecuteNonQuery()
                nr = nr + 1
            Next
            ' True is reached only after every statement has run; an exception propagates to the
            ' caller. No transaction is opened here, so after a failure the delete and any earlier
            ' inserts stay in effect.
            retur = True
        End Using

        Return retur
    End Function
    ''' <summary>
    ''' Adds a note through dtp265cl with behkode "22". Only the note text comes from note; the
    ''' other fields go in blank, and the trimmed return code is returned.
    ''' </summary>
    Public Function NewNote(ByVal note As Note, ByVal server As Iseries.Server) As String
        Dim retur As String = ""
        Using comm As New iDB2Command
            comm.CommandText = "call ixneRa.dtp265cl(?,?,?,?,?,?,?,?,?,?)"
            comm.Connection = server.Connection
            Dim dagbok, seq, tekst, fork_tekst, tekstkode, atav, tilbruker, ltav, bk, rkode As iDB2Parameter
            dagbok = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            dagbok.Direction = ParameterDirection.InputOutput
            dagbok.Value = JournalId
            seq = New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            seq.Direction = ParameterDirection.InputOutput
            ' The sequence goes in blank and is not read back, so the caller does not learn which
            ' number the note received.
            seq.Value = ""
            tekst = New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
            tekst.Direction = ParameterDirection.InputOutput
            tekst.Value = note.Tekst

            fork_tekst = New iDB2Parameter("fork_tekst", iDB2DbType.iDB2Char)
            fork_tekst.Direction = ParameterDirection.InputOutput
            fork_tekst.Value = ""

            tekstkode = New iDB2Parameter("tekstkode", iDB2DbType.iDB2Char)
            tekstkode.Direction = ParameterDirection.InputOutput
            tekstkode.Value = ""

            atav = New iDB2Parameter("skrevet_av_bruker", iDB2DbType.iDB2Char)
            atav.Direction = ParameterDirection.InputOutput
            atav.Value = ""

            tilbruker = New iDB2Parameter("skrevet_til_bruker", iDB2DbType.iDB2Char)
            tilbruker.Direction = ParameterDirection.InputOutput
            tilbruker.Value = ""

            ltav = New iDB2Parameter("lest_av_bruker", iDB2DbType.iDB2Char)
            ltav.Direction = ParameterDirection.InputOutput
            ltav.Value = ""

            bk = New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
            bk.Direction = ParameterDirection.InputOutput
            bk.Value = "22"

            rkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            rkode.Direction = ParameterDirection.InputOutput
            ' Sent as "00", and whatever the procedure writes here is returned trimmed, so a
            ' parameter left untouched reads as "00".
            rkode.Value = "00"

            With comm.Parameters
                .Add(dagbok)
                .Add(seq)
                .Add(tekst)
                .Add(fork_tekst)
                .Add(tekstkode)
                .Add(atav)
                .Add(tilbruker)
                .Add(ltav)
                .Add(bk)
                .Add(rkode)
            End With
            comm.ExecuteNonQuery()

            retur = rkode.Value.ToString.Trim
        End Using

        Return retur
    End Function
#End Region

End Class
End Namespace
