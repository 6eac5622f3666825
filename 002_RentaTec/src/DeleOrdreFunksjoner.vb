' Looks up the invoice number for an order and calls three host stored procedures: one lists the
' credit-note orders for an invoice, one creates a credit note, and one orders an invoice copy.
' Every function is shared and borrows the open connection from the caller's Server object, which
' it never closes, while owning and disposing only its own command. The procedure calls pass every
' value as an input/output parameter. The two that return a code read it back from that parameter
' after execution and trim it.
Imports IBM.Data.DB2.iSeries

Public Class DeleOrdreFunksjoner
    Public Shared Function FinnFakturanr(ordrenr As String, server As Iseries.Server) As String

        Dim fakturanr As String = ""

        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection

            With cmd
                ' The table name is built from two settings, with the second part and the table
                ' name in double quotes; only the order number goes in as a parameter.
                .CommandText = "select PFNRFV from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & _
                    ".DHHD"" where PONRFV=?"
                .Parameters.AddWithValue("ordrenr", ordrenr)
            End With

            Dim rdr As iDB2DataReader = cmd.ExecuteReader

            Try
                ' Only the first matching row is used, so an unknown order returns the empty
                ' string the variable started with.
                If rdr.Read Then
                    fakturanr = rdr.Item("PFNRFV").ToString.Trim
                End If
            Finally
                ' Finally closes the reader even if reading fails, before Using disposes the
                ' command.
                rdr.Close()
            End Try
            rdr = Nothing
        End Using

        Return fakturanr
    End Function

    Public Shared Function HentKreditnotaOrdrer(kreditert_fakturanr As String, server As Iseries.Server) As List(Of String)
        Dim kredOrder As New List(Of String)
        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp259R(?,?)"

            Dim fakturanr As New iDB2Parameter("fakturanr", CType(7, iDB2DbType))
            fakturanr.Direction = ParameterDirection.InputOutput
            fakturanr.Value = kreditert_fakturanr

            Dim kode As New iDB2Parameter("kode", CType(7, iDB2DbType))
            kode.Direction = ParameterDirection.InputOutput
            ' The procedure gets its two values in the order they are added below, with kode fixed
            ' at "01".
            kode.Value = "01"

            cmd.Parameters.Add(fakturanr)
            cmd.Parameters.Add(kode)

            Dim rdr As iDB2DataReader = cmd.ExecuteReader()

            While rdr.Read
                ' Takes the second column (index 1) of each row; the list is empty when the
                ' procedure returns no rows.
                kredOrder.Add(rdr.Item(1).ToString.Trim) 'Henter ut kreditnota_ordrenr fra ds
            End While
            rdr.Close()
            rdr = Nothing
        End Using

        Return kredOrder
    End Function

    Public Shared Function LagKreditnota(fakturanr As String, server As Iseries.Server, Optional skrivUt As Boolean = True) As String
        ' Printing sends "E" and skrivUt = False sends "C"; for example, LagKreditnota(nr, srv,
        ' False) passes "C".
        Dim kreditnotakode As String = "E"
        If Not skrivUt Then
            kreditnotakode = "C"
        End If
        Dim returkode As String = ""
        Using cmd As New iDB2Command()
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dlp246R(?,?,?)"

                Dim fakturanrParam As New iDB2Parameter("fakturanr", CType(7, iDB2DbType))
                fakturanrParam.Direction = ParameterDirection.InputOutput
                fakturanrParam.Value = fakturanr

                Dim knParam As New iDB2Parameter("kreditnotakode", CType(7, iDB2DbType))
                knParam.Direction = ParameterDirection.InputOutput
                knParam.Value = kreditnotakode

                Dim returkodeParam As New iDB2Parameter("returkode", CType(7, iDB2DbType))
                returkodeParam.Direction = ParameterDirection.InputOutput
                ' Sent as "06" on the way in; the value returned is whatever the parameter holds
                ' after the call.
                returkodeParam.Value = "06"

                .Parameters.Add(fakturanrParam)
                .Parameters.Add(knParam)
                .Parameters.Add(returkodeParam)

                .ExecuteNonQuery()
                ' Read after ExecuteNonQuery, since output values are only filled in once the call
                ' has run.
                returkode = returkodeParam.Value.ToString.Trim
            End With
        End Using
        Return returkode
    End Function

    Public Shared Function BestillFakturakopi(fakturanr As String, server As Iseries.Server) As String
        Dim returkode As String = ""
        Using cmd As New iDB2Command()

            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp247R(?,?)"

            Dim fakturanrParam As New iDB2Parameter("fakturanr", CType(7, iDB2DbType))
            fakturanrParam.Direction = ParameterDirection.InputOutput
            fakturanrParam.Value = fakturanr

            Dim returkodeParam As New iDB2Parameter("returkode", CType(7, iDB2DbType))
            returkodeParam.Direction = ParameterDirection.InputOutput
            returkodeParam.Value = "06"

            cmd.Parameters.Add(fakturanrParam)
            cmd.Parameters.Add(returkodeParam)

            cmd.ExecuteNonQuery()
            ' As in LagKreditnota, the code comes back through the input/output parameter,
            ' trimmed.
            returkode = returkodeParam.Value.ToString.Trim
        End Using
        Return returkode
    End Function

End Class
