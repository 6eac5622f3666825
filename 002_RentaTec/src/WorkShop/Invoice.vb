' Keeps one order's invoice data as strings and drives printing through stored procedures on an
' IBM i server, using the IBM iSeries DB2 .NET provider. GetPrintCopy and PrintCopy both call
' ixneRa.dtp254cl for this instance's Ordernr. GetPrintCopy reads a form, printer and drawer back
' into a new Invoice, and PrintCopy sends a form, printer and drawer with a different seeded
' return code and shows a message box when the result is not "00". Print and PrintTest pass
' sixteen properties to ixneRa.dtp225cl and return only the trimmed return code. All four methods
' use the connection from the given server without opening it, so that connection must already be
' open.
Namespace WorkShop
Public Class Invoice
    ''' <summary>
    ''' Every value, including the dates, times and the amount, is held as a string and passed
    ''' unchanged as a CHAR parameter, so any formatting the procedures expect must be done before
    ''' Print or PrintTest is called.
    ''' </summary>
    Private _ordernr As String
    Private _orderdate As String
    Private _cost As String
    Private _orderstatus As String
    Private _invoicetype As String
    Private _formular_invoice As String
    Private _copies As String
    ''' <summary>
    ''' Set by GetPrintCopy from the procedure's form output, and sent as formular_kopi by Print and
    ''' PrintTest.
    ''' </summary>
    Private _formular_copy As String
    ''' <summary>
    ''' Set by GetPrintCopy from the printerid output, and sent as skriverid by Print and PrintTest.
    ''' </summary>
    Private _printerid As String
    Private _invoicedate As String
    Private _terminaldate As String
    Private _terminaltime As String
    Private _regnr As String
    Private _regnrdescription As String
    Private _payerscustid As String
    Private _payersname As String
    ''' <summary>
    ''' Only GetPrintCopy sets this, from the skuff output. Print and PrintTest have no slot for it,
    ''' so a drawer reaches the server only through the drawer argument of PrintCopy.
    ''' </summary>
    Private _drawer As String
    Public Property Ordernr() As String
        Get
            Return _ordernr
        End Get
        Set(ByVal value As String)
            _ordernr = value
        End Set
    End Property
    Public Property Orderdate() As String
        Get
            Return _orderdate
        End Get
        Set(ByVal value As String)
            _orderdate = value
        End Set
    End Property
    Public Property Cost() As String
        Get
            Return _cost
        End Get
        Set(ByVal value As String)
            _cost = value
        End Set
    End Property
    Public Property Orderstatus() As String
        Get
            Return _orderstatus
        End Get
        Set(ByVal value As String)
            _orderstatus = value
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
    Public Property Formular_invoice() As String
        Get
            Return _formular_invoice
        End Get
        Set(ByVal value As String)
            _formular_invoice = value
        End Set
    End Property
    Public Property Copies() As String
        Get
            Return _copies
        End Get
        Set(ByVal value As String)
            _copies = value
        End Set
    End Property
    Public Property Formular_copy() As String
        Get
            Return _formular_copy
        End Get
        Set(ByVal value As String)
            _formular_copy = value
        End Set
    End Property
    Public Property PrinterID() As String
        Get
            Return _printerid
        End Get
        Set(ByVal value As String)
            _printerid = value
        End Set
    End Property
    Public Property Invoicedate() As String
        Get
            Return _invoicedate
        End Get
        Set(ByVal value As String)
            _invoicedate = value
        End Set
    End Property
    Public Property Terminaldate() As String
        Get
            Return _terminaldate
        End Get
        Set(ByVal value As String)
            _terminaldate = value
        End Set
    End Property
    Public Property Terminaltime() As String
        Get
            Return _terminaltime
        End Get
        Set(ByVal value As String)
            _terminaltime = value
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
    Public Property RegnrDescription As Object
        Get
            Return _regnrdescription
        End Get
        Set(ByVal value As Object)
            _regnrdescription = value
        End Set
    End Property
    Public Property Payerscustid() As String
        Get
            Return _payerscustid
        End Get
        Set(ByVal value As String)
            _payerscustid = value
        End Set
    End Property
    Public Property Payersname() As String
        Get
            Return _payersname
        End Get
        Set(ByVal value As String)
            _payersname = value
        End Set
    End Property
    Public Property Drawer() As String
        Get
            Return _drawer
        End Get
        Set(ByVal value As String)
            _drawer = value
        End Set
    End Property

    ''' <summary>
    ''' Asks ixneRa.dtp254cl for the copy settings of this instance's Ordernr and returns them in a
    ''' new Invoice. Only Ordernr, Formular_copy, PrinterID and Drawer are filled on the result. Its
    ''' other properties stay Nothing, and this instance is not modified.
    ''' </summary>
    Function GetPrintCopy(ByVal server As Iseries.Server) As Invoice
        Dim xinvoice As New Invoice
        ' The Using block disposes the command at End Using, so every output value has to be read
        ' inside it, as the assignments below do.
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
            cmd.Connection = server.Connection
            ' The five markers are positional: they are filled in the order the parameters are
            ' added further down, not by the names given to the parameters.
            cmd.CommandText = "call ixneRa.dtp254cl(?,?,?,?,?)"
            Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ' Each parameter is InputOutput, so the procedure can read the seeded value and write
            ' its result back into the same slot.
            ordrenr.Direction = ParameterDirection.InputOutput
            ordrenr.Value = Ordernr
            Dim formular As New IBM.Data.DB2.iSeries.iDB2Parameter("formular", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            formular.Direction = ParameterDirection.InputOutput
            ' Form, printer and drawer are sent empty, and their values come back from the call.
            formular.Value = ""
            Dim xprinterid As New IBM.Data.DB2.iSeries.iDB2Parameter("printerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            xprinterid.Direction = ParameterDirection.InputOutput
            xprinterid.Value = ""
            Dim skuff As New IBM.Data.DB2.iSeries.iDB2Parameter("skuff", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skuff.Direction = ParameterDirection.InputOutput
            skuff.Value = ""
            Dim returkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            ' Seeded with "01", while PrintCopy calls the same procedure seeded with "06". The
            ' procedure can overwrite this slot.
            returkode.Value = "01"
            cmd.Parameters.Add(ordrenr)
            cmd.Parameters.Add(formular)
            cmd.Parameters.Add(xprinterid)
            cmd.Parameters.Add(skuff)
            cmd.Parameters.Add(returkode)
            ' After ExecuteNonQuery returns, the Value of each InputOutput parameter holds what
            ' the procedure wrote back. If the call fails it throws, and no Invoice is returned.
            cmd.ExecuteNonQuery()
            ' CHAR output is padded with trailing blanks up to the parameter width, so each value
            ' is trimmed; for example "ABC   " is stored as "ABC". Ordernr is also taken from the
            ' output, so the result carries the procedure's copy of the order number.
            xinvoice.Ordernr = ordrenr.Value.ToString.Trim
            xinvoice.Formular_copy = formular.Value.ToString.Trim
            xinvoice.PrinterID = xprinterid.Value.ToString.Trim
            xinvoice.Drawer = skuff.Value.ToString.Trim
        End Using
        Return xinvoice
    End Function

    ''' <summary>
    ''' Sends this instance's Ordernr and the given form, printer and drawer to ixneRa.dtp254cl,
    ''' then returns the trimmed return code. Any code other than "00" also raises a modal error box
    ''' before the method returns.
    ''' </summary>
    Function PrintCopy(ByVal formular As String, ByVal printerid As String, ByVal drawer As String, ByVal server As Iseries.Server) As String
        Dim res As String = ""
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp254cl(?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ordrenr.Direction = ParameterDirection.InputOutput
            ' The order number comes from this instance, not from an argument, so Ordernr must be
            ' set on the object before this is called.
            ordrenr.Value = Ordernr

            Dim xformular As New IBM.Data.DB2.iSeries.iDB2Parameter("formular", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            xformular.Direction = ParameterDirection.InputOutput
            xformular.Value = formular

            Dim xprinterid As New IBM.Data.DB2.iSeries.iDB2Parameter("printerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            xprinterid.Direction = ParameterDirection.InputOutput
            xprinterid.Value = printerid

            Dim skuff As New IBM.Data.DB2.iSeries.iDB2Parameter("skuff", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skuff.Direction = ParameterDirection.InputOutput
            skuff.Value = drawer


            Dim returkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            ' Seeded with "06" where GetPrintCopy seeds "01". The procedure writes its result code
            ' into this same parameter.
            returkode.Value = "06"

            ' The Add order decides which marker each value fills, so it has to stay the same as
            ' in GetPrintCopy: order number, form, printer, drawer, then return code.
            cmd.Parameters.Add(ordrenr)
            cmd.Parameters.Add(xformular)
            cmd.Parameters.Add(xprinterid)
            cmd.Parameters.Add(skuff)
            cmd.Parameters.Add(returkode)
            cmd.ExecuteNonQuery()
            ' The code is trimmed before the comparison, so blank padding from the CHAR output
            ' cannot make "00" compare unequal. MsgBox is modal, so the method waits until the
            ' user closes the box.
            If returkode.Value.ToString.Trim <> "00" Then
                MsgBox("Feil oppstod. Feilkode " & returkode.Value.ToString.Trim, MsgBoxStyle.Exclamation, "Utskriftsfeil")
            End If
            ' The code is returned whether or not the box was shown. For example, a returned "12"
            ' first shows "Feil oppstod. Feilkode 12" and then returns "12", while "00" returns
            ' silently.
            res = returkode.Value.ToString.Trim
        End Using

        Return res
    End Function

    ''' <summary>
    ''' Sends sixteen invoice properties plus a return code seeded with "06" to ixneRa.dtp225cl and
    ''' returns the trimmed code the procedure writes back. Unlike PrintCopy it shows no message, so
    ''' handling a failure code is left to the caller. Values the procedure writes into the other
    ''' InputOutput parameters are not copied back into this instance.
    ''' </summary>
    Function Print(ByVal server As Iseries.Server) As String
        Dim res As String = ""
        Dim xinvoice As New Invoice
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp225cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            ' Each parameter takes its value from the matching property when it is created, and is
            ' then typed as CHAR and made InputOutput. This is the reverse of the order
            ' GetPrintCopy uses to set type and value.
            Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", Ordernr)
            ordrenr.Direction = ParameterDirection.InputOutput
            ordrenr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim ordredato As New IBM.Data.DB2.iSeries.iDB2Parameter("ordredato", Orderdate)
            ordredato.Direction = ParameterDirection.InputOutput
            ordredato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim belop As New IBM.Data.DB2.iSeries.iDB2Parameter("belop", Cost)
            belop.Direction = ParameterDirection.InputOutput
            belop.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim ordrestatus As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrestatus", Orderstatus)
            ordrestatus.Direction = ParameterDirection.InputOutput
            ordrestatus.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim fakturatype As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturatype", Invoicetype)
            fakturatype.Direction = ParameterDirection.InputOutput
            fakturatype.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim formular_faktura As New IBM.Data.DB2.iSeries.iDB2Parameter("formular_faktura", Formular_invoice)
            formular_faktura.Direction = ParameterDirection.InputOutput
            formular_faktura.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim kopier As New IBM.Data.DB2.iSeries.iDB2Parameter("kopier", Copies)
            kopier.Direction = ParameterDirection.InputOutput
            kopier.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim formular_kopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formular_kopi", Formular_copy)
            formular_kopi.Direction = ParameterDirection.InputOutput
            formular_kopi.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim skriverid As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", PrinterID)
            skriverid.Direction = ParameterDirection.InputOutput
            skriverid.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim fakturadato As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", Invoicedate)
            fakturadato.Direction = ParameterDirection.InputOutput
            fakturadato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim forfallsdato As New IBM.Data.DB2.iSeries.iDB2Parameter("forfallsdato", Terminaldate)
            forfallsdato.Direction = ParameterDirection.InputOutput
            forfallsdato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim forfallstid As New IBM.Data.DB2.iSeries.iDB2Parameter("forfallstid", Terminaltime)
            forfallstid.Direction = ParameterDirection.InputOutput
            forfallstid.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim xregnr As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", Regnr)
            xregnr.Direction = ParameterDirection.InputOutput
            xregnr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim regnrbeskrivelse As New IBM.Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", RegnrDescription)
            regnrbeskrivelse.Direction = ParameterDirection.InputOutput
            regnrbeskrivelse.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim betalerskundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("betalerskundenr", Payerscustid)
            betalerskundenr.Direction = ParameterDirection.InputOutput
            betalerskundenr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim betalersnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("betalersnavn", Payersname)
            betalersnavn.Direction = ParameterDirection.InputOutput
            betalersnavn.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            ' Seeded with "06". PrintTest builds the same call and seeds "07" instead.
            Dim returkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", "06")
            returkode.Direction = ParameterDirection.InputOutput
            returkode.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            ' These Add calls fix which of the seventeen markers each value fills, so their order
            ' must match the parameter order of ixneRa.dtp225cl. Adding, removing or swapping a
            ' line moves every later value into a different slot.
            With cmd.Parameters
                .Add(ordrenr)
                .Add(ordredato)
                .Add(belop)
                .Add(ordrestatus)
                .Add(fakturatype)
                .Add(formular_faktura)
                .Add(kopier)
                .Add(formular_kopi)
                .Add(skriverid)
                .Add(fakturadato)
                .Add(forfallsdato)
                .Add(forfallstid)
                .Add(xregnr)
                .Add(regnrbeskrivelse)
                .Add(betalerskundenr)
                .Add(betalersnavn)
                .Add(returkode)
            End With
            ' If the procedure fails, this throws, and no return code is produced for the caller.
            cmd.ExecuteNonQuery()
            ' Only the return code is read back. Whatever the procedure writes into the other
            ' sixteen parameters is dropped when the command is disposed.
            res = returkode.Value.ToString.Trim
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Makes the same call as Print, with the same sixteen property values in the same parameter
    ''' order, and only the seeded return code differs. Like Print it returns the trimmed code
    ''' without showing a message, so a change to either parameter list has to be made in both
    ''' methods.
    ''' </summary>
    Function PrintTest(ByVal server As Iseries.Server) As String
        Dim res As String = ""
        Dim xinvoice As New Invoice
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp225cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", Ordernr)
            ordrenr.Direction = ParameterDirection.InputOutput
            ordrenr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim ordredato As New IBM.Data.DB2.iSeries.iDB2Parameter("ordredato", Orderdate)
            ordredato.Direction = ParameterDirection.InputOutput
            ordredato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim belop As New IBM.Data.DB2.iSeries.iDB2Parameter("belop", Cost)
            belop.Direction = ParameterDirection.InputOutput
            belop.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim ordrestatus As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrestatus", Orderstatus)
            ordrestatus.Direction = ParameterDirection.InputOutput
            ordrestatus.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim fakturatype As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturatype", Invoicetype)
            fakturatype.Direction = ParameterDirection.InputOutput
            fakturatype.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim formular_faktura As New IBM.Data.DB2.iSeries.iDB2Parameter("formular_faktura", Formular_invoice)
            formular_faktura.Direction = ParameterDirection.InputOutput
            formular_faktura.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim kopier As New IBM.Data.DB2.iSeries.iDB2Parameter("kopier", Copies)
            kopier.Direction = ParameterDirection.InputOutput
            kopier.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim formular_kopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formular_kopi", Formular_copy)
            formular_kopi.Direction = ParameterDirection.InputOutput
            formular_kopi.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim skriverid As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", PrinterID)
            skriverid.Direction = ParameterDirection.InputOutput
            skriverid.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim fakturadato As New IBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", Invoicedate)
            fakturadato.Direction = ParameterDirection.InputOutput
            fakturadato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim forfallsdato As New IBM.Data.DB2.iSeries.iDB2Parameter("forfallsdato", Terminaldate)
            forfallsdato.Direction = ParameterDirection.InputOutput
            forfallsdato.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim forfallstid As New IBM.Data.DB2.iSeries.iDB2Parameter("forfallstid", Terminaltime)
            forfallstid.Direction = ParameterDirection.InputOutput
            forfallstid.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim xregnr As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", Regnr)
            xregnr.Direction = ParameterDirection.InputOutput
            xregnr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim regnrbeskrivelse As New IBM.Data.DB2.iSeries.iDB2Parameter("regnrbeskrivelse", RegnrDescription)
            regnrbeskrivelse.Direction = ParameterDirection.InputOutput
            regnrbeskrivelse.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim betalerskundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("betalerskundenr", Payerscustid)
            betalerskundenr.Direction = ParameterDirection.InputOutput
            betalerskundenr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            Dim betalersnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("betalersnavn", Payersname)
            betalersnavn.Direction = ParameterDirection.InputOutput
            betalersnavn.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            ' This is the only line that differs from Print: the return code is seeded with "07"
            ' instead of "06".
            Dim returkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", "07")
            returkode.Direction = ParameterDirection.InputOutput
            returkode.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char
            With cmd.Parameters
                .Add(ordrenr)
                .Add(ordredato)
                .Add(belop)
                .Add(ordrestatus)
                .Add(fakturatype)
                .Add(formular_faktura)
                .Add(kopier)
                .Add(formular_kopi)
                .Add(skriverid)
                .Add(fakturadato)
                .Add(forfallsdato)
                .Add(forfallstid)
                .Add(xregnr)
                .Add(regnrbeskrivelse)
                .Add(betalerskundenr)
                .Add(betalersnavn)
                .Add(returkode)
            End With
            cmd.ExecuteNonQuery()
            res = returkode.Value.ToString.Trim
        End Using
        Return res
    End Function
End Class
End Namespace
