' Reads and updates vehicle register data on DB2 for i through the iDB2 provider, as part of the
' nested Bil class. HentOpplysninger loads the main vehicle row, with joined code texts and
' customer names, into Opplysninger. It then uses the current stock and sale sequence numbers it
' just read to fetch one stock row into LagerSekvens and one sale row into SolgtSekvens.
' OppdaterSistRegdato reads Opplysninger.Regnr, so that value must already be filled in, for
' example by HentOpplysninger. It finds the highest sale sequence for that registration and writes
' a date onto that sale row. All commands run on the connection of the passed Iseries.Server, with
' table names built from SystemSettings.
Imports IBM.Data.DB2.iSeries

Partial Public Class Biladministrasjon


    Partial Class Bil

        ''' <summary>
        ''' Writes the date as an eight-digit number into srgdfb on the sale row with the highest
        ''' sseqfb for Opplysninger.Regnr. It also overwrites Opplysninger.SolgtSekvensGjeldende
        ''' with that highest sequence. Any exception is shown in a message box and is not passed to
        ''' the caller.
        ''' </summary>
        Public Sub OppdaterSistRegdato(ByVal dato As Date, ByVal server As Iseries.Server)

            ' The name ends with Chr(34), a closing double quote for a delimited table identifier,
            ' so LibPath must supply the matching opening part.
            Dim SolgtLib As String = SystemSettings.LibPath & ".BSLG" & Chr(34)
            Dim LagerLib As String = SystemSettings.LibPath & ".BREG" & Chr(34)

            Try

                ' Assigning Integer date parts to String variables converts them implicitly. Month
                ' and day are then zero-padded to two characters so the concatenation sorts and
                ' compares as yyyymmdd.
                Dim year As String = dato.Year
                Dim month As String = dato.Month
                Dim day As String = dato.Day


                If month.Length = 1 Then month = "0" & month
                If day.Length = 1 Then day = "0" & day

                ' Example: 5 March 2024 gives "2024" & "03" & "05" = "20240305", which is
                ' implicitly converted to the Integer 20240305.
                Dim datoen As Integer = year & month & day


                Using DBCommand As New iDB2Command
                    ' MAX returns one row even when no sale rows match. In that case the value is
                    ' NULL, and ToString on it yields "", which the check below treats as no sale.
                    DBCommand.CommandText = "select max(sseqfb) as sekvens from " & SolgtLib & " where sregfb=@regnr"
                    DBCommand.Parameters.AddWithValue("@regnr", If(Opplysninger.Regnr, ""))
                    DBCommand.Connection = server.Connection

                    Dim DBReader As iDB2DataReader = DBCommand.ExecuteReader

                    If DBReader.Read Then
                        ' The trimmed text of the maximum is kept as the current sale sequence and
                        ' is spliced into the update below.
                        Opplysninger.SolgtSekvensGjeldende = DBReader("sekvens").ToString.Trim
                    End If
                    ' The reader is closed before the same command object is given new text and
                    ' executed again.
                    DBReader.Close() : DBReader = Nothing

                    ' The update is composed only for a non-empty, non-zero sequence. It reuses
                    ' the @regnr parameter already bound to the command, while the date and
                    ' sequence go in as literal text.
                    If Not Opplysninger.SolgtSekvensGjeldende = "" AndAlso Not Opplysninger.SolgtSekvensGjeldende = "0" Then
                        DBCommand.CommandText = "update " & SolgtLib & " set srgdfb =" & datoen & " where sregfb=@regnr and sseqfb=" & Opplysninger.SolgtSekvensGjeldende
                    End If

                    ' This runs whatever text the command holds at this point: the update when the
                    ' condition above held, otherwise the original select.
                    DBCommand.ExecuteNonQuery()
                End Using

            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Adds up every HBELFB amount in the history table whose type code is 'BC' for the given
        ''' registration and stock sequence. When no rows match, the result is "0".
        ''' </summary>
        Private Function HentInnPrisFraHistorikk(ByVal regnr As String, ByVal lagersekvens As String, ByVal server As Iseries.Server) As String

            Dim innpris As Double = 0.0

            ' Unlike OppdaterSistRegdato, the table name here is built from Sql_Read_Lib plus a
            ' quoted prefix and table suffix.
            Dim SQL As String = "select HBELFB belop from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BHST" & Chr(34) & " where HTKDFB = 'BC' and HREGFB= @regnr and HSNLFB = @lagersekvens"
            Using DBCommand As New iDB2Command

                DBCommand.CommandText = SQL
                DBCommand.Parameters.AddWithValue("@regnr", If(regnr, ""))
                DBCommand.Parameters.AddWithValue("@lagersekvens", If(lagersekvens, ""))
                DBCommand.Connection = server.Connection
                Dim DBReader As iDB2DataReader = DBCommand.ExecuteReader

                Do While DBReader.Read
                    ' CDbl on a NULL amount throws. There is no Try in this method, so the error
                    ' reaches the caller.
                    innpris += CDbl(DBReader("belop"))
                Loop

                DBReader.Close() : DBReader = Nothing
            End Using

            ' Double.ToString uses the current culture. For example, rows of 100000 and 2500.5
            ' give "102500.5" or "102500,5", depending on that culture.
            Return innpris.ToString
        End Function

        ''' <summary>
        ''' Fills Opplysninger from the vehicle register, then LagerSekvens and SolgtSekvens from
        ''' the sequences read there. The returned string is never assigned, so callers get "". The
        ''' data comes back only through these three members.
        ''' </summary>
        Public Function HentOpplysninger(ByVal regnr As String, ByVal server As Iseries.Server) As String

            Dim info As String = ""

            ' BREG is left-joined to the code table three times: type 'B' for exterior colour,
            ' type 'M' for interior colour and type 'A' for model code text. It is joined to the
            ' customer table four times, for owner, user, payer and leaser, excluding rows whose
            ' rkodfr is 'U'. It is also joined to the sale row at bsssfb. ifnull turns a missing
            ' code or name into "".
            Dim ReturnText As String = "select bkodfb, ifnull(bkod.xtxtfb,'') modellkodetekst, ifnull(fargekodeU.xtxtfb,'') fargekode_u, ifnull(fargekodeI.xtxtfb,'') fargekode_i, bregfb,benrfb,bdnrfb,bbnrfb,bcnrfb,bvolfb,bmnrfb,bgarfb,bathfb,bbtpfb,bbkdfb,befifb,bchnfb,bmkdfb,bmk2fb,bmbtfb,bmb2fb,bkmsfb,bbkmfb,brrnfb,brsnfb,bgumfb,bfrgfb,bmarfb,bnnrfb,bsvbfb,bbdtfb,bsvkfb,bfskfb,bsakfb,bklbfb,bavufb,binrfb,bfkufb,bfkifb,btgkfb,bmrkfb,bfslfb,bfktfb,baukfb,bslsfb,bsssfb,bsmsfb,bbk1fb,bbk2fb,bbk3fb,bbk4fb,bbk5fb,bskdfb,bsaafb,bniafb,bdssfb,biocfb,bsopfb,bbevfb,bvktfb,bbrnfb,bbsnfb,bkvtfb,bldufb,bgkvfb,bpkofb,bpkufb,bklkfb,bklsfb,bksdfb, bvkdfb, " & _
                    "ifnull(eier.rnvnfr,'') kundenavn_eier, ifnull(bruker.rnvnfr,'') kundenavn_bruker, ifnull(betaler.rnvnfr,'') kundenavn_betaler, ifnull(leaser.rnvnfr,'') kundenavn_leaser, srgdfb from " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BREG" & Chr(34) & " LEFT OUTER JOIN " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD" & Chr(34) & " fargekodeU ON fargekodeU.XKEYFB=BFKUFB and fargekodeU.XTYPFB='B' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD" & Chr(34) & " fargekodeI ON fargekodeI.XKEYFB=BFKIFB and fargekodeI.XTYPFB='M' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " eier ON eier.rktofr=benrfb and eier.rkodfr <> 'U' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " bruker ON bruker.rktofr=bbnrfb and bruker.rkodfr <> 'U' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " betaler ON betaler.rktofr=bcnrfb and betaler.rkodfr <> 'U' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".RESK" & Chr(34) & " leaser ON leaser.rktofr=bdnrfb and leaser.rkodfr <> 'U' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD" & Chr(34) & " bkod ON bkod.xkeyfb=bmkdfb and bkod.xtypfb='A' LEFT OUTER JOIN " & _
                    SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BSLG" & Chr(34) & " bslg ON bslg.sregfb=bregfb and bslg.sseqfb=bsssfb where bregfb=@regnr"
            Using DBCommand As New iDB2Command

                'hent opplysninger fra front tabell
                DBCommand.CommandText = ReturnText
                ' If(regnr, "") binds an empty string instead of Nothing, so a null argument
                ' simply matches no rows.
                DBCommand.Parameters.AddWithValue("@regnr", If(regnr, ""))
                DBCommand.Connection = server.Connection
                Dim DBReader As iDB2DataReader = DBCommand.ExecuteReader
                Try
                    ' Each row overwrites all fields. If a join yields several rows for one
                    ' registration, the values from the last row read are kept.
                    Do While DBReader.Read
                        With Opplysninger
                            ' This method only ever sets Finnes and Utmeldt to True. When no row
                            ' is found, or bkodfb is not "U", they keep whatever value they had
                            ' before.
                            .Finnes = True
                            If DBReader("bkodfb").ToString.Trim = "U" Then
                                .Utmeldt = True
                            End If
                            .Regnr = DBReader("bregfb")
                            .Kundenr_eier = DBReader("benrfb")
                            .Kundenavn_eier = DBReader("kundenavn_eier")
                            .Kundenr_leaser = DBReader("bdnrfb")
                            .Kundenavn_leaser = DBReader("kundenavn_leaser")
                            .Kundenr_bruker = DBReader("bbnrfb")
                            .Kundenavn_bruker = DBReader("kundenavn_bruker")
                            .Kundenr_betaler = DBReader("bcnrfb")
                            .Kundenavn_betaler = DBReader("kundenavn_betaler")
                            .Motorvolum = DBReader("bvolfb")
                            .Motornr = DBReader("bmnrfb")
                            .Geartype = DBReader("bgarfb")
                            .Drivhjulskode = DBReader("bathfb")
                            .Biltype = DBReader("bbtpfb")
                            .Bilkode = DBReader("bbkdfb")
                            .utstyr_fra_imp = DBReader("befifb")
                            .Chassisnr = DBReader("bchnfb")
                            .Modellkode = DBReader("bmkdfb")
                            .Modellbetegnelse = DBReader("bmbtfb")
                            .Modellkodetekst = DBReader("modellkodetekst")
                            .Teknisk_modellkode = DBReader("bmk2fb")
                            .Teknisk_modellbetegnelse = DBReader("bmb2fb")
                            .Siste_kmstand = DBReader("bkmsfb")
                            .Dekkdimensjon = DBReader("bgumfb")
                            .Forste_regdato = DBReader("bfrgfb")
                            ' srgdfb comes from the joined sale row at bsssfb. It is the same column
                            ' that OppdaterSistRegdato writes. With no sale row it is empty.
                            .Siste_regdato = DBReader("srgdfb").ToString
                            .Aarsmodell = DBReader("bmarfb")
                            .Nokkelnr = DBReader("bnnrfb")
                            .Siste_verkstedbesok = DBReader("bsvbfb")
                            .Serviceavtalekode = DBReader("bsakfb")
                            .Leasingkode = DBReader("bklbfb")
                            .Serviceavtale_til_dato = DBReader("bavufb")
                            ' The stored value "10101" is shown as an empty date here, and the
                            ' same is done for Leasing_utlopsdato below.
                            If .Serviceavtale_til_dato = "10101" Then .Serviceavtale_til_dato = ""
                            .Internnr = DBReader("binrfb")
                            .Utv_farge = DBReader("bfkufb")
                            .Utv_farge_tekstFraKode = DBReader("fargekode_u")
                            .Innv_farge = DBReader("bfkifb")
                            .Innv_farge_tekstFraKode = DBReader("fargekode_i")
                            .Typegodkjennelse = DBReader("btgkfb")
                            .Bilmerke = DBReader("bmrkfb")
                            .Forsikringsselskap = DBReader("bfslfb")
                            ' These two sequence numbers decide whether the stock and sale lookups
                            ' below run, and which rows they read.
                            .LagerSekvensGjeldende = DBReader("bslsfb")
                            .SolgtSekvensGjeldende = DBReader("bsssfb")
                            .Brukerkode_1 = DBReader("bbk1fb")
                            .Brukerkode_2 = DBReader("bbk2fb")
                            .Brukerkode_3 = DBReader("bbk3fb")
                            .Brukerkode_4 = DBReader("bbk4fb")
                            .Brukerkode_5 = DBReader("bbk5fb")
                            .Statuskode = DBReader("bskdfb")
                            .Vekt = DBReader("bvktfb")
                            .Servicetabellkode = DBReader("bkvtfb")
                            .Leasing_utlopsdato = DBReader("bldufb")
                            If .Leasing_utlopsdato = "10101" Then .Leasing_utlopsdato = ""
                            .Gjenjkopsverdi = DBReader("bgkvfb")
                            .PrisKmOverkjort = DBReader("bpkofb")
                            .PrisKmUnderkjort = DBReader("bpkufb")
                            .Klassifiseringskode_EU = DBReader("bklkfb")
                            .Innkallingskode = DBReader("bklsfb")
                            .PKKGjort = DBReader("bksdfb")
                            .LeasingVerdikode = DBReader("bvkdfb")

                        End With
                    Loop
                Finally
                    ' The first reader is closed in Finally so the command can be reused for the
                    ' next query even if a field assignment throws.
                    DBReader.Close()
                End Try

                ' When the vehicle row gave a stock sequence, exactly that row is read from BLAG.
                ' CInt makes a non-numeric sequence throw before the query is run.
                If Not Opplysninger.LagerSekvensGjeldende.Trim = "" Then

                    'hent opplysninger fra lagersekvens
                    ReturnText = "select lkodfb,lregfb,lseqfb,llstfb,laslfb,lbfifb,lbdifb,lfpufb,lflifb,lfnifb,lfidfb,lidtfb,ltdtfb,ltntfb,lrtdfb,lrasfb,lskifb,lkkdfb,llokfb,lfprfb,lsmdfb,ladtfb,lafnfb,labdfb,lpdtfb,linpfb,linbfb,lb01fb,lb02fb,lb03fb,lb04fb,lb05fb,lb06fb,lb07fb,lb08fb,lb09fb from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BLAG" & Chr(34) & " where lregfb=@regnr and lseqfb=" & CInt(Opplysninger.LagerSekvensGjeldende)

                    DBCommand.CommandText = ReturnText
                    ' The old parameter list is cleared and @regnr is bound again. The value comes
                    ' from the Regnr read back from the database, not from the method argument.
                    DBCommand.Parameters.Clear()
                    DBCommand.Parameters.AddWithValue("@regnr", If(Opplysninger.Regnr, ""))
                    DBReader = DBCommand.ExecuteReader

                    Do While DBReader.Read
                        With LagerSekvens
                            .Kode = DBReader("lkodfb")
                            .Regnr = DBReader("lregfb")
                            .Sekvens = DBReader("lseqfb")
                            .Lagersted = DBReader("llstfb")
                            .Ansvarlig_selger = DBReader("laslfb")
                            .BestNrImportor = DBReader("lbfifb")
                            .BestiltDato = FormaterDatostring(DBReader("lbdifb"))
                            ' A six-character value has its last two characters moved in front of
                            ' its first four, so "202415" becomes "152024". Any other length gives
                            ' "".
                            If DBReader("lfpufb").ToString.Trim.Length = 6 Then
                                .ForventetProduksjonsuke = DBReader("lfpufb").ToString.Trim.Substring(4, 2) & DBReader("lfpufb").ToString.Trim.Substring(0, 4)
                            Else
                                .ForventetProduksjonsuke = ""
                            End If
                            .ForventetLevertDato = FormaterDatostring(DBReader("lflifb"))
                            .FakturanrImportor = DBReader("lfnifb")
                            .InngaendeFakturaDato = FormaterDatostring(DBReader("lfidfb"))
                            .AnkommetLagerDato = FormaterDatostring(DBReader("lidtfb"))
                            .FortolletDato = FormaterDatostring(DBReader("ltdtfb"))
                            .Tollnotatnr = DBReader("ltntfb")
                            .ReservertTilDato = FormaterDatostring(DBReader("lrtdfb"))
                            .ReservertAv = DBReader("lrasfb")
                            .Status = DBReader("lskifb")
                            .Klargjoringskode = DBReader("lkkdfb")
                            .Lokalisering = DBReader("llokfb")
                            .ForventetSalgspris = DBReader("lfprfb")
                            .SalgsmeldingSendDato = FormaterDatostring(DBReader("lsmdfb"))
                            .AvgittDato = FormaterDatostring(DBReader("ladtfb"))
                            .AvgittTilForhandlernr = DBReader("lafnfb")
                            .AvbestiltDato = FormaterDatostring(DBReader("labdfb"))
                            .ProdusertDato = FormaterDatostring(DBReader("lpdtfb"))
                            ' The price and amount columns are kept as trimmed strings, not as
                            ' numbers.
                            .Innpris = DBReader("linpfb").ToString.Trim
                            .BonusFraImportor = DBReader("LINBFB").ToString.Trim
                            .Engangsavgift = DBReader("LB01FB").ToString.Trim
                            .Ekstra1 = DBReader("LB02FB").ToString.Trim
                            .Ekstra2 = DBReader("LB03FB").ToString.Trim
                            .Ekstra3 = DBReader("LB04FB").ToString.Trim
                            .Ekstra4 = DBReader("LB05FB").ToString.Trim
                            .Ekstra5 = DBReader("LB06FB").ToString.Trim
                            .Ekstra6 = DBReader("LB07FB").ToString.Trim
                            .Ekstra7 = DBReader("LB08FB").ToString.Trim
                            .Ekstra8 = DBReader("LB09FB").ToString.Trim

                        End With
                    Loop

                    DBReader.Close()

                End If


                ' The sale row is chosen by bsssfb from the vehicle row. That can differ from the
                ' highest sequence that OppdaterSistRegdato updates.
                If Not Opplysninger.SolgtSekvensGjeldende.Trim = "" Then

                    'hent opplysninger fra solgtsekvens
                    ReturnText = "select skodfb,sregfb,sseqfb,ssasfb,ssdtfb,sibnfb,srgdfb,skjkfb,sbbkfb,sfslfb,slldfb,sexkfb,sfkdfb,sktnfb,skdtfb,sfknfb,skfnfb,smdtfb,skokfb,sefnfb,sedtfb,sfakfb,sknnfb,sndtfb,skrkfb,sinbfb,sskifb,ssfffb,skvlfb,sftpfb,ssstfb,sibsfb from " & SystemSettings.Sql_Read_Lib & "." & Chr(34) & SystemSettings.Sql_Read_Lib_Prefix & ".BSLG" & Chr(34) & " where sregfb=@regnr and sseqfb=" & Opplysninger.SolgtSekvensGjeldende

                    DBCommand.CommandText = ReturnText
                    DBCommand.Parameters.Clear()
                    DBCommand.Parameters.AddWithValue("@regnr", If(Opplysninger.Regnr, ""))
                    DBReader = DBCommand.ExecuteReader

                    Do While DBReader.Read
                        With SolgtSekvens
                            ' Fields are read by position, so indices 0 to 31 must stay in the
                            ' same order as the column list of the select above.
                            .Kode = DBReader(0)
                            .Regnr = DBReader(1)
                            .Sekvens = DBReader(2)
                            .SolgtAv = DBReader(3)
                            .SolgtDato = DBReader(4)
                            .InnbytteRegnr = DBReader(5)
                            .RegistrertDato = DBReader(6)
                            .KjoperKode = DBReader(7)
                            .BetalingsBetingelse = DBReader(8)
                            .Forsikringselskap = DBReader(9)
                            .LovetLevertDato = DBReader(10)
                            .EkstrautstyrLevert = DBReader(11)
                            .FakturaKode = DBReader(12)
                            .Kontraktnr = DBReader(13)
                            .KontraktDato = DBReader(14)
                            .KontraktKundenr = DBReader(15)
                            .KommisjonFakturanr = DBReader(16)
                            .KommisjonDato = DBReader(17)
                            .KommisjonFakturaKundenr = DBReader(18)
                            .Fakturanr = DBReader(19)
                            .FakturaDato = DBReader(20)
                            .FakturaKundenr = DBReader(21)
                            .Kreditnotanr = DBReader(22)
                            .KreditnotaDato = DBReader(23)
                            .KreditnotaKundenr = DBReader(24)
                            .Innbyttkode = DBReader(25)
                            .Status = DBReader(26)
                            .SisteForfall = DBReader(27)
                            .KmstandVedLevering = DBReader(28)
                            .Fakturatype = DBReader(29)
                            .Salgsted = DBReader(30)
                            .InnbytteRegnrSekvens = DBReader(31)
                        End With
                    Loop

                    DBReader.Close()

                End If

                ' Every reader has been closed by now. The command itself is disposed when the
                ' Using block ends.
                DBReader = Nothing
            End Using

            Return info
        End Function

    End Class

End Class
