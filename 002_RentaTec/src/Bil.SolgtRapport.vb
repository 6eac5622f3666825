' Builds a sold-vehicle report for one registration number and sold-sequence by running a single
' joined query against the iSeries database and mapping the rows into a SolgtRapport. The sold
' record and the invoice header come from the first returned row only, while every row adds one
' invoice line. The caller supplies an already opened connection through the Server object. That
' connection is never closed here; only the command and the reader are released.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Partial Public Class Biladministrasjon
    Partial Public Class Bil

        ''' <summary>
        ''' Returns a SolgtRapport whose SolgtSekvens and Faktura are filled from the query. When no
        ''' row matches, the report still comes back with an empty SolgtSekvens, a Faktura with an
        ''' empty Linjer list and Heading left at Nothing.
        ''' </summary>
        Public Shared Function HentSolgtRapport(ByVal regnr As String, ByVal sekvens As String, ByVal server As Iseries.Server) As SolgtRapport
            Dim Faktura As FakturaInfo
            Dim Hentsolgt As New SolgtRapport
            Dim SolgtSekvens As New Biladministrasjon.SolgtSekvens
            Faktura = New FakturaInfo
            ' Linjer is created up front so the loop can add lines and the caller gets an empty
            ' list, not Nothing, when nothing matches.
            Faktura.Linjer = New List(Of FakturaInfo.FakturaLinje)
            Using oCmd As New iDB2Command
                ' The command borrows the server's connection, so disposing the command at the end
                ' of the Using block leaves the connection to its owner.
                oCmd.Connection = server.Connection

                ' Each table name is the configured library path plus a table suffix followed by a
                ' double-quote character, so the SQL depends on the format of
                ' SystemSettings.LibPath.
                Dim tebilsalg As String = SystemSettings.LibPath & ".BSLG" & Chr(34)
                Dim tebilhode As String = SystemSettings.LibPath & ".BHHD" & Chr(34)
                Dim tebilhodt As String = SystemSettings.LibPath & ".BHDT" & Chr(34)

                ' The sold record (S) is joined to its header (H) on sold-sequence and
                ' registration number, and the header to its lines (L) on order number. Only
                ' headers of type 'F' and lines with record type 'S' and a non-negative total are
                ' kept, so one sold record yields one row per qualifying line.
                Dim sql As String = "select * from " & tebilsalg & " S inner join " & tebilhode & " H on H.PSSSFB=S.SSEQFB and H.PREGFB=S.SREGFB inner join " & tebilhodt & " L on L.QONRFB=H.PONRFB and L.QRECFB='S' and L.QTOTFB >= 0 where S.SSEQFB=@sekvens and S.SREGFB=@regnr and H.PTYPFB='F'"
                oCmd.CommandText = sql
                ' A Nothing argument is sent as an empty string, so the query runs and simply
                ' matches whatever rows have blank keys instead of failing on a null parameter.
                oCmd.Parameters.AddWithValue("@sekvens", If(sekvens, ""))
                oCmd.Parameters.AddWithValue("@regnr", If(regnr, ""))

                ' The reader is closed in the Finally block below, so it is released even when a
                ' column mapping throws partway through the rows.
                Dim oRdr As iDB2DataReader = oCmd.ExecuteReader()
                Try
                    ' Counts the rows read so that the sold record and header are mapped only
                    ' once, from the row where i is 0.
                    Dim i As Integer = 0
                    Do While oRdr.Read
                        If i = 0 Then
                            ' Every row repeats the same sold-record columns from the join, so
                            ' reading them from the first row is enough. Values are assigned
                            ' straight from the reader without conversion checks.
                            With SolgtSekvens
                                .Kode = oRdr("skodfb")
                                .Regnr = oRdr("sregfb")
                                .Sekvens = oRdr("sseqfb")
                                .SolgtAv = oRdr("ssasfb")
                                .SolgtDato = oRdr("ssdtfb")
                                .InnbytteRegnr = oRdr("sibnfb")
                                .RegistrertDato = oRdr("srgdfb")
                                .KjoperKode = oRdr("skjkfb")
                                .BetalingsBetingelse = oRdr("sbbkfb")
                                .Forsikringselskap = oRdr("sfslfb")
                                .LovetLevertDato = oRdr("slldfb")
                                .EkstrautstyrLevert = oRdr("sexkfb")
                                .FakturaKode = oRdr("sfkdfb")
                                .Kontraktnr = oRdr("sktnfb")
                                .KontraktDato = oRdr("skdtfb")
                                .KontraktKundenr = oRdr("sfknfb")
                                .KommisjonFakturanr = oRdr("skfnfb")
                                .KommisjonDato = oRdr("smdtfb")
                                .KommisjonFakturaKundenr = oRdr("skokfb")
                                .Fakturanr = oRdr("sefnfb")
                                .FakturaDato = oRdr("sedtfb")
                                .FakturaKundenr = oRdr("sfakfb")
                                .Kreditnotanr = oRdr("sknnfb")
                                .KreditnotaDato = oRdr("sndtfb")
                                .KreditnotaKundenr = oRdr("skrkfb")
                                .Innbyttkode = oRdr("sinbfb")
                                .Status = oRdr("sskifb")
                                .SisteForfall = oRdr("ssfffb")
                                .KmstandVedLevering = oRdr("skvlfb")
                                .Fakturatype = oRdr("sftpfb")
                                .Salgsted = oRdr("ssstfb")
                                .InnbytteRegnrSekvens = oRdr("sibsfb")
                            End With
                            ' The header is built only on the first row. If the join returned rows
                            ' for more than one header, the first one read becomes Heading, while
                            ' the lines of all rows still end up in Linjer.
                            With Faktura
                                Dim Hode As New Biladministrasjon.Bil.FakturaInfo.Head
                                With Hode
                                    .Kode = oRdr("pkodfb")
                                    .Type = oRdr("ptypfb")
                                    .Ordrenr = oRdr("ponrfb")
                                    .Regnr = oRdr("pregfb")
                                    .Kundenr = oRdr("pknrfb")
                                    .Vareadressekode = oRdr("pvadfb")
                                    .Selgernr = oRdr("psnrfb")
                                    .Momskode = oRdr("pmvafb")
                                    .Rekvnr = oRdr("prekfb")
                                    .Fakturadato = oRdr("pfdtfb")
                                    .Fakturanr = oRdr("pfnrfb")
                                    .Salgskanal = oRdr("psknfb")
                                    .Telefonnr = oRdr("ptlffb")
                                    .Status = oRdr("pstsfb")
                                    .Pslqfb = oRdr("pslqfb")
                                    .Pqutfb = oRdr("pqutfb")
                                    .Lagernr = oRdr("plnrfb")
                                    .Lagersekvens = oRdr("pslsfb")
                                    .Solgtsekvens = oRdr("psssfb")
                                    .Ordredato = oRdr("podtfb")
                                    .Psqsfb = oRdr("psqsfb")
                                    .Sumlinjenr = oRdr("psqtfb")
                                    .Fakturatype = oRdr("pftpfb")
                                    .Hovedordrenr = oRdr("phonfb")
                                    .Betalingsmaatekode = oRdr("pbbkfb")
                                    .Salgstedkode = oRdr("psstfb")
                                    .Innbytteregnr = oRdr("pibnfb")
                                    .Bilkode = oRdr("pbkdfb")
                                    .Forfallsdato = oRdr("pffdfb")
                                    .Bilpris = oRdr("pb01fb")
                                    .Engangsavgift = oRdr("pb02fb")
                                    .Belop3 = oRdr("pb03fb")
                                    .Belop4 = oRdr("pb04fb")
                                    .Belop5 = oRdr("pb05fb")
                                    .Belop6 = oRdr("pb06fb")
                                    .Belop7 = oRdr("pb07fb")
                                    .Belop8 = oRdr("pb08fb")
                                    .Belop9 = oRdr("pb09fb")
                                    .Belop10 = oRdr("pb10fb")
                                End With
                                ' Heading must be set before the line check further down, which
                                ' reads Heading.Sumlinjenr on every row, including the first.
                                .Heading = Hode
                            End With
                        End If
                        ' This runs for every row, the first included, so Linjer holds one entry
                        ' per row returned, in reader order.
                        With Faktura
                            Dim Linje As New Biladministrasjon.Bil.FakturaInfo.FakturaLinje
                            With Linje
                                .Kode = oRdr("qkodfb")
                                .Ordrenr = oRdr("qonrfb")
                                .Sekvensnr = oRdr("qseqfb")
                                .Linjenr = oRdr("qlinfb")
                                .Linjetypekode = oRdr("qltpfb")
                                .Recordtype = oRdr("qrecfb")
                                .Fritekst = oRdr("qtxtfb")
                                .MvaLinje = oRdr("qmvlfb")
                                .Netto = oRdr("qntofb")
                                .Mvabelop = oRdr("qmvbfb")
                                .Totalbelop = oRdr("qtotfb")
                                .Mvagrunnlag = oRdr("qgrlfb")
                                .Oresavrunding = oRdr("qorefb")
                                .FaktiskMvagrunnlag = oRdr("qfgrfb")
                                .Beloptekst = oRdr("qtx2fb")
                                .Varenr = oRdr("qvnrfb")
                                .Antall = oRdr("qantfb")
                                .Enhetspris = oRdr("qbelfb")
                                .Rabattprosent = oRdr("qrabfb")
                                .Linjesum = oRdr("qlsmfb")
                                .Momskode = oRdr("qmvafb")
                                .Varegrnr = oRdr("qvgrfb")
                                .Skaffekode = oRdr("qskdfb")
                                .Nettopris = oRdr("qntifb")
                                .Enhet = oRdr("qenhfb")
                                .Salgskanal = oRdr("qsknfb")
                                .Lagernr = oRdr("qlnrfb")
                                .Transdato = oRdr("qtrdfb")
                                .Tilbudskode = oRdr("qspkfb")
                                .Selgernr = oRdr("qsnrfb")
                                .AntallSumlinjer = oRdr("qaslfb")
                                .DatafeltkodeLayout = oRdr("qdatfb")
                            End With
                            ' Marks the sum line. For example, if Heading.Sumlinjenr is 5 and
                            ' lines with Sekvensnr 1 to 5 arrive, the line with Sekvensnr 5
                            ' becomes Sumlinje and also stays in Linjer. If several lines match,
                            ' the last one read wins; if none match, Sumlinje keeps its default.
                            If Linje.Sekvensnr = Faktura.Heading.Sumlinjenr Then Faktura.Sumlinje = Linje
                            .Linjer.Add(Linje)
                        End With
                        i += 1
                    Loop
                    ' These assignments run only after the loop finishes without an exception. If
                    ' a mapping fails, the exception leaves the method once the reader is closed,
                    ' and no partial report is returned.
                    Hentsolgt.SolgtSekvens = SolgtSekvens
                    Hentsolgt.Faktura = Faktura
                Finally
                    ' Closing the reader releases it before the Using block disposes the command.
                    oRdr.Close()
                    oRdr = Nothing
                End Try
            End Using
            ' The report is returned even when no rows were read, so callers must check
            ' Faktura.Heading or Linjer.Count to detect a missing sale.
            Return Hentsolgt
        End Function
    End Class
End Class
