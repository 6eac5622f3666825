Imports System.Linq
Imports IBM.Data.DB2.iSeries

Namespace ralteNia
Public Class RalteniaLogin

	''' <summary>
	''' Prosedyre for innlogging mot Raltenia
	''' </summary>
	''' <param name="username">brukernavn</param>
	''' <param name="password">passord</param>
	''' <returns>true/false</returns>
	Public Shared Function Login(username As String, password As String) As Boolean
		' Stays False unless the query returns at least one row, so a wrong user name or a wrong
		' password yields False.
		Dim valid As Boolean = False
		Try
			Using con = New iDB2Connection("DataSource=172.19.200.5;UserID=<user>;Password=<password>;DataCompression=True;")
				con.Open()

				Using cmd = New iDB2Command()
					cmd.Connection = con
					' The user name and password are bound as VarChar parameters rather than
					' joined into the SQL text, and a row must match both columns.
					cmd.CommandText = "SELECT * FROM DEVDATA.FORHID WHERE FORHID = @forhid AND FORHPWD = @forhpwd"
					cmd.Parameters.Add("@forhid", iDB2DbType.iDB2VarChar).Value = username
					cmd.Parameters.Add("@forhpwd", iDB2DbType.iDB2VarChar).Value = password
					Dim reader As iDB2DataReader = cmd.ExecuteReader()
					While reader.Read()
						valid = True
					End While
					reader.Close()
					reader = Nothing
				End Using

				con.Close()

			End Using
		Catch ex As Exception
			System.Diagnostics.Trace.TraceError("Raltenia login failed: " & ex.ToString())
			' The error is logged and then rethrown, so a failure reaches the caller as an
			' exception rather than as False.
			Throw
		End Try

		Return valid
	End Function
End Class
End Namespace
