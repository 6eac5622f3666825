' Reads a vehicle's stock sequences (table BLAG, with the responsible seller's name looked up in
' BKOD) and sale sequences (table BSLG) from DB2 for i, keyed by registration number, and maps
' each row onto LagerSekvens or SolgtSekvens objects. The two list methods return every sequence
' for a vehicle with the highest sequence number first. The two single-record methods instead fill
' the LagerSekvens or SolgtSekvens property of the current Bil instance. Three private helpers
' turn a string of one-character flags into a status object, one flag per character position.
' Every query runs on the connection of the Server passed in, which must already be open before
' ExecuteReader is called.
Imports IBM.Data.DB2.iSeries
Imports Newtonsoft.Json
Imports RentaTec.Iseries

Partial Public Class Biladministrasjon

    Partial Public Class Bil

        ''' <summary>
        ''' Returns all stock sequences for regnr, highest LSEQFB first, with every column trimmed;
        ''' an unknown regnr gives an empty list rather than Nothing. For each row it also calls
        ''' HentSolgtRapport with the same server, so each row adds one more lookup while this
        ''' reader is still open.
        ''' </summary>
        Public Shared Function HentTidligereLagersekvenser(ByVal regnr As String, ByVal server As Server) As List(Of LagerSekvens)
            ' The literal ends with a double quote, which closes a delimited identifier; the
            ' matching opening quote has to come from SystemSettings.LibPath for the SQL to parse.
            Dim BLAG As String = SystemSettings.LibPath & ".BLAG"""
            Dim BKOD As String = SystemSettings.LibPath & ".BKOD"""
            Dim LagerSekvensListe As New List(Of LagerSekvens)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' The left outer join keeps stock rows whose seller code has no 'AA' entry in
                ' BKOD, and those rows get DBNull for XTXTFB. trim(xkeyfb) strips the key's
                ' padding before it is compared with laslfb.
                cmd.CommandText = "select * from " & BLAG & " left outer join " & BKOD & " on xtypfb='AA' and trim(xkeyfb)=laslfb where LREGFB=@regnr order by LSEQFB desc"
                ' A Nothing regnr is sent as an empty string, so the parameter always has a value.
                cmd.Parameters.AddWithValue("@regnr", If(regnr, ""))
                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                dr = cmd.ExecuteReader
                ' The Finally closes the reader even if mapping a row throws, for example in the
                ' HentSolgtRapport call or in a ToString on a missing column.
                Try
                    Do While dr.Read
                        Dim TmpLS As New LagerSekvens
                        With TmpLS
                            .Regnr = dr("LREGFB").ToString.Trim
                            .Sekvens = dr("LSEQFB").ToString.Trim
                            ' Regnr and Sekvens are assigned just above, so the trimmed values are
                            ' the ones passed on.
                            .Solgtrapport = Biladministrasjon.Bil.HentSolgtRapport(.Regnr, .Sekvens, server)
                            .Lagersted = dr("LLSTFB").ToString.Trim

                            .Ansvarlig_selger = dr("LASLFB").ToString.Trim
                            Try
                                ' The name is the first 24 characters of the BKOD text. If the
                                ' join found no match, DBNull.ToString gives "". That text, or any
                                ' text shorter than 24 characters, makes Substring throw, and the
                                ' Catch then sets an empty name.
                                .Ansvarlig_selger_navn = dr("XTXTFB").ToString.Substring(0, 24).Trim
                            Catch ex As Exception
                                .Ansvarlig_selger_navn = ""
                            End Try
                            .BestNrImportor = dr("LBFIFB").ToString.Trim
                            .BestiltDato = dr("LBDIFB").ToString.Trim
                            ' Only a six-character value is reordered: the last two characters
                            ' move in front of the first four, so "202315" becomes "152023". Any
                            ' other length, including an empty or DBNull column, gives "".
                            If dr("lfpufb").ToString.Trim.Length = 6 Then
                                .ForventetProduksjonsuke = dr("lfpufb").ToString.Trim.Substring(4, 2) & dr("lfpufb").ToString.Trim.Substring(0, 4)
                            Else
                                .ForventetProduksjonsuke = ""
                            End If
                            .ForventetLevertDato = dr("LFLIFB").ToString.Trim
                            .FakturanrImportor = dr("LFNIFB").ToString.Trim
                            .InngaendeFakturaDato = dr("LFIDFB").ToString.Trim
                            .AnkommetLagerDato = dr("LIDTFB").ToString.Trim
                            .FortolletDato = dr("LTDTFB").ToString.Trim
                            .Tollnotatnr = dr("LTNTFB").ToString.Trim
                            .ReservertTilDato = dr("LRTDFB").ToString.Trim
                            .ReservertAv = dr("LRASFB").ToString.Trim
                            .Status = dr("LSKIFB").ToString.Trim
                            .Klargjoringskode = dr("LKKDFB").ToString.Trim
                            .Lokalisering = dr("LLOKFB").ToString.Trim
                            .ForventetSalgspris = dr("LFPRFB").ToString.Trim
                            .SalgsmeldingSendDato = dr("LSMDFB").ToString.Trim
                            .AvgittDato = dr("LADTFB").ToString.Trim
                            .AvgittTilForhandlernr = dr("LAFNFB").ToString.Trim
                            .AvbestiltDato = dr("LABDFB").ToString.Trim
                            .ProdusertDato = dr("LPDTFB").ToString.Trim

                            ' From here the price and extra-charge columns are copied as trimmed
                            ' text. LB01FB goes to Engangsavgift, and LB02FB to LB09FB go to
                            ' Ekstra1 to Ekstra8.
                            .Innpris = dr("LINPFB").ToString.Trim
                            .BonusFraImportor = dr("LINBFB").ToString.Trim
                            .Engangsavgift = dr("LB01FB").ToString.Trim
                            .Ekstra1 = dr("LB02FB").ToString.Trim
                            .Ekstra2 = dr("LB03FB").ToString.Trim
                            .Ekstra3 = dr("LB04FB").ToString.Trim
                            .Ekstra4 = dr("LB05FB").ToString.Trim
                            .Ekstra5 = dr("LB06FB").ToString.Trim
                            .Ekstra6 = dr("LB07FB").ToString.Trim
                            .Ekstra7 = dr("LB08FB").ToString.Trim
                            .Ekstra8 = dr("LB09FB").ToString.Trim

                        End With
                        ' A new LagerSekvens is built for each row, so the list entries never
                        ' share an instance.
                        LagerSekvensListe.Add(TmpLS)

                    Loop
                Finally
                    dr.Close()
                End Try
                dr = Nothing

            End Using

            Return LagerSekvensListe
        End Function



        ''' <summary>
        ''' Splits a flag string into one field per character. Position 0 maps to Lagersted and
        ''' position 21 to ProdusertDato, in the same order the stock columns are mapped in
        ''' HentTidligereLagersekvenser. The string needs at least 22 characters, or Substring
        ''' throws ArgumentOutOfRangeException; a Nothing string throws NullReferenceException. A
        ''' space at a position becomes "" after Trim. Characters after position 21 are ignored.
        ''' </summary>
        Private Function LesFeilkoder(feilkoder As String) As LagerSekvensFeilstatuser
            Dim retur As New LagerSekvensFeilstatuser
            With retur
                .Lagersted = feilkoder.Substring(0, 1).Trim
                .Ansvarlig_selger = feilkoder.Substring(1, 1).Trim
                .BestNrImportor = feilkoder.Substring(2, 1).Trim
                .BestiltDato = feilkoder.Substring(3, 1).Trim
                .ForventetProduksjonsuke = feilkoder.Substring(4, 1).Trim
                .ForventetLevertDato = feilkoder.Substring(5, 1).Trim
                .FakturanrImportor = feilkoder.Substring(6, 1).Trim
                .InngaendeFakturaDato = feilkoder.Substring(7, 1).Trim
                .AnkommetLagerDato = feilkoder.Substring(8, 1).Trim
                .FortolletDato = feilkoder.Substring(9, 1).Trim
                .Tollnotatnr = feilkoder.Substring(10, 1).Trim
                .ReservertTilDato = feilkoder.Substring(11, 1).Trim
                .ReservertAv = feilkoder.Substring(12, 1).Trim
                .Status = feilkoder.Substring(13, 1).Trim
                .Klargjoringskode = feilkoder.Substring(14, 1).Trim
                .Lokalisering = feilkoder.Substring(15, 1).Trim
                .ForventetSalgspris = feilkoder.Substring(16, 1).Trim
                .SalgsmeldingSendDato = feilkoder.Substring(17, 1).Trim
                .AvgittDato = feilkoder.Substring(18, 1).Trim
                .AvgittTilForhandlernr = feilkoder.Substring(19, 1).Trim
                .AvbestiltDato = feilkoder.Substring(20, 1).Trim
                .ProdusertDato = feilkoder.Substring(21, 1).Trim

            End With

            Return retur
        End Function

        ''' <summary>
        ''' Maps 44 one-character flags, positions 0 to 43, onto vehicle-detail fields, from
        ''' Kundenr_eier to Innkallingskode. The input must be at least 44 characters long, or
        ''' Substring throws. Trim turns a blank flag into "".
        ''' </summary>
        Private Function LesBilOpplysningFeilkoder(feilkoder As String) As BilOpplysningerFeilkoder
            Dim retur As New BilOpplysningerFeilkoder
            With retur
                .Kundenr_eier = feilkoder.Substring(0, 1).Trim
                .Kundenr_leaser = feilkoder.Substring(1, 1).Trim
                .Kundenr_bruker = feilkoder.Substring(2, 1).Trim
                .Kundenr_betaler = feilkoder.Substring(3, 1).Trim
                .Motorvolum = feilkoder.Substring(4, 1).Trim
                .Motornr = feilkoder.Substring(5, 1).Trim
                .Geartype = feilkoder.Substring(6, 1).Trim
                .Drivhjulskode = feilkoder.Substring(7, 1).Trim
                .Biltype = feilkoder.Substring(8, 1).Trim
                .Bilkode = feilkoder.Substring(9, 1).Trim
                .utstyr_fra_imp = feilkoder.Substring(10, 1).Trim
                .Chassisnr = feilkoder.Substring(11, 1).Trim
                .Modellkode = feilkoder.Substring(12, 1).Trim
                .Teknisk_modellkode = feilkoder.Substring(13, 1).Trim
                .Modellbetegnelse = feilkoder.Substring(14, 1).Trim
                .Teknisk_modellbetegnelse = feilkoder.Substring(15, 1).Trim
                .Siste_kmstand = feilkoder.Substring(16, 1).Trim
                .Dekkdimensjon = feilkoder.Substring(17, 1).Trim
                .Forste_regdato = feilkoder.Substring(18, 1).Trim
                .Aarsmodell = feilkoder.Substring(19, 1).Trim
                .Nokkelnr = feilkoder.Substring(20, 1).Trim
                .Siste_verkstedbesok = feilkoder.Substring(21, 1).Trim
                .Serviceavtalekode = feilkoder.Substring(22, 1).Trim
                .Leasingkode = feilkoder.Substring(23, 1).Trim
                .Serviceavtale_til_dato = feilkoder.Substring(24, 1).Trim
                .Internnr = feilkoder.Substring(25, 1).Trim
                .Utv_farge = feilkoder.Substring(26, 1).Trim
                .Innv_farge = feilkoder.Substring(27, 1).Trim
                .Typegodkjennelse = feilkoder.Substring(28, 1).Trim
                .Bilmerke = feilkoder.Substring(29, 1).Trim
                .Forsikringsselskap = feilkoder.Substring(30, 1).Trim
                .Brukerkode_1 = feilkoder.Substring(31, 1).Trim
                .Brukerkode_2 = feilkoder.Substring(32, 1).Trim
                .Brukerkode_3 = feilkoder.Substring(33, 1).Trim
                .Brukerkode_4 = feilkoder.Substring(34, 1).Trim
                .Brukerkode_5 = feilkoder.Substring(35, 1).Trim
                .Vekt = feilkoder.Substring(36, 1).Trim
                .Servicetabellkode = feilkoder.Substring(37, 1).Trim
                .Leasing_utlopsdato = feilkoder.Substring(38, 1).Trim
                .Gjenjkopsverdi = feilkoder.Substring(39, 1).Trim
                .PrisKmOverkjort = feilkoder.Substring(40, 1).Trim
                .PrisKmUnderkjort = feilkoder.Substring(41, 1).Trim
                .Klassifiseringskode_EU = feilkoder.Substring(42, 1).Trim
                .Innkallingskode = feilkoder.Substring(43, 1).Trim

            End With

            Return retur
        End Function

        ''' <summary>
        ''' Maps 28 one-character flags, positions 0 to 27, onto sale fields. Flag n matches column
        ''' n+3 of the BSLG select lists below: position 0 (SolgtAvSelgernr) matches ssasfb and
        ''' position 27 (Salgsted) matches ssstfb. sibsfb has no flag. Inputs shorter than 28
        ''' characters make Substring throw.
        ''' </summary>
        Private Function LesSolgtsekvensFeilkoder(feilkoder As String) As SolgtSekvensFeilstatuser
            Dim retur As New SolgtSekvensFeilstatuser

            With retur
                .SolgtAvSelgernr = feilkoder.Substring(0, 1).Trim
                .SolgtDato = feilkoder.Substring(1, 1).Trim
                .InnbytteRegnr = feilkoder.Substring(2, 1).Trim
                .RegistreringsDato = feilkoder.Substring(3, 1).Trim
                .Kjoperkode = feilkoder.Substring(4, 1).Trim
                .Betalingsmatekode = feilkoder.Substring(5, 1).Trim
                .Forsikringselskapkode = feilkoder.Substring(6, 1).Trim
                .LovetLevertDato = feilkoder.Substring(7, 1).Trim
                .Ekstrautstyr = feilkoder.Substring(8, 1).Trim
                .Fakturakode = feilkoder.Substring(9, 1).Trim
                .Kontraktnr = feilkoder.Substring(10, 1).Trim
                .KontraktDato = feilkoder.Substring(11, 1).Trim
                .KontraktKundenr = feilkoder.Substring(12, 1).Trim
                .KommisjonNr = feilkoder.Substring(13, 1).Trim
                .KommisjonDato = feilkoder.Substring(14, 1).Trim
                .KommisjonKundenr = feilkoder.Substring(15, 1).Trim
                .FakturaNr = feilkoder.Substring(16, 1).Trim
                .FakturaDato = feilkoder.Substring(17, 1).Trim
                .FakturaKundenr = feilkoder.Substring(18, 1).Trim
                .KreditnotaNr = feilkoder.Substring(19, 1).Trim
                .KreditnotaDato = feilkoder.Substring(20, 1).Trim
                .KreditnotaKundenr = feilkoder.Substring(21, 1).Trim
                .Innbyttekode = feilkoder.Substring(22, 1).Trim
                .Statuskode = feilkoder.Substring(23, 1).Trim
                .SisteForfallDato = feilkoder.Substring(24, 1).Trim
                .KmstandVedLevering = feilkoder.Substring(25, 1).Trim
                .FakturaLayoutKode = feilkoder.Substring(26, 1).Trim
                .Salgsted = feilkoder.Substring(27, 1).Trim

            End With

            Return retur
        End Function

        ''' <summary>
        ''' Returns every sale sequence for regnr, highest sseqfb first, as new SolgtSekvens
        ''' objects. It uses the read library settings rather than LibPath. Values are assigned
        ''' without trimming, so any padding in the columns is kept.
        ''' </summary>
        Public Function HentSolgtSekvensListe(ByVal regnr As String, ByVal server As Server) As List(Of SolgtSekvens)
            Dim retur As New List(Of SolgtSekvens)
            ' The table is qualified as library."prefix.BSLG", with the quotes written into the
            ' string. The order of this column list fixes the reader indexes used below, so adding
            ' or moving a column shifts every later index.
            Dim sql As String = "select skodfb,sregfb,sseqfb,ssasfb,ssdtfb,sibnfb,srgdfb,skjkfb,sbbkfb,sfslfb,slldfb,sexkfb,sfkdfb,sktnfb,skdtfb,sfknfb,skfnfb,smdtfb,skokfb,sefnfb,sedtfb,sfakfb,sknnfb,sndtfb,skrkfb,sinbfb,sskifb,ssfffb,skvlfb,sftpfb,ssstfb,sibsfb from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BSLG"" where sregfb=@regnr order by sseqfb desc"
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                cmd.Parameters.AddWithValue("@regnr", If(regnr, ""))
                Dim dsReader As IBM.Data.DB2.iSeries.iDB2DataReader = Nothing
                dsReader = cmd.ExecuteReader
                Do While dsReader.Read
                    Dim tmpSS As New SolgtSekvens
                    With tmpSS
                        ' Index 0 is skodfb and index 31 is sibsfb, following the select list one
                        ' to one.
                        .Kode = dsReader(0)
                        .Regnr = dsReader(1)
                        .Sekvens = dsReader(2)
                        .SolgtAv = dsReader(3)
                        .SolgtDato = dsReader(4)
                        .InnbytteRegnr = dsReader(5)
                        .RegistrertDato = dsReader(6)
                        .KjoperKode = dsReader(7)
                        .BetalingsBetingelse = dsReader(8)
                        .Forsikringselskap = dsReader(9)
                        .LovetLevertDato = dsReader(10)
                        .EkstrautstyrLevert = dsReader(11)
                        .FakturaKode = dsReader(12)
                        .Kontraktnr = dsReader(13)
                        .KontraktDato = dsReader(14)
                        .KontraktKundenr = dsReader(15)
                        .KommisjonFakturanr = dsReader(16)
                        .KommisjonDato = dsReader(17)
                        .KommisjonFakturaKundenr = dsReader(18)
                        .Fakturanr = dsReader(19)
                        .FakturaDato = dsReader(20)
                        .FakturaKundenr = dsReader(21)
                        .Kreditnotanr = dsReader(22)
                        .KreditnotaDato = dsReader(23)
                        .KreditnotaKundenr = dsReader(24)
                        .Innbyttkode = dsReader(25)
                        .Status = dsReader(26)
                        .SisteForfall = dsReader(27)
                        .KmstandVedLevering = dsReader(28)
                        .Fakturatype = dsReader(29)
                        .Salgsted = dsReader(30)
                        .InnbytteRegnrSekvens = dsReader(31)
                    End With
                    ' When no rows match, the loop does not run and an empty list is returned.
                    retur.Add(tmpSS)

                Loop
                ' This Close runs only when the loop finishes normally, because this method has no
                ' Finally.
                dsReader.Close()
                dsReader = Nothing
            End Using
            Return retur
        End Function

        ''' <summary>
        ''' Loads one sale sequence, chosen by regnr and sequence number, into this instance's
        ''' SolgtSekvens property instead of returning it. Me.SolgtSekvens must already hold an
        ''' object, because the With block writes to its members. If no row matches, the property
        ''' keeps whatever it held before.
        ''' </summary>
        Public Function HentSolgtSekvens(ByVal regnr As String, ByVal sekvens As String, ByVal server As Server) As String
            Dim retur As String = ""
            Dim sql As String = "select skodfb,sregfb,sseqfb,ssasfb,ssdtfb,sibnfb,srgdfb,skjkfb,sbbkfb,sfslfb,slldfb,sexkfb,sfkdfb,sktnfb,skdtfb,sfknfb,skfnfb,smdtfb,skokfb,sefnfb,sedtfb,sfakfb,sknnfb,sndtfb,skrkfb,sinbfb,sskifb,ssfffb,skvlfb,sftpfb,ssstfb,sibsfb from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BSLG"" where sregfb=@regnr and sseqfb=@sekvens"

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                cmd.Parameters.AddWithValue("@regnr", If(regnr, ""))
                ' The sequence arrives as text and is converted to Decimal before the query runs.
                ' A value that is not numeric makes CDec throw InvalidCastException, and no
                ' command is sent.
                cmd.Parameters.AddWithValue("@sekvens", CDec(sekvens))
                Dim dsReader As IBM.Data.DB2.iSeries.iDB2DataReader = Nothing
                dsReader = cmd.ExecuteReader
                Do While dsReader.Read
                    ' The filter names both key columns, so normally at most one row comes back.
                    ' If several do, each overwrites the same object and the last one read
                    ' remains.
                    With Me.SolgtSekvens
                        .Kode = dsReader(0)
                        .Regnr = dsReader(1)
                        .Sekvens = dsReader(2)
                        .SolgtAv = dsReader(3)
                        .SolgtDato = dsReader(4)
                        .InnbytteRegnr = dsReader(5)
                        .RegistrertDato = dsReader(6)
                        .KjoperKode = dsReader(7)
                        .BetalingsBetingelse = dsReader(8)
                        .Forsikringselskap = dsReader(9)
                        .LovetLevertDato = dsReader(10)
                        .EkstrautstyrLevert = dsReader(11)
                        .FakturaKode = dsReader(12)
                        .Kontraktnr = dsReader(13)
                        .KontraktDato = dsReader(14)
                        .KontraktKundenr = dsReader(15)
                        .KommisjonFakturanr = dsReader(16)
                        .KommisjonDato = dsReader(17)
                        .KommisjonFakturaKundenr = dsReader(18)
                        .Fakturanr = dsReader(19)
                        .FakturaDato = dsReader(20)
                        .FakturaKundenr = dsReader(21)
                        .Kreditnotanr = dsReader(22)
                        .KreditnotaDato = dsReader(23)
                        .KreditnotaKundenr = dsReader(24)
                        .Innbyttkode = dsReader(25)
                        .Status = dsReader(26)
                        .SisteForfall = dsReader(27)
                        .KmstandVedLevering = dsReader(28)
                        .Fakturatype = dsReader(29)
                        .Salgsted = dsReader(30)
                        .InnbytteRegnrSekvens = dsReader(31)
                    End With
                Loop
                dsReader.Close()
                dsReader = Nothing
            End Using

            Return retur
        End Function

        ''' <summary>
        ''' Loads one stock sequence, chosen by regnr and sequence number, into this instance's
        ''' LagerSekvens property. Me.LagerSekvens must not be Nothing. When no row matches, the
        ''' property keeps its earlier values.
        ''' </summary>
        Public Function HentLagerSekvens(ByVal regnr As String, ByVal sekvens As String, ByVal server As Server) As String
            Dim retur As String = ""
            ' Unlike HentTidligereLagersekvenser, this lists the BLAG columns explicitly, reads
            ' through the read library settings and does not join BKOD. For that reason no seller
            ' name is filled here.
            Dim sql As String = "select lkodfb,lregfb,lseqfb,llstfb,laslfb,lbfifb,lbdifb,lfpufb,lflifb,lfnifb,lfidfb,lidtfb,ltdtfb,ltntfb,lrtdfb,lrasfb,lskifb,lkkdfb,llokfb,lfprfb,lsmdfb,ladtfb,lafnfb,labdfb,lpdtfb,linpfb,linbfb,lb01fb,lb02fb,lb03fb,lb04fb,lb05fb,lb06fb,lb07fb,lb08fb,lb09fb from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BLAG"" where lregfb=@regnr and lseqfb=@sekvens"

            ' Using disposes the command when the block ends. The reader is closed separately
            ' below.
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.CommandText = sql
                cmd.Connection = server.Connection
                cmd.Parameters.AddWithValue("@regnr", If(regnr, ""))
                ' CDec throws for text that is not numeric, before any database access.
                cmd.Parameters.AddWithValue("@sekvens", CDec(sekvens))
                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = Nothing
                dr = cmd.ExecuteReader
                Do While dr.Read
                    With Me.LagerSekvens
                        ' Columns are looked up by name, which the provider matches
                        ' case-insensitively; that is why the lowercase names here and the
                        ' uppercase ones below both resolve. These values are assigned as read,
                        ' without ToString or Trim.
                        .Kode = dr("lkodfb")
                        .Regnr = dr("lregfb")
                        .Sekvens = dr("lseqfb")
                        .Lagersted = dr("llstfb")
                        .Ansvarlig_selger = dr("laslfb")
                        .BestNrImportor = dr("lbfifb")
                        .BestiltDato = dr("lbdifb")
                        ' The same reordering as in HentTidligereLagersekvenser: a six-character
                        ' "ABCDEF" becomes "EFABCD", and any other length becomes "".
                        If dr("lfpufb").ToString.Trim.Length = 6 Then
                            .ForventetProduksjonsuke = dr("lfpufb").ToString.Trim.Substring(4, 2) & dr("lfpufb").ToString.Trim.Substring(0, 4)
                        Else
                            .ForventetProduksjonsuke = ""
                        End If
                        .ForventetLevertDato = dr("lflifb")
                        .FakturanrImportor = dr("lfnifb")
                        .InngaendeFakturaDato = dr("lfidfb")
                        .AnkommetLagerDato = dr("lidtfb")
                        .FortolletDato = dr("ltdtfb")
                        .Tollnotatnr = dr("ltntfb")
                        .ReservertTilDato = dr("lrtdfb")
                        .ReservertAv = dr("lrasfb")
                        .Status = dr("lskifb")
                        .Klargjoringskode = dr("lkkdfb")
                        .Lokalisering = dr("llokfb")
                        .ForventetSalgspris = dr("lfprfb")
                        .SalgsmeldingSendDato = dr("lsmdfb")
                        .AvgittDato = dr("ladtfb")
                        .AvgittTilForhandlernr = dr("lafnfb")
                        .AvbestiltDato = dr("labdfb")
                        .ProdusertDato = dr("lpdtfb")

                        ' The price and extra-charge columns are the only ones here turned to
                        ' trimmed text. LB01FB goes to Engangsavgift, and LB02FB to LB09FB go to
                        ' Ekstra1 to Ekstra8.
                        .Innpris = dr("linpfb").ToString.Trim
                        .BonusFraImportor = dr("LINBFB").ToString.Trim
                        .Engangsavgift = dr("LB01FB").ToString.Trim
                        .Ekstra1 = dr("LB02FB").ToString.Trim
                        .Ekstra2 = dr("LB03FB").ToString.Trim
                        .Ekstra3 = dr("LB04FB").ToString.Trim
                        .Ekstra4 = dr("LB05FB").ToString.Trim
                        .Ekstra5 = dr("LB06FB").ToString.Trim
                        .Ekstra6 = dr("LB07FB").ToString.Trim
                        .Ekstra7 = dr("LB08FB").ToString.Trim
                        .Ekstra8 = dr("LB09FB").ToString.Trim

                    End With
                Loop
                ' This Close runs only if the loop finishes without an exception, since there is
                ' no Finally here.
                dr.Close()
                dr = Nothing

            End Using

            Return retur
        End Function
    End Class
End Class
