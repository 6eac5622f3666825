' Searches parts and their dealers on the iSeries server by part name, part number, or both, over
' the open connection of the Server passed in. It returns one ralteniaSearchHit per row, ordered
' by part name. The name is matched anywhere in the text and the number only as a prefix. When
' both are given, a row matching either one is a hit. Empty or Nothing input for both returns an
' empty list without querying.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace ralteNia
    Public Class ralteniaSearch
        Public Function Search(ByVal partName As String, ByVal partNumber As String, ByVal server As Server) As List(Of ralteniaSearchHit)
            Dim Result As New List(Of ralteniaSearchHit)

            Using Cmd As New iDB2Command
                Cmd.Connection = server.Connection

                ' In VB, Nothing compares equal to "", so a Nothing argument counts as empty here.
                If partName <> "" And partNumber <> "" Then
                    Cmd.CommandText = "SELECT * FROM KIMDATA.DELEDATA d, KIMDATA.FORHID f WHERE (ucase(d.VTXTFF) LIKE @partName OR ucase(d.LVNRFV) LIKE @partNumber) AND f.FORHID = d.FORHID ORDER BY d.VTXTFF ASC"
                    ' For example, name "brems" becomes "%brems%" and number "123" becomes "123%",
                    ' which matches 123 and 12345 but not 9123.
                    Cmd.Parameters.Add(New iDB2Parameter("@partName", iDB2DbType.iDB2VarChar) With {.Value = "%" & partName & "%"})
                    Cmd.Parameters.Add(New iDB2Parameter("@partNumber", iDB2DbType.iDB2VarChar) With {.Value = partNumber & "%"})
                Else
                    If partName <> "" Then
                        Cmd.CommandText = "SELECT* FROM KIMDATA.DELEDATA d, KIMDATA.FORHID f WHERE (ucase(d.VTXTFF) LIKE @partName) AND f.FORHID = d.FORHID ORDER BY d.VTXTFF ASC"
                        Cmd.Parameters.Add(New iDB2Parameter("@partName", iDB2DbType.iDB2VarChar) With {.Value = "%" & partName & "%"})
                    End If
                    ' This runs only when one of the two inputs is empty, so at most one of these
                    ' branches sets CommandText and adds a parameter.
                    If partNumber <> "" Then
                        Cmd.CommandText = "SELECT * FROM KIMDATA.DELEDATA d, KIMDATA.FORHID f WHERE (ucase(d.LVNRFV) LIKE @partNumber) AND f.FORHID = d.FORHID ORDER BY d.VTXTFF ASC"
                        Cmd.Parameters.Add(New iDB2Parameter("@partNumber", iDB2DbType.iDB2VarChar) With {.Value = partNumber & "%"})
                    End If
                End If

                ' Reached with no command text only when both inputs were empty; the server is
                ' never contacted then.
                If String.IsNullOrEmpty(Cmd.CommandText) Then Return Result

                ' Requires server.Connection to be open already; this method never opens or closes
                ' it.
                Dim rd As iDB2DataReader = Cmd.ExecuteReader()

                While rd.Read
                    Dim hit As New ralteniaSearchHit
                    ' Each column is read by name, turned into text and trimmed of the blank
                    ' padding that DB2 fixed-length CHAR columns carry; a DBNull becomes an empty
                    ' string.
                    hit.PartName = rd("VTXTFF").ToString.Trim
                    hit.PartNumber = rd("LVNRFV").ToString.Trim
                    hit.PartPrice = rd("VSPRFF").ToString.Trim
                    hit.PartBrand = rd("VMRKFF").ToString.Trim
                    hit.DealerName = rd("FORHTXT").ToString.Trim
                    hit.DealerPartStockAmount = rd("LBEHFV").ToString.Trim
                    hit.DealerAddress = rd("FORHADR").ToString.Trim
                    hit.DealerEmail = rd("FORHEADR").ToString.Trim
                    hit.DealerPhone = rd("FORHT01").ToString.Trim

                    Result.Add(hit)
                End While

                ' Clean
                Cmd.CommandText = ""
                ' The reader is closed before the Using block disposes the command.
                rd.Close()
                rd = Nothing

            End Using

            Return Result
        End Function

    End Class
End Namespace
