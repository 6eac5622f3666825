Imports System.Data.SqlClient
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace Diverse
    ''' <summary>
    ''' Shared lookups over the BKOD code table and the postal tables. Each iSeries method runs on
    ''' the caller's server.Connection and disposes its command when it finishes.
    ''' </summary>
    Public Class Oppslag

        Public Shared Function HentLeasingVerdikoder(server As Server) As List(Of LeasingVerdikode)
            Dim ret As New List(Of LeasingVerdikode)

            ' With Sql_Read_Lib "LIB" and prefix "PFX", LibPath gives LIB."PFX, and this appends
            ' .BKOD", so the query names the quoted table LIB."PFX.BKOD".
            Dim sql_Leasingkoder As String = SystemSettings.LibPath & ".BKOD"""

            Using comm As New iDB2.iDB2Command
                ' Selects every row whose type is 'P'. The list keeps the order the database
                ' returns, since there is no ORDER BY, and it is empty when no row matches.
                comm.CommandText = "select * from " & sql_Leasingkoder & " where xtypfb='P'"
                comm.Connection = server.Connection
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                Do While rd.Read
                    Dim lk As New LeasingVerdikode
                    lk.Kode = rd("xkeyfb").ToString.Trim
                    lk.Tekst = rd("xtxtfb").ToString.Trim
                    ret.Add(lk)
                Loop
                rd.Close()
                rd = Nothing
            End Using

            Return ret
        End Function

        ''' <summary>
        ''' Same read as HentLeasingVerdikoder, but for type 'H' rows, returned as Forsikringselskap
        ''' objects with the same Kode/Tekst shape.
        ''' </summary>
        Public Shared Function HentForsikringselskap(server As Server) As List(Of Forsikringselskap)
            Dim ret As New List(Of Forsikringselskap)


            Dim sql_Forsikringselskap As String = SystemSettings.LibPath + ".BKOD"""


            Using comm As New iDB2.iDB2Command
                comm.CommandText = "select * from " & sql_Forsikringselskap & " where xtypfb='H'"
                comm.Connection = server.Connection
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                Do While rd.Read
                    Dim lk As New Forsikringselskap
                    lk.Kode = rd("xkeyfb").ToString.Trim
                    lk.Tekst = rd("xtxtfb").ToString.Trim
                    ret.Add(lk)
                Loop
                rd.Close()
                rd = Nothing
            End Using

            Return ret
        End Function

        Public Shared Function Forsikringselskaptekst(kode As String, server As Server) As String
            Dim ret As String = ""

            Dim sql_Forsikringselskap As String = SystemSettings.LibPath + ".BKOD"""


            Using comm As New iDB2.iDB2Command
                ' Both sides are trimmed, so a caller's " 12 " matches a key stored as "12" with
                ' surrounding blanks.
                comm.CommandText = "select xtxtfb from " & sql_Forsikringselskap & " where xtypfb='H' and trim(xkeyfb)=@kode"
                ' kode must not be Nothing, because Trim on it throws before any query is sent.
                comm.Parameters.AddWithValue("@kode", kode.Trim)
                comm.Connection = server.Connection
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                ' Only the first matching row is used. With no match the result stays "".
                If rd.Read Then
                    ret = rd("xtxtfb").ToString.Trim
                End If
                rd.Close()
                rd = Nothing
            End Using

            Return ret

        End Function

        Public Shared Function Poststed(postnr As String, server As Server) As String
            Dim ret As String = ""

            Using comm As New iDB2.iDB2Command
                ' The library here is fixed rather than taken from SystemSettings. postnr is not
                ' trimmed, so it must equal PN_PNR exactly. The place column is aliased to sted,
                ' which is the name read below.
                comm.CommandText = "select PN_PNR postnr, PN_PNAVN sted from IXNERA_F.POSTDB where PN_PNR=@postnr"
                comm.Parameters.AddWithValue("@postnr", If(postnr, ""))
                comm.Connection = server.Connection
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                If rd.Read Then
                    ret = rd("sted").ToString.Trim
                End If
                rd.Close()
                rd = Nothing
            End Using

            Return ret

        End Function

        ''' <summary>
        ''' Overload that does the lookup against SQL Server instead of an iSeries server, opening
        ''' and closing its own connection on every call.
        ''' </summary>
        Public Shared Function Poststed(postnr As String) As String
            Dim ret As String = ""

            Try
                Using cn As New SqlConnection
                    cn.ConnectionString = defaultvars.flexifellesconnstr
                    cn.Open()
                    Using comm As New SqlCommand
                        comm.Connection = cn
                        comm.CommandText = "select navn from POSTNR_NO where postnr=@postnr"
                        comm.Parameters.AddWithValue("@postnr", If(postnr, ""))
                        Dim rd As SqlDataReader = comm.ExecuteReader()
                        If rd.Read Then
                            ret = rd("navn").ToString.Trim
                        Else
                            ret = ""
                        End If

                        rd.Close()
                        rd = Nothing
                    End Using
                    cn.Close()
                End Using


                ' Normal exit. The Return after the Try is reached only when an exception was
                ' caught.
                Return ret

            Catch ex As Exception

            End Try


            ' Any exception from connecting or querying is swallowed, and the caller gets ret as
            ' it stood: "" unless the name had already been read.
            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Plain holder for an 'H' row of BKOD: Kode is the trimmed key and Tekst the trimmed text.
    ''' </summary>
    Public Class Forsikringselskap
        Public Property Kode As String
        Public Property Tekst As String

    End Class

    ''' <summary>
    ''' Holder for a 'P' row of BKOD, filled by HentLeasingVerdikoder with the trimmed key and text.
    ''' </summary>
    Public Class LeasingVerdikode
        Private _Kode As String
        Public Property Kode() As String
            Get
                Return _Kode
            End Get
            Set(value As String)
                _Kode = value
            End Set
        End Property
        Private _Tekst As String
        Public Property Tekst() As String
            Get
                Return _Tekst
            End Get
            Set(value As String)
                _Tekst = value
            End Set
        End Property

    End Class
End Namespace
