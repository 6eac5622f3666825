' DagbokQry serves as both a row type and a query. Calling HentFraDagbok on any instance reads the
' DSIT001 rows whose TSD3FS lies between the two values and returns new DagbokQry objects for
' them. The calling instance itself is never filled.
Namespace Verksted

    Public Class DagbokQry
        Public Daboknr As String
        Public Ordrenr As String
        Public Inndato As String
        Public Innkl As String

        Public Function HentFraDagbok(ByVal fradato As String, ByVal tildato As String, ByVal server As Iseries.Server) As List(Of DagbokQry)
            Dim resultList As New List(Of DagbokQry)
            Dim result As DagbokQry
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                ' BETWEEN includes both ends. A Nothing bound is sent as an empty string.
                cmd.CommandText = "select * from " & SystemSettings.Sql_Dagv_Lib & ".DSIT001 where TSD3FS BETWEEN ? and ?"
                cmd.Connection = server.Connection
                cmd.Parameters.Add(New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", If(fradato, "")))
                cmd.Parameters.Add(New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", If(tildato, "")))


                Dim res As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                Try

                    While res.Read

                        result = New DagbokQry


                        ' The table is not read for Daboknr, so it is always "".
                        result.Daboknr = ""
                        result.Ordrenr = res.Item("TON2FS")
                        result.Inndato = res.Item("TSD3FS")
                        result.Innkl = res.Item("TSK3FS")

                        resultList.Add(result)

                    End While

                Finally
                    ' This runs in Finally, so the reader closes even when mapping a row throws.
                    res.Close()
                    res = Nothing
                End Try
            End Using

            Return resultList

        End Function

    End Class
End Namespace
