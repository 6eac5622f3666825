' Writes workshop order part lines and price lines to an IBM i host by calling host programs
' through the DB2 iSeries provider. Each of the three public methods copies the request's fields
' into positional InputOutput parameters and runs a CALL on the connection owned by the passed
' server, without opening or closing it. Afterwards it copies back whatever the host program left
' in those parameters, including a status from the last parameter. NewPartLine and UpdatePartLine
' both call dtp219CL and differ mainly in the processing code they send ("22" versus "21") and in
' how they tidy the results; UpdatePriceLine calls dtp220CL with a shorter list. Each ends by
' calling AddSuplements, which therefore runs only if the host call raised no exception.
Imports IBM.Data.DB2.iSeries
Namespace WorkShop
Partial Public Class WorkshopOrder

    ''' <summary>
    ''' Sends a part line to dtp219CL with processing code "22" and returns the request refilled
    ''' from the values the host program wrote back. Numeric text fields are trimmed and an empty
    ''' price becomes "0,00", so callers get display-ready strings. If ExecuteNonQuery throws,
    ''' nothing is read back and AddSuplements is not called.
    ''' </summary>
    Public Shared Function NewPartLine(ByRef partrequest As ServicePartRequest, ByVal server As Iseries.Server) As ServicePartRequest
        Dim retpart As ServicePartRequest
        ' retpart and partrequest start as the same value. All later reads and writes go through
        ' retpart, while the AddSuplements call below reads partrequest.
        retpart = partrequest

        ' Long part texts are cut before they are sent: a 60-character text becomes its first 47
        ' characters, and a text of exactly 48 characters passes unchanged.
        If retpart.parttxt.Length > 48 Then
            retpart.parttxt = retpart.parttxt.Substring(0, 47)
        End If
        ' The Using block disposes the command even when the call throws. The connection comes
        ' from the server object, and its lifetime stays with that object.
        Using cmd As New iDB2Command
            With cmd
                ' The 24 question marks are bound by position, not by parameter name. The Add
                ' calls below must therefore stay in the same order and number as the host
                ' program's parameter list.
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection

                ' Every parameter in this method uses the same type code 7 and is InputOutput,
                ' because the host program can overwrite any field and each one is read back after
                ' the call.
                Dim v_ordrenr As New iDB2Parameter("ordrenr", CType(7, iDB2DbType))
                v_ordrenr.Direction = ParameterDirection.InputOutput
                v_ordrenr.Value = retpart.ordernr

                Dim v_datalinjenr As New iDB2Parameter("datalinjenr", CType(7, iDB2DbType))
                v_datalinjenr.Direction = ParameterDirection.InputOutput
                v_datalinjenr.Value = retpart.datalinenr

                Dim v_sekvensnr As New iDB2Parameter("sekvensnr", CType(7, iDB2DbType))
                v_sekvensnr.Direction = ParameterDirection.InputOutput
                v_sekvensnr.Value = retpart.sequencenr

                Dim v_linjetype As New iDB2Parameter("linjetype", CType(7, iDB2DbType))
                v_linjetype.Direction = ParameterDirection.InputOutput
                v_linjetype.Value = retpart.linetype

                Dim v_kunpaafaktura As New iDB2Parameter("kunpaafaktura", CType(7, iDB2DbType))
                v_kunpaafaktura.Direction = ParameterDirection.InputOutput
                v_kunpaafaktura.Value = retpart.onlyinvoice

                Dim v_skaffekode As New iDB2Parameter("skaffekode", CType(7, iDB2DbType))
                v_skaffekode.Direction = ParameterDirection.InputOutput
                v_skaffekode.Value = retpart.delivercode

                Dim v_delenummer As New iDB2Parameter("delenummer", CType(7, iDB2DbType))
                v_delenummer.Direction = ParameterDirection.InputOutput
                v_delenummer.Value = retpart.partnr

                Dim v_antall As New iDB2Parameter("antall", CType(7, iDB2DbType))
                v_antall.Direction = ParameterDirection.InputOutput
                v_antall.Value = retpart.amount

                Dim v_antalllevert As New iDB2Parameter("antalllevert", CType(7, iDB2DbType))
                v_antalllevert.Direction = ParameterDirection.InputOutput
                v_antalllevert.Value = retpart.amountdelivered

                Dim v_antallrestnotert As New iDB2Parameter("antallrestnotert", CType(7, iDB2DbType))
                v_antallrestnotert.Direction = ParameterDirection.InputOutput
                v_antallrestnotert.Value = retpart.amountrest

                Dim v_bestillingskode As New iDB2Parameter("bestillingskode", CType(7, iDB2DbType))
                v_bestillingskode.Direction = ParameterDirection.InputOutput
                v_bestillingskode.Value = retpart.ordercode

                Dim v_restkode As New iDB2Parameter("restkode", CType(7, iDB2DbType))
                v_restkode.Direction = ParameterDirection.InputOutput
                v_restkode.Value = retpart.restcode

                Dim v_rabatt As New iDB2Parameter("rabatt", CType(7, iDB2DbType))
                v_rabatt.Direction = ParameterDirection.InputOutput
                v_rabatt.Value = retpart.discount

                Dim v_pris As New iDB2Parameter("pris", CType(7, iDB2DbType))
                v_pris.Direction = ParameterDirection.InputOutput
                v_pris.Value = retpart.price

                Dim v_deletekst As New iDB2Parameter("deletekst", CType(7, iDB2DbType))
                v_deletekst.Direction = ParameterDirection.InputOutput
                v_deletekst.Value = retpart.parttxt

                Dim v_salgskanal As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                v_salgskanal.Direction = ParameterDirection.InputOutput
                v_salgskanal.Value = retpart.saleschannel

                Dim v_momskode As New iDB2Parameter("momskode", CType(7, iDB2DbType))
                v_momskode.Direction = ParameterDirection.InputOutput
                v_momskode.Value = retpart.taxcode

                Dim v_enhetsbetegnelse As New iDB2Parameter("enhetsbetegnelse", CType(7, iDB2DbType))
                v_enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                v_enhetsbetegnelse.Value = retpart.unitdesc

                Dim v_lagernr As New iDB2Parameter("lagernr", CType(7, iDB2DbType))
                v_lagernr.Direction = ParameterDirection.InputOutput
                v_lagernr.Value = retpart.storenr

                Dim v_programinfo As New iDB2Parameter("programinfo", CType(7, iDB2DbType))
                v_programinfo.Direction = ParameterDirection.InputOutput
                v_programinfo.Value = retpart.proginfo

                Dim v_programdata As New iDB2Parameter("programdata", CType(7, iDB2DbType))
                v_programdata.Direction = ParameterDirection.InputOutput
                v_programdata.Value = retpart.progdata

                Dim v_tilbud As New iDB2Parameter("tilbud", CType(7, iDB2DbType))
                v_tilbud.Direction = ParameterDirection.InputOutput
                v_tilbud.Value = retpart.offer

                Dim v_behkode As New iDB2Parameter("behkode", CType(7, iDB2DbType))
                v_behkode.Direction = ParameterDirection.InputOutput
                ' The processing code sent to dtp219CL is what separates this call from
                ' UpdatePartLine, which sends "21". Apart from that and the text truncation, the
                ' inputs are identical.
                v_behkode.Value = "22"

                Dim v_retkode As New iDB2Parameter("retkode", CType(7, iDB2DbType))
                v_retkode.Direction = ParameterDirection.InputOutput
                ' The return code is seeded with "00" before the call. The value the host leaves
                ' here ends up in returnedstatus.
                v_retkode.Value = "00"

                ' The add order here defines the positional mapping to the CALL markers. Inserting
                ' or reordering a parameter shifts every later field by one position.
                With .Parameters
                    .Add(v_ordrenr)
                    .Add(v_datalinjenr)
                    .Add(v_sekvensnr)
                    .Add(v_linjetype)
                    .Add(v_kunpaafaktura)
                    .Add(v_skaffekode)
                    .Add(v_delenummer)
                    .Add(v_antall)
                    .Add(v_antalllevert)
                    .Add(v_antallrestnotert)
                    .Add(v_bestillingskode)
                    .Add(v_restkode)
                    .Add(v_rabatt)
                    .Add(v_pris)
                    .Add(v_deletekst)
                    .Add(v_salgskanal)
                    .Add(v_momskode)
                    .Add(v_enhetsbetegnelse)
                    .Add(v_lagernr)
                    .Add(v_programinfo)
                    .Add(v_programdata)
                    .Add(v_tilbud)
                    .Add(v_behkode)
                    .Add(v_retkode)
                End With

                ' Runs the host program. Output values are only available in the parameter objects
                ' after this returns.
                .ExecuteNonQuery()

                ' Copies each parameter back into the same field it was filled from, so the
                ' returned request reflects any values the host program changed or completed.
                With retpart
                    .ordernr = CType(v_ordrenr.Value, String)
                    .datalinenr = CType(v_datalinjenr.Value, String)
                    .sequencenr = CType(v_sekvensnr.Value, String)
                    .linetype = CType(v_linjetype.Value, String)
                    .onlyinvoice = CType(v_kunpaafaktura.Value, String)
                    .delivercode = CType(v_skaffekode.Value, String)
                    .partnr = CType(v_delenummer.Value, String)


                    ' The quantity, discount and price fields are read with ToString and Trim
                    ' instead of CType. A padded value such as "  5" comes back as "5", and a
                    ' DBNull becomes an empty string.
                    .amount = v_antall.Value.ToString.Trim
                    .amountdelivered = v_antalllevert.Value.ToString.Trim
                    .amountrest = v_antallrestnotert.Value.ToString.Trim
                    .ordercode = CType(v_bestillingskode.Value, String)
                    .restcode = CType(v_restkode.Value, String)
                    .discount = v_rabatt.Value.ToString.Trim
                    .price = v_pris.Value.ToString.Trim
                    ' An empty price after trimming is replaced with "0,00", which uses a comma as
                    ' decimal separator. A host value of "   " therefore reaches the caller as
                    ' "0,00".
                    If .price = "" Then
                        .price = "0,00"
                    End If
                    .parttxt = CType(v_deletekst.Value, String)
                    .saleschannel = CType(v_salgskanal.Value, String)
                    .taxcode = CType(v_momskode.Value, String)
                    .unitdesc = CType(v_enhetsbetegnelse.Value, String)
                    .storenr = CType(v_lagernr.Value, String)
                    .proginfo = CType(v_programinfo.Value, String)
                    .progdata = CType(v_programdata.Value, String)
                    .offer = CType(v_tilbud.Value, String)

                    ' The host's return code is stored but not checked here, so callers must
                    ' inspect returnedstatus themselves to tell success from failure.
                    .returnedstatus = CType(v_retkode.Value, String)
                End With
            End With
            ' Called after the command has run and while it is still inside the Using block. It
            ' receives the order number and offer from the request parameter rather than from
            ' retpart.
            AddSuplements(partrequest.ordernr, server, partrequest.offer)
        End Using


        ' Returns the refilled request. Because partrequest is ByRef, the caller's variable is the
        ' same one the method started from.
        Return retpart
    End Function
    ''' <summary>
    ''' Same parameter layout and host program as NewPartLine, but with processing code "21", no
    ''' truncation of the part text, and a plain CType read-back. Padded quantities therefore stay
    ''' padded, and an empty price stays empty instead of becoming "0,00".
    ''' </summary>
    Public Shared Function UpdatePartLine(ByVal partrequest As ServicePartRequest, ByVal server As Iseries.Server) As ServicePartRequest
        Dim retpart As ServicePartRequest
        retpart = partrequest

        Using cmd As New iDB2Command
            With cmd
                ' Uses the same 24-marker call as NewPartLine, so both methods must be changed
                ' together if the host program's parameter list changes.
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim v_ordrenr As New iDB2Parameter("ordrenr", CType(7, iDB2DbType))
                v_ordrenr.Direction = ParameterDirection.InputOutput
                v_ordrenr.Value = retpart.ordernr

                Dim v_datalinjenr As New iDB2Parameter("datalinjenr", CType(7, iDB2DbType))
                v_datalinjenr.Direction = ParameterDirection.InputOutput
                v_datalinjenr.Value = retpart.datalinenr

                Dim v_sekvensnr As New iDB2Parameter("sekvensnr", CType(7, iDB2DbType))
                v_sekvensnr.Direction = ParameterDirection.InputOutput
                v_sekvensnr.Value = retpart.sequencenr

                Dim v_linjetype As New iDB2Parameter("linjetype", CType(7, iDB2DbType))
                v_linjetype.Direction = ParameterDirection.InputOutput
                v_linjetype.Value = retpart.linetype

                Dim v_kunpaafaktura As New iDB2Parameter("kunpaafaktura", CType(7, iDB2DbType))
                v_kunpaafaktura.Direction = ParameterDirection.InputOutput
                v_kunpaafaktura.Value = retpart.onlyinvoice

                Dim v_skaffekode As New iDB2Parameter("skaffekode", CType(7, iDB2DbType))
                v_skaffekode.Direction = ParameterDirection.InputOutput
                v_skaffekode.Value = retpart.delivercode

                Dim v_delenummer As New iDB2Parameter("delenummer", CType(7, iDB2DbType))
                v_delenummer.Direction = ParameterDirection.InputOutput
                v_delenummer.Value = retpart.partnr

                Dim v_antall As New iDB2Parameter("antall", CType(7, iDB2DbType))
                v_antall.Direction = ParameterDirection.InputOutput
                v_antall.Value = retpart.amount

                Dim v_antalllevert As New iDB2Parameter("antalllevert", CType(7, iDB2DbType))
                v_antalllevert.Direction = ParameterDirection.InputOutput
                v_antalllevert.Value = retpart.amountdelivered

                Dim v_antallrestnotert As New iDB2Parameter("antallrestnotert", CType(7, iDB2DbType))
                v_antallrestnotert.Direction = ParameterDirection.InputOutput
                v_antallrestnotert.Value = retpart.amountrest

                Dim v_bestillingskode As New iDB2Parameter("bestillingskode", CType(7, iDB2DbType))
                v_bestillingskode.Direction = ParameterDirection.InputOutput
                v_bestillingskode.Value = retpart.ordercode

                Dim v_restkode As New iDB2Parameter("restkode", CType(7, iDB2DbType))
                v_restkode.Direction = ParameterDirection.InputOutput
                v_restkode.Value = retpart.restcode

                Dim v_rabatt As New iDB2Parameter("rabatt", CType(7, iDB2DbType))
                v_rabatt.Direction = ParameterDirection.InputOutput
                v_rabatt.Value = retpart.discount

                Dim v_pris As New iDB2Parameter("pris", CType(7, iDB2DbType))
                v_pris.Direction = ParameterDirection.InputOutput
                v_pris.Value = retpart.price

                Dim v_deletekst As New iDB2Parameter("deletekst", CType(7, iDB2DbType))
                v_deletekst.Direction = ParameterDirection.InputOutput
                v_deletekst.Value = retpart.parttxt

                Dim v_salgskanal As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                v_salgskanal.Direction = ParameterDirection.InputOutput
                v_salgskanal.Value = retpart.saleschannel

                Dim v_momskode As New iDB2Parameter("momskode", CType(7, iDB2DbType))
                v_momskode.Direction = ParameterDirection.InputOutput
                v_momskode.Value = retpart.taxcode

                Dim v_enhetsbetegnelse As New iDB2Parameter("enhetsbetegnelse", CType(7, iDB2DbType))
                v_enhetsbetegnelse.Direction = ParameterDirection.InputOutput
                v_enhetsbetegnelse.Value = retpart.unitdesc

                Dim v_lagernr As New iDB2Parameter("lagernr", CType(7, iDB2DbType))
                v_lagernr.Direction = ParameterDirection.InputOutput
                v_lagernr.Value = retpart.storenr

                Dim v_programinfo As New iDB2Parameter("programinfo", CType(7, iDB2DbType))
                v_programinfo.Direction = ParameterDirection.InputOutput
                v_programinfo.Value = retpart.proginfo

                Dim v_programdata As New iDB2Parameter("programdata", CType(7, iDB2DbType))
                v_programdata.Direction = ParameterDirection.InputOutput
                v_programdata.Value = retpart.progdata

                Dim v_tilbud As New iDB2Parameter("tilbud", CType(7, iDB2DbType))
                v_tilbud.Direction = ParameterDirection.InputOutput
                v_tilbud.Value = retpart.offer

                Dim v_behkode As New iDB2Parameter("behkode", CType(7, iDB2DbType))
                v_behkode.Direction = ParameterDirection.InputOutput
                ' Processing code "21" is the only input value that differs from NewPartLine's
                ' call. UpdatePriceLine sends the same code to dtp220CL.
                v_behkode.Value = "21"

                Dim v_retkode As New iDB2Parameter("retkode", CType(7, iDB2DbType))
                v_retkode.Direction = ParameterDirection.InputOutput
                v_retkode.Value = "00"

                With .Parameters
                    .Add(v_ordrenr)
                    .Add(v_datalinjenr)
                    .Add(v_sekvensnr)
                    .Add(v_linjetype)
                    .Add(v_kunpaafaktura)
                    .Add(v_skaffekode)
                    .Add(v_delenummer)
                    .Add(v_antall)
                    .Add(v_antalllevert)
                    .Add(v_antallrestnotert)
                    .Add(v_bestillingskode)
                    .Add(v_restkode)
                    .Add(v_rabatt)
                    .Add(v_pris)
                    .Add(v_deletekst)
                    .Add(v_salgskanal)
                    .Add(v_momskode)
                    .Add(v_enhetsbetegnelse)
                    .Add(v_lagernr)
                    .Add(v_programinfo)
                    .Add(v_programdata)
                    .Add(v_tilbud)
                    .Add(v_behkode)
                    .Add(v_retkode)
                End With

                .ExecuteNonQuery()

                ' Each field is read back with CType to String and no Trim, so any padding the
                ' host returns is kept in the result.
                With retpart
                    .ordernr = CType(v_ordrenr.Value, String)
                    .datalinenr = CType(v_datalinjenr.Value, String)
                    .sequencenr = CType(v_sekvensnr.Value, String)
                    .linetype = CType(v_linjetype.Value, String)
                    .onlyinvoice = CType(v_kunpaafaktura.Value, String)
                    .delivercode = CType(v_skaffekode.Value, String)
                    .partnr = CType(v_delenummer.Value, String)
                    .amount = CType(v_antall.Value, String)
                    .amountdelivered = CType(v_antalllevert.Value, String)
                    .amountrest = CType(v_antallrestnotert.Value, String)
                    .ordercode = CType(v_bestillingskode.Value, String)
                    .restcode = CType(v_restkode.Value, String)
                    .discount = CType(v_rabatt.Value, String)
                    .price = CType(v_pris.Value, String)
                    .parttxt = CType(v_deletekst.Value, String)
                    .saleschannel = CType(v_salgskanal.Value, String)
                    .taxcode = CType(v_momskode.Value, String)
                    .unitdesc = CType(v_enhetsbetegnelse.Value, String)
                    .storenr = CType(v_lagernr.Value, String)
                    .proginfo = CType(v_programinfo.Value, String)
                    .progdata = CType(v_programdata.Value, String)
                    .offer = CType(v_tilbud.Value, String)

                    ' As in NewPartLine, the host's return code is stored without being acted on.
                    .returnedstatus = CType(v_retkode.Value, String)
                End With
            End With
            ' Runs after the update call and receives the request's order number and offer, just
            ' as the other two public methods do.
            AddSuplements(partrequest.ordernr, server, partrequest.offer)
        End Using


        Return retpart
    End Function
    ''' <summary>
    ''' Removes the four characters *, ', ` and / from the text and keeps everything else. For
    ''' example "1/2*" becomes "12", while "12,50" and "-3" pass through unchanged because commas,
    ''' minus signs and letters are not removed. A Nothing input fails on the first Replace.
    ''' </summary>
    Private Shared Function RemoveNonInteger(ByVal str As String) As String
        Dim retstring As String = str
        ' Each Replace returns a new string, so the four removals run in sequence on the result of
        ' the previous one.
        retstring = retstring.Replace("*", "")
        retstring = retstring.Replace("'", "")
        retstring = retstring.Replace("`", "")
        retstring = retstring.Replace("/", "")
        Return retstring
    End Function
    ''' <summary>
    ''' Sends a price line to dtp220CL with processing code "21" and returns the request refilled
    ''' from the host's output values. Amount, discount and price are stripped of the characters
    ''' RemoveNonInteger removes before they are sent. All returned fields except the text are
    ''' trimmed.
    ''' </summary>
    Public Shared Function UpdatePriceLine(ByVal pricerequest As ServicePriceRequest, ByVal server As Iseries.Server) As ServicePriceRequest
        Dim retprice As ServicePriceRequest
        retprice = pricerequest
        Using cmd As New iDB2Command
            With cmd
                ' The 16 markers bind by position to the 16 parameters added below. This list is
                ' shorter than dtp219CL's and includes an operation code, operation number and
                ' free text in place of the part fields.
                .CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim v_ordernr As New iDB2Parameter("ordernr", CType(7, iDB2DbType))
                v_ordernr.Direction = ParameterDirection.InputOutput
                v_ordernr.Value = retprice.ordernr

                Dim v_datalinjenr As New iDB2Parameter("datalinjenr", CType(7, iDB2DbType))
                v_datalinjenr.Direction = ParameterDirection.InputOutput
                v_datalinjenr.Value = retprice.datalinenr

                Dim v_sekvensnr As New iDB2Parameter("sekvensnr", CType(7, iDB2DbType))
                v_sekvensnr.Direction = ParameterDirection.InputOutput
                v_sekvensnr.Value = retprice.sequencenr

                Dim v_linjetype As New iDB2Parameter("linjetype", CType(7, iDB2DbType))
                v_linjetype.Direction = ParameterDirection.InputOutput
                v_linjetype.Value = retprice.linetype


                Dim v_kunpafaktura As New iDB2Parameter("kunpafaktura", CType(7, iDB2DbType))
                v_kunpafaktura.Direction = ParameterDirection.InputOutput
                v_kunpafaktura.Value = retprice.onlyinvoice

                Dim v_antall As New iDB2Parameter("antall", CType(7, iDB2DbType))
                v_antall.Direction = ParameterDirection.InputOutput
                ' Only the numeric inputs pass through RemoveNonInteger. A quantity entered as
                ' "2*" is sent as "2", while the text and codes are sent as they are.
                v_antall.Value = RemoveNonInteger(retprice.amount)

                Dim v_rabatt As New iDB2Parameter("rabatt", CType(7, iDB2DbType))
                v_rabatt.Direction = ParameterDirection.InputOutput
                v_rabatt.Value = RemoveNonInteger(retprice.discount)

                Dim v_prris As New iDB2Parameter("pris", CType(7, iDB2DbType))
                v_prris.Direction = ParameterDirection.InputOutput
                v_prris.Value = RemoveNonInteger(retprice.price)

                Dim v_salgskanal As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                v_salgskanal.Direction = ParameterDirection.InputOutput
                v_salgskanal.Value = retprice.saleschannel

                Dim v_momskode As New iDB2Parameter("momskode", CType(7, iDB2DbType))
                v_momskode.Direction = ParameterDirection.InputOutput
                v_momskode.Value = retprice.taxcode


                Dim v_tekst As New iDB2Parameter("tekst", CType(7, iDB2DbType))
                v_tekst.Direction = ParameterDirection.InputOutput
                v_tekst.Value = retprice.text


                Dim v_operasjonskode As New iDB2Parameter("operasjonskode", CType(7, iDB2DbType))
                v_operasjonskode.Direction = ParameterDirection.InputOutput
                v_operasjonskode.Value = retprice.operationcode

                Dim v_operasjonsnummer As New iDB2Parameter("operasjonsnummer", CType(7, iDB2DbType))
                v_operasjonsnummer.Direction = ParameterDirection.InputOutput
                v_operasjonsnummer.Value = retprice.operationnr

                Dim v_tilbud As New iDB2Parameter("tilbud", CType(7, iDB2DbType))
                v_tilbud.Direction = ParameterDirection.InputOutput
                v_tilbud.Value = retprice.offer

                Dim v_behkode As New iDB2Parameter("behkode", CType(7, iDB2DbType))
                v_behkode.Direction = ParameterDirection.InputOutput
                ' This is the same processing code UpdatePartLine sends to dtp219CL.
                v_behkode.Value = "21"


                Dim v_returkode As New iDB2Parameter("returkode", CType(7, iDB2DbType))
                v_returkode.Direction = ParameterDirection.InputOutput
                v_returkode.Value = "00"

                ' The order of these Add calls fixes which host parameter receives each value. It
                ' must match the order of the markers in the CALL above.
                With .Parameters
                    .Add(v_ordernr)
                    .Add(v_datalinjenr)
                    .Add(v_sekvensnr)
                    .Add(v_linjetype)
                    .Add(v_kunpafaktura)
                    .Add(v_antall)
                    .Add(v_rabatt)
                    .Add(v_prris)
                    .Add(v_salgskanal)
                    .Add(v_momskode)
                    .Add(v_tekst)
                    .Add(v_operasjonskode)
                    .Add(v_operasjonsnummer)
                    .Add(v_tilbud)
                    .Add(v_behkode)
                    .Add(v_returkode)
                End With
                ' Executes the host program. Any exception propagates out, skipping the read-back
                ' and AddSuplements, while the Using block still disposes the command.
                .ExecuteNonQuery()

                ' Results are read with ToString and Trim, so a DBNull output becomes an empty
                ' string instead of raising during the cast.
                retprice.ordernr = v_ordernr.Value.ToString.Trim
                retprice.datalinenr = v_datalinjenr.Value.ToString.Trim
                retprice.sequencenr = v_sekvensnr.Value.ToString.Trim
                retprice.linetype = v_linjetype.Value.ToString.Trim
                retprice.onlyinvoice = v_kunpafaktura.Value.ToString.Trim
                retprice.amount = v_antall.Value.ToString.Trim
                retprice.discount = v_rabatt.Value.ToString.Trim
                retprice.price = v_prris.Value.ToString.Trim
                retprice.saleschannel = v_salgskanal.Value.ToString.Trim
                retprice.taxcode = v_momskode.Value.ToString.Trim
                ' The text is the only output that is not trimmed, so any leading or trailing
                ' spaces from the host are kept in it.
                retprice.text = v_tekst.Value.ToString
                retprice.operationcode = v_operasjonskode.Value.ToString.Trim
                retprice.operationnr = v_operasjonsnummer.Value.ToString.Trim
                retprice.offer = v_tilbud.Value.ToString.Trim
                retprice.returnedstatus = v_returkode.Value.ToString.Trim
            End With
            ' Runs only after a successful host call and receives the order number and offer from
            ' the incoming request.
            AddSuplements(pricerequest.ordernr, server, pricerequest.offer)
        End Using


        ' The returned value carries the host's return code in returnedstatus. That code is not
        ' checked here, so callers decide how a non-"00" result is handled.
        Return retprice
    End Function
End Class
End Namespace
