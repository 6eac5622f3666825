' Fetches the printable text of an order by calling the stored procedure ixneRa.dtp018R and
' joining its result rows into one CRLF-separated string. Both functions send the same two
' parameters, read the first column of each returned row as one print line, drop a fixed set of
' seven marker lines, and right-trim every line they keep. GetOrderPrint can also drop blank rows
' at the head of the print, while GetOrderPrintObnezo keeps every blank row. The Server's
' Connection is used as given; neither function opens or closes it.
Imports IBM.Data
Imports RentaTec.Iseries

Namespace Prints
Public Class OrderPrint


    ''' <summary>
    ''' Returns the print with each kept row followed by vbCrLf, or an empty string when no rows
    ''' come back. With komprimer True, blank rows are skipped until a dashed row turns up after the
    ''' first counted row, and from then on blanks are kept. Example: rows "A", "", "-------", "",
    ''' "B" give "A", "-------", "", "B".
    ''' </summary>
    Public Shared Function GetOrderPrint(orderid As String, server As Server, Optional hideSpecialLines As Boolean = False, Optional komprimer As Boolean = False) As String
        Dim retval As String = ""
        Using sqlcmd As New DB2.iSeries.iDB2Command
            With sqlcmd
                .Connection = server.Connection
                ' The two question marks are positional, bound in the order the parameters are
                ' added below, with the order number first.
                .CommandText = "call ixneRa.dtp018R(?,?)"
                Dim pordrenr As New DB2.iSeries.iDB2Parameter("ordrenr", DB2.iSeries.iDB2DbType.iDB2NChar)
                pordrenr.Direction = ParameterDirection.InputOutput
                pordrenr.Value = orderid
                Dim pvisAlleLinjer As New DB2.iSeries.iDB2Parameter("visAlleLinjer", DB2.iSeries.iDB2DbType.iDB2NChar)
                pvisAlleLinjer.Direction = ParameterDirection.InputOutput
                ' hideSpecialLines sends "N" in visAlleLinjer, and an empty string is sent
                ' otherwise.
                If hideSpecialLines Then
                    pvisAlleLinjer.Value = "N"
                Else
                    pvisAlleLinjer.Value = ""
                End If

                .Parameters.Add(pordrenr)
                .Parameters.Add(pvisAlleLinjer)

                Dim drd = .ExecuteReader
                ' Counts rows that got past the blank check, including rows the marker filter
                ' later drops. Blank rows skipped while compressing are not counted, because
                ' Continue While jumps past the increment.
                Dim lines As Integer = 0
                While drd.Read
                    Dim str As String = drd(0).ToString
                    If komprimer Then
                        If str.Trim = "" Then
                            Continue While
                        Else
                            ' The lines > 0 guard stops a dashed line in the first counted row
                            ' from ending compression, so blanks that follow a dashed header are
                            ' still removed.
                            If lines > 0 Then
                                If str.Contains("-------") Then
                                    ' komprimer is passed ByVal, so switching it off only affects
                                    ' the rest of this call.
                                    komprimer = False
                                End If
                            End If
                        End If
                    End If
                    'merke ordre..
                    If str.Replace(" ", "") <> "Tidfratidregistrering..:QTID" AndAlso
                       str.Trim <> "*Operasjon" AndAlso
                       str.Trim <> "*ArbeidDeler" AndAlso
                       str.Trim <> "*MekInfo:" AndAlso
                       str.Trim <> "*Krarb" AndAlso
                       str.Replace(" ", "") <> "Tidfratidregistrering.:QTID" AndAlso
                       str.Replace(" ", "") <> "Tidsforbrukfratidreg..:QTID" Then
                        ' QTID markers are compared with every space removed, so any spacing
                        ' between the words still matches. Asterisk markers are compared after
                        ' trimming the surrounding whitespace.
                        retval &= str.TrimEnd & vbCrLf
                    End If
                    lines += 1

                End While
                drd.Close()
                drd = Nothing
            End With
        End Using

        Return retval
    End Function

    ''' <summary>
    ''' Makes the same procedure call and applies the same marker filter as GetOrderPrint, written
    ''' as early Continue While checks. It has no compression option, so blank rows are kept.
    ''' </summary>
    Public Shared Function GetOrderPrintObnezo(orderid As String, server As Server, Optional hideSpecialLines As Boolean = False) As String
        Dim retval As String = ""
        Using sqlcmd As New DB2.iSeries.iDB2Command
            With sqlcmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp018R(?,?)"
                Dim pordrenr As New DB2.iSeries.iDB2Parameter("ordrenr", DB2.iSeries.iDB2DbType.iDB2NChar)
                pordrenr.Direction = ParameterDirection.InputOutput
                pordrenr.Value = orderid
                Dim pvisAlleLinjer As New DB2.iSeries.iDB2Parameter("visAlleLinjer", DB2.iSeries.iDB2DbType.iDB2NChar)
                pvisAlleLinjer.Direction = ParameterDirection.InputOutput
                If hideSpecialLines Then
                    pvisAlleLinjer.Value = "N"
                Else
                    pvisAlleLinjer.Value = ""
                End If

                .Parameters.Add(pordrenr)
                .Parameters.Add(pvisAlleLinjer)

                Dim drd = .ExecuteReader
                While drd.Read
                    Dim str As String = drd(0).ToString

                    'merke ordre..
                    If str.Replace(" ", "") = "Tidfratidregistrering..:QTID" Then Continue While
                    If str.Trim = "*Operasjon" Then Continue While
                    If str.Trim = "*ArbeidDeler" Then Continue While
                    If str.Trim = "*MekInfo:" Then Continue While
                    If str.Trim = "*Krarb" Then Continue While
                    If str.Replace(" ", "") = "Tidfratidregistrering.:QTID" Then Continue While
                    If str.Replace(" ", "") = "Tidsforbrukfratidreg..:QTID" Then Continue While
                    retval &= str.TrimEnd & vbCrLf
                End While
                drd.Close()
                drd = Nothing
            End With
        End Using

        Return retval
    End Function


End Class
End Namespace
