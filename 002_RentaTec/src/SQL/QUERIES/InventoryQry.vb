' Looks up a single part number in the VARE table of the configured read library. It can return
' just the part's sale price, its stock quantity from LAGER, or a PartQuickQuery holding its
' descriptive fields. Each function opens its own command on the caller's open Server connection
' and binds the part number as a parameter, turning Nothing into an empty string. Each function
' closes its reader in a Finally block. When several rows match, each loop pass overwrites the
' result, so the last row read wins.
Imports RentaTec.Iseries

Namespace SQL.QUERIES
  Public Class InventoryQry
    ''' <summary>
    ''' Holds the trimmed column values for one part. Fields stay Nothing when no row matches, and
    ''' PartQuickSearch never sets Beholdning.
    ''' </summary>
    Class PartQuickQuery
      Public Partnr As String
      Public Parttext As String
      Public Merke As String
      Public Beholdning As String
      Public Salgspris As String
      Public SalgskanalInternVerksted As String
      Public SalgskanalEksternVerksted As String
    End Class
    Public Shared Function PartQuickPriceSearch(partnr As String, server As Iseries.Server) As String
      Dim price As String = ""
      Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
        cmd.Connection = server.Connection
        cmd.CommandText = "select VSPRFF from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".VARE"" where VVNRFF = @partnr"
        cmd.Parameters.AddWithValue("@partnr", If(partnr, ""))
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        reader = cmd.ExecuteReader
        Try
          ' No matching row leaves price as the empty string it started with.
          Do While reader.Read()
            price = reader("VSPRFF").ToString.Trim
          Loop
        Finally
          reader.Close()
        End Try
        reader = Nothing
      End Using
      Return price
    End Function
    Public Shared Function PartQuickBeholdningSearch(partnr As String, server As Iseries.Server) As String
      ' Stays "0" when no LAGER row matches.
      Dim qty As String = "0"
      Dim avdeling As Integer = 0
      ' A numeric User_Lagernr limits the lookup to rows whose llnrfv equals it. A non-numeric or
      ' zero value leaves avdeling at 0 and reads every LAGER row for the part, so the last row
      ' read decides the quantity.
      If IsNumeric(SystemSettings.User_Lagernr) Then avdeling = SystemSettings.User_Lagernr
      Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
        cmd.Connection = server.Connection
        If avdeling = 0 Then
          cmd.CommandText = "select lbehfv from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".LAGER"" where lvnrfv = @partnr"
        Else
          ' avdeling is an Integer, so it is appended as a literal number rather than bound like
          ' @partnr.
          cmd.CommandText = "select lbehfv from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".LAGER"" where lvnrfv = @partnr and llnrfv=" & avdeling
        End If
        cmd.Parameters.AddWithValue("@partnr", If(partnr, ""))
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        reader = cmd.ExecuteReader
        Try
          Do While reader.Read()
            qty = reader("lbehfv").ToString.Trim
          Loop
        Finally
          reader.Close()
        End Try
        reader = Nothing
      End Using
      Return qty
    End Function

    Public Shared Function PartQuickSearch(searchPartNr As String, server As Iseries.Server) As PartQuickQuery
      Dim pq As New PartQuickQuery
      Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
        cmd.Connection = server.Connection
        cmd.CommandText = "select VVNRFF, VTXTFF, VMRKFF,VSPRFF,VVKAFF,VVKIFF from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".VARE"" where VVNRFF = @partnr"
        cmd.Parameters.AddWithValue("@partnr", If(searchPartNr, ""))
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        reader = cmd.ExecuteReader
        Try
          Do While reader.Read()
            pq.Partnr = reader("VVNRFF").ToString.Trim
            pq.Parttext = reader("VTXTFF").ToString.Trim
            pq.Merke = reader("VMRKFF").ToString.Trim
            pq.Salgspris = reader("VSPRFF").ToString.Trim
            pq.SalgskanalEksternVerksted = reader("VVKAFF").ToString.Trim
            pq.SalgskanalInternVerksted = reader("VVKIFF").ToString.Trim
          Loop
        Finally
          reader.Close()
        End Try
        reader = Nothing
      End Using
      Return pq
    End Function

  End Class
End Namespace
