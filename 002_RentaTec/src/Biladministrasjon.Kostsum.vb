' Builds two kinds of report for one vehicle from the IBM i database. HentSolgtRapport joins a
' sales table, an order header table and an order detail table for a sale sequence and the
' vehicle's registration number. It fills one sale record and one invoice header from the first
' joined row, and one invoice line from every row. HentKostSumFraDatoRegnr and HentKostSumFraDato
' share the same cost logic. Each calls the stored program ixneRa.dtp048r to get cost entries,
' keeps those dated on or after a start date whose code qualifies, then adds the sums of open
' workshop orders. Both return the total as a string.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Module1
Imports Newtonsoft.Json
Partial Public Class Biladministrasjon
    Partial Public Class Bil
        ''' <summary>
        ''' Gets the sale report for sequence sekvens and this instance's Opplysninger.Regnr. Every
        ''' joined row carries the same sale and header columns, so they are read once, and each row
        ''' adds one invoice line. SolgtSekvens and Faktura are assigned after the loop even when no
        ''' row matches, so that case returns empty objects with an empty Linjer list rather than
        ''' Nothing.
        ''' </summary>
        Public Function HentSolgtRapport(ByVal sekvens As String, ByVal server As Iseries.Server) As SolgtRapport
            Dim Return_Solgt As New SolgtRapport
            Dim Return_SolgtSekvens As New SolgtSekvens
            Dim Return_Faktura As New FakturaInfo
            ' Linjer is created up front so the row loop can Add to it without a null check.
            Return_Faktura.Linjer = New List(Of FakturaInfo.FakturaLinje)
            Using command As New iDB2Command
                command.Connection = server.Connection
                Dim sql As String
                Dim linjersql As String
                Dim headsql As String
                Dim selgersql As String
                ' Table names are built by appending fixed names to SystemSettings.LibPath. These
                ' are concatenated into the SQL, while the two search values go in as parameters.
                linjersql = SystemSettings.LibPath & ".BSLG"""
                headsql = SystemSettings.LibPath & ".BHHD"""
                selgersql = SystemSettings.LibPath & ".BHDT"""
                ' The header joins the sale on sequence and registration number. Detail lines join
                ' the header on its order number and are limited to record type 'S' with a total
                ' of zero or more. The two ? markers are positional, in the order sequence, then
                ' registration number.
                sql = "select * from " & linjersql & " S" _
                    & " inner join " & headsql & " H on H.PSSSFB=S.SSEQFB and H.PREGFB=S.SREGFB" _
                    & " inner join " & selgersql & " L on L.QONRFB=H.PONRFB and L.QRECFB='S'" _
                    & " and L.QTOTFB >= 0 " _
                    & " where S.SSEQFB=? and S.SREGFB=?"
                command.CommandText = sql
                Dim ParSekvens As New IBM.Data.DB2.iSeries.iDB2Parameter("sekvens", iDB2DbType.iDB2VarChar)
                ' A Nothing sequence becomes an empty string, so the parameter always has a value.
                ' An empty string then simply matches no sale.
                ParSekvens.Value = If(sekvens, "")
                Dim ParRegnr As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                ParRegnr.Value = If(Opplysninger.Regnr, "")
                ' Parameters must be added in the same order as the ? markers. Swapping these two
                ' Add calls would bind the registration number to SSEQFB.
                command.Parameters.Add(ParSekvens)
                command.Parameters.Add(ParRegnr)
                Dim rs As iDB2DataReader = command.ExecuteReader
                ' i only tells the first row apart from the rest.
                Dim i As Integer = 0
                Try
                    While rs.Read
                        If i = 0 Then
                            With Return_SolgtSekvens
                                ' Each column is assigned exactly as the reader returns it. A NULL
                                ' column gives DBNull, which cannot convert to these properties,
                                ' so every column read here is expected to be non-null.
                                .Kode = rs("skodfb")
                                .Regnr = rs("sregfb")
                                .Sekvens = rs("sseqfb")
                                .SolgtAv = rs("ssasfb")
                                .SolgtDato = rs("ssdtfb")
                                .InnbytteRegnr = rs("sibnfb")
                                .RegistrertDato = rs("srgdfb")
                                .KjoperKode = rs("skjkfb")
                                .BetalingsBetingelse = rs("sbbkfb")
                                .Forsikringselskap = rs("sfslfb")
                                .LovetLevertDato = rs("slldfb")
                                .EkstrautstyrLevert = rs("sexkfb")
                                .FakturaKode = rs("sfkdfb")
                                .Kontraktnr = rs("sktnfb")
                                .KontraktDato = rs("skdtfb")
                                .KontraktKundenr = rs("sfknfb")
                                .KommisjonFakturanr = rs("skfnfb")
                                .KommisjonDato = rs("smdtfb")
                                .KommisjonFakturaKundenr = rs("skokfb")
                                .Fakturanr = rs("sefnfb")
                                .FakturaDato = rs("sedtfb")
                                .FakturaKundenr = rs("sfakfb")
                                .Kreditnotanr = rs("sknnfb")
                                .KreditnotaDato = rs("sndtfb")
                                .KreditnotaKundenr = rs("skrkfb")
                                .Innbyttkode = rs("sinbfb")
                                .Status = rs("sskifb")
                                .SisteForfall = rs("ssfffb")
                                .KmstandVedLevering = rs("skvlfb")
                                .Fakturatype = rs("sftpfb")
                                .Salgsted = rs("ssstfb")
                                .InnbytteRegnrSekvens = rs("sibsfb")
                            End With
                            With Return_Faktura
                                ' The header must be assigned before any line is processed,
                                ' because the sum-line test below reads .Heading.Sumlinjenr.
                                Dim head As New FakturaInfo.Head
                                With head
                                    .Kode = rs("pkodfb")
                                    .Type = rs("ptypfb")
                                    .Ordrenr = rs("ponrfb")
                                    .Regnr = rs("pregfb")
                                    .Kundenr = rs("pknrfb")
                                    .Vareadressekode = rs("pvadfb")
                                    .Selgernr = rs("psnrfb")
                                    .Momskode = rs("pmvafb")
                                    .Rekvnr = rs("prekfb")
                                    .Fakturadato = rs("pfdtfb")
                                    .Fakturanr = rs("pfnrfb")
                                    .Salgskanal = rs("psknfb")
                                    .Telefonnr = rs("ptlffb")
                                    .Status = rs("pstsfb")
                                    .Pslqfb = rs("pslqfb")
                                    .Pqutfb = rs("pqutfb")
                                    .Lagernr = rs("plnrfb")
                                    .Lagersekvens = rs("pslsfb")
                                    .Solgtsekvens = rs("psssfb")
                                    .Ordredato = rs("podtfb")
                                    .Psqsfb = rs("psqsfb")
                                    .Sumlinjenr = rs("psqtfb")
                                    .Fakturatype = rs("pftpfb")
                                    .Hovedordrenr = rs("phonfb")
                                    .Betalingsmaatekode = rs("pbbkfb")
                                    .Salgstedkode = rs("psstfb")
                                    .Innbytteregnr = rs("pibnfb")
                                    .Bilkode = rs("pbkdfb")
                                    .Forfallsdato = rs("pffdfb")
                                    .Bilpris = rs("pb01fb")
                                    .Engangsavgift = rs("pb02fb")
                                    .Belop3 = rs("pb03fb")
                                    .Belop4 = rs("pb04fb")
                                    .Belop5 = rs("pb05fb")
                                    .Belop6 = rs("pb06fb")
                                    .Belop7 = rs("pb07fb")
                                    .Belop8 = rs("pb08fb")
                                    .Belop9 = rs("pb09fb")
                                    .Belop10 = rs("pb10fb")
                                End With
                                .Heading = head
                            End With
                        End If

                        With Return_Faktura
                            Dim Linje As New FakturaInfo.FakturaLinje
                            With Linje
                                .Kode = rs("qkodfb")
                                .Ordrenr = rs("qonrfb")
                                .Sekvensnr = rs("qseqfb")
                                .Linjenr = rs("qlinfb")
                                .Linjetypekode = rs("qltpfb")
                                .Recordtype = rs("qrecfb")
                                .Fritekst = rs("qtxtfb")
                                .MvaLinje = rs("qmvlfb")
                                .Netto = rs("qntofb")
                                .Mvabelop = rs("qmvbfb")
                                .Totalbelop = rs("qtotfb")
                                .Mvagrunnlag = rs("qgrlfb")
                                .Oresavrunding = rs("qorefb")
                                .FaktiskMvagrunnlag = rs("qfgrfb")
                                .Beloptekst = rs("qtx2fb")
                                .Varenr = rs("qvnrfb")
                                .Antall = rs("qantfb")
                                .Enhetspris = rs("qbelfb")
                                .Rabattprosent = rs("qrabfb")
                                .Linjesum = rs("qlsmfb")
                                .Momskode = rs("qmvafb")
                                .Varegrnr = rs("qvgrfb")
                                .Skaffekode = rs("qskdfb")
                                .Nettopris = rs("qntifb")
                                .Enhet = rs("qenhfb")
                                .Salgskanal = rs("qsknfb")
                                .Lagernr = rs("qlnrfb")
                                .Transdato = rs("qtrdfb")
                                .Tilbudskode = rs("qspkfb")
                                .Selgernr = rs("qsnrfb")
                                .AntallSumlinjer = rs("qaslfb")
                                .DatafeltkodeLayout = rs("qdatfb")
                            End With
                            ' The line whose sequence number equals the header's Sumlinjenr
                            ' becomes Sumlinje and is still added to Linjer. For example, header
                            ' psqtfb = 5 and a row with qseqfb = 5 make that row the sum line. If
                            ' several rows match, the last one wins.
                            If Linje.Sekvensnr = .Heading.Sumlinjenr Then
                                .Sumlinje = Linje
                            End If

                            .Linjer.Add(Linje)
                        End With
                        i += 1
                    End While
                    ' These assignments sit inside Try, so they are skipped when reading throws.
                    ' The exception then propagates after Finally runs.
                    Return_Solgt.SolgtSekvens = Return_SolgtSekvens
                    Return_Solgt.Faktura = Return_Faktura

                Finally
                    ' Finally closes the reader on both normal and failing paths, before Using
                    ' disposes the command.
                    rs.Close()
                    rs = Nothing
                End Try
            End Using

            Return Return_Solgt
        End Function


        ''' <summary>
        ''' Shared cost total for any registration number, counting entries dated on or after
        ''' fradato. With kodelist given, any entry whose code is listed also counts, and a listed
        ''' code whose Belopbehandling is "-" is subtracted. Without kodelist, only the built-in
        ''' code rules apply. Open workshop order sums are added afterwards.
        ''' </summary>
        Public Shared Function HentKostSumFraDatoRegnr(ByVal regnr As String, ByVal fradato As Date, ByVal server As Iseries.Server, Optional ByVal kodelist As List(Of Admin.PaaKostSetting) = Nothing) As String
            Dim sjekkKoder As Boolean = False
            If kodelist IsNot Nothing Then sjekkKoder = True
            Dim Return_Value As String = ""
            Using command As New iDB2Command
                ' The stored program takes two character parameters and returns a result set. The
                ' loop reads column 0 as the code, 1 as the date, 3 as the amount and 9 as the
                ' customer number.
                command.CommandText = "call ixneRa.dtp048r(?,?)"
                command.Connection = server.Connection
                '-------Hent interne kundenumre--------
                Dim interneKundNr As List(Of String) = FirmaOpplysninger.HentInterneKundenummer(server)
                '---- Parameter regnr ----
                Dim ParReg As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                ParReg.Direction = ParameterDirection.InputOutput
                ParReg.Value = regnr
                '---- Parameter returkode ----
                Dim ParReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                ParReturkode.Direction = ParameterDirection.InputOutput
                ' The return code parameter is sent with this fixed starting value.
                ParReturkode.Value = "01"
                command.Parameters.Add(ParReg)
                command.Parameters.Add(ParReturkode)
                Dim drx As iDB2DataReader = command.ExecuteReader
                Dim sum As Decimal = 0
                Try
                    While drx.Read
                        Dim Kode = drx.Item(0).ToString.Trim
                        ' The amount is trimmed and every "." is removed before conversion. For
                        ' example, "1.250" becomes "1250". A blank amount becomes "0", so the
                        ' Decimal conversion below does not fail on empty text.
                        Dim beløp As String = drx.Item(3).ToString.Trim
                        beløp = beløp.Replace(".", "")
                        If beløp = "" Then
                            beløp = "0"
                        End If
                        Dim bearbeider = drx.Item(7).ToString.Trim 'telefon felt
                        ' The date column is assigned directly to Date. An entry dated exactly on
                        ' fradato is included.
                        Dim dato As Date = drx.Item(1)
                        If dato >= fradato Then
                            Dim innenforKoder As Boolean = False
                            Dim minus As Boolean = False
                            If sjekkKoder Then
                                ' Codes are compared trimmed and case-sensitively, and the first
                                ' match ends the search. minus can only be True for a code found
                                ' in kodelist.
                                For Each k In kodelist
                                    If k.Kode.Trim = Kode.Trim Then
                                        innenforKoder = True
                                        If k.Belopbehandling = "-" Then
                                            minus = True
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If
                            ' With no internal customers, an entry counts if its code is VI or it
                            ' matched kodelist.
                            If interneKundNr.Count = 0 Then
                                If Kode = "VI" Or innenforKoder Then
                                    If minus Then
                                        ' Negation goes through Decimal and back to the string,
                                        ' which the next line converts again. For example, "1250"
                                        ' becomes -1250 and is added as -1250.
                                        beløp = CType(beløp, Decimal) * -1
                                    End If
                                    sum = sum + CType(beløp, Decimal)
                                End If
                            Else
                                ' And binds tighter than Or, so this reads (internal customer And
                                ' code VE or VI) Or matched in kodelist. For example, VE for a
                                ' non-internal customer is skipped, while a listed code counts for
                                ' any customer. And/Or do not short-circuit, so column 9 is read
                                ' on every row.
                                If interneKundNr.Contains(drx.Item(9).ToString.Trim) And (Kode = "VE" Or Kode = "VI") Or innenforKoder Then 'For intern kostpris
                                    If minus Then
                                        beløp = CType(beløp, Decimal) * -1
                                    End If
                                    sum = sum + CType(beløp, Decimal)
                                End If
                            End If
                        End If
                    End While
                Finally
                    drx.Close()
                    drx = Nothing
                End Try
                'Hent verdi fra ordre
                Dim wsOrder As New WorkShop.WorkshopOrder
                ' Open workshop orders for the same registration number are fetched with an empty
                ' first filter argument. Their sums are not filtered by fradato.
                Dim orderList As List(Of WorkShop.WorkshopOrder.OrderSearchItem) = wsOrder.OpenOrdersFullList(server, "", regnr)
                For Each orderitem In orderList
                    ' Without internal customers, only orders of Fakturatype "I" are added.
                    ' Otherwise an order is added when its payer is an internal customer, whatever
                    ' its type.
                    If interneKundNr.Count = 0 Then
                        If orderitem.Fakturatype = "I" Then
                            sum = sum + CType(orderitem.ordresum, Decimal)
                        End If
                    Else
                        If interneKundNr.Contains(orderitem.BetalerKundernr.Trim) Then 'For intern kostpris
                            sum = sum + CType(orderitem.ordresum, Decimal)
                        End If
                    End If
                Next
                ' The Decimal total becomes a string using the current culture's format, so the
                ' decimal separator depends on that setting.
                Return_Value = CType(sum, String)
            End Using
            Return Return_Value
        End Function

        ''' <summary>
        ''' Instance form of HentKostSumFraDatoRegnr. It uses Opplysninger.Regnr for both the stored
        ''' program call and the workshop order lookup, and applies the same date, code, sign and
        ''' internal-customer rules.
        ''' </summary>
        Public Function HentKostSumFraDato(ByVal fradato As Date, ByVal server As Iseries.Server, Optional ByVal kodelist As List(Of Admin.PaaKostSetting) = Nothing) As String
            Dim sjekkKoder As Boolean = False
            If kodelist IsNot Nothing Then sjekkKoder = True
            Dim Return_Value As String = ""
            Using command As New iDB2Command
                command.CommandText = "call ixneRa.dtp048r(?,?)"
                command.Connection = server.Connection
                '-------Hent interne kundenumre--------
                Dim interneKundNr As List(Of String) = FirmaOpplysninger.HentInterneKundenummer(server)
                '---- Parameter regnr ----
                Dim ParReg As New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                ParReg.Direction = ParameterDirection.InputOutput
                ' The registration number comes from this instance's data, so Opplysninger must be
                ' loaded before this call.
                ParReg.Value = Opplysninger.Regnr
                '---- Parameter returkode ----
                Dim ParReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                ParReturkode.Direction = ParameterDirection.InputOutput
                ParReturkode.Value = "01"
                command.Parameters.Add(ParReg)
                command.Parameters.Add(ParReturkode)
                Dim drx As iDB2DataReader = command.ExecuteReader
                Dim sum As Decimal = 0
                Try
                    While drx.Read
                        Dim Kode = drx.Item(0).ToString.Trim
                        Dim beløp As String = drx.Item(3).ToString.Trim
                        ' Same amount normalising as the shared version: dots removed, blank
                        ' treated as zero.
                        beløp = beløp.Replace(".", "")
                        If beløp = "" Then
                            beløp = "0"
                        End If
                        Dim bearbeider = drx.Item(7).ToString.Trim 'telefon felt
                        Dim dato As Date = drx.Item(1)
                        If dato >= fradato Then
                            Dim innenforKoder As Boolean = False
                            Dim minus As Boolean = False
                            If sjekkKoder Then
                                For Each k In kodelist
                                    ' Only a listed code can set minus, and the first listed match
                                    ' decides the sign.
                                    If k.Kode.Trim = Kode.Trim Then
                                        innenforKoder = True
                                        If k.Belopbehandling = "-" Then
                                            minus = True
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If
                            If interneKundNr.Count = 0 Then
                                If Kode = "VI" Or innenforKoder Then
                                    If minus Then
                                        beløp = CType(beløp, Decimal) * -1
                                    End If
                                    sum = sum + CType(beløp, Decimal)
                                End If
                            Else
                                ' Same precedence as the shared version. The internal customer
                                ' test pairs only with VE/VI, and a kodelist match alone is
                                ' enough.
                                If interneKundNr.Contains(drx.Item(9).ToString.Trim) And (Kode = "VE" Or Kode = "VI") Or innenforKoder Then 'For intern kostpris
                                    If minus Then
                                        beløp = CType(beløp, Decimal) * -1
                                    End If
                                    sum = sum + CType(beløp, Decimal)
                                End If
                            End If
                        End If
                    End While
                Finally
                    drx.Close()
                    drx = Nothing
                End Try
                'Hent verdi fra ordre
                Dim wsOrder As New WorkShop.WorkshopOrder
                ' Open orders are searched by Opplysninger.Regnr, the same number given to the
                ' stored program above.
                Dim orderList As List(Of WorkShop.WorkshopOrder.OrderSearchItem) = wsOrder.OpenOrdersFullList(server, "", Opplysninger.Regnr)
                For Each orderitem In orderList
                    If interneKundNr.Count = 0 Then
                        If orderitem.Fakturatype = "I" Then
                            sum = sum + CType(orderitem.ordresum, Decimal)
                        End If
                    Else
                        If interneKundNr.Contains(orderitem.BetalerKundernr.Trim) Then 'For intern kostpris
                            sum = sum + CType(orderitem.ordresum, Decimal)
                        End If
                    End If
                Next
                ' A total of zero is returned as the text of zero, so callers never receive an
                ' empty string from a completed run.
                Return_Value = CType(sum, String)
            End Using
            Return Return_Value
        End Function

    End Class
End Class
