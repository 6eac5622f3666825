' Wraps IBM i program calls and one SQL update for a workshop order. The code runs an order
' through a save program, sets its payment code and invoice type, reads its invoice data, and
' adds, edits or deletes its text lines. Each method builds its own iDB2Command on the caller's
' server connection, binds character parameters in the order the called program expects, runs the
' command once and disposes of it. Most parameters are InputOutput, so the program can hand values
' back in them; ExecuteOrder and OrderInvoice read those values back, trimmed, into the caller's
' item or a new Invoice. The three text-line methods call the same program and choose the action
' with a code passed in the tenth parameter.
Imports IBM.Data.DB2.iSeries
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace WorkShop
    Partial Public Class WorkshopOrder

#Region "Ordre"

        ''' <summary>
        ''' Sends every field of ordersaveitem to the order program, then writes the program's
        ''' returned values back into the same item and maps its two-character return code to an
        ''' ExecuteOrderReturnCode. The caller's object is changed in place, so it reflects whatever
        ''' the program left in each parameter after the call.
        ''' </summary>
        Public Function ExecuteOrder(ByVal ordersaveitem As OrderSaveItem, ByVal server As Iseries.Server) As ExecuteOrderReturnCode
            ' Stays Success_00 unless the Select below matches a listed code, so "00", the
            ' untouched start value "02" or any unlisted code all come back as success.
            Dim ReturnValue As ExecuteOrderReturnCode = ExecuteOrderReturnCode.Success_00

            Using command As New iDB2Command

                With ordersaveitem
                    Dim parm_ordernr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    parm_ordernr.Direction = ParameterDirection.InputOutput
                    ' Every field goes out as a character value and comes back into the same
                    ' property, so the program can change the order number, statuses, dates and
                    ' texts the caller sent.
                    parm_ordernr.Value = .Ordernr


                    Dim parm_ordrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                    parm_ordrestatus.Direction = ParameterDirection.InputOutput
                    parm_ordrestatus.Value = .Orderstatus

                    Dim parm_delestatusA As New iDB2Parameter("delestatusA", iDB2DbType.iDB2Char)
                    parm_delestatusA.Direction = ParameterDirection.InputOutput
                    parm_delestatusA.Value = .PartstatusA

                    Dim parm_delestatusB As New iDB2Parameter("delestatusB", iDB2DbType.iDB2Char)
                    parm_delestatusB.Direction = ParameterDirection.InputOutput
                    parm_delestatusB.Value = .PartstatusB


                    Dim parm_TIDSTATUSTID As New iDB2Parameter("tidstatustid", iDB2DbType.iDB2Char)
                    parm_TIDSTATUSTID.Direction = ParameterDirection.InputOutput
                    parm_TIDSTATUSTID.Value = .TidstatusTID


                    Dim parm_TIDSTATUSTIDR As New iDB2Parameter("tidstatustidr", iDB2DbType.iDB2Char)
                    parm_TIDSTATUSTIDR.Direction = ParameterDirection.InputOutput
                    parm_TIDSTATUSTIDR.Value = .TidstatusTIDR

                    Dim parm_rekvisisjonsstatus As New iDB2Parameter("rekvisisjonsstatus", iDB2DbType.iDB2Char)
                    parm_rekvisisjonsstatus.Direction = ParameterDirection.InputOutput
                    parm_rekvisisjonsstatus.Value = .Rekvisjonstatus

                    ' Price travels as character text both ways; no numeric conversion is done
                    ' here, so its format is whatever the program and the item agree on.
                    Dim parm_beløp As New iDB2Parameter("beløp", iDB2DbType.iDB2Char)
                    parm_beløp.Direction = ParameterDirection.InputOutput
                    parm_beløp.Value = .Price

                    Dim parm_orderdato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                    parm_orderdato.Direction = ParameterDirection.InputOutput
                    parm_orderdato.Value = .Orderdate

                    Dim parm_Fakturatype As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                    parm_Fakturatype.Direction = ParameterDirection.InputOutput
                    parm_Fakturatype.Value = .Invoicetype

                    Dim parm_fakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                    parm_fakturadato.Direction = ParameterDirection.InputOutput
                    parm_fakturadato.Value = .Invoicedate

                    Dim parm_forfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                    parm_forfallsdato.Direction = ParameterDirection.InputOutput
                    parm_forfallsdato.Value = .Termindate

                    Dim parm_forfallsktid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                    parm_forfallsktid.Direction = ParameterDirection.InputOutput
                    parm_forfallsktid.Value = .Termintime

                    Dim parm_regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    parm_regnr.Direction = ParameterDirection.InputOutput
                    parm_regnr.Value = .Regnr

                    Dim parm_regnrbeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                    parm_regnrbeskrivelse.Direction = ParameterDirection.InputOutput
                    parm_regnrbeskrivelse.Value = .Regnrdesc

                    Dim parm_betalerkundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                    parm_betalerkundenr.Direction = ParameterDirection.InputOutput
                    parm_betalerkundenr.Value = .Payerscustid


                    Dim parm_kundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
                    parm_kundenavn.Direction = ParameterDirection.InputOutput
                    parm_kundenavn.Value = .Custname


                    Dim parm_smsMedBelop As New iDB2Parameter("smsMedBelop", iDB2DbType.iDB2Char)
                    parm_smsMedBelop.Direction = ParameterDirection.InputOutput
                    parm_smsMedBelop.Value = .SmsWithPrice


                    Dim parm_smsUtenBelop As New iDB2Parameter("smsUtenBelop", iDB2DbType.iDB2Char)
                    parm_smsUtenBelop.Direction = ParameterDirection.InputOutput
                    parm_smsUtenBelop.Value = .SmsWithoutPrice


                    Dim parm_returkode As New iDB2Parameter("returcode", iDB2DbType.iDB2Char)
                    parm_returkode.Direction = ParameterDirection.InputOutput
                    ' Start value for the program's return code. Trace: if the program writes
                    ' "51", the Select below gives OrderNotFound_51; if it leaves "02" in place,
                    ' no case matches and the method returns Success_00.
                    parm_returkode.Value = "02"

                    ' Parameters bind to the question marks by position, so this Add order must
                    ' match the program's parameter list exactly; swapping two lines would swap
                    ' the values the program sees.
                    With command.Parameters
                        .Add(parm_ordernr)
                        .Add(parm_ordrestatus)
                        .Add(parm_delestatusA)
                        .Add(parm_delestatusB)
                        .Add(parm_TIDSTATUSTID)
                        .Add(parm_TIDSTATUSTIDR)
                        .Add(parm_rekvisisjonsstatus)
                        .Add(parm_beløp)
                        .Add(parm_orderdato)
                        .Add(parm_Fakturatype)
                        .Add(parm_fakturadato)
                        .Add(parm_forfallsdato)
                        .Add(parm_forfallsktid)
                        .Add(parm_regnr)
                        .Add(parm_regnrbeskrivelse)
                        .Add(parm_betalerkundenr)
                        .Add(parm_kundenavn)
                        .Add(parm_smsMedBelop)
                        .Add(parm_smsUtenBelop)
                        .Add(parm_returkode)
                    End With
                    With command
                        ' Twenty markers, one per parameter added above; adding or removing a
                        ' parameter needs a matching change here.
                        .CommandText = "call ixneRa.dtp223cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                        ' The server's connection is used as given; this method neither opens nor
                        ' closes it.
                        .Connection = server.Connection
                        .ExecuteNonQuery()

                        ' Copy-back happens before the return code is examined, so the item is
                        ' overwritten even when the code reports an error. Trim removes the
                        ' padding that fixed-length character fields carry.
                        With ordersaveitem
                            .Custname = parm_kundenavn.Value.ToString.Trim
                            .Invoicedate = parm_fakturadato.Value.ToString.Trim
                            .Invoicetype = parm_Fakturatype.Value.ToString.Trim
                            .Orderdate = parm_orderdato.Value.ToString.Trim
                            .Ordernr = parm_ordernr.Value.ToString.Trim
                            .Orderstatus = parm_ordrestatus.Value.ToString.Trim
                            .PartstatusA = parm_delestatusA.Value.ToString.Trim
                            .PartstatusB = parm_delestatusB.Value.ToString.Trim
                            .Payerscustid = parm_betalerkundenr.Value.ToString.Trim
                            .Price = parm_beløp.Value.ToString.Trim
                            .Regnr = parm_regnr.Value.ToString.Trim
                            .Regnrdesc = parm_regnrbeskrivelse.Value.ToString.Trim
                            .Rekvisjonstatus = parm_rekvisisjonsstatus.Value.ToString.Trim
                            .SmsWithoutPrice = parm_smsUtenBelop.Value.ToString.Trim
                            .SmsWithPrice = parm_smsMedBelop.Value.ToString.Trim
                            .Termindate = parm_forfallsdato.Value.ToString.Trim
                            .Termintime = parm_forfallsktid.Value.ToString.Trim
                            .TidstatusTID = parm_TIDSTATUSTID.Value.ToString.Trim
                            .TidstatusTIDR = parm_TIDSTATUSTIDR.Value.ToString.Trim
                        End With
                    End With

                    ' Only these seven codes change the result. For example, "62" yields
                    ' WarningBPartsExists_62 instead of success, so callers must treat that value
                    ' as a warning and not as a plain failure if the order was still processed.
                    Select Case parm_returkode.Value.ToString.Trim
                        Case "32"
                            ReturnValue = ExecuteOrderReturnCode.EditNotAllowed_32
                        Case "51"
                            ReturnValue = ExecuteOrderReturnCode.OrderNotFound_51
                        Case "53"
                            ReturnValue = ExecuteOrderReturnCode.NotAllowed_53
                        Case "61"
                            ReturnValue = ExecuteOrderReturnCode.ParameterError_61
                        Case "62"
                            ReturnValue = ExecuteOrderReturnCode.WarningBPartsExists_62
                        Case "63"
                            ReturnValue = ExecuteOrderReturnCode.CannotExecute_63
                        Case "99"
                            ReturnValue = ExecuteOrderReturnCode.UnkownError_99

                    End Select

                End With
            End Using

            ' The command is already disposed here; only the mapped code leaves the method, and
            ' the data travels back through ordersaveitem.
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Writes a payment code straight into the order header table with an SQL update, bypassing
        ''' the called programs used elsewhere in this file.
        ''' </summary>
        Public Shared Sub SettBetalingstype(ByVal ordrenr As String, ByVal betalingskode As String, ByVal server As Iseries.Server)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
                With cmd
                    .Connection = server.Connection
                    ' The library comes from SystemSettings.LibPath at call time. PEK1FG is set on
                    ' every row whose PON2FG equals the order number; if no row matches, nothing
                    ' changes, and the affected-row count from ExecuteNonQuery is discarded.
                    .CommandText = "update " & SystemSettings.LibPath & ".GHEAD"" set PEK1FG=? where PON2FG=?"

                    Dim parm_betalingskode As New iDB2Parameter("betalingskode", iDB2DbType.iDB2Char)
                    ' A Nothing argument is sent as an empty string rather than as a null value.
                    parm_betalingskode.Value = If(betalingskode, "")

                    Dim parm_ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    parm_ordrenr.Value = If(ordrenr, "")

                    ' Positional binding: the payment code fills the SET marker and the order
                    ' number fills the WHERE marker, so these two Adds must stay in this order.
                    .Parameters.Add(parm_betalingskode)
                    .Parameters.Add(parm_ordrenr)
                    .ExecuteNonQuery()
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Asks the program to change the invoice type of one order. Nothing is read back after the
        ''' call, so the caller gets no indication of the outcome.
        ''' </summary>
        Public Overloads Shared Sub ChangeInvoicetype(ByVal ordernr As String, ByVal newInvoiceType As String, ByVal server As Iseries.Server)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
                With cmd
                    .CommandText = "call ixneRa.dtp251cl(?,?,?)"
                    .Connection = server.Connection

                    Dim parm_ordernr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    parm_ordernr.Direction = ParameterDirection.InputOutput
                    ' Passed as given, with no Nothing check, unlike in SettBetalingstype.
                    parm_ordernr.Value = ordernr

                    Dim parm_invoicetype As New iDB2Parameter("invoicetype", iDB2DbType.iDB2Char)
                    parm_invoicetype.Direction = ParameterDirection.InputOutput
                    parm_invoicetype.Value = newInvoiceType


                    Dim parm_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    parm_returkode.Direction = ParameterDirection.InputOutput
                    ' Start value of the return parameter; the method never reads it after
                    ' execution.
                    parm_returkode.Value = "21"


                    With .Parameters
                        .Add(parm_ordernr)
                        .Add(parm_invoicetype)
                        .Add(parm_returkode)

                    End With

                    ' Runs the program once; any value it writes into the three InputOutput
                    ' parameters is discarded when the command is disposed.
                    .ExecuteNonQuery()

                End With
            End Using

        End Sub

        ''' <summary>
        ''' Reads invoice data for one order by calling the program with only the order number
        ''' filled in and the other fifteen output fields empty. It always returns an Invoice; the
        ''' fields are filled only when the program reports "00".
        ''' </summary>
        Public Shared Function OrderInvoice(ByVal orderid As String, ByVal server As Iseries.Server) As Invoice
            Dim retVal As New Invoice
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()

                With cmd
                    .CommandText = "call ixneRa.dtp225cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    .Connection = server.Connection

                    ' This constructor takes a name and a value, so the char type is set
                    ' afterwards. Only the order number carries input; the fields below start as
                    ' empty strings for the program to fill.
                    Dim par_ordernr As New iDB2Parameter("ordrenr", orderid)
                    par_ordernr.Direction = ParameterDirection.InputOutput
                    par_ordernr.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_ordredato As New iDB2Parameter("ordredato", "")
                    par_ordredato.Direction = ParameterDirection.InputOutput
                    par_ordredato.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_belop As New iDB2Parameter("belop", "")
                    par_belop.Direction = ParameterDirection.InputOutput
                    par_belop.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_Ordrestatus As New iDB2Parameter("ordrestatus", "")
                    par_Ordrestatus.Direction = ParameterDirection.InputOutput
                    par_Ordrestatus.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_fakturatype As New iDB2Parameter("fakturatype", "")
                    par_fakturatype.Direction = ParameterDirection.InputOutput
                    par_fakturatype.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_formular_faktura As New iDB2Parameter("formular_faktura", "")
                    par_formular_faktura.Direction = ParameterDirection.InputOutput
                    par_formular_faktura.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_kopier As New iDB2Parameter("kopier", "")
                    par_kopier.Direction = ParameterDirection.InputOutput
                    par_kopier.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_formular_kopi As New iDB2Parameter("formular_kopi", "")
                    par_formular_kopi.Direction = ParameterDirection.InputOutput
                    par_formular_kopi.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_skriverid As New iDB2Parameter("skriverid", "")
                    par_skriverid.Direction = ParameterDirection.InputOutput
                    par_skriverid.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_fakturadato As New iDB2Parameter("fakturadato", "")
                    par_fakturadato.Direction = ParameterDirection.InputOutput
                    par_fakturadato.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_forfallsdato As New iDB2Parameter("forfallsdato", "")
                    par_forfallsdato.Direction = ParameterDirection.InputOutput
                    par_forfallsdato.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_forfallstid As New iDB2Parameter("forfallstid", "")
                    par_forfallstid.Direction = ParameterDirection.InputOutput
                    par_forfallstid.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_regnr As New iDB2Parameter("regnr", "")
                    par_regnr.Direction = ParameterDirection.InputOutput
                    par_regnr.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_regnrbeskrivelse As New iDB2Parameter("regnrbeskrivelse", "")
                    par_regnrbeskrivelse.Direction = ParameterDirection.InputOutput
                    par_regnrbeskrivelse.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_betalerkundenr As New iDB2Parameter("betalerskundenr", "")
                    par_betalerkundenr.Direction = ParameterDirection.InputOutput
                    par_betalerkundenr.iDB2DbType = iDB2DbType.iDB2Char

                    Dim par_betalersnavn As New iDB2Parameter("betalersnavn", "")
                    par_betalersnavn.Direction = ParameterDirection.InputOutput
                    par_betalersnavn.iDB2DbType = iDB2DbType.iDB2Char

                    ' Starts as "01", so if the program does not overwrite it, the check below
                    ' fails and an unfilled Invoice is returned.
                    Dim retkode As New iDB2Parameter("returkode", "01")
                    retkode.Direction = ParameterDirection.InputOutput
                    retkode.iDB2DbType = iDB2DbType.iDB2Char
                    ' Seventeen parameters in the program's positional order, matching the
                    ' seventeen markers in CommandText.
                    With .Parameters
                        .Add(par_ordernr)
                        .Add(par_ordredato)
                        .Add(par_belop)
                        .Add(par_Ordrestatus)
                        .Add(par_fakturatype)
                        .Add(par_formular_faktura)
                        .Add(par_kopier)
                        .Add(par_formular_kopi)
                        .Add(par_skriverid)
                        .Add(par_fakturadato)
                        .Add(par_forfallsdato)
                        .Add(par_forfallstid)
                        .Add(par_regnr)
                        .Add(par_regnrbeskrivelse)
                        .Add(par_betalerkundenr)
                        .Add(par_betalersnavn)
                        .Add(retkode)

                    End With
                    .ExecuteNonQuery()
                    ' After trimming, exactly "00" counts as success; any other code skips the
                    ' copy entirely, with no partial fill.
                    If retkode.Value.ToString.Trim = "00" Then
                        With retVal
                            ' Every value is copied as trimmed text, including Copies and Cost,
                            ' which are not converted to numbers here.
                            .Copies = par_kopier.Value.ToString.Trim
                            .Cost = par_belop.Value.ToString.Trim
                            .Formular_copy = par_formular_kopi.Value.ToString.Trim
                            .Formular_invoice = par_formular_faktura.Value.ToString.Trim
                            .Invoicedate = par_fakturadato.Value.ToString.Trim
                            .Invoicetype = par_fakturatype.Value.ToString.Trim
                            .Orderdate = par_ordredato.Value.ToString.Trim
                            .Ordernr = par_ordernr.Value.ToString.Trim
                            .Orderstatus = par_Ordrestatus.Value.ToString.Trim
                            .Payerscustid = par_betalerkundenr.Value.ToString.Trim
                            .Payersname = par_betalersnavn.Value.ToString.Trim
                            .PrinterID = par_skriverid.Value.ToString.Trim
                            .Regnr = par_regnr.Value.ToString.Trim
                            .RegnrDescription = par_regnrbeskrivelse.Value.ToString.Trim
                            .Terminaldate = par_forfallsdato.Value.ToString.Trim
                            .Terminaltime = par_forfallstid.Value.ToString.Trim
                        End With

                    End If
                End With
            End Using

            ' On failure this is the freshly constructed Invoice, so callers can only spot a
            ' failed lookup by its unset fields.
            Return retVal


        End Function

        ''' <summary>
        ''' Adds a text line to an order by calling the shared text-line program with code "22". The
        ''' optional parameters default to a single space for the display and replace codes, "TXT"
        ''' for the line type and an empty offer value.
        ''' </summary>
        Public Shared Sub AddTextLine(ByVal txt As String, ByVal sequencenr As String, ByVal ordernr As String, ByVal server As Iseries.Server, Optional ByVal displayOption As String = " ", Optional ByVal linetype As String = "TXT", Optional ByVal replaceCodeTxt As String = " ", Optional ByVal offerPar As String = "")
            ' En dashes in the text become plain hyphens before sending; EditTextLine does not do
            ' this. txt must not be Nothing, because Replace is called on it.
            txt = txt.Replace("–", "-")
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
                With cmd
                    .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?,?)"
                    .Connection = server.Connection


                    Dim par_ordernr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    par_ordernr.Direction = ParameterDirection.InputOutput
                    par_ordernr.Value = ordernr

                    Dim par_datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                    par_datalinjenr.Direction = ParameterDirection.InputOutput
                    ' No data line number is sent for a new line; the program receives an empty
                    ' value here.
                    par_datalinjenr.Value = ""

                    Dim par_sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                    par_sekvensnr.Direction = ParameterDirection.InputOutput
                    ' The caller supplies the sequence number, so where the line appears among the
                    ' order's lines is decided by the caller.
                    par_sekvensnr.Value = sequencenr

                    Dim par_linjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                    par_linjetype.Direction = ParameterDirection.InputOutput
                    par_linjetype.Value = linetype


                    Dim par_kunPaaFaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                    par_kunPaaFaktura.Direction = ParameterDirection.InputOutput
                    par_kunPaaFaktura.Value = displayOption

                    Dim par_tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                    par_tekst.Direction = ParameterDirection.InputOutput
                    par_tekst.Value = txt


                    Dim par_erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                    par_erstattTxt.Direction = ParameterDirection.InputOutput
                    par_erstattTxt.Value = replaceCodeTxt

                    Dim par_tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                    par_tilbud.Direction = ParameterDirection.InputOutput
                    par_tilbud.Value = offerPar

                    Dim par_opnr As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
                    par_opnr.Direction = ParameterDirection.InputOutput
                    ' The operator number is always sent empty by all three text-line methods.
                    par_opnr.Value = ""

                    Dim par_behandlingskode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                    par_behandlingskode.Direction = ParameterDirection.InputOutput
                    ' Selects the add action; EditTextLine sends "21" and DeleteTextLine sends
                    ' "23" to the same program.
                    par_behandlingskode.Value = "22"

                    Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    par_returkode.Direction = ParameterDirection.InputOutput
                    ' Start value for the return code, which this method never reads, so the
                    ' caller cannot tell whether the line was added.
                    par_returkode.Value = "00"

                    ' Eleven parameters in the order the program expects; all three text-line
                    ' methods add them in this same sequence.
                    With .Parameters
                        .Add(par_ordernr)
                        .Add(par_datalinjenr)
                        .Add(par_sekvensnr)
                        .Add(par_linjetype)
                        .Add(par_kunPaaFaktura)
                        .Add(par_tekst)
                        .Add(par_erstattTxt)
                        .Add(par_tilbud)
                        .Add(par_opnr)
                        .Add(par_behandlingskode)
                        .Add(par_returkode)
                    End With
                    .ExecuteNonQuery()
                End With
            End Using

        End Sub

        ''' <summary>
        ''' Rewrites an existing text line, identified by its order number, data line number and
        ''' sequence number, through the same program with code "21". The optional parameters have
        ''' the same defaults as AddTextLine.
        ''' </summary>
        Public Shared Sub EditTextLine(ByVal txt As String, ByVal sequencenr As String, ByVal datalinenr As String, ByVal ordernr As String, ByVal server As Iseries.Server, Optional ByVal displayOption As String = " ", Optional ByVal linetype As String = "TXT", Optional ByVal replaceCodeTxt As String = " ", Optional ByVal offerPar As String = "")
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
                With cmd
                    .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?,?)"
                    .Connection = server.Connection


                    Dim par_ordernr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    par_ordernr.Direction = ParameterDirection.InputOutput
                    par_ordernr.Value = ordernr

                    Dim par_datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                    par_datalinjenr.Direction = ParameterDirection.InputOutput
                    ' Unlike AddTextLine, the caller's data line number is passed, which tells the
                    ' program which stored line to change.
                    par_datalinjenr.Value = datalinenr

                    Dim par_sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                    par_sekvensnr.Direction = ParameterDirection.InputOutput
                    par_sekvensnr.Value = sequencenr

                    Dim par_linjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                    par_linjetype.Direction = ParameterDirection.InputOutput
                    par_linjetype.Value = linetype


                    Dim par_kunPaaFaktura As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                    par_kunPaaFaktura.Direction = ParameterDirection.InputOutput
                    par_kunPaaFaktura.Value = displayOption

                    Dim par_tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                    par_tekst.Direction = ParameterDirection.InputOutput
                    ' The text is sent as given, with no dash replacement.
                    par_tekst.Value = txt


                    Dim par_erstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                    par_erstattTxt.Direction = ParameterDirection.InputOutput
                    par_erstattTxt.Value = replaceCodeTxt

                    Dim par_tilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                    par_tilbud.Direction = ParameterDirection.InputOutput
                    par_tilbud.Value = offerPar

                    Dim par_opnr As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
                    par_opnr.Direction = ParameterDirection.InputOutput
                    par_opnr.Value = ""

                    Dim par_behandlingskode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                    par_behandlingskode.Direction = ParameterDirection.InputOutput
                    ' Selects the edit action of the shared program.
                    par_behandlingskode.Value = "21"


                    Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    par_returkode.Direction = ParameterDirection.InputOutput
                    ' Start value of the return code, which is never read after the call.
                    par_returkode.Value = "00"



                    With .Parameters
                        .Add(par_ordernr)
                        .Add(par_datalinjenr)
                        .Add(par_sekvensnr)
                        .Add(par_linjetype)
                        .Add(par_kunPaaFaktura)
                        .Add(par_tekst)
                        .Add(par_erstattTxt)
                        .Add(par_tilbud)
                        .Add(par_opnr)
                        .Add(par_behandlingskode)
                        .Add(par_returkode)

                    End With
                    ' No result is read back, so a failed edit is not reported to the caller.
                    .ExecuteNonQuery()

                End With
            End Using


        End Sub

        ''' <summary>
        ''' Removes a text line through the same program with code "23" and returns True only when
        ''' the return code after the call equals "00".
        ''' </summary>
        Public Shared Function DeleteTextLine(ByVal ordernr As String, ByVal datalinenr As String, ByVal sequencenr As String, ByVal linetype As String, ByVal server As Iseries.Server, Optional ByVal offerPar As String = "") As Boolean
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command()
                ' Starts False and only turns True on the "00" check below.
                Dim retVal As Boolean = False
                With cmd
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?,?)"


                    Dim par_ordernr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    par_ordernr.Direction = ParameterDirection.InputOutput
                    par_ordernr.Value = ordernr

                    Dim par_datalinenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                    par_datalinenr.Direction = ParameterDirection.InputOutput
                    par_datalinenr.Value = datalinenr

                    Dim par_sequencenr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                    par_sequencenr.Direction = ParameterDirection.InputOutput
                    par_sequencenr.Value = sequencenr

                    Dim par_linetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                    par_linetype.Direction = ParameterDirection.InputOutput
                    par_linetype.Value = linetype


                    Dim par_displayoption As New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char)
                    par_displayoption.Direction = ParameterDirection.InputOutput
                    ' Display option, text and replace code are sent empty, since removing a line
                    ' needs only the identifying fields.
                    par_displayoption.Value = ""

                    Dim par_text As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                    par_text.Direction = ParameterDirection.InputOutput
                    par_text.Value = ""


                    Dim par_replaceText As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                    par_replaceText.Direction = ParameterDirection.InputOutput
                    par_replaceText.Value = ""

                    Dim par_OfferPar As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                    par_OfferPar.Direction = ParameterDirection.InputOutput
                    ' The offer value is the only optional input passed through on delete.
                    par_OfferPar.Value = offerPar

                    Dim par_opernr As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
                    par_opernr.Direction = ParameterDirection.InputOutput
                    par_opernr.Value = ""

                    Dim par_behandlingskode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                    par_behandlingskode.Direction = ParameterDirection.InputOutput
                    ' Selects the delete action of the shared program.
                    par_behandlingskode.Value = "23"

                    Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    par_returkode.Direction = ParameterDirection.InputOutput
                    ' Because the return code starts as "00", a program that leaves it untouched
                    ' also makes this method return True.
                    par_returkode.Value = "00"


                    With .Parameters
                        .Add(par_ordernr)
                        .Add(par_datalinenr)
                        .Add(par_sequencenr)
                        .Add(par_linetype)
                        .Add(par_displayoption)
                        .Add(par_text)
                        .Add(par_replaceText)
                        .Add(par_OfferPar)
                        .Add(par_opernr)
                        .Add(par_behandlingskode)
                        .Add(par_returkode)

                    End With
                    .ExecuteNonQuery()
                    ' Any other returned value, such as an error code, leaves retVal False.
                    If par_returkode.Value = "00" Then
                        retVal = True
                    End If
                End With

                ' Returning inside Using still disposes of the command before control reaches the
                ' caller.
                Return retVal
            End Using

        End Function

#End Region

    End Class
End Namespace
