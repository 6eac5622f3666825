' Sends ansId, a date, a start time and a minute count to the IBM i procedure dtp289cl. It returns
' the dagbokNr the procedure sends back with return code "71", and an empty string for any other
' return code.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop.Calendar
    Public Class SjekkDobbelbooking

        ''' <summary>
        ''' All arguments are passed through unchanged as text, so they must already be in the
        ''' format the procedure expects. An empty result comes both from a code other than "71" and
        ''' from "71" with a blank dagbokNr. Exceptions from the call are not caught here.
        ''' </summary>
        Public Shared Function Sjekk(ByVal ansId As String, ByVal dato As String, ByVal startKl As String, ByVal antMin As String, ByVal server As Server) As String
            Dim res As String = ""
            Using c As New iDB2Command()
                ' Seven positional markers, bound in the Add order below.
                c.CommandText = "call ixneRa.dtp289cl(?,?,?,?,?,?,?)"
                c.Connection = server.Connection
                Dim ansIdPar As New iDB2Parameter("ansId", iDB2DbType.iDB2Char)
                ansIdPar.Direction = ParameterDirection.InputOutput
                ansIdPar.Value = ansId
                Dim dagbokNr As New iDB2Parameter("dagbokNr", iDB2DbType.iDB2Char)
                dagbokNr.Direction = ParameterDirection.InputOutput
                ' Sent empty; only the value the procedure returns in it is used.
                dagbokNr.Value = ""
                Dim datoPar As New iDB2Parameter("dato", iDB2DbType.iDB2Char)
                datoPar.Direction = ParameterDirection.InputOutput
                datoPar.Value = dato
                Dim startKlokkePar As New iDB2Parameter("startkl", iDB2DbType.iDB2Char)
                startKlokkePar.Direction = ParameterDirection.InputOutput
                startKlokkePar.Value = startKl
                Dim antMinutterPar As New iDB2Parameter("antMin", iDB2DbType.iDB2Char)
                antMinutterPar.Direction = ParameterDirection.InputOutput
                antMinutterPar.Value = antMin
                Dim behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "00"
                Dim returkodePar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkodePar.Direction = ParameterDirection.InputOutput
                returkodePar.Value = "00"

                With c.Parameters
                    .Add(ansIdPar)
                    .Add(dagbokNr)
                    .Add(datoPar)
                    .Add(startKlokkePar)
                    .Add(antMinutterPar)
                    .Add(behkode)
                    .Add(returkodePar)
                End With
                c.ExecuteNonQuery()
                ' Both returned values are trimmed before use, because fixed-length character
                ' parameters come back padded with spaces.
                If returkodePar.Value.ToString.Trim = "71" Then
                    res = dagbokNr.Value.ToString.Trim
                Else
                    res = ""
                End If
            End Using
            Return res
        End Function
    End Class
End Namespace
