Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace Verksted
    ''' <summary>
    ''' Groups the workshop and parts-counter report classes. Each class talks to the server only
    ''' through the Iseries.Server connection passed into its methods.
    ''' </summary>
    Public Class VerkstedRapport

        ''' <summary>
        ''' Builds the itemised parts-sales list straight from the Verksted and Delelager tables
        ''' rather than through a stored procedure. Set FraDato, TilDato, Avdeling and Ordrestatus
        ''' before calling HentRapport.
        ''' </summary>
        Public Class SalgsrapportDelerV2
            ''' <summary>
            ''' Only the date part is used, and both ends of the range are inclusive.
            ''' </summary>
            Public Property FraDato As DateTime
            ''' <summary>
            ''' Like FraDato, only the date part of TilDato reaches the SQL. Nothing checks that
            ''' TilDato is not earlier than FraDato. With a reversed range every between test in
            ''' HentRapport is false, so the report comes back empty instead of raising an error.
            ''' </summary>
            Public Property TilDato As DateTime
            ''' <summary>
            ''' "" runs both departments; "Verksted" or "Delelager" runs one; any other value runs
            ''' none.
            ''' </summary>
            Public Property Avdeling As String = ""
            ''' <summary>
            ''' "" runs invoiced and uninvoiced queries. "Fakturert" runs only the first query of
            ''' each department and moves its date filter to the invoice date. "Ufakturert" runs
            ''' only the uninvoiced queries.
            ''' </summary>
            Public Property Ordrestatus As String = ""

            Public Function HentAvdelingsliste(server As Iseries.Server) As List(Of String)
                Dim liste As New List(Of String)
                Return liste
            End Function

            ''' <summary>
            ''' Reads the sales channels in SKAN whose KASDFG equals avdeling. Because avdeling is
            ''' an Integer, only a number reaches the SQL text. No match gives an empty list. KASDFG
            ''' must not be null, since CInt cannot convert DBNull.
            ''' </summary>
            Public Shared Function HentSalgskanalerForAvdelingDelesalg(avdeling As Integer, server As Iseries.Server) As List(Of SalgsrapportSalgskanal)
                ' The channels are collected in the order the server returns them. No ORDER BY is
                ' given, so callers that need a stable order must sort the list themselves.
                Dim liste As New List(Of SalgsrapportSalgskanal)
                ' The literal ends with a double-quote character, which closes a delimited SQL
                ' identifier. For the statement to parse, the opening quote has to come from
                ' LibPath. Every table name built in HentRapport follows the same pattern, so a
                ' change to LibPath affects all of them.
                Dim tabell As String = SystemSettings.LibPath & ".SKAN"""
                ' select * returns every SKAN column, but the loop reads only KSKNFG, KTXTFG and
                ' KASDFG by name. Columns added to SKAN do not disturb it, while renaming one of
                ' those three would make the indexer throw.
                Dim sql As String = "select * from " & tabell & " where KASDFG = " & CStr(avdeling)

                ' The connection is taken from server as it is. This method neither opens nor
                ' closes it, and ExecuteReader needs it open, so the caller must open it
                ' beforehand.
                Using cmd As New iDB2.iDB2Command()
                    cmd.Connection = server.Connection
                    cmd.CommandText = sql
                    ' The reader is forward-only. Each Read moves to the next SKAN row, so each
                    ' matching channel is visited exactly once.
                    Dim dr As iDB2.iDB2DataReader = cmd.ExecuteReader()
                    While (dr.Read)
                        Dim kanal As New SalgsrapportSalgskanal
                        ' Kode and Tekst are trimmed to drop the blank padding of fixed-width CHAR
                        ' columns.
                        kanal.Kode = dr("KSKNFG").ToString().Trim
                        kanal.Tekst = dr("KTXTFG").ToString().Trim
                        ' Rows were selected with KASDFG equal to avdeling, so every returned
                        ' channel carries the same number that was passed in. For example, a call
                        ' with 3 gives AvdelingSalgDeler 3 on every item.
                        kanal.AvdelingSalgDeler = CInt(dr("KASDFG"))
                        liste.Add(kanal)
                    End While
                    ' The reader is closed explicitly after the loop, before the Using block
                    ' disposes the command it belongs to.
                    dr.Close()
                    dr = Nothing
                End Using

                ' When no channel matches, the result is an empty list, not Nothing, so callers
                ' can loop over it without a null test.
                Return liste
            End Function

            ''' <summary>
            ''' Returns one SalgsrapportDelerItem per detail line, gathered from up to four queries.
            ''' Only LibPath and the two dates enter the SQL text. Avdeling and Ordrestatus only
            ''' decide which queries run.
            ''' </summary>
            Public Function HentRapport(server As Iseries.Server) As List(Of SalgsrapportDelerItem)
                ' The dates are sent as yyyyMMdd numbers; CStr(CInt(...)) turns the text into a
                ' plain numeric literal. These numbers sort like the dates because year, month and
                ' day sit at falling place values. Eight digits fit easily inside Integer. The
                ' time of day on FraDato and TilDato is dropped and "between" is inclusive, so
                ' TilDato covers its whole day.
                Dim fra As String = FraDato.ToString("yyyyMMdd")
                ' The "yyyy" format pads the year to four digits, so both fra and til always hold
                ' exactly eight digit characters. CInt can therefore always parse them, and the
                ' numeric between tests compare them as whole dates.
                Dim til As String = TilDato.ToString("yyyyMMdd")

                ' Every table name is prefixed with SystemSettings.LibPath, so all the tables read
                ' here come from that one library.
                Dim vare As String = SystemSettings.LibPath & ".VARE"""
                ' GHHD with GHDT and GHEAD with GDET pair header and detail tables for the
                ' Verksted queries. DHHD with DHDT and DHEAD with DDET do the same for Delelager.
                ' Headers and details are matched on the order-number columns, pon2fg/qon2fg or
                ' ponrfv/qonrfv, and VARE is joined on item number in all four queries.
                Dim ghhd As String = SystemSettings.LibPath & ".GHHD"""
                Dim ghdt As String = SystemSettings.LibPath & ".GHDT"""
                Dim ghead As String = SystemSettings.LibPath & ".GHEAD"""
                Dim gdet As String = SystemSettings.LibPath & ".GDET"""
                Dim dhhd As String = SystemSettings.LibPath & ".DHHD"""
                Dim dhdt As String = SystemSettings.LibPath & ".DHDT"""
                Dim dhead As String = SystemSettings.LibPath & ".DHEAD"""
                Dim ddet As String = SystemSettings.LibPath & ".DDET"""

                ' Default Verksted query, used when Ordrestatus is empty; it filters on the line
                ' date qtdtfg. The WHERE tests detail columns (qrecfg, qkodfg, qdprfg), which are
                ' null for headers without a detail row, so the right join acts as an inner join.
                ' The left join to VARE keeps lines whose item number is missing there, leaving
                ' merke and varegruppe null.
                Dim sqlVerksted As String = "select qantfg antall,qlevfg levertantall,qrstfg restantall,qvnrfg varenr,qbelfg salgspris,qlsmfg linjesum,qrabfg rabatt,qntifg nettopris,qsknfg salgskanal,vmrkff merke,vgrnff varegruppe, qtx2fg tekst,pfdtfg fakturadato,podtfg ordredato,pon2fg ordrenr,pfnrfg fakturanr,pregfg regnr from " &
                    ghdt & " right join " & ghhd & " on pon2fg=qon2fg and pkodfg = '' left join " & vare &
                    " on vvnrff=qvnrfg where qrecfg='D' and qkodfg = '' and qdprfg = '' and qtdtfg between " & CStr(CInt(fra)) & " and " & CStr(CInt(til))
                ' With "Fakturert" the date range moves from the line date qtdtfg to the header
                ' invoice date pfdtfg, inside the right join's ON clause. Headers outside the
                ' range then find no detail row. The WHERE tests on detail columns drop those
                ' rows, so the net effect is a filter on invoice date.
                If Ordrestatus = "Fakturert" Then
                    ' Only the place of the date filter changes. The select list, the aliases and
                    ' the remaining WHERE tests match the default text, so the first Verksted loop
                    ' reads the same columns whichever text runs. With "Ufakturert" this variable
                    ' is built but never executed.
                    sqlVerksted = "select qantfg antall,qlevfg levertantall,qrstfg restantall,qvnrfg varenr,qbelfg salgspris,qlsmfg linjesum,qrabfg rabatt,qntifg nettopris,qsknfg salgskanal,vmrkff merke,vgrnff varegruppe, qtx2fg tekst,pfdtfg fakturadato,podtfg ordredato,pon2fg ordrenr,pfnrfg fakturanr,pregfg regnr from " &
                        ghdt & " right join " & ghhd & " on pon2fg=qon2fg and pkodfg = '' and pfdtfg between " & CStr(CInt(fra)) & " and " & CStr(CInt(til)) &
                        " left join " & vare & " on vvnrff=qvnrfg where qrecfg='D' and qkodfg = '' and qdprfg = ''"
                End If

                ' Uninvoiced Verksted lines come from GHEAD/GDET and keep the line-date filter
                ' whatever Ordrestatus is. Only lines with qlevfg > 0 are returned, so lines with
                ' nothing delivered never appear from this query.
                Dim sqlVerkstedUfakturert As String = "select qantfg antall,qlevfg levertantall,qrstfg restantall,qvnrfg varenr,qbelfg salgspris,qlsmfg linjesum,qrabfg rabatt,qntifg nettopris,qsknfg salgskanal,vmrkff merke,vgrnff varegruppe,qtx2fg tekst,pfdtfg fakturadato,podtfg ordredato,pon2fg ordrenr,pfnrfg fakturanr,pregfg regnr from " &
                    gdet & " right join " & ghead & " on pon2fg=qon2fg and pkodfg = '' left join " & vare &
                    " on vvnrff=qvnrfg where qrecfg='D' and qkodfg = '' and qdprfg = '' and qlevfg > 0 and qtdtfg between " & CStr(CInt(fra)) & " and " & CStr(CInt(til))

                ' This select has no ordered-quantity column, and its record test is qrecfv = ''
                ' rather than 'D'. A loop reading this result must not ask for "antall"; the
                ' Delelager loops below take Antall from levertantall instead.
                Dim sqlDelelager As String = "select qlevfv levertantall,qrstfv restantall,qvnrfv varenr,qsprfv salgspris,qlsmfv linjesum,qrabfv rabatt,qntifv nettopris,qsknfv salgskanal,vmrkff merke,vgrnff varegruppe,qtxtfv tekst,pfdtfv fakturadato,podtfv ordredato,ponrfv ordrenr,pfnrfv fakturanr,pregfv regnr from " &
                    dhdt & " right join " & dhhd & " on ponrfv=qonrfv and pkodfv = '' left join " & vare &
                    " on vvnrff=qvnrfv where qrecfv='' and qkodfv = '' and qtrdfv between " & CStr(CInt(fra)) & " and " & CStr(CInt(til))
                ' Same switch as for Verksted: "Fakturert" replaces the line date qtrdfv with the
                ' header invoice date pfdtfv in the ON clause. The detail-column tests in the
                ' WHERE again remove headers that fall outside the range.
                If Ordrestatus = "Fakturert" Then
                    ' As with Verksted, only the date filter moves; the aliases match the default
                    ' text. This reassignment happens before CommandText is set from sqlDelelager
                    ' further down, so a "Fakturert" run executes the invoice-date form.
                    sqlDelelager = "select qlevfv levertantall,qrstfv restantall,qvnrfv varenr,qsprfv salgspris,qlsmfv linjesum,qrabfv rabatt,qntifv nettopris,qsknfv salgskanal,vmrkff merke,vgrnff varegruppe,qtxtfv tekst,pfdtfv fakturadato,podtfv ordredato,ponrfv ordrenr,pfnrfv fakturanr,pregfv regnr from " &
                        dhdt & " right join " & dhhd & " on ponrfv=qonrfv and pkodfv = '' and pfdtfv between " & CStr(CInt(fra)) & " and " & CStr(CInt(til)) &
                        " left join " & vare & " on vvnrff=qvnrfv where qrecfv='' and qkodfv = ''"
                End If

                ' Uninvoiced Delelager lines come from DHEAD/DDET with the line-date filter on
                ' qtrdfv. Unlike the Verksted counterpart there is no delivered-quantity test, so
                ' lines with levertantall 0 are returned and yield zero amounts.
                Dim sqlDelelagerUfakturert As String = "select qlevfv levertantall,qrstfv restantall,qvnrfv varenr,qsprfv salgspris,qlsmfv linjesum,qrabfv rabatt,qntifv nettopris,qsknfv salgskanal,vmrkff merke,vgrnff varegruppe,qtxtfv tekst,pfdtfv fakturadato,podtfv ordredato,ponrfv ordrenr,pfnrfv fakturanr,pregfv regnr from " &
                    ddet & " right join " & dhead & " on ponrfv=qonrfv and pkodfv = '' left join " & vare &
                    " on vvnrff=qvnrfv where qrecfv='' and qkodfv = '' and qtrdfv between " & CStr(CInt(fra)) & " and " & CStr(CInt(til))

                ' The list collects rows from every query that runs. Nothing sorts or merges them,
                ' so the final order is query order first and server row order within each query.
                Dim liste As New List(Of SalgsrapportDelerItem)
                ' The same reader variable is reused for each query. Each new ExecuteReader
                ' assigns it only after the previous reader has been closed.
                Dim dr As iDB2.iDB2DataReader

                ' One command object serves all queries in this method. Only CommandText changes
                ' between them, so the timeout and connection set below carry over to each
                ' execution.
                Using cmd As New iDB2.iDB2Command()
                    ' The 180 seconds apply to each of the up to four queries, since they all run
                    ' through this one command.
                    cmd.CommandTimeout = 180
                    ' As in HentSalgskanalerForAvdelingDelesalg, the connection must already be
                    ' open; this method does not open or close it.
                    cmd.Connection = server.Connection
                    ' This is set before the department test. The Delelager branch replaces it
                    ' before executing, so a Delelager-only run never executes this text.
                    cmd.CommandText = sqlVerksted

                    ' Avdeling picks the departments: "" runs both, "Verksted" or "Delelager" runs
                    ' one, and any other value runs none, returning an empty list. Inside a
                    ' department, Ordrestatus works the same way with "", "Fakturert" and
                    ' "Ufakturert". Rows are appended in a fixed order: Verksted GHHD/GHDT,
                    ' Verksted GHEAD/GDET, Delelager DHHD/DHDT, Delelager DHEAD/DDET.
                    If Avdeling = "" Or Avdeling = "Verksted" Then
                        ' With "Fakturert", sqlVerksted was reassigned before CommandText was set
                        ' from it, so the invoice-date text is the one executed here. With "", the
                        ' default line-date text runs.
                        If Ordrestatus = "" Or Ordrestatus = "Fakturert" Then
                            ' Nothing changes CommandText between its assignment from sqlVerksted
                            ' and this call, so the Verksted header/detail query is the one
                            ' executed here.
                            dr = cmd.ExecuteReader()
                            ' The Finally closes the reader even when a conversion inside the loop
                            ' throws. The exception still propagates, so HentRapport returns no
                            ' list at all rather than a partial one.
                            Try
                                While (dr.Read)
                                    Dim item As New SalgsrapportDelerItem
                                    ' The numeric columns go through CDbl, and the text columns
                                    ' through CStr, and none of them may be null. Only merke and
                                    ' varegruppe get a fallback for a missing value.
                                    item.Antall = CDbl(dr("antall"))
                                    ' The delivered quantity is the basis for SalgsprisTotalBrutto
                                    ' and AntallKjopt whenever Linjesum is zero or positive.
                                    item.LevertAntall = CDbl(dr("levertantall"))
                                    ' varenr is converted with CStr and not trimmed. Any trailing
                                    ' padding the column returns stays in Delenr, unlike Vareguppe
                                    ' and the Kode of a sales channel, which are trimmed.
                                    item.Delenr = CStr(dr("varenr"))
                                    item.SalgsprisEnhet = CDbl(dr("salgspris"))
                                    item.Linjesum = CDbl(dr("linjesum"))
                                    ' Gross value is ordered minus remaining quantity times unit
                                    ' price, independent of the Linjesum sign test below. Example:
                                    ' salgspris 200, antall 5, restantall 2 gives Bruttoverdi 200 × 3
                                    ' = 600.
                                    item.Bruttoverdi = CDbl(dr("salgspris") * (dr("antall") - dr("restantall")))
                                    ' A negative line sum switches the basis to the ordered quantity;
                                    ' otherwise the delivered quantity is used. Example: unit price
                                    ' 100, Antall 3, LevertAntall 2. A positive line sum gives 200
                                    ' with AntallKjopt 2, a negative one gives 300 with AntallKjopt 3.
                                    If item.Linjesum < 0 Then
                                        ' In this branch AntallKjopt equals Antall, so for a line
                                        ' with a negative sum the ordered quantity is what
                                        ' SalgsprisTotalBrutto and the discount below are based
                                        ' on.
                                        item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.Antall
                                        item.AntallKjopt = item.Antall
                                    Else
                                        item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.LevertAntall
                                        item.AntallKjopt = item.LevertAntall
                                    End If
                                    ' Merke is null when the left join finds no VARE row; it is stored
                                    ' as "" instead.
                                    If IsDBNull(dr("merke")) Then
                                        item.Merke = ""
                                    Else
                                        item.Merke = CStr(dr("merke"))
                                    End If
                                    item.Rabatt = CDbl(dr("rabatt"))
                                    ' Rabatt is a percentage of SalgsprisTotalBrutto. Example: 200
                                    ' with Rabatt 15 gives RabattKr 30. Zero and negative percentages
                                    ' both give 0.
                                    If item.Rabatt > 0 Then
                                        ' RabattKr is taken from SalgsprisTotalBrutto, not from
                                        ' Bruttoverdi or Linjesum, so it follows whichever
                                        ' quantity basis was chosen above. Example: price 50,
                                        ' Antall 4, LevertAntall 3, positive linjesum, Rabatt 10.
                                        ' SalgsprisTotalBrutto is 150, so RabattKr is 15.
                                        item.RabattKr = item.SalgsprisTotalBrutto * item.Rabatt / 100
                                    Else
                                        item.RabattKr = 0
                                    End If
                                    ' Kostpris is filled from the column aliased nettopris. Netto is
                                    ' not assigned anywhere in this method and stays 0.
                                    item.Kostpris = CDbl(dr("nettopris"))
                                    item.Tekst = CStr(dr("tekst"))
                                    ' The invoice date arrives as a yyyyMMdd number. "0" marks a line
                                    ' with no invoice and maps to DateTime.MinValue. Any other value
                                    ' must have exactly eight digits: Substring(6, 2) throws on
                                    ' shorter text. A null, which ToString turns into "", throws the
                                    ' same way.
                                    Dim fakturadato As String = dr("fakturadato").ToString()
                                    ' The test compares against the exact text "0". An all-zero
                                    ' eight-digit value would pass it, and a year or month of zero
                                    ' then makes the DateTime constructor throw.
                                    If fakturadato <> "0" Then
                                        Dim fDato As String = fakturadato
                                        ' The positions assume yyyyMMdd: characters 0-3 hold the
                                        ' year, 4-5 the month and 6-7 the day. An eight-digit
                                        ' value with an impossible month or day, such as month 13
                                        ' or day 32, makes the DateTime constructor throw, ending
                                        ' the whole report.
                                        Dim fDag As String = fDato.Substring(6, 2)
                                        Dim fMnd As String = fDato.Substring(4, 2)
                                        Dim fAar As String = fDato.Substring(0, 4)
                                        item.FakturaDato = New DateTime(CInt(fAar), CInt(fMnd), CInt(fDag))
                                    Else
                                        item.FakturaDato = DateTime.MinValue
                                    End If
                                    ' Salgskanal is converted with CStr and not trimmed, while
                                    ' Kode in SalgsrapportSalgskanal is trimmed. Comparing the two
                                    ' needs a Trim on this side if the column carries padding.
                                    item.Salgskanal = CStr(dr("salgskanal"))
                                    ' The order date has no zero check. Every row must carry a full
                                    ' eight-digit order date, or Substring or the DateTime constructor
                                    ' throws and nothing is returned from HentRapport.
                                    Dim ordredato As String = dr("ordredato").ToString()
                                    Dim oDato As String = ordredato
                                    Dim oDag As String = oDato.Substring(6, 2)
                                    Dim oMnd As String = oDato.Substring(4, 2)
                                    Dim oAar As String = oDato.Substring(0, 4)
                                    item.OrdreDato = New DateTime(CInt(oAar), CInt(oMnd), CInt(oDag))
                                    ' Fakturanr, Ordrenr, Regnr and both dates come from header
                                    ' columns of the joined header table. Every line of one order
                                    ' therefore carries the same values for these fields.
                                    item.Fakturanr = CStr(dr("fakturanr"))
                                    item.Ordrenr = CStr(dr("ordrenr"))
                                    item.Regnr = CStr(dr("regnr"))
                                    ' ToString turns a null varegruppe from the VARE left join into
                                    ' "", so no IsDBNull test is needed. Trim removes the CHAR
                                    ' padding.
                                    item.Vareguppe = dr("varegruppe").ToString().Trim
                                    ' System tells the department apart: "V" here and "D" in the
                                    ' Delelager loops. Invoiced and uninvoiced rows of one department
                                    ' get the same value.
                                    item.System = "V"
                                    ' Items are appended in reader order. HentRapport never sorts
                                    ' the list afterwards.
                                    liste.Add(item)
                                End While
                            Finally
                                ' One command object runs up to four queries. Each reader is closed
                                ' before CommandText changes and the next ExecuteReader is issued.
                                dr.Close()
                                dr = Nothing
                            End Try
                        End If

                        ' Runs for an empty or "Ufakturert" status. Its rows are appended after
                        ' those of the query above.
                        If Ordrestatus = "" Or Ordrestatus = "Ufakturert" Then
                            ' Replacing CommandText here means the header/detail text used above
                            ' is not executed again. This query's rows follow the first query's
                            ' rows in the list.
                            cmd.CommandText = sqlVerkstedUfakturert
                            dr = cmd.ExecuteReader()
                            ' Same mapping as the loop above; only the source tables and the
                            ' qlevfg > 0 filter differ. Keep the four loops aligned when the
                            ' mapping changes.
                            While (dr.Read)
                                Dim item As New SalgsrapportDelerItem
                                item.Antall = CDbl(dr("antall"))
                                item.LevertAntall = CDbl(dr("levertantall"))
                                item.Delenr = CStr(dr("varenr"))
                                item.SalgsprisEnhet = CDbl(dr("salgspris"))
                                item.Linjesum = CDbl(dr("linjesum"))
                                ' As in the first loop, gross value subtracts restantall from
                                ' antall, so it can differ from SalgsprisTotalBrutto. Example:
                                ' price 100, antall 5, levertantall 4, restantall 1, positive
                                ' linjesum. Both values come to 400, but with restantall 2
                                ' Bruttoverdi drops to 300 while SalgsprisTotalBrutto stays 400.
                                item.Bruttoverdi = CDbl(dr("salgspris") * (dr("antall") - dr("restantall")))
                                If item.Linjesum < 0 Then
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.Antall
                                    item.AntallKjopt = item.Antall
                                Else
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.LevertAntall
                                    item.AntallKjopt = item.LevertAntall
                                End If
                                If IsDBNull(dr("merke")) Then
                                    item.Merke = ""
                                Else
                                    item.Merke = CStr(dr("merke"))
                                End If
                                item.Rabatt = CDbl(dr("rabatt"))
                                If item.Rabatt > 0 Then
                                    item.RabattKr = item.SalgsprisTotalBrutto * item.Rabatt / 100
                                Else
                                    item.RabattKr = 0
                                End If
                                item.Kostpris = CDbl(dr("nettopris"))
                                item.Tekst = CStr(dr("tekst"))
                                Dim fakturadato As String = dr("fakturadato").ToString()
                                If fakturadato <> "0" Then
                                    Dim fDato As String = fakturadato
                                    Dim fDag As String = fDato.Substring(6, 2)
                                    Dim fMnd As String = fDato.Substring(4, 2)
                                    Dim fAar As String = fDato.Substring(0, 4)
                                    item.FakturaDato = New DateTime(CInt(fAar), CInt(fMnd), CInt(fDag))
                                Else
                                    item.FakturaDato = DateTime.MinValue
                                End If
                                item.Salgskanal = CStr(dr("salgskanal"))
                                Dim ordredato As String = dr("ordredato").ToString()
                                Dim oDato As String = ordredato
                                Dim oDag As String = oDato.Substring(6, 2)
                                Dim oMnd As String = oDato.Substring(4, 2)
                                Dim oAar As String = oDato.Substring(0, 4)
                                item.OrdreDato = New DateTime(CInt(oAar), CInt(oMnd), CInt(oDag))
                                item.Fakturanr = CStr(dr("fakturanr"))
                                item.Ordrenr = CStr(dr("ordrenr"))
                                item.Regnr = CStr(dr("regnr"))
                                item.Vareguppe = dr("varegruppe").ToString().Trim
                                item.System = "V"
                                liste.Add(item)
                            End While
                            ' The reader is closed before the Delelager block may change
                            ' CommandText and execute again on the same command.
                            dr.Close()
                            dr = Nothing
                        End If
                    End If

                    ' This test runs regardless of what the Verksted block did. With Avdeling ""
                    ' both blocks run, and every Delelager row follows every Verksted row in the
                    ' list.
                    If Avdeling = "" Or Avdeling = "Delelager" Then
                        ' Runs for an empty or "Fakturert" status. With an empty status,
                        ' sqlDelelager still filters by the line date qtrdfv.
                        If Ordrestatus = "" Or Ordrestatus = "Fakturert" Then
                            cmd.CommandText = sqlDelelager
                            dr = cmd.ExecuteReader()
                            ' Rows from DHHD/DHDT are mapped one per item, in reader order, after
                            ' any Verksted rows already in the list.
                            While (dr.Read)
                                Dim item As New SalgsrapportDelerItem
                                ' The Delelager select has no ordered quantity, so Antall copies
                                ' LevertAntall. The Linjesum sign test below therefore gives the
                                ' same SalgsprisTotalBrutto and AntallKjopt on both branches.
                                item.Antall = CDbl(dr("levertantall"))
                                item.LevertAntall = CDbl(dr("levertantall"))
                                item.Delenr = CStr(dr("varenr"))
                                item.SalgsprisEnhet = CDbl(dr("salgspris"))
                                item.Linjesum = CDbl(dr("linjesum"))
                                ' Here gross value is price times delivered quantity, with no
                                ' remaining quantity subtracted. Example: salgspris 150,
                                ' levertantall 4 gives 600.
                                item.Bruttoverdi = CDbl(dr("salgspris") * item.LevertAntall)
                                ' Example: price 80 and levertantall 5 give SalgsprisTotalBrutto
                                ' 400 and AntallKjopt 5 on either branch, whether linjesum is
                                ' negative or not.
                                If item.Linjesum < 0 Then
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.Antall
                                    item.AntallKjopt = item.Antall
                                Else
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.LevertAntall
                                    item.AntallKjopt = item.LevertAntall
                                End If
                                If IsDBNull(dr("merke")) Then
                                    item.Merke = ""
                                Else
                                    item.Merke = CStr(dr("merke"))
                                End If
                                item.Rabatt = CDbl(dr("rabatt"))
                                If item.Rabatt > 0 Then
                                    ' Example: SalgsprisTotalBrutto 400 with Rabatt 25 gives
                                    ' RabattKr 400 × 25 / 100 = 100.
                                    item.RabattKr = item.SalgsprisTotalBrutto * item.Rabatt / 100
                                Else
                                    item.RabattKr = 0
                                End If
                                item.Kostpris = CDbl(dr("nettopris"))
                                item.Tekst = CStr(dr("tekst"))
                                ' The invoice date is parsed by the same rule as in the Verksted
                                ' loops. "0" maps to DateTime.MinValue, and any other value must
                                ' be a valid eight-digit yyyyMMdd number.
                                Dim fakturadato As String = dr("fakturadato").ToString()
                                If fakturadato <> "0" Then
                                    Dim fDato As String = fakturadato
                                    Dim fDag As String = fDato.Substring(6, 2)
                                    Dim fMnd As String = fDato.Substring(4, 2)
                                    Dim fAar As String = fDato.Substring(0, 4)
                                    item.FakturaDato = New DateTime(CInt(fAar), CInt(fMnd), CInt(fDag))
                                Else
                                    item.FakturaDato = DateTime.MinValue
                                End If
                                item.Salgskanal = CStr(dr("salgskanal"))
                                Dim ordredato As String = dr("ordredato").ToString()
                                Dim oDato As String = ordredato
                                Dim oDag As String = oDato.Substring(6, 2)
                                Dim oMnd As String = oDato.Substring(4, 2)
                                Dim oAar As String = oDato.Substring(0, 4)
                                item.OrdreDato = New DateTime(CInt(oAar), CInt(oMnd), CInt(oDag))
                                item.Fakturanr = CStr(dr("fakturanr"))
                                item.Ordrenr = CStr(dr("ordrenr"))
                                item.Regnr = CStr(dr("regnr"))
                                item.Vareguppe = dr("varegruppe").ToString().Trim
                                ' "D" is the only field that marks these rows as Delelager rows.
                                ' Otherwise the item is shaped like a Verksted item, except that
                                ' Antall copies LevertAntall.
                                item.System = "D"
                                liste.Add(item)
                            End While
                            dr.Close()
                            dr = Nothing
                        End If

                        ' Runs for an empty or "Ufakturert" status. Its rows follow the rows of
                        ' the DHHD/DHDT query.
                        If Ordrestatus = "" Or Ordrestatus = "Ufakturert" Then
                            ' sqlDelelagerUfakturert has a single form. Unlike sqlDelelager, it is
                            ' never rewritten for Ordrestatus, so it always filters on the line
                            ' date qtrdfv.
                            cmd.CommandText = sqlDelelagerUfakturert
                            dr = cmd.ExecuteReader()
                            While (dr.Read)
                                Dim item As New SalgsrapportDelerItem
                                ' Same mapping as the DHHD/DHDT loop above; only the source tables
                                ' differ.
                                item.Antall = CDbl(dr("levertantall"))
                                item.LevertAntall = CDbl(dr("levertantall"))
                                item.Delenr = CStr(dr("varenr"))
                                item.SalgsprisEnhet = CDbl(dr("salgspris"))
                                item.Linjesum = CDbl(dr("linjesum"))
                                ' Gross value here is price times delivered quantity, the same as
                                ' in the DHHD/DHDT loop. Restantall is not used in this loop.
                                item.Bruttoverdi = CDbl(dr("salgspris") * item.LevertAntall)
                                If item.Linjesum < 0 Then
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.Antall
                                    item.AntallKjopt = item.Antall
                                Else
                                    item.SalgsprisTotalBrutto = item.SalgsprisEnhet * item.LevertAntall
                                    item.AntallKjopt = item.LevertAntall
                                End If
                                If IsDBNull(dr("merke")) Then
                                    item.Merke = ""
                                Else
                                    item.Merke = CStr(dr("merke"))
                                End If
                                item.Rabatt = CDbl(dr("rabatt"))
                                If item.Rabatt > 0 Then
                                    item.RabattKr = item.SalgsprisTotalBrutto * item.Rabatt / 100
                                Else
                                    item.RabattKr = 0
                                End If
                                item.Kostpris = CDbl(dr("nettopris"))
                                item.Tekst = CStr(dr("tekst"))
                                Dim fakturadato As String = dr("fakturadato").ToString()
                                If fakturadato <> "0" Then
                                    Dim fDato As String = fakturadato
                                    Dim fDag As String = fDato.Substring(6, 2)
                                    Dim fMnd As String = fDato.Substring(4, 2)
                                    Dim fAar As String = fDato.Substring(0, 4)
                                    item.FakturaDato = New DateTime(CInt(fAar), CInt(fMnd), CInt(fDag))
                                Else
                                    item.FakturaDato = DateTime.MinValue
                                End If
                                item.Salgskanal = CStr(dr("salgskanal"))
                                Dim ordredato As String = dr("ordredato").ToString()
                                Dim oDato As String = ordredato
                                Dim oDag As String = oDato.Substring(6, 2)
                                Dim oMnd As String = oDato.Substring(4, 2)
                                Dim oAar As String = oDato.Substring(0, 4)
                                item.OrdreDato = New DateTime(CInt(oAar), CInt(oMnd), CInt(oDag))
                                item.Fakturanr = CStr(dr("fakturanr"))
                                item.Ordrenr = CStr(dr("ordrenr"))
                                item.Regnr = CStr(dr("regnr"))
                                item.Vareguppe = dr("varegruppe").ToString().Trim
                                item.System = "D"
                                liste.Add(item)
                            End While
                            ' This is the last query the method can run. After the reader closes,
                            ' the Using block disposes the shared command.
                            dr.Close()
                            dr = Nothing
                        End If
                    End If
                End Using

                ' An empty list comes back both when Avdeling or Ordrestatus selects no query and
                ' when the queries find no rows. The result does not tell these cases apart.
                Return liste
            End Function

            ''' <summary>
            ''' One detail line of the parts-sales report. FakturaDato is DateTime.MinValue for
            ''' lines without an invoice date, and System is "V" or "D".
            ''' </summary>
            Public Class SalgsrapportDelerItem
                ''' <summary>
                ''' Delenr holds the item number from the detail line, untrimmed.
                ''' </summary>
                Public Property Delenr As String
                ''' <summary>
                ''' Tekst holds the line text from qtx2fg for Verksted or qtxtfg for Delelager,
                ''' untrimmed.
                ''' </summary>
                Public Property Tekst As String
                ''' <summary>
                ''' Merke is the brand value from VARE, or "" when the item number has no VARE row.
                ''' </summary>
                Public Property Merke As String
                Public Property FakturaDato As DateTime
                ''' <summary>
                ''' OrdreDato is parsed from the header order date for every row. Unlike
                ''' FakturaDato, it has no MinValue fallback.
                ''' </summary>
                Public Property OrdreDato As DateTime
                ''' <summary>
                ''' Antall is the ordered quantity for Verksted rows. For Delelager rows it is a
                ''' copy of LevertAntall.
                ''' </summary>
                Public Property Antall As Double
                Public Property LevertAntall As Double
                ''' <summary>
                ''' AntallKjopt equals Antall when Linjesum is negative, and LevertAntall otherwise.
                ''' It is the quantity that SalgsprisTotalBrutto is built on.
                ''' </summary>
                Public Property AntallKjopt As Double
                Public Property SalgsprisEnhet As Double
                ''' <summary>
                ''' SalgsprisTotalBrutto is SalgsprisEnhet × AntallKjopt, before any discount.
                ''' Example: 120 × 3 = 360.
                ''' </summary>
                Public Property SalgsprisTotalBrutto As Double
                Public Property Fakturanr As String
                Public Property Ordrenr As String
                Public Property Regnr As String
                Public Property System As String
                Public Property Netto As Double
                Public Property Kostpris As Double
                ''' <summary>
                ''' Rabatt is the discount percentage as stored. Only values above zero produce a
                ''' non-zero RabattKr.
                ''' </summary>
                Public Property Rabatt As Double
                ''' <summary>
                ''' RabattKr is SalgsprisTotalBrutto × Rabatt / 100 when Rabatt is positive, and 0
                ''' otherwise.
                ''' </summary>
                Public Property RabattKr As Double
                Public Property Salgskanal As String
                ''' <summary>
                ''' Linjesum is the stored line sum. HentRapport uses only its sign, to choose
                ''' between the ordered and the delivered quantity.
                ''' </summary>
                Public Property Linjesum As Double
                ''' <summary>
                ''' For Verksted rows, Bruttoverdi is salgspris × (antall − restantall). For
                ''' Delelager rows it is salgspris × levertantall. The two departments therefore
                ''' derive it differently.
                ''' </summary>
                Public Property Bruttoverdi As Double
                ''' <summary>
                ''' Vareguppe is the item group from VARE, trimmed, and "" when no VARE row matched.
                ''' </summary>
                Public Property Vareguppe As String
            End Class

            ''' <summary>
            ''' One sales channel from SKAN. AvdelingSalgDeler holds the KASDFG value it was
            ''' selected by.
            ''' </summary>
            Public Class SalgsrapportSalgskanal
                ''' <summary>
                ''' Kode is the KSKNFG value with padding trimmed, so it can differ from the
                ''' untrimmed Salgskanal on report items.
                ''' </summary>
                Public Property Kode As String
                Public Property Tekst As String
                Public Property AvdelingSalgDeler As Integer
            End Class
        End Class

        ''' <summary>
        ''' Holds the choices for the dtp405rny parts-sales printout. HentValg fills the properties
        ''' from the procedure, the caller may change them, and HentRapportUtskrift sends them back
        ''' and returns the printed lines.
        ''' </summary>
        Public Class SalgsrapportDeler
            ''' <summary>
            ''' These nine properties fill positions 1 to 9 of both dtp405rny calls and both dtp405r
            ''' calls, in the order they are declared.
            ''' </summary>
            Public Property Utvelgelsestype As String
            Public Property FraLagernr As String
            Public Property TilLagernr As String
            ''' <summary>
            ''' FraDato and TilDato hold the text the procedure returned, not a DateTime, and are
            ''' sent back in that form.
            ''' </summary>
            Public Property FraDato As String
            Public Property TilDato As String
            ''' <summary>
            ''' This value goes in position 6. That parameter is named fr_kode in HentValg and
            ''' fakturert_registrert_kode in HentRapportUtskrift; both feed the sixth marker.
            ''' </summary>
            Public Property Fakturert_registrert_kode As String
            ''' <summary>
            ''' This value goes in position 7, named system_kode in the choices calls and
            ''' dele_verksted_system_kode in the printout calls.
            ''' </summary>
            Public Property Dele_verksted_system_kode As String
            Public Property Sum_pr_vare As String
            Public Property Listetype As String

            ''' <summary>
            ''' The seller range fills positions 10 and 11.
            ''' </summary>
            Public Property Fra_Selgernr As String
            Public Property Til_Selgernr As String

            ''' <summary>
            ''' The item group range fills positions 12 and 13.
            ''' </summary>
            Public Property Fra_Varegruppe As String
            Public Property Til_Varegruppe As String

            ''' <summary>
            ''' The sales channel range fills positions 14 and 15.
            ''' </summary>
            Public Property Fra_Salgskanal As String
            Public Property Til_Salgskanal As String

            ''' <summary>
            ''' Salgstype and Fakturatype fill positions 16 and 17.
            ''' </summary>
            Public Property Salgstype As String
            Public Property Fakturatype As String

            ''' <summary>
            ''' The five sort choices fill positions 18 to 22, with Sorter_Sagstype in position 21.
            ''' </summary>
            Public Property Sorter_Selger As String
            Public Property Sorter_Varegruppe As String
            Public Property Sorter_Salgskanal As String
            Public Property Sorter_Sagstype As String
            Public Property Sorter_Fakturatype As String

            ''' <summary>
            ''' The item number range fills positions 23 and 24.
            ''' </summary>
            Public Property Fra_Varenr As String
            Public Property Til_Varenr As String

            ''' <summary>
            ''' The price code range fills positions 25 and 26.
            ''' </summary>
            Public Property Fra_Priskode As String
            Public Property Til_Priskode As String

            ''' <summary>
            ''' These two fill positions 27 and 28, the last slots shared by dtp405rny and dtp405r.
            ''' </summary>
            Public Property Fra_Produktkode As String
            Public Property Til_Produktkode As String

            ''' <summary>
            ''' Merkekode fills position 29 and exists only in the 33-parameter dtp405rny calls.
            ''' </summary>
            Public Property Merkekode As String

            ''' <summary>
            ''' The supplier range fills positions 30 and 31, again only for dtp405rny.
            ''' </summary>
            Public Property Fra_Leverandor As String
            Public Property Til_Leverandor As String

            ''' <summary>
            ''' Skriv_Merke fills position 32, the last value slot before returkode in dtp405rny.
            ''' </summary>
            Public Property Skriv_Merke As String

            ''' <summary>
            ''' Calls dtp405rny with 33 InputOutput parameters, all blank except returkode "01", and
            ''' copies the returned values into the properties. HentRapportUtskrift calls the same
            ''' procedure with the property values and "06".
            ''' </summary>
            Public Sub HentValg(server As Iseries.Server)
                ' Each call builds a new command and new parameter objects. Only the properties
                ' carry values from HentValg to HentRapportUtskrift.
                Using cmd As New iDB2.iDB2Command()
                    ' The procedure's library is written directly into the call text. HentRapport
                    ' instead takes its tables from SystemSettings.LibPath.
                    cmd.CommandText = "call ixneRa.dtp405rny(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    ' Every parameter is InputOutput, so the procedure can hand back its default
                    ' choices through the same slots it receives.
                    Dim param1 = New iDB2.iDB2Parameter("utvelgelsestype", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    param1.Value = ""

                    Dim param2 = New iDB2.iDB2Parameter("fra_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = ""

                    Dim param3 = New iDB2.iDB2Parameter("til_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = ""

                    Dim param4 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = ""

                    Dim param5 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = ""

                    Dim param6 = New iDB2.iDB2Parameter("fr_kode", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = ""

                    Dim param7 = New iDB2.iDB2Parameter("system_kode", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = ""

                    Dim param8 = New iDB2.iDB2Parameter("sum_pr_vare", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = ""

                    Dim param9 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = ""

                    Dim param10 = New iDB2.iDB2Parameter("fra_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param10.Direction = ParameterDirection.InputOutput
                    param10.Value = ""

                    Dim param11 = New iDB2.iDB2Parameter("til_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param11.Direction = ParameterDirection.InputOutput
                    param11.Value = ""

                    Dim param12 = New iDB2.iDB2Parameter("fra_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param12.Direction = ParameterDirection.InputOutput
                    param12.Value = ""

                    Dim param13 = New iDB2.iDB2Parameter("til_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param13.Direction = ParameterDirection.InputOutput
                    param13.Value = ""

                    Dim param14 = New iDB2.iDB2Parameter("fra_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param14.Direction = ParameterDirection.InputOutput
                    param14.Value = ""

                    Dim param15 = New iDB2.iDB2Parameter("til_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param15.Direction = ParameterDirection.InputOutput
                    param15.Value = ""

                    Dim param16 = New iDB2.iDB2Parameter("salgstype", iDB2.iDB2DbType.iDB2Char)
                    param16.Direction = ParameterDirection.InputOutput
                    param16.Value = ""

                    Dim param17 = New iDB2.iDB2Parameter("fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param17.Direction = ParameterDirection.InputOutput
                    param17.Value = ""

                    Dim param18 = New iDB2.iDB2Parameter("sorter_selger", iDB2.iDB2DbType.iDB2Char)
                    param18.Direction = ParameterDirection.InputOutput
                    param18.Value = ""

                    Dim param19 = New iDB2.iDB2Parameter("sorter_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param19.Direction = ParameterDirection.InputOutput
                    param19.Value = ""

                    Dim param20 = New iDB2.iDB2Parameter("sorter_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param20.Direction = ParameterDirection.InputOutput
                    param20.Value = ""

                    Dim param21 = New iDB2.iDB2Parameter("sorter_salgstype", iDB2.iDB2DbType.iDB2Char)
                    param21.Direction = ParameterDirection.InputOutput
                    param21.Value = ""

                    Dim param22 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param22.Direction = ParameterDirection.InputOutput
                    param22.Value = ""

                    Dim param23 = New iDB2.iDB2Parameter("fra_varenr", iDB2.iDB2DbType.iDB2Char)
                    param23.Direction = ParameterDirection.InputOutput
                    param23.Value = ""

                    Dim param24 = New iDB2.iDB2Parameter("til_varenr", iDB2.iDB2DbType.iDB2Char)
                    param24.Direction = ParameterDirection.InputOutput
                    param24.Value = ""

                    Dim param25 = New iDB2.iDB2Parameter("fra_priskode", iDB2.iDB2DbType.iDB2Char)
                    param25.Direction = ParameterDirection.InputOutput
                    param25.Value = ""

                    Dim param26 = New iDB2.iDB2Parameter("til_priskode", iDB2.iDB2DbType.iDB2Char)
                    param26.Direction = ParameterDirection.InputOutput
                    param26.Value = ""

                    Dim param27 = New iDB2.iDB2Parameter("fra_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param27.Direction = ParameterDirection.InputOutput
                    param27.Value = ""

                    Dim param28 = New iDB2.iDB2Parameter("til_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param28.Direction = ParameterDirection.InputOutput
                    param28.Value = ""

                    Dim param29 = New iDB2.iDB2Parameter("merkekode", iDB2.iDB2DbType.iDB2Char)
                    param29.Direction = ParameterDirection.InputOutput
                    param29.Value = ""

                    Dim param30 = New iDB2.iDB2Parameter("fra_leverandor", iDB2.iDB2DbType.iDB2Char)
                    param30.Direction = ParameterDirection.InputOutput
                    param30.Value = ""

                    Dim param31 = New iDB2.iDB2Parameter("til_leverandor", iDB2.iDB2DbType.iDB2Char)
                    param31.Direction = ParameterDirection.InputOutput
                    param31.Value = ""

                    Dim param32 = New iDB2.iDB2Parameter("skriv_merke", iDB2.iDB2DbType.iDB2Char)
                    param32.Direction = ParameterDirection.InputOutput
                    param32.Value = ""

                    Dim param33 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param33.Direction = ParameterDirection.InputOutput
                    ' returkode goes out as "01" and its returned value is not copied into any
                    ' property.
                    param33.Value = "01"

                    ' The order and count (33) must stay in step with the ? markers in CommandText
                    ' and with the procedure's parameter list.
                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                        .Add(param10)
                        .Add(param11)
                        .Add(param12)
                        .Add(param13)
                        .Add(param14)
                        .Add(param15)
                        .Add(param16)
                        .Add(param17)
                        .Add(param18)
                        .Add(param19)
                        .Add(param20)
                        .Add(param21)
                        .Add(param22)
                        .Add(param23)
                        .Add(param24)
                        .Add(param25)
                        .Add(param26)
                        .Add(param27)
                        .Add(param28)
                        .Add(param29)
                        .Add(param30)
                        .Add(param31)
                        .Add(param32)
                        .Add(param33)
                    End With
                    ' After ExecuteNonQuery returns, each parameter's Value holds what the
                    ' procedure wrote back. The assignments below read those values.
                    cmd.ExecuteNonQuery()

                    ' Trimmed so the properties hold no fixed-width padding. HentRapportUtskrift
                    ' sends these trimmed values back.
                    Utvelgelsestype = param1.Value.ToString().Trim
                    ' A DBNull output becomes "" through ToString, so a slot the procedure leaves
                    ' empty still yields an empty property rather than an error.
                    FraLagernr = param2.Value.ToString().Trim
                    TilLagernr = param3.Value.ToString().Trim
                    FraDato = param4.Value.ToString().Trim
                    TilDato = param5.Value.ToString().Trim
                    Fakturert_registrert_kode = param6.Value.ToString().Trim
                    Dele_verksted_system_kode = param7.Value.ToString().Trim
                    Sum_pr_vare = param8.Value.ToString().Trim
                    Listetype = param9.Value.ToString().Trim
                    Fra_Selgernr = param10.Value.ToString().Trim
                    Til_Selgernr = param11.Value.ToString().Trim
                    Fra_Varegruppe = param12.Value.ToString().Trim
                    Til_Varegruppe = param13.Value.ToString().Trim
                    Fra_Salgskanal = param14.Value.ToString().Trim
                    Til_Salgskanal = param15.Value.ToString().Trim
                    Salgstype = param16.Value.ToString().Trim
                    Fakturatype = param17.Value.ToString().Trim
                    Sorter_Selger = param18.Value.ToString().Trim
                    Sorter_Varegruppe = param19.Value.ToString().Trim
                    Sorter_Salgskanal = param20.Value.ToString().Trim
                    Sorter_Sagstype = param21.Value.ToString().Trim
                    Sorter_Fakturatype = param22.Value.ToString().Trim
                    Fra_Varenr = param23.Value.ToString().Trim
                    Til_Varenr = param24.Value.ToString().Trim
                    Fra_Priskode = param25.Value.ToString().Trim
                    Til_Priskode = param26.Value.ToString().Trim
                    Fra_Produktkode = param27.Value.ToString().Trim
                    Til_Produktkode = param28.Value.ToString().Trim
                    Merkekode = param29.Value.ToString().Trim
                    Fra_Leverandor = param30.Value.ToString().Trim
                    Til_Leverandor = param31.Value.ToString().Trim
                    Skriv_Merke = param32.Value.ToString().Trim
                End Using
            End Sub

            ''' <summary>
            ''' Calls dtp405r, which takes 29 parameters: there is no merkekode, leverandor range or
            ''' skriv_merke, and returkode is the 29th. Merkekode, Fra_Leverandor, Til_Leverandor
            ''' and Skriv_Merke keep whatever they held.
            ''' </summary>
            Public Sub __HentValg(server As Iseries.Server)
                ' Like HentValg, this builds a fresh command and fresh parameters for a single
                ' call.
                Using cmd As New iDB2.iDB2Command()
                    cmd.CommandText = "call ixneRa.dtp405r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    ' Names and positions 1 to 28 match HentValg one for one, so each property
                    ' lands in the same slot for both procedures.
                    Dim param1 = New iDB2.iDB2Parameter("utvelgelsestype", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    param1.Value = ""

                    Dim param2 = New iDB2.iDB2Parameter("fra_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = ""

                    Dim param3 = New iDB2.iDB2Parameter("til_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = ""

                    Dim param4 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = ""

                    Dim param5 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = ""

                    Dim param6 = New iDB2.iDB2Parameter("fr_kode", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = ""

                    Dim param7 = New iDB2.iDB2Parameter("system_kode", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = ""

                    Dim param8 = New iDB2.iDB2Parameter("sum_pr_vare", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = ""

                    Dim param9 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = ""

                    Dim param10 = New iDB2.iDB2Parameter("fra_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param10.Direction = ParameterDirection.InputOutput
                    param10.Value = ""

                    Dim param11 = New iDB2.iDB2Parameter("til_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param11.Direction = ParameterDirection.InputOutput
                    param11.Value = ""

                    Dim param12 = New iDB2.iDB2Parameter("fra_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param12.Direction = ParameterDirection.InputOutput
                    param12.Value = ""

                    Dim param13 = New iDB2.iDB2Parameter("til_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param13.Direction = ParameterDirection.InputOutput
                    param13.Value = ""

                    Dim param14 = New iDB2.iDB2Parameter("fra_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param14.Direction = ParameterDirection.InputOutput
                    param14.Value = ""

                    Dim param15 = New iDB2.iDB2Parameter("til_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param15.Direction = ParameterDirection.InputOutput
                    param15.Value = ""

                    Dim param16 = New iDB2.iDB2Parameter("salgstype", iDB2.iDB2DbType.iDB2Char)
                    param16.Direction = ParameterDirection.InputOutput
                    param16.Value = ""

                    Dim param17 = New iDB2.iDB2Parameter("fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param17.Direction = ParameterDirection.InputOutput
                    param17.Value = ""

                    Dim param18 = New iDB2.iDB2Parameter("sorter_selger", iDB2.iDB2DbType.iDB2Char)
                    param18.Direction = ParameterDirection.InputOutput
                    param18.Value = ""

                    Dim param19 = New iDB2.iDB2Parameter("sorter_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param19.Direction = ParameterDirection.InputOutput
                    param19.Value = ""

                    Dim param20 = New iDB2.iDB2Parameter("sorter_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param20.Direction = ParameterDirection.InputOutput
                    param20.Value = ""

                    Dim param21 = New iDB2.iDB2Parameter("sorter_salgstype", iDB2.iDB2DbType.iDB2Char)
                    param21.Direction = ParameterDirection.InputOutput
                    param21.Value = ""

                    Dim param22 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param22.Direction = ParameterDirection.InputOutput
                    param22.Value = ""

                    Dim param23 = New iDB2.iDB2Parameter("fra_varenr", iDB2.iDB2DbType.iDB2Char)
                    param23.Direction = ParameterDirection.InputOutput
                    param23.Value = ""

                    Dim param24 = New iDB2.iDB2Parameter("til_varenr", iDB2.iDB2DbType.iDB2Char)
                    param24.Direction = ParameterDirection.InputOutput
                    param24.Value = ""

                    Dim param25 = New iDB2.iDB2Parameter("fra_priskode", iDB2.iDB2DbType.iDB2Char)
                    param25.Direction = ParameterDirection.InputOutput
                    param25.Value = ""

                    Dim param26 = New iDB2.iDB2Parameter("til_priskode", iDB2.iDB2DbType.iDB2Char)
                    param26.Direction = ParameterDirection.InputOutput
                    param26.Value = ""

                    Dim param27 = New iDB2.iDB2Parameter("fra_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param27.Direction = ParameterDirection.InputOutput
                    param27.Value = ""

                    Dim param28 = New iDB2.iDB2Parameter("til_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param28.Direction = ParameterDirection.InputOutput
                    param28.Value = ""

                    Dim param29 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param29.Direction = ParameterDirection.InputOutput
                    param29.Value = "01"

                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                        .Add(param10)
                        .Add(param11)
                        .Add(param12)
                        .Add(param13)
                        .Add(param14)
                        .Add(param15)
                        .Add(param16)
                        .Add(param17)
                        .Add(param18)
                        .Add(param19)
                        .Add(param20)
                        .Add(param21)
                        .Add(param22)
                        .Add(param23)
                        .Add(param24)
                        .Add(param25)
                        .Add(param26)
                        .Add(param27)
                        .Add(param28)
                        .Add(param29)
                    End With
                    ' As in HentValg, the values read below are the ones the procedure left in
                    ' each parameter after this call.
                    cmd.ExecuteNonQuery()

                    Utvelgelsestype = param1.Value.ToString().Trim
                    FraLagernr = param2.Value.ToString().Trim
                    TilLagernr = param3.Value.ToString().Trim
                    FraDato = param4.Value.ToString().Trim
                    TilDato = param5.Value.ToString().Trim
                    Fakturert_registrert_kode = param6.Value.ToString().Trim
                    Dele_verksted_system_kode = param7.Value.ToString().Trim
                    Sum_pr_vare = param8.Value.ToString().Trim
                    Listetype = param9.Value.ToString().Trim
                    Fra_Selgernr = param10.Value.ToString().Trim
                    Til_Selgernr = param11.Value.ToString().Trim
                    Fra_Varegruppe = param12.Value.ToString().Trim
                    Til_Varegruppe = param13.Value.ToString().Trim
                    Fra_Salgskanal = param14.Value.ToString().Trim
                    Til_Salgskanal = param15.Value.ToString().Trim
                    Salgstype = param16.Value.ToString().Trim
                    Fakturatype = param17.Value.ToString().Trim
                    Sorter_Selger = param18.Value.ToString().Trim
                    Sorter_Varegruppe = param19.Value.ToString().Trim
                    Sorter_Salgskanal = param20.Value.ToString().Trim
                    Sorter_Sagstype = param21.Value.ToString().Trim
                    Sorter_Fakturatype = param22.Value.ToString().Trim
                    Fra_Varenr = param23.Value.ToString().Trim
                    Til_Varenr = param24.Value.ToString().Trim
                    Fra_Priskode = param25.Value.ToString().Trim
                    Til_Priskode = param26.Value.ToString().Trim
                    Fra_Produktkode = param27.Value.ToString().Trim
                    Til_Produktkode = param28.Value.ToString().Trim
                End Using
            End Sub

            ''' <summary>
            ''' Sends the current properties to dtp405rny with returkode "06". The first column of
            ''' every returned row becomes one printout line, in the order returned; no rows give an
            ''' empty list. Properties never set are Nothing, so HentValg normally runs first.
            ''' </summary>
            Public Function HentRapportUtskrift(server As Iseries.Server) As List(Of String)
                Dim liste As New List(Of String)

                ' The same 33 markers as HentValg, so every property is sent to the slot it was
                ' read from.
                Using cmd As New iDB2.iDB2Command()
                    cmd.CommandText = "call ixneRa.dtp405rny(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    Dim param1 = New iDB2.iDB2Parameter("utvelgelsestype", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    ' Each property goes back as it stands. After HentValg, that is the trimmed
                    ' value the procedure returned, plus any change the caller made.
                    param1.Value = Utvelgelsestype

                    Dim param2 = New iDB2.iDB2Parameter("fra_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = FraLagernr

                    Dim param3 = New iDB2.iDB2Parameter("til_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = TilLagernr

                    Dim param4 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = FraDato

                    Dim param5 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = TilDato

                    ' This is the sixth slot, which HentValg reads under the name fr_kode.
                    Dim param6 = New iDB2.iDB2Parameter("fakturert_registrert_kode", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = Fakturert_registrert_kode

                    ' This is the seventh slot, which HentValg reads under the name system_kode.
                    Dim param7 = New iDB2.iDB2Parameter("dele_verksted_system_kode", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = Dele_verksted_system_kode

                    Dim param8 = New iDB2.iDB2Parameter("sum_pr_vare", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = Sum_pr_vare

                    Dim param9 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = Listetype

                    Dim param10 = New iDB2.iDB2Parameter("fra_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param10.Direction = ParameterDirection.InputOutput
                    param10.Value = Fra_Selgernr

                    Dim param11 = New iDB2.iDB2Parameter("til_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param11.Direction = ParameterDirection.InputOutput
                    param11.Value = Til_Selgernr

                    Dim param12 = New iDB2.iDB2Parameter("fra_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param12.Direction = ParameterDirection.InputOutput
                    param12.Value = Fra_Varegruppe

                    Dim param13 = New iDB2.iDB2Parameter("til_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param13.Direction = ParameterDirection.InputOutput
                    param13.Value = Til_Varegruppe

                    Dim param14 = New iDB2.iDB2Parameter("fra_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param14.Direction = ParameterDirection.InputOutput
                    param14.Value = Fra_Salgskanal

                    Dim param15 = New iDB2.iDB2Parameter("til_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param15.Direction = ParameterDirection.InputOutput
                    param15.Value = Til_Salgskanal

                    Dim param16 = New iDB2.iDB2Parameter("salgstype", iDB2.iDB2DbType.iDB2Char)
                    param16.Direction = ParameterDirection.InputOutput
                    param16.Value = Salgstype

                    Dim param17 = New iDB2.iDB2Parameter("fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param17.Direction = ParameterDirection.InputOutput
                    param17.Value = Fakturatype

                    Dim param18 = New iDB2.iDB2Parameter("sorter_selger", iDB2.iDB2DbType.iDB2Char)
                    param18.Direction = ParameterDirection.InputOutput
                    param18.Value = Sorter_Selger

                    Dim param19 = New iDB2.iDB2Parameter("sorter_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param19.Direction = ParameterDirection.InputOutput
                    param19.Value = Sorter_Varegruppe

                    Dim param20 = New iDB2.iDB2Parameter("sorter_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param20.Direction = ParameterDirection.InputOutput
                    param20.Value = Sorter_Salgskanal

                    Dim param21 = New iDB2.iDB2Parameter("sorter_salgstype", iDB2.iDB2DbType.iDB2Char)
                    param21.Direction = ParameterDirection.InputOutput
                    ' sorter_salgstype is fed from the property Sorter_Sagstype.
                    param21.Value = Sorter_Sagstype

                    Dim param22 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param22.Direction = ParameterDirection.InputOutput
                    param22.Value = Sorter_Fakturatype

                    Dim param23 = New iDB2.iDB2Parameter("fra_varenr", iDB2.iDB2DbType.iDB2Char)
                    param23.Direction = ParameterDirection.InputOutput
                    param23.Value = Fra_Varenr

                    Dim param24 = New iDB2.iDB2Parameter("til_varenr", iDB2.iDB2DbType.iDB2Char)
                    param24.Direction = ParameterDirection.InputOutput
                    param24.Value = Til_Varenr

                    Dim param25 = New iDB2.iDB2Parameter("fra_priskode", iDB2.iDB2DbType.iDB2Char)
                    param25.Direction = ParameterDirection.InputOutput
                    param25.Value = Fra_Priskode

                    Dim param26 = New iDB2.iDB2Parameter("til_priskode", iDB2.iDB2DbType.iDB2Char)
                    param26.Direction = ParameterDirection.InputOutput
                    param26.Value = Til_Priskode

                    Dim param27 = New iDB2.iDB2Parameter("fra_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param27.Direction = ParameterDirection.InputOutput
                    ' The produktgruppe parameters are fed from Fra_Produktkode and
                    ' Til_Produktkode.
                    param27.Value = Fra_Produktkode

                    Dim param28 = New iDB2.iDB2Parameter("til_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param28.Direction = ParameterDirection.InputOutput
                    param28.Value = Til_Produktkode

                    Dim param29 = New iDB2.iDB2Parameter("merkekode", iDB2.iDB2DbType.iDB2Char)
                    param29.Direction = ParameterDirection.InputOutput
                    param29.Value = Merkekode

                    Dim param30 = New iDB2.iDB2Parameter("fra_leverandor", iDB2.iDB2DbType.iDB2Char)
                    param30.Direction = ParameterDirection.InputOutput
                    param30.Value = Fra_Leverandor

                    Dim param31 = New iDB2.iDB2Parameter("til_leverandor", iDB2.iDB2DbType.iDB2Char)
                    param31.Direction = ParameterDirection.InputOutput
                    param31.Value = Til_Leverandor

                    Dim param32 = New iDB2.iDB2Parameter("skriv_merke", iDB2.iDB2DbType.iDB2Char)
                    param32.Direction = ParameterDirection.InputOutput
                    param32.Value = Skriv_Merke

                    Dim param33 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param33.Direction = ParameterDirection.InputOutput
                    param33.Value = "06"

                    ' Same 33-parameter order as in HentValg; both calls must match the procedure.
                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                        .Add(param10)
                        .Add(param11)
                        .Add(param12)
                        .Add(param13)
                        .Add(param14)
                        .Add(param15)
                        .Add(param16)
                        .Add(param17)
                        .Add(param18)
                        .Add(param19)
                        .Add(param20)
                        .Add(param21)
                        .Add(param22)
                        .Add(param23)
                        .Add(param24)
                        .Add(param25)
                        .Add(param26)
                        .Add(param27)
                        .Add(param28)
                        .Add(param29)
                        .Add(param30)
                        .Add(param31)
                        .Add(param32)
                        .Add(param33)
                    End With

                    ' Only column 0 is read; each row becomes one list entry.
                    Using dr As iDB2.iDB2DataReader = cmd.ExecuteReader()
                        While (dr.Read)
                            ' A DBNull in column 0 turns into "" through ToString, and the entry
                            ' is still added, so blank printout lines keep their place.
                            liste.Add(dr(0).ToString)
                        End While
                        dr.Close()
                    End Using
                End Using

                ' The lines are not trimmed, so leading and trailing spaces the procedure produced
                ' stay in each entry.
                Return liste
            End Function

            ''' <summary>
            ''' Printout counterpart of __HentValg. It calls dtp405r with 29 parameters and
            ''' returkode "06". Merkekode, the leverandor range and Skriv_Merke are not sent.
            ''' </summary>
            Public Function __HentRapportUtskrift(server As Iseries.Server) As List(Of String)
                Dim liste As New List(Of String)

                Using cmd As New iDB2.iDB2Command()
                    ' The 29-marker text matches __HentValg. Calling this after HentValg still
                    ' sends the first 28 properties HentValg filled.
                    cmd.CommandText = "call ixneRa.dtp405r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    Dim param1 = New iDB2.iDB2Parameter("utvelgelsestype", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    param1.Value = Utvelgelsestype

                    Dim param2 = New iDB2.iDB2Parameter("fra_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = FraLagernr

                    Dim param3 = New iDB2.iDB2Parameter("til_lagernr", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = TilLagernr

                    Dim param4 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = FraDato

                    Dim param5 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = TilDato

                    ' This is the sixth slot again; __HentValg reads it under the name fr_kode.
                    Dim param6 = New iDB2.iDB2Parameter("fakturert_registrert_kode", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = Fakturert_registrert_kode

                    Dim param7 = New iDB2.iDB2Parameter("dele_verksted_system_kode", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = Dele_verksted_system_kode

                    Dim param8 = New iDB2.iDB2Parameter("sum_pr_vare", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = Sum_pr_vare

                    Dim param9 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = Listetype

                    Dim param10 = New iDB2.iDB2Parameter("fra_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param10.Direction = ParameterDirection.InputOutput
                    param10.Value = Fra_Selgernr

                    Dim param11 = New iDB2.iDB2Parameter("til_selgernr", iDB2.iDB2DbType.iDB2Char)
                    param11.Direction = ParameterDirection.InputOutput
                    param11.Value = Til_Selgernr

                    Dim param12 = New iDB2.iDB2Parameter("fra_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param12.Direction = ParameterDirection.InputOutput
                    param12.Value = Fra_Varegruppe

                    Dim param13 = New iDB2.iDB2Parameter("til_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param13.Direction = ParameterDirection.InputOutput
                    param13.Value = Til_Varegruppe

                    Dim param14 = New iDB2.iDB2Parameter("fra_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param14.Direction = ParameterDirection.InputOutput
                    param14.Value = Fra_Salgskanal

                    Dim param15 = New iDB2.iDB2Parameter("til_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param15.Direction = ParameterDirection.InputOutput
                    param15.Value = Til_Salgskanal

                    Dim param16 = New iDB2.iDB2Parameter("salgstype", iDB2.iDB2DbType.iDB2Char)
                    param16.Direction = ParameterDirection.InputOutput
                    param16.Value = Salgstype

                    Dim param17 = New iDB2.iDB2Parameter("fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param17.Direction = ParameterDirection.InputOutput
                    param17.Value = Fakturatype

                    Dim param18 = New iDB2.iDB2Parameter("sorter_selger", iDB2.iDB2DbType.iDB2Char)
                    param18.Direction = ParameterDirection.InputOutput
                    param18.Value = Sorter_Selger

                    Dim param19 = New iDB2.iDB2Parameter("sorter_varegruppe", iDB2.iDB2DbType.iDB2Char)
                    param19.Direction = ParameterDirection.InputOutput
                    param19.Value = Sorter_Varegruppe

                    Dim param20 = New iDB2.iDB2Parameter("sorter_salgskanal", iDB2.iDB2DbType.iDB2Char)
                    param20.Direction = ParameterDirection.InputOutput
                    param20.Value = Sorter_Salgskanal

                    Dim param21 = New iDB2.iDB2Parameter("sorter_salgstype", iDB2.iDB2DbType.iDB2Char)
                    param21.Direction = ParameterDirection.InputOutput
                    param21.Value = Sorter_Sagstype

                    Dim param22 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param22.Direction = ParameterDirection.InputOutput
                    param22.Value = Sorter_Fakturatype

                    Dim param23 = New iDB2.iDB2Parameter("fra_varenr", iDB2.iDB2DbType.iDB2Char)
                    param23.Direction = ParameterDirection.InputOutput
                    param23.Value = Fra_Varenr

                    Dim param24 = New iDB2.iDB2Parameter("til_varenr", iDB2.iDB2DbType.iDB2Char)
                    param24.Direction = ParameterDirection.InputOutput
                    param24.Value = Til_Varenr

                    Dim param25 = New iDB2.iDB2Parameter("fra_priskode", iDB2.iDB2DbType.iDB2Char)
                    param25.Direction = ParameterDirection.InputOutput
                    param25.Value = Fra_Priskode

                    Dim param26 = New iDB2.iDB2Parameter("til_priskode", iDB2.iDB2DbType.iDB2Char)
                    param26.Direction = ParameterDirection.InputOutput
                    param26.Value = Til_Priskode

                    Dim param27 = New iDB2.iDB2Parameter("fra_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param27.Direction = ParameterDirection.InputOutput
                    param27.Value = Fra_Produktkode

                    Dim param28 = New iDB2.iDB2Parameter("til_produktgruppe", iDB2.iDB2DbType.iDB2Char)
                    param28.Direction = ParameterDirection.InputOutput
                    param28.Value = Til_Produktkode

                    Dim param29 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param29.Direction = ParameterDirection.InputOutput
                    param29.Value = "06"

                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                        .Add(param10)
                        .Add(param11)
                        .Add(param12)
                        .Add(param13)
                        .Add(param14)
                        .Add(param15)
                        .Add(param16)
                        .Add(param17)
                        .Add(param18)
                        .Add(param19)
                        .Add(param20)
                        .Add(param21)
                        .Add(param22)
                        .Add(param23)
                        .Add(param24)
                        .Add(param25)
                        .Add(param26)
                        .Add(param27)
                        .Add(param28)
                        .Add(param29)
                    End With

                    ' As in HentRapportUtskrift, column 0 of each row becomes one untrimmed line,
                    ' and DBNull becomes "".
                    Using dr As iDB2.iDB2DataReader = cmd.ExecuteReader()
                        While (dr.Read)
                            liste.Add(dr(0).ToString)
                        End While
                        dr.Close()
                    End Using
                End Using

                Return liste
            End Function
        End Class

        ''' <summary>
        ''' Cash-sales report for one department chosen per call: "D" uses dlp404R and "V" uses
        ''' dtp419R. The department is not stored, so HentRapportUtskrift must get the same value
        ''' that HentValg got.
        ''' </summary>
        Public Class Kontantsalg
            ''' <summary>
            ''' FraDato and TilDato hold the procedure's raw output text, with any padding kept.
            ''' </summary>
            Public Property FraDato As String
            Public Property TilDato As String

            ''' <summary>
            ''' Reads the default date range from the department's procedure into FraDato and
            ''' TilDato.
            ''' </summary>
            Public Sub HentValg(department As String, server As Iseries.Server)
                ' The command and its three parameters are built fresh on each call, so nothing
                ' from an earlier department choice carries over.
                Using cmd As New iDB2.iDB2Command()
                    With cmd
                        .Connection = server.Connection
                        ' Only "D" and "V" set CommandText. Any other department leaves the
                        ' command without a procedure to call.
                        If department = "D" Then
                            .CommandText = "call ixneRa.dlp404R(?,?,?)"
                        ElseIf department = "V" Then
                            .CommandText = "call ixneRa.dtp419R(?,?,?)"
                        End If

                        ' Both dates go out blank; the procedure is expected to fill them in its
                        ' reply.
                        Dim param1 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                        param1.Direction = ParameterDirection.InputOutput
                        param1.Value = ""

                        Dim param2 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                        param2.Direction = ParameterDirection.InputOutput
                        param2.Value = ""

                        Dim param3 = New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
                        param3.Direction = ParameterDirection.InputOutput
                        ' The choices call sends "01"; HentRapportUtskrift sends "06" to the same
                        ' procedure.
                        param3.Value = "01"

                        .Parameters.Add(param1)
                        .Parameters.Add(param2)
                        .Parameters.Add(param3)
                        ' ExecuteNonQuery runs whichever procedure the department selected. The
                        ' kode slot is not read back afterwards.
                        .ExecuteNonQuery()

                        ' Unlike the other classes, these values are not trimmed. They go back to
                        ' HentRapportUtskrift exactly as the procedure returned them.
                        FraDato = param1.Value.ToString()
                        ' A DBNull date becomes "" through ToString. That empty text is then sent
                        ' back unchanged by HentRapportUtskrift.
                        TilDato = param2.Value.ToString()
                    End With
                End Using
            End Sub

            ''' <summary>
            ''' Sends FraDato and TilDato back with kode "06" and returns column 0 of each row as
            ''' one printout line.
            ''' </summary>
            Public Function HentRapportUtskrift(department As String, server As Iseries.Server) As List(Of String)
                ' The list stays empty when the procedure returns no rows.
                Dim liste As New List(Of String)

                Using cmd As New iDB2.iDB2Command()
                    ' The same department choice as HentValg; it must be "D" or "V" to select a
                    ' procedure.
                    If department = "D" Then
                        cmd.CommandText = "call ixneRa.dlp404R(?,?,?)"
                    ElseIf department = "V" Then
                        cmd.CommandText = "call ixneRa.dtp419R(?,?,?)"
                    End If
                    ' The connection is set after CommandText here, the reverse of HentValg.
                    ' Either order works as long as both are set before ExecuteReader.
                    cmd.Connection = server.Connection

                    Dim param1 = New iDB2.iDB2Parameter("fra_dato", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    ' FraDato is sent exactly as HentValg stored it. If HentValg never ran on this
                    ' instance, the property is still Nothing.
                    param1.Value = FraDato

                    Dim param2 = New iDB2.iDB2Parameter("til_dato", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = TilDato

                    Dim param3 = New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = "06"

                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                    End With

                    ' Column 0 of each returned row becomes one printout line, in the order the
                    ' procedure returns them.
                    Dim dr As iDB2.iDB2DataReader = cmd.ExecuteReader()
                    While (dr.Read)
                        liste.Add(dr(0).ToString)
                    End While
                    dr.Close()
                End Using

                Return liste
            End Function
        End Class

        ''' <summary>
        ''' Choices and printout for dtp406r with nine parameters. HentValg fills the eight
        ''' properties. HentRapportUtskrift sends them back with returkode "06" and returns column 0
        ''' of each row.
        ''' </summary>
        Public Class Salgsrapport
            ''' <summary>
            ''' The eight properties map in order to the first eight of the nine dtp406r parameters.
            ''' The ninth, returkode, is not stored.
            ''' </summary>
            Public Property FraLager As String
            Public Property TilLager As String
            Public Property FraDato As String
            Public Property TilDato As String
            Public Property FakturertRegistrertKode As String
            Public Property Listetype As String
            Public Property SorterFakturatype As String
            Public Property SorterLayoutkode As String

            Public Sub HentValg(server As Iseries.Server)
                Using cmd As New iDB2.iDB2Command()
                    ' Sends eight blank values and returkode "01". The returned values are trimmed
                    ' into the properties.
                    cmd.CommandText = "call ixneRa.dtp406r(?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    ' Every value slot goes out blank, so the procedure alone decides the defaults
                    ' that come back.
                    Dim param1 = New iDB2.iDB2Parameter("fralager", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    param1.Value = ""

                    Dim param2 = New iDB2.iDB2Parameter("tillager", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = ""

                    Dim param3 = New iDB2.iDB2Parameter("fradato", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = ""

                    Dim param4 = New iDB2.iDB2Parameter("tildato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = ""

                    Dim param5 = New iDB2.iDB2Parameter("fakturert_registrert_kode", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = ""

                    Dim param6 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = ""

                    Dim param7 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = ""

                    Dim param8 = New iDB2.iDB2Parameter("sorter_layoutkode", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = ""

                    Dim param9 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = "01"

                    ' The order follows the nine ? markers; keep it in step with the procedure.
                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                    End With
                    ' After this call each parameter's Value holds the procedure's output. DBNull
                    ' outputs become "" through ToString when trimmed below.
                    cmd.ExecuteNonQuery()

                    FraLager = param1.Value.ToString().Trim
                    TilLager = param2.Value.ToString().Trim
                    FraDato = param3.Value.ToString().Trim
                    TilDato = param4.Value.ToString().Trim
                    FakturertRegistrertKode = param5.Value.ToString().Trim
                    Listetype = param6.Value.ToString().Trim
                    SorterFakturatype = param7.Value.ToString().Trim
                    SorterLayoutkode = param8.Value.ToString().Trim
                End Using
            End Sub

            ''' <summary>
            ''' The properties go back as they stand. If HentValg was skipped they are Nothing, and
            ''' that is what the parameters carry.
            ''' </summary>
            Public Function HentRapportUtskrift(server As Iseries.Server) As List(Of String)
                Dim liste As New List(Of String)

                Using cmd As New iDB2.iDB2Command()
                    ' Same procedure as HentValg; this call sends the property values and
                    ' returkode "06".
                    cmd.CommandText = "call ixneRa.dtp406r(?,?,?,?,?,?,?,?,?)"
                    cmd.Connection = server.Connection

                    Dim param1 = New iDB2.iDB2Parameter("fralager", iDB2.iDB2DbType.iDB2Char)
                    param1.Direction = ParameterDirection.InputOutput
                    ' Position and order match HentValg, so each property returns to the slot it
                    ' was read from.
                    param1.Value = FraLager

                    Dim param2 = New iDB2.iDB2Parameter("tillager", iDB2.iDB2DbType.iDB2Char)
                    param2.Direction = ParameterDirection.InputOutput
                    param2.Value = TilLager

                    Dim param3 = New iDB2.iDB2Parameter("fradato", iDB2.iDB2DbType.iDB2Char)
                    param3.Direction = ParameterDirection.InputOutput
                    param3.Value = FraDato

                    Dim param4 = New iDB2.iDB2Parameter("tildato", iDB2.iDB2DbType.iDB2Char)
                    param4.Direction = ParameterDirection.InputOutput
                    param4.Value = TilDato

                    Dim param5 = New iDB2.iDB2Parameter("fakturert_registrert_kode", iDB2.iDB2DbType.iDB2Char)
                    param5.Direction = ParameterDirection.InputOutput
                    param5.Value = FakturertRegistrertKode

                    Dim param6 = New iDB2.iDB2Parameter("listetype", iDB2.iDB2DbType.iDB2Char)
                    param6.Direction = ParameterDirection.InputOutput
                    param6.Value = Listetype

                    Dim param7 = New iDB2.iDB2Parameter("sorter_fakturatype", iDB2.iDB2DbType.iDB2Char)
                    param7.Direction = ParameterDirection.InputOutput
                    param7.Value = SorterFakturatype

                    Dim param8 = New iDB2.iDB2Parameter("sorter_layoutkode", iDB2.iDB2DbType.iDB2Char)
                    param8.Direction = ParameterDirection.InputOutput
                    param8.Value = SorterLayoutkode

                    Dim param9 = New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    param9.Direction = ParameterDirection.InputOutput
                    param9.Value = "06"

                    With cmd.Parameters
                        .Add(param1)
                        .Add(param2)
                        .Add(param3)
                        .Add(param4)
                        .Add(param5)
                        .Add(param6)
                        .Add(param7)
                        .Add(param8)
                        .Add(param9)
                    End With

                    ' Column 0 of each row becomes one printout line, in server order. A DBNull
                    ' yields "".
                    Dim dr As iDB2.iDB2DataReader = cmd.ExecuteReader()
                    While (dr.Read)
                        liste.Add(dr(0).ToString)
                    End While
                    dr.Close()
                End Using

                ' An empty list means the procedure returned no rows for the sent choices.
                Return liste
            End Function
        End Class

    End Class
End Namespace
