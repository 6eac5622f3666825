Imports IBM.Data.DB2.iSeries
Namespace WorkShop
Partial Public Class WorkshopOrder
    ''' <summary>
    ''' Sends a price line to dtp220CL with behkode "23" and copies every value the procedure hands
    ''' back into the request. It then calls AddSuplements for the order.
    ''' </summary>
    Public Shared Function RemovePriceLine(ByVal pricerequest As ServicePriceRequest, ByVal server As Iseries.Server) As ServicePriceRequest
        ' returnPriceRequest is where every input below is read from and where every output is
        ' written after the call. The method returns this variable, not the pricerequest argument.
        Dim returnPriceRequest As ServicePriceRequest = pricerequest
        ' The Using block disposes only the command when it ends, after AddSuplements has run.
        ' server.Connection is not disposed here, so the same connection stays usable for the
        ' caller and for later calls.
        Using comm As New iDB2Command
            With comm
                ' The sixteen ? markers are positional. The order of the Add calls below decides
                ' which value lands in each slot of dtp220CL, and the parameter names play no part
                ' in that. Adding, removing or moving a parameter means changing the marker count
                ' and the Add order together.
                .CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The connection is taken from server as it is. Nothing in this method opens or
                ' closes it.
                .Connection = server.Connection
                ' Every slot is typed iDB2Char, so amounts and prices also travel as character
                ' data. Each value read back is turned into a string with ToString before it is
                ' stored in the request.
                Dim paramLine As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                ' Every parameter is InputOutput so the procedure can hand values back in the same
                ' slots. All of them except behkode are read again after the call.
                paramLine.Direction = ParameterDirection.InputOutput
                ' The order number goes out in the first slot. The same slot is read back into
                ' ordernr after the call, so the procedure can change the order number the caller
                ' sees.
                paramLine.Value = returnPriceRequest.ordernr

                ' The data line number and sequence number fill slots two and three. Both are sent
                ' exactly as the request holds them, with no cleaning.
                Dim paramDatalinenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                paramDatalinenr.Direction = ParameterDirection.InputOutput
                paramDatalinenr.Value = returnPriceRequest.datalinenr

                Dim paramsekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                paramsekvensnr.Direction = ParameterDirection.InputOutput
                paramsekvensnr.Value = returnPriceRequest.sequencenr

                ' Line type and the invoice-only flag fill slots four and five. Like the other
                ' plain fields, they are passed through untouched and trimmed on the way back.
                Dim paramlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                paramlinjetype.Direction = ParameterDirection.InputOutput
                paramlinjetype.Value = returnPriceRequest.linetype

                Dim paramkunpafaktura As New iDB2Parameter("kunpafaktura", iDB2DbType.iDB2Char)
                paramkunpafaktura.Direction = ParameterDirection.InputOutput
                paramkunpafaktura.Value = returnPriceRequest.onlyinvoice

                Dim paramantall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                paramantall.Direction = ParameterDirection.InputOutput
                ' Amount, discount and price go through RemoveNonInteger before they are sent.
                ' After the call, these fields hold what the procedure returned, not the caller's
                ' original strings.
                paramantall.Value = RemoveNonInteger(returnPriceRequest.amount)

                ' Discount is slot seven. It goes through the same RemoveNonInteger step as
                ' amount, so the string sent can differ from the one in the request.
                Dim paramrabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                paramrabatt.Direction = ParameterDirection.InputOutput
                paramrabatt.Value = RemoveNonInteger(returnPriceRequest.discount)

                ' Price is slot eight and the last of the three values run through
                ' RemoveNonInteger. Every slot after it is sent as the request holds it.
                Dim parampris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                parampris.Direction = ParameterDirection.InputOutput
                parampris.Value = RemoveNonInteger(returnPriceRequest.price)

                ' Sales channel and tax code fill slots nine and ten. Unlike amount, discount and
                ' price, they are not passed through RemoveNonInteger.
                Dim paramsalgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paramsalgskanal.Direction = ParameterDirection.InputOutput
                paramsalgskanal.Value = returnPriceRequest.saleschannel

                Dim parammomskode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                parammomskode.Direction = ParameterDirection.InputOutput
                parammomskode.Value = returnPriceRequest.taxcode

                ' The text fill slot eleven. It is sent at whatever length the request holds,
                ' because this method has no cut like the one in UpdateTextLine.
                Dim paramtekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                paramtekst.Direction = ParameterDirection.InputOutput
                paramtekst.Value = returnPriceRequest.text

                ' Operation code and operation number fill slots twelve and thirteen. They are
                ' sent as they are and come back trimmed into operationcode and operationnr.
                Dim paramoperasjonskode As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                paramoperasjonskode.Direction = ParameterDirection.InputOutput
                paramoperasjonskode.Value = returnPriceRequest.operationcode

                Dim paramoperasjonsnummer As New iDB2Parameter("operasjonsnummer", iDB2DbType.iDB2Char)
                paramoperasjonsnummer.Direction = ParameterDirection.InputOutput
                paramoperasjonsnummer.Value = returnPriceRequest.operationnr

                ' Offer is slot fourteen. The value read back into offer comes from this slot
                ' after the call, but AddSuplements is later given pricerequest.offer.
                Dim paramtilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paramtilbud.Direction = ParameterDirection.InputOutput
                paramtilbud.Value = returnPriceRequest.offer

                ' behkode is slot fifteen. It is the only slot whose output is never copied back
                ' into the request.
                Dim parambehkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                parambehkode.Direction = ParameterDirection.InputOutput
                ' This is the only input that differs from NewPriceLine and NewPriceOperationLine,
                ' which both send "22" to the same procedure.
                parambehkode.Value = "23"

                ' returkode is the sixteenth and last slot. It is the only input that does not
                ' come from the request.
                Dim paramreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paramreturkode.Direction = ParameterDirection.InputOutput
                ' Seeded with "00", and whatever is left in this slot after the call becomes
                ' returnedstatus. If the procedure never writes it, "00" comes back.
                paramreturkode.Value = "00" 'meaning OK

                ' Slot order runs from ordernr first to returkode last. For example, swapping the
                ' rabatt and pris Add calls would send the discount into the price slot and the
                ' price into the discount slot, with no error raised.
                With .Parameters
                    .Add(paramLine)
                    .Add(paramDatalinenr)
                    .Add(paramsekvensnr)
                    .Add(paramlinjetype)
                    .Add(paramkunpafaktura)
                    .Add(paramantall)
                    .Add(paramrabatt)
                    .Add(parampris)
                    .Add(paramsalgskanal)
                    .Add(parammomskode)
                    .Add(paramtekst)
                    .Add(paramoperasjonskode)
                    .Add(paramoperasjonsnummer)
                    .Add(paramtilbud)
                    .Add(parambehkode)
                    .Add(paramreturkode)
                End With

                ' A returkode other than "00" does not raise an exception here. Callers have to
                ' check returnedstatus on the returned request themselves.
                .ExecuteNonQuery()
                ' From here every field is overwritten with the procedure's output. The returned
                ' request therefore reflects what dtp220CL left in each slot.
                returnPriceRequest.ordernr = paramLine.Value.ToString.Trim
                returnPriceRequest.datalinenr = paramDatalinenr.Value.ToString.Trim
                returnPriceRequest.sequencenr = paramsekvensnr.Value.ToString.Trim
                returnPriceRequest.linetype = paramlinjetype.Value.ToString.Trim
                returnPriceRequest.onlyinvoice = paramkunpafaktura.Value.ToString.Trim
                ' amount, discount and price are read back trimmed. A value padded with blanks in
                ' its fixed-length character slot comes back without leading or trailing spaces.
                returnPriceRequest.amount = paramantall.Value.ToString.Trim
                returnPriceRequest.discount = paramrabatt.Value.ToString.Trim
                returnPriceRequest.price = parampris.Value.ToString.Trim
                returnPriceRequest.saleschannel = paramsalgskanal.Value.ToString.Trim
                returnPriceRequest.taxcode = parammomskode.Value.ToString.Trim
                ' Here the text is trimmed, so a padded text comes back without trailing blanks.
                ' The two methods that add price lines keep them instead.
                returnPriceRequest.text = paramtekst.Value.ToString.Trim
                returnPriceRequest.operationcode = paramoperasjonskode.Value.ToString.Trim
                returnPriceRequest.operationnr = paramoperasjonsnummer.Value.ToString.Trim
                returnPriceRequest.offer = paramtilbud.Value.ToString.Trim
                ' returnedstatus is filled only from returkode. It is the field callers should
                ' compare with "00" to see whether the procedure accepted the removal.
                returnPriceRequest.returnedstatus = paramreturkode.Value.ToString.Trim


            End With
            ' This runs whenever ExecuteNonQuery returns, whatever returnedstatus holds. If the
            ' call throws, it is skipped and the exception reaches the caller.
            AddSuplements(pricerequest.ordernr, server, pricerequest.offer)
        End Using
        ' If ExecuteNonQuery or AddSuplements throws, the method never gets here and the exception
        ' goes to the caller.
        Return returnPriceRequest
    End Function
    ''' <summary>
    ''' Updates a text line through dtp218CL with behkode "21". Text longer than 67 characters is
    ''' cut before it is sent.
    ''' </summary>
    Public Shared Function UpdateTextLine(ByVal textrequest As ServiceTextRequest, ByVal server As Iseries.Server) As ServiceTextRequest
        ' Inputs are read from textrequest, and outputs are written to returnTextRequest, which is
        ' what the method returns.
        Dim returnTextRequest As ServiceTextRequest = textrequest
        Using comm As New iDB2Command
            With comm
                ' The eleven ? markers are positional, so the Add order below must match the
                ' parameter list of dtp218CL. The names given to the parameters do not bind them.
                .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?,?)"
                ' As in the price methods, the connection is taken from server as it is and is
                ' never opened or closed in this method.
                .Connection = server.Connection
                ' The order number is slot one of eleven and is read back into ordernr after the
                ' call.
                Dim paramOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paramOrdrenr.Direction = ParameterDirection.InputOutput
                paramOrdrenr.Value = textrequest.ordernr

                Dim paramDatalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                paramDatalinjenr.Direction = ParameterDirection.InputOutput
                paramDatalinjenr.Value = textrequest.datalinenr

                Dim paramSekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                paramSekvensnr.Direction = ParameterDirection.InputOutput
                paramSekvensnr.Value = textrequest.sequencenr

                Dim paramLinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                paramLinjetype.Direction = ParameterDirection.InputOutput
                paramLinjetype.Value = textrequest.linetype

                ' The invoice-only flag is slot five. It has the same role here as the
                ' kunpafaktura slot of dtp220CL, but dtp218CL names it differently.
                Dim params218kunfaktura As New iDB2Parameter("kunfaktura", iDB2DbType.iDB2Char)
                params218kunfaktura.Direction = ParameterDirection.InputOutput
                params218kunfaktura.Value = textrequest.onlyinvoice

                Dim paramtekst67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
                paramtekst67.Direction = ParameterDirection.InputOutput
                ' This shortens textrequest.text itself, not just the value sent. For example, an
                ' 80-character text becomes its first 67 characters. A text of Nothing throws
                ' here, because Length is read before anything is sent.
                If textrequest.text.Length > 67 Then textrequest.text = textrequest.text.Substring(0, 67)
                paramtekst67.Value = textrequest.text

                ' replacetxt is slot seven. It is sent untouched and read back trimmed, so it ends
                ' up without the trailing blanks that the text keeps.
                Dim paramerstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                paramerstattTxt.Direction = ParameterDirection.InputOutput
                paramerstattTxt.Value = textrequest.replacetxt

                ' offer is sent in slot eight, but its output is never read back. The returned
                ' request's offer is therefore not updated from the procedure.
                Dim paramtilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paramtilbud.Direction = ParameterDirection.InputOutput
                paramtilbud.Value = textrequest.offer

                ' opnr is slot nine. It is read back last, after returnedstatus, and the order of
                ' those reads has no effect on the result.
                Dim parQParamopnr As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
                parQParamopnr.Direction = ParameterDirection.InputOutput
                parQParamopnr.Value = textrequest.opnr

                Dim parambehkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                parambehkode.Direction = ParameterDirection.InputOutput
                ' "21" is the only input value besides the text cut that sets this method apart
                ' from NewTextLine, which sends "22" through the same eleven slots.
                parambehkode.Value = "21"

                Dim paramreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paramreturkode.Direction = ParameterDirection.InputOutput
                ' returkode is slot eleven. Whatever the procedure leaves in it becomes
                ' returnedstatus, and "00" stays there if the procedure never writes it.
                paramreturkode.Value = "00" 'meaning OK

                ' The eleven Add calls run from ordrenr to returkode and must keep the same order
                ' as the parameter list of dtp218CL.
                With .Parameters
                    .Add(paramOrdrenr)
                    .Add(paramDatalinjenr)
                    .Add(paramSekvensnr)
                    .Add(paramLinjetype)
                    .Add(params218kunfaktura)
                    .Add(paramtekst67)
                    .Add(paramerstattTxt)
                    .Add(paramtilbud)
                    .Add(parQParamopnr)
                    .Add(parambehkode)
                    .Add(paramreturkode)
                End With

                ' Neither text method calls AddSuplements after executing. That follow-up call is
                ' made only by the three methods that go through dtp220CL.
                .ExecuteNonQuery()
                returnTextRequest.ordernr = paramOrdrenr.Value.ToString.Trim
                returnTextRequest.datalinenr = paramDatalinjenr.Value.ToString.Trim
                returnTextRequest.sequencenr = paramSekvensnr.Value.ToString.Trim
                returnTextRequest.linetype = paramLinjetype.Value.ToString.Trim
                ' The five identifying fields come back trimmed. A caller that compares them with
                ' its own values gets the procedure's output, not the strings it sent.
                returnTextRequest.onlyinvoice = params218kunfaktura.Value.ToString.Trim
                ' Text is read back untrimmed, keeping any trailing blanks, while the other fields
                ' are trimmed.
                returnTextRequest.text = paramtekst67.Value.ToString
                returnTextRequest.replacetxt = paramerstattTxt.Value.ToString.Trim
                ' A returkode other than "00" raises no exception. The status reaches the caller
                ' only through returnedstatus.
                returnTextRequest.returnedstatus = paramreturkode.Value.ToString.Trim
                returnTextRequest.opnr = parQParamopnr.Value.ToString.Trim

            End With
        End Using
        ' The returned request holds the procedure's output for nine fields. offer keeps the value
        ' it had when the method started.
        Return returnTextRequest
    End Function

    ''' <summary>
    ''' Adds a text line through dtp218CL with behkode "22", using the same parameters as
    ''' UpdateTextLine. Unlike UpdateTextLine, the text is sent without the 67-character cut.
    ''' </summary>
    Public Shared Function NewTextLine(ByVal textrequest As ServiceTextRequest, ByVal server As Iseries.Server) As ServiceTextRequest
        ' This method builds the same eleven slots as UpdateTextLine. Only the text handling and
        ' the behkode value differ.
        Dim returnTextRequest As ServiceTextRequest = textrequest
        Using comm As New iDB2Command
            With comm
                .CommandText = "call ixneRa.dtp218CL(?,?,?,?,?,?,?,?,?,?,?)"
                ' The connection comes from server unchanged. The Using block disposes only the
                ' command.
                .Connection = server.Connection
                Dim paramOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paramOrdrenr.Direction = ParameterDirection.InputOutput
                paramOrdrenr.Value = textrequest.ordernr

                Dim paramDatalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                paramDatalinjenr.Direction = ParameterDirection.InputOutput
                paramDatalinjenr.Value = textrequest.datalinenr

                Dim paramSekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                paramSekvensnr.Direction = ParameterDirection.InputOutput
                paramSekvensnr.Value = textrequest.sequencenr

                Dim paramLinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                paramLinjetype.Direction = ParameterDirection.InputOutput
                paramLinjetype.Value = textrequest.linetype

                Dim params218kunfaktura As New iDB2Parameter("kunfaktura", iDB2DbType.iDB2Char)
                params218kunfaktura.Direction = ParameterDirection.InputOutput
                params218kunfaktura.Value = textrequest.onlyinvoice

                ' The text slot has the same name, text67, as in UpdateTextLine, but this method
                ' checks no length.
                Dim paramtekst67 As New iDB2Parameter("text67", iDB2DbType.iDB2Char)
                paramtekst67.Direction = ParameterDirection.InputOutput
                ' textrequest.text is passed as it is. A text longer than 67 characters is not
                ' cut, and the text is never read for Length, so no exception comes from that step
                ' here.
                paramtekst67.Value = textrequest.text

                Dim paramerstattTxt As New iDB2Parameter("erstattTxt", iDB2DbType.iDB2Char)
                paramerstattTxt.Direction = ParameterDirection.InputOutput
                paramerstattTxt.Value = textrequest.replacetxt

                ' offer goes out in slot eight, and its output is again never copied back.
                Dim paramtilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paramtilbud.Direction = ParameterDirection.InputOutput
                paramtilbud.Value = textrequest.offer

                Dim parQParamopnr As New iDB2Parameter("opnr", iDB2DbType.iDB2Char)
                parQParamopnr.Direction = ParameterDirection.InputOutput
                parQParamopnr.Value = textrequest.opnr

                Dim parambehkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                parambehkode.Direction = ParameterDirection.InputOutput
                ' "22" is the add code for dtp218CL. dtp220CL uses the same value for adding price
                ' lines.
                parambehkode.Value = "22"

                Dim paramreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paramreturkode.Direction = ParameterDirection.InputOutput
                paramreturkode.Value = "00" 'meaning OK

                ' The Add order must stay the same as in UpdateTextLine, because both methods call
                ' the same procedure with positional markers.
                With .Parameters
                    .Add(paramOrdrenr)
                    .Add(paramDatalinjenr)
                    .Add(paramSekvensnr)
                    .Add(paramLinjetype)
                    .Add(params218kunfaktura)
                    .Add(paramtekst67)
                    .Add(paramerstattTxt)
                    .Add(paramtilbud)
                    .Add(parQParamopnr)
                    .Add(parambehkode)
                    .Add(paramreturkode)
                End With

                ' ExecuteNonQuery runs the procedure, and any failure it raises ends the method
                ' before any field is overwritten.
                .ExecuteNonQuery()
                returnTextRequest.ordernr = paramOrdrenr.Value.ToString.Trim
                returnTextRequest.datalinenr = paramDatalinjenr.Value.ToString.Trim
                returnTextRequest.sequencenr = paramSekvensnr.Value.ToString.Trim
                returnTextRequest.linetype = paramLinjetype.Value.ToString.Trim
                returnTextRequest.onlyinvoice = params218kunfaktura.Value.ToString.Trim
                ' The text is stored untrimmed, the same as in UpdateTextLine.
                returnTextRequest.text = paramtekst67.Value.ToString
                returnTextRequest.replacetxt = paramerstattTxt.Value.ToString.Trim
                ' returnedstatus carries the procedure's verdict on the new line, and "00" stays
                ' there if the procedure left the slot alone.
                returnTextRequest.returnedstatus = paramreturkode.Value.ToString.Trim
                returnTextRequest.opnr = parQParamopnr.Value.ToString.Trim

            End With
        End Using
        ' The returned request holds the procedure's output for every field except offer.
        Return returnTextRequest
    End Function

    ''' <summary>
    ''' Adds a price line through dtp220CL with behkode "22" and reads back every slot. It then
    ''' calls AddSuplements for the order.
    ''' </summary>
    Public Shared Function NewPriceLine(ByVal pricerequest As ServicePriceRequest, ByVal server As Iseries.Server) As ServicePriceRequest
        ' returnPriceRequest is both the source of the sixteen inputs and the target of the
        ' outputs read after ExecuteNonQuery.
        Dim returnPriceRequest As ServicePriceRequest = pricerequest
        Using comm As New iDB2Command
            With comm
                .CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The method opens no connection, so server.Connection has to be usable before
                ' this method runs.
                .Connection = server.Connection
                Dim paramLine As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                paramLine.Direction = ParameterDirection.InputOutput
                paramLine.Value = returnPriceRequest.ordernr

                Dim paramDatalinenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                paramDatalinenr.Direction = ParameterDirection.InputOutput
                paramDatalinenr.Value = returnPriceRequest.datalinenr

                Dim paramsekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                paramsekvensnr.Direction = ParameterDirection.InputOutput
                paramsekvensnr.Value = returnPriceRequest.sequencenr

                Dim paramlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                paramlinjetype.Direction = ParameterDirection.InputOutput
                paramlinjetype.Value = returnPriceRequest.linetype

                Dim paramkunpafaktura As New iDB2Parameter("kunpafaktura", iDB2DbType.iDB2Char)
                paramkunpafaktura.Direction = ParameterDirection.InputOutput
                paramkunpafaktura.Value = returnPriceRequest.onlyinvoice

                Dim paramantall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                paramantall.Direction = ParameterDirection.InputOutput
                ' Amount, discount and price each pass through RemoveNonInteger, the same as in
                ' RemovePriceLine.
                paramantall.Value = RemoveNonInteger(returnPriceRequest.amount)

                Dim paramrabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                paramrabatt.Direction = ParameterDirection.InputOutput
                paramrabatt.Value = RemoveNonInteger(returnPriceRequest.discount)

                Dim parampris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                parampris.Direction = ParameterDirection.InputOutput
                parampris.Value = RemoveNonInteger(returnPriceRequest.price)

                Dim paramsalgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paramsalgskanal.Direction = ParameterDirection.InputOutput
                paramsalgskanal.Value = returnPriceRequest.saleschannel

                Dim parammomskode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                parammomskode.Direction = ParameterDirection.InputOutput
                parammomskode.Value = returnPriceRequest.taxcode

                Dim paramtekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                paramtekst.Direction = ParameterDirection.InputOutput
                ' Text is sent uncut and untrimmed. Any length limit is left to the parameter and
                ' the procedure.
                paramtekst.Value = returnPriceRequest.text

                Dim paramoperasjonskode As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                paramoperasjonskode.Direction = ParameterDirection.InputOutput
                paramoperasjonskode.Value = returnPriceRequest.operationcode

                Dim paramoperasjonsnummer As New iDB2Parameter("operasjonsnummer", iDB2DbType.iDB2Char)
                paramoperasjonsnummer.Direction = ParameterDirection.InputOutput
                paramoperasjonsnummer.Value = returnPriceRequest.operationnr

                Dim paramtilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paramtilbud.Direction = ParameterDirection.InputOutput
                paramtilbud.Value = returnPriceRequest.offer

                Dim parambehkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                parambehkode.Direction = ParameterDirection.InputOutput
                ' "22" is what separates this call from RemovePriceLine, which sends "23" in the
                ' same slot.
                parambehkode.Value = "22"

                Dim paramreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paramreturkode.Direction = ParameterDirection.InputOutput
                paramreturkode.Value = "00" 'meaning OK

                ' The sixteen Add calls keep exactly the order used by RemovePriceLine and
                ' NewPriceOperationLine.
                With .Parameters
                    .Add(paramLine)
                    .Add(paramDatalinenr)
                    .Add(paramsekvensnr)
                    .Add(paramlinjetype)
                    .Add(paramkunpafaktura)
                    .Add(paramantall)
                    .Add(paramrabatt)
                    .Add(parampris)
                    .Add(paramsalgskanal)
                    .Add(parammomskode)
                    .Add(paramtekst)
                    .Add(paramoperasjonskode)
                    .Add(paramoperasjonsnummer)
                    .Add(paramtilbud)
                    .Add(parambehkode)
                    .Add(paramreturkode)
                End With

                ' If ExecuteNonQuery throws, nothing is read back and AddSuplements is not
                ' reached.
                .ExecuteNonQuery()
                returnPriceRequest.ordernr = paramLine.Value.ToString.Trim
                returnPriceRequest.datalinenr = paramDatalinenr.Value.ToString.Trim
                returnPriceRequest.sequencenr = paramsekvensnr.Value.ToString.Trim
                returnPriceRequest.linetype = paramlinjetype.Value.ToString.Trim
                returnPriceRequest.onlyinvoice = paramkunpafaktura.Value.ToString.Trim
                ' The three numeric fields are replaced with the procedure's trimmed output. The
                ' string held afterwards can differ from what RemoveNonInteger produced.
                returnPriceRequest.amount = paramantall.Value.ToString.Trim
                returnPriceRequest.discount = paramrabatt.Value.ToString.Trim
                returnPriceRequest.price = parampris.Value.ToString.Trim
                returnPriceRequest.saleschannel = paramsalgskanal.Value.ToString.Trim
                returnPriceRequest.taxcode = parammomskode.Value.ToString.Trim
                ' Unlike the other fields, text is read back without Trim, so trailing blanks of
                ' the fixed-length value are kept. RemovePriceLine trims it.
                returnPriceRequest.text = paramtekst.Value.ToString
                returnPriceRequest.operationcode = paramoperasjonskode.Value.ToString.Trim
                returnPriceRequest.operationnr = paramoperasjonsnummer.Value.ToString.Trim
                returnPriceRequest.offer = paramtilbud.Value.ToString.Trim
                ' returnedstatus is "00" unless the procedure writes another value into returkode.
                returnPriceRequest.returnedstatus = paramreturkode.Value.ToString.Trim


            End With
            ' AddSuplements is given pricerequest.ordernr and pricerequest.offer, not the fields
            ' of returnPriceRequest, and it runs whatever returnedstatus holds.
            AddSuplements(pricerequest.ordernr, server, pricerequest.offer)
        End Using
        ' The caller gets the request with every slot except behkode copied back.
        Return returnPriceRequest
    End Function

    ''' <summary>
    ''' Lists the sub-operations of an operation code from the rows dtp054r returns. If no rows come
    ''' back, the result is an empty list, never Nothing.
    ''' </summary>
    Public Shared Function GetSubOperations(ByVal operation As String, ByVal server As Iseries.Server) As List(Of OpCode)
        ' The list is created before the call, so an exception later on means no list is returned
        ' at all.
        Dim returnList As New List(Of OpCode)
        Using comm As New iDB2Command
            With comm
                ' Two positional markers: slot one takes the operation code and slot two takes the
                ' model code.
                .CommandText = "call ixneRa.dtp054r(?,?)"
                ' The connection is used as given, and rows are read through it by the data reader
                ' below.
                .Connection = server.Connection
                Dim paramopcode As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                paramopcode.Direction = ParameterDirection.InputOutput
                ' The output side of this slot is never read back, so only the rows returned
                ' matter.
                paramopcode.Value = operation

                Dim parammodel As New iDB2Parameter("modellkode", iDB2DbType.iDB2Char)
                parammodel.Direction = ParameterDirection.InputOutput
                ' The model code is always sent as an empty string, so the caller cannot choose
                ' it.
                parammodel.Value = ""
                With .Parameters
                    .Add(paramopcode)
                    .Add(parammodel)
                End With

                ' ExecuteReader returns the rows of the procedure's result set. The InputOutput
                ' values in the two slots are not read at any point.
                Dim rdr As iDB2DataReader = .ExecuteReader
                ' Each row read adds one OpCode, in the order the procedure returns the rows.
                ' Duplicate rows give duplicate entries.
                Do While rdr.Read
                    Dim op As New OpCode
                    ' Only columns 0 and 2 are read, and column 1 is skipped. The values are not
                    ' trimmed, and a DBNull column gives an empty string through ToString.
                    op.code = rdr(0).ToString
                    op.text = rdr(2).ToString
                    returnList.Add(op)
                Loop
                ' The reader is closed before the Using block disposes the command.
                rdr.Close()
                rdr = Nothing
            End With
        End Using
        ' The list holds one entry for each row returned, and it is empty when no rows came back.
        Return returnList
    End Function

    ''' <summary>
    ''' This sends the same procedure, the same parameters and the same behkode "22" as
    ''' NewPriceLine. For the same request the two calls pass identical values.
    ''' </summary>
    Public Shared Function NewPriceOperationLine(ByVal pricerequest As ServicePriceRequest, ByVal server As Iseries.Server) As ServicePriceRequest
        ' returnPriceRequest serves as both input and output, the same as in NewPriceLine.
        Dim returnPriceRequest As ServicePriceRequest = pricerequest
        Using comm As New iDB2Command
            With comm
                .CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The method uses server.Connection as it stands, without opening or closing it.
                .Connection = server.Connection
                Dim paramLine As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
                paramLine.Direction = ParameterDirection.InputOutput
                paramLine.Value = returnPriceRequest.ordernr

                Dim paramDatalinenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                paramDatalinenr.Direction = ParameterDirection.InputOutput
                paramDatalinenr.Value = returnPriceRequest.datalinenr

                Dim paramsekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                paramsekvensnr.Direction = ParameterDirection.InputOutput
                paramsekvensnr.Value = returnPriceRequest.sequencenr

                Dim paramlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
                paramlinjetype.Direction = ParameterDirection.InputOutput
                paramlinjetype.Value = returnPriceRequest.linetype

                Dim paramkunpafaktura As New iDB2Parameter("kunpafaktura", iDB2DbType.iDB2Char)
                paramkunpafaktura.Direction = ParameterDirection.InputOutput
                paramkunpafaktura.Value = returnPriceRequest.onlyinvoice

                Dim paramantall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                paramantall.Direction = ParameterDirection.InputOutput
                ' Amount, discount and price pass through RemoveNonInteger, as in the other two
                ' price-line methods.
                paramantall.Value = RemoveNonInteger(returnPriceRequest.amount)

                Dim paramrabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                paramrabatt.Direction = ParameterDirection.InputOutput
                paramrabatt.Value = RemoveNonInteger(returnPriceRequest.discount)

                Dim parampris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                parampris.Direction = ParameterDirection.InputOutput
                parampris.Value = RemoveNonInteger(returnPriceRequest.price)

                Dim paramsalgskanal As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                paramsalgskanal.Direction = ParameterDirection.InputOutput
                paramsalgskanal.Value = returnPriceRequest.saleschannel

                Dim parammomskode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                parammomskode.Direction = ParameterDirection.InputOutput
                parammomskode.Value = returnPriceRequest.taxcode

                Dim paramtekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                paramtekst.Direction = ParameterDirection.InputOutput
                paramtekst.Value = returnPriceRequest.text

                Dim paramoperasjonskode As New iDB2Parameter("operasjonskode", iDB2DbType.iDB2Char)
                paramoperasjonskode.Direction = ParameterDirection.InputOutput
                ' The operation code is sent in slot twelve untouched. Nothing in this method
                ' checks it against the codes GetSubOperations returns.
                paramoperasjonskode.Value = returnPriceRequest.operationcode


                Dim paramoperasjonsnummer As New iDB2Parameter("operasjonsnummer", iDB2DbType.iDB2Char)
                paramoperasjonsnummer.Direction = ParameterDirection.InputOutput
                paramoperasjonsnummer.Value = returnPriceRequest.operationnr

                Dim paramtilbud As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                paramtilbud.Direction = ParameterDirection.InputOutput
                paramtilbud.Value = returnPriceRequest.offer

                Dim parambehkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                parambehkode.Direction = ParameterDirection.InputOutput
                ' behkode "22" makes this an add call through dtp220CL, the same as NewPriceLine.
                parambehkode.Value = "22"

                Dim paramreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                paramreturkode.Direction = ParameterDirection.InputOutput
                paramreturkode.Value = "00" 'meaning OK

                ' The sixteen Add calls keep the slot order shared by all three price-line
                ' methods.
                With .Parameters
                    .Add(paramLine)
                    .Add(paramDatalinenr)
                    .Add(paramsekvensnr)
                    .Add(paramlinjetype)
                    .Add(paramkunpafaktura)
                    .Add(paramantall)
                    .Add(paramrabatt)
                    .Add(parampris)
                    .Add(paramsalgskanal)
                    .Add(parammomskode)
                    .Add(paramtekst)
                    .Add(paramoperasjonskode)
                    .Add(paramoperasjonsnummer)
                    .Add(paramtilbud)
                    .Add(parambehkode)
                    .Add(paramreturkode)
                End With

                ' ExecuteNonQuery raises no exception for a returkode other than "00". Callers
                ' must check returnedstatus themselves.
                .ExecuteNonQuery()
                returnPriceRequest.ordernr = paramLine.Value.ToString.Trim
                returnPriceRequest.datalinenr = paramDatalinenr.Value.ToString.Trim
                returnPriceRequest.sequencenr = paramsekvensnr.Value.ToString.Trim
                returnPriceRequest.linetype = paramlinjetype.Value.ToString.Trim
                returnPriceRequest.onlyinvoice = paramkunpafaktura.Value.ToString.Trim
                returnPriceRequest.amount = paramantall.Value.ToString.Trim
                returnPriceRequest.discount = paramrabatt.Value.ToString.Trim
                returnPriceRequest.price = parampris.Value.ToString.Trim
                returnPriceRequest.saleschannel = paramsalgskanal.Value.ToString.Trim
                returnPriceRequest.taxcode = parammomskode.Value.ToString.Trim
                ' The text keeps its trailing blanks, the same as in NewPriceLine.
                returnPriceRequest.text = paramtekst.Value.ToString
                returnPriceRequest.operationcode = paramoperasjonskode.Value.ToString.Trim
                returnPriceRequest.operationnr = paramoperasjonsnummer.Value.ToString.Trim
                returnPriceRequest.offer = paramtilbud.Value.ToString.Trim
                returnPriceRequest.returnedstatus = paramreturkode.Value.ToString.Trim


            End With
            ' AddSuplements receives the order number and offer from the pricerequest argument,
            ' after the procedure has returned normally.
            AddSuplements(pricerequest.ordernr, server, pricerequest.offer)
        End Using
        ' If the call or AddSuplements throws, the method never reaches this return and the caller
        ' sees the exception.
        Return returnPriceRequest
    End Function
End Class
End Namespace
