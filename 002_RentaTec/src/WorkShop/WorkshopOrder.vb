' Wraps IBM i stored procedures in the ixneRa library for workshop orders and offers:
' closing-status checks, VAT and sales-channel changes, customer and registration lookups, credit
' notes, deletion, status updates, offer lists and print text, offer-to-order conversion, and open
' and closed order searches. Each method builds its own iDB2Command on the connection of the
' Iseries.Server it is given. It adds iDB2Char parameters marked InputOutput in the positional
' order the procedure's markers expect, executes the command, and reads results either from the
' parameter values after the call or from a result set row by row. The methods touch no shared
' instance state, so they can be called in any order. CreateOrderFromOffer is the one method that
' chains further work, handing the new order number to GetJournalId and then to OrderJournal.Load.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Imports Newtonsoft.Json

Namespace WorkShop
    Partial Public Class WorkshopOrder

        Private _lineslist As List(Of WorkshopOrderLinesItem)

        ''' <summary>
        ''' Runs dtp282r for one order and returns a SluttmeldStatus holding only the two trimmed
        ''' status codes the procedure writes back (MomsStatus and RestStatus). The fourth parameter
        ''' is seeded and sent, but its value after the call is not read.
        ''' </summary>
        Public Shared Function SjekkSluttmeldStatus(ByVal ordrenr As String, ByVal server As Iseries.Server) As SluttmeldStatus
            Dim retur As New SluttmeldStatus
            Using cmd As New iDB2Command
                cmd.CommandText = ("call ixneRa.dtp282r(?,?,?,?)")
                cmd.Connection = server.Connection

                'InputOutput 
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ' Every parameter is InputOutput, even the ones used only as input, so the
                ' procedure can also write into any of them.
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordrenr

                'Output 
                Dim returkodeMva As New iDB2Parameter("returkodeMva", iDB2DbType.iDB2Char)
                returkodeMva.Direction = ParameterDirection.InputOutput
                ' Seeded with an empty string so the procedure receives a defined value before
                ' overwriting it on return.
                returkodeMva.Value = ""

                'Output 
                Dim returkodeRest As New iDB2Parameter("returkodeRest", iDB2DbType.iDB2Char)
                returkodeRest.Direction = ParameterDirection.InputOutput
                returkodeRest.Value = ""


                'Output 
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "01"

                ' The markers are positional, so the order of these Add calls decides which
                ' procedure argument each value fills; the order is order number, VAT code, rest
                ' code, return code.
                cmd.Parameters.Add(ordrenrP)
                cmd.Parameters.Add(returkodeMva)
                cmd.Parameters.Add(returkodeRest)
                cmd.Parameters.Add(returkode)

                cmd.ExecuteNonQuery()
                ' Char output comes back padded to the column width, so Trim is needed before
                ' callers compare these codes to short literals.
                retur.MomsStatus = returkodeMva.Value.ToString.Trim
                retur.RestStatus = returkodeRest.Value.ToString.Trim

            End Using
            Return retur

        End Function
        ''' <summary>
        ''' Sends the VAT code, sales channel and offer code for one data line of an order to
        ''' dtp284r and hands the untrimmed return code back through retur. Because retur is ByRef,
        ''' the caller's variable is overwritten even when the call fails partway.
        ''' </summary>
        Public Shared Sub EndreMvaOgSalgskanal(ByVal ordrenr As String, ByVal datalinjenr As String, ByVal mva As String, ByVal salgskanal As String, ByVal tilbudskode As String, ByVal server As Iseries.Server, ByRef retur As String)
            Using cmd As New iDB2Command
                cmd.CommandText = ("call ixneRa.dtp284r(?,?,?,?,?,?)")
                cmd.Connection = server.Connection

                'InputOutput 
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordrenr

                Dim datalinjenrP As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datalinjenrP.Direction = ParameterDirection.InputOutput
                datalinjenrP.Value = datalinjenr

                ' In the call, sales channel fills the third position and VAT the fourth, which
                ' differs from the order of the method's own arguments. Keep this Add order when
                ' changing the signature.
                Dim salgskanalP As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                salgskanalP.Direction = ParameterDirection.InputOutput
                salgskanalP.Value = salgskanal


                Dim mvaP As New iDB2Parameter("mva", iDB2DbType.iDB2Char)
                mvaP.Direction = ParameterDirection.InputOutput
                mvaP.Value = mva

                Dim tilbudskodeP As New iDB2Parameter("tilbudskode", iDB2DbType.iDB2Char)
                tilbudskodeP.Direction = ParameterDirection.InputOutput
                tilbudskodeP.Value = tilbudskode


                'Output 
                Dim returnP As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                returnP.Direction = ParameterDirection.InputOutput
                ' Seeded value sent to the procedure; after the call it holds whatever the
                ' procedure wrote back.
                returnP.Value = "21"

                With cmd.Parameters
                    .Add(ordrenrP)
                    .Add(datalinjenrP)
                    .Add(salgskanalP)
                    .Add(mvaP)
                    .Add(tilbudskodeP)
                    .Add(returnP)
                End With
                cmd.ExecuteNonQuery()
                ' Unlike the other methods here, this result is not trimmed, so callers that
                ' compare it must allow for trailing padding.
                retur = returnP.Value.ToString
            End Using
        End Sub

        ''' <summary>
        ''' Looks up the user, payer and registration number for an order via dtp276r. It writes
        ''' each of them, plus the return code, back to the caller's ByRef variables as trimmed
        ''' strings. The caller's current values of regnr, bruker and betaler are sent in first as
        ''' input, so whatever they held before the call goes to the procedure.
        ''' </summary>
        Public Shared Sub HentKunderOgRegnr(ByVal ordernr As String, ByRef bruker As String, ByRef betaler As String, ByRef regnr As String, ByRef returkode As String, ByVal server As Iseries.Server)

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' Argument order is order number, registration number, user, payer, return code;
                ' the Add calls below follow this sequence, not the order of the method's
                ' parameters.
                cmd.CommandText = ("call ixneRa.dtp276r(?,?,?,?,?)")

                'InputOutput 
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordernr

                Dim regnrP As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                regnrP.Direction = ParameterDirection.InputOutput
                regnrP.Value = regnr


                Dim brukerP As New iDB2Parameter("bruker", iDB2DbType.iDB2Char)
                brukerP.Direction = ParameterDirection.InputOutput
                brukerP.Value = bruker


                Dim betalerP As New iDB2Parameter("betaler", iDB2DbType.iDB2Char)
                betalerP.Direction = ParameterDirection.InputOutput
                betalerP.Value = betaler

                Dim returP As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                returP.Direction = ParameterDirection.InputOutput
                returP.Value = "01"

                With cmd.Parameters
                    .Add(ordrenrP)
                    .Add(regnrP)
                    .Add(brukerP)
                    .Add(betalerP)
                    .Add(returP)


                End With

                cmd.ExecuteNonQuery()
                ' ordernr is passed ByVal, so this assignment is not seen by the caller.
                ordernr = ordrenrP.Value.ToString.Trim
                regnr = regnrP.Value.ToString.Trim
                bruker = brukerP.Value.ToString.Trim
                betaler = betalerP.Value.ToString.Trim
                returkode = returP.Value.ToString.Trim
            End Using

        End Sub

        ''' <summary>
        ''' Asks dtp271r to produce a credit note for an order and returns the trimmed value the
        ''' procedure leaves in the processing-code parameter. Two flags pick the inputs. ordrekopi
        ''' selects the kode letter, and utenUtskrift selects the seeded processing code. For
        ''' example, ordrekopi=True with utenUtskrift=False sends kode "D" and processing code "06".
        ''' </summary>
        Public Shared Function DannKreditnota(ByVal ordernr As String, ByVal ordrekopi As Boolean, ByVal server As Iseries.Server, Optional ByVal utenUtskrift As Boolean = False) As String
            Dim retur As String = ""
            Dim kode As String
            ' Defaults to "C" and is switched to "D" only when an order copy is requested.
            kode = "C"
            If ordrekopi = True Then
                kode = "D"
            End If

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    .CommandText = ("call ixneRa.dtp271r(?,?,?)")
                End With

                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordernr

                Dim kodeP As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                kodeP.Direction = ParameterDirection.InputOutput
                kodeP.Value = kode

                'InputOutput 
                Dim behkodeP As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkodeP.Direction = ParameterDirection.InputOutput
                ' The optional flag only changes the seeded value. Leaving it out (False) keeps
                ' the "06" path, so existing callers are unaffected.
                If utenUtskrift Then
                    behkodeP.Value = "07"
                Else
                    behkodeP.Value = "06"
                End If


                With cmd.Parameters
                    .Add(ordrenrP)
                    .Add(kodeP)
                    .Add(behkodeP)

                End With

                cmd.ExecuteNonQuery()
                ' The return value reuses the processing-code slot, so what the caller receives is
                ' the procedure's rewrite of "06"/"07", not a separate status.
                retur = behkodeP.Value.ToString.Trim
            End Using
            Return retur

        End Function
        ''' <summary>
        ''' Calls dtp296R with an order number and returns two trimmed order numbers through ByRef
        ''' arguments, one from the slot named for the new order and one from the slot named for the
        ''' credit note. The return code is seeded but not read.
        ''' </summary>
        Public Shared Sub HentNyttordrenrEtterKreditnota(ByVal gammeltordrenr As String, ByRef nyDannetOrdre As String, ByRef kreditnotaOrdre As String, ByVal server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.CommandText = ("call ixneRa.dtp296R(?,?,?,?)")
                cmd.Connection = server.Connection

                'InputOutput 
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = gammeltordrenr

                'Output 
                Dim kreditnotaordrenrP As New iDB2Parameter("kreditnotaordrenr", iDB2DbType.iDB2Char)
                kreditnotaordrenrP.Direction = ParameterDirection.InputOutput
                kreditnotaordrenrP.Value = ""

                'Output 
                Dim nyordrenrP As New iDB2Parameter("nyordrenr", iDB2DbType.iDB2Char)
                nyordrenrP.Direction = ParameterDirection.InputOutput
                nyordrenrP.Value = ""


                'Output 
                Dim returkodeP As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkodeP.Direction = ParameterDirection.InputOutput
                returkodeP.Value = "01"

                With cmd.Parameters
                    .Add(ordrenrP)
                    ' The credit-note slot is second and the new-order slot third in the call, the
                    ' reverse of the ByRef arguments' order, so map them by parameter object
                    ' rather than by position.
                    .Add(kreditnotaordrenrP)
                    .Add(nyordrenrP)
                    .Add(returkodeP)
                End With
                cmd.ExecuteNonQuery()
                nyDannetOrdre = nyordrenrP.Value.ToString.Trim
                kreditnotaOrdre = kreditnotaordrenrP.Value.ToString.Trim
            End Using
        End Sub
        ''' <summary>
        ''' Returnerer liste over BArt og Text of tilbud nr
        ''' </summary>
        Public Shared Function GetOfferPrint(ByVal ordernr As String, ByVal server As Iseries.Server, Optional includeBParts As Boolean = True) As List(Of String)
            ' Collects the first column of every row the procedure returns, untrimmed, one string
            ' per row in the order the rows arrive. No rows gives an empty list.
            Dim retur As New List(Of String)
            Using cmd As New iDB2Command
                cmd.CommandText = ("call ixneRa.dtp059r(?,?)")
                cmd.Connection = server.Connection

                'InputOutput 
                Dim ordrenrP As New iDB2Parameter("tilbudsnr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordernr

                'Input
                Dim utskriftP As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2Char)
                utskriftP.Direction = ParameterDirection.InputOutput
                ' The flag maps to "J" when True and "N" when False; True is the default, so
                ' callers that omit it get "J".
                If includeBParts = True Then
                    utskriftP.Value = "J"
                Else
                    utskriftP.Value = "N"
                End If


                cmd.Parameters.Add(ordrenrP)
                cmd.Parameters.Add(utskriftP)

                ' The result set comes back from the CALL itself, so ExecuteReader is used here
                ' instead of ExecuteNonQuery.
                Dim reader As iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    retur.Add(reader(0).ToString)
                End While
                reader.Close()
            End Using
            Return retur

        End Function
        ''' <summary>
        ''' Deletes an order through dtp231cl using a fixed processing code. It returns Print only
        ''' when the trimmed return code is "01" and NoPrint in every other case. For any code other
        ''' than "00" or "01", a message box is also shown before returning NoPrint, which blocks
        ''' the calling thread until the user closes it.
        ''' </summary>
        Public Shared Function DeleteOrder(ByVal ordernr As String, ByVal server As Iseries.Server, Optional ByVal offerPar As String = "") As DeleOrderOption
            Dim retur As DeleOrderOption = DeleOrderOption.NoPrint
            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    .CommandText = ("call ixneRa.dtp231cl(?,?,?,?)")
                End With

                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordernr

                Dim behkodeP As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkodeP.Direction = ParameterDirection.InputOutput
                ' The processing code is fixed; callers cannot choose another operation through
                ' this method.
                behkodeP.Value = "24"

                Dim tilbudskode As New iDB2Parameter("tilbudskode", iDB2DbType.iDB2Char)
                tilbudskode.Direction = ParameterDirection.InputOutput
                ' An empty string is sent when no offer code is passed.
                tilbudskode.Value = offerPar

                'Output 
                Dim returkodeP As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkodeP.Direction = ParameterDirection.InputOutput
                returkodeP.Value = "00"

                cmd.Parameters.Add(ordrenrP)
                cmd.Parameters.Add(behkodeP)
                cmd.Parameters.Add(tilbudskode)
                cmd.Parameters.Add(returkodeP)

                cmd.ExecuteNonQuery()
                ' Trimmed before comparing because the Char value may be padded, e.g. "01"
                ' followed by spaces still counts as "01" and yields Print.
                If returkodeP.Value.ToString.Trim <> "00" AndAlso returkodeP.Value.ToString.Trim <> "01" Then
                    MsgBox("Sletting av ordre feilet med kode: " & returkodeP.Value.ToString, MsgBoxStyle.Information, "Feil")
                End If
                If returkodeP.Value.ToString.Trim = "01" Then
                    retur = DeleOrderOption.Print
                End If

            End Using
            Return retur

        End Function

        ''' <summary>
        ''' Calls dtp245R for one order with the code parameter fixed at "02". Nothing is read back,
        ''' so the caller only learns of failure through an exception from ExecuteNonQuery.
        ''' </summary>
        Public Shared Sub UpdateStatus(ByVal ordernr As String, ByVal server As Iseries.Server)
            Using cmd As New iDB2Command
                With cmd
                    .CommandText = ("call ixneRa.dtp245R(?,?)")
                    .Connection = server.Connection
                End With
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ordernr

                Dim status As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                status.Direction = ParameterDirection.InputOutput
                status.Value = "02"

                cmd.Parameters.Add(ordrenrP)
                cmd.Parameters.Add(status)
                cmd.ExecuteNonQuery()
            End Using

        End Sub
        ''' <summary>
        ''' Lists offers from dtp046r with both filter slots empty. GetOffersByVehicle and
        ''' GetOffersByCustomer call the same procedure and differ only in which of the two slots
        ''' carries a value.
        ''' </summary>
        Public Shared Function GetOffersAll(server As Iseries.Server) As List(Of Offer)
            Dim retur As New List(Of Offer)
            Using cmd As New iDB2Command
                With cmd


                    .Connection = server.Connection
                    .CommandText = ("call ixneRa.dtp046r(?,?)")
                End With

                Dim kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                kundenr.Direction = ParameterDirection.InputOutput
                kundenr.Value = ""

                Dim regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                regnr.Direction = ParameterDirection.InputOutput
                regnr.Value = ""

                cmd.Parameters.Add(kundenr)
                cmd.Parameters.Add(regnr)


                Dim reader As iDB2DataReader = cmd.ExecuteReader
                While reader.Read

                    ' Columns are read by index 0 to 6 and trimmed, so a change in the procedure's
                    ' column order silently shifts values between Offer properties.
                    Dim item As New Offer
                    With item
                        .Dagboknr = reader(0).ToString.Trim
                        .Kundenr = reader(1).ToString.Trim
                        .Regnr = reader(2).ToString.Trim
                        .Dato = reader(3).ToString.Trim
                        .Tidspunkt = reader(4).ToString.Trim
                        .Tilbudsnr = reader(5).ToString.Trim
                        .Status = reader(6).ToString.Trim

                    End With
                    retur.Add(item)

                End While
                reader.Close()
            End Using

            Return retur
        End Function

        ''' <summary>
        ''' Same procedure and column mapping as GetOffersAll, with the customer slot left empty and
        ''' the registration number in the second slot.
        ''' </summary>
        Public Shared Function GetOffersByVehicle(ByVal regnr As String, server As Iseries.Server) As List(Of Offer)
            Dim retur As New List(Of Offer)
            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection
                    .CommandText = ("call ixneRa.dtp046r(?,?)")
                End With

                ' The name given here differs from the sibling methods; the value still goes to
                ' the first marker.
                Dim kundenr As New iDB2Parameter("?", iDB2DbType.iDB2Char)
                kundenr.Direction = ParameterDirection.InputOutput
                kundenr.Value = ""

                Dim regnrP As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                regnrP.Direction = ParameterDirection.InputOutput
                regnrP.Value = regnr

                cmd.Parameters.Add(kundenr)
                cmd.Parameters.Add(regnrP)

                Dim reader As iDB2DataReader = cmd.ExecuteReader
                While reader.Read

                    Dim item As New Offer
                    With item
                        .Dagboknr = reader(0).ToString.Trim
                        .Kundenr = reader(1).ToString.Trim
                        .Regnr = reader(2).ToString.Trim
                        .Dato = reader(3).ToString.Trim
                        .Tidspunkt = reader(4).ToString.Trim
                        .Tilbudsnr = reader(5).ToString.Trim
                        .Status = reader(6).ToString.Trim

                    End With
                    retur.Add(item)

                End While
                reader.Close()
            End Using

            Return retur
        End Function

        ''' <summary>
        ''' Same procedure and column mapping as GetOffersAll, with the customer number in the first
        ''' slot and the second slot left empty.
        ''' </summary>
        Public Shared Function GetOffersByCustomer(ByVal custid As String, server As Iseries.Server) As List(Of Offer)
            Dim retur As New List(Of Offer)
            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection
                    .CommandText = ("call ixneRa.dtp046r(?,?)")
                End With

                Dim kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                kundenr.Direction = ParameterDirection.InputOutput
                kundenr.Value = custid

                ' Although named differently here, this object fills the second marker, the one
                ' the other offer methods use for the registration number.
                Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = ""

                cmd.Parameters.Add(kundenr)
                cmd.Parameters.Add(kode)

                Dim reader As iDB2DataReader = cmd.ExecuteReader
                While reader.Read

                    Dim item As New Offer
                    With item
                        .Dagboknr = reader(0).ToString.Trim
                        .Kundenr = reader(1).ToString.Trim
                        .Regnr = reader(2).ToString.Trim
                        .Dato = reader(3).ToString.Trim
                        .Tidspunkt = reader(4).ToString.Trim
                        .Tilbudsnr = reader(5).ToString.Trim
                        .Status = reader(6).ToString.Trim

                    End With
                    retur.Add(item)

                End While
                reader.Close()
            End Using

            Return retur
        End Function

        ''' <summary>
        ''' Converts an offer into an order through the program, then loads the resulting order's
        ''' journal. When the program gives no order number, it throws with the program's code.
        ''' </summary>
        Public Shared Function CreateOrderFromOffer(ByVal offernr As String, ByVal server As Iseries.Server) As OrderJournal
            Dim retur As New OrderJournal
            Dim newOrderNr As String = ""
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = ("call ixneRa.dtp244CL(?,?,?)")
                Dim tilbudsnrP As New iDB2Parameter("tilbudsnr", iDB2DbType.iDB2Char)
                Dim ordrenrP As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                Dim returP As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                tilbudsnrP.Direction = ParameterDirection.InputOutput
                tilbudsnrP.Value = offernr
                ordrenrP.Direction = ParameterDirection.InputOutput
                ordrenrP.Value = ""
                returP.Direction = ParameterDirection.InputOutput
                returP.Value = "22"
                cmd.Parameters.Add(tilbudsnrP)
                cmd.Parameters.Add(ordrenrP)
                cmd.Parameters.Add(returP)
                cmd.ExecuteNonQuery()
                newOrderNr = ordrenrP.Value.ToString.Trim()
                ' An empty order number after the call is treated as failure. The exception
                ' message carries the trimmed return code, and neither the journal lookup nor the
                ' load runs.
                If newOrderNr = "" Then Throw New Exception("Feilkode " & returP.Value.ToString.Trim & " oppstod. Ordre ble ikke opprettet.")

            End Using
            ' Runs after the command is disposed; the new order number is resolved to a journal
            ' id, which is then loaded into the returned OrderJournal.
            Dim journalid As String = GetJournalId(newOrderNr, server)
            retur.Load(journalid, server, "")
            Return retur
        End Function
        Private Sub test()
        End Sub
        ''' <summary>
        ''' Returns closed orders from dtp064r filtered by customer and registration number, one
        ''' OrderSearchItem per row with columns 0 to 16 mapped in order and trimmed. Unlike the
        ''' open-order search, both filters are trimmed before sending, and the method reads no
        ''' instance state despite not being Shared.
        ''' </summary>
        Public Function ClosedOrdersFullList(ByVal server As Iseries.Server, ByVal kundenr As String, ByVal regnr As String) As List(Of OrderSearchItem)

            Dim retur As New List(Of OrderSearchItem)
            Using cmd As New iDB2Command
                With cmd


                    .CommandText = ("call ixneRa.dtp064r(?,?)")
                    .Connection = server.Connection
                    ' A timeout of 0 tells the ADO.NET command to wait without limit, since a
                    ' broad search can run long.
                    .CommandTimeout = 0

                    Dim pkundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                    pkundenr.Direction = ParameterDirection.InputOutput
                    ' Calls Trim on the argument, so a Nothing kundenr or regnr throws before the
                    ' procedure is called.
                    pkundenr.Value = kundenr.Trim

                    Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    pRegnr.Direction = ParameterDirection.InputOutput
                    pRegnr.Value = regnr.Trim


                    cmd.Parameters.Add(pkundenr)
                    cmd.Parameters.Add(pRegnr)

                    Dim reader As iDB2DataReader = cmd.ExecuteReader
                    While reader.Read

                        Dim item As New OrderSearchItem
                        With item
                            .ordernr = reader(0).ToString.Trim
                            .regnr = reader(1).ToString.Trim
                            .inndato = reader(2).ToString.Trim
                            .innkl = reader(3).ToString.Trim
                            .status = reader(4).ToString.Trim
                            .kundenr = reader(5).ToString.Trim
                            .delestatus = reader(6).ToString.Trim
                            .anmstatus = reader(7).ToString.Trim
                            .anmstatusUser = reader(8).ToString.Trim
                            .ankstatus = reader(9).ToString.Trim
                            .ordredato = reader(10).ToString.Trim
                            .merke = reader(11).ToString.Trim
                            .modkode = reader(12).ToString.Trim
                            .modbet = reader(13).ToString.Trim
                            .aarsmod = reader(14).ToString.Trim
                            .navn = reader(15).ToString.Trim
                            ' This column is the invoice number here; in the open-order search the
                            ' same index holds the loan-car registration instead.
                            .fakturanr = reader(16).ToString.Trim
                        End With
                        retur.Add(item)

                    End While
                    reader.Close()
                End With
            End Using
            Return retur
        End Function


        ''' <summary>
        ''' Maps an invoice number to its order number through dtp287r. The order number is returned
        ''' only when the trimmed return code is "00"; any other code gives an empty string.
        ''' </summary>
        Public Shared Function FinnOrdreNrFraFaktura(ByVal fakturanr As String, ByVal server As Iseries.Server) As String
            Dim retur As String = ""
            Using cmd As New iDB2Command
                cmd.CommandText = ("call ixneRa.dtp287r(?,?,?)")
                cmd.Connection = server.Connection

                Dim fakturanrP As New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
                fakturanrP.Direction = ParameterDirection.InputOutput
                fakturanrP.Value = fakturanr

                'Output 
                Dim ordrenrReturP As New iDB2Parameter("ordrenrRetur", iDB2DbType.iDB2Char)
                ordrenrReturP.Direction = ParameterDirection.InputOutput
                ordrenrReturP.Value = ""

                'Output 
                Dim returkodeP As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkodeP.Direction = ParameterDirection.InputOutput
                ' The seed is not "00", so if the procedure leaves the code untouched, the method
                ' returns an empty string instead of a stale order number.
                returkodeP.Value = "01"


                cmd.Parameters.Add(fakturanrP)
                cmd.Parameters.Add(ordrenrReturP)
                cmd.Parameters.Add(returkodeP)
                cmd.ExecuteNonQuery()

                If returkodeP.Value.ToString.Trim = "00" Then
                    retur = ordrenrReturP.Value.ToString.Trim
                Else
                    retur = ""

                End If


            End Using
            Return retur

        End Function
        ''' <summary>
        ''' Returns open orders from dtp0631r, mapping 26 columns per row into OrderSearchItem.
        ''' Unlike ClosedOrdersFullList, the filters are sent untrimmed and the timeout is likewise
        ''' unlimited. Any row whose date or time column cannot be converted by CDate throws and
        ''' aborts the whole list.
        ''' </summary>
        Public Function OpenOrdersFullListSort2(ByVal server As Iseries.Server, ByVal kundenr As String, ByVal regnr As String) As List(Of OrderSearchItem)

            Dim retur As New List(Of OrderSearchItem)
            Using cmd As New iDB2Command
                With cmd
                    .CommandText = ("call ixneRa.dtp0631r(?,?)")
                    .Connection = server.Connection
                    .CommandTimeout = 0

                    Dim pkundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                    pkundenr.Direction = ParameterDirection.InputOutput
                    pkundenr.Value = kundenr

                    Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    pRegnr.Direction = ParameterDirection.InputOutput
                    pRegnr.Value = regnr


                    cmd.Parameters.Add(pkundenr)
                    cmd.Parameters.Add(pRegnr)

                    ' The reader is disposed by Using even if mapping a row throws; the explicit
                    ' Close below is redundant but harmless.
                    Using reader As iDB2DataReader = cmd.ExecuteReader
                        While reader.Read

                            Dim item As New OrderSearchItem
                            With item
                                .ordernr = reader(0).ToString.Trim
                                .regnr = reader(1).ToString.Trim
                                .inndato = reader(2).ToString.Trim
                                .innkl = reader(3).ToString.Trim
                                .status = reader(4).ToString.Trim
                                .kundenr = reader(5).ToString.Trim
                                .delestatus = reader(6).ToString.Trim
                                .anmstatus = reader(7).ToString.Trim
                                .anmstatusUser = reader(8).ToString.Trim
                                .ankstatus = reader(9).ToString.Trim
                                .ordredato = reader(10).ToString.Trim
                                .merke = reader(11).ToString.Trim
                                .modkode = reader(12).ToString.Trim
                                .modbet = reader(13).ToString.Trim
                                .aarsmod = reader(14).ToString.Trim
                                .navn = reader(15).ToString.Trim
                                .leiebilregnr = reader(16).ToString.Trim
                                ' An empty sum column is stored as "0", so callers parsing
                                ' ordresum as a number never see an empty string; e.g. "" becomes
                                ' "0" while " 125.50" becomes "125.50".
                                If reader(17).ToString.Trim = "" Then
                                    .ordresum = "0"
                                Else
                                    .ordresum = reader(17).ToString.Trim
                                End If
                                .BetalerKundernr = reader(18).ToString.Trim
                                .Fakturatype = reader(19).ToString.Trim
                                .Selgernr = reader(20).ToString.Trim
                                .Selgernavn = reader(21).ToString.Trim
                                .Salgskanal = reader(22).ToString.Trim
                                Dim aapent As Date
                                Dim klokkeslett As Date
                                ' The date and the time of day arrive as separate columns and are
                                ' joined below: year, month and day come from column 23, and hour,
                                ' minute and second from column 24.
                                aapent = CDate(reader(23))
                                klokkeslett = CDate(reader(24))
                                ' The time column's own date part is discarded; e.g. a time value
                                ' of 14:05:30 on any day becomes 14:05:30 on the opening day from
                                ' column 23, with milliseconds dropped.
                                Dim kombinert As New DateTime(aapent.Year, aapent.Month, aapent.Day, klokkeslett.Hour, klokkeslett.Minute, klokkeslett.Second)
                                .BookingTid = kombinert
                                .EpostBetaler = reader(25).ToString.Trim
                            End With
                            retur.Add(item)

                        End While
                        reader.Close()
                    End Using
                End With
            End Using
            Return retur
        End Function
    End Class
End Namespace
