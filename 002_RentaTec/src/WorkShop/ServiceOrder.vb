' Wraps IBM i stored-procedure calls, made through the IBM.Data.DB2.iSeries provider, that add,
' change and remove service-order part lines. It also reads part lines, order lines, sales and
' invoice history, and a line's nettopris and varegruppe. The four part-line writers build the
' same 24-argument call to dtp219CL from a ServiceOrderPartLine. They differ in the action code
' they send and in what they do with the line afterwards, and each turns the returned
' two-character code into a result string. The invoice-history readers fold flat procedure rows
' into headers with their detail lines. Every method runs its command on server.Connection and
' none opens or closes that connection.
Imports IBM.Data.DB2.iSeries


Namespace WorkShop
Public Class ServiceOrder
    ''' <summary>
    ''' Status of an order line, set by GetServiceOrderLines from the trimmed fifth column: "" gives
    ''' NoStatus, "01" DeliveryFault, "20" A, "21" A_DeliveryFault, "30" B and "31" B_DeliveryFault.
    ''' The values pair up so that each DeliveryFault variant is its base member plus one; for
    ''' example B is 4 and B_DeliveryFault is 5.
    ''' </summary>
    Public Enum LineStatus
        NoStatus = 0
        DeliveryFault = 1
        A = 2
        A_DeliveryFault = 3
        B = 4
        B_DeliveryFault = 5
    End Enum
    ''' <summary>
    ''' One invoice from history, with every value kept as the text the procedure or query returned.
    ''' HentFakturaHistorikk and HentFakturaHistorikkKundenr fill every member. HentFaktura leaves
    ''' opkoder, bruker, brukerNavn and betalerNavn unset. OrderDetailsTextSearch sets fakturasum
    ''' and opkoder to empty strings and leaves bruker, brukerNavn and betalerNavn unset.
    ''' </summary>
    Public Class FakturaHistorikk
        Public Property fakturadato As String
        Public Property fakturanr As String
        Public Property km As String
        Public Property fakturatype As String
        Public Property fakturasum As String
        Public Property layoutkode As String
        Public Property ordrenr As String
        Public Property betaler As String
        Public Property betalerNavn As String
        Public Property bruker As String
        Public Property brukerNavn As String
        Public Property selger As String
        Public Property brukerkode As String
        ''' <summary>
        ''' Detail rows that follow this invoice's header row. The history readers create the list
        ''' empty for each header and then append to it. OrderDetailsTextSearch creates it and
        ''' leaves it empty.
        ''' </summary>
        Public items As List(Of FakturaHistorikkItem)
        Public Property opkoder As String
    End Class
    ''' <summary>
    ''' One non-header row of an invoice, keeping only its text and line type as read. A row whose
    ''' trimmed line type is "P" becomes a FakturaHistorikk instead and never an item.
    ''' </summary>
    Public Class FakturaHistorikkItem
        Public tekst As String
        Public linjetype As String
    End Class
    ''' <summary>
    ''' Deletes a part line by calling dtp219CL with "23" in the behkode argument and the line's
    ''' current members in the data arguments. Returns "00" on success, or otherwise the returned
    ''' code joined by "_" to a Norwegian message. A code missing from the Select, such as "52",
    ''' yields an empty string. partline must not be Nothing, because its members are read to build
    ''' the arguments.
    ''' </summary>
    Public Shared Function DeleteServiceOrderPartline(ByRef partline As ServiceOrderPartLine, ByVal server As RentaTec.Iseries.Server, Optional offerPar As String = "") As String

        Dim result As String = ""

        ' A new command is built for each call, so no parameter state carries over between
        ' deletes; disposing it at the end of the Using block does not close server.Connection.
        Using _cmdPartLine As New iDB2Command()
            With _cmdPartLine
                .Connection = server.Connection
                ' The call text uses ? markers, so each argument is bound by its place in the Add
                ' sequence further down and not by the name given to its iDB2Parameter; exactly 24
                ' parameters are added to fill it.
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            End With

            ' A variable's name does not tell which argument it carries; the first string passed
            ' to its constructor does. For example, par6_antall carries Delcode as "skaffekode",
            ' and parProgramInfo carries Unit as "enhetsbet".
            Dim par1_ordrenr As iDB2Parameter
            Dim par2_ved_bestUke As iDB2Parameter
            Dim par3_kunFaktura As iDB2Parameter
            Dim par4_skaffeKode As iDB2Parameter
            Dim par5_delenr As iDB2Parameter
            Dim par6_antall As iDB2Parameter
            Dim par7_antLev As iDB2Parameter
            Dim par8_antRest As iDB2Parameter
            Dim par9_bestKode As iDB2Parameter
            Dim par10_restKode As iDB2Parameter
            Dim par11_Rabatt As iDB2Parameter
            Dim par12_pris As iDB2Parameter
            Dim par13_deleTekst As iDB2Parameter
            Dim par14_salgsKanal As iDB2Parameter
            Dim par15_momsKode As iDB2Parameter
            Dim par16_enhetsBet As iDB2Parameter
            Dim par17_lagerNr As iDB2Parameter
            Dim parProgramInfo As iDB2Parameter
            Dim parProgramData As iDB2Parameter
            Dim par18_tilbud As iDB2Parameter
            Dim par19_behKode As iDB2Parameter
            Dim par20_returkode As iDB2Parameter
            Dim par21_programData As iDB2Parameter
            Dim par22_tilbud As iDB2Parameter


            With partline
                ' Every data argument is an InputOutput char parameter, so the procedure both
                ' receives the line's value and can hand a value back in the same slot; delete
                ' reads back only the return code.
                par1_ordrenr = New iDB2Parameter("ordrenr", .Ordernr)
                par1_ordrenr.Direction = ParameterDirection.InputOutput
                par1_ordrenr.iDB2DbType = iDB2DbType.iDB2Char

                par2_ved_bestUke = New iDB2Parameter("datalinje", .Sequence)
                par2_ved_bestUke.Direction = ParameterDirection.InputOutput
                par2_ved_bestUke.iDB2DbType = iDB2DbType.iDB2Char
                ' Sequence fills the second slot and Line the third; the name strings "datalinje"
                ' and "sekvens" play no part in which value goes where.
                par3_kunFaktura = New iDB2Parameter("sekvens", .Line)
                par3_kunFaktura.Direction = ParameterDirection.InputOutput
                par3_kunFaktura.iDB2DbType = iDB2DbType.iDB2Char

                ' The line type is the literal "BLD" in every part-line call in this class,
                ' whatever the ServiceOrderPartLine holds.
                par4_skaffeKode = New iDB2Parameter("linjetype", "BLD")
                par4_skaffeKode.Direction = ParameterDirection.InputOutput
                par4_skaffeKode.iDB2DbType = iDB2DbType.iDB2Char

                ' OnlyOnInvoice, Delcode, Partnr and the three amounts follow in that order. The
                ' Add calls below, not these assignments, fix the layout the procedure receives.
                par5_delenr = New iDB2Parameter("kunfaktura", .OnlyOnInvoice)
                par5_delenr.Direction = ParameterDirection.InputOutput
                par5_delenr.iDB2DbType = iDB2DbType.iDB2Char

                par6_antall = New iDB2Parameter("skaffekode", .Delcode)
                par6_antall.Direction = ParameterDirection.InputOutput
                par6_antall.iDB2DbType = iDB2DbType.iDB2Char

                par7_antLev = New iDB2Parameter("delenr", .Partnr)
                par7_antLev.Direction = ParameterDirection.InputOutput
                par7_antLev.iDB2DbType = iDB2DbType.iDB2Char

                par8_antRest = New iDB2Parameter("antall", .Amount)
                par8_antRest.Direction = ParameterDirection.InputOutput
                par8_antRest.iDB2DbType = iDB2DbType.iDB2Char

                par9_bestKode = New iDB2Parameter("ant_lev", .Amount_Delivered)
                par9_bestKode.Direction = ParameterDirection.InputOutput
                par9_bestKode.iDB2DbType = iDB2DbType.iDB2Char

                par10_restKode = New iDB2Parameter("ant_rest", .Amount_Rest)
                par10_restKode.Direction = ParameterDirection.InputOutput
                par10_restKode.iDB2DbType = iDB2DbType.iDB2Char

                par11_Rabatt = New iDB2Parameter("best_kode", .Ordertype)
                par11_Rabatt.Direction = ParameterDirection.InputOutput
                par11_Rabatt.iDB2DbType = iDB2DbType.iDB2Char

                par12_pris = New iDB2Parameter("rest_kode", .RestCode)
                par12_pris.Direction = ParameterDirection.InputOutput
                par12_pris.iDB2DbType = iDB2DbType.iDB2Char

                par13_deleTekst = New iDB2Parameter("rabatt", .Discount)
                par13_deleTekst.Direction = ParameterDirection.InputOutput
                par13_deleTekst.iDB2DbType = iDB2DbType.iDB2Char

                par14_salgsKanal = New iDB2Parameter("pris", .Price)
                par14_salgsKanal.Direction = ParameterDirection.InputOutput
                par14_salgsKanal.iDB2DbType = iDB2DbType.iDB2Char

                par15_momsKode = New iDB2Parameter("deletekst", .Text)
                par15_momsKode.Direction = ParameterDirection.InputOutput
                par15_momsKode.iDB2DbType = iDB2DbType.iDB2Char

                par16_enhetsBet = New iDB2Parameter("salgskanal", .Saleschannel)
                par16_enhetsBet.Direction = ParameterDirection.InputOutput
                par16_enhetsBet.iDB2DbType = iDB2DbType.iDB2Char

                par17_lagerNr = New iDB2Parameter("momskode", .Tax)
                par17_lagerNr.Direction = ParameterDirection.InputOutput
                par17_lagerNr.iDB2DbType = iDB2DbType.iDB2Char

                parProgramInfo = New iDB2Parameter("enhetsbet", .Unit)
                parProgramInfo.Direction = ParameterDirection.InputOutput
                parProgramInfo.iDB2DbType = iDB2DbType.iDB2Char

                parProgramData = New iDB2Parameter("lagernr", .Store)
                parProgramData.Direction = ParameterDirection.InputOutput
                parProgramData.iDB2DbType = iDB2DbType.iDB2Char

                ' programinfo and programdata are always sent empty. Insert, Edit and Update copy
                ' whatever the procedure leaves in them into Programinfo and Programdata; delete
                ' ignores them.
                par18_tilbud = New iDB2Parameter("programinfo", "")
                par18_tilbud.Direction = ParameterDirection.InputOutput
                par18_tilbud.iDB2DbType = iDB2DbType.iDB2Char

                par21_programData = New iDB2Parameter("programdata", "")
                par21_programData.Direction = ParameterDirection.InputOutput
                par21_programData.iDB2DbType = iDB2DbType.iDB2Char

                ' The offer argument is built with the type-only constructor and gets its value
                ' afterwards, unlike the others; with the default offerPar it is sent as an empty
                ' string.
                par22_tilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                par22_tilbud.Direction = ParameterDirection.InputOutput
                par22_tilbud.Value = offerPar

                ' The action code for this call. The four writers share the rest of the argument
                ' layout and pass "23" here for delete, "22" for insert and "21" for both edit and
                ' update.
                par19_behKode = New iDB2Parameter("behkode", "23")
                par19_behKode.Direction = ParameterDirection.InputOutput
                par19_behKode.iDB2DbType = iDB2DbType.iDB2Char

                ' The return code goes in as "00" and is read back after ExecuteNonQuery. If the
                ' procedure leaves it unchanged, the checks below see "00" and treat the call as a
                ' success.
                par20_returkode = New iDB2Parameter("returkode", "00")
                par20_returkode.Direction = ParameterDirection.InputOutput
                par20_returkode.iDB2DbType = iDB2DbType.iDB2Char

            End With

            ' The last five slots are programinfo, programdata, tilbud, behkode and returkode, in
            ' that order, which differs from the order the variables were declared. Moving any Add
            ' shifts every later argument in the procedure call.
            _cmdPartLine.Parameters.Add(par1_ordrenr)
            _cmdPartLine.Parameters.Add(par2_ved_bestUke)
            _cmdPartLine.Parameters.Add(par3_kunFaktura)
            _cmdPartLine.Parameters.Add(par4_skaffeKode)
            _cmdPartLine.Parameters.Add(par5_delenr)
            _cmdPartLine.Parameters.Add(par6_antall)
            _cmdPartLine.Parameters.Add(par7_antLev)
            _cmdPartLine.Parameters.Add(par8_antRest)
            _cmdPartLine.Parameters.Add(par9_bestKode)
            _cmdPartLine.Parameters.Add(par10_restKode)
            _cmdPartLine.Parameters.Add(par11_Rabatt)
            _cmdPartLine.Parameters.Add(par12_pris)
            _cmdPartLine.Parameters.Add(par13_deleTekst)
            _cmdPartLine.Parameters.Add(par14_salgsKanal)
            _cmdPartLine.Parameters.Add(par15_momsKode)
            _cmdPartLine.Parameters.Add(par16_enhetsBet)
            _cmdPartLine.Parameters.Add(par17_lagerNr)
            _cmdPartLine.Parameters.Add(parProgramInfo)
            _cmdPartLine.Parameters.Add(parProgramData)
            _cmdPartLine.Parameters.Add(par18_tilbud)
            _cmdPartLine.Parameters.Add(par21_programData)
            _cmdPartLine.Parameters.Add(par22_tilbud)
            _cmdPartLine.Parameters.Add(par19_behKode)
            _cmdPartLine.Parameters.Add(par20_returkode)

            ' Any exception raised by the provider during the call propagates to the caller;
            ' result is never returned in that case, and the Using block still disposes the
            ' command.
            _cmdPartLine.ExecuteNonQuery()

            ' Only a "00" result sets the caller's variable to Nothing, which works because
            ' partline is ByRef. On any other code the line is left exactly as passed, so a caller
            ' can test it for Nothing to see whether the delete went through.
            If par20_returkode.Value.ToString = "00" Then
                partline = Nothing
            End If
            ' The same code-to-message table appears in all four writers. For example, "51" gives
            ' "51_Ikke funnet", while "00" gives just "00" with no text. A code outside the table
            ' leaves result at its initial empty string.
            Select Case par20_returkode.Value.ToString
                Case "00"
                    result = "00"
                Case "51"
                    result = "51_Ikke funnet"
                Case "53"
                    result = "53_Ikke tillatt"
                Case "54"
                    result = "54_Ugyldig linjenr"
                Case "56"
                    result = "56_Tidligere slettet"
                Case "61"
                    result = "61_Feil i kunfaktura"
                Case "62"
                    result = "62_Feil i skaffekode"
                Case "63"
                    result = "63_Feil i delenummer"
                Case "64"
                    result = "64_Feil i antall"
                Case "65"
                    result = "65_Feil i momskode"
                Case "66"
                    result = "66_Feil i pris"
                Case "67"
                    result = "67_Feil i tekst"
                Case "68"
                    result = "68_Feil i salgskanal"
                Case "69"
                    result = "69_Delen blir foreslått restnotert"
                Case "70"
                    result = "70_Feil i bestillingskode"
                Case "71"
                    result = "71_Delen tidiligere restnotert på denne ordren"
                Case "81"
                    result = "81_Antall ikke på lager. Reservasjon tillatt(advarsel)"
                Case "82"
                    result = "82_Delen reservert på annen ordre."
                Case "83"
                    result = "83_Alternativt nr finnes."
                Case "84"
                    result = "84_Miljøavgift"
            End Select
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Inserts a part line through dtp219CL with action code "22". Text is first cut to 25
    ''' characters. On "00", or on the warning codes "81", "83" and "84", every value the procedure
    ''' hands back, Sequence and Line included, is copied into partline, so the caller's object
    ''' reflects what the call returned. The result string follows the same table as the other
    ''' writers.
    ''' </summary>
    Public Shared Function InsertServiceOrderPartline(ByRef partline As ServiceOrderPartLine, ByVal server As RentaTec.Iseries.Server, Optional offerPar As String = "") As String
        '02.07.2020 - Použitie procedúry dtp219CL namiesto gtpl6g
        Dim result As String = ""

        Using _cmdPartLine As New iDB2Command()
            With _cmdPartLine
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            End With

            Dim par1_ordrenr As iDB2Parameter
            Dim par2_ved_bestUke As iDB2Parameter
            Dim par3_kunFaktura As iDB2Parameter
            Dim par4_skaffeKode As iDB2Parameter
            Dim par5_delenr As iDB2Parameter
            Dim par6_antall As iDB2Parameter
            Dim par7_antLev As iDB2Parameter
            Dim par8_antRest As iDB2Parameter
            Dim par9_bestKode As iDB2Parameter
            Dim par10_restKode As iDB2Parameter
            Dim par11_Rabatt As iDB2Parameter
            Dim par12_pris As iDB2Parameter
            Dim par13_deleTekst As iDB2Parameter
            Dim par14_salgsKanal As iDB2Parameter
            Dim par15_momsKode As iDB2Parameter
            Dim par16_enhetsBet As iDB2Parameter
            Dim par17_lagerNr As iDB2Parameter
            Dim parProgramInfo As iDB2Parameter
            Dim parProgramData As iDB2Parameter
            Dim par18_tilbud As iDB2Parameter
            Dim par19_behKode As iDB2Parameter
            Dim par20_returkode As iDB2Parameter
            Dim par21_programData As iDB2Parameter
            Dim par22_tilbud As iDB2Parameter


            With partline
                ' A text longer than 25 characters is shortened before binding; for example, a
                ' 30-character text keeps its first 25. The change is made on partline itself, so
                ' the caller sees the shorter text even when the call then fails. Text must not be
                ' Nothing here, because .Length is read directly.
                If .Text.Length > 25 Then
                    .Text = .Text.Substring(0, 25)
                End If
                par1_ordrenr = New iDB2Parameter("ordrenr", .Ordernr)
                par1_ordrenr.Direction = ParameterDirection.InputOutput
                par1_ordrenr.iDB2DbType = iDB2DbType.iDB2Char

                ' The second argument carries .Sequence and the third .Line, as in delete, edit
                ' and update and as the read-back after the call takes them.
                par2_ved_bestUke = New iDB2Parameter("datalinje", .Sequence)
                par2_ved_bestUke.Direction = ParameterDirection.InputOutput
                par2_ved_bestUke.iDB2DbType = iDB2DbType.iDB2Char
                par3_kunFaktura = New iDB2Parameter("sekvens", .Line)
                par3_kunFaktura.Direction = ParameterDirection.InputOutput
                par3_kunFaktura.iDB2DbType = iDB2DbType.iDB2Char

                ' As in the other writers, the line type, action code, return code and the two
                ' program fields are literals, and all other data comes from partline.
                par4_skaffeKode = New iDB2Parameter("linjetype", "BLD")
                par4_skaffeKode.Direction = ParameterDirection.InputOutput
                par4_skaffeKode.iDB2DbType = iDB2DbType.iDB2Char

                par5_delenr = New iDB2Parameter("kunfaktura", .OnlyOnInvoice)
                par5_delenr.Direction = ParameterDirection.InputOutput
                par5_delenr.iDB2DbType = iDB2DbType.iDB2Char

                par6_antall = New iDB2Parameter("skaffekode", .Delcode)
                par6_antall.Direction = ParameterDirection.InputOutput
                par6_antall.iDB2DbType = iDB2DbType.iDB2Char

                par7_antLev = New iDB2Parameter("delenr", .Partnr)
                par7_antLev.Direction = ParameterDirection.InputOutput
                par7_antLev.iDB2DbType = iDB2DbType.iDB2Char

                par8_antRest = New iDB2Parameter("antall", .Amount)
                par8_antRest.Direction = ParameterDirection.InputOutput
                par8_antRest.iDB2DbType = iDB2DbType.iDB2Char

                par9_bestKode = New iDB2Parameter("ant_lev", .Amount_Delivered)
                par9_bestKode.Direction = ParameterDirection.InputOutput
                par9_bestKode.iDB2DbType = iDB2DbType.iDB2Char

                par10_restKode = New iDB2Parameter("ant_rest", .Amount_Rest)
                par10_restKode.Direction = ParameterDirection.InputOutput
                par10_restKode.iDB2DbType = iDB2DbType.iDB2Char

                par11_Rabatt = New iDB2Parameter("best_kode", .Ordertype)
                par11_Rabatt.Direction = ParameterDirection.InputOutput
                par11_Rabatt.iDB2DbType = iDB2DbType.iDB2Char

                par12_pris = New iDB2Parameter("rest_kode", .RestCode)
                par12_pris.Direction = ParameterDirection.InputOutput
                par12_pris.iDB2DbType = iDB2DbType.iDB2Char

                par13_deleTekst = New iDB2Parameter("rabatt", .Discount)
                par13_deleTekst.Direction = ParameterDirection.InputOutput
                par13_deleTekst.iDB2DbType = iDB2DbType.iDB2Char

                par14_salgsKanal = New iDB2Parameter("pris", .Price)
                par14_salgsKanal.Direction = ParameterDirection.InputOutput
                par14_salgsKanal.iDB2DbType = iDB2DbType.iDB2Char

                par15_momsKode = New iDB2Parameter("deletekst", .Text)
                par15_momsKode.Direction = ParameterDirection.InputOutput
                par15_momsKode.iDB2DbType = iDB2DbType.iDB2Char

                par16_enhetsBet = New iDB2Parameter("salgskanal", .Saleschannel)
                par16_enhetsBet.Direction = ParameterDirection.InputOutput
                par16_enhetsBet.iDB2DbType = iDB2DbType.iDB2Char

                par17_lagerNr = New iDB2Parameter("momskode", .Tax)
                par17_lagerNr.Direction = ParameterDirection.InputOutput
                par17_lagerNr.iDB2DbType = iDB2DbType.iDB2Char

                parProgramInfo = New iDB2Parameter("enhetsbet", .Unit)
                parProgramInfo.Direction = ParameterDirection.InputOutput
                parProgramInfo.iDB2DbType = iDB2DbType.iDB2Char

                parProgramData = New iDB2Parameter("lagernr", .Store)
                parProgramData.Direction = ParameterDirection.InputOutput
                parProgramData.iDB2DbType = iDB2DbType.iDB2Char

                par18_tilbud = New iDB2Parameter("programinfo", "")
                par18_tilbud.Direction = ParameterDirection.InputOutput
                par18_tilbud.iDB2DbType = iDB2DbType.iDB2Char

                par21_programData = New iDB2Parameter("programdata", "")
                par21_programData.Direction = ParameterDirection.InputOutput
                par21_programData.iDB2DbType = iDB2DbType.iDB2Char

                par22_tilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                par22_tilbud.Direction = ParameterDirection.InputOutput
                par22_tilbud.Value = offerPar

                ' Insert's action code; everything else in this call matches delete, edit and
                ' update argument for argument.
                par19_behKode = New iDB2Parameter("behkode", "22")
                par19_behKode.Direction = ParameterDirection.InputOutput
                par19_behKode.iDB2DbType = iDB2DbType.iDB2Char

                par20_returkode = New iDB2Parameter("returkode", "00")
                par20_returkode.Direction = ParameterDirection.InputOutput
                par20_returkode.iDB2DbType = iDB2DbType.iDB2Char

            End With

            _cmdPartLine.Parameters.Add(par1_ordrenr)
            _cmdPartLine.Parameters.Add(par2_ved_bestUke)
            _cmdPartLine.Parameters.Add(par3_kunFaktura)
            _cmdPartLine.Parameters.Add(par4_skaffeKode)
            _cmdPartLine.Parameters.Add(par5_delenr)
            _cmdPartLine.Parameters.Add(par6_antall)
            _cmdPartLine.Parameters.Add(par7_antLev)
            _cmdPartLine.Parameters.Add(par8_antRest)
            _cmdPartLine.Parameters.Add(par9_bestKode)
            _cmdPartLine.Parameters.Add(par10_restKode)
            _cmdPartLine.Parameters.Add(par11_Rabatt)
            _cmdPartLine.Parameters.Add(par12_pris)
            _cmdPartLine.Parameters.Add(par13_deleTekst)
            _cmdPartLine.Parameters.Add(par14_salgsKanal)
            _cmdPartLine.Parameters.Add(par15_momsKode)
            _cmdPartLine.Parameters.Add(par16_enhetsBet)
            _cmdPartLine.Parameters.Add(par17_lagerNr)
            _cmdPartLine.Parameters.Add(parProgramInfo)
            _cmdPartLine.Parameters.Add(parProgramData)
            _cmdPartLine.Parameters.Add(par18_tilbud)
            _cmdPartLine.Parameters.Add(par21_programData)
            _cmdPartLine.Parameters.Add(par22_tilbud)
            _cmdPartLine.Parameters.Add(par19_behKode)
            _cmdPartLine.Parameters.Add(par20_returkode)

            ' The procedure may change any InputOutput argument; only the ones copied below reach
            ' partline, and the line type and action code are never read back.
            _cmdPartLine.ExecuteNonQuery()

            ' Insert counts "81", "83" and "84" as successes for the copy-back, while Edit and
            ' Update accept only "00", "83" and "84". The returned string still carries the code,
            ' so callers also get the warning text. Or evaluates all four comparisons every time,
            ' which changes nothing but the cost.
            If par20_returkode.Value.ToString = "00" Or par20_returkode.Value.ToString = "84" Or par20_returkode.Value.ToString = "83" Or par20_returkode.Value.ToString = "81" Then
                With partline
                    ' Every member that was sent is refreshed from its own slot, so any value the
                    ' procedure changed replaces what the caller had. Programinfo and Programdata,
                    ' sent empty, are filled from the procedure's output. Each Value is an Object
                    ' assigned to a property through implicit conversion.
                    .Ordernr = par1_ordrenr.Value
                    .Line = par3_kunFaktura.Value
                    .Sequence = par2_ved_bestUke.Value
                    .OnlyOnInvoice = par5_delenr.Value
                    .Delcode = par6_antall.Value
                    .Partnr = par7_antLev.Value
                    .Amount = par8_antRest.Value
                    .Amount_Delivered = par9_bestKode.Value
                    .Amount_Rest = par10_restKode.Value
                    .Ordertype = par11_Rabatt.Value
                    .RestCode = par12_pris.Value
                    .Discount = par13_deleTekst.Value
                    .Price = par14_salgsKanal.Value
                    ' A blank returned price becomes "0,00", written with a comma decimal
                    ' separator. Edit and Update copy a blank price through unchanged.
                    If .Price.Trim() = "" Then
                        .Price = "0,00"
                    End If
                    .Text = par15_momsKode.Value
                    .Saleschannel = par16_enhetsBet.Value
                    .Tax = par17_lagerNr.Value
                    .Unit = parProgramInfo.Value
                    .Store = parProgramData.Value
                    .Programinfo = par18_tilbud.Value
                    .Programdata = par21_programData.Value
                End With
            End If

            ' The result is chosen after the copy-back, so a caller that receives a "81_..."
            ' string from insert already holds the refreshed line.
            Select Case par20_returkode.Value.ToString
                Case "00"
                    result = "00"
                Case "51"
                    result = "51_Ikke funnet"
                Case "53"
                    result = "53_Ikke tillatt"
                Case "54"
                    result = "54_Ugyldig linjenr"
                Case "56"
                    result = "56_Tidligere slettet"
                Case "61"
                    result = "61_Feil i kunfaktura"
                Case "62"
                    result = "62_Feil i skaffekode"
                Case "63"
                    result = "63_Feil i delenummer"
                Case "64"
                    result = "64_Feil i antall"
                Case "65"
                    result = "65_Feil i momskode"
                Case "66"
                    result = "66_Feil i pris"
                Case "67"
                    result = "67_Feil i tekst"
                Case "68"
                    result = "68_Feil i salgskanal"
                Case "69"
                    result = "69_Delen blir foreslått restnotert"
                Case "70"
                    result = "70_Feil i bestillingskode"
                Case "71"
                    result = "71_Delen tidiligere restnotert på denne ordren"
                Case "81"
                    result = "81_Antall ikke på lager. Reservasjon tillatt(advarsel)"
                Case "82"
                    result = "82_Delen reservert på annen ordre."
                Case "83"
                    result = "83_Alternativt nr finnes."
                Case "84"
                    result = "84_Miljøavgift"
            End Select

        End Using
        Return result
    End Function


    ''' <summary>
    ''' Changes an existing part line through dtp219CL with action code "21", sending the line's
    ''' current members. On "00", "83" or "84", every member, including Programinfo and Programdata,
    ''' is refreshed from the procedure's output. On any other code, "81" included, partline is left
    ''' as passed. Unlike insert, Text is not shortened here, so a longer text reaches the procedure
    ''' unchanged.
    ''' </summary>
    Public Shared Function EditServiceOrderPartline(ByRef partline As ServiceOrderPartLine, ByVal server As RentaTec.Iseries.Server, Optional offerPar As String = "") As String
        Dim result As String = ""

        Using _cmdPartLine As New iDB2Command()
            With _cmdPartLine
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            End With

            Dim par1_ordrenr As iDB2Parameter
            Dim par2_ved_bestUke As iDB2Parameter
            Dim par3_kunFaktura As iDB2Parameter
            Dim par4_skaffeKode As iDB2Parameter
            Dim par5_delenr As iDB2Parameter
            Dim par6_antall As iDB2Parameter
            Dim par7_antLev As iDB2Parameter
            Dim par8_antRest As iDB2Parameter
            Dim par9_bestKode As iDB2Parameter
            Dim par10_restKode As iDB2Parameter
            Dim par11_Rabatt As iDB2Parameter
            Dim par12_pris As iDB2Parameter
            Dim par13_deleTekst As iDB2Parameter
            Dim par14_salgsKanal As iDB2Parameter
            Dim par15_momsKode As iDB2Parameter
            Dim par16_enhetsBet As iDB2Parameter
            Dim par17_lagerNr As iDB2Parameter
            Dim parProgramInfo As iDB2Parameter
            Dim parProgramData As iDB2Parameter
            Dim par18_tilbud As iDB2Parameter
            Dim par19_behKode As iDB2Parameter
            Dim par20_returkode As iDB2Parameter
            Dim par21_programData As iDB2Parameter
            Dim par22_tilbud As iDB2Parameter


            ' Argument values and their order are the same as in delete and insert; only the
            ' action code further down differs.
            With partline
                par1_ordrenr = New iDB2Parameter("ordrenr", .Ordernr)
                par1_ordrenr.Direction = ParameterDirection.InputOutput
                par1_ordrenr.iDB2DbType = iDB2DbType.iDB2Char

                ' Sequence goes in the second position and Line in the third, as in delete, insert
                ' and update.
                par2_ved_bestUke = New iDB2Parameter("datalinje", .Sequence)
                par2_ved_bestUke.Direction = ParameterDirection.InputOutput
                par2_ved_bestUke.iDB2DbType = iDB2DbType.iDB2Char
                par3_kunFaktura = New iDB2Parameter("sekvens", .Line)
                par3_kunFaktura.Direction = ParameterDirection.InputOutput
                par3_kunFaktura.iDB2DbType = iDB2DbType.iDB2Char

                par4_skaffeKode = New iDB2Parameter("linjetype", "BLD")
                par4_skaffeKode.Direction = ParameterDirection.InputOutput
                par4_skaffeKode.iDB2DbType = iDB2DbType.iDB2Char

                par5_delenr = New iDB2Parameter("kunfaktura", .OnlyOnInvoice)
                par5_delenr.Direction = ParameterDirection.InputOutput
                par5_delenr.iDB2DbType = iDB2DbType.iDB2Char

                par6_antall = New iDB2Parameter("skaffekode", .Delcode)
                par6_antall.Direction = ParameterDirection.InputOutput
                par6_antall.iDB2DbType = iDB2DbType.iDB2Char

                par7_antLev = New iDB2Parameter("delenr", .Partnr)
                par7_antLev.Direction = ParameterDirection.InputOutput
                par7_antLev.iDB2DbType = iDB2DbType.iDB2Char

                par8_antRest = New iDB2Parameter("antall", .Amount)
                par8_antRest.Direction = ParameterDirection.InputOutput
                par8_antRest.iDB2DbType = iDB2DbType.iDB2Char

                par9_bestKode = New iDB2Parameter("ant_lev", .Amount_Delivered)
                par9_bestKode.Direction = ParameterDirection.InputOutput
                par9_bestKode.iDB2DbType = iDB2DbType.iDB2Char

                par10_restKode = New iDB2Parameter("ant_rest", .Amount_Rest)
                par10_restKode.Direction = ParameterDirection.InputOutput
                par10_restKode.iDB2DbType = iDB2DbType.iDB2Char

                par11_Rabatt = New iDB2Parameter("best_kode", .Ordertype)
                par11_Rabatt.Direction = ParameterDirection.InputOutput
                par11_Rabatt.iDB2DbType = iDB2DbType.iDB2Char

                par12_pris = New iDB2Parameter("rest_kode", .RestCode)
                par12_pris.Direction = ParameterDirection.InputOutput
                par12_pris.iDB2DbType = iDB2DbType.iDB2Char

                par13_deleTekst = New iDB2Parameter("rabatt", .Discount)
                par13_deleTekst.Direction = ParameterDirection.InputOutput
                par13_deleTekst.iDB2DbType = iDB2DbType.iDB2Char

                par14_salgsKanal = New iDB2Parameter("pris", .Price)
                par14_salgsKanal.Direction = ParameterDirection.InputOutput
                par14_salgsKanal.iDB2DbType = iDB2DbType.iDB2Char

                par15_momsKode = New iDB2Parameter("deletekst", .Text)
                par15_momsKode.Direction = ParameterDirection.InputOutput
                par15_momsKode.iDB2DbType = iDB2DbType.iDB2Char

                par16_enhetsBet = New iDB2Parameter("salgskanal", .Saleschannel)
                par16_enhetsBet.Direction = ParameterDirection.InputOutput
                par16_enhetsBet.iDB2DbType = iDB2DbType.iDB2Char

                par17_lagerNr = New iDB2Parameter("momskode", .Tax)
                par17_lagerNr.Direction = ParameterDirection.InputOutput
                par17_lagerNr.iDB2DbType = iDB2DbType.iDB2Char

                parProgramInfo = New iDB2Parameter("enhetsbet", .Unit)
                parProgramInfo.Direction = ParameterDirection.InputOutput
                parProgramInfo.iDB2DbType = iDB2DbType.iDB2Char

                parProgramData = New iDB2Parameter("lagernr", .Store)
                parProgramData.Direction = ParameterDirection.InputOutput
                parProgramData.iDB2DbType = iDB2DbType.iDB2Char

                par18_tilbud = New iDB2Parameter("programinfo", "")
                par18_tilbud.Direction = ParameterDirection.InputOutput
                par18_tilbud.iDB2DbType = iDB2DbType.iDB2Char

                par21_programData = New iDB2Parameter("programdata", "")
                par21_programData.Direction = ParameterDirection.InputOutput
                par21_programData.iDB2DbType = iDB2DbType.iDB2Char

                par22_tilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                par22_tilbud.Direction = ParameterDirection.InputOutput
                par22_tilbud.Value = offerPar

                ' The same action code UpdateServiceOrderPartline sends, so the two methods
                ' produce the same call for the same line.
                par19_behKode = New iDB2Parameter("behkode", "21")
                par19_behKode.Direction = ParameterDirection.InputOutput
                par19_behKode.iDB2DbType = iDB2DbType.iDB2Char

                par20_returkode = New iDB2Parameter("returkode", "00")
                par20_returkode.Direction = ParameterDirection.InputOutput
                par20_returkode.iDB2DbType = iDB2DbType.iDB2Char

            End With

            _cmdPartLine.Parameters.Add(par1_ordrenr)
            _cmdPartLine.Parameters.Add(par2_ved_bestUke)
            _cmdPartLine.Parameters.Add(par3_kunFaktura)
            _cmdPartLine.Parameters.Add(par4_skaffeKode)
            _cmdPartLine.Parameters.Add(par5_delenr)
            _cmdPartLine.Parameters.Add(par6_antall)
            _cmdPartLine.Parameters.Add(par7_antLev)
            _cmdPartLine.Parameters.Add(par8_antRest)
            _cmdPartLine.Parameters.Add(par9_bestKode)
            _cmdPartLine.Parameters.Add(par10_restKode)
            _cmdPartLine.Parameters.Add(par11_Rabatt)
            _cmdPartLine.Parameters.Add(par12_pris)
            _cmdPartLine.Parameters.Add(par13_deleTekst)
            _cmdPartLine.Parameters.Add(par14_salgsKanal)
            _cmdPartLine.Parameters.Add(par15_momsKode)
            _cmdPartLine.Parameters.Add(par16_enhetsBet)
            _cmdPartLine.Parameters.Add(par17_lagerNr)
            _cmdPartLine.Parameters.Add(parProgramInfo)
            _cmdPartLine.Parameters.Add(parProgramData)
            _cmdPartLine.Parameters.Add(par18_tilbud)
            _cmdPartLine.Parameters.Add(par21_programData)
            _cmdPartLine.Parameters.Add(par22_tilbud)
            _cmdPartLine.Parameters.Add(par19_behKode)
            _cmdPartLine.Parameters.Add(par20_returkode)

            _cmdPartLine.ExecuteNonQuery()

            ' "81" is absent here, unlike in InsertServiceOrderPartline. A stock warning on edit
            ' therefore returns its text without refreshing partline.
            If par20_returkode.Value.ToString = "00" Or par20_returkode.Value.ToString = "84" Or par20_returkode.Value.ToString = "83" Then
                With partline
                    .Ordernr = par1_ordrenr.Value
                    .Line = par3_kunFaktura.Value
                    .Sequence = par2_ved_bestUke.Value
                    .OnlyOnInvoice = par5_delenr.Value
                    .Delcode = par6_antall.Value
                    .Partnr = par7_antLev.Value
                    .Amount = par8_antRest.Value
                    .Amount_Delivered = par9_bestKode.Value
                    .Amount_Rest = par10_restKode.Value
                    .Ordertype = par11_Rabatt.Value
                    .RestCode = par12_pris.Value
                    .Discount = par13_deleTekst.Value
                    .Price = par14_salgsKanal.Value
                    .Text = par15_momsKode.Value
                    .Saleschannel = par16_enhetsBet.Value
                    .Tax = par17_lagerNr.Value
                    .Unit = parProgramInfo.Value
                    .Store = parProgramData.Value
                    .Programinfo = par18_tilbud.Value
                    .Programdata = par21_programData.Value
                End With
            End If

            Select Case par20_returkode.Value.ToString
                Case "00"
                    result = "00"
                Case "51"
                    result = "51_Ikke funnet"
                Case "53"
                    result = "53_Ikke tillatt"
                Case "54"
                    result = "54_Ugyldig linjenr"
                Case "56"
                    result = "56_Tidligere slettet"
                Case "61"
                    result = "61_Feil i kunfaktura"
                Case "62"
                    result = "62_Feil i skaffekode"
                Case "63"
                    result = "63_Feil i delenummer"
                Case "64"
                    result = "64_Feil i antall"
                Case "65"
                    result = "65_Feil i momskode"
                Case "66"
                    result = "66_Feil i pris"
                Case "67"
                    result = "67_Feil i tekst"
                Case "68"
                    result = "68_Feil i salgskanal"
                Case "69"
                    result = "69_Delen blir foreslått restnotert"
                Case "70"
                    result = "70_Feil i bestillingskode"
                Case "71"
                    result = "71_Delen tidiligere restnotert på denne ordren"
                Case "81"
                    result = "81_Antall ikke på lager. Reservasjon tillatt(advarsel)"
                Case "82"
                    result = "82_Delen reservert på annen ordre."
                Case "83"
                    result = "83_Alternativt nr finnes."
                Case "84"
                    result = "84_Miljøavgift"
            End Select
        End Using
        Return result
    End Function


    ''' <summary>
    ''' Sends the same call as EditServiceOrderPartline, action code "21" included, with Sequence in
    ''' the second slot and Line in the third. Only the name strings of those two parameters are
    ''' swapped, which does not change the call, because ? markers bind by position. The copy-back
    ''' rules and the result table match Edit's.
    ''' </summary>
    Public Shared Function UpdateServiceOrderPartline(ByRef partline As ServiceOrderPartLine, ByVal server As RentaTec.Iseries.Server, Optional offerPar As String = "") As String
        Dim result As String = ""

        Using _cmdPartLine As New iDB2Command()
            With _cmdPartLine
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp219CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            End With

            Dim par1_ordrenr As iDB2Parameter
            Dim par2_ved_bestUke As iDB2Parameter
            Dim par3_kunFaktura As iDB2Parameter
            Dim par4_skaffeKode As iDB2Parameter
            Dim par5_delenr As iDB2Parameter
            Dim par6_antall As iDB2Parameter
            Dim par7_antLev As iDB2Parameter
            Dim par8_antRest As iDB2Parameter
            Dim par9_bestKode As iDB2Parameter
            Dim par10_restKode As iDB2Parameter
            Dim par11_Rabatt As iDB2Parameter
            Dim par12_pris As iDB2Parameter
            Dim par13_deleTekst As iDB2Parameter
            Dim par14_salgsKanal As iDB2Parameter
            Dim par15_momsKode As iDB2Parameter
            Dim par16_enhetsBet As iDB2Parameter
            Dim par17_lagerNr As iDB2Parameter
            Dim parProgramInfo As iDB2Parameter
            Dim parProgramData As iDB2Parameter
            Dim par18_tilbud As iDB2Parameter
            Dim par19_behKode As iDB2Parameter
            Dim par20_returkode As iDB2Parameter
            Dim par21_programData As iDB2Parameter
            Dim par22_tilbud As iDB2Parameter


            With partline
                par1_ordrenr = New iDB2Parameter("ordrenr", .Ordernr)
                par1_ordrenr.Direction = ParameterDirection.InputOutput
                par1_ordrenr.iDB2DbType = iDB2DbType.iDB2Char

                ' The names "sekvens" and "datalinje" are the reverse of those in the other
                ' writers, but the values and their slots are the same.
                par2_ved_bestUke = New iDB2Parameter("sekvens", .Sequence)
                par2_ved_bestUke.Direction = ParameterDirection.InputOutput
                par2_ved_bestUke.iDB2DbType = iDB2DbType.iDB2Char
                par3_kunFaktura = New iDB2Parameter("datalinje", .Line)
                par3_kunFaktura.Direction = ParameterDirection.InputOutput
                par3_kunFaktura.iDB2DbType = iDB2DbType.iDB2Char

                par4_skaffeKode = New iDB2Parameter("linjetype", "BLD")
                par4_skaffeKode.Direction = ParameterDirection.InputOutput
                par4_skaffeKode.iDB2DbType = iDB2DbType.iDB2Char

                par5_delenr = New iDB2Parameter("kunfaktura", .OnlyOnInvoice)
                par5_delenr.Direction = ParameterDirection.InputOutput
                par5_delenr.iDB2DbType = iDB2DbType.iDB2Char

                par6_antall = New iDB2Parameter("skaffekode", .Delcode)
                par6_antall.Direction = ParameterDirection.InputOutput
                par6_antall.iDB2DbType = iDB2DbType.iDB2Char

                par7_antLev = New iDB2Parameter("delenr", .Partnr)
                par7_antLev.Direction = ParameterDirection.InputOutput
                par7_antLev.iDB2DbType = iDB2DbType.iDB2Char

                par8_antRest = New iDB2Parameter("antall", .Amount)
                par8_antRest.Direction = ParameterDirection.InputOutput
                par8_antRest.iDB2DbType = iDB2DbType.iDB2Char

                par9_bestKode = New iDB2Parameter("ant_lev", .Amount_Delivered)
                par9_bestKode.Direction = ParameterDirection.InputOutput
                par9_bestKode.iDB2DbType = iDB2DbType.iDB2Char

                par10_restKode = New iDB2Parameter("ant_rest", .Amount_Rest)
                par10_restKode.Direction = ParameterDirection.InputOutput
                par10_restKode.iDB2DbType = iDB2DbType.iDB2Char

                par11_Rabatt = New iDB2Parameter("best_kode", .Ordertype)
                par11_Rabatt.Direction = ParameterDirection.InputOutput
                par11_Rabatt.iDB2DbType = iDB2DbType.iDB2Char

                par12_pris = New iDB2Parameter("rest_kode", .RestCode)
                par12_pris.Direction = ParameterDirection.InputOutput
                par12_pris.iDB2DbType = iDB2DbType.iDB2Char

                par13_deleTekst = New iDB2Parameter("rabatt", .Discount)
                par13_deleTekst.Direction = ParameterDirection.InputOutput
                par13_deleTekst.iDB2DbType = iDB2DbType.iDB2Char

                par14_salgsKanal = New iDB2Parameter("pris", .Price)
                par14_salgsKanal.Direction = ParameterDirection.InputOutput
                par14_salgsKanal.iDB2DbType = iDB2DbType.iDB2Char

                par15_momsKode = New iDB2Parameter("deletekst", .Text)
                par15_momsKode.Direction = ParameterDirection.InputOutput
                par15_momsKode.iDB2DbType = iDB2DbType.iDB2Char

                par16_enhetsBet = New iDB2Parameter("salgskanal", .Saleschannel)
                par16_enhetsBet.Direction = ParameterDirection.InputOutput
                par16_enhetsBet.iDB2DbType = iDB2DbType.iDB2Char

                par17_lagerNr = New iDB2Parameter("momskode", .Tax)
                par17_lagerNr.Direction = ParameterDirection.InputOutput
                par17_lagerNr.iDB2DbType = iDB2DbType.iDB2Char

                parProgramInfo = New iDB2Parameter("enhetsbet", .Unit)
                parProgramInfo.Direction = ParameterDirection.InputOutput
                parProgramInfo.iDB2DbType = iDB2DbType.iDB2Char

                parProgramData = New iDB2Parameter("lagernr", .Store)
                parProgramData.Direction = ParameterDirection.InputOutput
                parProgramData.iDB2DbType = iDB2DbType.iDB2Char

                par18_tilbud = New iDB2Parameter("programinfo", "")
                par18_tilbud.Direction = ParameterDirection.InputOutput
                par18_tilbud.iDB2DbType = iDB2DbType.iDB2Char

                par21_programData = New iDB2Parameter("programdata", "")
                par21_programData.Direction = ParameterDirection.InputOutput
                par21_programData.iDB2DbType = iDB2DbType.iDB2Char

                ' The offer flag comes from offerPar exactly as in the other writers, so callers
                ' pass the same value to edit and to update.
                par22_tilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
                par22_tilbud.Direction = ParameterDirection.InputOutput
                par22_tilbud.Value = offerPar

                par19_behKode = New iDB2Parameter("behkode", "21")
                par19_behKode.Direction = ParameterDirection.InputOutput
                par19_behKode.iDB2DbType = iDB2DbType.iDB2Char

                par20_returkode = New iDB2Parameter("returkode", "00")
                par20_returkode.Direction = ParameterDirection.InputOutput
                par20_returkode.iDB2DbType = iDB2DbType.iDB2Char

            End With

            _cmdPartLine.Parameters.Add(par1_ordrenr)
            _cmdPartLine.Parameters.Add(par2_ved_bestUke)
            _cmdPartLine.Parameters.Add(par3_kunFaktura)
            _cmdPartLine.Parameters.Add(par4_skaffeKode)
            _cmdPartLine.Parameters.Add(par5_delenr)
            _cmdPartLine.Parameters.Add(par6_antall)
            _cmdPartLine.Parameters.Add(par7_antLev)
            _cmdPartLine.Parameters.Add(par8_antRest)
            _cmdPartLine.Parameters.Add(par9_bestKode)
            _cmdPartLine.Parameters.Add(par10_restKode)
            _cmdPartLine.Parameters.Add(par11_Rabatt)
            _cmdPartLine.Parameters.Add(par12_pris)
            _cmdPartLine.Parameters.Add(par13_deleTekst)
            _cmdPartLine.Parameters.Add(par14_salgsKanal)
            _cmdPartLine.Parameters.Add(par15_momsKode)
            _cmdPartLine.Parameters.Add(par16_enhetsBet)
            _cmdPartLine.Parameters.Add(par17_lagerNr)
            _cmdPartLine.Parameters.Add(parProgramInfo)
            _cmdPartLine.Parameters.Add(parProgramData)
            _cmdPartLine.Parameters.Add(par18_tilbud)
            _cmdPartLine.Parameters.Add(par21_programData)
            _cmdPartLine.Parameters.Add(par22_tilbud)
            _cmdPartLine.Parameters.Add(par19_behKode)
            _cmdPartLine.Parameters.Add(par20_returkode)

            _cmdPartLine.ExecuteNonQuery()

            ' Same success set as Edit: "00", "83" and "84" refresh partline, and every other code
            ' leaves it as passed.
            If par20_returkode.Value.ToString = "00" Or par20_returkode.Value.ToString = "84" Or par20_returkode.Value.ToString = "83" Then
                With partline
                    .Ordernr = par1_ordrenr.Value
                    .Line = par3_kunFaktura.Value
                    .Sequence = par2_ved_bestUke.Value
                    .OnlyOnInvoice = par5_delenr.Value
                    .Delcode = par6_antall.Value
                    .Partnr = par7_antLev.Value
                    .Amount = par8_antRest.Value
                    .Amount_Delivered = par9_bestKode.Value
                    .Amount_Rest = par10_restKode.Value
                    .Ordertype = par11_Rabatt.Value
                    .RestCode = par12_pris.Value
                    .Discount = par13_deleTekst.Value
                    .Price = par14_salgsKanal.Value
                    .Text = par15_momsKode.Value
                    .Saleschannel = par16_enhetsBet.Value
                    .Tax = par17_lagerNr.Value
                    .Unit = parProgramInfo.Value
                    .Store = parProgramData.Value
                    .Programinfo = par18_tilbud.Value
                    .Programdata = par21_programData.Value
                End With
            End If

            Select Case par20_returkode.Value.ToString
                Case "00"
                    result = "00"
                Case "51"
                    result = "51_Ikke funnet"
                Case "53"
                    result = "53_Ikke tillatt"
                Case "54"
                    result = "54_Ugyldig linjenr"
                Case "56"
                    result = "56_Tidligere slettet"
                Case "61"
                    result = "61_Feil i kunfaktura"
                Case "62"
                    result = "62_Feil i skaffekode"
                Case "63"
                    result = "63_Feil i delenummer"
                Case "64"
                    result = "64_Feil i antall"
                Case "65"
                    result = "65_Feil i momskode"
                Case "66"
                    result = "66_Feil i pris"
                Case "67"
                    result = "67_Feil i tekst"
                Case "68"
                    result = "68_Feil i salgskanal"
                Case "69"
                    result = "69_Delen blir foreslått restnotert"
                Case "70"
                    result = "70_Feil i bestillingskode"
                Case "71"
                    result = "71_Delen tidiligere restnotert på denne ordren"
                Case "81"
                    result = "81_Antall ikke på lager. Reservasjon tillatt(advarsel)"
                Case "82"
                    result = "82_Delen reservert på annen ordre."
                Case "83"
                    result = "83_Alternativt nr finnes."
                Case "84"
                    result = "84_Miljøavgift"
            End Select
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Instance method that lists the part lines returned by dtp0371r for orderid and tilbud. It
    ''' keeps only rows whose trimmed part number has three characters, passes IsNumeric and lies
    ''' outside 400 to 499. Each kept row becomes a ServiceOrderPartLine filled from columns 0 to
    ''' 24, each trimmed; OnlyOnInvoice, RestCode, Programdata and Programinfo are set to empty
    ''' strings.
    ''' </summary>
    Public Function GetServiceOrderPartLinesKrarb(ByVal server As Iseries.Server, ByVal orderid As String, Optional tilbud As String = "") As List(Of ServiceOrderPartLine)
        Dim resultList As New List(Of ServiceOrderPartLine)
        ' The command is disposed at the end of the Using block; the reader opened on it is closed
        ' explicitly after the loop.
        Using _commd As New iDB2Command()
            With _commd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp0371r(?,?)"
            End With

            Dim parOrderNr As iDB2Parameter
            parOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            parOrderNr.Direction = ParameterDirection.InputOutput
            parOrderNr.Value = orderid

            Dim partilbud As iDB2Parameter
            partilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            partilbud.Direction = ParameterDirection.InputOutput
            partilbud.Value = tilbud
            _commd.Parameters.Add(parOrderNr)
            _commd.Parameters.Add(partilbud)
            Dim _reader As iDB2DataReader

            ' The procedure returns its rows as a result set, so ExecuteReader is used here,
            ' whereas the writers use ExecuteNonQuery and read output parameters.
            _reader = _commd.ExecuteReader

            Dim add As Boolean

            While _reader.Read
                add = True
                ' All three tests must pass for a row to be kept: trimmed length of 3, IsNumeric,
                ' and a value not between 400 and 499 inclusive. For example, "123" is kept, while
                ' "450" and "499" are dropped by the range. "12A" fails IsNumeric, and "1234" and
                ' "12" fail the length test.
                If _reader.Item(3).ToString.Trim.Length <> 3 Then
                    add = False
                End If
                If IsNumeric(_reader.Item(3).ToString.Trim) Then
                    ' CLng is reached only after IsNumeric has accepted the text, so a non-numeric
                    ' part number never reaches the conversion.
                    If CLng(_reader.Item(3).ToString.Trim) >= 400 AndAlso CLng(_reader.Item(3).ToString.Trim) <= 499 Then
                        add = False
                    End If
                Else
                    add = False
                End If
                ' Rows that fail a test are skipped silently, so the list can be shorter than the
                ' procedure's result or empty.
                If add Then
                    Dim resultItem As New ServiceOrderPartLine
                    With resultItem
                        .Ordernr = _reader.Item(0).ToString.Trim
                        .Sequence = _reader.Item(1).ToString.Trim
                        .Line = _reader.Item(2).ToString.Trim
                        .Partnr = _reader.Item(3).ToString.Trim
                        .Text = _reader.Item(4).ToString.Trim
                        .Amount = _reader.Item(5).ToString.Trim
                        .Price = _reader.Item(6).ToString.Trim
                        .Discount = _reader.Item(7).ToString.Trim
                        .SumLine = _reader.Item(8).ToString.Trim
                        .Tax = _reader.Item(9).ToString.Trim
                        .Delcode = _reader.Item(10).ToString.Trim
                        .Unit = _reader.Item(11).ToString.Trim
                        .Saleschannel = _reader.Item(12).ToString.Trim
                        .Store = _reader.Item(13).ToString.Trim
                        .Seller = _reader.Item(14).ToString.Trim
                        .Location = _reader.Item(15).ToString.Trim
                        .Amount_Delivered = _reader.Item(16).ToString.Trim
                        .Amount_Rest = _reader.Item(17).ToString.Trim
                        .Ordertype = _reader.Item(18).ToString.Trim
                        .PartsPri = _reader.Item(19).ToString.Trim
                        ' These four members are set to empty strings rather than read;
                        ' GetServiceOrderPartLines instead reads OnlyOnInvoice from column 25.
                        .OnlyOnInvoice = ""
                        .RestCode = ""
                        .Programdata = ""
                        .Programinfo = ""
                        .LagerBeholdning = _reader.Item(20).ToString.Trim
                        .AlternativtNr = _reader.Item(21).ToString.Trim
                        .TilgjengeligBeholdning = _reader.Item(22).ToString.Trim
                        .Nettopris = _reader.Item(23).ToString.Trim
                        .Varegruppe = _reader.Item(24).ToString.Trim

                    End With
                    resultList.Add(resultItem)
                End If

            End While
            ' The reader is closed once the last row is read, and only then does the Using block
            ' dispose the command.
            _reader.Close()
            _reader = Nothing


        End Using
        Return resultList
    End Function
    ''' <summary>
    ''' Fills a DataSet from dtp033r for regnr. The code argument is "2" by default, "5" when
    ''' utvidetListe is set, and "1" when both utvidetListe and brukGammel are set. brukGammel has
    ''' no effect unless utvidetListe is True.
    ''' </summary>
    Public Shared Function SalesHistory(ByVal utvidetListe As Boolean, ByVal regnr As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal brukGammel As Boolean = False) As DataSet
        Dim cmd As iDB2Command
        Dim kodePar As String = "2"
        ' Worked cases for (utvidetListe, brukGammel): (False, True) sends "2", (True, True) sends
        ' "1" and (True, False) sends "5".
        If utvidetListe Then
            If brukGammel Then
                kodePar = "1"
            Else
                kodePar = "5"
            End If
        End If
        cmd = New iDB2Command
        cmd.CommandText = "call ixneRa.dtp033r(?,?)"
        cmd.Connection = server.Connection
        Dim par As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
        par.Direction = ParameterDirection.InputOutput
        par.Value = regnr
        Dim par2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
        par2.Direction = ParameterDirection.InputOutput
        par2.Value = kodePar
        cmd.Parameters.Add(par)
        cmd.Parameters.Add(par2)
        ' The adapter adds one table per result set the call returns, named Table, Table1 and so
        ' on. Callers reach them by index or by those names.
        Dim da As iDB2DataAdapter = New iDB2DataAdapter(cmd)
        Dim tmpDS As New DataSet
        da.Fill(tmpDS)
        Return tmpDS
    End Function

    ''' <summary>
    ''' Returns a list of invoices from invoice history whose lines match the search text
    ''' </summary>
    ''' <param name="txt">Text to search for in articles and text descriptions</param>  
    ''' <param name="server">The server instance</param>  
    ''' <param name="detaljert">bool variable indicating if detailed article information is needed. Currently have no effect</param>  
    Public Shared Function OrderDetailsTextSearch(ByVal txt As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal detaljert As Boolean = False) As List(Of FakturaHistorikk)
        Dim result As List(Of FakturaHistorikk) = New List(Of FakturaHistorikk)
        Using _cmd As New iDB2Command()
            With _cmd
                ' Each table name is LibPath followed by the table name and a closing double-quote
                ' character. Only these names are concatenated into the SQL text; the search value
                ' is bound through parameters.
                Dim ghdtlib As String = SystemSettings.LibPath + ".GHDT""" ' name of the libary GHDT in the schema
                Dim ghhdlib As String = SystemSettings.LibPath + ".GHHD""" ' name of the libary GHHD in the schema
                ' Example: txt "filter" becomes "%FILTER%", which matches any column value whose
                ' upper-cased form contains FILTER anywhere.
                Dim searchText As String = "%" + txt.ToUpper() + "%"
                ' The three ? markers take the same search value, bound in order to qtx2fg, qvnrfg
                ' and qtxtfg. The detail columns tekst, varenr, linjetype and sumbelop are
                ' selected but never read below.
                .CommandText = "select h.pon2fg ordrenr, h.pfdtfg fakturadato, h.pfnrfg fakturanr, h.pkmsfg kmstand, h.pitpfg fakturatype, h.pftpfg layoutkode, h.pcnrfg betalernr, h.psnrfg selgernr, h.pbkdfg brukerkode, " &
                                    " d.qtx2fg tekst, d.qvnrfg varenr, d.qltpfg linjetype, d.qtotfg sumbelop from " + ghdtlib + " d inner join " + ghhdlib + " h on h.pon2fg=d.qon2fg where UPPER(d.qtx2fg) LIKE ? or UPPER(d.qvnrfg) LIKE ? or UPPER(d.qtxtfg) LIKE ?"
                .Connection = server.Connection

                Dim parTekst As New iDB2Parameter("tekst", iDB2DbType.iDB2VarChar)
                parTekst.Value = searchText
                Dim parVarenr As New iDB2Parameter("varenr", iDB2DbType.iDB2VarChar)
                parVarenr.Value = searchText
                Dim parTekst2 As New iDB2Parameter("tekst2", iDB2DbType.iDB2VarChar)
                parTekst2.Value = searchText
                .Parameters.Add(parTekst)
                .Parameters.Add(parVarenr)
                .Parameters.Add(parTekst2)

                ' The SELECT has no ORDER BY, so rows, and therefore the invoices in result, come
                ' back in whatever order the database returns them.
                Dim reader As iDB2DataReader = _cmd.ExecuteReader
                While reader.Read
                    Dim item As New FakturaHistorikk
                    ' Columns are looked up by the aliases given in the SELECT, so renaming an
                    ' alias there breaks the matching assignment here. Each Object value reaches a
                    ' String property through implicit conversion.
                    item.fakturadato = reader("fakturadato")
                    item.fakturanr = reader("fakturanr")
                    item.fakturasum = ""
                    item.fakturatype = reader("fakturatype")
                    item.km = reader("kmstand")
                    item.layoutkode = reader("layoutkode")
                    item.ordrenr = reader("ordrenr")
                    item.betaler = reader("betalernr")
                    item.selger = reader("selgernr")
                    item.brukerkode = reader("brukerkode")
                    item.opkoder = ""
                    ' items is created empty so callers can loop over it without a Nothing check;
                    ' this method never adds to it.
                    item.items = New List(Of FakturaHistorikkItem)
                    result.Add(item)
                End While
                reader.Close()
                reader = Nothing
            End With
            ' Returning from inside the Using block still disposes the command on the way out.
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Reads invoice history for kundenr through dtp076r with code "1" and rebuilds invoices from
    ''' flat rows. A row whose trimmed line type is "P" starts a new FakturaHistorikk, and every
    ''' other row becomes an item of the latest one. For example, rows P, T, T, P, T give two
    ''' invoices with two items and one item. The first row must be a "P" row, because a detail row
    ''' before any header indexes the still-empty list and throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function HentFakturaHistorikkKundenr(ByVal kundenr As String, ByVal server As RentaTec.Iseries.Server) As List(Of FakturaHistorikk)
        Dim result As List(Of FakturaHistorikk) = New List(Of FakturaHistorikk)
        Dim currentItemIndex As Integer
        Using _cmd As New iDB2Command()
            _cmd.Connection = server.Connection
            _cmd.CommandText = "call ixneRa.dtp076r(?,?)"

            Dim par As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = kundenr
            Dim par2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            ' "1" is the only code this method sends.
            par2.Value = "1"
            _cmd.Parameters.Add(par)
            _cmd.Parameters.Add(par2)

            Dim reader As iDB2DataReader = _cmd.ExecuteReader
            ' Index of the header that later detail rows attach to; it starts at 0 and moves to
            ' each new header as that header is added.
            currentItemIndex = 0
            While reader.Read
                ' Every column is read from every row before the line type decides what is kept.
                ' Header rows keep the invoice columns; detail rows keep only tekst and linjetype.
                Dim fakturadato As String = reader(0).ToString
                Dim fakturanr As String = reader(1).ToString
                Dim fakturasum As String
                Dim km As String = reader(2).ToString
                Dim fakturatype As String
                fakturatype = reader(3).ToString
                fakturasum = reader(4).ToString
                Dim layoutkode As String = reader(5).ToString
                Dim linjetype As String
                Dim opkoder As String
                Dim ordrenr As String = reader(6).ToString
                Dim selger As String
                Dim tekst As String = reader(7).ToString
                linjetype = reader(8).ToString
                Dim betaler As String = reader(9).ToString
                selger = reader(10).ToString
                Dim brukerkode As String = reader(11).ToString
                ' opkoder and the user and payer columns are trimmed, while the invoice columns
                ' keep whatever padding the procedure returns.
                opkoder = reader(12).ToString.Trim
                ' In this procedure's layout column 13 is skipped, and bruker, brukerNavn and
                ' betalerNavn come from columns 14, 15 and 16. In HentFakturaHistorikk they come
                ' from 13, 15 and 14.
                Dim bruker As String = reader(14).ToString.Trim
                Dim brukerNavn As String = reader(15).ToString.Trim
                Dim betalerNavn As String = reader(16).ToString.Trim
                ' Trim lets a padded type such as "P " count as a header. The comparison is
                ' case-sensitive, so "p" is treated as a detail row.
                If linjetype.Trim = "P" Then
                    Dim item As New FakturaHistorikk
                    With item
                        .fakturadato = fakturadato
                        .fakturanr = fakturanr
                        .fakturasum = fakturasum
                        .fakturatype = fakturatype
                        .km = km
                        .layoutkode = layoutkode
                        .ordrenr = ordrenr
                        .betaler = betaler
                        .selger = selger
                        .brukerkode = brukerkode
                        .opkoder = opkoder
                        .items = New List(Of FakturaHistorikkItem)
                        .betalerNavn = betalerNavn
                        .brukerNavn = brukerNavn
                        .bruker = bruker
                    End With
                    result.Add(item)
                    ' Pointing currentItemIndex at the header just added is what makes the
                    ' following detail rows land under it.
                    currentItemIndex = result.Count - 1
                Else
                    Dim itm As New FakturaHistorikkItem
                    itm.tekst = tekst
                    itm.linjetype = linjetype
                    ' Once a header exists, result(currentItemIndex) is always the newest one, so
                    ' detail rows attach in the order they arrive.
                    result(currentItemIndex).items.Add(itm)
                End If
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Folds flat rows into invoices the same way as HentFakturaHistorikkKundenr, but reads them
    ''' from dtp033r keyed by regnr. It sends code "5", or "1" when brukGammel is set, the same
    ''' codes SalesHistory sends when utvidetListe is True. The first row must again be a "P" row.
    ''' </summary>
    Public Shared Function HentFakturaHistorikk(ByVal regnr As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal brukGammel As Boolean = False) As List(Of FakturaHistorikk)
        Dim result As List(Of FakturaHistorikk) = New List(Of FakturaHistorikk)
        Dim currentItemIndex As Integer
        Using _cmd As New iDB2Command()
            _cmd.Connection = server.Connection
            _cmd.CommandText = "call ixneRa.dtp033r(?,?)"
            Dim par As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = regnr
            Dim par2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            ' Unlike SalesHistory, this method never sends "2"; the only choice is between "1" and
            ' "5".
            If brukGammel Then
                par2.Value = "1"
            Else
                par2.Value = "5"
            End If
            _cmd.Parameters.Add(par)
            _cmd.Parameters.Add(par2)
            ' Column positions below follow this procedure's layout and differ from those in
            ' HentFakturaHistorikkKundenr for the user and payer names.
            Dim reader As iDB2DataReader = _cmd.ExecuteReader
            currentItemIndex = 0
            While reader.Read
                Dim fakturadato As String = reader(0).ToString
                Dim fakturanr As String = reader(1).ToString
                Dim fakturasum As String
                Dim km As String = reader(2).ToString
                Dim fakturatype As String
                fakturatype = reader(3).ToString
                fakturasum = reader(4).ToString
                Dim layoutkode As String = reader(5).ToString
                Dim linjetype As String
                Dim opkoder As String
                Dim ordrenr As String = reader(6).ToString
                Dim selger As String
                Dim tekst As String = reader(7).ToString
                linjetype = reader(8).ToString
                Dim betaler As String = reader(9).ToString
                selger = reader(10).ToString
                Dim brukerkode As String = reader(11).ToString
                opkoder = reader(12).ToString.Trim
                ' Here bruker comes from column 13, betalerNavn from 14 and brukerNavn from 15.
                Dim bruker As String = reader(13).ToString.Trim
                Dim betalerNavn As String = reader(14).ToString.Trim
                Dim brukerNavn As String = reader(15).ToString.Trim
                If linjetype.Trim = "P" Then
                    Dim item As New FakturaHistorikk
                    With item
                        .fakturadato = fakturadato
                        .fakturanr = fakturanr
                        .fakturasum = fakturasum
                        .fakturatype = fakturatype
                        .km = km
                        .layoutkode = layoutkode
                        .ordrenr = ordrenr
                        .betaler = betaler
                        .selger = selger
                        .brukerkode = brukerkode
                        .opkoder = opkoder
                        .items = New List(Of FakturaHistorikkItem)
                        .betalerNavn = betalerNavn
                        .brukerNavn = brukerNavn
                        .bruker = bruker
                    End With
                    result.Add(item)
                    currentItemIndex = result.Count - 1
                Else
                    Dim itm As New FakturaHistorikkItem
                    itm.tekst = tekst
                    itm.linjetype = linjetype
                    result(currentItemIndex).items.Add(itm)
                End If
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Reads one invoice by number through dtp033r with code "3" and folds its rows into headers
    ''' and items like the other history readers. Only columns 0 to 11 are read, so opkoder and the
    ''' user and payer members stay unset. The result is still a list, with one entry per "P" row
    ''' returned, and a detail row before the first header throws as in the other readers.
    ''' </summary>
    Public Shared Function HentFaktura(ByVal fakturanr As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal brukGammel As Boolean = False) As List(Of FakturaHistorikk)
        Dim result As List(Of FakturaHistorikk) = New List(Of FakturaHistorikk)
        Dim currentItemIndex As Integer
        Using _cmd As New iDB2Command()
            _cmd.Connection = server.Connection
            _cmd.CommandText = "call ixneRa.dtp033r(?,?)"
            Dim par As New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = fakturanr
            Dim par2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            ' The invoice number goes in the first slot, where the other dtp033r callers put
            ' regnr; the code "3" is the only difference in the call.
            par2.Value = "3"

            _cmd.Parameters.Add(par)
            _cmd.Parameters.Add(par2)
            Dim reader As iDB2DataReader = _cmd.ExecuteReader
            currentItemIndex = 0
            While reader.Read
                Dim fakturadato As String = reader(0).ToString
                ' The local is named fakturanr2 because Visual Basic does not allow a local
                ' variable to reuse the parameter's name. It holds the number as returned in
                ' column 1, padding included.
                Dim fakturanr2 As String = reader(1).ToString
                Dim fakturasum As String
                Dim km As String = reader(2).ToString
                Dim fakturatype As String
                fakturatype = reader(3).ToString
                fakturasum = reader(4).ToString
                Dim layoutkode As String = reader(5).ToString
                Dim linjetype As String
                Dim ordrenr As String = reader(6).ToString
                Dim selger As String
                Dim tekst As String = reader(7).ToString
                linjetype = reader(8).ToString
                Dim betaler As String = reader(9).ToString
                selger = reader(10).ToString
                Dim brukerkode As String = reader(11).ToString

                ' The same header rule as the other history readers: a trimmed "P" starts a new
                ' invoice, and anything else is added to the latest one.
                If linjetype.Trim = "P" Then
                    Dim item As New FakturaHistorikk
                    With item
                        .fakturadato = fakturadato
                        .fakturanr = fakturanr2
                        .fakturasum = fakturasum
                        .fakturatype = fakturatype
                        .km = km
                        .layoutkode = layoutkode
                        .ordrenr = ordrenr
                        .betaler = betaler
                        .selger = selger
                        .brukerkode = brukerkode

                        .items = New List(Of FakturaHistorikkItem)
                    End With
                    result.Add(item)
                    currentItemIndex = result.Count - 1
                Else
                    Dim itm As New FakturaHistorikkItem
                    itm.tekst = tekst
                    itm.linjetype = linjetype
                    result(currentItemIndex).items.Add(itm)
                End If
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Instance method that lists part lines through dtp0371r like GetServiceOrderPartLinesKrarb,
    ''' but by default keeps every row. It also reads OnlyOnInvoice from column 25 and Netpris from
    ''' column 26. With vk set, only three-character part numbers are filtered: numeric ones are
    ''' kept only between 400 and 499, while non-numeric ones are kept. Part numbers of any other
    ''' length are always kept.
    ''' </summary>
    Public Function GetServiceOrderPartLines(ByVal server As Iseries.Server, ByVal orderid As String, Optional vk As Boolean = False, Optional tilbud As String = "") As List(Of ServiceOrderPartLine)
        Dim resultList As New List(Of ServiceOrderPartLine)
        Using _commd As New iDB2Command()
            With _commd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp0371r(?,?)"
            End With

            Dim parOrderNr As iDB2Parameter
            parOrderNr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            parOrderNr.Direction = ParameterDirection.InputOutput
            parOrderNr.Value = orderid

            Dim partilbud As iDB2Parameter
            partilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            partilbud.Direction = ParameterDirection.InputOutput
            partilbud.Value = tilbud
            _commd.Parameters.Add(parOrderNr)
            _commd.Parameters.Add(partilbud)
            Dim _reader As iDB2DataReader

            _reader = _commd.ExecuteReader

            Dim add As Boolean

            While _reader.Read
                add = True
                ' Worked cases with vk True: "450" is kept, "123" is dropped, "ABC" is kept and
                ' "12345" is kept. With vk False, all four are kept. For three-digit numbers this
                ' is the reverse of the range test in GetServiceOrderPartLinesKrarb.
                If vk Then
                    If _reader.Item(3).ToString.Trim.Length = 3 Then
                        If IsNumeric(_reader.Item(3).ToString.Trim) Then
                            If CLng(_reader.Item(3).ToString.Trim) >= 400 AndAlso CLng(_reader.Item(3).ToString.Trim) <= 499 Then
                                add = True
                            Else
                                add = False
                            End If
                        Else
                            add = True
                        End If
                    End If
                End If
                If add Then
                    Dim resultItem As New ServiceOrderPartLine

                    With resultItem
                        .Ordernr = _reader.Item(0).ToString.Trim
                        .Sequence = _reader.Item(1).ToString.Trim
                        .Line = _reader.Item(2).ToString.Trim
                        .Partnr = _reader.Item(3).ToString.Trim
                        .Text = _reader.Item(4).ToString.Trim
                        .Amount = _reader.Item(5).ToString.Trim
                        .Price = _reader.Item(6).ToString.Trim
                        .Discount = _reader.Item(7).ToString.Trim
                        .SumLine = _reader.Item(8).ToString.Trim
                        .Tax = _reader.Item(9).ToString.Trim
                        .Delcode = _reader.Item(10).ToString.Trim
                        .Unit = _reader.Item(11).ToString.Trim
                        .Saleschannel = _reader.Item(12).ToString.Trim
                        .Store = _reader.Item(13).ToString.Trim
                        .Seller = _reader.Item(14).ToString.Trim
                        .Location = _reader.Item(15).ToString.Trim
                        .Amount_Delivered = _reader.Item(16).ToString.Trim
                        .Amount_Rest = _reader.Item(17).ToString.Trim
                        .Ordertype = _reader.Item(18).ToString.Trim
                        .PartsPri = _reader.Item(19).ToString.Trim
                        ' This reader uses two columns beyond the other reader's 0 to 24.
                        ' Nettopris and Netpris are separate members, filled from columns 23 and
                        ' 26.
                        .OnlyOnInvoice = _reader.Item(25).ToString.Trim
                        .RestCode = ""
                        .Programdata = ""
                        .Programinfo = ""
                        .LagerBeholdning = _reader.Item(20).ToString.Trim
                        .AlternativtNr = _reader.Item(21).ToString.Trim
                        .TilgjengeligBeholdning = _reader.Item(22).ToString.Trim
                        .Nettopris = _reader.Item(23).ToString.Trim
                        .Varegruppe = _reader.Item(24).ToString.Trim
                        .Netpris = _reader.Item(26).ToString.Trim
                    End With
                    resultList.Add(resultItem)
                End If

            End While
            _reader.Close()
            _reader = Nothing


        End Using
        Return resultList
    End Function
    ''' <summary>
    ''' Writes nettopris and varegruppe for one order line through dtp291R. The fifth argument,
    ''' named returkode, carries "31" when erTilbud is set and "21" otherwise. Its value after the
    ''' call is not read, and the Sub returns nothing, so only an exception from the provider
    ''' reaches the caller.
    ''' </summary>
    Public Shared Sub OppdaterNettoprisOgVaregruppe(ByVal ordrenr As String, ByVal datalinjenr As String, ByVal nettopris As String, ByVal varegruppe As String, ByVal server As Iseries.Server, Optional erTilbud As Boolean = False)

        Using _cmd As New iDB2Command()
            _cmd.Connection = server.Connection
            _cmd.CommandText = "call ixneRa.dtp291R(?,?,?,?,?)"

            Dim par As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = ordrenr

            Dim par2 As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            par2.Value = datalinjenr

            Dim par3 As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char)
            par3.Direction = ParameterDirection.InputOutput
            par3.Value = nettopris

            Dim par4 As New iDB2Parameter("varegruppe", iDB2DbType.iDB2Char)
            par4.Direction = ParameterDirection.InputOutput
            par4.Value = varegruppe

            Dim par5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            par5.Direction = ParameterDirection.InputOutput
            ' The write codes "21" and "31" pair with the read codes "01" and "11" used by
            ' HentNettoprisOgVaregruppe on the same procedure.
            If erTilbud Then
                par5.Value = "31"
            Else
                par5.Value = "21"
            End If

            With _cmd.Parameters
                .Add(par)
                .Add(par2)
                .Add(par3)
                .Add(par4)
                .Add(par5)
            End With

            ' The arguments are bound in Add order: ordrenr, datalinjenr, nettopris, varegruppe,
            ' then the code.
            _cmd.ExecuteNonQuery()

        End Using
    End Sub
    ''' <summary>
    ''' Reads nettopris and varegruppe for one order line through the same dtp291R call as
    ''' OppdaterNettoprisOgVaregruppe, with "11" when erTilbud is set and "01" otherwise in the
    ''' fifth argument. The incoming nettopris and varegruppe are sent as the third and fourth
    ''' arguments. They are then replaced by the trimmed values the procedure leaves in those slots.
    ''' </summary>
    Public Shared Sub HentNettoprisOgVaregruppe(ByVal ordrenr As String, ByVal datalinjenr As String, ByRef nettopris As String, ByRef varegruppe As String, ByVal server As Iseries.Server, Optional erTilbud As Boolean = False)

        Using _cmd As New iDB2Command()
            _cmd.Connection = server.Connection
            _cmd.CommandText = "call ixneRa.dtp291R(?,?,?,?,?)"

            Dim par As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = ordrenr

            Dim par2 As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            par2.Value = datalinjenr

            Dim par3 As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char)
            par3.Direction = ParameterDirection.InputOutput
            par3.Value = nettopris

            Dim par4 As New iDB2Parameter("varegruppe", iDB2DbType.iDB2Char)
            par4.Direction = ParameterDirection.InputOutput
            par4.Value = varegruppe

            Dim par5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            par5.Direction = ParameterDirection.InputOutput
            ' Only the code differs from the write call; the first four arguments are bound the
            ' same way.
            If erTilbud Then
                par5.Value = "11"
            Else
                par5.Value = "01"
            End If

            With _cmd.Parameters
                .Add(par)
                .Add(par2)
                .Add(par3)
                .Add(par4)
                .Add(par5)
            End With

            _cmd.ExecuteNonQuery()
            ' Both ByRef arguments are overwritten after the call, so the values the caller passed
            ' in are lost whatever the procedure returns.
            nettopris = par3.Value.ToString.Trim
            varegruppe = par4.Value.ToString.Trim

        End Using
    End Sub


    ''' <summary>
    ''' Instance method that lists the order lines dtp025R returns for journalid, passing offerPar
    ''' as the second argument. Each row becomes a ServiceOrderLine built from its first five
    ''' columns as untrimmed strings. The trimmed fifth column then sets PartLineStatus through the
    ''' LineStatus mapping.
    ''' </summary>
    Public Function GetServiceOrderLines(ByVal server As Iseries.Server, ByVal journalid As String, Optional offerPar As String = "") As List(Of ServiceOrderLine)
        Dim resultList As New List(Of ServiceOrderLine)
        Dim _sqlstring As String
        _sqlstring = "call ixneRa.dtp025R(?,?)"


        Using _commd As New iDB2Command()
            With _commd
                .Connection = server.Connection
                .CommandText = _sqlstring
            End With


            Dim parJournalId As iDB2Parameter
            ' journalid is passed in the argument named "ordrenummer", the first slot of the call.
            parJournalId = New iDB2Parameter("ordrenummer", iDB2DbType.iDB2Char)
            parJournalId.Direction = ParameterDirection.InputOutput
            parJournalId.Value = journalid
            Dim parOfferPar As iDB2Parameter
            parOfferPar = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            parOfferPar.Direction = ParameterDirection.InputOutput
            parOfferPar.Value = offerPar

            _commd.Parameters.Add(parJournalId)
            _commd.Parameters.Add(parOfferPar)
            Dim _reader As iDB2DataReader

            _reader = _commd.ExecuteReader

            While _reader.Read
                ' The constructor receives the raw column text, padding included; only the status
                ' lookup below trims.
                Dim result = New ServiceOrderLine(_reader.Item(0).ToString, _reader.Item(1).ToString, _reader.Item(2).ToString, _reader.Item(3).ToString, _reader.Item(4).ToString)


                ' Example: a fifth column of "21 " trims to "21" and gives A_DeliveryFault. A
                ' value such as "40" matches no case, so PartLineStatus keeps whatever the
                ' constructor set.
                Select Case _reader.Item(4).ToString.Trim
                    Case ""
                        result.PartLineStatus = LineStatus.NoStatus
                    Case "01"
                        result.PartLineStatus = LineStatus.DeliveryFault
                    Case "20"
                        result.PartLineStatus = LineStatus.A
                    Case "21"
                        result.PartLineStatus = LineStatus.A_DeliveryFault
                    Case "30"
                        result.PartLineStatus = LineStatus.B
                    Case "31"
                        result.PartLineStatus = LineStatus.B_DeliveryFault
                End Select
                ' Every row is added whether or not its status matched a case; this reader filters
                ' nothing.
                resultList.Add(result)
            End While
            _reader.Close()
            _reader = Nothing
        End Using

        Return resultList

    End Function


End Class

End Namespace
