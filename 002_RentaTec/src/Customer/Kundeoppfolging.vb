' Provides two shared helpers for customer follow-up on the IBM i database. One checks whether
' follow-up text exists; the other asks a stored procedure to register a follow-up SMS for an
' order. Both use the connection of the Server passed in and keep no state of their own.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Customer
Public Class Kundeoppfolging
    ''' <summary>
    ''' True when DSIE001 in the library named by SystemSettings.Sql_Dagv_Lib has at least one row
    ''' with EMKDFS O1 and sequence 1; only HasRows is used, the selected columns are never read.
    ''' </summary>
    Public Shared Function HarKundeoppfolgingsTekst(ByVal server As iseries.Server) As Boolean
        Dim harOppfolging As Boolean = False
        Using mySqlCommand As New iDB2Command
            mySqlCommand.Connection = server.Connection

            Dim reader As iDB2DataReader
            Dim sqlString As String = "select EMKDFS,ESEQFS,ETXTFS from " & SystemSettings.Sql_Dagv_Lib & ".DSIE001 where EMKDFS='O1' and ESEQFS=1"
            mySqlCommand.CommandText = sqlString

            reader = mySqlCommand.ExecuteReader
            If reader.HasRows Then
                harOppfolging = True
            End If

            reader.Close()
        End Using
        Return harOppfolging

    End Function

    Public Shared Sub LeggInnKundeoppfolgingSMS(ByVal ordrenr As String, ByVal server As Server)
        Using myCommand As New iDB2Command
            myCommand.CommandText = "call ixneRa.dtp290r(?,?)"
            myCommand.Connection = server.Connection

            Dim myOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            myOrdrenr.Direction = ParameterDirection.InputOutput
            myOrdrenr.Value = ordrenr
            myCommand.Parameters.Add(myOrdrenr)
            '
            'Returkode
            Dim myReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            myReturkode.Direction = ParameterDirection.InputOutput
            ' The return code is preset to 06 and not read after the call, so the procedure's
            ' outcome is not reported to the caller.
            myReturkode.Value = "06"
            myCommand.Parameters.Add(myReturkode)
            '
            myCommand.ExecuteNonQuery()
        End Using

    End Sub

End Class
End Namespace
