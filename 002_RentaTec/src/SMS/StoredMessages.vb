' Calls ixneRa.dtp068r with code T1 and joins the first column of each returned row into one
' string, each value trimmed and preceded by a space.
Imports IBM.Data.DB2.iSeries
Namespace SMS
Public Class StoredMessages


    Public Shared Function ConfirmMessage(server As RentaTec.Iseries.Server) As String
        Dim message As String = ""
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp068r(?)"
            Dim p5 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            p5.Direction = ParameterDirection.InputOutput
            p5.Value = "T1" 'Mottatt
            cmd.Parameters.Add(p5)

            Dim READER As iDB2DataReader = cmd.ExecuteReader()
            While READER.Read
                message &= " " & READER.Item(0).ToString.Trim
            End While
            READER.Close()
            READER = Nothing

        End Using
        ' Each ":/N" becomes a space; no rows gives an empty string, otherwise it starts with a
        ' space.
        message = message.Replace(":/N", " ")
        Return message
    End Function

End Class
End Namespace
