' Reads and writes rows of three DB2 for i tables in the write library: type settings in
' BFAKTYPER, texts in BFAKTTXT and fixed order lines in FOLINJER. The outer class's shared lookups
' turn BFAKTYPER rows into Bilfakturatype objects. Those objects write themselves back with
' Oppdater, Ny or the Merkespesifikk update and delete, and they manage the texts stored under
' their own Typekode. Shared members of Bilfakturatype handle the fixed order lines and the texts
' under the fixed code 'BO', passing rows as BilfakturaFastLinje and FakturaTypeTekst. Every
' method builds its own command on the Connection of the given Iseries.Server and never opens or
' closes it, so the caller must supply a connection ready for use.
Imports IBM.Data.DB2.iSeries

Namespace Fakturering

    ''' <summary>
    ''' Has no state of its own; its shared functions at the end are the lookups that build
    ''' Bilfakturatype objects from BFAKTYPER.
    ''' </summary>
    Public Class BilfakturaSettings

        ''' <summary>
        ''' One BFAKTYPER row. Typekode is the value most methods filter on, while Identitet
        ''' (bfaktid) separates several rows that share one Typekode, as HentBilfakturatypeListe can
        ''' return.
        ''' </summary>
        Public Class Bilfakturatype


            Public Sub New()

            End Sub


            ''' <summary>
            ''' Filled only by the lookups in the outer class; Ny does not read back the new
            ''' bfaktid, so Identitet stays 0 after an insert.
            ''' </summary>
            Public Property Identitet As Integer
            Public Property Typekode As String = ""
            Public Property Salgskanal As String = ""
            Public Property Momskode As String = ""
            Public Property Bilpristekst As String = ""
            Public Property Engangsavgiftsalgskanal As String = ""
            ''' <summary>
            ''' The qualified table name is fixed when the instance is created, from Sql_Write_Lib's
            ''' value at that moment; a later change to that setting does not reach existing
            ''' instances.
            ''' </summary>
            Private bfakt As String = SystemSettings.Sql_Write_Lib + ".BFAKTYPER"

            ''' <summary>
            ''' Writes the four settings to every row whose bfaktkod equals Typekode, including the
            ''' rows the Merkespesifikk methods address one by one; Typekode itself is never
            ''' changed. To change a single row, use OppdaterMerkespesifikk.
            ''' </summary>
            Public Sub Oppdater(server As Iseries.Server)
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "update " + bfakt + " set bfaktsk=@salgskanal, bfaktmk=@momskode, bfaktbpt=@bilpristekst, bfakteask=@engangsavgiftsalgskanal where bfaktkod=@typekode"
                    _comm.Parameters.AddWithValue("@salgskanal", If(Salgskanal, ""))
                    _comm.Parameters.AddWithValue("@momskode", If(Momskode, ""))
                    _comm.Parameters.AddWithValue("@bilpristekst", If(Bilpristekst, ""))
                    _comm.Parameters.AddWithValue("@engangsavgiftsalgskanal", If(Engangsavgiftsalgskanal, ""))
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Same update, narrowed to the row that matches both the code and the passed
            ''' identitet; the Identitet property is not used. If no row has both values, nothing
            ''' changes.
            ''' </summary>
            Public Sub OppdaterMerkespesifikk(identitet As Integer, server As Iseries.Server)
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "update " + bfakt + " set bfaktsk=@salgskanal, bfaktmk=@momskode, bfaktbpt=@bilpristekst, bfakteask=@engangsavgiftsalgskanal where bfaktkod=@typekode and bfaktid=" & identitet
                    _comm.Parameters.AddWithValue("@salgskanal", If(Salgskanal, ""))
                    _comm.Parameters.AddWithValue("@momskode", If(Momskode, ""))
                    _comm.Parameters.AddWithValue("@bilpristekst", If(Bilpristekst, ""))
                    _comm.Parameters.AddWithValue("@engangsavgiftsalgskanal", If(Engangsavgiftsalgskanal, ""))
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Removes only the row matching both the code and the given bfaktid; BFAKTTXT texts
            ''' stored under the code stay in place.
            ''' </summary>
            Public Sub SletteMerkespesifikk(identitet As Integer, server As Iseries.Server)
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "delete from " + bfakt + " where bfaktkod=@typekode and bfaktid=" & identitet
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Inserts a row from the current properties, leaving bfaktid to the database; a
            ''' Nothing property is stored as an empty string.
            ''' </summary>
            Public Sub Ny(server As Iseries.Server)
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "insert into " & bfakt & " (bfaktkod,bfaktsk,bfaktmk,bfaktbpt,bfakteask)  values (@typekode,@salgskanal,@momskode,@bilpristekst,@engangsavgiftsalgskanal)"
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    _comm.Parameters.AddWithValue("@salgskanal", If(Salgskanal, ""))
                    _comm.Parameters.AddWithValue("@momskode", If(Momskode, ""))
                    _comm.Parameters.AddWithValue("@bilpristekst", If(Bilpristekst, ""))
                    _comm.Parameters.AddWithValue("@engangsavgiftsalgskanal", If(Engangsavgiftsalgskanal, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Stores txt under this object's Typekode and returns a bftxtid as a trimmed string:
            ''' the highest one under the code after the insert. That is the new row's id when ids
            ''' grow with each insert. Returns an empty string if the select reads no row.
            ''' </summary>
            Public Function NyTekst(txt As String, server As Iseries.Server) As String
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Dim id As String = ""
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "insert into " & bftxt & " (bftxtkod,bftxttxt) values (@typekode,@txt)"
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    _comm.Parameters.AddWithValue("@txt", If(txt, ""))
                    _comm.ExecuteNonQuery()
                    ' The command is reused, so the insert's two parameters must be removed before
                    ' the select adds @typekode again.
                    _comm.Parameters.Clear()
                    _comm.CommandText = "select bftxtid from " & bftxt & " where bftxtkod=@typekode order by bftxtid desc"
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    Dim reader As iDB2DataReader = _comm.ExecuteReader
                    ' Only the first row is read; with descending order that is the largest
                    ' bftxtid.
                    If reader.Read Then
                        id = reader("bftxtid").ToString.Trim
                    End If
                    reader.Close()
                    reader = Nothing
                End Using
                Return id
            End Function

            ''' <summary>
            ''' Matches by id alone, so it can change a text under any type code; EndreOrdretekst,
            ''' by contrast, also requires 'BO'.
            ''' </summary>
            Public Sub OppdaterTekst(id As String, txt As String, server As Iseries.Server)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "update " & bftxt & " set bftxttxt=@txt where bftxtid=@id"
                    _comm.Parameters.AddWithValue("@txt", If(txt, ""))
                    _comm.Parameters.AddWithValue("@id", If(id, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Deletes by id alone, whatever the type code of the row.
            ''' </summary>
            Public Sub SlettTekst(id As String, server As Iseries.Server)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "delete from " & bftxt & " where bftxtid=@id"
                    _comm.Parameters.AddWithValue("@id", If(id, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Returns fixed lines of order type 'B' with the given line type, lowest olid first,
            ''' or an empty list when none match. A Nothing linjetype searches for an empty line
            ''' type.
            ''' </summary>
            Public Shared Function HentFasteOrdrelinjer(linjetype As String, server As Iseries.Server) As List(Of BilfakturaFastLinje)
                Dim folinjer As New List(Of BilfakturaFastLinje)
                Dim folin As String = SystemSettings.Sql_Write_Lib + ".FOLINJER"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "select * from " & folin & " where olotype='B' and oltype=@linjetype order by olid asc "
                    _comm.Parameters.AddWithValue("@linjetype", If(linjetype, ""))
                    Dim reader As iDB2DataReader = _comm.ExecuteReader
                    While reader.Read
                        Dim linje As New BilfakturaFastLinje
                        With linje
                            .Id = reader("olid")
                            .Linjetype = reader("oltype").ToString.Trim
                            .Ordretype = reader("olotype").ToString.Trim
                            .Tekst = reader("oltxt").ToString.Trim
                            ' CStr formats the stored number with the current culture, so the
                            ' string may hold a comma as decimal sign; the write methods turn
                            ' commas back into dots.
                            .Belop = CStr(reader("olbelop"))
                            .Antall = CStr(reader("olantall"))
                        End With
                        folinjer.Add(linje)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return folinjer
            End Function

            ''' <summary>
            ''' Texts under the fixed code 'BO', giving the same result as
            ''' HentFakturatypeTekster("BO").
            ''' </summary>
            Public Shared Function HentOrdretekster(server As Iseries.Server) As List(Of FakturaTypeTekst)
                Dim listen As New List(Of FakturaTypeTekst)
                Dim ordretekst As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "select * from " & ordretekst & " where bftxtkod='BO' order by bftxtid asc"
                    Dim reader As iDB2DataReader = _comm.ExecuteReader
                    While reader.Read
                        Dim type As New FakturaTypeTekst
                        With type
                            .Id = reader("bftxtid").ToString.Trim
                            .Tekst = reader("bftxttxt").ToString.Trim
                            .TypeKode = reader("bftxtkod").ToString.Trim
                        End With
                        listen.Add(type)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return listen
            End Function

            ''' <summary>
            ''' Inserts a fixed line and writes the generated olid back into the caller's object.
            ''' Belop and Antall are sent as text, with blanks turned into "0" and commas into dots,
            ''' so "12,50" is sent as "12.50".
            ''' </summary>
            Public Shared Sub RegistrerNyFastOrdrelinje(ByRef bfl As BilfakturaFastLinje, server As Iseries.Server)
                Dim linjetype As String = bfl.Linjetype
                Dim ordretype As String = bfl.Ordretype
                Dim tekst As String = bfl.Tekst
                Dim belop As String = bfl.Belop
                Dim antall As String = bfl.Antall
                ' In VB a string compared with = to Nothing is also true for "", so both checks
                ' catch the same values; either way the value becomes "0" before Replace is called
                ' on it.
                If belop = Nothing OrElse belop = "" Then
                    belop = "0"
                End If
                If antall = Nothing OrElse antall = "" Then
                    antall = "0"
                End If
                Dim folin As String = SystemSettings.Sql_Write_Lib + ".FOLINJER"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "insert into " & folin & " (oltype,olotype,oltxt,olbelop,olantall) values (@linjetype,@ordretype,@tekst,@belop,@antall)"
                    _comm.Parameters.AddWithValue("@linjetype", If(bfl.Linjetype, ""))
                    _comm.Parameters.AddWithValue("@ordretype", If(bfl.Ordretype, ""))
                    _comm.Parameters.AddWithValue("@tekst", If(bfl.Tekst, ""))
                    _comm.Parameters.AddWithValue("@belop", belop.Replace(",", "."))
                    _comm.Parameters.AddWithValue("@antall", antall.Replace(",", "."))
                    _comm.ExecuteNonQuery()
                    ' The identity query takes no parameters, and the command still holds the five
                    ' insert ones, so they are removed first.
                    _comm.Parameters.Clear()
                    ' This takes the olid generated by the insert above on this connection.
                    ' A result of 0 leaves bfl.Id as it was.
                    _comm.CommandText = "select coalesce(IDENTITY_VAL_LOCAL(), 0) from sysibm.sysdummy1"
                    Dim id As Long = _comm.ExecuteScalar
                    With bfl
                        If Not id = Nothing Then
                            bfl.Id = id
                        End If
                    End With
                End Using
            End Sub

            ''' <summary>
            ''' Updates the line whose olid equals bfl.Id. Line type "T" changes only the text and
            ''' keeps the stored amount and count. Any other line type also writes Belop and Antall,
            ''' with the same blank-to-"0" and comma-to-dot handling as the insert. Linjetype and
            ''' Ordretype are never updated, and nothing changes if no row has that olid.
            ''' </summary>
            Public Shared Sub EndreFastOrdrelinje(ByRef bfl As BilfakturaFastLinje, server As Iseries.Server)
                Dim folin As String = SystemSettings.Sql_Write_Lib + ".FOLINJER"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    If bfl.Linjetype = "T" Then
                        _comm.CommandText = "update " & folin & " set oltxt=@tekst where olid=" & bfl.Id
                        _comm.Parameters.AddWithValue("@tekst", If(bfl.Tekst, ""))
                    Else
                        Dim linjetype As String = bfl.Linjetype
                        Dim ordretype As String = bfl.Ordretype
                        Dim tekst As String = bfl.Tekst
                        Dim belop As String = bfl.Belop
                        Dim antall As String = bfl.Antall
                        If belop = Nothing OrElse belop = "" Then
                            belop = "0"
                        End If
                        If antall = Nothing OrElse antall = "" Then
                            antall = "0"
                        End If
                        _comm.CommandText = "update " & folin & " set oltxt=@tekst, olbelop=@belop, olantall=@antall where olid=" & bfl.Id
                        _comm.Parameters.AddWithValue("@tekst", If(bfl.Tekst, ""))
                        _comm.Parameters.AddWithValue("@belop", belop.Replace(",", "."))
                        _comm.Parameters.AddWithValue("@antall", antall.Replace(",", "."))
                    End If
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Deletes by olid alone; the other fields of bfl are ignored.
            ''' </summary>
            Public Shared Sub SlettFastOrdrelinje(bfl As BilfakturaFastLinje, server As Iseries.Server)
                Dim folin As String = SystemSettings.Sql_Write_Lib + ".FOLINJER"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "delete from " & folin & " where olid=" & bfl.Id
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Adds a text under the fixed code 'BO'. Unlike NyTekst, it does not return the new
            ''' id; reloading with HentOrdretekster shows it.
            ''' </summary>
            Public Shared Sub RegistrerNyOrdretekst(tekst As String, server As Iseries.Server)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "insert into " & bftxt & " (BFTXTKOD,BFTXTTXT) values ('BO',@tekst)"
                    _comm.Parameters.AddWithValue("@tekst", If(tekst, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Changes the text only when the id belongs to a 'BO' row, so an id of a text under
            ''' another code leaves it untouched.
            ''' </summary>
            Public Shared Sub EndreOrdretekst(ordretekst As FakturaTypeTekst, server As Iseries.Server)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "update " + bftxt & " set BFTXTTXT=@tekst where BFTXTID=@id and BFTXTKOD='BO'"
                    _comm.Parameters.AddWithValue("@tekst", If(ordretekst.Tekst, ""))
                    _comm.Parameters.AddWithValue("@id", If(ordretekst.Id, ""))
                    _comm.ExecuteNonQuery()
                End Using
            End Sub
            ''' <summary>
            ''' Uses this object's Typekode and otherwise returns the same as
            ''' HentFakturatypeTekster. Texts come in bftxtid order, so a text just added by NyTekst
            ''' is normally last.
            ''' </summary>
            Public Function HentTekster(server As Iseries.Server) As List(Of FakturaTypeTekst)
                Dim listen As New List(Of FakturaTypeTekst)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "select * from " & bftxt & " where bftxtkod=@typekode order by bftxtid asc"
                    _comm.Parameters.AddWithValue("@typekode", If(Typekode, ""))
                    Dim reader As iDB2DataReader = _comm.ExecuteReader
                    While reader.Read
                        Dim type As New FakturaTypeTekst
                        With type
                            .Id = reader("bftxtid").ToString.Trim
                            .Tekst = reader("bftxttxt").ToString.Trim
                            .TypeKode = reader("bftxtkod").ToString.Trim
                        End With
                        listen.Add(type)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return listen
            End Function

            ''' <summary>
            ''' Returns the texts stored under any given code, in bftxtid order, or an empty list
            ''' when the code has none. A Nothing code searches for an empty code.
            ''' </summary>
            Public Shared Function HentFakturatypeTekster(ftypekode As String, server As Iseries.Server) As List(Of FakturaTypeTekst)
                Dim listen As New List(Of FakturaTypeTekst)
                Dim bftxt As String = SystemSettings.Sql_Write_Lib + ".BFAKTTXT"
                Using _comm As New iDB2Command
                    _comm.Connection = server.Connection
                    _comm.CommandText = "select * from " & bftxt & " where bftxtkod=@ftypekode order by bftxtid asc"
                    _comm.Parameters.AddWithValue("@ftypekode", If(ftypekode, ""))
                    Dim reader As iDB2DataReader = _comm.ExecuteReader
                    While reader.Read
                        Dim type As New FakturaTypeTekst
                        With type
                            .Id = reader("bftxtid").ToString.Trim
                            .Tekst = reader("bftxttxt").ToString.Trim
                            .TypeKode = reader("bftxtkod").ToString.Trim
                        End With
                        listen.Add(type)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return listen
            End Function
            ''' <summary>
            ''' One FOLINJER row. Belop and Antall are kept as strings and converted by the database
            ''' on write. Id is 0 until a read or RegistrerNyFastOrdrelinje sets it.
            ''' </summary>
            Public Class BilfakturaFastLinje
                Public Property Id() As Long
                Public Property Linjetype() As String
                Public Property Ordretype() As String
                Public Property Tekst() As String
                Public Property Belop() As String
                Public Property Antall() As String
            End Class

            ''' <summary>
            ''' One BFAKTTXT row. Id holds the trimmed text of bftxtid and is passed back as a
            ''' string parameter by OppdaterTekst, SlettTekst and EndreOrdretekst.
            ''' </summary>
            Public Class FakturaTypeTekst

                Public Sub New()
                End Sub
                Public Property Id As String = ""
                Public Property TypeKode As String = ""
                Public Property Tekst As String = ""
            End Class
        End Class


        ''' <summary>
        ''' Loads the first BFAKTYPER row with the code. With no match it returns a new
        ''' Bilfakturatype with empty strings and Identitet 0, not Nothing, so a miss shows as an
        ''' empty Typekode. The query has no ordering, so when several rows share the code, the
        ''' database decides which one is read.
        ''' </summary>
        Public Shared Function HentBilfakturaType(typekode As String, server As Iseries.Server) As Bilfakturatype
            Dim bfakt As String = SystemSettings.Sql_Write_Lib + ".BFAKTYPER"
            Dim type As New Bilfakturatype
            Using _comm As New iDB2Command
                _comm.Connection = server.Connection
                _comm.CommandText = "select * from " + bfakt + " where bfaktkod=@typekode"
                _comm.Parameters.AddWithValue("@typekode", If(typekode, ""))
                Dim reader As iDB2DataReader = _comm.ExecuteReader
                If reader.Read Then
                    With type
                        .Typekode = reader("bfaktkod").ToString.Trim
                        .Momskode = reader("bfaktmk").ToString.Trim
                        .Salgskanal = reader("bfaktsk").ToString.Trim
                        .Bilpristekst = reader("bfaktbpt").ToString.Trim
                        .Engangsavgiftsalgskanal = reader("bfakteask").ToString.Trim
                        .Identitet = reader("bfaktid")
                    End With
                End If
                reader.Close()
                reader = Nothing
            End Using
            Return type
        End Function
        ''' <summary>
        ''' Like HentBilfakturaType, but bfaktbpt, the column read into Bilpristekst, must also
        ''' equal merke: code "X" with merke "Y" reads only a row holding both values. A miss gives
        ''' the same empty object.
        ''' </summary>
        Public Shared Function HentBilfakturaTypeMerke(typekode As String, merke As String, server As Iseries.Server) As Bilfakturatype
            Dim bfakt As String = SystemSettings.Sql_Write_Lib + ".BFAKTYPER"
            Dim type As New Bilfakturatype
            Using _comm As New iDB2Command
                _comm.Connection = server.Connection
                _comm.CommandText = "select * from " + bfakt + " where bfaktkod=@typekode and bfaktbpt=@merke"
                _comm.Parameters.AddWithValue("@typekode", If(typekode, ""))
                _comm.Parameters.AddWithValue("@merke", If(merke, ""))
                Dim reader As iDB2DataReader = _comm.ExecuteReader
                If reader.Read Then
                    With type
                        .Typekode = reader("bfaktkod").ToString.Trim
                        .Momskode = reader("bfaktmk").ToString.Trim
                        .Salgskanal = reader("bfaktsk").ToString.Trim
                        .Bilpristekst = reader("bfaktbpt").ToString.Trim
                        .Engangsavgiftsalgskanal = reader("bfakteask").ToString.Trim
                        .Identitet = reader("bfaktid")
                    End With
                End If
                reader.Close()
                reader = Nothing
            End Using
            Return type
        End Function
        ''' <summary>
        ''' Returns every row under the code as separate objects, which differ by Identitet and
        ''' Bilpristekst, or an empty list when there are none.
        ''' </summary>
        Public Shared Function HentBilfakturatypeListe(typekode As String, server As Iseries.Server) As List(Of Bilfakturatype)
            Dim _liste As New List(Of Bilfakturatype)
            Dim bfakt As String = SystemSettings.Sql_Write_Lib + ".BFAKTYPER"
            Using _comm As New iDB2Command
                _comm.Connection = server.Connection
                _comm.CommandText = "select * from " & bfakt & " where bfaktkod=@typekode"
                _comm.Parameters.AddWithValue("@typekode", If(typekode, ""))
                Dim _reader As iDB2DataReader = _comm.ExecuteReader
                While _reader.Read
                    Dim type As New Bilfakturatype
                    With type
                        .Typekode = _reader("bfaktkod").ToString.Trim
                        .Momskode = _reader("bfaktmk").ToString.Trim
                        .Salgskanal = _reader("bfaktsk").ToString.Trim
                        .Bilpristekst = _reader("bfaktbpt").ToString.Trim
                        .Engangsavgiftsalgskanal = _reader("bfakteask").ToString.Trim
                        .Identitet = _reader("bfaktid")
                    End With
                    _liste.Add(type)
                End While
                _reader.Close()
                _reader = Nothing
            End Using
            Return _liste
        End Function

    End Class

End Namespace
