' Reads and writes workshop-order time lines and price lines by calling IBM i programs through the
' DB2 for i provider. Each method builds a command on the server's open connection and binds a
' fixed list of InputOutput CHAR parameters. The order of the Add calls must match the
' question-mark markers in the call text, so a slot can't be added, removed or moved without the
' same change on the called program. After ExecuteNonQuery the methods read the written-back
' values, and map a return code to an enum where one is needed. A processing code picks the
' operation: "01" to read a time line, "22" to add, "23" to delete price lines. The add and the
' second delete then call AddSuplements once their command has been disposed.
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace WorkShop
    Partial Public Class WorkshopOrder

#Region "Tidlinje"

        ''' <summary>
        ''' Fetches one time line, keyed by order number and data line number, from dtp232CL. Every
        ''' other slot goes in empty and is filled by the called program. The returkode written back
        ''' is never inspected, so this always returns a new Tidlinje built from whatever values
        ''' come back, even when the line was not found.
        ''' </summary>
        Public Shared Function HentTidlinjeData(ordrenr As String, datalinjenr As String, server As Iseries.Server) As Tidlinje
            Dim retData As New Tidlinje
            Using iCmd As New iDB2.iDB2Command
                iCmd.Connection = server.Connection
                ' Fourteen markers, bound in order to the fourteen parameters added below; the
                ' parameter names do not drive the binding.
                iCmd.CommandText = "call ixneRa.dtp232CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim par_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2Char)
                ' InputOutput is used for every slot so that the provider copies the program's
                ' values back into each parameter's Value after execution; Input alone would leave
                ' the sent values in place.
                par_ordrenr.Direction = ParameterDirection.InputOutput
                par_ordrenr.Value = ordrenr

                Dim par_datalinjenr As New iDB2.iDB2Parameter("datalinjenr", iDB2.iDB2DbType.iDB2Char)
                par_datalinjenr.Direction = ParameterDirection.InputOutput
                par_datalinjenr.Value = datalinjenr

                ' The non-key slots are sent as empty strings and act only as output buffers for
                ' the program to fill.
                Dim par_sekvensnr As New iDB2.iDB2Parameter("sekvensnr", iDB2.iDB2DbType.iDB2Char)
                par_sekvensnr.Direction = ParameterDirection.InputOutput
                par_sekvensnr.Value = ""

                Dim par_linjetype As New iDB2.iDB2Parameter("linjetype", iDB2.iDB2DbType.iDB2Char)
                par_linjetype.Direction = ParameterDirection.InputOutput
                par_linjetype.Value = ""

                Dim par_sum_effektiv_tid As New iDB2.iDB2Parameter("sum_effektiv_tid", iDB2.iDB2DbType.iDB2Char)
                par_sum_effektiv_tid.Direction = ParameterDirection.InputOutput
                par_sum_effektiv_tid.Value = ""

                Dim par_sum_fakturert_tid As New iDB2.iDB2Parameter("sum_fakturert_tid", iDB2.iDB2DbType.iDB2Char)
                par_sum_fakturert_tid.Direction = ParameterDirection.InputOutput
                par_sum_fakturert_tid.Value = ""

                Dim par_mekanikernr As New iDB2.iDB2Parameter("mekanikernr", iDB2.iDB2DbType.iDB2Char)
                par_mekanikernr.Direction = ParameterDirection.InputOutput
                par_mekanikernr.Value = ""

                Dim par_mekanikertekst As New iDB2.iDB2Parameter("mekanikertekst", iDB2.iDB2DbType.iDB2Char)
                par_mekanikertekst.Direction = ParameterDirection.InputOutput
                par_mekanikertekst.Value = ""

                Dim par_timer_effektiv_tid As New iDB2.iDB2Parameter("timer_effektiv_tid", iDB2.iDB2DbType.iDB2Char)
                par_timer_effektiv_tid.Direction = ParameterDirection.InputOutput
                par_timer_effektiv_tid.Value = ""

                Dim par_timer_fakturert_tid As New iDB2.iDB2Parameter("timer_fakturert_tid", iDB2.iDB2DbType.iDB2Char)
                par_timer_fakturert_tid.Direction = ParameterDirection.InputOutput
                par_timer_fakturert_tid.Value = ""

                Dim par_timepris As New iDB2.iDB2Parameter("timepris", iDB2.iDB2DbType.iDB2Char)
                par_timepris.Direction = ParameterDirection.InputOutput
                par_timepris.Value = ""

                Dim par_dato As New iDB2.iDB2Parameter("dato", iDB2.iDB2DbType.iDB2Char)
                par_dato.Direction = ParameterDirection.InputOutput
                par_dato.Value = ""

                Dim par_behandlingskode As New iDB2.iDB2Parameter("behandlingskode", iDB2.iDB2DbType.iDB2Char)
                par_behandlingskode.Direction = ParameterDirection.InputOutput
                ' This slot is the only input besides the two keys that is not empty.
                ' LeggTilTidlinje sends "22" in the matching slot of dtp233CL.
                par_behandlingskode.Value = "01"

                Dim par_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                par_returkode.Direction = ParameterDirection.InputOutput
                ' Seeded with "00" before the call. This method never reads the value back.
                par_returkode.Value = "00"

                With iCmd.Parameters
                    .Add(par_ordrenr)
                    .Add(par_datalinjenr)
                    .Add(par_sekvensnr)
                    .Add(par_linjetype)
                    .Add(par_sum_effektiv_tid)
                    .Add(par_sum_fakturert_tid)
                    .Add(par_mekanikernr)
                    .Add(par_mekanikertekst)
                    .Add(par_timer_effektiv_tid)
                    .Add(par_timer_fakturert_tid)
                    .Add(par_timepris)
                    .Add(par_dato)
                    .Add(par_behandlingskode)
                    .Add(par_returkode)
                End With
                ' After this call, each parameter's Value holds what the program wrote into its
                ' slot. Provider or program errors surface as exceptions, and the Using block
                ' still disposes the command.
                iCmd.ExecuteNonQuery()

                With retData
                    ' Trim strips the blank padding of fixed-width CHAR output, so an order number
                    ' that comes back as "12345   " is stored as "12345".
                    .Ordrenr = par_ordrenr.Value.ToString.Trim
                    .DatalinjeNummer = par_datalinjenr.Value.ToString.Trim
                    .SekvensNummer = par_sekvensnr.Value.ToString.Trim
                    .Linjetype = par_linjetype.Value.ToString.Trim
                    .Sum_Effektiv_Tid = par_sum_effektiv_tid.Value.ToString.Trim
                    .Sum_Fakturert_Tid = par_sum_fakturert_tid.Value.ToString.Trim
                    .MekanikerNr = par_mekanikernr.Value.ToString.Trim
                    .MekanikerTekst = par_mekanikertekst.Value.ToString.Trim
                    .Timer_Effektiv_Tid = par_timer_effektiv_tid.Value.ToString.Trim
                    .Timer_Fakturert_Tid = par_timer_fakturert_tid.Value.ToString.Trim
                    .Timepris = par_timepris.Value.ToString.Trim
                    .Dato = par_dato.Value.ToString.Trim
                End With

            End Using
            ' Returned after the Using block ends; retData holds only copied strings and doesn't
            ' depend on the disposed command.
            Return retData
        End Function

        ''' <summary>
        ''' Sends every field of tidlinje to dtp233CL with processing code "22". It then overwrites
        ''' the caller's object with the values the program wrote back and maps the program's return
        ''' code to TidlinjeReturkode. Because tidlinje is ByRef, the written-back values reach the
        ''' caller whether Tidlinje is a class or a structure.
        ''' </summary>
        Public Shared Function LeggTilTidlinje(ByRef tidlinje As Tidlinje, server As Server) As TidlinjeReturkode
            ' Defaults to success. The Select below always overwrites this once the call returns.
            Dim retrun As TidlinjeReturkode = Nothing
            retrun = TidlinjeReturkode.Ingen_feil_00
            Using iCmd As New iDB2.iDB2Command
                ' Setting the text before the connection is harmless; both only need to be set
                ' before ExecuteNonQuery.
                iCmd.CommandText = "call ixneRa.dtp233CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                iCmd.Connection = server.Connection

                Dim par_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2Char)
                par_ordrenr.Direction = ParameterDirection.InputOutput
                par_ordrenr.Value = tidlinje.Ordrenr

                Dim par_datalinjenr As New iDB2.iDB2Parameter("datalinjenr", iDB2.iDB2DbType.iDB2Char)
                par_datalinjenr.Direction = ParameterDirection.InputOutput
                par_datalinjenr.Value = tidlinje.DatalinjeNummer

                Dim par_sekvensnr As New iDB2.iDB2Parameter("sekvensnr", iDB2.iDB2DbType.iDB2Char)
                par_sekvensnr.Direction = ParameterDirection.InputOutput
                ' The sequence number comes from the caller's object here, while HentTidlinjeData
                ' sends it empty.
                par_sekvensnr.Value = tidlinje.SekvensNummer

                Dim par_linjetype As New iDB2.iDB2Parameter("linjetype", iDB2.iDB2DbType.iDB2Char)
                par_linjetype.Direction = ParameterDirection.InputOutput
                par_linjetype.Value = tidlinje.Linjetype

                Dim par_sum_effektiv_tid As New iDB2.iDB2Parameter("sum_effektiv_tid", iDB2.iDB2DbType.iDB2Char)
                par_sum_effektiv_tid.Direction = ParameterDirection.InputOutput
                par_sum_effektiv_tid.Value = tidlinje.Sum_Effektiv_Tid

                Dim par_sum_fakturert_tid As New iDB2.iDB2Parameter("sum_fakturert_tid", iDB2.iDB2DbType.iDB2Char)
                par_sum_fakturert_tid.Direction = ParameterDirection.InputOutput
                par_sum_fakturert_tid.Value = tidlinje.Sum_Fakturert_Tid

                Dim par_mekanikernr As New iDB2.iDB2Parameter("mekanikernr", iDB2.iDB2DbType.iDB2Char)
                par_mekanikernr.Direction = ParameterDirection.InputOutput
                par_mekanikernr.Value = tidlinje.MekanikerNr

                Dim par_mekanikertekst As New iDB2.iDB2Parameter("mekanikertekst", iDB2.iDB2DbType.iDB2Char)
                par_mekanikertekst.Direction = ParameterDirection.InputOutput
                par_mekanikertekst.Value = tidlinje.MekanikerTekst

                Dim par_timer_effektiv_tid As New iDB2.iDB2Parameter("timer_effektiv_tid", iDB2.iDB2DbType.iDB2Char)
                par_timer_effektiv_tid.Direction = ParameterDirection.InputOutput
                par_timer_effektiv_tid.Value = tidlinje.Timer_Effektiv_Tid

                Dim par_timer_fakturert_tid As New iDB2.iDB2Parameter("timer_fakturert_tid", iDB2.iDB2DbType.iDB2Char)
                par_timer_fakturert_tid.Direction = ParameterDirection.InputOutput
                par_timer_fakturert_tid.Value = tidlinje.Timer_Fakturert_Tid

                Dim par_timepris As New iDB2.iDB2Parameter("timepris", iDB2.iDB2DbType.iDB2Char)
                par_timepris.Direction = ParameterDirection.InputOutput
                par_timepris.Value = tidlinje.Timepris

                Dim par_dato As New iDB2.iDB2Parameter("dato", iDB2.iDB2DbType.iDB2Char)
                par_dato.Direction = ParameterDirection.InputOutput
                par_dato.Value = tidlinje.Dato

                Dim par_behandlingskode As New iDB2.iDB2Parameter("behandlingskode", iDB2.iDB2DbType.iDB2Char)
                par_behandlingskode.Direction = ParameterDirection.InputOutput
                ' "22" is the same processing code that AddPriceLine sends to dtp220CL.
                par_behandlingskode.Value = "22"

                Dim par_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                par_returkode.Direction = ParameterDirection.InputOutput
                ' Seeded with "00". The Select below reads back what the program left in this
                ' slot.
                par_returkode.Value = "00"

                With iCmd.Parameters
                    .Add(par_ordrenr)
                    .Add(par_datalinjenr)
                    .Add(par_sekvensnr)
                    .Add(par_linjetype)
                    .Add(par_sum_effektiv_tid)
                    .Add(par_sum_fakturert_tid)
                    .Add(par_mekanikernr)
                    .Add(par_mekanikertekst)
                    .Add(par_timer_effektiv_tid)
                    .Add(par_timer_fakturert_tid)
                    .Add(par_timepris)
                    .Add(par_dato)
                    .Add(par_behandlingskode)
                    .Add(par_returkode)
                End With
                ' Any exception here propagates before tidlinje is touched, so the caller's object
                ' keeps its old values in that case.
                iCmd.ExecuteNonQuery()

                ' The fields are overwritten before the return code is looked at, so even a
                ' failing call replaces the caller's values with whatever the program echoed or
                ' changed.
                With tidlinje
                    .Ordrenr = par_ordrenr.Value.ToString.Trim
                    .DatalinjeNummer = par_datalinjenr.Value.ToString.Trim
                    .SekvensNummer = par_sekvensnr.Value.ToString.Trim
                    .Linjetype = par_linjetype.Value.ToString.Trim
                    .Sum_Effektiv_Tid = par_sum_effektiv_tid.Value.ToString.Trim
                    .Sum_Fakturert_Tid = par_sum_fakturert_tid.Value.ToString.Trim
                    .MekanikerNr = par_mekanikernr.Value.ToString.Trim
                    .MekanikerTekst = par_mekanikertekst.Value.ToString.Trim
                    .Timer_Effektiv_Tid = par_timer_effektiv_tid.Value.ToString.Trim
                    .Timer_Fakturert_Tid = par_timer_fakturert_tid.Value.ToString.Trim
                    .Timepris = par_timepris.Value.ToString.Trim
                    .Dato = par_dato.Value.ToString.Trim
                End With

                ' Only the eight listed codes map to errors. Any other value, including "00", a
                ' blank or an unlisted code such as "55", falls to Case Else and is reported as
                ' Ingen_feil_00. For example, "61" comes back as Feil_i_mekanikernr_61.
                Select Case par_returkode.Value.ToString.Trim
                    Case "51"
                        retrun = TidlinjeReturkode.Ikke_funnet_51
                    Case "52"
                        retrun = TidlinjeReturkode.Finnes_52
                    Case "53"
                        retrun = TidlinjeReturkode.Ikke_tillatt_53
                    Case "54"
                        retrun = TidlinjeReturkode.Ugyldig_linjetype_54
                    Case "56"
                        retrun = TidlinjeReturkode.Slettet_56
                    Case "61"
                        retrun = TidlinjeReturkode.Feil_i_mekanikernr_61
                    Case "62"
                        retrun = TidlinjeReturkode.Feil_i_dato_62
                    Case "99"
                        retrun = TidlinjeReturkode.Generell_feil_99
                    Case Else
                        retrun = TidlinjeReturkode.Ingen_feil_00
                End Select
            End Using
            Return retrun
        End Function

