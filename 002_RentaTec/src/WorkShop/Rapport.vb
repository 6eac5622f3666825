' Calls the stored procedure ixneRa.dtp401r on an IBM i server through the DB2 iSeries provider,
' using the same nine InputOutput character parameters in the same order for two calls.
' HentInnmelding sends blank fields with return code "01", then reads back the values the
' procedure writes into the parameters. HentRapport sends the caller's choices, converted to
' one-letter codes, with return code "06", and reads result rows instead. InnmeldteValg carries
' the first call's output as plain trimmed strings.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Public Class Rapport

    Public Class UoppgjorteVerkstedordrer

        ''' <summary>
        ''' The eight fields go out blank and only their returned values are used. Sortering stays
        ''' Nothing when no flag comes back as "X". When several flags are "X", the later checks
        ''' overwrite the earlier ones in the order selger, fakturatype, avdeling, bilmerke, so
        ''' avdeling and bilmerke both set gives "bilmerke".
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As InnmeldteValg
            Dim returnValg As New InnmeldteValg
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' The "?" markers bind by position, not by parameter name, so the order of the Add
                ' calls below must match the procedure's parameter order.
                cmd.CommandText = "call ixneRa.dtp401r(?,?,?,?,?,?,?,?,?)"

                Dim fradato As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim tildato As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim a_deler As New iDB2Parameter("a_deler", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim kostpriskode As New iDB2Parameter("kostpriskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim sortering_selger As New iDB2Parameter("sortering_selger", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim sortering_fakturatype As New iDB2Parameter("sortering_fakturatype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim sortering_avdeling As New iDB2Parameter("sortering_avdeling", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim sortering_bilmerke As New iDB2Parameter("sortering_bilmerke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                ' This code ("01" here, "06" in HentRapport) and the field values are the only
                ' differences between the two calls to the same procedure.
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"}

                With cmd.Parameters
                    .Add(fradato)
                    .Add(tildato)
                    .Add(a_deler)
                    .Add(kostpriskode)
                    .Add(sortering_selger)
                    .Add(sortering_fakturatype)
                    .Add(sortering_avdeling)
                    .Add(sortering_bilmerke)
                    .Add(returkode)
                End With
                ' No result set is read here; the answer comes back through the parameters.
                cmd.ExecuteNonQuery()

                With returnValg
                    ' Trim removes the blanks that pad fixed-length CHAR values, so an unset field
                    ' comes back as an empty string.
                    .Fradato = fradato.Value.ToString.Trim
                    .Tildato = tildato.Value.ToString.Trim
                    .A_deler = a_deler.Value.ToString.Trim
                    .Kostpris = kostpriskode.Value.ToString.Trim
                    If sortering_selger.Value.ToString.Trim = "X" Then .Sortering = "selger"
                    If sortering_fakturatype.Value.ToString.Trim = "X" Then .Sortering = "fakturatype"
                    If sortering_avdeling.Value.ToString.Trim = "X" Then .Sortering = "avdeling"
                    If sortering_bilmerke.Value.ToString.Trim = "X" Then .Sortering = "bilmerke"
                End With
            End Using

            Return returnValg
        End Function


        ''' <summary>
        ''' The booleans become one-letter codes and sortering picks at most one "X" flag. The match
        ''' is case-sensitive against "s", "f", "a" and "b", so "S", "selger" or Nothing leaves all
        ''' four flags blank. The words HentInnmelding puts in Sortering must therefore be mapped to
        ''' these letters before being passed back.
        ''' </summary>
        Public Shared Function HentRapport(ByVal server As Iseries.Server, ByVal fradato As String, ByVal tildato As String, ByVal a_deler As Boolean, ByVal kostpris As Boolean, ByVal sortering As String) As List(Of String)
            Dim returnList As New List(Of String)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp401r(?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim dk_fradato As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fradato}
                Dim dk_tildato As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tildato}
                Dim dk_a_deler As New iDB2Parameter("a_deler", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                ' True sends "J", False sends "N".
                If a_deler = True Then dk_a_deler.Value = "J" Else dk_a_deler.Value = "N"
                Dim dk_kostpriskode As New iDB2Parameter("kostpriskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                ' True sends "K", False sends "S".
                If kostpris = True Then dk_kostpriskode.Value = "K" Else dk_kostpriskode.Value = "S"
                Dim dk_sortering_selger As New iDB2Parameter("sortering_selger", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                ' At most one of the four sort parameters gets "X", because sortering can equal
                ' only one of the letters.
                If sortering = "s" Then dk_sortering_selger.Value = "X" Else dk_sortering_selger.Value = ""
                Dim dk_sortering_fakturatype As New iDB2Parameter("sortering_fakturatype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                If sortering = "f" Then dk_sortering_fakturatype.Value = "X" Else dk_sortering_fakturatype.Value = ""
                Dim dk_sortering_avdeling As New iDB2Parameter("sortering_avdeling", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                If sortering = "a" Then dk_sortering_avdeling.Value = "X" Else dk_sortering_avdeling.Value = ""
                Dim dk_sortering_bilmerke As New iDB2Parameter("sortering_bilmerke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput}
                If sortering = "b" Then dk_sortering_bilmerke.Value = "X" Else dk_sortering_bilmerke.Value = ""
                Dim dk_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "06"}

                With cmd.Parameters
                    .Add(dk_fradato)
                    .Add(dk_tildato)
                    .Add(dk_a_deler)
                    .Add(dk_kostpriskode)
                    .Add(dk_sortering_selger)
                    .Add(dk_sortering_fakturatype)
                    .Add(dk_sortering_avdeling)
                    .Add(dk_sortering_bilmerke)
                    .Add(dk_returkode)
                End With
                Dim currentDataRow As iDB2DataReader
                ' Each row contributes only its first column, converted to text. A query with no
                ' rows gives an empty list.
                currentDataRow = cmd.ExecuteReader
                Do While currentDataRow.Read
                    returnList.Add(currentDataRow(0).ToString)
                Loop
                currentDataRow.Close()
                currentDataRow = Nothing
            End Using

            Return returnList
        End Function


        ''' <summary>
        ''' Holds the values exactly as HentInnmelding read them. A_deler and Kostpris keep the
        ''' procedure's raw codes rather than the booleans HentRapport takes.
        ''' </summary>
        Public Class InnmeldteValg
            Public Property Fradato As String
            Public Property Tildato As String
            Public Property A_deler As String
            Public Property Kostpris As String
            Public Property Sortering As String
        End Class
    End Class

End Class
End Namespace
