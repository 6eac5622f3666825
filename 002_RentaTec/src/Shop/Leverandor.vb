' Represents one supplier row in the RESKL table, with operations to create, update, mark as
' deregistered and restore it. Shared functions provide lists, autocomplete entries and numbering.
' Instance methods write this object's properties to the row whose rktofrl equals LevNr, and the
' shared functions read rows back as new Leverandor objects or strings. No method deletes a row:
' Slett sets rkodfrl to 'U', Tilbakefor blanks it, and the list queries hide 'U' rows by default.
' A new number can come from NesteLeverandorNummer, or be checked with LeverandorNummerLedig,
' before Opprett inserts it.
Imports System.Windows.Forms
Imports IBM.Data.DB2.iSeries

Namespace Shop
Public Class Leverandor

#Region " Konstruktorer "

    Sub New()

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' The supplier number is held as text, but every statement binds it as a decimal, so it must
    ''' hold a number the provider can convert.
    ''' </summary>
    Private _levnr As String
    Public Property LevNr() As String
        Get
            Return _levnr
        End Get
        Set(ByVal value As String)
            _levnr = value
        End Set
    End Property

    Private _levnavn As String
    Public Property LevNavn() As String
        Get
            Return _levnavn
        End Get
        Set(ByVal value As String)
            _levnavn = value
        End Set
    End Property

    Private _levadresse As String
    Public Property LevAdresse() As String
        Get
            Return _levadresse
        End Get
        Set(ByVal value As String)
            _levadresse = value
        End Set
    End Property

    Private _levadresse2 As String
    Public Property LevAdresse2() As String
        Get
            Return _levadresse2
        End Get
        Set(ByVal value As String)
            _levadresse2 = value
        End Set
    End Property

    Private _levpostadresse As String
    Public Property LevPostadresse() As String
        Get
            Return _levpostadresse
        End Get
        Set(ByVal value As String)
            _levpostadresse = value
        End Set
    End Property

    Private _levtelefonprivat As String
    Public Property LevTelefonprivat() As String
        Get
            Return _levtelefonprivat
        End Get
        Set(ByVal value As String)
            _levtelefonprivat = value
        End Set
    End Property

    Private _levtelefonarbeid As String
    Public Property LevTelefonArbeid() As String
        Get
            Return _levtelefonarbeid
        End Get
        Set(ByVal value As String)
            _levtelefonarbeid = value
        End Set
    End Property

    Private _levtelefonmobil As String
    Public Property LevTelefonMobil() As String
        Get
            Return _levtelefonmobil
        End Get
        Set(ByVal value As String)
            _levtelefonmobil = value
        End Set
    End Property

    Private _levfaxprivat As String
    Public Property LevFaxprivat() As String
        Get
            Return _levfaxprivat
        End Get
        Set(ByVal value As String)
            _levfaxprivat = value
        End Set
    End Property

    Private _levfaxarbeid As String
    Public Property LevFaxarbeid() As String
        Get
            Return _levfaxarbeid
        End Get
        Set(ByVal value As String)
            _levfaxarbeid = value
        End Set
    End Property

    Private _levepost As String
    Public Property LevEpost() As String
        Get
            Return _levepost
        End Get
        Set(ByVal value As String)
            _levepost = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects rkodfrl = 'U'. Leveandorliste, Slett and Tilbakefor set it, but Lagre and Opprett
    ''' never write it to the table.
    ''' </summary>
    Private _levutmeldt As Boolean = False
    Public Property LevUtmeldt() As Boolean
        Get
            Return _levutmeldt
        End Get
        Set(ByVal value As Boolean)
            _levutmeldt = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Display text for list controls: the name, then the number in brackets, e.g. "Verksted [42]".
    ''' </summary>
    Public ReadOnly Property DisplayMember() As String
        Get
            Return LevNavn & " [" & LevNr & "]"
        End Get
    End Property

#End Region

#Region " Funksjoner "

    ''' <summary>
    ''' Restores the supplier by blanking its code. If ExecuteNonQuery throws, the assignment to
    ''' LevUtmeldt is skipped and the flag keeps its old value.
    ''' </summary>
    Public Sub Tilbakefor(ByVal server As Iseries.Server)
        Dim ResklFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "update " & ResklFile & " set rkodfrl='' where rktofrl=@levnr"
                .Parameters.Add("@levnr", iDB2DbType.iDB2Decimal).Value = LevNr
                .ExecuteNonQuery()
                LevUtmeldt = False
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Marks the supplier with code 'U' instead of removing the row, so its number stays taken and
    ''' Tilbakefor can restore it. LevUtmeldt changes only if the update did not throw.
    ''' </summary>
    Public Sub Slett(ByVal server As Iseries.Server)
        Dim ResklFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "update " & ResklFile & " set rkodfrl='U' where rktofrl=@levnr"
                .Parameters.Add("@levnr", iDB2DbType.iDB2Decimal).Value = LevNr
                .ExecuteNonQuery()
                LevUtmeldt = True
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Overwrites the name, addresses, phones, fax numbers and e-mail of the row matching LevNr
    ''' with trimmed values. A LevNr with no row updates nothing. Every text property must be
    ''' non-Nothing here, because Trim is called on each one.
    ''' </summary>
    Public Sub Lagre(ByVal server As Iseries.Server)
        Dim ResklFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                ' rkodfrl is not in the SET list, so saving never changes the deregistered mark.
                .CommandText = "update " & ResklFile & " set rnvnfrl=@navn" & _
                                                    ", radrfrl=@adresse" & _
                                                    ", rad2frl=@adresse2" & _
                                                    ", rpadfrl=@postadresse" & _
                                                    ", rtlffrl=@telefonprivat" & _
                                                    ", rtl2frl=@telefonarbeid" & _
                                                    ", rtl3frl=@telefonmobil" & _
                                                    ", rtl4frl=@faxprivat" & _
                                                    ", rfaxfrl=@faxarbeid" & _
                                                    ", readfrl=@epost" & _
                                                    " where rktofrl=@levnr"
                .Parameters.Add("@navn", iDB2DbType.iDB2VarChar).Value = LevNavn.Trim()
                .Parameters.Add("@adresse", iDB2DbType.iDB2VarChar).Value = LevAdresse.Trim()
                .Parameters.Add("@adresse2", iDB2DbType.iDB2VarChar).Value = LevAdresse2.Trim()
                .Parameters.Add("@postadresse", iDB2DbType.iDB2VarChar).Value = LevPostadresse.Trim()
                .Parameters.Add("@telefonprivat", iDB2DbType.iDB2VarChar).Value = LevTelefonprivat.Trim()
                .Parameters.Add("@telefonarbeid", iDB2DbType.iDB2VarChar).Value = LevTelefonArbeid.Trim()
                .Parameters.Add("@telefonmobil", iDB2DbType.iDB2VarChar).Value = LevTelefonMobil.Trim()
                .Parameters.Add("@faxprivat", iDB2DbType.iDB2VarChar).Value = LevFaxprivat.Trim()
                .Parameters.Add("@faxarbeid", iDB2DbType.iDB2VarChar).Value = LevFaxarbeid.Trim()
                .Parameters.Add("@epost", iDB2DbType.iDB2VarChar).Value = LevEpost.Trim()
                .Parameters.Add("@levnr", iDB2DbType.iDB2Decimal).Value = LevNr
                .ExecuteNonQuery()

            End With
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a new row from the properties. The number must not already be in the table, which
    ''' LeverandorNummerLedig can check beforehand. LevNavn and LevAdresse are trimmed and so must
    ''' be set. The other fields may be Nothing, which is stored as an empty string; otherwise they
    ''' are stored as given. rkodfrl is not in the column list, so the new row gets that column's
    ''' default.
    ''' </summary>
    Public Sub Opprett(ByVal server As Iseries.Server)
        Dim RESKLFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "insert into " & RESKLFile & " (rktofrl,rnvnfrl,radrfrl,rad2frl,rpadfrl,rtlffrl,rtl2frl,rtl3frl,rtl4frl,rfaxfrl,readfrl) values (@levnr,@navn,@adresse,@adresse2,@postadresse,@telefonprivat,@telefonarbeid,@telefonmobil,@faxprivat,@faxarbeid,@epost)"
                .Parameters.Add("@levnr", iDB2DbType.iDB2Decimal).Value = LevNr
                .Parameters.Add("@navn", iDB2DbType.iDB2VarChar).Value = LevNavn.Trim()
                .Parameters.Add("@adresse", iDB2DbType.iDB2VarChar).Value = LevAdresse.Trim()
                .Parameters.Add("@adresse2", iDB2DbType.iDB2VarChar).Value = If(LevAdresse2, "")
                .Parameters.Add("@postadresse", iDB2DbType.iDB2VarChar).Value = If(LevPostadresse, "")
                .Parameters.Add("@telefonprivat", iDB2DbType.iDB2VarChar).Value = If(LevTelefonprivat, "")
                .Parameters.Add("@telefonarbeid", iDB2DbType.iDB2VarChar).Value = If(LevTelefonArbeid, "")
                .Parameters.Add("@telefonmobil", iDB2DbType.iDB2VarChar).Value = If(LevTelefonMobil, "")
                .Parameters.Add("@faxprivat", iDB2DbType.iDB2VarChar).Value = If(LevFaxprivat, "")
                .Parameters.Add("@faxarbeid", iDB2DbType.iDB2VarChar).Value = If(LevFaxarbeid, "")
                .Parameters.Add("@epost", iDB2DbType.iDB2VarChar).Value = If(LevEpost, "")
                .ExecuteNonQuery()
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when no row, marked or not, holds the number nr. Any returned row turns the
    ''' answer False.
    ''' </summary>
    Public Shared Function LeverandorNummerLedig(ByVal nr As Integer, ByVal server As Iseries.Server) As Boolean
        Dim RESKLFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)

        Dim Svar As Boolean = True

        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                ' nr is an Integer, so only digits are concatenated into the SQL text.
                .CommandText = "select * from " & RESKLFile & " where rktofrl=" & nr
                Dim Reader As iDB2DataReader = cmd.ExecuteReader()
                While Reader.Read()
                    Svar = False
                End While
                Reader.Close()
                Reader = Nothing
            End With
        End Using

        Return Svar
    End Function

    ''' <summary>
    ''' Returns the highest number among all rows, plus one, or 1 when there are none.
    ''' For example, a highest number of 41 gives 42. Deregistered rows are included, so the
    ''' result is never a number still held by a 'U' row.
    ''' </summary>
    Public Shared Function NesteLeverandorNummer(ByVal server As Iseries.Server) As Integer
        Dim RESKLFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)

        Dim Svar As Integer = 1

        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                ' A null rkodfrl also fails <> 'U', so such rows are left out of the
                ' lists below.
                .CommandText = "select * from " & RESKLFile & " order by rktofrl desc FETCH FIRST 1 ROW ONLY"
                Dim Reader As iDB2DataReader = cmd.ExecuteReader()
                While Reader.Read()
                    ' The column value is added to 1 through late binding, and the sum is
                    ' converted to Integer on assignment.
                    Svar = Reader("RKTOFRL") + 1
                End While
                Reader.Close()
                Reader = Nothing
            End With
        End Using

        Return Svar
    End Function

    ''' <summary>
    ''' Returns suppliers sorted by name. When visUtmeldte is False, rows marked 'U' are skipped.
    ''' When it is True, every row comes back and the marked ones have LevUtmeldt set.
    ''' </summary>
    Public Shared Function Leveandorliste(ByVal server As Iseries.Server, Optional ByVal visUtmeldte As Boolean = False) As List(Of Leverandor)
        Dim RESKLFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)

        Dim Svar As New List(Of Leverandor)

        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                If visUtmeldte = True Then
                    .CommandText = "select * from " & RESKLFile & "  order by rnvnfrl asc"
                Else
                    .CommandText = "select * from " & RESKLFile & " where rkodfrl <> 'U' order by rnvnfrl asc"
                End If

                Dim Reader As iDB2DataReader = cmd.ExecuteReader()
                While Reader.Read()
                    Dim l As New Leverandor
                    ' The Trim lets a 'U' padded to the column width still match.
                    If Reader("rkodfrl").ToString().Trim() = "U" Then
                        l.LevUtmeldt = True
                    End If
                    ' The column values are assigned without ToString, relying on Visual Basic's
                    ' implicit conversion to the String properties. The text fields are not
                    ' trimmed here.
                    l.LevNr = Reader("RKTOFRL")
                    l.LevNavn = Reader("RNVNFRL")
                    l.LevAdresse = Reader("RADRFRL")
                    l.LevAdresse2 = Reader("RAD2FRL")
                    l.LevPostadresse = Reader("RPADFRL")
                    l.LevTelefonprivat = Reader("RTLFFRL")
                    l.LevTelefonArbeid = Reader("RTL2FRL")
                    l.LevTelefonMobil = Reader("RTL3FRL")
                    l.LevFaxprivat = Reader("RTL4FRL")
                    l.LevFaxarbeid = Reader("RFAXFRL")
                    l.LevEpost = Reader("READFRL")

                    Svar.Add(l)

                End While
                Reader.Close()
                Reader = Nothing
            End With
        End Using

        Return Svar
    End Function

    ''' <summary>
    ''' Builds "number - name" entries for unmarked suppliers, sorted by name, with both parts
    ''' trimmed. For number 42 and name "Verksted", the entry is "42 - Verksted".
    ''' </summary>
    Public Shared Function LeverandorAutoCompListe(ByVal server As Iseries.Server) As AutoCompleteStringCollection
        Dim RESKLFile As String = SystemSettings.LibPath & ".RESKL" & Chr(34)
        Dim Svar As New AutoCompleteStringCollection()

        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "select * from " & RESKLFile & " where rkodfrl <> 'U' order by rnvnfrl asc"
                Dim Reader As iDB2DataReader = cmd.ExecuteReader()
                While Reader.Read()
                    Dim t As String = Reader("rktofrl").ToString.Trim & " - " & Reader("rnvnfrl").ToString.Trim
                    Svar.Add(t)
                End While
                Reader.Close()
                Reader = Nothing
            End With
        End Using

        Return Svar
    End Function

#End Region

End Class
End Namespace
