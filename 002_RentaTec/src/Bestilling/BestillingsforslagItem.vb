' Holds one line of an order proposal as string properties and sends per-line operations to IBM i
' stored procedures over the connection supplied by a Server. Slett and Endre call the same
' procedure, ixneRa.dlp223R, with five InputOutput parameters and read the return code back from
' the fifth. They differ only in the quantity and the starting code they send. VurderingsData,
' VurderingsParameter and BestillingsVurdering call ixneRa.dlp224R with item and warehouse number
' and join the first column of each returned row into newline-separated text. BestillingsVurdering
' then cuts that text at fixed offsets into a BestillingsVurderingInfo. Varenr, Lagernr and
' BestillingsType must be set before any of these calls.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Bestilling
    ''' <summary>
    ''' Every value, including quantities and stock figures, is stored as text exactly as it was
    ''' set; nothing is parsed or validated, so callers convert as needed.
    ''' </summary>
    Public Class BestillingsforslagItem

        Private _merke As String
        Private _varenr As String
        Private _tekst As String
        Private _bestkode As String
        Private _omsgrp As String
        Private _restnot As String
        Private _reservert As String
        Private _beholdning As String
        Private _antbestilles As String
        Private _besttype As String
        Private _lagernr As String
        Private _levnr As String
        Private _salgsiste12 As String
        Private _antibest As String
        Private _manbestkode As String

        Public Sub New()

        End Sub

        Public Property ManuellBestKode As String
            Set(value As String)
                _manbestkode = value
            End Set
            Get
                Return _manbestkode
            End Get
        End Property
        Public Property AntIBest As String
            Set(value As String)
                _antibest = value
            End Set
            Get
                Return _antibest
            End Get
        End Property

        Public Property SalgSiste12 As String
            Set(value As String)
                _salgsiste12 = value
            End Set
            Get
                Return _salgsiste12
            End Get
        End Property
        Public Property Merke As String
            Set(value As String)
                _merke = value
            End Set
            Get
                Return _merke
            End Get
        End Property
        Public Property Varenr As String
            Set(value As String)
                _varenr = value
            End Set
            Get
                Return _varenr
            End Get
        End Property
        Public Property Tekst As String
            Set(value As String)
                _tekst = value
            End Set
            Get
                Return _tekst
            End Get
        End Property
        Public Property BestillingsKode As String
            Set(value As String)
                _bestkode = value
            End Set
            Get
                Return _bestkode
            End Get
        End Property
        Public Property OmsetningsGruppe As String
            Set(value As String)
                _omsgrp = value
            End Set
            Get
                Return _omsgrp
            End Get
        End Property
        Public Property Restnotert As String
            Set(value As String)
                _restnot = value
            End Set
            Get
                Return _restnot
            End Get
        End Property
        Public Property Beholdning As String
            Set(value As String)
                _beholdning = value
            End Set
            Get
                Return _beholdning
            End Get
        End Property
        ''' <summary>
        ''' Endre also overwrites this, so after an accepted change it holds the quantity that was
        ''' sent.
        ''' </summary>
        Public Property Antall_Bestilles As String
            Set(value As String)
                _antbestilles = value
            End Set
            Get
                Return _antbestilles
            End Get
        End Property
        Public Property BestillingsType As String
            Set(value As String)
                _besttype = value
            End Set
            Get
                Return _besttype
            End Get
        End Property
        Public Property Lagernr As String
            Set(value As String)
                _lagernr = value
            End Set
            Get
                Return _lagernr
            End Get
        End Property
        Public Property Reservert As String
            Set(value As String)
                _reservert = value
            End Set
            Get
                Return _reservert
            End Get
        End Property
        Public Property LeverandorNr As String
            Set(value As String)
                _levnr = value
            End Set
            Get
                Return _levnr
            End Get
        End Property
        ''' <summary>
        ''' Sends an empty quantity with the item's type, item number and warehouse to dlp223R, and
        ''' passes "23" as the starting return code. Afterwards result holds whatever the procedure
        ''' left in that parameter, trimmed. No property of this object is changed; the caller
        ''' decides from result what happened.
        ''' </summary>
        Sub Slett(server As Server, ByRef result As String)
            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dlp223R(?,?,?,?,?)"
                ' The connection belongs to server; Using disposes only the command, so the
                ' connection stays available for later calls.
                cmd.Connection = server.Connection
                Dim p1 As New iDB2Parameter("besttype", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = BestillingsType

                Dim p2 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = Varenr

                Dim p3 As New iDB2Parameter("bestant", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                ' Slett sends an empty string in this slot, while Endre sends the new quantity
                ' here.
                p3.Value = ""

                Dim p4 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                p4.Direction = ParameterDirection.InputOutput
                p4.Value = Lagernr

                Dim p5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                p5.Direction = ParameterDirection.InputOutput
                p5.Value = "23"
                ' Parameters bind to the ? markers by position, so the Add order must stay: type,
                ' item, quantity, warehouse, code.
                cmd.Parameters.Add(p1)
                cmd.Parameters.Add(p2)
                cmd.Parameters.Add(p3)
                cmd.Parameters.Add(p4)
                cmd.Parameters.Add(p5)
                cmd.ExecuteNonQuery()
                ' If ExecuteNonQuery throws, the exception propagates and result is left
                ' unassigned.
                result = p5.Value.ToString.Trim
            End Using
        End Sub
        ''' <summary>
        ''' Makes the same call as Slett but sends nyAntall as the quantity and "21" as the starting
        ''' return code. Lagernr is sent as stored, without the zero padding the dlp224R methods
        ''' apply.
        ''' </summary>
        Sub Endre(nyAntall As String, server As Server, ByRef result As String)
            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dlp223R(?,?,?,?,?)"
                cmd.Connection = server.Connection
                Dim p1 As New iDB2Parameter("besttype", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = BestillingsType

                Dim p2 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = Varenr

                Dim p3 As New iDB2Parameter("bestant", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                p3.Value = nyAntall

                Dim p4 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                p4.Direction = ParameterDirection.InputOutput
                p4.Value = Lagernr

                Dim p5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                p5.Direction = ParameterDirection.InputOutput
                p5.Value = "21"
                cmd.Parameters.Add(p1)
                cmd.Parameters.Add(p2)
                cmd.Parameters.Add(p3)
                cmd.Parameters.Add(p4)
                cmd.Parameters.Add(p5)
                cmd.ExecuteNonQuery()
                ' The local quantity is updated only when the returned code is "00"; any other
                ' code leaves Antall_Bestilles unchanged but is still passed back in result.
                ' Example: nyAntall "5" with a return of "00" sets Antall_Bestilles to "5".
                If p5.Value.ToString.Trim = "00" Then
                    Antall_Bestilles = nyAntall
                End If
                result = p5.Value.ToString.Trim
            End Using
        End Sub
        ''' <summary>
        ''' Sends kode "01" to dlp224R and returns the first column of every row, each followed by
        ''' vbNewLine; an empty string means no rows came back. Example: two rows "A" and "B" give
        ''' "A" &amp; vbNewLine &amp; "B" &amp; vbNewLine.
        ''' </summary>
        Function VurderingsData(server As Server) As String
            Dim result As String = ""
            Using c As New iDB2Command
                c.CommandText = "call ixneRa.dlp224R(?,?,?)"
                c.Connection = server.Connection

                Dim p1 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = Varenr
                Dim p2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = Lagernr
                ' A one-character warehouse number gets a leading zero, so "7" is sent as "07".
                ' The zero is prefixed to the untrimmed value, so " 7" would become "0 7", and
                ' longer values are sent unchanged. Lagernr must not be Nothing here, or ToString
                ' throws.
                If p2.Value.ToString.Trim.Length = 1 Then
                    p2.Value = "0" & p2.Value
                End If
                Dim p3 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                p3.Value = "01"
                With c.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                End With
                ' Rows are appended in the order the procedure returns them, and the reader is
                ' closed before the command is disposed.
                Dim reader As iDB2DataReader = c.ExecuteReader
                While reader.Read
                    result &= reader(0).ToString & vbNewLine
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Differs from VurderingsData only in sending kode "05" instead of "01"; the returned rows
        ''' are joined the same way.
        ''' </summary>
        Function VurderingsParameter(server As Server) As String
            Dim result As String = ""
            Using c As New iDB2Command
                c.CommandText = "call ixneRa.dlp224R(?,?,?)"
                c.Connection = server.Connection

                Dim p1 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = Varenr
                Dim p2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = Lagernr
                If p2.Value.ToString.Trim.Length = 1 Then
                    p2.Value = "0" & p2.Value
                End If
                Dim p3 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                p3.Value = "05"
                With c.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                End With
                Dim reader As iDB2DataReader = c.ExecuteReader
                While reader.Read
                    result &= reader(0).ToString & vbNewLine
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return result
        End Function
        ''' <summary>
        ''' Plain field holder filled by BestillingsVurdering; every value it receives is a raw,
        ''' untrimmed substring of the procedure output.
        ''' </summary>
        Class BestillingsVurderingInfo
            Public Delenummer As String
            Public Lagernummer As String
            Public Deletekst As String
            Public Bestillingskode As String
            Public Kostpris As String
            Public Leverandør As String
            Public Merke As String
            Public Produktgruppe As String
            Public TeoretiskBeholdning As String
            Public OrdreStorrelse As String
            Public BestillingsPunkt As String
            Public Forslag As String
            Public Verdi As String
            Public BeholdningTilgjengelig As String
            Public Reservasjoner As String
            Public iRest As String
            Public iBestilling As String

        End Class
        ''' <summary>
        ''' Runs the same dlp224R call as VurderingsData, with kode "01", then cuts fields out of
        ''' the combined text by position. Rows are joined with vbNewLine (two characters), so
        ''' offsets count across row boundaries and include those separators. Any change in row
        ''' width or row count shifts every field.
        ''' </summary>
        Function BestillingsVurdering(server As Server) As BestillingsVurderingInfo
            Dim result As String = ""
            Using c As New iDB2Command
                c.CommandText = "call ixneRa.dlp224R(?,?,?)"
                c.Connection = server.Connection

                Dim p1 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = Varenr
                Dim p2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = Lagernr
                If p2.Value.ToString.Trim.Length = 1 Then
                    p2.Value = "0" & p2.Value
                End If
                Dim p3 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                p3.Value = "01"
                With c.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                End With
                Dim reader As iDB2DataReader = c.ExecuteReader
                While reader.Read
                    result &= reader(0).ToString & vbNewLine
                End While
                reader.Close()
                reader = Nothing
            End Using
            Dim s As New BestillingsVurderingInfo
            ' With no rows, a fresh info object is returned with its fields Nothing. Otherwise the
            ' text must be at least 489 characters long, because Produktgruppe spans 469 to 488; a
            ' shorter text makes Substring throw ArgumentOutOfRangeException.
            If Not result = "" Then
                ' Substring takes (start, length), so Delenummer is characters 45 to 59 and
                ' Lagernummer is 61 to 62.
                s.Delenummer = result.Substring(45, 15)
                s.Lagernummer = result.Substring(61, 2)
                s.Deletekst = result.Substring(129, 34)
                s.Bestillingskode = result.Substring(272, 1)
                s.Kostpris = result.Substring(305, 4)
                s.Leverandør = result.Substring(354, 7)
                s.Merke = result.Substring(387, 4)
                s.Produktgruppe = result.Substring(469, 20)
                s.TeoretiskBeholdning = result.Substring(0, 0)
            End If
            Return s
        End Function

    End Class
End Namespace
