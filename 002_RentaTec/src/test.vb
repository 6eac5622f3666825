Imports System.Data.SqlClient
Public Class test
    Public Sub h()
        ' Opens its own connection to a fixed data source instead of using a Server. The Using
        ' blocks release the connection and the command even if the call throws.
        Using i5server As New IBM.Data.DB2.iSeries.iDB2Connection("DataSource=172.19.200.1;")
        i5server.Open()
        Dim svar As String = ""
        Using icomm As New IBM.Data.DB2.iSeries.iDB2Command
            icomm.Connection = i5server
            ' The single ? binds by position to the one parameter added below. Its InputOutput
            ' direction lets the procedure's returned value replace the empty input.
            icomm.CommandText = "call ixneRa.dtp300r(?)"
            Dim res As New IBM.Data.DB2.iSeries.iDB2Parameter("data", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char) With {
                    .Direction = ParameterDirection.InputOutput,
                    .Value = ""
                }
            icomm.Parameters.Add(res)
            icomm.ExecuteNonQuery()
            svar = res.Value.ToString.Trim
        End Using
        i5server.Close()
        End Using

    End Sub
End Class
