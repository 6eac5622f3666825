' Starts a server-side price update by calling a fixed program over the given connection, and
' reads no result back.
Imports IBM.Data.DB2.iSeries

Namespace SalesDesk
Public Class Prisoppdatering

    Public Shared Function StartPrisoppdatering(ByVal server As Iseries.Server) As Object

        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "Call ixnera_m.DLP263CL"
                .ExecuteNonQuery()
            End With
        End Using

    End Function

End Class
End Namespace
