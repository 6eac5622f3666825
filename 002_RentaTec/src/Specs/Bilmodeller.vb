' Reads and writes Bilmodell codes kept as BKOD rows where xtypfb is 'A', each pairing a key in
' xkeyfb with a text in xtxtfb. Every function builds the table path from SystemSettings.LibPath.
' Read functions turn rows into Bilmodell objects, a text string or an autocomplete collection.
' The two write functions first query for an existing key or text on the same command and insert
' only when none is found, returning a string that tells the caller which case happened. Key
' comparisons trim and upper-case both sides, so " ab" and "AB" count as the same code.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class Bilmodeller
        ''' <summary>
        ''' Returns every xtypfb 'A' row with no ORDER BY, with key and text trimmed.
        ''' </summary>
        Public Shared Function HentBilmodellListe(VINFilter As String, server As Server) As List(Of Bilmodell)
            ' The appended text ends a double-quoted identifier, so the table name only parses if
            ' LibPath opens that quote.
            Dim BILModellRoot As String = SystemSettings.LibPath & ".BKOD"""
            Dim L As New List(Of Bilmodell)

            Using c As New iDB2Command
                c.Connection = server.Connection
                c.CommandText = "select xtxtfb Tekst, xkeyfb Kode from " & BILModellRoot & " where xtypfb='A'"
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                While r.Read
                    Dim m As New Bilmodell
                    m.Bilmodellkode = r("Kode").ToString.Trim
                    m.Bilmodelltekst = r("Tekst").ToString.Trim
                    L.Add(m)
                End While
                r.Close()
                r = Nothing
            End Using

            Return L

        End Function


        ''' <summary>
        ''' Sorted by key, then text. Each Bilmodelltekst is prefixed with its code, e.g. key "AB"
        ''' and text "XYZ" give "(AB) - XYZ", while Bilmodellkode stays bare.
        ''' </summary>
        Public Shared Function HentBilmodellListeOrdered(server As Server) As List(Of Bilmodell)
            Dim BILModellRoot As String = SystemSettings.LibPath & ".BKOD"""
            Dim L As New List(Of Bilmodell)

            Using c As New iDB2Command
                c.Connection = server.Connection
                c.CommandText = "select xtxtfb Tekst, xkeyfb Kode from " & BILModellRoot & " where xtypfb='A' order by xkeyfb, xtxtfb asc"
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                While r.Read
                    Dim m As New Bilmodell
                    m.Bilmodellkode = r("Kode").ToString.Trim
                    m.Bilmodelltekst = "(" & r("Kode").ToString.Trim & ") - " & r("Tekst").ToString.Trim
                    L.Add(m)
                End While
                r.Close()
                r = Nothing
            End Using

            Return L

        End Function

        ''' <summary>
        ''' Returns True when no 'A' row has this key and False when one does. kode " ab" is sent as
        ''' "AB" and compared with upper(trim(xkeyfb)), so case and outer blanks are ignored. kode
        ''' must not be Nothing.
        ''' </summary>
        Public Shared Function SjekkKodeTilgj(kode As String, server As Server) As Boolean
            Dim OK As Boolean = True
            Using c As New iDB2Command
                Dim BilmodellRoot As String = SystemSettings.LibPath & ".BKOD"""
                Dim Finnes As Boolean = False

                Dim sql As String = "select xkeyfb from " & BilmodellRoot & " where upper(trim(xkeyfb))=@kode and xtypfb='A'"
                c.Parameters.AddWithValue("@kode", kode.Trim.ToUpper)
                c.CommandText = sql
                c.Connection = server.Connection
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                If r.Read Then OK = False
                r.Close()
                r = Nothing
            End Using

            Return OK
        End Function

        ''' <summary>
        ''' Inserts the key only if no 'A' row already has it, ignoring case and outer blanks.
        ''' Returns "1" when the key existed and nothing was written, and "" after an insert. The
        ''' stored key is trimmed and upper-cased, and a Nothing tekst is stored as "".
        ''' </summary>
        Public Shared Function LagreBilmodellkode(kode As String, tekst As String, server As Server) As String
            Dim nokkel As String = ""
            Using c As New iDB2Command
                Dim BilmodellRoot As String = SystemSettings.LibPath & ".BKOD"""
                Dim Finnes As Boolean = False

                Dim sql As String = "select xkeyfb from " & BilmodellRoot & " where upper(trim(xkeyfb))=@kode and xtypfb='A'"
                c.Parameters.AddWithValue("@kode", kode.Trim.ToUpper)
                c.CommandText = sql
                c.Connection = server.Connection
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                If r.Read Then Finnes = True
                r.Close()
                r = Nothing

                If Finnes Then
                    nokkel = "1"
                Else
                    nokkel = ""
                End If

                If Not Finnes Then
                    ' The command is reused, so the lookup's @kode binding must be cleared before
                    ' the insert adds its own parameters.
                    c.Parameters.Clear()
                    c.CommandText = "insert into " & BilmodellRoot & " (xkeyfb,xtxtfb,xtypfb) values (@kode,@tekst,'A')"
                    c.Parameters.AddWithValue("@kode", kode.ToUpper.Trim)
                    c.Parameters.AddWithValue("@tekst", If(tekst, ""))
                    c.ExecuteNonQuery()
                End If

            End Using
            Return nokkel

        End Function

        ''' <summary>
        ''' Looks up the text first, trimmed and case-insensitive. If the text exists, returns that
        ''' row's key. If not and the key is free, inserts both and returns kode as passed in, while
        ''' the stored key is trimmed and upper-cased. If another text already holds the key,
        ''' inserts nothing and returns "".
        ''' </summary>
        Public Shared Function OpprettBilmodellkode(Bilmodelltekst As String, kode As String, server As Server) As String
            Dim m As String
            Dim nokkel As String = ""

            m = SystemSettings.LibPath & ".BKOD"""
            Using c As New iDB2Command
                c.Connection = server.Connection
                Dim r As iDB2DataReader
                Dim Finnes As Boolean = False
                c.CommandText = "select xtxtfb Tekst, xkeyfb Kode from " & m & " where xtypfb='A' and upper(trim(xtxtfb))=@tekst"
                c.Parameters.AddWithValue("@tekst", Bilmodelltekst.Trim.ToUpper)
                r = c.ExecuteReader
                If r.Read Then
                    Finnes = True
                    nokkel = r("Kode").ToString.Trim
                End If
                r.Close()
                r = Nothing
                If Not Finnes Then
                    nokkel = kode
                    Dim KodeEksisterer As Boolean = False
                    c.Parameters.Clear()
                    ' This second check, on the key, stops a new text from reusing a key that
                    ' another 'A' row already has.
                    c.CommandText = "select xtxtfb, xkeyfb from " & m & " where xtypfb='A' and upper(trim(xkeyfb))=@kode"
                    c.Parameters.AddWithValue("@kode", kode.Trim.ToUpper)
                    Dim r2 As iDB2DataReader
                    r2 = c.ExecuteReader
                    If r2.Read Then KodeEksisterer = True
                    r2.Close()
                    r2 = Nothing
                    If Not KodeEksisterer Then
                        c.Parameters.Clear()
                        c.CommandText = "insert into " & m & " (xkeyfb,xtxtfb,xtypfb) values (@kode,@tekst,'A')"
                        c.Parameters.AddWithValue("@kode", kode.Trim.ToUpper)
                        c.Parameters.AddWithValue("@tekst", Bilmodelltekst.Trim)
                        c.ExecuteNonQuery()
                    Else
                        nokkel = ""
                    End If
                End If

            End Using
            Return nokkel

        End Function


        ''' <summary>
        ''' Collects only the trimmed texts, in database order, without removing duplicates.
        ''' </summary>
        Public Shared Function HentBilmodellAutocompleteSource(server As Server) As System.Windows.Forms.AutoCompleteStringCollection
            Dim BILModellRoot As String = SystemSettings.LibPath & ".BKOD"""
            Dim L As New System.Windows.Forms.AutoCompleteStringCollection

            Using c As New iDB2Command
                c.Connection = server.Connection
                c.CommandText = "select xtxtfb Tekst, xkeyfb Kode from " & BILModellRoot & " where xtypfb='A'"
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                While r.Read
                    L.Add(r("Tekst").ToString.Trim)
                End While
                r.Close()
                r = Nothing
            End Using

            Return L

        End Function

        ''' <summary>
        ''' Returns the trimmed text of the first row whose key matches kode, ignoring case and
        ''' outer blanks, or "" when none matches.
        ''' </summary>
        Public Shared Function HentKodeTekst(kode As String, server As Server) As String
            Dim BILModellRoot As String = SystemSettings.LibPath & ".BKOD"""
            Dim Tekst As String = ""

            Using c As New iDB2Command
                Dim r As iDB2DataReader
                c.CommandText = "select xtxtfb from " & BILModellRoot & " where trim(upper(xkeyfb))=@kode and xtypfb='A'"
                c.Parameters.AddWithValue("@kode", kode.ToUpper.Trim)
                c.Connection = server.Connection
                r = c.ExecuteReader
                If r.Read Then
                    Tekst = r("xtxtfb").ToString.Trim
                End If
                r.Close()
                r = Nothing
            End Using

            Return Tekst

        End Function

    End Class
    ''' <summary>
    ''' Plain holder; both values are Nothing until set.
    ''' </summary>
    Public Class Bilmodell
        Private m_bilmodellkode As String
        Public Property Bilmodellkode() As String
            Get
                Return m_bilmodellkode
            End Get
            Set(ByVal value As String)
                m_bilmodellkode = value
            End Set
        End Property

        Private m_bilmodelltekst As String
        Public Property Bilmodelltekst() As String
            Get
                Return m_bilmodelltekst
            End Get
            Set(ByVal value As String)
                m_bilmodelltekst = value
            End Set
        End Property
    End Class
End Namespace
