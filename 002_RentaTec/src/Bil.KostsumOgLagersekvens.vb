' Computes cost totals for a vehicle's stock sequence, and reads, counts and updates
' stock-sequence records on the IBM i server. Both cost functions take the same path. They call
' the dtp048r procedure for a registration number and sum the cost column of rows whose sequence
' matches and whose code is selected. They then add the sums of open workshop orders for the same
' vehicle. Which rows and orders count depends on whether FirmaOpplysninger returns any internal
' customer numbers, and on the optional list of code settings. The other functions use the BLAG
' table directly with SQL, or the dbp204R procedure for updates, all over the caller's server
' connection.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Biladministrasjon.Admin

Partial Public Class Biladministrasjon

    Partial Public Class Bil

#Region "Lagersekvens"

        ''' <summary>
        ''' Shared variant that takes the registration number as an argument and compares stock
        ''' sequences as trimmed text. It returns the total as a string. When lagersekvens is empty
        ''' or whitespace, no procedure row adds anything, so the result is only the open-order sum.
        ''' </summary>
        Public Shared Function HentKostSumRegnr(regnr As String, lagersekvens As String, server As Iseries.Server, Optional ByVal kodelist As List(Of PaaKostSetting) = Nothing) As String

            ' funksjonsvalg records whether a code list was passed. Without one, velgtKode stays
            ' False and only the fixed codes VI and VE can contribute.
            Dim funksjonsvalg As Boolean = False
            If kodelist IsNot Nothing Then
                funksjonsvalg = True
            End If

            Dim kostsum As String = ""

            Dim cmd As IBM.Data.DB2.iSeries.iDB2Command
            cmd = New IBM.Data.DB2.iSeries.iDB2Command
            ' The procedure takes two positional InputOutput parameters and returns a result set,
            ' which is why the call uses ExecuteReader rather than ExecuteNonQuery.
            cmd.CommandText = "call ixneRa.dtp048r(?,?)"
            cmd.Connection = server.Connection
            ' Fetched once before the loop. Whether it is empty decides the selection rule for
            ' both the procedure rows and the open orders below. Its entries are matched against
            ' trimmed customer numbers.
            Dim interneKundenr As List(Of String) = FirmaOpplysninger.HentInterneKundenummer(server)
            Dim paramKjoretoyID As IBM.Data.DB2.iSeries.iDB2Parameter
            ' Declared as a Char parameter of length 12, and the return code as length 2.
            paramKjoretoyID = New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char, 12)
            paramKjoretoyID.Direction = ParameterDirection.InputOutput
            paramKjoretoyID.Value = regnr
            Dim paramReturkode As IBM.Data.DB2.iSeries.iDB2Parameter
            paramReturkode = New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char, 2)
            paramReturkode.Direction = ParameterDirection.InputOutput
            ' The return code is seeded with "01" before the call. Its value after the call is not
            ' read in this function.
            paramReturkode.Value = "01"

            cmd.Parameters.Add(paramKjoretoyID)
            cmd.Parameters.Add(paramReturkode)

            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

            ' Decimal accumulator, so adding many prices does not pick up binary floating-point
            ' rounding.
            Dim sum As Decimal = 0
            While reader.Read
                ' Columns are read by position. 0 is the code, 3 the cost price and 7 the row's
                ' stock sequence. Column 9, read only when internal customer numbers exist, is the
                ' customer number checked against that list.
                Dim kode_txt As String = reader(0).ToString.Trim
                Dim kostpris As String = reader(3).ToString.Trim
                ' Dots are removed before CDec parses the text with the current culture, so
                ' "1.250" becomes "1250". A blank price is turned into "0" so CDec always gets a
                ' number.
                kostpris = kostpris.Replace(".", "")
                If kostpris = "" Then kostpris = "0"
                Dim lagerSekvens_txt As String = reader(7).ToString.Trim

                ' A row without a stock sequence never contributes, whatever its code.
                If lagerSekvens_txt <> "" Then

                    ' lagersekvens is trimmed only for this check. The comparisons below use it
                    ' untrimmed against the trimmed row value, so a requested "5 " does not match
                    ' a row's "5". A Nothing argument raises here as soon as a row with a sequence
                    ' is read.
                    If lagersekvens.Trim <> "" Then
                        Dim velgtKode As Boolean = False
                        Dim legTilBelop As Boolean = False
                        If funksjonsvalg = True Then
                            ' Only the first setting whose trimmed Kode equals the row code is
                            ' used; Exit For skips later duplicates. A Belopbehandling of "-"
                            ' marks the amount for sign reversal.
                            For Each kodeinnstilling In kodelist
                                If kodeinnstilling.Kode.Trim = kode_txt.Trim Then
                                    velgtKode = True
                                    If kodeinnstilling.Belopbehandling = "-" Then
                                        legTilBelop = True
                                    End If
                                    Exit For
                                End If
                            Next
                        End If

                        ' With no internal customer numbers, a row counts when its sequence
                        ' matches and its code is VI or selected by the code list. Column 9 is not
                        ' read on this path.
                        If interneKundenr.Count = 0 Then
                            If (kode_txt = "VI" Or velgtKode = True) And lagerSekvens_txt = lagersekvens Then
                                ' Sign reversal: with Belopbehandling "-", a price of "250" is
                                ' added as -250 and lowers the total.
                                If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                sum += CDec(kostpris)
                            End If
                        Else
                            ' Select Case True runs the first case whose condition is True, and
                            ' all three add the amount the same way. A row therefore counts when
                            ' its sequence matches and any of these holds: its code is selected,
                            ' it is a VE or VI row whose column-9 customer is internal, or its
                            ' code is VI. A VE row for a non-internal customer with no code
                            ' setting is skipped.
                            Select Case True
                                Case velgtKode = True AndAlso lagerSekvens_txt = lagersekvens
                                    If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                    sum += CDec(kostpris)
                                ' CStr on a DBNull column value raises InvalidCastException. This
                                ' case is evaluated only when the first case was False.
                                Case (interneKundenr.Contains(CStr(reader(9)).Trim) AndAlso (kode_txt = "VE" Or kode_txt = "VI") AndAlso lagerSekvens_txt = lagersekvens)
                                    If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                    sum += CDec(kostpris)
                                Case kode_txt = "VI" AndAlso lagerSekvens_txt = lagersekvens
                                    If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                    sum += CDec(kostpris)
                                Case Else

                            End Select
                        End If
                    End If
                Else

                End If
            End While

            ' The reader is closed before OpenOrdersFullList is called with the same server.
            reader.Close()
            reader = Nothing

            'Til slutt: Hente utestående ordre tilhørende lagersekvensen
            Dim WSO As New WorkShop.WorkshopOrder

            ' Open workshop orders are looked up by registration number with an empty string as
            ' the second argument. lagersekvens plays no part in which orders are added.
            Dim OrderList As List(Of WorkShop.WorkshopOrder.OrderSearchItem) = WSO.OpenOrdersFullList(server, "", regnr)

            ' With no internal customer numbers, only orders of Fakturatype "I" are added.
            ' Otherwise every order whose trimmed payer number is internal is added, whatever its
            ' Fakturatype. ordresum is parsed with CDec, so a blank or non-numeric sum raises.
            For Each item In OrderList
                If interneKundenr.Count = 0 Then
                    If item.Fakturatype = "I" Then
                        sum += CDec(item.ordresum)
                    End If
                Else
                    If interneKundenr.Contains(item.BetalerKundernr.Trim) Then
                        sum += CDec(item.ordresum)
                    End If
                End If

            Next

            ' CStr formats the Decimal with the current culture, so 1250.5 comes back as "1250,5"
            ' under a comma-decimal culture. A caller parsing the result needs the same culture.
            kostsum = CStr(sum)
            Return kostsum
        End Function

        ''' <summary>
        ''' Instance variant of HentKostSumRegnr for this car's Opplysninger.Regnr. The command is
        ''' disposed by Using, and stock sequences are compared as integers, so "01" matches "1".
        ''' </summary>
        Public Function HentKostSum(lagersekvens As String, server As Iseries.Server, Optional ByVal kodelist As List(Of PaaKostSetting) = Nothing) As String

            Dim funksjonsvalg As Boolean = False
            If kodelist IsNot Nothing Then
                funksjonsvalg = True
            End If

            Dim kostsum As String = ""

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.CommandText = "call ixneRa.dtp048r(?,?)"
                cmd.Connection = server.Connection

                ' Read once and used both for the row test inside the loop and for the order
                ' filter after it.
                Dim interneKundenr As List(Of String) = FirmaOpplysninger.HentInterneKundenummer(server)

                Dim paramKjoretoyID As IBM.Data.DB2.iSeries.iDB2Parameter
                ' No length is declared for these Char parameters, unlike the 12 and 2 in
                ' HentKostSumRegnr.
                paramKjoretoyID = New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramKjoretoyID.Direction = ParameterDirection.InputOutput
                paramKjoretoyID.Value = Me.Opplysninger.Regnr
                Dim paramReturkode As IBM.Data.DB2.iSeries.iDB2Parameter
                paramReturkode = New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramReturkode.Direction = ParameterDirection.InputOutput
                paramReturkode.Value = "01"

                cmd.Parameters.Add(paramKjoretoyID)
                cmd.Parameters.Add(paramReturkode)

                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

                Dim sum As Decimal = 0
                While reader.Read
                    Dim kode_txt As String = reader(0).ToString.Trim
                    Dim kostpris As String = reader(3).ToString.Trim
                    kostpris = kostpris.Replace(".", "")
                    If kostpris = "" Then kostpris = "0"
                    Dim lagerSekvens_txt As String = reader(7).ToString.Trim

                    ' Same guards as the shared variant: a row without a sequence, or an empty
                    ' requested sequence, adds nothing from the procedure.
                    If lagerSekvens_txt <> "" Then

                        If lagersekvens.Trim <> "" Then
                            Dim velgtKode As Boolean = False
                            Dim legTilBelop As Boolean = False

                            If funksjonsvalg = True Then

                                ' The first matching setting decides both selection and sign,
                                ' exactly as in the shared variant.
                                For Each kodeinnstilling In kodelist
                                    If kodeinnstilling.Kode.Trim = kode_txt.Trim Then
                                        velgtKode = True
                                        If kodeinnstilling.Belopbehandling = "-" Then
                                            legTilBelop = True
                                        End If
                                        Exit For
                                    End If
                                Next

                            End If

                            If interneKundenr.Count = 0 Then
                                ' And does not short-circuit, so both CInt conversions run for
                                ' every row that reaches this test. A non-numeric sequence on
                                ' either side raises InvalidCastException, even for codes that
                                ' would not count.
                                If (kode_txt = "VI" Or velgtKode = True) And CInt(lagerSekvens_txt) = CInt(lagersekvens) Then
                                    If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                    sum += CDec(kostpris)
                                End If
                            Else

                                ' ok follows the same order of precedence as the Select Case in
                                ' HentKostSumRegnr. A selected code wins; next, an internal
                                ' customer allows VE or VI; otherwise only VI counts.
                                Dim ok As Boolean = False

                                If CInt(lagerSekvens_txt) = CInt(lagersekvens) Then

                                    If velgtKode = True Then
                                        ok = True
                                    Else
                                        ' Column 9 is converted with ToString, so a DBNull
                                        ' customer number becomes an empty string and is looked up
                                        ' in the list rather than raising.
                                        If interneKundenr.Contains(reader(9).ToString.Trim) Then

                                            If kode_txt = "VE" Or kode_txt = "VI" Then
                                                ok = True
                                            End If
                                        Else
                                            If kode_txt = "VI" Then
                                                ok = True
                                            End If
                                        End If
                                    End If
                                End If

                                If ok = True Then
                                    If legTilBelop = True Then kostpris = CStr(CDec(kostpris) * -1)
                                    sum += CDec(kostpris)
                                End If
                            End If

                        End If
                    End If
                End While

                reader.Close()
                reader = Nothing

                'Til slutt: Hente utestående ordre tilhørende lagersekvensen
                Dim WSO As New WorkShop.WorkshopOrder
                ' Orders follow the same rule as in the shared variant: Fakturatype "I" when there
                ' are no internal customers, otherwise an internal payer.
                Dim OrderList As List(Of WorkShop.WorkshopOrder.OrderSearchItem) = WSO.OpenOrdersFullList(server, "", Me.Opplysninger.Regnr)
                For Each item In OrderList
                    If interneKundenr.Count = 0 Then
                        If item.Fakturatype = "I" Then
                            sum += CDec(item.ordresum)
                        End If
                    Else
                        If interneKundenr.Contains(item.BetalerKundernr.Trim) Then
                            sum += CDec(item.ordresum)
                        End If
                    End If
                Next

                ' Assigned inside the Using block. The command is disposed when the block ends,
                ' before the value is returned.
                kostsum = CStr(sum)
            End Using

            Return kostsum
        End Function

        ''' <summary>
        ''' Sends every field of ls to the dbp204R procedure in one call. It returns a
        ''' LagerSekvensFeilstatuser built from the procedure's returned status string and return
        ''' code.
        ''' </summary>
        Public Function OppdaterLagersekvens(ls As LagerSekvens, server As Iseries.Server) As LagerSekvensFeilstatuser
            Dim feilhaandtering As New LagerSekvensFeilstatuser

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                ' Parameters bind by position, so the 37 Add calls below must follow the
                ' procedure's parameter order. Adding or moving a field means changing both the
                ' placeholder list and the Add sequence.
                cmd.CommandText = "call ixneRa.dbp204R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim paramRegnr As IBM.Data.DB2.iSeries.iDB2Parameter
                paramRegnr = New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramRegnr.Direction = ParameterDirection.InputOutput
                ' Text fields are trimmed before sending, so any of them being Nothing raises
                ' NullReferenceException before the procedure is called.
                paramRegnr.Value = ls.Regnr.Trim
                Dim paramLagersekvens As IBM.Data.DB2.iSeries.iDB2Parameter
                paramLagersekvens = New IBM.Data.DB2.iSeries.iDB2Parameter("lagersekvens", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramLagersekvens.Direction = ParameterDirection.InputOutput
                paramLagersekvens.Value = ls.Sekvens.Trim
                Dim paramLagersted As IBM.Data.DB2.iSeries.iDB2Parameter
                paramLagersted = New IBM.Data.DB2.iSeries.iDB2Parameter("lagersted", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramLagersted.Direction = ParameterDirection.InputOutput
                paramLagersted.Value = ls.Lagersted.Trim
                Dim param_ansvarligSelger As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ansvarligSelger = New IBM.Data.DB2.iSeries.iDB2Parameter("ansvarlig_selgernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ansvarligSelger.Direction = ParameterDirection.InputOutput
                param_ansvarligSelger.Value = ls.Ansvarlig_selger.Trim
                Dim paramBestnrImportor As IBM.Data.DB2.iSeries.iDB2Parameter
                paramBestnrImportor = New IBM.Data.DB2.iSeries.iDB2Parameter("bestillingsnrimportor", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramBestnrImportor.Direction = ParameterDirection.InputOutput
                paramBestnrImportor.Value = ls.BestNrImportor.Trim
                Dim paramBestilltDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramBestilltDato = New IBM.Data.DB2.iSeries.iDB2Parameter("bestiltdato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramBestilltDato.Direction = ParameterDirection.InputOutput
                paramBestilltDato.Value = ls.BestiltDato.Trim
                Dim paramForventetProduksjonsuke As IBM.Data.DB2.iSeries.iDB2Parameter
                paramForventetProduksjonsuke = New IBM.Data.DB2.iSeries.iDB2Parameter("forventet_produke", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramForventetProduksjonsuke.Direction = ParameterDirection.InputOutput
                ' Sent as ls holds it. HentLagerSekvensData reorders the six-character stored
                ' value when reading, so a value taken from there goes back in that reordered form
                ' unless the caller changes it.
                paramForventetProduksjonsuke.Value = ls.ForventetProduksjonsuke.Trim
                Dim paramForventetLevertDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramForventetLevertDato = New IBM.Data.DB2.iSeries.iDB2Parameter("forventet_leveringsdato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramForventetLevertDato.Direction = ParameterDirection.InputOutput
                paramForventetLevertDato.Value = ls.ForventetLevertDato.Trim
                Dim paramFakturaNrImportor As IBM.Data.DB2.iSeries.iDB2Parameter
                paramFakturaNrImportor = New IBM.Data.DB2.iSeries.iDB2Parameter("fakturanr_importor", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramFakturaNrImportor.Direction = ParameterDirection.InputOutput
                paramFakturaNrImportor.Value = ls.FakturanrImportor.Trim
                Dim paramInngaendeFakturaDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramInngaendeFakturaDato = New IBM.Data.DB2.iSeries.iDB2Parameter("fakturadato_importor", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramInngaendeFakturaDato.Direction = ParameterDirection.InputOutput
                ' InngaendeFakturaDato goes through ToString before Trim, unlike the neighbouring
                ' fields.
                paramInngaendeFakturaDato.Value = ls.InngaendeFakturaDato.ToString.Trim
                Dim paramAnkommetLagerDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramAnkommetLagerDato = New IBM.Data.DB2.iSeries.iDB2Parameter("ankommet_lager_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramAnkommetLagerDato.Direction = ParameterDirection.InputOutput
                paramAnkommetLagerDato.Value = ls.AnkommetLagerDato.Trim
                Dim paramFortolletDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramFortolletDato = New IBM.Data.DB2.iSeries.iDB2Parameter("fortollet_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramFortolletDato.Direction = ParameterDirection.InputOutput
                paramFortolletDato.Value = ls.FortolletDato.Trim
                Dim paramTollNotaNr As IBM.Data.DB2.iSeries.iDB2Parameter
                paramTollNotaNr = New IBM.Data.DB2.iSeries.iDB2Parameter("tollnotanr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramTollNotaNr.Direction = ParameterDirection.InputOutput
                paramTollNotaNr.Value = ls.Tollnotatnr.Trim
                Dim paramReservertTilDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramReservertTilDato = New IBM.Data.DB2.iSeries.iDB2Parameter("reservert_til_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramReservertTilDato.Direction = ParameterDirection.InputOutput
                paramReservertTilDato.Value = ls.ReservertTilDato.Trim
                Dim paramReservertAv As IBM.Data.DB2.iSeries.iDB2Parameter
                paramReservertAv = New IBM.Data.DB2.iSeries.iDB2Parameter("reservert_av_selgernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramReservertAv.Direction = ParameterDirection.InputOutput
                paramReservertAv.Value = ls.ReservertAv.Trim
                Dim paramStatus As IBM.Data.DB2.iSeries.iDB2Parameter
                paramStatus = New IBM.Data.DB2.iSeries.iDB2Parameter("status", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramStatus.Direction = ParameterDirection.InputOutput
                paramStatus.Value = ls.Status.Trim
                Dim paramKlargjoringskode As IBM.Data.DB2.iSeries.iDB2Parameter
                paramKlargjoringskode = New IBM.Data.DB2.iSeries.iDB2Parameter("klargjoringskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramKlargjoringskode.Direction = ParameterDirection.InputOutput
                paramKlargjoringskode.Value = ls.Klargjoringskode.Trim
                Dim paramLokalisering As IBM.Data.DB2.iSeries.iDB2Parameter
                paramLokalisering = New IBM.Data.DB2.iSeries.iDB2Parameter("lokalisering", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramLokalisering.Direction = ParameterDirection.InputOutput
                paramLokalisering.Value = ls.Lokalisering.Trim
                Dim paramForventetSalgspris As IBM.Data.DB2.iSeries.iDB2Parameter
                paramForventetSalgspris = New IBM.Data.DB2.iSeries.iDB2Parameter("forventet_pris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramForventetSalgspris.Direction = ParameterDirection.InputOutput
                paramForventetSalgspris.Value = ls.ForventetSalgspris.Trim
                Dim paramSalgsmeldingSendDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramSalgsmeldingSendDato = New IBM.Data.DB2.iSeries.iDB2Parameter("salgsmelding_sendt_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramSalgsmeldingSendDato.Direction = ParameterDirection.InputOutput
                paramSalgsmeldingSendDato.Value = ls.SalgsmeldingSendDato.Trim
                Dim paramAvgittTildato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramAvgittTildato = New IBM.Data.DB2.iSeries.iDB2Parameter("avgitt_til_forhandler_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramAvgittTildato.Direction = ParameterDirection.InputOutput
                paramAvgittTildato.Value = ls.AvgittDato.Trim
                Dim paramAvgittTilForhandlerNr As IBM.Data.DB2.iSeries.iDB2Parameter
                paramAvgittTilForhandlerNr = New IBM.Data.DB2.iSeries.iDB2Parameter("avgitt_til_forhandlernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramAvgittTilForhandlerNr.Direction = ParameterDirection.InputOutput
                paramAvgittTilForhandlerNr.Value = ls.AvgittTilForhandlernr.Trim
                Dim paramAvbestiltDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramAvbestiltDato = New IBM.Data.DB2.iSeries.iDB2Parameter("avbestilt_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramAvbestiltDato.Direction = ParameterDirection.InputOutput
                paramAvbestiltDato.Value = ls.AvbestiltDato.Trim
                Dim paramProdusertDato As IBM.Data.DB2.iSeries.iDB2Parameter
                paramProdusertDato = New IBM.Data.DB2.iSeries.iDB2Parameter("produsert_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramProdusertDato.Direction = ParameterDirection.InputOutput
                paramProdusertDato.Value = ls.ProdusertDato.Trim
                Dim paramInnpris As IBM.Data.DB2.iSeries.iDB2Parameter
                paramInnpris = New IBM.Data.DB2.iSeries.iDB2Parameter("innpris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramInnpris.Direction = ParameterDirection.InputOutput
                ' The fields from Innpris through Ekstra8 are passed untrimmed, exactly as the
                ' caller holds them.
                paramInnpris.Value = ls.Innpris
                Dim paramBonusFraImportor As IBM.Data.DB2.iSeries.iDB2Parameter
                paramBonusFraImportor = New IBM.Data.DB2.iSeries.iDB2Parameter("bonusfraimp", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramBonusFraImportor.Direction = ParameterDirection.InputOutput
                paramBonusFraImportor.Value = ls.BonusFraImportor
                Dim paramEngangsavgift As IBM.Data.DB2.iSeries.iDB2Parameter
                paramEngangsavgift = New IBM.Data.DB2.iSeries.iDB2Parameter("engangsavgift", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramEngangsavgift.Direction = ParameterDirection.InputOutput
                paramEngangsavgift.Value = ls.Engangsavgift
                Dim param_ekstra1 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra1 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra1.Direction = ParameterDirection.InputOutput
                param_ekstra1.Value = ls.Ekstra1
                Dim param_ekstra2 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra2 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra2.Direction = ParameterDirection.InputOutput
                param_ekstra2.Value = ls.Ekstra2
                Dim param_ekstra3 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra3 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra3", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra3.Direction = ParameterDirection.InputOutput
                param_ekstra3.Value = ls.Ekstra3
                Dim param_ekstra4 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra4 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra4", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra4.Direction = ParameterDirection.InputOutput
                param_ekstra4.Value = ls.Ekstra4
                Dim param_ekstra5 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra5 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra5", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra5.Direction = ParameterDirection.InputOutput
                param_ekstra5.Value = ls.Ekstra5
                Dim param_ekstra6 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra6 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra6", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra6.Direction = ParameterDirection.InputOutput
                param_ekstra6.Value = ls.Ekstra6
                Dim param_ekstra7 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra7 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra7", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra7.Direction = ParameterDirection.InputOutput
                param_ekstra7.Value = ls.Ekstra7
                Dim param_ekstra8 As IBM.Data.DB2.iSeries.iDB2Parameter
                param_ekstra8 = New IBM.Data.DB2.iSeries.iDB2Parameter("ekstra8", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                param_ekstra8.Direction = ParameterDirection.InputOutput
                param_ekstra8.Value = ls.Ekstra8
                Dim paramReturkode As IBM.Data.DB2.iSeries.iDB2Parameter
                paramReturkode = New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramReturkode.Direction = ParameterDirection.InputOutput
                ' returkode is seeded with "21" and read back after the call. Only "00" counts as
                ' success.
                paramReturkode.Value = "21"
                Dim paramFeilstatuser As IBM.Data.DB2.iSeries.iDB2Parameter
                paramFeilstatuser = New IBM.Data.DB2.iSeries.iDB2Parameter("feilstatuser", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramFeilstatuser.Direction = ParameterDirection.InputOutput
                ' feilstatuser goes in empty and is read back after the call for LesFeilkoder.
                paramFeilstatuser.Value = ""

                With cmd.Parameters
                    .Add(paramRegnr)
                    .Add(paramLagersekvens)
                    .Add(paramLagersted)
                    .Add(param_ansvarligSelger)
                    .Add(paramBestnrImportor)
                    .Add(paramBestilltDato)
                    .Add(paramForventetProduksjonsuke)
                    .Add(paramForventetLevertDato)
                    .Add(paramFakturaNrImportor)
                    .Add(paramInngaendeFakturaDato)
                    .Add(paramAnkommetLagerDato)
                    .Add(paramFortolletDato)
                    .Add(paramTollNotaNr)
                    .Add(paramReservertTilDato)
                    .Add(paramReservertAv)
                    .Add(paramStatus)
                    .Add(paramKlargjoringskode)
                    .Add(paramLokalisering)
                    .Add(paramForventetSalgspris)
                    .Add(paramSalgsmeldingSendDato)
                    .Add(paramAvgittTildato)
                    .Add(paramAvgittTilForhandlerNr)
                    .Add(paramAvbestiltDato)
                    .Add(paramProdusertDato)
                    .Add(paramInnpris)
                    .Add(paramBonusFraImportor)
                    .Add(paramEngangsavgift)
                    .Add(param_ekstra1)
                    .Add(param_ekstra2)
                    .Add(param_ekstra3)
                    .Add(param_ekstra4)
                    .Add(param_ekstra5)
                    .Add(param_ekstra6)
                    .Add(param_ekstra7)
                    .Add(param_ekstra8)
                    .Add(paramReturkode)
                    .Add(paramFeilstatuser)
                End With

                ' Non-query call: results arrive only through the InputOutput parameters, which
                ' are read after it returns.
                cmd.ExecuteNonQuery()

                ' Replaces the object created at the top with the one LesFeilkoder builds from the
                ' returned status string.
                feilhaandtering = LesFeilkoder(paramFeilstatuser.Value.ToString)

                ' Any return code other than "00" sets FeilFinnes, even if LesFeilkoder found no
                ' error in the status string. A "00" code leaves whatever LesFeilkoder set.
                If paramReturkode.Value.ToString.Trim <> "00" Then feilhaandtering.FeilFinnes = True
            End Using

            Return feilhaandtering

        End Function

        ''' <summary>
        ''' Counts BLAG rows for a registration number. A Nothing regnr is sent as an empty string.
        ''' </summary>
        Public Shared Function TellLagersekvenser(regnr As String, server As Iseries.Server) As Integer
            ' The table name is built by string concatenation with a trailing Chr(34) double
            ' quote, so its quoting depends on how SystemSettings.LibPath is written. Only the
            ' values in the WHERE clause are parameterized.
            Dim lagersekvensLib As String = SystemSettings.LibPath & ".BLAG" & Chr(34)
            Dim antlagersekvenser As Integer = 0

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' count(LREGFB) counts the non-null LREGFB values among matching rows. The single
                ' result row is read by its alias n.
                cmd.CommandText = "select count(LREGFB) as n from " & lagersekvensLib & " where LREGFB=?"
                Dim paramRegnr As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramRegnr.Value = If(regnr, "")
                cmd.Parameters.Add(paramRegnr)

                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

                ' The count stays 0 if no row comes back.
                If reader.Read Then
                    antlagersekvenser = CInt(reader("n"))
                End If
                reader.Close()
                reader = Nothing
            End Using
            Return antlagersekvenser
        End Function

        ''' <summary>
        ''' Reads the row for a registration number and sequence into a new LagerSekvens. If nothing
        ''' matches, the object is returned with its default property values rather than Nothing.
        ''' </summary>
        Public Shared Function HentLagerSekvensData(regnr As String, sekvens As String, server As Iseries.Server) As LagerSekvens
            Dim lagersekvensLib As String = SystemSettings.LibPath & ".BLAG" & Chr(34)
            Dim sekvensData As New LagerSekvens

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' select * returns every column, and the fields are then picked by name below.
                cmd.CommandText = "select * from " & lagersekvensLib & " where LREGFB=? and LSEQFB=?"
                Dim paramRegnr As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramRegnr.Value = If(regnr, "")
                cmd.Parameters.Add(paramRegnr)
                Dim paramSekvens As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvens", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                paramSekvens.Value = If(sekvens, "")
                cmd.Parameters.Add(paramSekvens)

                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

                ' Each pass overwrites the same object, so if several rows match, the last one
                ' read wins.
                While reader.Read

                    With sekvensData
                        .Regnr = reader("LREGFB").ToString.Trim
                        .Sekvens = reader("LSEQFB").ToString.Trim
                        .Lagersted = reader("LLSTFB").ToString.Trim
                        .Ansvarlig_selger = reader("LASLFB").ToString.Trim
                        .BestNrImportor = reader("LBFIFB").ToString.Trim
                        .BestiltDato = reader("LBDIFB").ToString.Trim
                        ' A six-character stored value is split and reordered, with the last two
                        ' characters placed before the first four, so "202415" becomes "152024".
                        ' Any other length, including empty, gives "".
                        If reader("lfpufb").ToString.Trim.Length = 6 Then
                            .ForventetProduksjonsuke = reader("lfpufb").ToString.Trim.Substring(4, 2) & reader("lfpufb").ToString.Trim.Substring(0, 4)
                        Else
                            .ForventetProduksjonsuke = ""
                        End If
                        .ForventetLevertDato = reader("LFLIFB").ToString.Trim
                        .FakturanrImportor = reader("LFNIFB").ToString.Trim
                        .InngaendeFakturaDato = reader("LFIDFB").ToString.Trim
                        .AnkommetLagerDato = reader("LIDTFB").ToString.Trim
                        .FortolletDato = reader("LTDTFB").ToString.Trim
                        .Tollnotatnr = reader("LTNTFB").ToString.Trim
                        .ReservertTilDato = reader("LRTDFB").ToString.Trim
                        .ReservertAv = reader("LRASFB").ToString.Trim
                        .Status = reader("LSKIFB").ToString.Trim
                        .Klargjoringskode = reader("LKKDFB").ToString.Trim
                        .Lokalisering = reader("LLOKFB").ToString.Trim
                        .ForventetSalgspris = reader("LFPRFB").ToString.Trim
                        .SalgsmeldingSendDato = reader("LSMDFB").ToString.Trim
                        .AvgittDato = reader("LADTFB").ToString.Trim
                        .AvgittTilForhandlernr = reader("LAFNFB").ToString.Trim
                        .AvbestiltDato = reader("LABDFB").ToString.Trim
                        .ProdusertDato = reader("LPDTFB").ToString.Trim
                        ' Amounts are kept as trimmed text, the same form OppdaterLagersekvens
                        ' later sends back untrimmed.
                        .Innpris = reader("LINPFB").ToString.Trim
                        .BonusFraImportor = reader("LINBFB").ToString.Trim
                        .Engangsavgift = reader("LB01FB").ToString.Trim
                        .Ekstra1 = reader("LB02FB").ToString.Trim
                        .Ekstra2 = reader("LB03FB").ToString.Trim
                        .Ekstra3 = reader("LB04FB").ToString.Trim
                        .Ekstra4 = reader("LB05FB").ToString.Trim
                        .Ekstra5 = reader("LB06FB").ToString.Trim
                        .Ekstra6 = reader("LB07FB").ToString.Trim
                        .Ekstra7 = reader("LB08FB").ToString.Trim
                        .Ekstra8 = reader("LB09FB").ToString.Trim

                    End With
                End While
                ' Closed explicitly, because only the command is inside the Using block.
                reader.Close()
                reader = Nothing
            End Using
            Return sekvensData
        End Function

#End Region

    End Class

End Class
