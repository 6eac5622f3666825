' Reads one agreement value from the BKOD table over a supplied server connection, and reports
' three fixed access flags; the methods are shared and independent of each other.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Public Class LordeVanTilganger
	Public Shared Function EHFAvtalenr(server As Server) As String
		Dim Avtalenr As String = ""
		Using cmd As New iDB2Command
			Dim BkodTable As String = SystemSettings.LibPath & ".BKOD"""
			cmd.CommandText = "select * from " & BkodTable & " where xtypfb='DA' and xkeyfb='EHF'"
			cmd.Connection = server.Connection
			Dim rd As iDB2DataReader = cmd.ExecuteReader
			' Only the first matching row is used, trimmed; with no match an empty string is
			' returned.
			If rd.Read Then
				Avtalenr = rd("xtxtfb").ToString.Trim
			Else
				Avtalenr = ""
			End If
			rd.Close()
			rd = Nothing
		End Using
		Return Avtalenr
	End Function
	''' <summary>
	''' Each of these flag functions returns 1 on every call.
	''' </summary>
	Public Shared Function OriLinkTilgang() As Integer
		Dim res As Integer = 0
		res = 1
		Return res
	End Function

	Public Shared Function OilwatchTilgang() As Integer
		Dim res As Integer = 0
		res = 1
		Return res
	End Function
	Public Shared Function BadgerTilgang() As Integer
		Dim res As Integer = 0
		res = 1
		Return res
	End Function
End Class
