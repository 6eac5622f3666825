' Loads the orders for one employee and date range from a stored procedure into this list,
' optionally keeping only rows from one department. The constructor binds three decimal parameters
' and reads every row. For each row it applies the department filter first, then builds a Mechanic
' and an Order from fixed column positions and appends the order. Column 11 becomes the two flags
' passed to Order, and three more values are set on the order after it is built. A conversion
' error on any row stops the load and is thrown to the caller.
Imports IBM.Data.DB2.iSeries
Namespace WorkShop
    Public Class OrderList
        Inherits List(Of Order)


        Sub New(ByVal server As RentaTec.Iseries.Server, ByVal empId As Integer, ByVal fromdate As String, ByVal todate As String, Optional ByVal department As String = "")
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' The timeout is 600 seconds, that is ten minutes, for the procedure to answer.
                cmd.CommandTimeout = 600
                cmd.CommandText = "call ixneRa.dtp002r(?,?,?)"
                With cmd.Parameters
                    Dim empIdParameter As iDB2Parameter
                    Dim Start As iDB2Parameter
                    Dim [End] As iDB2Parameter

                    empIdParameter = New iDB2Parameter("EmpId", iDB2DbType.iDB2Decimal)
                    empIdParameter.Value = empId
                    empIdParameter.Direction = ParameterDirection.InputOutput

                    Start = New iDB2Parameter("Start", iDB2DbType.iDB2Decimal)
                    ' fromdate and todate are handed over as strings to decimal-typed parameters;
                    ' no conversion happens here.
                    Start.Value = fromdate
                    Start.Direction = ParameterDirection.InputOutput

                    [End] = New iDB2Parameter("End", iDB2DbType.iDB2Decimal)
                    [End].Value = todate
                    [End].Direction = ParameterDirection.InputOutput

                    .Add(empIdParameter)
                    .Add(Start)
                    .Add([End])
                End With
                Dim reader As iDB2DataReader
                Dim sql As String = ""
                reader = cmd.ExecuteReader
                Try


                    While reader.Read = True

                        Dim dep As String = ""

                        ' A null column comes back as DBNull, whose ToString is empty, so dep ends
                        ' up "" for a null AVDELING.
                        If reader.Item("AVDELING") IsNot Nothing Then
                            dep = reader.Item("AVDELING").ToString.Trim
                        End If

                        If department.Trim <> "" Then
                            ' The comparison goes through CInt, so "007" matches "7" but a filter of
                            ' "07" never matches. With a filter set, a blank AVDELING drops the row,
                            ' and a non-numeric one makes CInt throw and stops the load.
                            If dep = "" OrElse department.Trim <> CInt(dep).ToString Then
                                Continue While
                            End If
                        End If

                        Dim mecId As String
                        mecId = reader.Item(0).ToString.Trim

                        Dim kortNavn As String = ""
                        ' The Mechanic is given an empty kortNavn; only its id comes from the row.
                        Dim mec As New Mechanic(kortNavn, mecId)

                        Dim ordre As Order

                        mec.Id = reader.Item(0).ToString.Trim

                        Dim sperreOrdre As Boolean = False
                        Dim fakturerbar As Boolean = False
                        ' After trimming and upper-casing, "1" and "X" set only fakturerbar, "2"
                        ' sets only sperreOrdre, and "3" sets both. Any other value, for example
                        ' "" or "4", sets neither, and " x " counts as "X".
                        Select Case reader.Item(11).ToString.Trim.ToUpper
                            Case "1"
                                fakturerbar = True
                                sperreOrdre = False
                            Case "2"
                                fakturerbar = False
                                sperreOrdre = True
                            Case "3"
                                fakturerbar = True
                                sperreOrdre = True
                            Case "X"
                                fakturerbar = True
                                sperreOrdre = False
                            Case Else
                                sperreOrdre = False
                                fakturerbar = False

                        End Select

                        Dim arbeidskode As String = ""
                        Dim vareKode As String = ""
                        arbeidskode = reader.Item(24).ToString.Trim
                        vareKode = reader.Item(25).ToString.Trim
                        ' CInt on columns 4 and 9 throws on a blank or non-numeric value. Columns
                        ' 6, 7, 8 and 12 keep their padding because they are not trimmed, and
                        ' columns 18, 19 and 22 are never read.
                        ordre = New Order(reader.Item(1).ToString.Trim, reader.Item(2).ToString.Trim, reader.Item(3).ToString.Trim, CInt(reader.Item(4).ToString.Trim), mec, reader.Item(5).ToString.Trim,
                                     reader.Item(6).ToString, reader.Item(7).ToString, reader.Item(8).ToString, CInt(reader.Item(9).ToString.Trim), reader.Item(10).ToString.Trim, fakturerbar,
                                     reader.Item(12).ToString, reader.Item(13).ToString.Trim, reader.Item(14).ToString.Trim, reader.Item(15).ToString.Trim, reader.Item(16).ToString.Trim, reader.Item(17).ToString.Trim, _
                                     reader.Item(20).ToString.Trim, reader.Item(21).ToString.Trim, sperreOrdre, arbeidskode, vareKode)

                        ' MekanikerId keeps any padding from column 0, unlike mec.Id, which is
                        ' trimmed.
                        ordre.MekanikerId = reader.Item(0).ToString
                        ordre.FakturaKode = reader.Item(23).ToString
                        ' The trimmed AVDELING text is stored as read, so "007" stays "007" even
                        ' though the filter compares it as 7.
                        ordre.Department = dep

                        Me.Add(ordre)
                    End While
                Finally
                    ' The reader is closed even when a conversion throws partway through the rows.
                    reader.Close()
                    reader = Nothing
                End Try
            End Using
        End Sub
    End Class
End Namespace
