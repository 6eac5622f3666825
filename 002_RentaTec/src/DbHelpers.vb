Imports iDB2 = IBM.Data.DB2.iSeries

Module DbHelpers
	''' <summary>
	''' Builds one parameter in a single call; the defaults give a CHAR in/out parameter, so usually
	''' only a name and value are needed.
	''' </summary>
	Public Function CreateParameter(name As String, value As String, Optional direction As ParameterDirection = ParameterDirection.InputOutput, Optional dbtype As iDB2.iDB2DbType = iDB2.iDB2DbType.iDB2Char) As iDB2.iDB2Parameter
		Dim _in As New iDB2.iDB2Parameter(name, dbtype)
		_in.Direction = direction
		_in.Value = value

		Return _in
	End Function

End Module
