' Shared lookups over DB2 for i tables that turn rows into small holder objects: DTIA001 and
' DTIX001 under SystemSettings.Sql_Tidr_Lib, and a quoted BKOD table under
' SystemSettings.Sql_Read_Lib. Every function builds an iDB2Command on the caller's
' Server.Connection inside Using, reads its rows, and closes the reader before returning. Each
' single-row Hent lookup that takes a number left-pads one- or two-character input with zeros to
' three characters, then compares it with a trimmed key column. When nothing matches, these
' lookups return an object whose fields are empty or unset. Search values are bound as parameters,
' while library names are concatenated into the SQL text.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Public Class Ansatte

#Region "HentAnsattListeSTartTidr"
    ''' <summary>
    ''' Holds one DTIA001 row for the AnsattOppslag lookups; both fields stay Nothing until a query
    ''' fills them.
    ''' </summary>
    Public Class AnsattOppslagItem

        Private _id, _navn As String
        Public Property ID() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property

        Public Property Navn() As String
            Get
                Return _navn
            End Get
            Set(ByVal value As String)
                _navn = value
            End Set
        End Property

        ''' <summary>
        ''' Joins ID and Navn with one space, e.g. ID "12" and Navn "ABC" give "12 ABC". An unfilled
        ''' item gives " ", since Nothing concatenates as empty.
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return ID & " " & Navn
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Has no ORDER BY, so list order is whatever the database returns. ID and Navn are trimmed,
    ''' and when no rows match the result is an empty list, not Nothing.
    ''' </summary>
    Public Shared Function AnsattOppslagListe(server As Server) As List(Of AnsattOppslagItem)
        ' Gir opp en liste over alle ansatte som ikke er markert som 901
        Dim L As New List(Of AnsattOppslagItem)
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            Dim sql As String = ""
            ' The library name is concatenated rather than bound, since a parameter cannot stand
            ' for a table name.
            sql = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIA001 where aavdft <> 901"
            c.Connection = server.Connection
            c.CommandText = sql
            r = c.ExecuteReader
            While r.Read
                Dim m As New AnsattOppslagItem
                m.ID = r("aansft").ToString.Trim
                m.Navn = r("anvnft").ToString.Trim
                L.Add(m)
            End While
            r.Close()
        End Using
        Return L


    End Function
    ''' <summary>
    ''' Prefix search on either column: query "12" becomes "12%" and matches rows whose AANSFT or
    ''' ANVNFT starts with "12". An empty or Nothing query becomes "%" and matches every row with a
    ''' non-null value in either column.
    ''' </summary>
    Public Shared Function AnsattOppslag(query As String, server As Server) As List(Of AnsattOppslagItem)
        Dim L As New List(Of AnsattOppslagItem)
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            Dim sql As String = ""
            sql = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIA001 where AANSFT like @query1 or ANVNFT LIKE @query2 "
            ' Each marker gets its own parameter carrying the same pattern, added in the order the
            ' markers appear.
            c.Parameters.AddWithValue("@query1", query & "%")
            c.Parameters.AddWithValue("@query2", query & "%")
            c.Connection = server.Connection
            c.CommandText = sql
            r = c.ExecuteReader
            While r.Read
                Dim m As New AnsattOppslagItem
                m.ID = r("aansft").ToString.Trim
                m.Navn = r("anvnft").ToString.Trim
                L.Add(m)
            End While
            r.Close()
        End Using
        Return L


    End Function
    ''' <summary>
    ''' Exact match on AANSFT with no padding or trimming, unlike HentTidregAnsatt. If several rows
    ''' match, the loop keeps the last one; if none match, ID and Navn are still Nothing.
    ''' </summary>
    Public Shared Function AnsattOppslagNr(nr As String, server As Server) As AnsattOppslagItem
        ' Gir en ansatt ut fra nr
        Dim m As New AnsattOppslagItem
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            Dim sql As String = ""
            sql = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIA001 where AANSFT=@nr"
            ' Nothing becomes "", so the parameter always has a value.
            c.Parameters.AddWithValue("@nr", If(nr, ""))
            c.Connection = server.Connection
            c.CommandText = sql
            r = c.ExecuteReader
            While r.Read
                m.ID = r("aansft").ToString.Trim
                m.Navn = r("anvnft").ToString.Trim
            End While
            r.Close()
        End Using
        Return m


    End Function
    ''' <summary>
    ''' Fields start as "", so a lookup that finds no row returns empty strings. DisplayMember gives
    ''' e.g. "[007] ABC", and Nr only repeats ID.
    ''' </summary>
    Public Class Ansatt
        Public ID As String = ""
        Public Navn As String = ""

        Public ReadOnly Property DisplayMember() As String
            Get
                Return "[" & ID & "] " & Navn
            End Get
        End Property
        Public ReadOnly Property Nr() As String
            Get
                Return ID
            End Get
        End Property

    End Class
