Imports System.Data.SqlClient
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace SQL.QUERIES

    Public Class VehicleQry
        ''' <summary>
        ''' Result of GetRegFromVin. Both fields are "" when no vehicle matches the VIN.
        ''' </summary>
        Public Class VinSearchResult
            Public regnr As String
            Public desc As String
        End Class
        Public Function GetRegFromVin(vin As String, server As Iseries.Server) As VehicleQry.VinSearchResult
            Dim res As String = ""
            Dim descript As String = ""
            Dim comm As New iDB2.iDB2Command()
            Dim rd As iDB2.iDB2DataReader = Nothing
            Try
                ' Builds the quoted table name the same way LibPath does, giving LIB."PFX.BREG"
                ' for read library LIB and prefix PFX.
                comm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"" where BCHNFB=@vin"
                comm.Parameters.AddWithValue("@vin", If(vin, ""))
                comm.Connection = server.Connection
                rd = comm.ExecuteReader()
                ' Each matching row overwrites the previous values, so when one VIN has several
                ' rows the last one read wins. The values are not trimmed here.
                Do While rd.Read
                    res = rd("BREGFB")
                    descript = rd("BMRKFB") & " " & rd("BMBTFB")
                Loop
            Finally
                ' The reader is closed and the command disposed even when the query throws, and
                ' the exception still reaches the caller.
                If rd IsNot Nothing Then rd.Close()
                rd = Nothing
                comm.Dispose()
                comm = Nothing
            End Try


            Dim ret As VehicleQry.VinSearchResult = New VehicleQry.VinSearchResult
            ret.desc = descript
            ret.regnr = res
            Return ret
        End Function

        ''' <summary>
        ''' Reverse lookup that returns the trimmed VIN of the first row with this registration
        ''' number, or "" when none matches.
        ''' </summary>
        Public Shared Function GetVinFromReg(regnr As String, server As Iseries.Server) As String
            Dim ret As String = ""
            Using comm As New iDB2.iDB2Command()
                comm.CommandText = "select BCHNFB from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"" where BREGFB=@regnr"
                comm.Parameters.AddWithValue("@regnr", If(regnr, ""))
                comm.Connection = server.Connection
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                If rd.Read Then
                    ret = rd("BCHNFB").ToString.Trim
                End If
                rd.Close()
                rd = Nothing
            End Using
            Return ret

        End Function

        ''' <summary>
        ''' One hit from KjoretoySok. merke and modell hold the codes from bmrkfb and bmkdfb, not
        ''' resolved names.
        ''' </summary>
        Public Class KjoretoySokRes
            Public regnr As String
            Public merke As String
            Public modell As String
            Public aarsmodell As String

            ReadOnly Property DisplayMember() As String
                Get
                    ' For example, regnr "AB12345", merke "VW", modell "GOLF" and aarsmodell
                    ' "2015" give "AB12345 VW GOLF 2015". Fields that are Nothing become empty,
                    ' which leaves extra spaces.
                    Return regnr & " " & merke & " " & modell & " " & aarsmodell
                End Get
            End Property
        End Class

        Public Function KjoretoySok(regnrOrVin As String, server As Iseries.Server) As List(Of KjoretoySokRes)
            Dim ret As New List(Of KjoretoySokRes)
            Dim sql_breg_lib As String = SystemSettings.LibPath & ".BREG"""


            Using comm As New iDB2.iDB2Command
                Dim sql As String = "select bregfb regnr, bmkdfb modellkode, bchnfb vin, bmarfb aarsmodell, bmrkfb merkekode from " & sql_breg_lib & " where bregfb like @sok1 or bchnfb like @sok2"
                comm.Connection = server.Connection
                comm.CommandText = sql
                ' Prefix match on either column: "AB1" becomes "AB1%". An empty or Nothing search
                ' becomes "%", which matches every row in BREG.
                comm.Parameters.AddWithValue("@sok1", regnrOrVin & "%")
                comm.Parameters.AddWithValue("@sok2", regnrOrVin & "%")
                Dim rd As iDB2.iDB2DataReader = comm.ExecuteReader()
                Do While rd.Read
                    Dim resrow As New KjoretoySokRes
                    resrow.aarsmodell = rd("aarsmodell").ToString.Trim
                    resrow.merke = rd("merkekode").ToString.Trim
                    resrow.modell = rd("modellkode").ToString.Trim
                    resrow.regnr = rd("regnr").ToString.Trim
                    ret.Add(resrow)
                Loop
                rd.Close()
                rd = Nothing
            End Using
            Return ret
        End Function

    End Class

End Namespace
