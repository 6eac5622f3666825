Imports RentaTec.WorkShop

Namespace WorkShop
Partial Public Class WorkshopOrder
#Region "Delete"

    ''' <summary>
    ''' Turns the text of the procedure's retkode output into a PartReturnCode. All three line
    ''' methods below pass retkode.Value straight in after ExecuteNonQuery, so in these methods this
    ''' is where the server's status text becomes a value callers can test. Example: a returned "51
    ''' " trims to "51" and gives NotFound_51.
    ''' </summary>
    Public Shared Function GetPartReturncode(code As String) As PartReturnCode
        ' This starting value is never returned unchanged, because every branch of the Select,
        ' including Case Else, assigns PartretCode again.
        Dim PartretCode As PartReturnCode = PartReturnCode.Success_00
        ' Codes are trimmed first, so a padded "00 " from a char parameter still matches. Both "0"
        ' and "00" mean success. A null code throws here.
        Select Case code.Trim
            ' Matching is on exact text after trimming, so inner characters count. "5 1" or "051"
            ' match no Case and fall to UnknownError_99.
            Case "00"
                PartretCode = PartReturnCode.Success_00
            Case "0"
                PartretCode = PartReturnCode.Success_00
            ' Each listed code maps to exactly one enum member. A new server code needs both a new
            ' Case here and a matching PartReturnCode member, or it is reported as
            ' UnknownError_99.
            Case "51"
                PartretCode = PartReturnCode.NotFound_51
            Case "52"
                PartretCode = PartReturnCode.AllreadyExists_52
            Case "53"
                PartretCode = PartReturnCode.NotAllowed_53
            Case "54"
                PartretCode = PartReturnCode.InvalidLinetype_54
            Case "56"
                PartretCode = PartReturnCode.Deleted_56
            Case "61"
                PartretCode = PartReturnCode.DisplayOptionError_61
            Case "62"
                PartretCode = PartReturnCode.PartorderCodeError_62
            Case "63"
                PartretCode = PartReturnCode.PartnumberError_63
            Case "64"
                PartretCode = PartReturnCode.AmuntError_64
            Case "65"
                PartretCode = PartReturnCode.TaxcodeError_65
            Case "66"
                PartretCode = PartReturnCode.PriceError_66
            Case "67"
                PartretCode = PartReturnCode.TextError_67
            Case "68"
                PartretCode = PartReturnCode.SaleschannelError_68
            Case "69"
                PartretCode = PartReturnCode.SuggestedRest_69
            ' The 8x codes go back to the caller like the others. Of all the codes, only
            ' EnvironementTax_84 changes control flow in the methods below: the second AddPartLine
            ' overload adds an extra line when it sees it.
            Case "81"
                PartretCode = PartReturnCode.PartNotInStockWarning_81
            Case "82"
                PartretCode = PartReturnCode.PartReservedOnOrder_82
            Case "83"
                PartretCode = PartReturnCode.AlternatePartNr_83
            Case "84"
                PartretCode = PartReturnCode.EnvironementTax_84
            ' "71" is out of numeric order. The Case literals are all distinct, so their order has
            ' no effect on the result.
            Case "71"
                PartretCode = PartReturnCode.RestNotertPaaDenneOrdre_71
            ' An explicit "99" and an unrecognised code give the same member, so a caller cannot
            ' tell them apart from the return value alone.
            Case "99"
                PartretCode = PartReturnCode.UnknownError_99
            ' Any code not listed, including an empty string, becomes UnknownError_99.
            Case Else
                PartretCode = PartReturnCode.UnknownError_99
        End Select
        Return PartretCode
    End Function

    ''' <summary>
    ''' Slett delelinje
    ''' </summary>
    Public Shared Function DeletePartLine(ordernr As String, datalinenr As String, _
       sequencenr As String, linetype As String, server As Iseries.Server, _
        Optional offerPar As String = "", _
        Optional doAddSuplements As Boolean = True) As PartReturnCode

        ' Removes one line, found by order number, data line number, sequence number and line
        ' type. The part, amount and price fields are sent empty.
        Dim retCode As PartReturnCode = PartReturnCode.Success_00
        ' The Using disposes only the command when the block ends, including when ExecuteNonQuery
        ' throws. The connection comes from server and is neither opened nor closed in this
        ' method, so it must already be usable when the call runs.
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            With cmd
                ' The markers are positional, so the 24 parameters bind in the order they are
                ' added below, not by name. The declaration order above does not matter. The add
                ' order must stay the same as in AddPartLine, and the count must match the
                ' markers.
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The same server object is later handed to AddSuplements, so the delete and the
                ' supplements step both work against this one server.
                .Connection = server.Connection
                ' Every parameter here is iDB2Char, InputOutput and has no size set. Each value
                ' therefore goes in as text and may come back changed. The order number is the
                ' first positional argument.
                Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = ordernr

                ' The descriptive fields (amounts, codes, discount, price, text, channel, tax,
                ' unit, storage, program fields) are all sent as empty strings on delete. Only the
                ' four identifying values, the offer, the action code and the initial return code
                ' are filled.
                Dim antallrestnotert As New IBM.Data.DB2.iSeries.iDB2Parameter("antallrestnotert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antallrestnotert.Direction = ParameterDirection.InputOutput
                antallrestnotert.Value = ""

                Dim bestillingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                bestillingskode.Direction = ParameterDirection.InputOutput
                bestillingskode.Value = ""

                Dim restkode As New IBM.Data.DB2.iSeries.iDB2Parameter("restkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                restkode.Direction = ParameterDirection.InputOutput
                restkode.Value = ""

                Dim rabatt As New IBM.Data.DB2.iSeries.iDB2Parameter("rabatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                rabatt.Value = ""

                Dim pris As New IBM.Data.DB2.iSeries.iDB2Parameter("pris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                pris.Value = ""

                Dim deletekst As New IBM.Data.DB2.iSeries.iDB2Parameter("deletekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                deletekst.Direction = ParameterDirection.InputOutput
                deletekst.Value = ""

                Dim salgskanal As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                salgskanal.Direction = ParameterDirection.InputOutput
                salgskanal.Value = ""

                Dim momskode As New IBM.Data.DB2.iSeries.iDB2Parameter("momskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                momskode.Direction = ParameterDirection.InputOutput
                momskode.Value = ""

                Dim enhetsbetegnelse As New IBM.Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                enhetsbetegnelse.Value = ""

                Dim lagernr As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                lagernr.Direction = ParameterDirection.InputOutput
                lagernr.Value = ""

                ' This one is built with the name-and-value constructor and typed afterwards, not
                ' typed in the constructor like the others. It still ends up as an empty Char
                ' InputOutput parameter.
                Dim programinfo As New IBM.Data.DB2.iSeries.iDB2Parameter("programinfo", "")
                programinfo.Direction = ParameterDirection.InputOutput
                programinfo.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char

                Dim programdata As New IBM.Data.DB2.iSeries.iDB2Parameter("programdata", "")
                programdata.Direction = ParameterDirection.InputOutput
                programdata.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char

                ' The offer value is sent to the procedure and, after the call, passed again to
                ' AddSuplements. With the default "" both receive an empty offer.
                Dim tilbud As New IBM.Data.DB2.iSeries.iDB2Parameter("tilbud", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilbud.Direction = ParameterDirection.InputOutput
                tilbud.Value = offerPar

                Dim behkode As New IBM.Data.DB2.iSeries.iDB2Parameter("behkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                ' Delete and both add paths call the same procedure. Only this action code tells
                ' them apart: "23" here and "22" in AddPartLine.
                behkode.Value = "23"

                Dim retkode As New IBM.Data.DB2.iSeries.iDB2Parameter("retkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retkode.Direction = ParameterDirection.InputOutput
                ' retkode starts as "00". If the procedure leaves it untouched, the call maps to
                ' Success_00.
                retkode.Value = "00"

                ' Parameters are added only inside this With. The last three identifying values
                ' are created inline here, and the rest were prepared above.
                With .Parameters
                    .Add(ordrenr)

                    Dim datalinjenr As New IBM.Data.DB2.iSeries.iDB2Parameter("datalinjenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    datalinjenr.Direction = ParameterDirection.InputOutput
                    ' datalinenr and sequencenr, with the order number and line type, pick the
                    ' line to remove. They are passed as text exactly as given, with no trimming
                    ' or padding.
                    datalinjenr.Value = datalinenr
                    .Add(datalinjenr)

                    Dim sekvensnr As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvensnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    sekvensnr.Direction = ParameterDirection.InputOutput
                    sekvensnr.Value = sequencenr
                    .Add(sekvensnr)

                    Dim linjetype As New IBM.Data.DB2.iSeries.iDB2Parameter("linjetype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    linjetype.Direction = ParameterDirection.InputOutput
                    linjetype.Value = linetype
                    .Add(linjetype)

                    Dim kunpaafaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("kunpaafaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    kunpaafaktura.Direction = ParameterDirection.InputOutput
                    kunpaafaktura.Value = ""
                    .Add(kunpaafaktura)

                    Dim skaffekode As New IBM.Data.DB2.iSeries.iDB2Parameter("skaffekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    skaffekode.Direction = ParameterDirection.InputOutput
                    skaffekode.Value = ""
                    .Add(skaffekode)

                    Dim delenummer As New IBM.Data.DB2.iSeries.iDB2Parameter("delenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    delenummer.Direction = ParameterDirection.InputOutput
                    delenummer.Value = ""
                    .Add(delenummer)

                    Dim antall As New IBM.Data.DB2.iSeries.iDB2Parameter("antall", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    antall.Direction = ParameterDirection.InputOutput
                    antall.Value = ""
                    .Add(antall)

                    Dim antalllevert As New IBM.Data.DB2.iSeries.iDB2Parameter("antalllevert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                    antalllevert.Direction = ParameterDirection.InputOutput
                    antalllevert.Value = ""
                    .Add(antalllevert)

                    .Add(antallrestnotert)
                    .Add(bestillingskode)
                    .Add(restkode)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(deletekst)
                    .Add(salgskanal)
                    .Add(momskode)
                    .Add(enhetsbetegnelse)
                    .Add(lagernr)
                    .Add(programinfo)
                    .Add(programdata)
                    .Add(tilbud)
                    .Add(behkode)
                    .Add(retkode)

                End With
                ' If the procedure call throws, the exception leaves the method before the return
                ' code is read and before supplements are added. Nothing here catches it.
                cmd.ExecuteNonQuery()
                ' Only the return code is read back on delete. The other outputs are ignored.
                retCode = GetPartReturncode(retkode.Value)
            End With
        End Using
        'Add supplements for offerpar
        If doAddSuplements Then
            ' Supplements run after the Using has disposed the command, and they run whatever
            ' retCode holds. A delete that comes back as NotFound_51 still triggers AddSuplements
            ' for the order unless doAddSuplements is False.
            AddSuplements(ordernr, server, offerPar)
        End If
        ' The caller gets only the mapped delete result. The supplements step adds nothing to this
        ' return value.
        Return retCode
    End Function
#End Region

#Region "Add Part"
    ''' <summary>
    ''' Save part in workshoporder
    ''' </summary>
    ''' <param name="ordernr">Ordernr</param>
    ''' <param name="parttext">Partname</param>
    ''' <param name="partnr">Partnumber</param>
    ''' <param name="price">Price unit</param>
    ''' <param name="amount">Amount</param>
    ''' <param name="reservcode">Reservcode</param>
    ''' <param name="sequencenr">Sekvensnr</param>
    Public Shared Function AddPartLine(ordernr As String, parttext As String, _
     partnr As String, price As String, _
     amount As String, reservcode As String, _
     sequencenr As String, LineType As String, _
     server As Iseries.Server, ByRef partRequestInfo As PartRequestInfo, _
     Optional offerpar As String = "", _
     Optional doAddSupplements As Boolean = True, _
     Optional saleschannel As String = "", Optional tax As String = "", _
     Optional showOnlyOnInvoice As Boolean = False) As PartReturnCode

        ' Adds a part line with an explicit price, tax code and sales channel. partRequestInfo is
        ' both input and output. Its delivered amount, ordered amount, order code and discount are
        ' sent in, and after the call most of its fields are overwritten with what the server
        ' returned.
        Dim showOnlyOnInvoiceCode As String = ""
        ' showOnlyOnInvoiceCode stays "" unless the flag is True, so the default call leaves
        ' kunpaafaktura empty.
        If showOnlyOnInvoice Then
            ' "F" in kunpaafaktura asks for the line to show only on the invoice. Otherwise the
            ' field is sent empty.
            showOnlyOnInvoiceCode = "F"
        End If
        ' retCode keeps Success_00 only until the read-back. Once ExecuteNonQuery returns, it is
        ' always replaced by the mapped retkode.
        Dim retCode As PartReturnCode = PartReturnCode.Success_00
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            With cmd
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = ordernr

                Dim datalinjenr As New IBM.Data.DB2.iSeries.iDB2Parameter("datalinjenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                ' The data line number is sent empty on add. It is not copied back into
                ' partRequestInfo.
                datalinjenr.Value = ""


                Dim sekvensnr As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvensnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                ' sequencenr places the new line. It is the only positional value sent, because
                ' the data line number stays empty.
                sekvensnr.Value = sequencenr

                Dim linjetype As New IBM.Data.DB2.iSeries.iDB2Parameter("linjetype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                linjetype.Direction = ParameterDirection.InputOutput
                linjetype.Value = LineType

                Dim kunpaafaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("kunpaafaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kunpaafaktura.Direction = ParameterDirection.InputOutput
                kunpaafaktura.Value = showOnlyOnInvoiceCode

                Dim skaffekode As New IBM.Data.DB2.iSeries.iDB2Parameter("skaffekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                skaffekode.Direction = ParameterDirection.InputOutput
                ' reservcode goes into skaffekode. The second overload fills the same slot from
                ' partOrderCode and sends "S" for an environmental tax line.
                skaffekode.Value = reservcode

                Dim delenummer As New IBM.Data.DB2.iSeries.iDB2Parameter("delenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                delenummer.Direction = ParameterDirection.InputOutput
                ' partnr is sent as delenummer. After the call, PartNumber is set from
                ' delenummer's output, not from partnr.
                delenummer.Value = partnr

                Dim antall As New IBM.Data.DB2.iSeries.iDB2Parameter("antall", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antall.Direction = ParameterDirection.InputOutput
                ' amount is text and is passed as given, with no parsing. After the call it is
                ' also copied unchanged into RequestedAmount.
                antall.Value = amount

                Dim antalllevert As New IBM.Data.DB2.iSeries.iDB2Parameter("antalllevert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antalllevert.Direction = ParameterDirection.InputOutput
                ' These four values come from the caller's partRequestInfo, so stale values from
                ' an earlier call are sent again unless the caller resets them.
                antalllevert.Value = partRequestInfo.DeliveredAmount


                Dim antallrestnotert As New IBM.Data.DB2.iSeries.iDB2Parameter("antallrestnotert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antallrestnotert.Direction = ParameterDirection.InputOutput
                ' OrderedAmount is sent as antallrestnotert and read back from the same parameter,
                ' so this value goes out and comes back through one slot.
                antallrestnotert.Value = partRequestInfo.OrderedAmount

                Dim bestillingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                bestillingskode.Direction = ParameterDirection.InputOutput
                ' The order code goes out in bestillingskode but is read back from restkode, while
                ' bestillingskode's output goes to DeliverCode. Example: if the server returns "A"
                ' in restkode, OrderCode becomes "A", and a later call with the same
                ' partRequestInfo sends "A" as bestillingskode.
                bestillingskode.Value = partRequestInfo.OrderCode

                Dim restkode As New IBM.Data.DB2.iSeries.iDB2Parameter("restkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                restkode.Direction = ParameterDirection.InputOutput
                ' restkode is always sent empty. It serves only as an output, feeding OrderCode.
                restkode.Value = ""

                Dim rabatt As New IBM.Data.DB2.iSeries.iDB2Parameter("rabatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                ' Discount is sent from partRequestInfo and then overwritten by the returned
                ' rabatt. A caller that reuses the object therefore resends the discount the
                ' server last returned.
                rabatt.Value = partRequestInfo.Discount

                Dim pris As New IBM.Data.DB2.iSeries.iDB2Parameter("pris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                ' Here the price comes from the argument, not from partRequestInfo.Price as in the
                ' second overload. Price is still overwritten by the returned pris after the call.
                pris.Value = price

                Dim deletekst As New IBM.Data.DB2.iSeries.iDB2Parameter("deletekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                deletekst.Direction = ParameterDirection.InputOutput
                ' parttext is sent as deletekst, and the returned deletekst replaces PartText, so
                ' PartText reflects the server's output rather than this argument.
                deletekst.Value = parttext

                Dim salgskanal As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                salgskanal.Direction = ParameterDirection.InputOutput
                salgskanal.Value = saleschannel

                Dim momskode As New IBM.Data.DB2.iSeries.iDB2Parameter("momskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                momskode.Direction = ParameterDirection.InputOutput
                ' tax and saleschannel default to "". Of the two add overloads, only this one can
                ' send a tax code.
                momskode.Value = tax

                Dim enhetsbetegnelse As New IBM.Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                ' enhetsbetegnelse is sent empty, and its output is not read back in this method.
                enhetsbetegnelse.Value = ""

                Dim lagernr As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                lagernr.Direction = ParameterDirection.InputOutput
                ' lagernr is sent empty. Only its output is used, as StorageNr.
                lagernr.Value = ""

                Dim programinfo As New IBM.Data.DB2.iSeries.iDB2Parameter("programinfo", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                programinfo.Direction = ParameterDirection.InputOutput
                programinfo.Value = ""

                Dim programdata As New IBM.Data.DB2.iSeries.iDB2Parameter("programdata", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                programdata.Direction = ParameterDirection.InputOutput
                programdata.Value = ""

                Dim tilbud As New IBM.Data.DB2.iSeries.iDB2Parameter("tilbud", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilbud.Direction = ParameterDirection.InputOutput
                ' offerpar is sent as tilbud and handed to AddSuplements after the call.
                tilbud.Value = offerpar

                Dim behkode As New IBM.Data.DB2.iSeries.iDB2Parameter("behkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "22"

                Dim retkode As New IBM.Data.DB2.iSeries.iDB2Parameter("retkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retkode.Direction = ParameterDirection.InputOutput
                retkode.Value = "00"

                ' Same positional order as in DeletePartLine. Any change must be made in all three
                ' methods.
                With .Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(linjetype)
                    .Add(kunpaafaktura)
                    .Add(skaffekode)
                    .Add(delenummer)
                    .Add(antall)
                    .Add(antalllevert)
                    .Add(antallrestnotert)
                    .Add(bestillingskode)
                    .Add(restkode)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(deletekst)
                    .Add(salgskanal)
                    .Add(momskode)
                    .Add(enhetsbetegnelse)
                    .Add(lagernr)
                    .Add(programinfo)
                    .Add(programdata)
                    .Add(tilbud)
                    .Add(behkode)
                    .Add(retkode)
                End With

                ' If this throws, no supplements are added and the exception reaches the caller.
                cmd.ExecuteNonQuery()
                ' This read-back runs only if ExecuteNonQuery does not throw. The values are
                ' trimmed because char outputs come back space-padded.
                With partRequestInfo
                    ' DeliverCode is filled from bestillingskode's output. It is not one of the
                    ' values sent in.
                    .DeliverCode = bestillingskode.Value.ToString.Trim
                    .DeliveredAmount = antalllevert.Value.ToString.Trim
                    .Discount = rabatt.Value.ToString.Trim
                    .OrderCode = restkode.Value.ToString.Trim
                    .OrderedAmount = antallrestnotert.Value.ToString.Trim
                    .PartNumber = delenummer.Value.ToString.Trim
                    .PartText = deletekst.Value.ToString.Trim
                    ' Price is taken from the returned pris. In the second overload, this is the
                    ' value the code-84 branch clears before adding the tax line.
                    .Price = pris.Value.ToString.Trim
                    ' RequestedAmount echoes the caller's amount, not a value returned by the
                    ' server.
                    .RequestedAmount = amount
                    .StorageNr = lagernr.Value.ToString.Trim
                    ' Programinfo and Programdata come back as text. The second overload reads
                    ' programdata as the tax part number on code 84, but this overload does not
                    ' act on code 84.
                    .Programinfo = programinfo.Value.ToString.Trim
                    .Programdata = programdata.Value.ToString.Trim
                End With
                ' The code is mapped after partRequestInfo has been filled, so the object is
                ' updated even when the code reports an error.
                retCode = GetPartReturncode(retkode.Value)
            End With
        End Using
        'Add supplements for offerpar
        If doAddSupplements Then
            ' Runs after the command is disposed, and regardless of retCode.
            AddSuplements(ordernr, server, offerpar)
        End If
        Return retCode
    End Function


    ''' <summary>
    ''' Adds a part line whose price comes from partRequestInfo.Price and which cannot carry a tax
    ''' code. The amount defaults to "1,00" and the reserve code to a single space. Because
    ''' partRequestInfo sits fifth here and ninth in the other overload, the nested tax-line call
    ''' below can only match this overload.
    ''' </summary>
    Public Shared Function AddPartLine(ordernr As String, sequencenr As String, linetype As String, partnr As String, _
        ByRef partRequestInfo As PartRequestInfo, server As Iseries.Server, _
       Optional amount As String = "1,00", _
       Optional partOrderCode As String = " ", _
       Optional offerPar As String = "", _
       Optional doAddSupplements As Boolean = True, _
       Optional parttext As String = "", _
       Optional salgskanal As String = "", _
       Optional visningsKode As String = "") As PartReturnCode

        ' When the server answers with code 84, this overload adds a second line for the
        ' environmental tax part before it returns. It always returns the code of the first call,
        ' never the code of the tax line.
        Dim addEnvironementTax As Boolean = False
        ' This is filled only on code 84, from the programdata output. Otherwise it stays "".
        Dim environementTaxPartNr As String = ""
        Dim retCode As PartReturnCode = PartReturnCode.Success_00
        ' The command is created and disposed inside this Using. The tax line is added only after
        ' the block ends, so each call gets its own command and this one is already disposed by
        ' then.
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            With cmd
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = ordernr

                Dim datalinjenr As New IBM.Data.DB2.iSeries.iDB2Parameter("datalinjenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                ' The data line number is empty here too, as in the other add overload.
                datalinjenr.Value = ""


                Dim sekvensnr As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvensnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                ' sequencenr is sent as text and is also the base for the tax line's sequence
                ' number below.
                sekvensnr.Value = sequencenr

                Dim linjetype As New IBM.Data.DB2.iSeries.iDB2Parameter("linjetype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                linjetype.Direction = ParameterDirection.InputOutput
                linjetype.Value = linetype

                Dim kunpaafaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("kunpaafaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' visningsKode goes straight into kunpaafaktura. Unlike the other overload, no "F"
                ' translation happens here.
                kunpaafaktura.Value = visningsKode

                Dim skaffekode As New IBM.Data.DB2.iSeries.iDB2Parameter("skaffekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                skaffekode.Direction = ParameterDirection.InputOutput
                ' partOrderCode defaults to a single space, not "", so the default sends a blank
                ' character in skaffekode. The tax line sends "S" instead.
                skaffekode.Value = partOrderCode

                Dim delenummer As New IBM.Data.DB2.iSeries.iDB2Parameter("delenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                delenummer.Direction = ParameterDirection.InputOutput
                ' For the tax line, partnr is the number taken from programdata on code 84.
                delenummer.Value = partnr

                Dim antall As New IBM.Data.DB2.iSeries.iDB2Parameter("antall", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antall.Direction = ParameterDirection.InputOutput
                ' amount defaults to the text "1,00" and is passed unchanged. The tax line reuses
                ' the same amount text as its part.
                antall.Value = amount

                Dim antalllevert As New IBM.Data.DB2.iSeries.iDB2Parameter("antalllevert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antalllevert.Direction = ParameterDirection.InputOutput
                antalllevert.Value = partRequestInfo.DeliveredAmount


                Dim antallrestnotert As New IBM.Data.DB2.iSeries.iDB2Parameter("antallrestnotert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                antallrestnotert.Direction = ParameterDirection.InputOutput
                ' As in the other overload, OrderedAmount goes out and comes back through
                ' antallrestnotert. OrderCode goes out as bestillingskode but comes back from
                ' restkode.
                antallrestnotert.Value = partRequestInfo.OrderedAmount

                Dim bestillingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                bestillingskode.Direction = ParameterDirection.InputOutput
                bestillingskode.Value = partRequestInfo.OrderCode

                Dim restkode As New IBM.Data.DB2.iSeries.iDB2Parameter("restkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                restkode.Direction = ParameterDirection.InputOutput
                restkode.Value = ""

                Dim rabatt As New IBM.Data.DB2.iSeries.iDB2Parameter("rabatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                rabatt.Value = partRequestInfo.Discount

                Dim pris As New IBM.Data.DB2.iSeries.iDB2Parameter("pris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                ' The price comes from partRequestInfo.Price, not from an argument. Clearing it
                ' before the call sends an empty price.
                pris.Value = partRequestInfo.Price

                Dim deletekst As New IBM.Data.DB2.iSeries.iDB2Parameter("deletekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                deletekst.Direction = ParameterDirection.InputOutput
                ' parttext defaults to "", and the tax line always uses that default.
                deletekst.Value = parttext

                Dim salgskanalPar As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                salgskanalPar.Direction = ParameterDirection.InputOutput
                ' The variable is named salgskanalPar because the argument already uses
                ' salgskanal. The parameter object itself is still named "salgskanal".
                salgskanalPar.Value = salgskanal

                Dim momskode As New IBM.Data.DB2.iSeries.iDB2Parameter("momskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                momskode.Direction = ParameterDirection.InputOutput
                ' No tax code can be passed in this overload, so momskode is always sent empty.
                momskode.Value = ""

                Dim enhetsbetegnelse As New IBM.Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                enhetsbetegnelse.Value = ""

                Dim lagernr As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                lagernr.Direction = ParameterDirection.InputOutput
                lagernr.Value = ""

                Dim programinfo As New IBM.Data.DB2.iSeries.iDB2Parameter("programinfo", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                programinfo.Direction = ParameterDirection.InputOutput
                programinfo.Value = ""

                Dim programdata As New IBM.Data.DB2.iSeries.iDB2Parameter("programdata", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                programdata.Direction = ParameterDirection.InputOutput
                programdata.Value = ""

                Dim tilbud As New IBM.Data.DB2.iSeries.iDB2Parameter("tilbud", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilbud.Direction = ParameterDirection.InputOutput
                ' offerPar goes to tilbud and is passed on both to the tax line and to
                ' AddSuplements.
                tilbud.Value = offerPar

                Dim behkode As New IBM.Data.DB2.iSeries.iDB2Parameter("behkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "22"

                Dim retkode As New IBM.Data.DB2.iSeries.iDB2Parameter("retkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retkode.Direction = ParameterDirection.InputOutput
                retkode.Value = "00"

                With .Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(linjetype)
                    .Add(kunpaafaktura)
                    .Add(skaffekode)
                    .Add(delenummer)
                    .Add(antall)
                    .Add(antalllevert)
                    .Add(antallrestnotert)
                    .Add(bestillingskode)
                    .Add(restkode)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(deletekst)
                    .Add(salgskanalPar)
                    .Add(momskode)
                    .Add(enhetsbetegnelse)
                    .Add(lagernr)
                    .Add(programinfo)
                    .Add(programdata)
                    .Add(tilbud)
                    .Add(behkode)
                    .Add(retkode)
                End With

                ' If this throws, neither a tax line nor supplements are added.
                cmd.ExecuteNonQuery()
                ' Same read-back as the other overload. It must finish before the 84 check below,
                ' because the tax line sends the amounts, discount and order code just written
                ' here.
                With partRequestInfo
                    .DeliverCode = bestillingskode.Value.ToString.Trim
                    .DeliveredAmount = antalllevert.Value.ToString.Trim
                    .Discount = rabatt.Value.ToString.Trim
                    .OrderCode = restkode.Value.ToString.Trim
                    .OrderedAmount = antallrestnotert.Value.ToString.Trim
                    .PartNumber = delenummer.Value.ToString.Trim
                    .PartText = deletekst.Value.ToString.Trim
                    .Price = pris.Value.ToString.Trim
                    .RequestedAmount = amount
                    .StorageNr = lagernr.Value.ToString.Trim
                    .Programinfo = programinfo.Value.ToString.Trim
                    .Programdata = programdata.Value.ToString.Trim
                End With
                ' The code is mapped after the read-back, so partRequestInfo is updated whatever
                ' the code.
                retCode = GetPartReturncode(retkode.Value)
                ' Only code 84 triggers extra work. Any other code, success or error, goes
                ' straight on to the supplements step.
                If retCode = PartReturnCode.EnvironementTax_84 Then
                    ' On code 84 the programdata output holds the part number of the tax line to
                    ' add.
                    environementTaxPartNr = programdata.Value.ToString.Trim
                    ' The nested call sends partRequestInfo.Price as pris, so it is cleared here.
                    ' Otherwise the tax line would go out with the price just read back for this
                    ' part. Discount, amounts and order code still carry over from this call's
                    ' read-back.
                    partRequestInfo.Price = ""
                    ' The flag postpones the tax line until after the Using, so it is not added
                    ' while this call's command is still in use.
                    addEnvironementTax = True
                End If
            End With
        End Using
        'Add skjema
        If addEnvironementTax Then
            ' sequencenr is a String, so the + 1 turns it into a number and back into text: "10"
            ' gives "11", and "0010" also gives "11". A sequencenr that is not numeric throws
            ' here. The tax line is sent with reserve code "S", an empty text, sales channel and
            ' display code, and the same amount as the part. partRequestInfo is passed on ByRef,
            ' so after this call it holds the values read back for the tax line, not for the
            ' original part. The nested call always adds supplements, whatever doAddSupplements
            ' was here. If the tax line itself returns 84, it recurses again with the next
            ' sequence number.
            AddPartLine(ordernr, sequencenr + 1, linetype, environementTaxPartNr, partRequestInfo, server, amount, "S", offerPar, True)
        End If

        'Add supplements for offerpar
        If doAddSupplements Then
            ' When code 84 led to a tax line, the nested call has already run AddSuplements,
            ' because it was passed True. With the default here, AddSuplements therefore runs
            ' twice for the order: once inside the tax-line call and once here.
            AddSuplements(ordernr, server, offerPar)
        End If

        ' The return value reports the part line only. A failure code from the tax line is not
        ' passed back, but an exception thrown by it still reaches the caller.
        Return retCode
    End Function


#End Region

End Class
End Namespace
