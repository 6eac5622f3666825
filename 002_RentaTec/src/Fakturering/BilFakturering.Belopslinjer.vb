' Reads invoice lines for the current Ordrenr from the BHDT and BDET tables under
' SystemSettings.LibPath, using the DB2 connection held by the passed Server. Each row becomes an
' object whose values are trimmed strings. AutoKrediter builds a credit order: it saves a new
' BilOrdre, then re-adds every line returned by HentFakturerteBelopslinjer, after passing each
' line's quantity through SnuFortegn. Changing that query's filter or mapping therefore changes
' what gets credited. The outcome is reported as text in AutoKrediterOrdreStatus. The BilOrdre
' part holds the order's fields as strings, and four of its price setters strip every "." from the
' value.
Imports System.Linq
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries
Imports RentaTec.Salg
Imports RentaTec.Fakturering

Namespace Fakturering
Partial Public Class BilFakturering

    Partial Public Class BilFaktura

        ''' <summary>
        ''' Returns BHDT rows for this instance's Ordrenr where qrecfb is 'B' and qkodfb is not 'U',
        ''' in ascending qseqfb order. Nothing is parsed as a number, so Total is whatever qlsmfb
        ''' holds, not a computed value. The result is an empty list when no rows match.
        ''' </summary>
        Public Function Linjer(ByVal server As Server) As List(Of FakturertLinje)
            Dim tabell As String = SystemSettings.LibPath & ".BHDT"""
            Dim fakturerteLinjer As New List(Of FakturertLinje)
            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                Dim reader As iDB2DataReader
                Dim sql As String
                Dim linje As FakturertLinje
                ' Only the library path is concatenated into the text. The order number goes in
                ' through the @ordrenr parameter, so Ordrenr must be set on this BilFaktura before
                ' the call.
                sql = "select * from " & tabell & " where qonrfb=" & "@ordrenr" & " and qrecfb='B' and qkodfb <> 'U' order by qseqfb asc"
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@ordrenr", Ordrenr)
                reader = cmd.ExecuteReader()
                ' Every column goes through ToString().Trim(), so a DBNull column becomes an empty
                ' string rather than Nothing.
                While reader.Read()
                    linje = New FakturertLinje()
                    With linje
                        .Tekst = reader("qtx2fb").ToString().Trim()
                        .Total = reader("qlsmfb").ToString().Trim()
                        .Antall = reader("qantfb").ToString().Trim()
                        .Pris = reader("qbelfb").ToString().Trim()
                        .Rabatt = reader("qrabfb").ToString().Trim()
                        .Belopkode = reader("qdatfb").ToString().Trim()
                    End With
                    fakturerteLinjer.Add(linje)
                End While
                ' The reader is closed before the Using block disposes the command. The connection
                ' belongs to the Server object and is not closed here.
                reader.Close()
                reader = Nothing
            End Using
            Return fakturerteLinjer
        End Function

        ''' <summary>
        ''' Reads BHDT rows with qltpfb 'BB' and qkodfb other than 'U' for this order. There is no
        ''' ORDER BY, so row order is whatever the database returns. Unlike the other readers, it
        ''' computes BelopTotal itself from quantity, amount and discount. AutoKrediter uses this
        ''' list as the set of lines to credit.
        ''' </summary>
        Public Function HentFakturerteBelopslinjer(ByVal server As Server) As List(Of Belopslinje)
            Dim tabell As String = SystemSettings.LibPath & ".BHDT"""
            Dim belopslinjer As New List(Of Belopslinje)
            Using cmd As New iDB2Command()
                Dim reader As iDB2DataReader
                Dim sql As String
                Dim linje As Belopslinje
                sql = "select * from " & tabell & " where qonrfb=" & "@ordrenr" & " and qltpfb='BB' and qkodfb <> 'U'"
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@ordrenr", Ordrenr)
                cmd.Connection = server.Connection
                reader = cmd.ExecuteReader()
                While reader.Read()
                    linje = New Belopslinje()
                    With linje
                        .Antall = reader("qantfb").ToString().Trim()
                        ' The "0,00" test matches the column's string form with a comma decimal
                        ' separator. A zero quantity is blanked so the total calculation below
                        ' skips multiplying, and AutoKrediter later turns the blank into "1,00".
                        If .Antall = "0,00" Then .Antall = ""
                        .Belop = reader("qbelfb").ToString().Trim()
                        .Belopkode = reader("qdatfb").ToString().Trim()
                        .Datalinjenr = reader("qseqfb").ToString().Trim()
                        .Sekvensnr = reader("qlinfb").ToString().Trim()
                        .MvaKode = reader("qmvafb").ToString().Trim()
                        .Rabatt = reader("qrabfb").ToString().Trim()
                        ' A zero discount is blanked the same way, which skips the discount step
                        ' below.
                        If .Rabatt = "0,00" Then .Rabatt = ""
                        .Salgskanal = reader("qsknfb").Trim().Trim()
                        .Tekst = reader("qtx2fb").ToString().Trim()
                        ' BelopTotal starts as the unit amount. When Antall and Belop are both
                        ' present, it becomes their product rounded to two decimals, then is
                        ' reduced by Rabatt percent. Example: Antall "2,00", Belop "150,00",
                        ' Rabatt "10,00" gives 300,00, then 300 - 300*10/100 = 270,00. CDec parses
                        ' with the current culture, so comma decimals require a culture that uses
                        ' the comma.
                        .BelopTotal = .Belop
                        If .Antall.Trim() <> "" AndAlso .Belop.Trim() <> "" Then
                            ' Math.Round without a MidpointRounding argument rounds halves to
                            ' even, so 2.345 becomes 2.34 and 2.355 becomes 2.36. The result is
                            ' turned back into a string with CStr in the current culture.
                            .BelopTotal = CStr(Math.Round(CDec(.Antall) * CDec(.Belop), 2))
                            If .Rabatt.Trim() <> "" Then .BelopTotal = CStr(Math.Round(CDec(.BelopTotal) - CDec(.BelopTotal) * CDec(.Rabatt) / 100, 2))
                        End If
                    End With
                    belopslinjer.Add(linje)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return belopslinjer
        End Function

        ''' <summary>
        ''' Reads from BDET, not BHDT, taking rows whose qltpfb is 'BB' or 'TX', with qkodfb other
        ''' than 'U', ordered by qlinfb. Each row is mapped one of two ways depending on qrecfb, and
        ''' Linjetype keeps that value so callers can tell the two kinds apart.
        ''' </summary>
        Public Function HentBelopslinjer(ByVal server As Server) As List(Of Belopslinje)
            Dim tabell As String = SystemSettings.LibPath & ".BDET"""
            Dim belopslinjer As New List(Of Belopslinje)
            Using cmd As New iDB2Command()
                Dim reader As iDB2DataReader
                Dim sql As String
                Dim linje As Belopslinje
                sql = "select * from " & tabell & " where qonrfb=" & "@ordrenr" & " and (qltpfb='BB' or qltpfb='TX')  and qkodfb <> 'U' order by qlinfb asc"
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@ordrenr", Ordrenr)
                cmd.Connection = server.Connection
                reader = cmd.ExecuteReader()
                While reader.Read()
                    linje = New Belopslinje()
                    With linje
                        .Linjetype = reader("qrecfb").ToString().Trim()
                        ' Rows with qrecfb "T" take their text from qtxtfb with only TrimEnd, so
                        ' leading spaces survive. A zero quantity is not blanked here. Rabatt and
                        ' BelopTotal are never assigned, so they stay Nothing. VisKunTilbud is
                        ' also set on these rows.
                        If .Linjetype = "T" Then
                            .Antall = reader("qantfb").ToString().Trim()
                            .Belop = reader("qbelfb").ToString().Trim()
                            .Belopkode = reader("qdatfb").ToString().Trim()
                            .Datalinjenr = reader("qseqfb").ToString().Trim()
                            .Sekvensnr = reader("qlinfb").ToString().Trim()
                            .MvaKode = reader("qmvafb").ToString().Trim()
                            .Salgskanal = reader("qsknfb").ToString().Trim()
                            .Tekst = reader("qtxtfb").ToString().TrimEnd()
                            ' VisKunTilbud is True only when qspkfb equals "1"; any other value,
                            ' including blank, gives False.
                            If reader("qspkfb") = "1" Then
                                .VisKunTilbud = True
                            Else
                                .VisKunTilbud = False
                            End If
                        Else
                            ' All other rows follow the same blanking of zero quantity and
                            ' discount as HentFakturerteBelopslinjer, and take their text from
                            ' qtx2fb.
                            .Antall = reader("qantfb").ToString().Trim()
                            If .Antall = "0,00" Then .Antall = ""
                            .Belop = reader("qbelfb").ToString().Trim()
                            .Belopkode = reader("qdatfb").ToString().Trim()
                            .Datalinjenr = reader("qseqfb").ToString().Trim()
                            .Sekvensnr = reader("qlinfb").ToString().Trim()
                            .MvaKode = reader("qmvafb").ToString().Trim()
                            .Rabatt = reader("qrabfb").ToString().Trim()
                            If .Rabatt = "0,00" Then .Rabatt = ""
                            .Salgskanal = reader("qsknfb").Trim().Trim()
                            .Tekst = reader("qtx2fb").ToString().Trim()
                            ' Here the total is taken as stored in qlsmfb. Unlike
                            ' HentFakturerteBelopslinjer, it is not recalculated from quantity,
                            ' amount and discount.
                            .BelopTotal = reader("qlsmfb").ToString().Trim()
                        End If
                    End With
                    belopslinjer.Add(linje)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return belopslinjer
        End Function

        ''' <summary>
        ''' Creates and saves a new BilOrdre from this invoice's customer, payment, VAT, channel,
        ''' sales point and seller fields. Only if saving returns OK_00 does it copy each invoiced
        ''' amount line onto the new order. The returned status always carries the order object,
        ''' even when saving failed. Status is "KreditnotaLaget" when no step reported a problem,
        ''' otherwise a Norwegian message.
        ''' </summary>
        Public Function AutoKrediter(ByVal server As Server) As AutoKrediterOrdreStatus
            Dim resultat As New AutoKrediterOrdreStatus()
            Dim fakturatype As BilfakturaSettings.Bilfakturatype
            Dim ordre As BilOrdre
            Dim ordreMelding As BilOrdre.BilOrdreDanningReturMelding
            Dim melding As String = ""
            fakturatype = BilfakturaSettings.HentBilfakturaType(_ordrekategori, server)
            ' Both text fields on the result are initialised to empty strings and nothing below
            ' changes them.
            resultat.BilprisTekst = ""
            resultat.Engangsavgifttekst = ""
            ordre = New BilOrdre()
            Dim dag As String
            Dim maaned As String
            Dim aar As String
            Dim fakturerteLinjer As List(Of Belopslinje)
            Dim nyLinje As BilOrdre.Belopslinje
            With ordre
                ' The new order starts without its own order number, prices, trade-in values,
                ' status or seller name. Only identifying and classification fields are carried
                ' over from this invoice.
                .Bilsalgsordrenr = ""
                .Betalingsmetode = Betalingsmetode
                .Bilpris = ""
                .Engangsavgift = ""
                .Innbyttetakst = ""
                .Innbyttepris = ""
                .Innbytteregnr = Innbytteregnr
                .Kundenr = Kundenr
                .Momskode = Momskode
                .MomskodeEngangsavgift = ""
                ' Ordredato is a string in the current culture's short date format, while
                ' Fakturadato below is a real Date.
                .Ordredato = DateTime.Now.ToShortDateString()
                .Ordrekategori = Ordrekategori
                .Ordrestatus = ""
                ' Ordretype is "C" only for the order category "IB"; every other category gets
                ' "F".
                If Ordrekategori = "IB" Then
                    .Ordretype = "C"
                Else
                    .Ordretype = "F"
                End If
                .Registreringsnr = Regnr
                .Salgskanal = Salgskanal
                .SalgskanalEngangsavgift = ""
                .Salgsted = Salgsted
                .Selgernavn = ""
                .Selgernr = Selgernr
                .TekstBilpris = ""
                .TekstEngangsavgift = ""
                ' Day and month are zero-padded, so day 5 becomes "05", and joined with dots as
                ' day.month.year. CDate parses the joined string with the current culture, so that
                ' culture must accept this layout. The result is today's date with no time part.
                dag = CStr(DateTime.Now.Day)
                If dag.Length = 1 Then dag = "0" & dag
                maaned = CStr(DateTime.Now.Month)
                If maaned.Length = 1 Then maaned = "0" & maaned
                aar = CStr(DateTime.Now.Year)
                .Fakturadato = CDate(dag & "." & maaned & "." & aar)
            End With
            ' Lagre must succeed before any line is added. The Internkode and the lines are
            ' applied to the saved order, and on failure neither step runs.
            ordreMelding = ordre.Lagre(server)
            If ordreMelding = BilOrdre.BilOrdreDanningReturMelding.OK_00 Then
                ' An Internkode of "I" is copied to the new order only after it has been saved,
                ' through SettInternkode.
                If Internkode = "I" Then ordre.SettInternkode("I", server)
                ' The lines come from BHDT, so their BelopTotal is the computed one. That total is
                ' not carried over, because the new line's BelopTotal is set to empty.
                fakturerteLinjer = HentFakturerteBelopslinjer(server)
                For Each fakturertLinje As Belopslinje In fakturerteLinjer
                    nyLinje = New BilOrdre.Belopslinje()
                    With nyLinje
                        ' A blank quantity, including a "0,00" blanked by the reader, becomes
                        ' "1,00" before SnuFortegn, so every credited line has a nonzero quantity
                        ' to pass. This assignment changes the fetched line object itself.
                        If fakturertLinje.Antall.Trim() = "" Then fakturertLinje.Antall = "1,00"
                        .Antall = BilFakturering.SnuFortegn(fakturertLinje.Antall)
                        .Belop = fakturertLinje.Belop
                        .Belopkode = fakturertLinje.Belopkode
                        ' Total, data line number, sequence number and VAT amount are not copied.
                        ' Only amount, amount code, VAT code, discount, sales channel and text
                        ' carry over from the invoiced line.
                        .BelopTotal = ""
                        .Datalinjenr = ""
                        .MVABelop = 0
                        .MvaKode = fakturertLinje.MvaKode
                        .Rabatt = fakturertLinje.Rabatt
                        .Salgskanal = fakturertLinje.Salgskanal
                        .Sekvensnr = ""
                        .Tekst = fakturertLinje.Tekst
                    End With
                    ' Each line's return code is mapped to a message, and the loop continues after
                    ' failures. A later failure overwrites an earlier message, and an OK_00 leaves
                    ' the previous message unchanged. The final status therefore shows the last
                    ' failing line, and some lines may already have been added.
                    Select Case ordre.LeggTilBelop(nyLinje, server)
                        Case BilOrdre.BelopslinjeReturMelding.Feil_i_antall_61
                            melding = "Kunne ikke opprette ordrelinje: Feil i antall."
                        Case BilOrdre.BelopslinjeReturMelding.Feil_i_mvakode_62
                            melding = "Kunne ikke opprette ordrelinje: Feil i mvakode."
                        Case BilOrdre.BelopslinjeReturMelding.Feil_i_pris_63
                            melding = "Kunne ikke opprette ordrelinje: Feil i pris."
                        Case BilOrdre.BelopslinjeReturMelding.Feil_i_salgskanal_65
                            melding = "Kunne ikke opprette ordrelinje: Feil i salgskanal."
                        Case BilOrdre.BelopslinjeReturMelding.Feil_i_tekst_64
                            melding = "Kunne ikke opprette ordrelinje: Feil i tekst."
                        Case BilOrdre.BelopslinjeReturMelding.Finnes_52
                            melding = "Kunne ikke opprette ordrelinje: Finnes."
                        Case BilOrdre.BelopslinjeReturMelding.Generell_feil_99
                            melding = "Kunne ikke opprette ordrelinje: Ukjent feil."
                        Case BilOrdre.BelopslinjeReturMelding.Ikke_funnet_51
                            melding = "Kunne ikke opprette ordrelinje: Ikke funnet."
                        Case BilOrdre.BelopslinjeReturMelding.Ikke_tillatt_53
                            melding = "Kunne ikke opprette ordrelinje: Ikke tillatt."
                        Case BilOrdre.BelopslinjeReturMelding.Tidligere_slettet_56
                            melding = "Kunne ikke opprette ordrelinje: Tidligere slettet."
                        Case BilOrdre.BelopslinjeReturMelding.Ugyldig_linjetype_54
                            melding = "Kunne ikke opprette ordrelinje: Ugyldig linjetype."
                        Case BilOrdre.BelopslinjeReturMelding.OK_00
                        Case Else
                            melding = "Kunne ikke opprette ordrelinje: Ukjent feil."
                    End Select
                Next
            Else
                ' Reached only when saving the order itself failed. The message names the rejected
                ' field, and any unlisted code falls to the generic text.
                Select Case ordreMelding
                    Case BilOrdre.BilOrdreDanningReturMelding.Fakturert_54
                        melding = "Kunne ikke opprette kreditnota: Fakturert."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_fakturatype_67
                        melding = "Kunne ikke opprette kreditnota: Feil i fakturatype."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_betalingsmetode_70
                        melding = "Kunne ikke opprette kreditnota: Feil i betalingsmetode."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_innbytteregnr_72
                        melding = "Kunne ikke opprette kreditnota: Feil i innbytteregnr."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_kundenr_62
                        melding = "Kunne ikke opprette kreditnota: Feil i kundenr."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_mvakode_69
                        melding = "Kunne ikke opprette kreditnota: Feil i mvakode."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_ordredato_63
                        melding = "Kunne ikke opprette kreditnota: Feil i ordredato."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_ordrenummer_61
                        melding = "Kunne ikke opprette kreditnota: Feil i ordrenummer."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_ordretype_66
                        melding = "Kunne ikke opprette kreditnota: Feil i ordretype."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_registreringsnr_64
                        melding = "Kunne ikke opprette kreditnota: Feil i registreringsnr."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_salgskanal_68
                        melding = "Kunne ikke opprette kreditnota: Feil i salgskanal."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_salgsted_71
                        melding = "Kunne ikke opprette kreditnota: Feil i salgsted."
                    Case BilOrdre.BilOrdreDanningReturMelding.Feil_i_selgernr_65
                        melding = "Kunne ikke opprette kreditnota: Feil i selgernr."
                    Case BilOrdre.BilOrdreDanningReturMelding.Generell_feil_99
                        melding = "Kunne ikke opprette kreditnota: Ukjent feil."
                    Case BilOrdre.BilOrdreDanningReturMelding.Ikke_funnet_51
                        melding = "Kunne ikke opprette kreditnota: Ikke funnet."
                    Case BilOrdre.BilOrdreDanningReturMelding.Ikke_tillatt_52
                        melding = "Kunne ikke opprette kreditnota: Ikke tillatt."
                    Case BilOrdre.BilOrdreDanningReturMelding.Slettet_55
                        melding = "Kunne ikke opprette kreditnota: Slettet."
                    Case BilOrdre.BilOrdreDanningReturMelding.Sluttmeldt_53
                        melding = "Kunne ikke opprette kreditnota: Sluttmeldt."
                    Case Else
                        melding = "Kunne ikke opprette kreditnota: Ukjent feil."
                End Select
            End If
            ' An empty message means the save succeeded and no line failed. This includes the case
            ' where there were no invoiced lines to copy.
            If melding = "" Then melding = "KreditnotaLaget"
            ' The order is returned even when Lagre did not return OK_00, so callers must check
            ' Status before relying on it.
            resultat.Ordre = ordre
            resultat.Status = melding
            Return resultat
        End Function


        ''' <summary>
        ''' Holder for rows read by Linjer. All fields default to "", so a property that was never
        ''' set reads as empty rather than Nothing.
        ''' </summary>
        Public Class FakturertLinje
            Private _tekst As String = ""
            Private _antall As String = ""
            Private _rabatt As String = ""
            Private _pris As String = ""
            Private _total As String = ""
            Private _belopkode As String = ""

            Public Property Belopkode As String
                Get
                    Return _belopkode
                End Get
                Set(ByVal value As String)
                    _belopkode = value
                End Set
            End Property

            Public Property Tekst As String
                Get
                    Return _tekst
                End Get
                Set(ByVal value As String)
                    _tekst = value
                End Set
            End Property

            Public Property Antall As String
                Get
                    Return _antall
                End Get
                Set(ByVal value As String)
                    _antall = value
                End Set
            End Property

            Public Property Rabatt As String
                Get
                    Return _rabatt
                End Get
                Set(ByVal value As String)
                    _rabatt = value
                End Set
            End Property

            Public Property Pris As String
                Get
                    Return _pris
                End Get
                Set(ByVal value As String)
                    _pris = value
                End Set
            End Property

            Public Property Total As String
                Get
                    Return _total
                End Get
                Set(ByVal value As String)
                    _total = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Amount line used by both BDET and BHDT readers and by AutoKrediter. Apart from MVABelop
        ''' and the two flags, fields have no initialiser and stay Nothing until set. Examples are
        ''' Rabatt and BelopTotal on "T" rows from HentBelopslinjer, and Linjetype on rows from
        ''' HentFakturerteBelopslinjer.
        ''' </summary>
        Public Class Belopslinje
            Private _tekst As String
            Private _antall As String
            Private _belop As String
            Private _belopTotal As String
            Private _rabatt As String
            Private _mvakode As String
            Private _salgskanal As String
            Private _sekvensnr As String
            Private _datalinjenr As String
            ''' <summary>
            ''' The only numeric field here; the readers never set it, so it stays 0 unless a caller
            ''' assigns it.
            ''' </summary>
            Private _mvabelop As Decimal = 0
            Private _belopkode As String
            Private _linjetype As String
            ''' <summary>
            ''' No method shown reads or sets this flag, so it keeps its False default.
            ''' </summary>
            Private _txtLinjeByttTekstKode As Boolean = False
            Private _visKunTilbud As Boolean = False

            Public Property VisKunTilbud As Boolean
                Get
                    Return _visKunTilbud
                End Get
                Set(ByVal value As Boolean)
                    _visKunTilbud = value
                End Set
            End Property

            Public Property TxtLinjeByttTekstKode As Boolean
                Get
                    Return _txtLinjeByttTekstKode
                End Get
                Set(ByVal value As Boolean)
                    _txtLinjeByttTekstKode = value
                End Set
            End Property

            Public Property Linjetype As String
                Get
                    Return _linjetype
                End Get
                Set(ByVal value As String)
                    _linjetype = value
                End Set
            End Property

            Public Property MVABelop As Decimal
                Get
                    Return _mvabelop
                End Get
                Set(ByVal value As Decimal)
                    _mvabelop = value
                End Set
            End Property


            Public Property Tekst As String
                Get
                    Return _tekst
                End Get
                Set(ByVal value As String)
                    _tekst = value
                End Set
            End Property

            Public Property Antall As String
                Get
                    Return _antall
                End Get
                Set(ByVal value As String)
                    _antall = value
                End Set
            End Property

            Public Property Belop As String
                Get
                    Return _belop
                End Get
                Set(ByVal value As String)
                    _belop = value
                End Set
            End Property

            Public Property Rabatt As String
                Get
                    Return _rabatt
                End Get
                Set(ByVal value As String)
                    _rabatt = value
                End Set
            End Property

            Public Property MvaKode As String
                Get
                    Return _mvakode
                End Get
                Set(ByVal value As String)
                    _mvakode = value
                End Set
            End Property

            Public Property Salgskanal As String
                Get
                    Return _salgskanal
                End Get
                Set(ByVal value As String)
                    _salgskanal = value
                End Set
            End Property

            Public Property Sekvensnr As String
                Get
                    Return _sekvensnr
                End Get
                Set(ByVal value As String)
                    _sekvensnr = value
                End Set
            End Property

            Public Property Datalinjenr As String
                Get
                    Return _datalinjenr
                End Get
                Set(ByVal value As String)
                    _datalinjenr = value
                End Set
            End Property

            Public Property Belopkode As String
                Get
                    Return _belopkode
                End Get
                Set(ByVal value As String)
                    _belopkode = value
                End Set
            End Property

            Public Property BelopTotal As String
                Get
                    Return _belopTotal
                End Get
                Set(ByVal value As String)
                    _belopTotal = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Result of AutoKrediter, pairing the created order with a status text. AutoKrediter sets
        ''' both text fields to empty strings.
        ''' </summary>
        Public Class AutoKrediterOrdreStatus
            Private _ordre As BilOrdre
            ''' <summary>
            ''' Defaults to empty; AutoKrediter always replaces it, either with "KreditnotaLaget" or
            ''' a failure message.
            ''' </summary>
            Private _status As String = ""
            Private _bilpristekst As String = ""
            Private _engangsavgifttekst As String = ""

            Public Property Ordre As BilOrdre
                Get
                    Return _ordre
                End Get
                Set(ByVal value As BilOrdre)
                    _ordre = value
                End Set
            End Property

            Public Property Status As String
                Get
                    Return _status
                End Get
                Set(ByVal value As String)
                    _status = value
                End Set
            End Property

            Public Property BilprisTekst As String
                Get
                    Return _bilpristekst
                End Get
                Set(ByVal value As String)
                    _bilpristekst = value
                End Set
            End Property

            Public Property Engangsavgifttekst As String
                Get
                    Return _engangsavgifttekst
                End Get
                Set(ByVal value As String)
                    _engangsavgifttekst = value
                End Set
            End Property
        End Class

    End Class

    Partial Public Class BilOrdre

        ''' <summary>
        ''' Order fields without an initialiser are Nothing until assigned. Note that the
        ''' dot-stripping setters of the price properties cannot take Nothing.
        ''' </summary>
        Private _bilsalgsordrenr As String
        Private _kundenr As String
        Private _ordredato As String
        Private _registreringsnr As String
        Private _selgernr As String
        Private _ordretype As String
        Private _ordrekategori As String
        Private _salgskanal As String
        Private _momskode As String
        Private _betalingsmetode As String
        Private _salgsted As String
        Private _innbytteregnr As String
        Private _innbytte_info As String
        Private _selgernavn As String
        Private _ordrestatus As String

        ''' <summary>
        ''' The two price fields start as "" so their getters return empty text on an order whose
        ''' setters were never called.
        ''' </summary>
        Private _bilpris As String = ""
        Private _engangsavgift As String = ""

        ''' <summary>
        ''' Auto-property holding the invoice date as a Date. AutoKrediter fills it with today's
        ''' date at midnight.
        ''' </summary>
        Public Property Fakturadato As Date

        Private _innbyttepris As String = ""
        Private _salgskanalEngangsavgift As String
        Private _momskodeEngangsavgift As String
        Private _tekstEngangsavgift As String
        Private _tekstBilpris As String
        Private _innbyttetakst As String
        Private _fakturanr As String
        Private _betkode As String
        Private _avdtxt As String = ""

        Public Property Avdelingstekst As String
            Get
                Return _avdtxt
            End Get
            Set(ByVal value As String)
                _avdtxt = value
            End Set
        End Property

        Public Property Betalingskode As String
            Get
                Return _betkode
            End Get
            Set(ByVal value As String)
                _betkode = value
            End Set
        End Property

        Public Property Fakturanr As String
            Get
                Return _fakturanr
            End Get
            Set(ByVal value As String)
                _fakturanr = value
            End Set
        End Property

        Public Property TekstBilpris As String
            Get
                Return _tekstBilpris
            End Get
            Set(ByVal value As String)
                _tekstBilpris = value
            End Set
        End Property

        Public Property TekstEngangsavgift As String
            Get
                Return _tekstEngangsavgift
            End Get
            Set(ByVal value As String)
                _tekstEngangsavgift = value
            End Set
        End Property

        Public Property SalgskanalEngangsavgift As String
            Get
                Return _salgskanalEngangsavgift
            End Get
            Set(ByVal value As String)
                _salgskanalEngangsavgift = value
            End Set
        End Property

        Public Property MomskodeEngangsavgift As String
            Get
                Return _momskodeEngangsavgift
            End Get
            Set(ByVal value As String)
                _momskodeEngangsavgift = value
            End Set
        End Property

        Public Property Bilsalgsordrenr As String
            Get
                Return _bilsalgsordrenr
            End Get
            Set(ByVal value As String)
                _bilsalgsordrenr = value
            End Set
        End Property

        Public Property Kundenr As String
            Get
                Return _kundenr
            End Get
            Set(ByVal value As String)
                _kundenr = value
            End Set
        End Property

        Public Property Ordredato As String
            Get
                Return _ordredato
            End Get
            Set(ByVal value As String)
                _ordredato = value
            End Set
        End Property

        Public Property Registreringsnr As String
            Get
                Return _registreringsnr
            End Get
            Set(ByVal value As String)
                _registreringsnr = value
            End Set
        End Property

        Public Property Selgernr As String
            Get
                Return _selgernr
            End Get
            Set(ByVal value As String)
                _selgernr = value
            End Set
        End Property

        Public Property Ordretype As String
            Get
                Return _ordretype
            End Get
            Set(ByVal value As String)
                _ordretype = value
            End Set
        End Property

        Public Property Ordrekategori As String
            Get
                Return _ordrekategori
            End Get
            Set(ByVal value As String)
                _ordrekategori = value
            End Set
        End Property

        Public Property Salgskanal As String
            Get
                Return _salgskanal
            End Get
            Set(ByVal value As String)
                _salgskanal = value
            End Set
        End Property

        Public Property Momskode As String
            Get
                Return _momskode
            End Get
            Set(ByVal value As String)
                _momskode = value
            End Set
        End Property

        Public Property Betalingsmetode As String
            Get
                Return _betalingsmetode
            End Get
            Set(ByVal value As String)
                _betalingsmetode = value
            End Set
        End Property

        Public Property Salgsted As String
            Get
                Return _salgsted
            End Get
            Set(ByVal value As String)
                _salgsted = value
            End Set
        End Property

        Public Property Innbytteregnr As String
            Get
                Return _innbytteregnr
            End Get
            Set(ByVal value As String)
                _innbytteregnr = value
            End Set
        End Property

        Public Property Innbytte_info As String
            Get
                Return _innbytte_info
            End Get
            Set(ByVal value As String)
                _innbytte_info = value
            End Set
        End Property

        Public Property Selgernavn As String
            Get
                Return _selgernavn
            End Get
            Set(ByVal value As String)
                _selgernavn = value
            End Set
        End Property

        Public Property Ordrestatus As String
            Get
                Return _ordrestatus
            End Get
            Set(ByVal value As String)
                _ordrestatus = value
            End Set
        End Property

        ''' <summary>
        ''' Every "." is removed on assignment, so "125.000,00" is stored as "125000,00". The input
        ''' must use a comma for decimals: "12.50" would become "1250". Assigning Nothing throws,
        ''' since Replace is called on the value.
        ''' </summary>
        Public Property Bilpris As String
            Get
                Return _bilpris
            End Get
            Set(ByVal value As String)
                _bilpris = value.Replace(".", "")
            End Set
        End Property

        Public Property Engangsavgift As String
            Get
                Return _engangsavgift
            End Get
            Set(ByVal value As String)
                ' Same dot-removal as Bilpris; AutoKrediter assigns "" here, which passes through
                ' unchanged.
                _engangsavgift = value.Replace(".", "")
            End Set
        End Property

        Public Property Innbyttepris As String
            Get
                Return _innbyttepris
            End Get
            Set(ByVal value As String)
                ' Same dot-removal; this is the only one of the four fields outside the first
                ' group of initialised fields to get a "" default.
                _innbyttepris = value.Replace(".", "")
            End Set
        End Property

        Public Property Innbyttetakst As String
            Get
                Return _innbyttetakst
            End Get
            Set(ByVal value As String)
                ' Same dot-removal; the backing field has no initialiser, so the getter returns
                ' Nothing until this setter runs.
                _innbyttetakst = value.Replace(".", "")
            End Set
        End Property

    End Class

End Class
End Namespace
