' Registers and runs number transitions through stored procedures on an IBM i database, using the
' connection of the server object that is passed in. LeggTilOvergang sends a from/to number pair
' to dbp207R and gets back a work file name and a return code. HentFraArbeidsFil reads the rows of
' a named work table in the library from SystemSettings.rl and splits each into a pair.
' SlettFraArbeidsFil deletes one pair from such a table, and KjorOvergang hands the work file name
' to dbp208R.
Imports IBM.Data.DB2.iSeries

Namespace BilAdmin
Public Class Nummerovergang


    ''' <summary>
    ''' One row of the work table split into its two halves; both fields start as empty strings.
    ''' </summary>
    Public Class ArbeidsFileItem
        Public fraNr As String
        Public tilNr As String
        Public Sub New()

            fraNr = ""
            tilNr = ""
        End Sub
    End Class


    Public Shared Function KjorOvergang(ByVal arbeidsfil As String, ByVal server As Iseries.Server) As Boolean
        ' Any return code other than 51, 99 or 00 leaves the result False and shows no message.
        KjorOvergang = False
        Using cmm As New iDB2Command
            cmm.Connection = server.Connection

            cmm.CommandText = "call ixneRa.dbp208R(?,?)"
            Dim param1 As New iDB2Parameter("arbeidsfilenavn", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = arbeidsfil
            Dim param2 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            ' The return code is InputOutput, so it is sent with a starting value and read back
            ' after the call.
            param2.Value = "06"

            cmm.Parameters.Add(param1)
            cmm.Parameters.Add(param2)
            cmm.ExecuteNonQuery()
            Select Case param2.Value.ToString.Trim
                Case "51"
                    MsgBox("Intern feil. Arbeidsfil finnes ikke.", MsgBoxStyle.Exclamation, "Feil")
                    Return False
                Case "99"
                    MsgBox("Intern feil.", MsgBoxStyle.Exclamation, "Feil")
                    Return False
                Case "00"
                    Return True
            End Select

        End Using

    End Function


    ''' <summary>
    ''' arbeidsfil and returkode are ByRef outputs, overwritten with the trimmed values the
    ''' procedure returns; the caller must check the code itself.
    ''' </summary>
    Public Shared Sub LeggTilOvergang(ByRef arbeidsfil As String, ByVal franr As String, ByVal tilnr As String, ByRef returkode As String, ByVal server As Iseries.Server)
        Using cmm As New iDB2Command
            cmm.Connection = server.Connection

            cmm.CommandText = "call ixneRa.dbp207R(?,?,?,?)"
            Dim param1 As New iDB2Parameter("regnr_fra", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = franr
            Dim param2 As New iDB2Parameter("regnr_til", iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = tilnr
            Dim param3 As New iDB2Parameter("arbeidsfilenavn", iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            ' The work file name is sent empty and is filled in by the procedure.
            param3.Value = ""
            Dim param4 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = "22"

            With cmm.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
            End With
            cmm.ExecuteNonQuery()
            arbeidsfil = param3.Value.ToString.Trim
            returkode = param4.Value.ToString.Trim
        End Using
    End Sub

    Public Shared Function SlettFraArbeidsFil(ByVal arbeidsfil As String, ai As ArbeidsFileItem, ByVal server As Iseries.Server) As Boolean
        ' The table name is wrapped in double quotes so it is used exactly as given, and it is
        ' joined into the SQL text because a table name cannot be passed as a parameter.
        Dim longname As String = (SystemSettings.rl) + ".""" + arbeidsfil + """"

        SlettFraArbeidsFil = False
        Using cmm As New iDB2Command
            cmm.Connection = server.Connection
            cmm.CommandText = "delete from " & longname & " where f00001=?"
            Dim param1 As New iDB2Parameter("f00001", iDB2DbType.iDB2Char)
            ' The key is both halves joined, e.g. "AB12345" and "CD67890" give "AB12345CD67890",
            ' the same layout that HentFraArbeidsFil splits.
            param1.Value = ai.fraNr & ai.tilNr
            cmm.Parameters.Add(param1)

            Try

                cmm.ExecuteNonQuery()
                SlettFraArbeidsFil = True
            Catch ex As Exception
                MsgBox(ex.ToString)
                SlettFraArbeidsFil = False
            End Try
        End Using
    End Function


    Public Shared Function HentFraArbeidsFil(ByVal arbeidsfil As String, ByVal server As Iseries.Server) As List(Of ArbeidsFileItem)
        Dim longname As String = (SystemSettings.rl) + ".""" + arbeidsfil + """"

        HentFraArbeidsFil = New List(Of ArbeidsFileItem)

        Using cmm As New iDB2Command
            cmm.Connection = server.Connection
            ' Only the first column of each row is read.
            cmm.CommandText = "select * from " & longname & ""
            Dim fraNr As String
            Dim r = cmm.ExecuteReader
            While r.Read
                fraNr = r.Item(0).ToString.Trim
                ' A trimmed value shorter than 14 characters makes Substring throw, so that row is
                ' skipped silently; with 10 characters, Substring(7, 7) fails.
                Try
                    Dim i As New ArbeidsFileItem
                    i.fraNr = fraNr.Substring(0, 7)
                    i.tilNr = fraNr.Substring(7, 7)
                    HentFraArbeidsFil.Add(i)
                Catch ex As Exception

                End Try
            End While
            r.Close()
        End Using
    End Function

End Class
End Namespace
