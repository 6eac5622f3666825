' Reads and writes vehicle invoicing data in a DB2 for i database through the iDB2 provider. It
' covers a conversion-fee lookup, reading and updating a trade-in vehicle's stock row, and three
' queries that map one invoice header plus its sum line into a BilFaktura. Each database method
' runs its command on server.Connection but never opens or closes that connection, so the caller
' must pass one that is already open. Table names are built from SystemSettings.LibPath or
' SystemSettings.Sql_Write_Lib, and values go in as named parameters. The trade-in read and update
' share one date format: a yyyymmdd number, with 0 meaning no date.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Namespace Fakturering
Partial Public Class BilFakturering

    ''' <summary>
    ''' Looks up the omrkr amount for a class, weight and model year in OMREGAVG. It returns 0 when
    ''' no row matches.
    ''' </summary>
    Public Shared Function HentOmregpris(ByVal klasse As String, ByVal vekt As Integer, ByVal aarsmodell As Integer, ByVal server As RentaTec.Iseries.Server) As Integer
        ' Despite its name this is an Integer. Its starting 0 is the result whenever the reader
        ' finds no row.
        Dim strOmregningsprosent As Integer = 0
        Dim OMREGAVG As String = SystemSettings.Sql_Write_Lib + ".OMREGAVG"

        ' Weight must fall in the half-open range omrverdi1 < vekt <= omrverdi2, so with bands
        ' 0–1500 and 1500–2000 a weight of 1500 falls only in the first. The year test needs
        ' omraar2 <= aarsmodell <= omraar1, so omraar2 is the lower bound here and omraar1 the
        ' upper.
        Dim strSQL As String = "select omrkr from " & OMREGAVG & " where omrklasse=@klasse and (omrverdi1 < @vekt1 and omrverdi2 >= @vekt2) " & _
                               " and (omraar2 <= @aar1 and omraar1 >= @aar2)"

        Using iDB2Command = New iDB2Command
            iDB2Command.CommandText = strSQL
            iDB2Command.Connection = server.Connection
            iDB2Command.Parameters.AddWithValue("@klasse", klasse)
            ' Each placeholder gets its own parameter, which is why vekt and aarsmodell are each
            ' added twice under different names.
            iDB2Command.Parameters.AddWithValue("@vekt1", vekt)
            iDB2Command.Parameters.AddWithValue("@vekt2", vekt)
            iDB2Command.Parameters.AddWithValue("@aar1", aarsmodell)
            iDB2Command.Parameters.AddWithValue("@aar2", aarsmodell)
            Dim objItemReader As iDB2DataReader = iDB2Command.ExecuteReader

            ' Only the first row is read. The SQL has no ORDER BY, so if ranges overlap, the
            ' database's row order decides which omrkr is returned.
            If objItemReader.Read Then
                strOmregningsprosent = objItemReader.Item("omrkr")
            End If

            objItemReader.Close()
            objItemReader = Nothing
        End Using

        Return strOmregningsprosent

    End Function

    ''' <summary>
    ''' Flips the sign of a number held as text. Spaces are stripped either way, so "1 000" becomes
    ''' "-1000" and "- 250" becomes "250".
    ''' </summary>
    Private Shared Function SnuFortegn(ByVal verdi As String) As String
        Dim strReturn As String = ""
        ' A minus sign anywhere in the text counts, and every minus is removed, not just a leading
        ' one.
        If verdi.Contains("-") Then
            Dim strPositivVerdi As String = verdi.Trim.Replace(" ", "").Replace("-", "")
            strReturn = strPositivVerdi
        Else
            ' No numeric check is made, so an empty or blank input comes back as just "-".
            Dim strNegativVerdi As String = "-" + verdi.Trim.Replace(" ", "")
            strReturn = strNegativVerdi
        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' Loads one BLAG stock row, keyed by registration number and stock sequence, into an
    ''' InnbytteKjoretoyInfo. It returns Nothing when no row matches, so callers must test for
    ''' Nothing before use.
    ''' </summary>
    Public Shared Function HentInnbytteKjoretoyInfo(ByVal regnr As String, ByVal lagersekvens As String, ByVal server As RentaTec.Iseries.Server) As InnbytteKjoretoyInfo

        Dim innbytteKjoretoyInfo As New InnbytteKjoretoyInfo
        ' The trailing Chr(34) closes a double-quoted table name, so LibPath must supply the
        ' opening quote for the SQL to parse.
        Dim strBLAG As String = SystemSettings.LibPath + ".BLAG" + Chr(34)
        Dim strLagerdato As String

        ' The aliases give the reader stable names. The lidtfb date comes back as a yyyymmdd
        ' number and is parsed below.
        Dim strSQL As String = "select lidtfb lagerdato, linpfb innpris, lb02fb takstpris, lfprfb salgspris, lkkdfb klargjoringskode," & _
                               " laslfb selgernr from " & strBLAG & " where lregfb=@regnr and lseqfb=@lagersekvens"

        Using iDB2Command = New iDB2Command
            iDB2Command.CommandText = strSQL
            iDB2Command.Connection = server.Connection
            iDB2Command.Parameters.AddWithValue("@regnr", regnr)
            iDB2Command.Parameters.AddWithValue("@lagersekvens", lagersekvens)
            Dim objItemReader As iDB2DataReader = iDB2Command.ExecuteReader

            If objItemReader.Read Then
                With innbytteKjoretoyInfo
                    .AnsvarligSelgernr = objItemReader.Item("selgernr")
                    .Innpris = objItemReader.Item("innpris")
                    .Klargjoringskode = objItemReader.Item("klargjoringskode")
                    ' The date is read as text so its digits can be sliced: the first four are the
                    ' year, the next two the month and the last two the day.
                    strLagerdato = objItemReader.Item("lagerdato").ToString

                    ' A stored 0 means no date, and Lagerdato is left as Nothing.
                    ' OppdaterInnbytteKjoretoyInfo writes 0 back for that same case.
                    If strLagerdato <> "0" Then
                        .Lagerdato = New DateTime(strLagerdato.Substring(0, 4), strLagerdato.Substring(4, 2), strLagerdato.Substring(6, 2))
                    Else
                        .Lagerdato = Nothing
                    End If

                    ' Regnr and Sekvens are copied from the arguments, not read from the row, so
                    ' the object keeps the exact key it was loaded with for a later update.
                    .Regnr = regnr
                    .Salgspris = objItemReader.Item("salgspris")
                    .Sekvens = lagersekvens
                    .Takstpris = objItemReader.Item("takstpris")
                End With

            Else
                ' Discards the object built above, so a missing row shows up to callers as Nothing
                ' rather than as empty properties.
                innbytteKjoretoyInfo = Nothing
            End If

            objItemReader.Close()
            objItemReader = Nothing
        End Using

        Return innbytteKjoretoyInfo

    End Function


    ''' <summary>
    ''' Writes back lidtfb, linpfb, lb02fb and laslfb. The other properties are ignored. A key that
    ''' matches no row changes nothing and raises no error.
    ''' </summary>
    Public Shared Sub OppdaterInnbytteKjoretoyInfo(ByVal innbytteKjoretoyInfo As InnbytteKjoretoyInfo, ByVal server As RentaTec.Iseries.Server)
        ' Builds the same quoted BLAG name as the read method, so both address the same table.
        Dim strBLAG As String = SystemSettings.LibPath + ".BLAG" + Chr(34)
        Dim strLagerdato As String
        Dim intLagerdato As Integer
        ' The date parts are taken as strings so month and day can be zero-padded and joined into
        ' an eight-digit yyyymmdd value.
        Dim strAAR As String = innbytteKjoretoyInfo.Lagerdato.Year
        Dim strMND As String = innbytteKjoretoyInfo.Lagerdato.Month
        Dim strDAG As String = innbytteKjoretoyInfo.Lagerdato.Day

        ' Padding keeps the layout fixed. Month 3 and day 7 become "03" and "07", so the year plus
        ' "0307" gives eight digits, matching what HentInnbytteKjoretoyInfo slices apart.
        If strMND.Length = 1 Then strMND = "0" & strMND
        If strDAG.Length = 1 Then strDAG = "0" & strDAG
        ' An empty Lagerdato is stored as 0, the value the read method turns back into Nothing.
        ' The padded parts built above are then ignored.
        If innbytteKjoretoyInfo.Lagerdato = Nothing Then
            intLagerdato = 0
        Else
            intLagerdato = strAAR & strMND & strDAG
        End If
        ' Decimal commas become dots, so "12500,50" is sent as "12500.50".
        Dim strInnpris As String = innbytteKjoretoyInfo.Innpris.Replace(",", ".")
        Dim strTakstpris As String = innbytteKjoretoyInfo.Takstpris.Replace(",", ".")
        Dim strSelgernr As String = innbytteKjoretoyInfo.AnsvarligSelgernr
        Dim strRegnr As String = innbytteKjoretoyInfo.Regnr
        Dim strSekvens As String = innbytteKjoretoyInfo.Sekvens

        ' The WHERE clause uses the Regnr and Sekvens stored on the object as the key, so those
        ' two must still hold the values the row was read with.
        Dim strSQL As String = "update " & strBLAG & " set lidtfb=@lagerdato,linpfb=" & _
        "@innpris,lb02fb=@takstpris,laslfb=@selgernr where lregfb=@regnr and lseqfb=@sekvens"


        Using iDB2Command = New iDB2Command
            iDB2Command.CommandText = strSQL
            iDB2Command.Connection = server.Connection
            iDB2Command.Parameters.AddWithValue("@lagerdato", intLagerdato)
            iDB2Command.Parameters.AddWithValue("@innpris", strInnpris.Trim)
            iDB2Command.Parameters.AddWithValue("@takstpris", strTakstpris.Trim)
            iDB2Command.Parameters.AddWithValue("@selgernr", strSelgernr.Trim)
            iDB2Command.Parameters.AddWithValue("@regnr", strRegnr)
            iDB2Command.Parameters.AddWithValue("@sekvens", strSekvens)
            iDB2Command.ExecuteNonQuery()

        End Using

    End Sub

    ''' <summary>
    ''' Finds an invoice by invoice number and order type ("F" unless told otherwise). It returns a
    ''' new BilFaktura with unset properties when nothing matches.
    ''' </summary>
    Public Function HentFakturanr(ByVal fakturanr As String, ByVal server As RentaTec.Iseries.Server, Optional otype As String = "F") As BilFaktura

        ' Despite the variable names, the header comes from BHHD and the sum lines from BHDT. Both
        ' are quoted names from LibPath.
        Dim strSALPH As String = SystemSettings.LibPath + ".BHHD" + Chr(34)
        Dim strSALPT As String = SystemSettings.LibPath + ".BHDT" + Chr(34)
        Dim BILFAKTINF As String = SystemSettings.Sql_Write_Lib + ".BILFAKTINF"

        Dim objBilFaktura As New BilFaktura

        ' Header columns (p…) join the sum line whose sequence equals the header's psqtfb,
        ' skipping lines coded 'U'. The left join keeps invoices that have no BILFAKTINF row;
        ' their betalingskode and avdelingtxt then read as empty text. bfonr is cast to dec(7) so
        ' it can be compared with ponrfb.
        Dim strSQL As String = "select pkodfb kode,ptypfb type,ponrfb ordrenr,pregfb regnr,pknrfb kundenr,pvadfb vareadrkode,psnrfb selgernr,pmvafb mvakode,prekfb rekvnr,pfdtfb fakturadato," & _
                               "pfnrfb fakturanr,psknfb salgskanal,ptlffb telefon,pstsfb status,pslqfb sekvens,pqutfb fjernetdbiq,plnrfb lagernr,pitpfb internkode,pslsfb lagersekvens,psssfb salgsekvens," & _
                               "podtfb ordredato,psqsfb dbiq001,psqtfb sumlinjesekvens,pftpfb fakturatype,phonfb hovedordrenr,pbbkfb betalingsmetode,psstfb salgsted,pibnfb innbytteregnr," & _
                               "pbkdfb bilkode,pffdfb forfallsdato,pb01fb bilpris,pb02fb engangsavgift,pb03fb bf03," & _
                               "pb04fb bf04,pb05fb bf05,pb06fb bf06,pb07fb bf07,pb08fb bf08,pb09fb bf09,pb10fb bf10,pftpfb ordrekategori, " & _
                               "qntofb sl_netto, qmvbfb sl_mvabelop, qtotfb sl_totalbelop, qgrlfb sl_mvagrunnlag, qorefb sl_oreavrunding, qfgrfb sl_faktiskmvagrunnlag, bfbetmet betalingskode, bfavdtxt avdelingtxt " & _
                               "from " & strSALPH & _
                               " inner join " & strSALPT & " on qonrfb=ponrfb and qseqfb=psqtfb and qkodfb <> 'U' " & _
                               " left join " & BILFAKTINF & " on cast(bfonr as dec (7))=ponrfb " & _
                               "where ptypfb=@otype and pfnrfb=@fakturanr"

        Using iDB2Command = New iDB2Command
            iDB2Command.Connection = server.Connection
            iDB2Command.CommandText = strSQL
            ' Both the type and the number filter the query, so the same invoice number under a
            ' different ptypfb is not found unless otype is given.
            iDB2Command.Parameters.AddWithValue("@otype", otype)
            iDB2Command.Parameters.AddWithValue("@fakturanr", fakturanr)

            Dim objItemReader As iDB2DataReader = iDB2Command.ExecuteReader()

            ' Only the first row is mapped, even if several sum lines or BILFAKTINF rows would
            ' join to the header.
            If objItemReader.Read Then
                With objBilFaktura
                    .Ordretype = objItemReader.Item("type").ToString.Trim
                    .Netto = objItemReader.Item("sl_netto").ToString.Trim
                    .MvaBelop = objItemReader.Item("sl_mvabelop").ToString.Trim
                    .Totalbelop = objItemReader.Item("sl_totalbelop").ToString.Trim
                    .Mvagrunnlag = objItemReader.Item("sl_mvagrunnlag").ToString.Trim
                    .Oreavrunding = objItemReader.Item("sl_oreavrunding").ToString.Trim
                    .FaktiskMvagrunnlag = objItemReader.Item("sl_faktiskmvagrunnlag").ToString.Trim
                    ' Totalbelop is replaced by the total plus the rounding amount, so 1249.55
                    ' with a rounding of 0.45 becomes 1250.00. HentFaktura keeps the raw total
                    ' instead.
                    .Totalbelop = (CDec(.Totalbelop) + CDec(.Oreavrunding)).ToString
                    .Ordrenr = objItemReader.Item("ordrenr").ToString.Trim
                    .Regnr = objItemReader.Item("regnr").ToString.Trim
                    .Kundenr = objItemReader.Item("kundenr").ToString.Trim
                    .Selgernr = objItemReader.Item("selgernr").ToString.Trim
                    .Momskode = objItemReader.Item("mvakode").ToString.Trim
                    .Rekvisisjonsnr = objItemReader.Item("rekvnr").ToString.Trim
                    .Fakturadato = objItemReader.Item("fakturadato").ToString.Trim
                    .Fakturanr = objItemReader.Item("fakturanr").ToString.Trim
                    .Salgskanal = objItemReader.Item("salgskanal").ToString.Trim
                    .Telefonnr = objItemReader.Item("telefon").ToString.Trim
                    .Status = objItemReader.Item("status").ToString.Trim
                    .Lagernr = objItemReader.Item("lagernr").ToString.Trim
                    .SekvensLager = objItemReader.Item("lagersekvens").ToString.Trim
                    .SekvensSalg = objItemReader.Item("salgsekvens").ToString.Trim
                    .Ordredato = objItemReader.Item("ordredato").ToString.Trim
                    .SumlinjeSekvens = objItemReader.Item("sumlinjesekvens").ToString.Trim
                    ' Fakturatype and, further down, Ordrekategori are both filled from pftpfb, so
                    ' the two always hold the same value here.
                    .Fakturatype = objItemReader.Item("fakturatype").ToString.Trim
                    .HovedOrdrenr = objItemReader.Item("hovedordrenr").ToString.Trim
                    .Betalingsmetode = objItemReader.Item("betalingsmetode").ToString.Trim
                    .Salgsted = objItemReader.Item("salgsted").ToString.Trim
                    .Innbytteregnr = objItemReader.Item("innbytteregnr").ToString.Trim
                    .Ordrekategori = objItemReader.Item("ordrekategori").ToString.Trim
                    .Bilkode = objItemReader.Item("bilkode").ToString.Trim
                    .Forfallsdato = objItemReader.Item("forfallsdato").ToString.Trim
                    .Bilpris = objItemReader.Item("bilpris").ToString.Trim
                    .Engangsavgift = objItemReader.Item("engangsavgift").ToString.Trim
                    .Pris3 = objItemReader.Item("bf03").ToString.Trim
                    .Pris4 = objItemReader.Item("bf04").ToString.Trim
                    .Pris5 = objItemReader.Item("bf05").ToString.Trim
                    .Pris6 = objItemReader.Item("bf06").ToString.Trim
                    .Pris7 = objItemReader.Item("bf07").ToString.Trim
                    .Pris8 = objItemReader.Item("bf08").ToString.Trim
                    .Pris9 = objItemReader.Item("bf09").ToString.Trim
                    .Pris10 = objItemReader.Item("bf10").ToString.Trim
                    .AvdelingTxt = objItemReader.Item("avdelingtxt").ToString.Trim
                    .BetalingKode = objItemReader.Item("betalingskode").ToString.Trim
                    .Internkode = objItemReader.Item("internkode").ToString.Trim
                End With
            End If

            objItemReader.Close()
            objItemReader = Nothing
        End Using

        ' The object is returned even if no row was read, so callers cannot use Nothing to detect
        ' a miss.
        Return objBilFaktura

    End Function
    ''' <summary>
    ''' Loads an invoice by order number, using the same join as HentFakturanr but with no type
    ''' filter. Unlike that method, it leaves Totalbelop without the rounding, leaves Ordretype and
    ''' AvdelingTxt unset, and also fills FakturertKode from BILFAKTINF.
    ''' </summary>
    Public Function HentFaktura(ByVal ordrenr As String, ByVal server As RentaTec.Iseries.Server) As BilFaktura
        Dim strSALPH As String = SystemSettings.LibPath + ".BHHD" + Chr(34)
        Dim strSALPT As String = SystemSettings.LibPath + ".BHDT" + Chr(34)
        Dim BILFAKTINF As String = SystemSettings.Sql_Write_Lib + ".BILFAKTINF"

        Dim objBilFaktura As New BilFaktura

        ' The BILFAKTINF columns are aliased faktstatus and betkode here, not betalingskode as in
        ' HentFakturanr. The mapping below must use these names.
        Dim strSQL As String = "select pkodfb kode,ptypfb type,ponrfb ordrenr,pregfb regnr,pknrfb kundenr,pvadfb vareadrkode,psnrfb selgernr,pmvafb mvakode,prekfb rekvnr,pfdtfb fakturadato," & _
                               "pfnrfb fakturanr,psknfb salgskanal,ptlffb telefon,pstsfb status,pslqfb sekvens,pqutfb fjernetdbiq,plnrfb lagernr,pitpfb internkode,pslsfb lagersekvens,psssfb salgsekvens," & _
                               "podtfb ordredato,psqsfb dbiq001,psqtfb sumlinjesekvens,pftpfb fakturatype,phonfb hovedordrenr,pbbkfb betalingsmetode,psstfb salgsted,pibnfb innbytteregnr," & _
                               "pbkdfb bilkode,pffdfb forfallsdato,pb01fb bilpris,pb02fb engangsavgift,pb03fb bf03," & _
                               "pb04fb bf04,pb05fb bf05,pb06fb bf06,pb07fb bf07,pb08fb bf08,pb09fb bf09,pb10fb bf10,pftpfb ordrekategori, " & _
                               "qntofb sl_netto, qmvbfb sl_mvabelop, qtotfb sl_totalbelop, qgrlfb sl_mvagrunnlag, qorefb sl_oreavrunding, qfgrfb sl_faktiskmvagrunnlag, bfstatus faktstatus, bfbetmet betkode " & _
                               "from " & strSALPH & _
                               " inner join " & strSALPT & " on qonrfb=ponrfb and qseqfb=psqtfb and qkodfb <> 'U' " & _
                               " left join " & BILFAKTINF & " on cast(bfonr as dec (7))=ponrfb " & _
                               "where ponrfb=@ordrenr"

        Using iDB2Command = New iDB2Command
            iDB2Command.Connection = server.Connection
            iDB2Command.CommandText = strSQL
            iDB2Command.Parameters.AddWithValue("@ordrenr", ordrenr)
            Dim objItemReader As iDB2DataReader = iDB2Command.ExecuteReader()

            ' With no type filter, an order number that matches more than one header still yields
            ' only the first row read.
            If objItemReader.Read Then
                With objBilFaktura
                    .Netto = objItemReader.Item("sl_netto").ToString.Trim
                    .MvaBelop = objItemReader.Item("sl_mvabelop").ToString.Trim
                    ' This is the raw sum-line total. No rounding is added here, unlike in
                    ' HentFakturanr.
                    .Totalbelop = objItemReader.Item("sl_totalbelop").ToString.Trim
                    .Mvagrunnlag = objItemReader.Item("sl_mvagrunnlag").ToString.Trim
                    .Oreavrunding = objItemReader.Item("sl_oreavrunding").ToString.Trim
                    .FaktiskMvagrunnlag = objItemReader.Item("sl_faktiskmvagrunnlag").ToString.Trim
                    .Ordrenr = objItemReader.Item("ordrenr").ToString.Trim
                    .Regnr = objItemReader.Item("regnr").ToString.Trim
                    .Kundenr = objItemReader.Item("kundenr").ToString.Trim
                    .Selgernr = objItemReader.Item("selgernr").ToString.Trim
                    .Momskode = objItemReader.Item("mvakode").ToString.Trim
                    .Rekvisisjonsnr = objItemReader.Item("rekvnr").ToString.Trim
                    .Fakturadato = objItemReader.Item("fakturadato").ToString.Trim
                    .Fakturanr = objItemReader.Item("fakturanr").ToString.Trim
                    .Salgskanal = objItemReader.Item("salgskanal").ToString.Trim
                    .Telefonnr = objItemReader.Item("telefon").ToString.Trim
                    .Status = objItemReader.Item("status").ToString.Trim
                    .Lagernr = objItemReader.Item("lagernr").ToString.Trim
                    .SekvensLager = objItemReader.Item("lagersekvens").ToString.Trim
                    .SekvensSalg = objItemReader.Item("salgsekvens").ToString.Trim
                    .Ordredato = objItemReader.Item("ordredato").ToString.Trim
                    .SumlinjeSekvens = objItemReader.Item("sumlinjesekvens").ToString.Trim
                    .Fakturatype = objItemReader.Item("fakturatype").ToString.Trim
                    .HovedOrdrenr = objItemReader.Item("hovedordrenr").ToString.Trim
                    .Betalingsmetode = objItemReader.Item("betalingsmetode").ToString.Trim
                    .Salgsted = objItemReader.Item("salgsted").ToString.Trim
                    .Innbytteregnr = objItemReader.Item("innbytteregnr").ToString.Trim
                    .Ordrekategori = objItemReader.Item("ordrekategori").ToString.Trim
                    .Bilkode = objItemReader.Item("bilkode").ToString.Trim
                    .Forfallsdato = objItemReader.Item("forfallsdato").ToString.Trim
                    .Bilpris = objItemReader.Item("bilpris").ToString.Trim
                    .Engangsavgift = objItemReader.Item("engangsavgift").ToString.Trim
                    .Pris3 = objItemReader.Item("bf03").ToString.Trim
                    .Pris4 = objItemReader.Item("bf04").ToString.Trim
                    .Pris5 = objItemReader.Item("bf05").ToString.Trim
                    .Pris6 = objItemReader.Item("bf06").ToString.Trim
                    .Pris7 = objItemReader.Item("bf07").ToString.Trim
                    .Pris8 = objItemReader.Item("bf08").ToString.Trim
                    .Pris9 = objItemReader.Item("bf09").ToString.Trim
                    .Pris10 = objItemReader.Item("bf10").ToString.Trim
                    ' Comes from the left-joined BILFAKTINF row, so it is empty text when that row
                    ' is missing.
                    .FakturertKode = objItemReader.Item("faktstatus").ToString.Trim
                    .BetalingKode = objItemReader.Item("betkode").ToString.Trim
                    .Internkode = objItemReader.Item("internkode").ToString.Trim
                End With
            End If

            objItemReader.Close()
            objItemReader = Nothing
        End Using

        Return objBilFaktura

    End Function

    ''' <summary>
    ''' Returns the newest type-'C' invoice for a registration number whose sum-line total is
    ''' negative. It returns an unset BilFaktura when there is none.
    ''' </summary>
    Public Shared Function FinnSistInnbytteNota(ByVal regnr As String, ByVal server As RentaTec.Iseries.Server) As BilFaktura
        Dim strSALPH As String = SystemSettings.LibPath + ".BHHD" + Chr(34)
        Dim strSALPT As String = SystemSettings.LibPath + ".BHDT" + Chr(34)

        Dim objBilFaktura As New BilFaktura

        Using iDB2Command = New iDB2Command

            iDB2Command.Connection = server.Connection
            ' Lines and headers coded 'U' are both excluded. Sorting by invoice date, then invoice
            ' number, both descending, and taking one row picks the latest. The number breaks ties
            ' within a date.
            Dim strSQL As String = "select * from " & strSALPH & _
                                   " inner join " & strSALPT & _
                                   " on QONRFB=PONRFB and QSEQFB=PSQTFB and QKODFB <> 'U' " + _
                                   " where ptypfb='C' and pregfb=@regnr" _
                                   & " and pkodfb <> 'U' and QTOTFB < 0 order by pfdtfb desc, pfnrfb desc FETCH FIRST 1 ROWS ONLY"

            iDB2Command.CommandText = strSQL
            iDB2Command.Parameters.AddWithValue("@regnr", regnr)

            Dim objItemReader As iDB2DataReader = iDB2Command.ExecuteReader()

            ' Because of select *, the fields below are read by their raw column names rather than
            ' aliases.
            If objItemReader.Read Then

                With objBilFaktura
                    ' Fakturatype is filled from ptypfb here, so it is always 'C'. The other
                    ' lookups fill it from pftpfb, which this method puts in Ordrekategori.
                    .Fakturatype = objItemReader.Item("ptypfb").ToString.Trim
                    .Ordrenr = objItemReader.Item("ponrfb").ToString.Trim
                    .Regnr = objItemReader.Item("pregfb").ToString.Trim
                    .Kundenr = objItemReader.Item("pknrfb").ToString.Trim
                    .Selgernr = objItemReader.Item("psnrfb").ToString.Trim
                    .Momskode = objItemReader.Item("pmvafb").ToString.Trim
                    .Rekvisisjonsnr = objItemReader.Item("prekfb").ToString.Trim
                    .Fakturadato = objItemReader.Item("pfdtfb").ToString.Trim
                    .Fakturanr = objItemReader.Item("pfnrfb").ToString.Trim
                    .Salgskanal = objItemReader.Item("psknfb").ToString.Trim
                    .Telefonnr = objItemReader.Item("ptlffb").ToString.Trim
                    .Status = objItemReader.Item("pstsfb").ToString.Trim
                    .Lagernr = objItemReader.Item("plnrfb").ToString.Trim
                    .SekvensLager = objItemReader.Item("pslsfb").ToString.Trim
                    .SekvensSalg = objItemReader.Item("psssfb").ToString.Trim
                    .Ordredato = objItemReader.Item("podtfb").ToString.Trim
                    ' The sequence fields differ from the other lookups: SumlinjeSekvens gets
                    ' psqsfb and Sumlinjenr gets psqtfb, while HentFaktura puts psqtfb into
                    ' SumlinjeSekvens.
                    .SumlinjeSekvens = objItemReader.Item("psqsfb").ToString.Trim
                    .Sumlinjenr = objItemReader.Item("psqtfb").ToString.Trim
                    .Ordrekategori = objItemReader.Item("pftpfb").ToString.Trim
                    .HovedOrdrenr = objItemReader.Item("phonfb").ToString.Trim
                    .Betalingsmetode = objItemReader.Item("pbbkfb").ToString.Trim
                    .Salgsted = objItemReader.Item("psstfb").ToString.Trim
                    .Innbytteregnr = objItemReader.Item("pibnfb").ToString.Trim
                    .Bilkode = objItemReader.Item("pbkdfb").ToString.Trim
                    .Forfallsdato = objItemReader.Item("pffdfb").ToString.Trim
                    .Bilpris = objItemReader.Item("pb01fb").ToString.Trim
                    .Engangsavgift = objItemReader.Item("pb02fb").ToString.Trim
                    .Pris3 = objItemReader.Item("pb03fb").ToString.Trim
                    .Pris4 = objItemReader.Item("pb04fb").ToString.Trim
                    .Pris5 = objItemReader.Item("pb05fb").ToString.Trim
                    .Pris6 = objItemReader.Item("pb06fb").ToString.Trim
                    .Pris7 = objItemReader.Item("pb07fb").ToString.Trim
                    .Pris8 = objItemReader.Item("pb08fb").ToString.Trim
                    .Pris9 = objItemReader.Item("pb09fb").ToString.Trim
                    .Pris10 = objItemReader.Item("pb10fb").ToString.Trim
                    ' SumBelop holds the sum-line total, which the query guarantees is below zero.
                    .SumBelop = objItemReader.Item("QTOTFB").ToString.Trim
                End With
            End If

            objItemReader.Close()
            objItemReader = Nothing
        End Using

        Return objBilFaktura
    End Function

End Class
End Namespace
