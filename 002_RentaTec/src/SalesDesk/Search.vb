' Calls a stored procedure on DB2 for i to fetch a customer's purchase history and returns each
' result row as a list of six trimmed strings. GetPurchases uses the caller's Server connection,
' binds the customer and invoice numbers, and reads rows until the reader is exhausted. The
' command is disposed by Using, while the connection itself stays with the caller.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace SalesDesk
    Public Class Search

        ''' <summary>
        ''' Henter historikk fra ixneRa.DLP009F
        ''' </summary>
        ''' <param name="custnr">Kundenummer</param>
        Public Function GetPurchases(ByVal custnr As String, ByVal invoice As String, ByVal server As Server) As List(Of List(Of String))
            'return var
            Dim PurchaseList As New List(Of List(Of String))

            Using cmd As New iDB2Command

                cmd.Connection = server.Connection
                Dim pCustnr, pInvoice As iDB2Parameter
                Dim reader As iDB2DataReader

                ' The two ? markers are positional, so the parameters must be added in this order:
                ' customer number first, invoice number second.
                cmd.CommandText = "call ixneRa.dlp009R(?,?)"

                'KUNDENR - P
                pCustnr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                ' Both parameters are InputOutput, but their values are never read back after the
                ' call; only the result set is used.
                pCustnr.Direction = ParameterDirection.InputOutput
                pCustnr.Value = custnr

                'FAKTURANR - P
                pInvoice = New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
                pInvoice.Direction = ParameterDirection.InputOutput
                pInvoice.Value = invoice

                'Add parameter
                cmd.Parameters.Add(pCustnr) '1
                cmd.Parameters.Add(pInvoice) '2
                reader = cmd.ExecuteReader

                While reader.Read
                    Dim PurchaseHeader As New List(Of String)

                    ' Only columns 0 to 5 are read; ToString turns a database null into "", and
                    ' Trim strips padding, so "ABC   " becomes "ABC".
                    PurchaseHeader.Add(reader(0).ToString.Trim)
                    PurchaseHeader.Add(reader(1).ToString.Trim)
                    PurchaseHeader.Add(reader(2).ToString.Trim)
                    PurchaseHeader.Add(reader(3).ToString.Trim)
                    PurchaseHeader.Add(reader(4).ToString.Trim)
                    PurchaseHeader.Add(reader(5).ToString.Trim)

                    PurchaseList.Add(PurchaseHeader)
                End While

                ' If the procedure returns no rows, the loop never runs and the caller gets an
                ' empty list, not Nothing.
                reader.Close()
                reader = Nothing
            End Using

            'return
            Return PurchaseList
        End Function

    End Class
End Namespace
