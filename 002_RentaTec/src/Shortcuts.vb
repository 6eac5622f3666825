' Adds a named string parameter to a command, using the same provider type and InputOutput
' direction as ShopOffer's parameters.
Imports IBM.Data.DB2.iSeries

Module Shortcuts


    Public Sub AddParam(ByRef cmd As iDB2Command, parametername As String, parametervalue As String)
        Dim result As New iDB2Parameter(parametername, CType(7, iDB2DbType))
        result.Direction = ParameterDirection.InputOutput
        result.Value = parametervalue
        cmd.Parameters.Add(result)
    End Sub

End Module
