' These shared functions call programs on an IBM i server through the DB2 iSeries data provider
' and turn the results into the program's own objects. Each call builds a command on the
' connection already held by `server`, binds character parameters that are all input-output and
' positional, runs it, then reads every parameter back, because the called program answers by
' overwriting them. EditPartLine sends one part line and copies the returned fields into the two
' `ByRef` objects the caller passed. The four lock functions call the same program and differ only
' in the return-code value they send first. HentSumlinjeinfo fetches order totals as strings, and
' GetPriceReturnCode maps two-digit codes to an enum; no state is kept between calls.
Imports RentaTec.Iseries
Imports Newtonsoft.Json

Namespace WorkShop
Partial Public Class WorkshopOrder

    ''' <summary>
    ''' Sends one part line of order `ordernr` to the called program and returns its outcome as a
    ''' `PartReturnCode`. The caller sees the results through the `ByRef` arguments: after the call,
    ''' `dataline` and `partRequestInfo` hold what the program wrote back, not what was sent. Every
    ''' string field of `dataline` that is read here goes through `.Trim`, as does
    ''' `lineitem.Datalinenr`, so a field that is Nothing throws before anything is sent. When
    ''' `doAddSuplements` is True, AddSuplements runs for the same order and `offerPar` after the
    ''' command has been disposed.
    ''' </summary>
    Shared Function EditPartLine(ByVal ordernr As String, ByVal lineitem As WorkshopOrderLinesItem, ByRef dataline As WorkshopOrderlineData,
                                 ByRef partRequestInfo As PartRequestInfo, ByVal server As Server, Optional ByVal offerPar As String = "", Optional ByVal doAddSuplements As Boolean = True) As PartReturnCode
        ' This starting value is only returned if execution never reaches the return-code
        ' conversion. In practice that does not happen, because an exception from the database
        ' call leaves the function before the return.
        Dim code As PartReturnCode = PartReturnCode.Success_00

        ' The `Using` block disposes the command, but it does not touch `server.Connection`.
        ' Opening and closing the connection stay with whoever owns `server`.
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                ' There are 24 placeholders, bound strictly by position. The order of the `.Add`
                ' calls below must match the called program's parameter list exactly, and the
                ' parameter names are only labels. Adding, removing or reordering a parameter
                ' means changing both this string and the `.Add` list.
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The command runs on whatever connection `server` holds. Any transaction or job
                ' state on that connection is shared with the other functions here.
                .Connection = server.Connection

                ' All 24 parameters are `iDB2Char` and `InputOutput`. The called program may
                ' overwrite any of them, and every one is read back after execution.
                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = ordernr
                Dim prmdatalinjenr As New IBM.Data.DB2.iSeries.iDB2Parameter("datalinjenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmdatalinjenr.Direction = ParameterDirection.InputOutput
                ' The data line number comes from `lineitem`, while the other line fields come
                ' from `dataline`. After the call, the returned value is written into
                ' `dataline.datalinenr`, so the two objects can end up holding different line
                ' numbers.
                prmdatalinjenr.Value = lineitem.Datalinenr.Trim
                Dim prmsekvensnr As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvensnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmsekvensnr.Direction = ParameterDirection.InputOutput
                prmsekvensnr.Value = dataline.sequencenr.Trim
                Dim prmlinjetype As New IBM.Data.DB2.iSeries.iDB2Parameter("linjetype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmlinjetype.Direction = ParameterDirection.InputOutput
                prmlinjetype.Value = dataline.linetype.Trim
                Dim prmkunpaafaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("kunpaafaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmkunpaafaktura.Direction = ParameterDirection.InputOutput
                prmkunpaafaktura.Value = dataline.displayOption.Trim
                Dim prmskaffekode As New IBM.Data.DB2.iSeries.iDB2Parameter("skaffekode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmskaffekode.Direction = ParameterDirection.InputOutput
                prmskaffekode.Value = dataline.partorderCode.Trim
                Dim prmdelenummer As New IBM.Data.DB2.iSeries.iDB2Parameter("delenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmdelenummer.Direction = ParameterDirection.InputOutput
                prmdelenummer.Value = dataline.partnr.Trim
                Dim prmantall As New IBM.Data.DB2.iSeries.iDB2Parameter("antall", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmantall.Direction = ParameterDirection.InputOutput
                prmantall.Value = dataline.amount.Trim
                Dim prmantalllevert As New IBM.Data.DB2.iSeries.iDB2Parameter("antalllevert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmantalllevert.Direction = ParameterDirection.InputOutput
                ' These quantities and codes come from `partRequestInfo` untrimmed, unlike the
                ' `dataline` fields above. Whatever padding the caller left in them is sent as is.
                prmantalllevert.Value = partRequestInfo.DeliveredAmount
                Dim prmantallrestnotert As New IBM.Data.DB2.iSeries.iDB2Parameter("antallrestnotert", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmantallrestnotert.Direction = ParameterDirection.InputOutput
                ' `OrderedAmount` goes into `antallrestnotert`, and the returned value is later
                ' copied back into `OrderedAmount`.
                prmantallrestnotert.Value = partRequestInfo.OrderedAmount
                Dim prmbestillingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmbestillingskode.Direction = ParameterDirection.InputOutput
                ' `partRequestInfo.OrderCode` is sent in both `bestillingskode` and `restkode`. On
                ' return, the two parameters are copied into different properties: `DeliverCode`
                ' and `OrderCode` respectively.
                prmbestillingskode.Value = partRequestInfo.OrderCode
                Dim prmrestkode As New IBM.Data.DB2.iSeries.iDB2Parameter("restkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmrestkode.Direction = ParameterDirection.InputOutput
                prmrestkode.Value = partRequestInfo.OrderCode
                Dim prmrabatt As New IBM.Data.DB2.iSeries.iDB2Parameter("rabatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmrabatt.Direction = ParameterDirection.InputOutput
                prmrabatt.Value = dataline.discount.Trim
                Dim prmpris As New IBM.Data.DB2.iSeries.iDB2Parameter("pris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmpris.Direction = ParameterDirection.InputOutput
                prmpris.Value = dataline.price.Trim
                Dim prmdeletekst As New IBM.Data.DB2.iSeries.iDB2Parameter("deletekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmdeletekst.Direction = ParameterDirection.InputOutput
                prmdeletekst.Value = dataline.text67.Trim
                Dim prmsalgskanal As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmsalgskanal.Direction = ParameterDirection.InputOutput
                prmsalgskanal.Value = dataline.saleschannel.Trim
                Dim prmmomskode As New IBM.Data.DB2.iSeries.iDB2Parameter("momskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmmomskode.Direction = ParameterDirection.InputOutput
                prmmomskode.Value = dataline.taxCode.Trim
                Dim prmenhetsbetegnelse As New IBM.Data.DB2.iSeries.iDB2Parameter("enhetsbetegnelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmenhetsbetegnelse.Direction = ParameterDirection.InputOutput
                prmenhetsbetegnelse.Value = dataline.unit.Trim
                Dim prmlagernr As New IBM.Data.DB2.iSeries.iDB2Parameter("lagernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmlagernr.Direction = ParameterDirection.InputOutput
                prmlagernr.Value = dataline.storenr.Trim
                Dim prmprograminfo As New IBM.Data.DB2.iSeries.iDB2Parameter("programinfo", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmprograminfo.Direction = ParameterDirection.InputOutput
                ' `programinfo` and `programdata` are sent empty and are not read back.
                prmprograminfo.Value = ""

                Dim prmprogramdata As New IBM.Data.DB2.iSeries.iDB2Parameter("programdata", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmprogramdata.Direction = ParameterDirection.InputOutput
                prmprogramdata.Value = ""
                Dim prmtilbud As New IBM.Data.DB2.iSeries.iDB2Parameter("tilbud", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmtilbud.Direction = ParameterDirection.InputOutput
                ' `offerPar` defaults to an empty string. The same value is passed on to
                ' AddSuplements further down.
                prmtilbud.Value = offerPar
                Dim prmBehandlingskode As New IBM.Data.DB2.iSeries.iDB2Parameter("behkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmBehandlingskode.Direction = ParameterDirection.InputOutput
                ' This function always sends 21 in `behkode`; the caller has no way to choose
                ' another value.
                prmBehandlingskode.Value = "21"
                Dim prmReturKode As New IBM.Data.DB2.iSeries.iDB2Parameter("retkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmReturKode.Direction = ParameterDirection.InputOutput
                ' The return code is primed with 00 and replaced by whatever the called program
                ' writes. It is converted to a `PartReturnCode` only after all the other fields
                ' have been copied.
                prmReturKode.Value = "00"

                ' The `.Add` order is the positional contract with the placeholders in the command
                ' text. For example, the 8th `.Add` binds `antall` to the 8th question mark.
                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmdatalinjenr)
                    .Add(prmsekvensnr)
                    .Add(prmlinjetype)
                    .Add(prmkunpaafaktura)
                    .Add(prmskaffekode)
                    .Add(prmdelenummer)
                    .Add(prmantall)
                    .Add(prmantalllevert)
                    .Add(prmantallrestnotert)
                    .Add(prmbestillingskode)
                    .Add(prmrestkode)
                    .Add(prmrabatt)
                    .Add(prmpris)
                    .Add(prmdeletekst)
                    .Add(prmsalgskanal)
                    .Add(prmmomskode)
                    .Add(prmenhetsbetegnelse)
                    .Add(prmlagernr)
                    .Add(prmprograminfo)
                    .Add(prmprogramdata)
                    .Add(prmtilbud)
                    .Add(prmBehandlingskode)
                    .Add(prmReturKode)
                End With
                ' Any database error here propagates to the caller. In that case neither `ByRef`
                ' object is updated, and AddSuplements is not called.
                .ExecuteNonQuery()

                ' `partRequestInfo` is filled before `dataline`, and that order matters:
                ' `RequestedAmount` reads `dataline.amount` while it still holds the value that
                ' was sent.
                With partRequestInfo
                    ' `DeliverCode` takes the returned `bestillingskode`, while `OrderCode` takes
                    ' the returned `restkode`. Both parameters started from the same `OrderCode`
                    ' input.
                    .DeliverCode = prmbestillingskode.Value.ToString.Trim
                    .DeliveredAmount = prmantalllevert.Value.ToString.Trim
                    .Discount = prmrabatt.Value.ToString.Trim
                    .OrderCode = prmrestkode.Value.ToString.Trim
                    .OrderedAmount = prmantallrestnotert.Value.ToString.Trim
                    .PartNumber = prmdelenummer.Value.ToString.Trim
                    .PartText = prmdeletekst.Value.ToString.Trim
                    .Price = prmpris.Value.ToString.Trim
                    ' This is the amount as sent, untrimmed, not the returned `antall`. For
                    ' example, if the caller sent " 2" and the program returns "3",
                    ' `RequestedAmount` is " 2" and `dataline.amount` becomes "3".
                    .RequestedAmount = dataline.amount
                    .StorageNr = prmlagernr.Value.ToString.Trim
                End With

                ' Every `dataline` field that was sent is replaced by its returned, trimmed value.
                ' `ordernr` and `datalinenr` are also set from the returned order and line
                ' numbers.
                With dataline
                    .amount = prmantall.Value.ToString.Trim
                    .datalinenr = prmdatalinjenr.Value.ToString.Trim
                    .discount = prmrabatt.Value.ToString.Trim
                    .displayOption = prmkunpaafaktura.Value.ToString.Trim
                    .linetype = prmlinjetype.Value.ToString.Trim
                    .ordernr = prmOrderNr.Value.ToString.Trim
                    .partnr = prmdelenummer.Value.ToString.Trim
                    .partorderCode = prmskaffekode.Value.ToString.Trim
                    .price = prmpris.Value.ToString.Trim
                    .saleschannel = prmsalgskanal.Value.ToString.Trim
                    .sequencenr = prmsekvensnr.Value.ToString.Trim
                    .storenr = prmlagernr.Value.ToString.Trim
                    .taxCode = prmmomskode.Value.ToString.Trim
                    .text67 = prmdeletekst.Value.ToString.Trim
                    .unit = prmenhetsbetegnelse.Value.ToString.Trim
                End With

                ' The raw return code is handed to GetPartReturncode. This function itself does
                ' not check success, so the caller must inspect the returned code.
                code = GetPartReturncode(CStr(prmReturKode.Value))

            End With

        End Using
        ' This runs after the `Using` block, for any return code the program gave, as long as no
        ' exception was thrown. Pass `doAddSuplements` False to skip it, for example when several
        ' lines are edited in a row.
        If (doAddSuplements) = True Then AddSuplements(ordernr, server, offerPar)
        ' Returns the converted code from the called program, not anything derived from
        ' AddSuplements.
        Return code
    End Function
    ''' <summary>
    ''' Calls the lock program for `orderid` with return code 23 preset and returns the program's
    ''' answer as an `OrderLock`. The code does not interpret the result beyond attaching a message.
    ''' </summary>
    Shared Function RemoveLock(ByVal orderid As String, ByVal server As Server) As OrderLock
        Dim ret As New OrderLock
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                ' There are four positional placeholders. RemoveLock, SetLock, IgnoreLock and
                ' CheckLock all call this same program with the same parameter layout.
                .CommandText = "call ixneRa.dtp260cl(?,?,?,?)"
                .Connection = server.Connection

                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = orderid

                Dim prmUserID As New IBM.Data.DB2.iSeries.iDB2Parameter("brukerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmUserID.Direction = ParameterDirection.InputOutput
                ' User id and screen id are sent empty. Whatever the program writes into them is
                ' returned in `OrderLock.userid` and `OrderLock.screenid`.
                prmUserID.Value = ""

                Dim prmScreenID As New IBM.Data.DB2.iSeries.iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmScreenID.Direction = ParameterDirection.InputOutput
                prmScreenID.Value = ""

                Dim prmReturKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmReturKode.Direction = ParameterDirection.InputOutput
                ' The preset value is the only input that sets this function apart from SetLock
                ' (22), IgnoreLock (21) and CheckLock (01). The called program overwrites it with
                ' its result code.
                prmReturKode.Value = "23"

                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmUserID)
                    .Add(prmScreenID)
                    .Add(prmReturKode)
                End With
                ' Errors from the call propagate. When that happens no `OrderLock` is returned,
                ' and the `Using` block still disposes the command.
                .ExecuteNonQuery()
                With ret
                    .ordernr = prmOrderNr.Value.ToString.Trim
                    .userid = prmUserID.Value.ToString.Trim
                    .screenid = prmScreenID.Value.ToString.Trim
                    ' `returncode` keeps the raw trimmed code for every outcome, so callers can
                    ' test it even when no message is set.
                    .returncode = prmReturKode.Value.ToString.Trim
                    ' Only 00, 51, 52, 53, 54 and 99 get a message. For any other returned code,
                    ' `returnmessage` is not assigned here and keeps whatever value a new
                    ' `OrderLock` has.
                    Select Case prmReturKode.Value.ToString.Trim
                        Case "00"
                            .returnmessage = "Ikke låst."
                        Case "51"
                            .returnmessage = "Ordre finnes ikke."
                        Case "52"
                            .returnmessage = "Ordre er fakturert."
                        Case "53"
                            .returnmessage = "I bruk av ordreregistrering verksted."
                        Case "54"
                            .returnmessage = "I bruk av delelevering til verksted."
                        Case "99"
                            .returnmessage = "Ukjent feil."
                    End Select
                End With
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' This is identical to RemoveLock except that it presets the return code to 22. The result is
    ''' copied and mapped to a message the same way.
    ''' </summary>
    Shared Function SetLock(ByVal orderid As String, ByVal server As Server) As OrderLock
        Dim ret As New OrderLock
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                .CommandText = "call ixneRa.dtp260cl(?,?,?,?)"
                .Connection = server.Connection

                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = orderid

                Dim prmUserID As New IBM.Data.DB2.iSeries.iDB2Parameter("brukerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmUserID.Direction = ParameterDirection.InputOutput
                prmUserID.Value = ""

                Dim prmScreenID As New IBM.Data.DB2.iSeries.iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmScreenID.Direction = ParameterDirection.InputOutput
                prmScreenID.Value = ""

                Dim prmReturKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmReturKode.Direction = ParameterDirection.InputOutput
                ' The preset 22 is what distinguishes this call from the other lock functions sent
                ' to the same program.
                prmReturKode.Value = "22"

                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmUserID)
                    .Add(prmScreenID)
                    .Add(prmReturKode)
                End With
                .ExecuteNonQuery()
                With ret
                    .ordernr = prmOrderNr.Value.ToString.Trim
                    .userid = prmUserID.Value.ToString.Trim
                    .screenid = prmScreenID.Value.ToString.Trim
                    .returncode = prmReturKode.Value.ToString.Trim
                    Select Case prmReturKode.Value.ToString.Trim
                        Case "00"
                            .returnmessage = "Ikke låst."
                        Case "51"
                            .returnmessage = "Ordre finnes ikke."
                        Case "52"
                            .returnmessage = "Ordre er fakturert."
                        Case "53"
                            .returnmessage = "I bruk av ordreregistrering verksted."
                        Case "54"
                            .returnmessage = "I bruk av delelevering til verksted."
                        Case "99"
                            .returnmessage = "Ukjent feil."
                    End Select
                End With
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' This is identical to RemoveLock except that it presets the return code to 21. The result is
    ''' copied and mapped to a message the same way.
    ''' </summary>
    Shared Function IgnoreLock(ByVal orderid As String, ByVal server As Server) As OrderLock
        Dim ret As New OrderLock
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                .CommandText = "call ixneRa.dtp260cl(?,?,?,?)"
                .Connection = server.Connection

                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = orderid

                Dim prmUserID As New IBM.Data.DB2.iSeries.iDB2Parameter("brukerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmUserID.Direction = ParameterDirection.InputOutput
                prmUserID.Value = ""

                Dim prmScreenID As New IBM.Data.DB2.iSeries.iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmScreenID.Direction = ParameterDirection.InputOutput
                prmScreenID.Value = ""

                Dim prmReturKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmReturKode.Direction = ParameterDirection.InputOutput
                ' The preset 21 is what distinguishes this call from the other lock functions sent
                ' to the same program.
                prmReturKode.Value = "21"

                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmUserID)
                    .Add(prmScreenID)
                    .Add(prmReturKode)
                End With
                .ExecuteNonQuery()
                With ret
                    .ordernr = prmOrderNr.Value.ToString.Trim
                    .userid = prmUserID.Value.ToString.Trim
                    .screenid = prmScreenID.Value.ToString.Trim
                    .returncode = prmReturKode.Value.ToString.Trim
                    Select Case prmReturKode.Value.ToString.Trim
                        Case "00"
                            .returnmessage = "Ikke låst."
                        Case "51"
                            .returnmessage = "Ordre finnes ikke."
                        Case "52"
                            .returnmessage = "Ordre er fakturert."
                        Case "53"
                            .returnmessage = "I bruk av ordreregistrering verksted."
                        Case "54"
                            .returnmessage = "I bruk av delelevering til verksted."
                        Case "99"
                            .returnmessage = "Ukjent feil."
                    End Select
                End With
            End With
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' This is identical to RemoveLock except that it presets the return code to 01. The result is
    ''' copied and mapped to a message the same way.
    ''' </summary>
    Shared Function CheckLock(ByVal orderid As String, ByVal server As Server) As OrderLock
        Dim ret As New OrderLock
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                .CommandText = "call ixneRa.dtp260cl(?,?,?,?)"
                .Connection = server.Connection

                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = orderid

                Dim prmUserID As New IBM.Data.DB2.iSeries.iDB2Parameter("brukerid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmUserID.Direction = ParameterDirection.InputOutput
                prmUserID.Value = ""

                Dim prmScreenID As New IBM.Data.DB2.iSeries.iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmScreenID.Direction = ParameterDirection.InputOutput
                prmScreenID.Value = ""

                Dim prmReturKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmReturKode.Direction = ParameterDirection.InputOutput
                ' The preset 01 is what distinguishes this call from the other lock functions sent
                ' to the same program.
                prmReturKode.Value = "01"

                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmUserID)
                    .Add(prmScreenID)
                    .Add(prmReturKode)
                End With
                .ExecuteNonQuery()
                With ret
                    .ordernr = prmOrderNr.Value.ToString.Trim
                    .userid = prmUserID.Value.ToString.Trim
                    .screenid = prmScreenID.Value.ToString.Trim
                    .returncode = prmReturKode.Value.ToString.Trim
                    Select Case prmReturKode.Value.ToString.Trim
                        Case "00"
                            .returnmessage = "Ikke låst."
                        Case "51"
                            .returnmessage = "Ordre finnes ikke."
                        Case "52"
                            .returnmessage = "Ordre er fakturert."
                        Case "53"
                            .returnmessage = "I bruk av ordreregistrering verksted."
                        Case "54"
                            .returnmessage = "I bruk av delelevering til verksted."
                        Case "99"
                            .returnmessage = "Ukjent feil."
                    End Select
                End With
            End With
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Converts a two-digit result code into a `PriceReturnCode`. It takes no action of its own,
    ''' and any code without an explicit case becomes `UnknownError_99`.
    ''' </summary>
    Shared Function GetPriceReturnCode(ByVal code As String) As PriceReturnCode
        Dim ret As PriceReturnCode = PriceReturnCode.Success_00
        ' Padding is trimmed first, so " 51 " maps to `NotFound_51`. A Nothing argument throws on
        ' `.Trim`.
        Select Case code.Trim
            Case "00"
                ret = PriceReturnCode.Success_00
            Case "31"
                ret = PriceReturnCode.NyLinjeIkkeTillattForBruker_31
            Case "32"
                ret = PriceReturnCode.EndringIkkeTillattForBruker_32
            Case "33"
                ret = PriceReturnCode.SlettingIkkeTillattForBruker_33
            Case "51"
                ret = PriceReturnCode.NotFound_51
            Case "52"
                ret = PriceReturnCode.AllreadyExists_52
            Case "53"
                ret = PriceReturnCode.NotAllowed_53
            Case "54"
                ret = PriceReturnCode.InvalidLineType_54
            Case "56"
                ret = PriceReturnCode.Deleted_56
            Case "57"
                ret = PriceReturnCode.FeilLinjeType_57
            Case "58"
                ret = PriceReturnCode.FeilLinjeType_58
            Case "59"
                ret = PriceReturnCode.FeilLinjeType_59
            Case "61"
                ret = PriceReturnCode.DisplayOptionError_61
            Case "65"
                ret = PriceReturnCode.TaxCodeError_65
            Case "66"
                ret = PriceReturnCode.PriceError_66
            Case "67"
                ret = PriceReturnCode.TextError_67
            Case "68"
                ret = PriceReturnCode.SaleschannelError_68
            Case "69"
                ret = PriceReturnCode.OpCodeError_69
            Case "70"
                ret = PriceReturnCode.OpNrError_70
            Case "99"
                ret = PriceReturnCode.UnknownError_99
            ' Unlisted codes such as "55" or "" land here, so "99" and any unknown code give the
            ' same result. The initial `Success_00` is never what is returned for an unlisted
            ' code.
            Case Else
                ret = PriceReturnCode.UnknownError_99
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Fetches summary amounts for order `ordrenr`, optionally for the offer given in
    ''' `tilbudskode`. It returns them as trimmed strings in a `Sumlinjeinfo`, and no numbers are
    ''' parsed here.
    ''' </summary>
    Shared Function HentSumlinjeinfo(ordrenr As String, server As Server, Optional tilbudskode As String = "") As Sumlinjeinfo
        Dim ret As New Sumlinjeinfo
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

            With cmd
                ' There are fourteen positional placeholders. The `.Add` sequence below must keep
                ' this exact order.
                .CommandText = "call ixneRa.dtp292R(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim prmOrderNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOrderNr.Direction = ParameterDirection.InputOutput
                prmOrderNr.Value = ordrenr

                Dim prmNettobelop As New IBM.Data.DB2.iSeries.iDB2Parameter("nettobelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmNettobelop.Direction = ParameterDirection.InputOutput
                ' The twelve amount parameters are sent empty and exist only to receive the
                ' program's output.
                prmNettobelop.Value = ""

                Dim prmMvaBelop As New IBM.Data.DB2.iSeries.iDB2Parameter("mvabelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmMvaBelop.Direction = ParameterDirection.InputOutput
                prmMvaBelop.Value = ""

                Dim prmTotalbelop As New IBM.Data.DB2.iSeries.iDB2Parameter("totalbelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTotalbelop.Direction = ParameterDirection.InputOutput
                prmTotalbelop.Value = ""

                Dim prmMvagrunnlag As New IBM.Data.DB2.iSeries.iDB2Parameter("mvagrunnlag", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmMvagrunnlag.Direction = ParameterDirection.InputOutput
                prmMvagrunnlag.Value = ""

                Dim prmOresavrunding As New IBM.Data.DB2.iSeries.iDB2Parameter("oresavrunding", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmOresavrunding.Direction = ParameterDirection.InputOutput
                prmOresavrunding.Value = ""

                Dim prmFaktiskmvagrunnlag As New IBM.Data.DB2.iSeries.iDB2Parameter("faktiskmvagrunnlag", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFaktiskmvagrunnlag.Direction = ParameterDirection.InputOutput
                prmFaktiskmvagrunnlag.Value = ""

                Dim prmSumarbeid As New IBM.Data.DB2.iSeries.iDB2Parameter("sumarbeid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmSumarbeid.Direction = ParameterDirection.InputOutput
                prmSumarbeid.Value = ""

                Dim prmSumdeler As New IBM.Data.DB2.iSeries.iDB2Parameter("sumdeler", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmSumdeler.Direction = ParameterDirection.InputOutput
                prmSumdeler.Value = ""

                Dim prmNettobelop_b_deler As New IBM.Data.DB2.iSeries.iDB2Parameter("nettobelop_b_deler", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmNettobelop_b_deler.Direction = ParameterDirection.InputOutput
                prmNettobelop_b_deler.Value = ""

                Dim prmMvagrunnlag_b_deler As New IBM.Data.DB2.iSeries.iDB2Parameter("mvagrunnlag_b_deler", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmMvagrunnlag_b_deler.Direction = ParameterDirection.InputOutput
                prmMvagrunnlag_b_deler.Value = ""

                Dim prmTotalbelop_b_deler As New IBM.Data.DB2.iSeries.iDB2Parameter("totalbelop_b_deler", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTotalbelop_b_deler.Direction = ParameterDirection.InputOutput
                prmTotalbelop_b_deler.Value = ""

                Dim prmTilbud As New IBM.Data.DB2.iSeries.iDB2Parameter("tilbud", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilbud.Direction = ParameterDirection.InputOutput
                ' `tilbudskode` defaults to an empty string. It is sent as is and its returned
                ' value is copied into `Tilbud`.
                prmTilbud.Value = tilbudskode

                Dim prmRetur As New IBM.Data.DB2.iSeries.iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmRetur.Direction = ParameterDirection.InputOutput
                ' The return parameter is primed with 01 and is not copied into the result.
                prmRetur.Value = "01"

                ' The binding order is order number, the eleven amounts in the order declared
                ' above, then `tilbud` and `retur`.
                With .Parameters
                    .Add(prmOrderNr)
                    .Add(prmNettobelop)
                    .Add(prmMvaBelop)
                    .Add(prmTotalbelop)
                    .Add(prmMvagrunnlag)
                    .Add(prmOresavrunding)
                    .Add(prmFaktiskmvagrunnlag)
                    .Add(prmSumarbeid)
                    .Add(prmSumdeler)
                    .Add(prmNettobelop_b_deler)
                    .Add(prmMvagrunnlag_b_deler)
                    .Add(prmTotalbelop_b_deler)
                    .Add(prmTilbud)
                    .Add(prmRetur)
                End With
                ' Errors propagate to the caller. When that happens no `Sumlinjeinfo` is returned.
                .ExecuteNonQuery()
                ' Amounts come back as trimmed text in the program's own format. Callers must
                ' parse them if they need to calculate with them.
                With ret
                    .Ordrenr = prmOrderNr.Value.ToString.Trim
                    .Nettobelop = prmNettobelop.Value.ToString.Trim
                    .MVAbelop = prmMvaBelop.Value.ToString.Trim
                    .Totalbelop = prmTotalbelop.Value.ToString.Trim
                    .MVAgrunnlag = prmMvagrunnlag.Value.ToString.Trim
                    .Oresavrunding = prmOresavrunding.Value.ToString.Trim
                    .FaktiskMVAgrunnlag = prmFaktiskmvagrunnlag.Value.ToString.Trim
                    .Sumarbeid = prmSumarbeid.Value.ToString.Trim
                    .Sumdeler = prmSumdeler.Value.ToString.Trim
                    .Nettobelop_B_deler = prmNettobelop_b_deler.Value.ToString.Trim
                    .MVAgrunnlag_B_deler = prmMvagrunnlag_b_deler.Value.ToString.Trim
                    .Totalbelop_B_deler = prmTotalbelop_b_deler.Value.ToString.Trim
                    .Tilbud = prmTilbud.Value.ToString.Trim
                End With
            End With
        End Using
        Return ret
    End Function

End Class
End Namespace