#End Region


    ''' <summary>
    ''' Same shape as Ansatt, filled from DTIX001 rows where xtypft is '02'.
    ''' </summary>
    Public Class TidregAvdeling
        Public ID As String = ""
        Public Navn As String = ""

        Public ReadOnly Property DisplayMember() As String
            Get
                Return "[" & ID & "] " & Navn
            End Get
        End Property
        Public ReadOnly Property Nr() As String
            Get
                Return ID
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Looks up one DTIX001 row of xtypft '02' by padded key. If none match, the fields stay ""; if
    ''' several match, the last one read wins. avdelingnr must not be Nothing, because its Length is
    ''' read first.
    ''' </summary>
    Public Shared Function HentTidregAvdeling(avdelingnr As String, server As Server) As TidregAvdeling
        ' Henter tidr avdelingnavn
        If avdelingnr.Length = 1 Then avdelingnr = "00" & avdelingnr
        ' Runs after the one-character check, so "5" becomes "005" and is then left alone at
        ' length 3, while "12" becomes "012". Empty input and input of three or more characters
        ' pass through unchanged.
        If avdelingnr.Length = 2 Then avdelingnr = "0" & avdelingnr

        Dim m As New TidregAvdeling
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            ' The key column is trimmed so the padded three-character value matches a stored key
            ' that carries blanks.
            c.CommandText = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIX001 where xtypft='02' and trim(xkeyft)=@avdelingnr"
            c.Parameters.AddWithValue("@avdelingnr", avdelingnr)

            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                m.ID = r("XKEYFT").ToString.Trim
                ' Navn is the first 24 characters of XTXTFT, trimmed. The column value must be at
                ' least 24 characters long, because Substring(0, 24) throws otherwise.
                m.Navn = r("XTXTFT").ToString.Substring(0, 24).Trim
            End While
            r.Close()
            r = Nothing
        End Using
        Return m

    End Function


    ''' <summary>
    ''' Same padding and last-row-wins loop as HentTidregAvdeling, but matched against trim(AANSFT)
    ''' in DTIA001. ANVNFT is under the same 24-character rule.
    ''' </summary>
    Public Shared Function HentTidregAnsatt(ansattnr As String, server As Server) As Ansatt
        ' Henter ansatt fra tidreg
        If ansattnr.Length = 1 Then ansattnr = "00" & ansattnr
        If ansattnr.Length = 2 Then ansattnr = "0" & ansattnr

        Dim m As New Ansatt
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIA001 where trim(AANSFT)=@ansattnr"
            c.Parameters.AddWithValue("@ansattnr", ansattnr)
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                m.ID = r("AANSFT").ToString.Trim
                m.Navn = r("ANVNFT").ToString.Substring(0, 24).Trim
            End While
            r.Close()
            r = Nothing
        End Using
        Return m

    End Function

    ''' <summary>
    ''' Same padding and matching as HentTidregAnsatt, but against BKOD rows where xtypfb is 'AA'
    ''' instead of DTIA001.
    ''' </summary>
    Public Shared Function HentAnsatt(ansattnr As String, server As Server) As Ansatt
        If ansattnr.Length = 1 Then ansattnr = "00" & ansattnr
        If ansattnr.Length = 2 Then ansattnr = "0" & ansattnr

        Dim m As New Ansatt
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            ' Builds a double-quoted identifier because the table name contains a dot: library "L"
            ' and prefix "P" give L."P.BKOD".
            c.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='AA' and trim(xkeyfb)=@ansattnr"
            c.Parameters.AddWithValue("@ansattnr", ansattnr)
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                ' XKEYFB goes through CStr without Trim, so ID keeps any padding stored in the
                ' column, unlike Navn.
                m.ID = CStr(r("XKEYFB"))
                m.Navn = r("XTXTFB").ToString.Substring(0, 24).Trim
            End While
            r.Close()
            r = Nothing
        End Using
        Return m

    End Function

    ''' <summary>
    ''' Returns every xtypft '02' row sorted by the stored key text, with each Navn cut to 24
    ''' characters as in HentTidregAvdeling.
    ''' </summary>
    Public Shared Function HentTidregAvdelingListe(server As Server) As List(Of TidregAvdeling)
        Dim L As New List(Of TidregAvdeling)
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIX001 where xtypft='02' order by xkeyft asc"
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                Dim m As New TidregAvdeling
                m.ID = r("XKEYFT").ToString.Trim
                m.Navn = r("XTXTFT").ToString.Substring(0, 24).Trim
                L.Add(m)
            End While
            r.Close()
            r = Nothing

        End Using
        Return L

    End Function


    ''' <summary>
    ''' Keeps rows where AAVDFT is from 0 to 899 inclusive and trimmed AKODFT is not 'U', sorted by
    ''' AANSFT.
    ''' </summary>
    Public Shared Function HentTidregAnsattListe(server As Server) As List(Of Ansatt)
        Dim L As New List(Of Ansatt)
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Tidr_Lib & ".DTIA001 where (AAVDFT between 0 and 899) and trim(AKODFT) <> 'U' order by AANSFT asc"
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                Dim m As New Ansatt
                m.ID = r("AANSFT").ToString.Trim
                m.Navn = r("ANVNFT").ToString.Substring(0, 24).Trim
                L.Add(m)
            End While
            r.Close()
            r = Nothing

        End Using
        Return L

    End Function


    ''' <summary>
    ''' Every BKOD row where xtypfb is 'AA', with no ORDER BY; ID is untrimmed, as in HentAnsatt.
    ''' </summary>
    Public Shared Function AnsattListe(server As Server) As List(Of Ansatt)
        Dim L As New List(Of Ansatt)
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='AA'"
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                Dim m As New Ansatt
                m.ID = CStr(r("XKEYFB"))
                m.Navn = r("XTXTFB").ToString.Substring(0, 24).Trim
                L.Add(m)
            End While
            r.Close()
            r = Nothing

        End Using
        Return L

    End Function

    ''' <summary>
    ''' Pads with ElseIf, which gives the same result as the paired Ifs elsewhere. Unlike the other
    ''' lookups, it reads only the first matching row, trims Nr, and on no match sets both values to
    ''' "" explicitly.
    ''' </summary>
    Public Shared Function HentSelgerInfo(selgernr As String, server As Server) As SelgerInfo
        ' Henter valgt selgers navn dersom han/hun er i BKOD
        If selgernr.Length = 1 Then
            selgernr = "00" & selgernr
        ElseIf selgernr.Length = 2 Then
            selgernr = "0" & selgernr
        End If

        Dim m As New SelgerInfo
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='AA' and TRIM(XKEYFB)=@selgernr"
            c.Parameters.AddWithValue("@selgernr", selgernr)
            c.Connection = server.Connection
            r = c.ExecuteReader
            If r.Read Then
                m.Navn = r("XTXTFB").ToString.Substring(0, 24).Trim
                m.Nr = r("XKEYFB").ToString.Trim
            Else
                m.Nr = ""
                m.Navn = ""
            End If
            r.Close()
            r = Nothing
        End Using
        Return m

    End Function


    ''' <summary>
    ''' Both properties start as "", so a SelgerInfo holds Nothing only if a caller assigns it.
    ''' </summary>
    Public Class SelgerInfo
        Private _nr As String = ""
        Public Property Nr As String
            Get
                Return _nr
            End Get
            Set(value As String)
                _nr = value
            End Set
        End Property

        Private _navn As String = ""
        Public Property Navn As String
            Get
                Return _navn
            End Get
            Set(value As String)
                _navn = value
            End Set
        End Property


    End Class


    Public Class SlinjeAnsatt
        Public ID As String = ""
        Public Navn As String = ""
    End Class

    ''' <summary>
    ''' Same padding and BKOD lookup as HentAnsatt, but for rows where xtypfb is 'HV'. ID is
    ''' untrimmed, and the last matching row wins.
    ''' </summary>
    Public Shared Function HentSlinjeAnsatt(ansattnr As String, server As Server) As SlinjeAnsatt
        If ansattnr.Length = 1 Then ansattnr = "00" & ansattnr
        If ansattnr.Length = 2 Then ansattnr = "0" & ansattnr

        Dim m As New SlinjeAnsatt
        Using c As New iDB2Command
            Dim r As iDB2DataReader
            c.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='HV' and trim(xkeyfb)=@ansattnr"
            c.Parameters.AddWithValue("@ansattnr", ansattnr)
            c.Connection = server.Connection
            r = c.ExecuteReader
            While r.Read
                m.ID = CStr(r("XKEYFB"))
                m.Navn = r("XTXTFB").ToString.Substring(0, 24).Trim
            End While
            r.Close()
            r = Nothing
        End Using
        Return m

    End Function

End Class
