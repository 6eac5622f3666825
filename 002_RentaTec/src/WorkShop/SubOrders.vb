' Reads, creates and edits sub-orders, lists the orders linked to a main order, and moves VAT
' amounts between orders, all by calling IBM i stored procedures through the iDB2 provider. A
' caller usually loads a sub-order with GetSubOrderInfo, which fills the instance properties from
' the procedure's output parameters, changes some of them, and then calls CreateSubOrder or
' EditSubOrder, which send every property back to the same procedure. The read, create and edit
' calls pass the same fourteen parameters in the same order and differ only in the values sent,
' including the starting return code. The list methods read the first column of a result set and
' drop the order that was queried. The four VAT methods share one five-parameter call and differ
' in the starting codes and in which output they return.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
''' <summary>
''' Wraps the dtp236r (sub-order read, create and edit), dtp036r (order lists) and dtp235r (VAT
''' transfer) procedures in library ixneRa. The instance properties carry one sub-order between
''' GetSubOrderInfo and the create or edit calls. The shared members work only on the order ids they
''' are given.
''' </summary>
Public Class SubOrders

    ''' <summary>
    ''' Each field backs one property and starts as an empty string. CreateSubOrder and EditSubOrder
    ''' throw only while _orderid is still empty, so an instance needs at least an order id before
    ''' either call.
    ''' </summary>
    Private _orderid As String = ""
    Private _regnr As String = ""
    Private _payercustid As String = ""
    Private _maxprice As String = ""
    Private _individualshare As String = ""
    Private _invoicetype As String = ""
    Private _layout As String = ""
    Private _saleschannel As String = ""
    Private _taxcode As String = ""
    Private _jobtype As String = ""
    Private _department As String = ""
    Private _usercode As String = ""
    ''' <summary>
    ''' GetSubOrderInfo never assigns this field, so it keeps its earlier value across loads.
    ''' CreateSubOrder sets it to "X" after the user confirms a credit warning, and the value then
    ''' stays on the instance for every later create or edit call.
    ''' </summary>
    Private _allowcreditnotice As String = ""
    ''' <summary>
    ''' Row holder returned by VisKobledeOrdrer. That method fills only ordrenr and fakturastatus,
    ''' so betaler, fakturatype and dato stay Nothing in every item it returns.
    ''' </summary>
    Public Class SubOrderItem
        Public ordrenr As String
        Public betaler As String
        Public fakturatype As String
        Public dato As String
        Public fakturastatus As String
    End Class
    ''' <summary>
    ''' The properties store and return values unchanged, with no validation or trimming. Whatever
    ''' is held here is sent unchanged as a char parameter by CreateSubOrder and EditSubOrder.
    ''' </summary>
    Public Property OrderId() As String
        Get
            Return _orderid
        End Get
        Set(ByVal value As String)
            _orderid = value
        End Set
    End Property
    Public Property Regnr() As String
        Get
            Return _regnr
        End Get
        Set(ByVal value As String)
            _regnr = value
        End Set
    End Property
    Public Property Payercustid() As String
        Get
            Return _payercustid
        End Get
        Set(ByVal value As String)
            _payercustid = value
        End Set
    End Property
    Public Property MaxPrice() As String
        Get
            Return _maxprice
        End Get
        Set(ByVal value As String)
            _maxprice = value
        End Set
    End Property
    Public Property IndividualShare() As String
        Get
            Return _individualshare
        End Get
        Set(ByVal value As String)
            _individualshare = value
        End Set
    End Property
    Public Property Invoicetype() As String
        Get
            Return _invoicetype
        End Get
        Set(ByVal value As String)
            _invoicetype = value
        End Set
    End Property
    Public Property Layout() As String
        Get
            Return _layout
        End Get
        Set(ByVal value As String)
            _layout = value
        End Set
    End Property
    Public Property Saleschannel() As String
        Get
            Return _saleschannel
        End Get
        Set(ByVal value As String)
            _saleschannel = value
        End Set
    End Property
    Public Property Taxcode() As String
        Get
            Return _taxcode
        End Get
        Set(ByVal value As String)
            _taxcode = value
        End Set
    End Property
    Public Property Jobtype() As String
        Get
            Return _jobtype
        End Get
        Set(ByVal value As String)
            _jobtype = value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return _department
        End Get
        Set(ByVal value As String)
            _department = value
        End Set
    End Property
    Public Property Usercode() As String
        Get
            Return _usercode
        End Get
        Set(ByVal value As String)
            _usercode = value
        End Set
    End Property
    Public Property AllowCreditnotice() As String
        Get
            Return _allowcreditnotice
        End Get
        Set(ByVal value As String)
            _allowcreditnotice = value
        End Set
    End Property
    ''' <summary>
    ''' Loads one sub-order into the instance. It sends orderid and empty values to dtp236r, copies
    ''' every output except the credit flag into the properties, and returns the trimmed return code
    ''' so the caller can judge the result. The properties are overwritten whatever code comes back.
    ''' </summary>
    Public Function GetSubOrderInfo(ByVal orderid As String, ByVal server As Server) As String
        Dim returncode As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                ' The fourteen ? markers are filled by position in the order of the Parameters.Add
                ' calls below, not in the order the parameters are declared. The create and edit
                ' calls must keep the same order.
                .CommandText = "call ixneRa.dtp236r(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim paraOrderId As New iDB2Parameter("ordrenr", CType(orderid, String))
                paraOrderId.Direction = ParameterDirection.InputOutput
                paraOrderId.iDB2DbType = iDB2DbType.iDB2Char
                ' These start empty and are InputOutput only so the procedure can return the
                ' stored values through them.
                Dim paraJobtype As New iDB2Parameter("jobtype", CType("", String))
                paraJobtype.Direction = ParameterDirection.InputOutput
                paraJobtype.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraDepartment As New iDB2Parameter("department", CType("", String))
                paraDepartment.Direction = ParameterDirection.InputOutput
                paraDepartment.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraUsercode As New iDB2Parameter("usercode", CType("", String))
                paraUsercode.Direction = ParameterDirection.InputOutput
                paraUsercode.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraAllowCreditnotice As New iDB2Parameter("allowcreditnotice", CType("", String))
                paraAllowCreditnotice.Direction = ParameterDirection.InputOutput
                paraAllowCreditnotice.iDB2DbType = iDB2DbType.iDB2Char
                ' The starting value "01" is what sets this call apart from CreateSubOrder ("22")
                ' and EditSubOrder ("21"). Those two send the same parameter layout.
                Dim paraReturcode As New iDB2Parameter("retur", CType("01", String))
                paraReturcode.Direction = ParameterDirection.InputOutput
                paraReturcode.iDB2DbType = iDB2DbType.iDB2Char

                Dim paraRegnr As New iDB2Parameter("regnr", CType("", String))
                Dim paraPayercustid As New iDB2Parameter("payerscustnr", CType("", String))
                Dim paraMaxPrice As New iDB2Parameter("maxprice", CType("", String))
                Dim paraIndividualShare As New iDB2Parameter("individualshare", CType("", String))
                Dim paraInvoicetype As New iDB2Parameter("invoicetype", CType("", String))
                Dim paraLayout As New iDB2Parameter("layout", CType("", String))
                Dim paraSaleschannel As New iDB2Parameter("saleschannel", CType("", String))
                Dim paraTaxcode As New iDB2Parameter("taxcode", CType("", String))

                paraRegnr.Direction = ParameterDirection.InputOutput
                paraRegnr.iDB2DbType = iDB2DbType.iDB2Char
                paraPayercustid.Direction = ParameterDirection.InputOutput
                paraPayercustid.iDB2DbType = iDB2DbType.iDB2Char
                paraMaxPrice.Direction = ParameterDirection.InputOutput
                paraMaxPrice.iDB2DbType = iDB2DbType.iDB2Char
                paraIndividualShare.Direction = ParameterDirection.InputOutput
                paraIndividualShare.iDB2DbType = iDB2DbType.iDB2Char
                paraInvoicetype.Direction = ParameterDirection.InputOutput
                paraInvoicetype.iDB2DbType = iDB2DbType.iDB2Char
                paraLayout.Direction = ParameterDirection.InputOutput
                paraLayout.iDB2DbType = iDB2DbType.iDB2Char
                paraSaleschannel.Direction = ParameterDirection.InputOutput
                paraSaleschannel.iDB2DbType = iDB2DbType.iDB2Char
                paraTaxcode.Direction = ParameterDirection.InputOutput
                paraTaxcode.iDB2DbType = iDB2DbType.iDB2Char


                ' Slot order: order number, regnr, payer, max price, individual share, invoice
                ' type, layout, sales channel, tax code, job type, department, user code, credit
                ' flag, return code.
                .Parameters.Add(paraOrderId)
                .Parameters.Add(paraRegnr)
                .Parameters.Add(paraPayercustid)
                .Parameters.Add(paraMaxPrice)
                .Parameters.Add(paraIndividualShare)
                .Parameters.Add(paraInvoicetype)
                .Parameters.Add(paraLayout)
                .Parameters.Add(paraSaleschannel)
                .Parameters.Add(paraTaxcode)
                .Parameters.Add(paraJobtype)
                .Parameters.Add(paraDepartment)
                .Parameters.Add(paraUsercode)
                .Parameters.Add(paraAllowCreditnotice)
                .Parameters.Add(paraReturcode)

                .ExecuteNonQuery()
                ' The outputs are read only after ExecuteNonQuery, because only then do the
                ' InputOutput parameters hold the procedure's values.
                returncode = paraReturcode.Value.ToString.Trim
                ' OrderId, Department, IndividualShare, Invoicetype, Jobtype and Layout are stored
                ' without Trim, so any char padding the procedure returns stays in them. That
                ' padding is sent back on create or edit, and text comparisons against these
                ' properties need Trim.
                Me.OrderId = paraOrderId.Value.ToString
                Me.Department = paraDepartment.Value.ToString

                Me.IndividualShare = paraIndividualShare.Value.ToString
                Me.Invoicetype = paraInvoicetype.Value.ToString
                Me.Jobtype = paraJobtype.Value.ToString
                Me.Layout = paraLayout.Value.ToString
                ' The remaining fields are trimmed. For example, a padded "1500   " becomes
                ' "1500".
                Me.MaxPrice = paraMaxPrice.Value.ToString.Trim
                Me.Payercustid = paraPayercustid.Value.ToString.Trim
                Me.Regnr = paraRegnr.Value.ToString.Trim
                Me.Saleschannel = paraSaleschannel.Value.ToString.Trim
                Me.Taxcode = paraTaxcode.Value.ToString.Trim
                Me.Usercode = paraUsercode.Value.ToString.Trim

            End With
        End Using
        Return returncode
    End Function
    ''' <summary>
    ''' Creates a sub-order from the current properties and returns the order number from the
    ''' procedure's output. The return code is not returned. Codes 62 to 70 each show a modal
    ''' message box, and any other code shows nothing, so the caller sees only the returned number.
    ''' </summary>
    Public Function CreateSubOrder(ByVal server As Server) As String
        ' Only an empty OrderId is rejected. The other properties are sent as they are, even when
        ' empty.
        If (Me.OrderId = "") Then
            Throw New Exception("Properties not set.")
        End If
        ' Set only when the user answers Yes to the code 62 prompt. It triggers one more create
        ' call after the command has been disposed.
        Dim allowTryAgain As Boolean = False
        Dim ordrenr As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp236r(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim paraOrderId As New iDB2Parameter("ordrenr", CType(Me.OrderId, String))
                paraOrderId.Direction = ParameterDirection.InputOutput
                paraOrderId.iDB2DbType = iDB2DbType.iDB2Char
                ' These parameter names differ from the ones in GetSubOrderInfo and EditSubOrder.
                ' With ? markers, the slot is set by the position in Parameters.Add, so the names
                ' do not change the binding.
                Dim paraJobtype As New iDB2Parameter("jobbtype", CType(Me.Jobtype, String))
                paraJobtype.Direction = ParameterDirection.InputOutput
                paraJobtype.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraDepartment As New iDB2Parameter("avdeling", CType(Me.Department, String))
                paraDepartment.Direction = ParameterDirection.InputOutput
                paraDepartment.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraUsercode As New iDB2Parameter("brukerkode", CType(Me.Usercode, String))
                paraUsercode.Direction = ParameterDirection.InputOutput
                paraUsercode.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraAllowCreditnotice As New iDB2Parameter("tillatkredittadvarsel", CType(Me.AllowCreditnotice, String))
                paraAllowCreditnotice.Direction = ParameterDirection.InputOutput
                paraAllowCreditnotice.iDB2DbType = iDB2DbType.iDB2Char
                ' "22" is the starting code for this call, against "01" for reading and "21" for
                ' editing.
                Dim paraReturcode As New iDB2Parameter("retur", CType("22", String))
                paraReturcode.Direction = ParameterDirection.InputOutput
                paraReturcode.iDB2DbType = iDB2DbType.iDB2Char

                Dim paraRegnr As New iDB2Parameter("regnr", CType(Me.Regnr, String))
                Dim paraPayercustid As New iDB2Parameter("betaler", CType(Me.Payercustid, String))
                Dim paraMaxPrice As New iDB2Parameter("makspris", CType(Me.MaxPrice, String))
                Dim paraIndividualShare As New iDB2Parameter("egenandel", CType(Me.IndividualShare, String))
                Dim paraInvoicetype As New iDB2Parameter("fakturatype", CType(Me.Invoicetype, String))
                Dim paraLayout As New iDB2Parameter("layout", CType(Me.Layout, String))
                Dim paraSaleschannel As New iDB2Parameter("salgskanal", CType(Me.Saleschannel, String))
                Dim paraTaxcode As New iDB2Parameter("momskode", CType(Me.Taxcode, String))

                paraRegnr.Direction = ParameterDirection.InputOutput
                paraRegnr.iDB2DbType = iDB2DbType.iDB2Char
                paraPayercustid.Direction = ParameterDirection.InputOutput
                paraPayercustid.iDB2DbType = iDB2DbType.iDB2Char
                paraMaxPrice.Direction = ParameterDirection.InputOutput
                paraMaxPrice.iDB2DbType = iDB2DbType.iDB2Char
                paraIndividualShare.Direction = ParameterDirection.InputOutput
                paraIndividualShare.iDB2DbType = iDB2DbType.iDB2Char
                paraInvoicetype.Direction = ParameterDirection.InputOutput
                paraInvoicetype.iDB2DbType = iDB2DbType.iDB2Char
                paraLayout.Direction = ParameterDirection.InputOutput
                paraLayout.iDB2DbType = iDB2DbType.iDB2Char
                paraSaleschannel.Direction = ParameterDirection.InputOutput
                paraSaleschannel.iDB2DbType = iDB2DbType.iDB2Char
                paraTaxcode.Direction = ParameterDirection.InputOutput
                paraTaxcode.iDB2DbType = iDB2DbType.iDB2Char

                .Parameters.Add(paraOrderId)
                .Parameters.Add(paraRegnr)
                .Parameters.Add(paraPayercustid)
                .Parameters.Add(paraMaxPrice)
                .Parameters.Add(paraIndividualShare)
                .Parameters.Add(paraInvoicetype)
                .Parameters.Add(paraLayout)
                .Parameters.Add(paraSaleschannel)
                .Parameters.Add(paraTaxcode)
                .Parameters.Add(paraJobtype)
                .Parameters.Add(paraDepartment)
                .Parameters.Add(paraUsercode)
                .Parameters.Add(paraAllowCreditnotice)
                .Parameters.Add(paraReturcode)

                .ExecuteNonQuery()
                ' Each branch trims the output before comparing, so padding from the char
                ' parameter does not stop a match.
                If paraReturcode.Value.ToString.Trim = "62" Then
                    ' Code 62 is the only case that offers a retry. Yes sets AllowCreditnotice to
                    ' "X" and marks a retry. No shows a second message and ends without a retry.
                    If MsgBox("OBS. Kunde har en kredittanmerkning. Vil du likevel fortsette?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Kredittadvarsel") = MsgBoxResult.Yes Then
                        Me.AllowCreditnotice = "X"
                        allowTryAgain = True
                    Else
                        MsgBox("Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Kredittadvarsel")
                    End If
                ElseIf paraReturcode.Value.ToString.Trim = "63" Then
                    ' Codes 63 to 70 show a message box and end the call without a retry. The
                    ' method still returns whatever order number the procedure left in its output
                    ' parameter.
                    MsgBox("Ordre kunne ikke opprettes pga kredittstopp.", MsgBoxStyle.Critical, "Kredittadvarsel")
                ElseIf paraReturcode.Value.ToString.Trim = "64" Then
                    MsgBox("Feil fakturatype. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Fakturatype")
                ElseIf paraReturcode.Value.ToString.Trim = "65" Then
                    MsgBox("Feil i layoutkode. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Fakturalayout")
                ElseIf paraReturcode.Value.ToString.Trim = "66" Then
                    MsgBox("Feil salgskanal. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Salgskanal")
                ElseIf paraReturcode.Value.ToString.Trim = "67" Then
                    MsgBox("Feil i mvakode. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Mvakode")
                ElseIf paraReturcode.Value.ToString.Trim = "68" Then
                    MsgBox("Feil i arbeidstype. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Arbeidstype")
                ElseIf paraReturcode.Value.ToString.Trim = "69" Then
                    MsgBox("Feil i avdeling. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Avdeling")
                ElseIf paraReturcode.Value.ToString.Trim = "70" Then
                    MsgBox("Feil i brukerkode. Underordre ble ikke opprettet.", MsgBoxStyle.Information, "Brukerkode")
                End If

                ' Read whatever return code came back, including the error codes above.
                ordrenr = paraOrderId.Value.ToString
            End With
        End Using
        ' The retry runs a new call with the same properties, now with the credit flag "X", and
        ' its result replaces ordrenr. If that call returns 62 again, the user is prompted again,
        ' and each Yes adds another nested call.
        If allowTryAgain Then
            ordrenr = CreateSubOrder(server)
        End If
        Return ordrenr
    End Function
    ''' <summary>
    ''' Sends the current properties to dtp236r with starting code "21" and returns the order number
    ''' from the output parameter. Unlike CreateSubOrder, it does not inspect the return code and
    ''' shows no messages, so the outcome is not reported to the caller.
    ''' </summary>
    Public Function EditSubOrder(ByVal server As Server) As String
        If (Me.OrderId = "") Then
            Throw New Exception("Properties not set.")
        End If
        Dim ordrenr As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp236r(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim paraOrderId As New iDB2Parameter("ordrenr", CType(Me.OrderId, String))
                paraOrderId.Direction = ParameterDirection.InputOutput
                paraOrderId.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraJobtype As New iDB2Parameter("jobtype", CType(Me.Jobtype, String))
                paraJobtype.Direction = ParameterDirection.InputOutput
                paraJobtype.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraDepartment As New iDB2Parameter("department", CType(Me.Department, String))
                paraDepartment.Direction = ParameterDirection.InputOutput
                paraDepartment.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraUsercode As New iDB2Parameter("usercode", CType(Me.Usercode, String))
                paraUsercode.Direction = ParameterDirection.InputOutput
                paraUsercode.iDB2DbType = iDB2DbType.iDB2Char
                Dim paraAllowCreditnotice As New iDB2Parameter("allowcreditnotice", CType(Me.AllowCreditnotice, String))
                paraAllowCreditnotice.Direction = ParameterDirection.InputOutput
                paraAllowCreditnotice.iDB2DbType = iDB2DbType.iDB2Char
                ' "21" is what separates this call from reading ("01") and creating ("22"). The
                ' parameter layout is the same in all three.
                Dim paraReturcode As New iDB2Parameter("retur", CType("21", String))
                paraReturcode.Direction = ParameterDirection.InputOutput
                paraReturcode.iDB2DbType = iDB2DbType.iDB2Char

                Dim paraRegnr As New iDB2Parameter("regnr", CType(Me.Regnr, String))
                Dim paraPayercustid As New iDB2Parameter("payerscustnr", CType(Me.Payercustid, String))
                Dim paraMaxPrice As New iDB2Parameter("maxprice", CType(Me.MaxPrice, String))
                Dim paraIndividualShare As New iDB2Parameter("individualshare", CType(Me.IndividualShare, String))
                Dim paraInvoicetype As New iDB2Parameter("invoicetype", CType(Me.Invoicetype, String))
                Dim paraLayout As New iDB2Parameter("layout", CType(Me.Layout, String))
                Dim paraSaleschannel As New iDB2Parameter("saleschannel", CType(Me.Saleschannel, String))
                Dim paraTaxcode As New iDB2Parameter("taxcode", CType(Me.Taxcode, String))

                paraRegnr.Direction = ParameterDirection.InputOutput
                paraRegnr.iDB2DbType = iDB2DbType.iDB2Char
                paraPayercustid.Direction = ParameterDirection.InputOutput
                paraPayercustid.iDB2DbType = iDB2DbType.iDB2Char
                paraMaxPrice.Direction = ParameterDirection.InputOutput
                paraMaxPrice.iDB2DbType = iDB2DbType.iDB2Char
                paraIndividualShare.Direction = ParameterDirection.InputOutput
                paraIndividualShare.iDB2DbType = iDB2DbType.iDB2Char
                paraInvoicetype.Direction = ParameterDirection.InputOutput
                paraInvoicetype.iDB2DbType = iDB2DbType.iDB2Char
                paraLayout.Direction = ParameterDirection.InputOutput
                paraLayout.iDB2DbType = iDB2DbType.iDB2Char
                paraSaleschannel.Direction = ParameterDirection.InputOutput
                paraSaleschannel.iDB2DbType = iDB2DbType.iDB2Char
                paraTaxcode.Direction = ParameterDirection.InputOutput
                paraTaxcode.iDB2DbType = iDB2DbType.iDB2Char


                .Parameters.Add(paraOrderId)
                .Parameters.Add(paraRegnr)
                .Parameters.Add(paraPayercustid)
                .Parameters.Add(paraMaxPrice)
                .Parameters.Add(paraIndividualShare)
                .Parameters.Add(paraInvoicetype)
                .Parameters.Add(paraLayout)
                .Parameters.Add(paraSaleschannel)
                .Parameters.Add(paraTaxcode)
                .Parameters.Add(paraJobtype)
                .Parameters.Add(paraDepartment)
                .Parameters.Add(paraUsercode)
                .Parameters.Add(paraAllowCreditnotice)
                .Parameters.Add(paraReturcode)

                .ExecuteNonQuery()
                ' The properties are not refreshed from the outputs. Only the order number is read
                ' back.
                ordrenr = paraOrderId.Value.ToString
            End With
        End Using
        Return ordrenr
    End Function
    ''' <summary>
    ''' Returns the trimmed order numbers from the first column of dtp036r's result set for the main
    ''' order's id, leaving out the main order itself. Rows keep the order the procedure returns
    ''' them in, and the list is empty when no other rows come back.
    ''' </summary>
    Public Function GetSubOrders(ByVal mainOrder As OrderJournal, ByVal server As Server) As List(Of String)
        Dim ret As New List(Of String)
        Using cmd As New iDB2Command

            With cmd
                ' A CommandTimeout of 0 sets no time limit, so a slow procedure blocks this call
                ' until it finishes.
                .CommandTimeout = 0
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp036r(?)"
                ' The parameter is declared InputOutput, but only the result set is read. Its
                ' output value is ignored.
                Dim paraOrdernr As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                paraOrdernr.Direction = ParameterDirection.InputOutput
                paraOrdernr.Value = mainOrder.OrderId
                .Parameters.Add(paraOrdernr)
            End With

            Dim reader As iDB2DataReader
            ' The first column is read by position. Its name is not used.
            reader = cmd.ExecuteReader()
            While reader.Read
                ' Both sides are trimmed before comparing. For example, with main order "1234500"
                ' and rows "1234500 ", "1234501" and "1234502", the result is "1234501" and
                ' "1234502".
                If Not reader(0).ToString.Trim = mainOrder.OrderId.Trim Then
                    ret.Add(reader(0).ToString.Trim)
                End If
            End While
            ' The reader is closed before the Using block disposes the command that produced it.
            reader.Close()
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Works like GetSubOrders, taking a plain order number. Each kept row becomes a SubOrderItem
    ''' holding the first column as ordrenr and the second as fakturastatus.
    ''' </summary>
    Public Function VisKobledeOrdrer(ByVal ordrenr As String, ByVal server As Server) As List(Of SubOrderItem)
        Dim ret As New List(Of SubOrderItem)
        Using cmd As New iDB2Command
            With cmd
                .CommandTimeout = 0
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp036r(?)"
                Dim paraOrdernr As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                paraOrdernr.Direction = ParameterDirection.InputOutput
                paraOrdernr.Value = ordrenr
                .Parameters.Add(paraOrdernr)
            End With

            Dim reader As iDB2DataReader
            reader = cmd.ExecuteReader()
            While reader.Read
                ' Both sides are trimmed, so the queried order is left out even if either value is
                ' padded.
                If Not reader(0).ToString.Trim = ordrenr.Trim Then
                    Dim item As New SubOrderItem
                    With item
                        .ordrenr = reader(0).ToString.Trim
                        ' The second column is read by position. The result set must have at least
                        ' two columns, or this read fails.
                        .fakturastatus = reader(1).ToString.Trim
                    End With
                    ret.Add(item)
                End If
            End While
            reader.Close()
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Builds the main order number by replacing the last two characters of the trimmed id with
    ''' "00". It lists every order dtp036r returns for that main order, except the id that was
    ''' passed in. When orderid is a sub-order, the main "…00" order is part of the result.
    ''' </summary>
    Public Function GetRelatedOrders(ByVal orderid As String, ByVal server As Server) As List(Of String)
        ' For example, "1234501" becomes "1234500", and "1234500" stays "1234500". A Nothing
        ' orderid throws from Trim. A trimmed id shorter than two characters makes Substring throw
        ' ArgumentOutOfRangeException.
        Dim orgOrderId As String = orderid.Trim.Substring(0, orderid.Trim.Length - 2) & "00"
        Dim ret As New List(Of String)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                ' No CommandTimeout is set here, so the provider's default limit applies, unlike
                ' the other two list methods.
                .CommandText = "call ixneRa.dtp036r(?)"
                Dim paraOrdernr As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                paraOrdernr.Direction = ParameterDirection.InputOutput
                paraOrdernr.Value = orgOrderId
                .Parameters.Add(paraOrdernr)
            End With

            Dim reader As iDB2DataReader
            reader = cmd.ExecuteReader()
            While reader.Read
                ' Each row is trimmed, but orderid is compared exactly as passed. For example,
                ' with "1234501" and rows "1234500", "1234501" and "1234502", the result is
                ' "1234500" and "1234502".
                If Not reader(0).ToString.Trim = orderid Then
                    ret.Add(reader(0).ToString.Trim)
                End If
            End While
            reader.Close()
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Sends the order as the source to dtp235r with starting code "01", blank target and blank
    ''' code, and returns the trimmed VAT amount output. The return code is not inspected.
    ''' </summary>
    Public Shared Function GetTransferInfo(ByVal orderId As String, ByVal server As Server) As String
        Dim ret As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp235r(?,?,?,?,?)"

                Dim pOrdreFra As New iDB2Parameter("ordreFra", CType(orderId, String))
                Dim pOrdreTil As New iDB2Parameter("ordreTil", CType("", String))
                Dim pMomsbelop As New iDB2Parameter("momsbelop", CType("", String))
                Dim pOverforingskode As New iDB2Parameter("overforingskode", CType("", String))
                Dim pReturkode As New iDB2Parameter("returkode", CType("01", String))
                ' The directions and types are set inside the block, but only the Add order fixes
                ' the slots: from, to, amount, transfer code, return code.
                With .Parameters
                    pOrdreFra.Direction = ParameterDirection.InputOutput
                    pOrdreFra.iDB2DbType = iDB2DbType.iDB2Char
                    pOrdreTil.Direction = ParameterDirection.InputOutput
                    pOrdreTil.iDB2DbType = iDB2DbType.iDB2Char
                    pMomsbelop.Direction = ParameterDirection.InputOutput
                    pMomsbelop.iDB2DbType = iDB2DbType.iDB2Char
                    pOverforingskode.Direction = ParameterDirection.InputOutput
                    pOverforingskode.iDB2DbType = iDB2DbType.iDB2Char
                    pReturkode.Direction = ParameterDirection.InputOutput
                    pReturkode.iDB2DbType = iDB2DbType.iDB2Char

                    .Add(pOrdreFra)
                    .Add(pOrdreTil)
                    .Add(pMomsbelop)
                    .Add(pOverforingskode)
                    .Add(pReturkode)
                End With
                .ExecuteNonQuery()
                ' Only the amount output is used. The target order and return code outputs are
                ' discarded.
                ret = pMomsbelop.Value.ToString.Trim
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Makes the same call as GetTransferInfo, with the same inputs and starting code "01". It
    ''' returns the trimmed target order output instead of the amount.
    ''' </summary>
    Public Shared Function MvaFlyttetFraInfo(ByVal ordrenr As String, ByVal server As Server) As String
        Dim ret As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp235r(?,?,?,?,?)"

                Dim pOrdreFra As New iDB2Parameter("ordreFra", CType(ordrenr, String))
                Dim pOrdreTil As New iDB2Parameter("ordreTil", CType("", String))
                Dim pMomsbelop As New iDB2Parameter("momsbelop", CType("", String))
                Dim pOverforingskode As New iDB2Parameter("overforingskode", CType("", String))
                Dim pReturkode As New iDB2Parameter("returkode", CType("01", String))
                With .Parameters
                    pOrdreFra.Direction = ParameterDirection.InputOutput
                    pOrdreFra.iDB2DbType = iDB2DbType.iDB2Char
                    pOrdreTil.Direction = ParameterDirection.InputOutput
                    pOrdreTil.iDB2DbType = iDB2DbType.iDB2Char
                    pMomsbelop.Direction = ParameterDirection.InputOutput
                    pMomsbelop.iDB2DbType = iDB2DbType.iDB2Char
                    pOverforingskode.Direction = ParameterDirection.InputOutput
                    pOverforingskode.iDB2DbType = iDB2DbType.iDB2Char
                    pReturkode.Direction = ParameterDirection.InputOutput
                    pReturkode.iDB2DbType = iDB2DbType.iDB2Char

                    .Add(pOrdreFra)
                    .Add(pOrdreTil)
                    .Add(pMomsbelop)
                    .Add(pOverforingskode)
                    .Add(pReturkode)
                End With
                .ExecuteNonQuery()

                ' Reading the target slot here, rather than the amount slot, is the only
                ' difference from GetTransferInfo.
                ret = pOrdreTil.Value.ToString.Trim
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Calls dtp235r with transfer code "F" and starting code "23", and returns the trimmed return
    ''' code. The target order comes first in this signature and the source second, the reverse of
    ''' TranserTaxes, so callers must pass the arguments in that order.
    ''' </summary>
    Public Shared Function AngreMvaFlytting(ByVal tilordrenr As String, ByVal fraordrenr As String, ByVal server As Server) As String
        Dim ret As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp235r(?,?,?,?,?)"

                Dim pOrdreFra As New iDB2Parameter("ordreFra", CType(fraordrenr, String))
                Dim pOrdreTil As New iDB2Parameter("ordreTil", CType(tilordrenr, String))
                Dim pMomsbelop As New iDB2Parameter("momsbelop", CType("", String))
                ' "F" is also sent by TranserTaxes. The starting code "23" is what sets this call
                ' apart from that one ("21").
                Dim pOverforingskode As New iDB2Parameter("overforingskode", CType("F", String))
                Dim pReturkode As New iDB2Parameter("returkode", CType("23", String))
                With .Parameters
                    pOrdreFra.Direction = ParameterDirection.InputOutput
                    pOrdreFra.iDB2DbType = iDB2DbType.iDB2Char
                    pOrdreTil.Direction = ParameterDirection.InputOutput
                    pOrdreTil.iDB2DbType = iDB2DbType.iDB2Char
                    pMomsbelop.Direction = ParameterDirection.InputOutput
                    pMomsbelop.iDB2DbType = iDB2DbType.iDB2Char
                    pOverforingskode.Direction = ParameterDirection.InputOutput
                    pOverforingskode.iDB2DbType = iDB2DbType.iDB2Char
                    pReturkode.Direction = ParameterDirection.InputOutput
                    pReturkode.iDB2DbType = iDB2DbType.iDB2Char

                    .Add(pOrdreFra)
                    .Add(pOrdreTil)
                    .Add(pMomsbelop)
                    .Add(pOverforingskode)
                    .Add(pReturkode)
                End With
                .ExecuteNonQuery()
                ' The return code is returned as text. Interpreting it is left to the caller.
                ret = pReturkode.Value.ToString.Trim
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Moves an amount from one order to another by calling dtp235r with transfer code "F" and
    ''' starting code "21". It returns the trimmed return code, which is the only result the caller
    ''' gets.
    ''' </summary>
    Public Shared Function TranserTaxes(ByVal fromOrderId As String, ByVal toOrderId As String, ByVal sum As String, ByVal server As Server) As String
        Dim ret As String = ""
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp235r(?,?,?,?,?)"

                Dim pOrdreFra As New iDB2Parameter("ordreFra", CType(fromOrderId, String))
                Dim pOrdreTil As New iDB2Parameter("ordreTil", CType(toOrderId, String))
                ' The amount is sent exactly as the caller formats it. No parsing, rounding or
                ' decimal conversion happens here.
                Dim pMomsbelop As New iDB2Parameter("momsbelop", CType(sum, String))
                Dim pOverforingskode As New iDB2Parameter("overforingskode", CType("F", String))
                Dim pReturkode As New iDB2Parameter("returkode", CType("21", String))
                With .Parameters
                    pOrdreFra.Direction = ParameterDirection.InputOutput
                    pOrdreFra.iDB2DbType = iDB2DbType.iDB2Char
                    pOrdreTil.Direction = ParameterDirection.InputOutput
                    pOrdreTil.iDB2DbType = iDB2DbType.iDB2Char
                    pMomsbelop.Direction = ParameterDirection.InputOutput
                    pMomsbelop.iDB2DbType = iDB2DbType.iDB2Char
                    pOverforingskode.Direction = ParameterDirection.InputOutput
                    pOverforingskode.iDB2DbType = iDB2DbType.iDB2Char
                    pReturkode.Direction = ParameterDirection.InputOutput
                    pReturkode.iDB2DbType = iDB2DbType.iDB2Char

                    .Add(pOrdreFra)
                    .Add(pOrdreTil)
                    .Add(pMomsbelop)
                    .Add(pOverforingskode)
                    .Add(pReturkode)
                End With
                .ExecuteNonQuery()
                ' Only the return code is read back. Any change the procedure makes to the amount
                ' or order outputs is ignored.
                ret = pReturkode.Value.ToString.Trim

            End With
        End Using
        Return ret
    End Function
End Class
End Namespace
