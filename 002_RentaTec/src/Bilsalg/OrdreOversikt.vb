' Reads car-sales orders and invoice data from DB2 for i tables through the caller's server
' connection. Two lookups return a single string and give "" when nothing is found: one calls a
' stored procedure to fetch a KID for an invoice, and the other maps an order number to its
' invoice number. Three list methods each build one SQL query. The query starts from a header
' table left-joined to customer, car and detail tables, and a where clause is chosen from which
' filters are non-empty. Each row is copied into an OrdreOversiktItem with every column trimmed.
' All methods are Shared, keep no state between calls and dispose their command when done.
Namespace Bilsalg
Public Class OrdreOversikt

    ''' <summary>
    ''' Calls the stored procedure and returns the KID only when the procedure sets the return code
    ''' to "00"; any other code leaves the result "". All five parameters are InputOutput, so the
    ''' procedure can write back into each of them, but only KID and the return code are read
    ''' afterwards.
    ''' </summary>
    Public Shared Function FinnKidForBilfaktura(ByVal fakturanr As String, ByVal kundenr As String, ByVal firmakode As String, ByVal server As RentaTec.Iseries.Server) As String
        Dim retval As String = ""
        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Command.Connection = server.Connection
            ' The ? markers are bound by position, not by the names given to the parameters. The
            ' Add order below must therefore match the procedure's parameter order.
            Command.CommandText = "Call ixnera.dap207r(?,?,?,?,?)"

            Dim firmaparam = New IBM.Data.DB2.iSeries.iDB2Parameter("firmakode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            firmaparam.Direction = ParameterDirection.InputOutput
            firmaparam.Value = firmakode

            Dim kundenrparam = New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kundenrparam.Direction = ParameterDirection.InputOutput
            kundenrparam.Value = kundenr

            Dim fakturanrparam = New IBM.Data.DB2.iSeries.iDB2Parameter("fakturanr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            fakturanrparam.Direction = ParameterDirection.InputOutput
            fakturanrparam.Value = fakturanr

            Dim kidparam = New IBM.Data.DB2.iSeries.iDB2Parameter("KID", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kidparam.Direction = ParameterDirection.InputOutput
            ' KID is sent empty and is filled in by the procedure.
            kidparam.Value = ""

            Dim returkodeparam = New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            returkodeparam.Direction = ParameterDirection.InputOutput
            returkodeparam.Value = "01" 'Sjekk om kid finnes

            ' The order of these calls is the binding order: firmakode, kundenr, fakturanr, KID,
            ' returkode.
            With Command.Parameters
                .Add(firmaparam)
                .Add(kundenrparam)
                .Add(fakturanrparam)
                .Add(kidparam)
                .Add(returkodeparam)
            End With

            Command.ExecuteNonQuery()

            ' Trim strips the padding of the fixed-length char value before comparing, and the KID
            ' is trimmed the same way before it is returned.
            If returkodeparam.Value.ToString.Trim = "00" Then 'Kid finnes
                retval = kidparam.Value.ToString.Trim()
            End If
        End Using

        Return retval
    End Function

    ''' <summary>
    ''' Looks up the invoice number for one order number in the BHHD table. Only the first row read
    ''' is used; with no matching row the result stays "".
    ''' </summary>
    Public Shared Function FinnFakturanrFraOrdrenr(ByVal ordrenr As String, ByVal server As RentaTec.Iseries.Server) As String
        Dim retval As String = ""
        ' The doubled quote at the end appends one literal double-quote character after the table
        ' name.
        Dim BaseFilePath As String = SystemSettings.LibPath & ".BHHD"""
        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Command.CommandText = "select pfnrfb fakturanr from " & BaseFilePath & " where ponrfb=@ordrenr"
            Command.Parameters.AddWithValue("@ordrenr", ordrenr)
            Command.Connection = server.Connection

            Dim reader = Command.ExecuteReader()
            If reader.Read Then
                ' DBNull converts to "" through ToString, so a null invoice number also gives "".
                retval = reader("fakturanr").ToString.Trim
            End If
            reader.Close()
            reader = Nothing
        End Using

        Return retval
    End Function

    ''' <summary>
    ''' Gå toverv selger. Viser kun felt tilgjengelig i orginalt ordresystem
    ''' </summary>
    Public Shared Function OppgjorteOrdrer(ByVal regnr As String, ByVal kundenr As String, ByVal datofra As Date, ByVal datotil As Date, ByVal server As RentaTec.Iseries.Server, Optional ByVal fakturanr As String = "") As List(Of OrdreOversiktItem)
        ' Returns orders of type F or C whose pfdtfb date lies inside the inclusive range, newest
        ' first. A non-empty fakturanr replaces all the other filters. Of the three list methods,
        ' only this one reads the invoice number, the internal number and the department text; the
        ' department text comes from a table in the write library.
        Dim BaseFileHeadPath As String = SystemSettings.LibPath & ".BHHD"""
        Dim BaseFileDetailPath As String = SystemSettings.LibPath & ".BHDT"""
        Dim BaseFileKunderPath As String = SystemSettings.LibPath & ".RESK"""
        Dim BaseFileBilPath As String = SystemSettings.LibPath & ".BREG"""
        Dim FakturaSpecialPath As String = SystemSettings.Sql_Write_Lib & ".BILFAKTINF"

        Dim retdata As New List(Of OrdreOversiktItem)
        Dim dagoppfra As String
        Dim mndoppfra As String
        Dim aarohele As String
        Dim dagtil As String
        Dim mndtil As String
        Dim aartilhele As String
        Dim datofra_ihele As Integer
        Dim datotil_ihele As Integer

        ' Month and day are Integers converted implicitly to strings, then zero-padded to two
        ' digits. This gives a fixed-width yyyyMMdd shape for four-digit years: month 3 becomes
        ' "03" and day 9 becomes "09".
        mndoppfra = datofra.Month
        If mndoppfra.Length = 1 Then
            mndoppfra = "0" + mndoppfra
        End If

        dagoppfra = datofra.Day
        If dagoppfra.Length = 1 Then
            dagoppfra = "0" + dagoppfra
        End If

        mndtil = datotil.Month
        If mndtil.Length = 1 Then
            mndtil = "0" + mndtil
        End If

        dagtil = datotil.Day
        If dagtil.Length = 1 Then
            dagtil = "0" + dagtil
        End If

        aarohele = datofra.Year
        aartilhele = datotil.Year

        ' CInt parses the joined digits, for example the year digits followed by "03" and "09"
        ' give an integer ending in 0309. That integer is compared numerically with pfdtfb in a
        ' between clause, so both ends of the range are included.
        datofra_ihele = CInt(aarohele & mndoppfra & dagoppfra)
        datotil_ihele = CInt(aartilhele & mndtil & dagtil)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Dim sql = ""
            ' The left joins keep every header row even when no customer, car, detail or extra
            ' invoice row matches, and the missing columns become "" on the item. The car join
            ' only pairs car rows whose bkodfb isn't 'U', so the order still appears with empty
            ' car fields in that case. The extra table is matched by casting bfonr to dec(7)
            ' before comparing it with ponrfb.
            sql = "select ptypfb ordretype," & _
            "ponrfb ordrenr," & _
            "pregfb regnr," & _
            "pknrfb kundenr," & _
            "psnrfb selgernr," & _
            "psknfb salgskanal," & _
            "pfdtfb ordredato," & _
            "pfnrfb fakturanr," & _
            "psqtfb sumlinje_sekvens," & _
            "psstfb salgsted," & _
            "pibnfb innbytteregnr," & _
            "pbkdfb bilkode," & _
            "pffdfb forfall," & _
            "pstsfb sluttmeldtstatus," & _
            "qtotfb ordresum," & _
            "rnvnfr kundenavn," & _
            "bmrkfb bilmerkekode," & _
            "bmarfb aarsmodell," & _
            "binrfb internnr," & _
            "pftpfb ordrekategori, " & _
            "bfavdtxt avdelingtxt" & _
            " from " & BaseFileHeadPath & _
                " left join " & BaseFileKunderPath & " on rktofr=pknrfb " & _
                "left join " & BaseFileBilPath & " on bregfb=pregfb and bkodfb <> 'U' " & _
                "left join " & BaseFileDetailPath & " on qonrfb=ponrfb and qseqfb=psqtfb " & _
                "left join " & FakturaSpecialPath & " on cast(bfonr as dec (7))=ponrfb"

            ' When an invoice number is given, the date range, regnr, kundenr and order-type
            ' filters are all skipped, and the number is matched as a prefix: "123" becomes "123%"
            ' against pfnrfb cast to char(7).
            If Not fakturanr = "" Then
                sql = sql & " where cast(pfnrfb as char(7)) LIKE @fakturanr"
                Command.Parameters.AddWithValue("@fakturanr", fakturanr & "%")
            ElseIf regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where (pfdtfb between " & datofra_ihele & " and " & datotil_ihele & ") and (ptypfb='F' or ptypfb='C')"
            ElseIf Not regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where (pfdtfb between " & datofra_ihele & " and " & datotil_ihele & ") and (ptypfb='F' or ptypfb='C') and pregfb=@regnr"
                Command.Parameters.AddWithValue("@regnr", regnr)
            ElseIf regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where (pfdtfb between " & datofra_ihele & " and " & datotil_ihele & ") and (ptypfb='F' or ptypfb='C') and pknrfb=@kundenr"
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            ElseIf Not regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where (pfdtfb between " & datofra_ihele & " and " & datotil_ihele & ") and (ptypfb='F' or ptypfb='C') and pregfb=@regnr and pknrfb=@kundenr"
                Command.Parameters.AddWithValue("@regnr", regnr)
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            End If
            ' Rows are sorted by invoice date and then by invoice number, both descending, so
            ' several invoices on the same day stay in a fixed order.
            sql = sql & " order by pfdtfb desc,pfnrfb desc"

            Command.Connection = server.Connection
            Command.CommandText = sql

            ' Every column is read by its alias and trimmed; a null column becomes "" through
            ' DBNull.ToString.
            Dim reader = Command.ExecuteReader()
            Dim item As OrdreOversiktItem
            While reader.Read()
                item = New OrdreOversiktItem
                With item
                    .Ordretype = reader("ordretype").ToString.Trim
                    .Ordrenr = reader("ordrenr").ToString.Trim
                    .Fakturanr = reader("fakturanr").ToString.Trim
                    .Regnr = reader("regnr").ToString.Trim
                    .Kundenr = reader("kundenr").ToString.Trim
                    .Selgernr = reader("selgernr").ToString.Trim
                    .Salgskanal = reader("salgskanal").ToString.Trim
                    .Ordredato = reader("ordredato").ToString.Trim
                    .Sumlinje_sekvens = reader("sumlinje_sekvens").ToString.Trim
                    .Salgsted = reader("salgsted").ToString.Trim
                    .Innbytteregnr = reader("innbytteregnr").ToString.Trim
                    .Bilkode = reader("bilkode").ToString.Trim
                    .Forfall = reader("forfall").ToString.Trim
                    .Ordresum = reader("ordresum").ToString.Trim
                    .Bilmerkekode = reader("bilmerkekode").ToString.Trim
                    .Bilaarsmodell = reader("aarsmodell").ToString.Trim
                    .Kundenavn = reader("kundenavn").ToString.Trim
                    .Sluttmeldtstatus = reader("sluttmeldtstatus").ToString.Trim
                    .Ordrekategori = reader("ordrekategori").ToString.Trim
                    ' Internnr and AvdelingTxt are filled only here among this class's list
                    ' methods.
                    .Internnr = reader("internnr").ToString.Trim
                    .AvdelingTxt = reader("avdelingtxt").ToString.Trim

                End With
                retdata.Add(item)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return retdata
    End Function

    ''' <summary>
    ''' Gå toverv selger. Viser kun felt tilgjengelig i orginalt ordresystem
    ''' </summary>
    Public Shared Function HentBilTilbudOrdrer(ByVal regnr As String, ByVal kundenr As String, ByVal server As RentaTec.Iseries.Server) As List(Of OrdreOversiktItem)
        ' Returns rows of type T from BHEAD rather than the BHHD table used by OppgjorteOrdrer,
        ' ordered by order number with the newest first. There is no date filter, and ordredato
        ' here comes from podtfb.
        Dim BaseFileHeadPath As String = SystemSettings.LibPath & ".BHEAD"""
        Dim BaseFileDetailPath As String = SystemSettings.LibPath & ".BDET"""
        Dim BaseFileKunderPath As String = SystemSettings.LibPath & ".RESK"""
        Dim BaseFileBilPath As String = SystemSettings.LibPath & ".BREG"""

        Dim retdata As New List(Of OrdreOversiktItem)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Dim sql = ""
            sql = "select ptypfb ordretype," & _
            "ponrfb ordrenr," & _
            "pregfb regnr," & _
            "pknrfb kundenr," & _
            "psnrfb selgernr," & _
            "psknfb salgskanal," & _
            "podtfb ordredato," & _
            "psqtfb sumlinje_sekvens," & _
            "psstfb salgsted," & _
            "pibnfb innbytteregnr," & _
            "pbkdfb bilkode," & _
            "pffdfb forfall," & _
            "pstsfb sluttmeldtstatus," & _
            "qtotfb ordresum," & _
            "rnvnfr kundenavn," & _
            "bmrkfb bilmerkekode," & _
            "bmarfb aarsmodell," & _
            "binrfb internnr," & _
            "pftpfb ordrekategori" & _
            " from " & BaseFileHeadPath & _
                "left join " & BaseFileKunderPath & " on rktofr=pknrfb " & _
                "left join " & BaseFileBilPath & " on bregfb=pregfb " & _
                "left join " & BaseFileDetailPath & " on qonrfb=ponrfb and qseqfb=psqtfb "


            ' The four branches cover every combination of empty and non-empty regnr and kundenr,
            ' so exactly one where clause is appended together with its sort.
            If regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where ptypfb='T' order by ponrfb desc"
            ElseIf Not regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where pregfb=@regnr and ptypfb='T' order by ponrfb desc"
                Command.Parameters.AddWithValue("@regnr", regnr)
            ElseIf regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where pknrfb=@kundenr and ptypfb='T' order by ponrfb desc"
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            ElseIf Not regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where pregfb=@regnr and pknrfb=@kundenr and ptypfb='T' order by ponrfb desc"
                Command.Parameters.AddWithValue("@regnr", regnr)
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            End If

            Command.Connection = server.Connection
            Command.CommandText = sql

            Dim reader = Command.ExecuteReader()
            Dim item As OrdreOversiktItem
            While reader.Read()
                item = New OrdreOversiktItem
                With item
                    ' Fakturanr, Internnr and AvdelingTxt aren't set here, so the first two stay
                    ' Nothing and AvdelingTxt keeps its "" default.
                    .Ordretype = reader("ordretype").ToString.Trim
                    .Ordrenr = reader("ordrenr").ToString.Trim
                    .Regnr = reader("regnr").ToString.Trim
                    .Kundenr = reader("kundenr").ToString.Trim
                    .Selgernr = reader("selgernr").ToString.Trim
                    .Salgskanal = reader("salgskanal").ToString.Trim
                    .Ordredato = reader("ordredato").ToString.Trim
                    .Sumlinje_sekvens = reader("sumlinje_sekvens").ToString.Trim
                    .Salgsted = reader("salgsted").ToString.Trim
                    .Innbytteregnr = reader("innbytteregnr").ToString.Trim
                    .Bilkode = reader("bilkode").ToString.Trim
                    .Forfall = reader("forfall").ToString.Trim
                    .Ordresum = reader("ordresum").ToString.Trim
                    .Bilmerkekode = reader("bilmerkekode").ToString.Trim
                    .Bilaarsmodell = reader("aarsmodell").ToString.Trim
                    .Kundenavn = reader("kundenavn").ToString.Trim
                    .Sluttmeldtstatus = reader("sluttmeldtstatus").ToString.Trim
                    .Ordrekategori = reader("ordrekategori").ToString.Trim

                End With
                retdata.Add(item)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return retdata
    End Function

    ''' <summary>
    ''' Gå toverv selger. Viser kun felt tilgjengelig i orginalt ordresystem
    ''' </summary>
    Public Shared Function UoppgjorteOrdrer(ByVal regnr As String, ByVal kundenr As String, ByVal server As RentaTec.Iseries.Server) As List(Of OrdreOversiktItem)
        ' Uses the same query shape as HentBilTilbudOrdrer but keeps order types F and C from
        ' BHEAD. There is no date filter and no invoice-number search.
        Dim BaseFileHeadPath As String = SystemSettings.LibPath & ".BHEAD"""
        Dim BaseFileDetailPath As String = SystemSettings.LibPath & ".BDET"""
        Dim BaseFileKunderPath As String = SystemSettings.LibPath & ".RESK"""
        Dim BaseFileBilPath As String = SystemSettings.LibPath & ".BREG"""

        Dim retdata As New List(Of OrdreOversiktItem)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Dim sql = ""
            sql = "select ptypfb ordretype," & _
            "ponrfb ordrenr," & _
            "pregfb regnr," & _
            "pknrfb kundenr," & _
            "psnrfb selgernr," & _
            "psknfb salgskanal," & _
            "podtfb ordredato," & _
            "psqtfb sumlinje_sekvens," & _
            "psstfb salgsted," & _
            "pibnfb innbytteregnr," & _
            "pbkdfb bilkode," & _
            "pffdfb forfall," & _
            "pstsfb sluttmeldtstatus," & _
            "qtotfb ordresum," & _
            "rnvnfr kundenavn," & _
            "bmrkfb bilmerkekode," & _
            "bmarfb aarsmodell," & _
            "binrfb internnr," & _
            "pftpfb ordrekategori" & _
            " from " & BaseFileHeadPath & _
                "left join " & BaseFileKunderPath & " on rktofr=pknrfb " & _
                "left join " & BaseFileBilPath & " on bregfb=pregfb " & _
                "left join " & BaseFileDetailPath & " on qonrfb=ponrfb and qseqfb=psqtfb "


            ' With no filter, the type test stands alone, so its OR needs no parentheses. In the
            ' other branches the parentheses make the regnr and kundenr filters apply to both
            ' types.
            If regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where ptypfb='F' or ptypfb='C' order by ponrfb desc"
            ElseIf Not regnr = "" AndAlso kundenr = "" Then
                sql = sql & " where pregfb=@regnr and (ptypfb='F' or ptypfb='C') order by ponrfb desc"
                Command.Parameters.AddWithValue("@regnr", regnr)
            ElseIf regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where pknrfb=@kundenr and (ptypfb='F' or ptypfb='C') order by ponrfb desc"
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            ElseIf Not regnr = "" AndAlso Not kundenr = "" Then
                sql = sql & " where pregfb=@regnr and pknrfb=@kundenr and (ptypfb='F' or ptypfb='C') order by ponrfb desc"
                Command.Parameters.AddWithValue("@regnr", regnr)
                Command.Parameters.AddWithValue("@kundenr", kundenr)
            End If

            Command.Connection = server.Connection
            Command.CommandText = sql

            Dim reader = Command.ExecuteReader()
            Dim item As OrdreOversiktItem
            While reader.Read()
                item = New OrdreOversiktItem
                With item
                    ' Rows are mapped as in the offer list, with the same three properties left
                    ' unset.
                    .Ordretype = reader("ordretype").ToString.Trim
                    .Ordrenr = reader("ordrenr").ToString.Trim
                    .Regnr = reader("regnr").ToString.Trim
                    .Kundenr = reader("kundenr").ToString.Trim
                    .Selgernr = reader("selgernr").ToString.Trim
                    .Salgskanal = reader("salgskanal").ToString.Trim
                    .Ordredato = reader("ordredato").ToString.Trim
                    .Sumlinje_sekvens = reader("sumlinje_sekvens").ToString.Trim
                    .Salgsted = reader("salgsted").ToString.Trim
                    .Innbytteregnr = reader("innbytteregnr").ToString.Trim
                    .Bilkode = reader("bilkode").ToString.Trim
                    .Forfall = reader("forfall").ToString.Trim
                    .Ordresum = reader("ordresum").ToString.Trim
                    .Bilmerkekode = reader("bilmerkekode").ToString.Trim
                    .Bilaarsmodell = reader("aarsmodell").ToString.Trim
                    .Kundenavn = reader("kundenavn").ToString.Trim
                    .Sluttmeldtstatus = reader("sluttmeldtstatus").ToString.Trim
                    .Ordrekategori = reader("ordrekategori").ToString.Trim

                End With
                retdata.Add(item)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return retdata
    End Function
End Class
End Namespace