#End Region

#Region "Price"

        ''' <summary>
        ''' Adds a price line of type "BLB" to an order through dtp220CL with processing code "22".
        ''' The data line number goes in empty and the sequence number comes from the caller.
        ''' Amount, discount and price pass through RemoveNonInteger before they are sent. The
        ''' program's return code is mapped by GetPriceReturnCode. AddSuplements then runs for the
        ''' order unless doAddSuplements is False.
        ''' </summary>
        Public Shared Function AddPriceLine(ordernr As String, data As WorkshopOrderlineData, sequencenr As String, server As Server, Optional offerPar As String = "", Optional doAddSuplements As Boolean = True) As PriceReturnCode
            Dim returnCode As PriceReturnCode = PriceReturnCode.Success_00

            Using iCmd As New iDB2.iDB2Command
                ' Sixteen markers, matched in order by the sixteen parameters added below. All
                ' three price methods use this same layout for dtp220CL.
                iCmd.CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                iCmd.Connection = server.Connection

                Dim par_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2Char)
                par_ordrenr.Direction = ParameterDirection.InputOutput
                par_ordrenr.Value = ordernr

                Dim par_datalinjenr As New iDB2.iDB2Parameter("datalinjenr", iDB2.iDB2DbType.iDB2Char)
                par_datalinjenr.Direction = ParameterDirection.InputOutput
                ' Left empty on add. The delete overloads fill this slot to identify an existing
                ' line.
                par_datalinjenr.Value = ""

                Dim par_sekvensnr As New iDB2.iDB2Parameter("sekvensnr", iDB2.iDB2DbType.iDB2Char)
                par_sekvensnr.Direction = ParameterDirection.InputOutput
                par_sekvensnr.Value = sequencenr

                Dim par_linjetype As New iDB2.iDB2Parameter("linjetype", iDB2.iDB2DbType.iDB2Char)
                par_linjetype.Direction = ParameterDirection.InputOutput
                ' Fixed to "BLB" in this method. The second DeletePriceLine overload takes the
                ' line type from data.linetype instead.
                par_linjetype.Value = "BLB"

                Dim par_kunpaafaktura As New iDB2.iDB2Parameter("kunpaafaktura", iDB2.iDB2DbType.iDB2Char)
                par_kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' The kunpaafaktura slot is filled from data.displayOption.
                par_kunpaafaktura.Value = data.displayOption

                Dim par_antall As New iDB2.iDB2Parameter("antall", iDB2.iDB2DbType.iDB2Char)
                par_antall.Direction = ParameterDirection.InputOutput
                ' Amount, discount and price all go through RemoveNonInteger before being bound,
                ' unlike the text fields, which are sent as given.
                par_antall.Value = RemoveNonInteger(data.amount)

                Dim par_rabatt As New iDB2.iDB2Parameter("rabatt", iDB2.iDB2DbType.iDB2Char)
                par_rabatt.Direction = ParameterDirection.InputOutput
                par_rabatt.Value = RemoveNonInteger(data.discount)

                Dim par_pris As New iDB2.iDB2Parameter("pris", iDB2.iDB2DbType.iDB2Char)
                par_pris.Direction = ParameterDirection.InputOutput
                par_pris.Value = RemoveNonInteger(data.price)

                Dim par_salgskanal As New iDB2.iDB2Parameter("salgskanal", iDB2.iDB2DbType.iDB2Char)
                par_salgskanal.Direction = ParameterDirection.InputOutput
                par_salgskanal.Value = data.saleschannel

                Dim par_momskode As New iDB2.iDB2Parameter("momskode", iDB2.iDB2DbType.iDB2Char)
                par_momskode.Direction = ParameterDirection.InputOutput
                par_momskode.Value = data.taxCode

                Dim par_belopstekst As New iDB2.iDB2Parameter("belopstekst", iDB2.iDB2DbType.iDB2Char)
                par_belopstekst.Direction = ParameterDirection.InputOutput
                par_belopstekst.Value = data.text40

                Dim par_opkode As New iDB2.iDB2Parameter("opkode", iDB2.iDB2DbType.iDB2Char)
                par_opkode.Direction = ParameterDirection.InputOutput
                par_opkode.Value = data.opcode

                Dim par_opnr As New iDB2.iDB2Parameter("opnr", iDB2.iDB2DbType.iDB2Char)
                par_opnr.Direction = ParameterDirection.InputOutput
                par_opnr.Value = data.opnr

                Dim par_tilbud As New iDB2.iDB2Parameter("tilbud", iDB2.iDB2DbType.iDB2Char)
                par_tilbud.Direction = ParameterDirection.InputOutput
                ' offerPar defaults to an empty string. The same value is passed on to
                ' AddSuplements below.
                par_tilbud.Value = offerPar

                Dim par_behkode As New iDB2.iDB2Parameter("behkode", iDB2.iDB2DbType.iDB2Char)
                par_behkode.Direction = ParameterDirection.InputOutput
                ' "22" adds; both DeletePriceLine overloads send "23" in this slot.
                par_behkode.Value = "22"

                Dim par_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "00"

                With iCmd.Parameters
                    .Add(par_ordrenr)
                    .Add(par_datalinjenr)
                    .Add(par_sekvensnr)
                    .Add(par_linjetype)
                    .Add(par_kunpaafaktura)
                    .Add(par_antall)
                    .Add(par_rabatt)
                    .Add(par_pris)
                    .Add(par_salgskanal)
                    .Add(par_momskode)
                    .Add(par_belopstekst)
                    .Add(par_opkode)
                    .Add(par_opnr)
                    .Add(par_tilbud)
                    .Add(par_behkode)
                    .Add(par_returkode)
                End With

                ' Only returkode is read back afterwards. Every other value the program writes
                ' into its slots is discarded.
                iCmd.ExecuteNonQuery()

                ' Unlike the time-line methods, the value is passed untrimmed through CStr, so
                ' GetPriceReturnCode receives the slot's raw text.
                returnCode = GetPriceReturnCode(CStr(par_returkode.Value))
            End Using

            ' Runs after the Using block, once this command is disposed, and runs whatever
            ' returnCode holds, so a failed add still triggers AddSuplements when the flag is
            ' True.
            If doAddSuplements = True Then
                AddSuplements(ordernr, server, offerPar)
            End If

            Return returnCode
        End Function

        ''' <summary>
        ''' Deletes one price line through dtp220CL with processing code "23". The line is keyed by
        ''' order number, data line number and sequence number, with the line type fixed to "BLB"
        ''' and every value slot empty. This overload never calls AddSuplements and reads back only
        ''' returkode.
        ''' </summary>
        Public Shared Function DeletePriceLine(ordernr As String, sekvens As String, dataline As String, server As Server, Optional offerpar As String = "") As PriceReturnCode
            Dim returnCode As PriceReturnCode = PriceReturnCode.Success_00

            Using iCmd As New iDB2.iDB2Command
                iCmd.CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                iCmd.Connection = server.Connection

                Dim par_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2Char)
                par_ordrenr.Direction = ParameterDirection.InputOutput
                par_ordrenr.Value = ordernr

                Dim par_datalinjenr As New iDB2.iDB2Parameter("datalinjenr", iDB2.iDB2DbType.iDB2Char)
                par_datalinjenr.Direction = ParameterDirection.InputOutput
                ' The data line number identifies the line to delete here, whereas AddPriceLine
                ' leaves this slot empty.
                par_datalinjenr.Value = dataline

                Dim par_sekvensnr As New iDB2.iDB2Parameter("sekvensnr", iDB2.iDB2DbType.iDB2Char)
                par_sekvensnr.Direction = ParameterDirection.InputOutput
                par_sekvensnr.Value = sekvens

                Dim par_linjetype As New iDB2.iDB2Parameter("linjetype", iDB2.iDB2DbType.iDB2Char)
                par_linjetype.Direction = ParameterDirection.InputOutput
                par_linjetype.Value = "BLB"

                Dim par_kunpaafaktura As New iDB2.iDB2Parameter("kunpaafaktura", iDB2.iDB2DbType.iDB2Char)
                par_kunpaafaktura.Direction = ParameterDirection.InputOutput
                ' The value slots from kunpaafaktura through opnr go in empty, since a delete
                ' needs only the keys, the offer value and the processing code.
                par_kunpaafaktura.Value = ""

                Dim par_antall As New iDB2.iDB2Parameter("antall", iDB2.iDB2DbType.iDB2Char)
                par_antall.Direction = ParameterDirection.InputOutput
                par_antall.Value = ""

                Dim par_rabatt As New iDB2.iDB2Parameter("rabatt", iDB2.iDB2DbType.iDB2Char)
                par_rabatt.Direction = ParameterDirection.InputOutput
                par_rabatt.Value = ""

                Dim par_pris As New iDB2.iDB2Parameter("pris", iDB2.iDB2DbType.iDB2Char)
                par_pris.Direction = ParameterDirection.InputOutput
                par_pris.Value = ""

                Dim par_salgskanal As New iDB2.iDB2Parameter("salgskanal", iDB2.iDB2DbType.iDB2Char)
                par_salgskanal.Direction = ParameterDirection.InputOutput
                par_salgskanal.Value = ""

                Dim par_momskode As New iDB2.iDB2Parameter("momskode", iDB2.iDB2DbType.iDB2Char)
                par_momskode.Direction = ParameterDirection.InputOutput
                par_momskode.Value = ""

                Dim par_belopstekst As New iDB2.iDB2Parameter("belopstekst", iDB2.iDB2DbType.iDB2Char)
                par_belopstekst.Direction = ParameterDirection.InputOutput
                par_belopstekst.Value = ""

                Dim par_opkode As New iDB2.iDB2Parameter("opkode", iDB2.iDB2DbType.iDB2Char)
                par_opkode.Direction = ParameterDirection.InputOutput
                par_opkode.Value = ""

                Dim par_opnr As New iDB2.iDB2Parameter("opnr", iDB2.iDB2DbType.iDB2Char)
                par_opnr.Direction = ParameterDirection.InputOutput
                par_opnr.Value = ""

                Dim par_tilbud As New iDB2.iDB2Parameter("tilbud", iDB2.iDB2DbType.iDB2Char)
                par_tilbud.Direction = ParameterDirection.InputOutput
                ' The offer value is the only optional input forwarded here. It defaults to an
                ' empty string.
                par_tilbud.Value = offerpar

                Dim par_behkode As New iDB2.iDB2Parameter("behkode", iDB2.iDB2DbType.iDB2Char)
                par_behkode.Direction = ParameterDirection.InputOutput
                ' "23" selects deletion in the same program that AddPriceLine calls with "22".
                par_behkode.Value = "23"

                Dim par_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "00"

                With iCmd.Parameters
                    .Add(par_ordrenr)
                    .Add(par_datalinjenr)
                    .Add(par_sekvensnr)
                    .Add(par_linjetype)
                    .Add(par_kunpaafaktura)
                    .Add(par_antall)
                    .Add(par_rabatt)
                    .Add(par_pris)
                    .Add(par_salgskanal)
                    .Add(par_momskode)
                    .Add(par_belopstekst)
                    .Add(par_opkode)
                    .Add(par_opnr)
                    .Add(par_tilbud)
                    .Add(par_behkode)
                    .Add(par_returkode)
                End With

                iCmd.ExecuteNonQuery()

                ' The same untrimmed mapping as in AddPriceLine, and the only result this overload
                ' uses.
                returnCode = GetPriceReturnCode(CStr(par_returkode.Value))

            End Using
            Return returnCode
        End Function

        ''' <summary>
        ''' Deletes the price line identified by lineitem's data line and sequence numbers through
        ''' dtp220CL with processing code "23". The line type comes from data.linetype. After
        ''' execution it checks the written-back processing code before falling back to returkode.
        ''' AddSuplements then runs for the order unless doAddSuplements is False.
        ''' </summary>
        Public Shared Function DeletePriceLine(ordernr As String, data As WorkshopOrderlineData, lineitem As WorkshopOrderLinesItem, linetype As String, server As Server, Optional offerPar As String = "", Optional doAddSuplements As Boolean = True) As PriceReturnCode
            Dim returnCode As PriceReturnCode = PriceReturnCode.Success_00
            Using iCmd As New iDB2.iDB2Command
                iCmd.CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                iCmd.Connection = server.Connection

                Dim par_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2Char)
                par_ordrenr.Direction = ParameterDirection.InputOutput
                par_ordrenr.Value = ordernr

                Dim par_datalinjenr As New iDB2.iDB2Parameter("datalinjenr", iDB2.iDB2DbType.iDB2Char)
                par_datalinjenr.Direction = ParameterDirection.InputOutput
                ' Both keys come from lineitem rather than from separate string arguments as in
                ' the other overload.
                par_datalinjenr.Value = lineitem.Datalinenr

                Dim par_sekvensnr As New iDB2.iDB2Parameter("sekvensnr", iDB2.iDB2DbType.iDB2Char)
                par_sekvensnr.Direction = ParameterDirection.InputOutput
                par_sekvensnr.Value = lineitem.Sequencenr

                Dim par_linjetype As New iDB2.iDB2Parameter("linjetype", iDB2.iDB2DbType.iDB2Char)
                par_linjetype.Direction = ParameterDirection.InputOutput
                ' Taken from data.linetype instead of being fixed to "BLB", so this overload sends
                ' whatever line type the caller's data holds.
                par_linjetype.Value = data.linetype

                Dim par_kunpaafaktura As New iDB2.iDB2Parameter("kunpaafaktura", iDB2.iDB2DbType.iDB2Char)
                par_kunpaafaktura.Direction = ParameterDirection.InputOutput
                par_kunpaafaktura.Value = ""

                Dim par_antall As New iDB2.iDB2Parameter("antall", iDB2.iDB2DbType.iDB2Char)
                par_antall.Direction = ParameterDirection.InputOutput
                par_antall.Value = ""

                Dim par_rabatt As New iDB2.iDB2Parameter("rabatt", iDB2.iDB2DbType.iDB2Char)
                par_rabatt.Direction = ParameterDirection.InputOutput
                par_rabatt.Value = ""

                Dim par_pris As New iDB2.iDB2Parameter("pris", iDB2.iDB2DbType.iDB2Char)
                par_pris.Direction = ParameterDirection.InputOutput
                par_pris.Value = ""

                Dim par_salgskanal As New iDB2.iDB2Parameter("salgskanal", iDB2.iDB2DbType.iDB2Char)
                par_salgskanal.Direction = ParameterDirection.InputOutput
                par_salgskanal.Value = ""

                Dim par_momskode As New iDB2.iDB2Parameter("momskode", iDB2.iDB2DbType.iDB2Char)
                par_momskode.Direction = ParameterDirection.InputOutput
                par_momskode.Value = ""

                Dim par_belopstekst As New iDB2.iDB2Parameter("belopstekst", iDB2.iDB2DbType.iDB2Char)
                par_belopstekst.Direction = ParameterDirection.InputOutput
                par_belopstekst.Value = ""

                Dim par_opkode As New iDB2.iDB2Parameter("opkode", iDB2.iDB2DbType.iDB2Char)
                par_opkode.Direction = ParameterDirection.InputOutput
                par_opkode.Value = ""

                Dim par_opnr As New iDB2.iDB2Parameter("opnr", iDB2.iDB2DbType.iDB2Char)
                par_opnr.Direction = ParameterDirection.InputOutput
                par_opnr.Value = ""

                Dim par_tilbud As New iDB2.iDB2Parameter("tilbud", iDB2.iDB2DbType.iDB2Char)
                par_tilbud.Direction = ParameterDirection.InputOutput
                par_tilbud.Value = offerPar

                Dim par_behkode As New iDB2.iDB2Parameter("behkode", iDB2.iDB2DbType.iDB2Char)
                par_behkode.Direction = ParameterDirection.InputOutput
                ' Sent as "23", but the program may write a different value back into this slot,
                ' which the check after execution relies on.
                par_behkode.Value = "23"

                Dim par_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "00"

                With iCmd.Parameters
                    .Add(par_ordrenr)
                    .Add(par_datalinjenr)
                    .Add(par_sekvensnr)
                    .Add(par_linjetype)
                    .Add(par_kunpaafaktura)
                    .Add(par_antall)
                    .Add(par_rabatt)
                    .Add(par_pris)
                    .Add(par_salgskanal)
                    .Add(par_momskode)
                    .Add(par_belopstekst)
                    .Add(par_opkode)
                    .Add(par_opnr)
                    .Add(par_tilbud)
                    .Add(par_behkode)
                    .Add(par_returkode)
                End With

                ' Afterwards, both behkode and returkode may hold values written by the program.
                iCmd.ExecuteNonQuery()

                ' If the program left "31", "32" or "33" in the processing-code slot, that value
                ' decides the result instead of returkode. For example, a behkode of "32" with a
                ' returkode of "00" yields GetPriceReturnCode("32"). The comparison uses the
                ' trimmed text, but the untrimmed value is what gets passed on.
                If par_behkode.Value.ToString.Trim = "31" Or par_behkode.Value.ToString.Trim = "32" Or par_behkode.Value.ToString.Trim = "33" Then
                    returnCode = GetPriceReturnCode(CStr(par_behkode.Value))
                Else
                    ' Any other written-back processing code, including the "23" that was sent,
                    ' falls through to the ordinary return code.
                    returnCode = GetPriceReturnCode(CStr(par_returkode.Value))
                End If

            End Using

            ' As in AddPriceLine, this runs after the command is disposed and regardless of the
            ' delete's outcome whenever the flag is True.
            If doAddSuplements = True Then
                AddSuplements(ordernr, server, offerPar)
            End If

            ' The result reflects only the delete call. Nothing from AddSuplements affects the
            ' returned code.
            Return returnCode
        End Function

#End Region

    End Class

End Namespace
