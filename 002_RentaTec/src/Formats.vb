Imports System.Collections.Generic
Imports System.Linq

Public Class Formats
	Protected Friend Class TimeFormats
		Public Shared Function GetTime(t As String) As DateTime
			Return ""
		End Function
	End Class

	Protected Friend Class DateFormats
		''' <summary>
		''' Prosedyre for å konvertere et datofelt fra slettet kunde til norsk standard tidsfelt.
		''' </summary>
		''' <param name="d">datofelt som string i xx/yy/zzzz format som skal konverteres</param>
		''' <returns></returns>
		Public Shared Function GetDate(d As String) As DateTime
			d = d.Replace("'", "")
			Dim tmp As DateTime
			If d.IndexOf("/") > 0 Then
				Dim b As String() = d.Split("/"c)
				tmp = New DateTime(CInt(b(2)), CInt(b(1)), CInt(b(0)))
			Else
				tmp = Nothing
			End If

			Return tmp
		End Function
		''' <summary>
		''' Konverter et datofelt til en string på formen dd/mm/yyyy
		''' </summary>
		''' <param name="d"></param>
		''' <returns></returns>
		Public Shared Function GetDateStr(d As DateTime) As String
			Dim str As String = ""
			If d = DateTime.MinValue Then
				Return ""
			Else
				If IsDate(d) Then
					Dim dag As String = CStr(d.Day)
					Dim maaned As String = CStr(d.Month)
					Dim aar As String = CStr(d.Year)
					If (dag.Length = 1) Then
						dag = "0" & dag
					End If
					If (maaned.Length = 1) Then
						maaned = "0" & maaned
					End If
					Return dag & "/" & maaned & "/" & aar
				Else
					Return ""
				End If
			End If
		End Function
	End Class

	Protected Friend Class StringFormats
		''' <summary>
		''' Filtrer ut tegn som ikke tas i mot av raltenia
		''' </summary>
		''' <param name="str"></param>
		''' <returns></returns>
		Public Shared Function RensUgyldigKarakter(str As String) As String
			Dim ny As String = ""
			For Each s As Char In str.ToCharArray()
				Dim b As String = s.ToString()
				Dim flagg As Boolean = False
				Select Case b
					Case "A", "a", "B", "b", "C", "c", "D", "d", "E", "e", "F", "f", "G", "g", "H", "h", "I", "i"
						flagg = True
					Case "J", "j", "K", "k", "L", "l", "M", "m", "N", "n", "O", "o", "P", "p", "Q", "q", "R", "r"
						flagg = True
					Case "S", "s", "T", "t", "U", "u", "V", "v", "W", "w", "X", "x", "Y", "y", "Z", "z", "Æ", "æ", "Ø", "ø", "Å", "å"
						flagg = True
					Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
						flagg = True
					Case " ", "-", ".", ",", "*", "?", "'", "+", ":", "/", "\"
						flagg = True
					Case Else
						flagg = False
				End Select
				If flagg Then
					ny += b
				End If

			Next

			Return ny
		End Function
		''' <summary>
		''' Prosedyre for å konvertere et kundenummer til 6 tegn med leading 0
		''' </summary>
		''' <param name="customerId">kundenummer</param>
		''' <param name="Positions">hvor mange posisjoner det maks kan være i kundenummeret</param>
		''' <returns></returns>
		Public Shared Function FormatCustomerId(customerId As String, Optional Positions As Integer = 6) As String
			Dim str As String = customerId
			Dim l As Integer = str.Length

			If Positions > l Then
				Dim antNuller As Integer = Positions - l

				For x As Integer = 1 To antNuller
					str = "0" & str
				Next
			End If

			Return str
		End Function

		Public Shared Function TextLineWrap(txt As String, linelength As Integer) As List(Of String)
			Dim Str As [String] = txt.Replace(Chr(13) & Chr(10), "^")
			Dim charArr As Char() = Str.ToCharArray()
			Dim outList = New List(Of String)()
			Dim line As [String] = ""
			Dim cnt = 1
			For i As Integer = 0 To charArr.Length - 1
				line += charArr(i)
				If cnt = linelength Or charArr(i) = "^" Then
					If cnt = linelength Then
						If i + 1 < charArr.Length AndAlso charArr(i + 1) = "^" Then
							i += 1
						End If
					End If
					line = line.Replace("^", "")
					line = line.Replace(Environment.NewLine, "")
					outList.Add(line.TrimEnd())
					line = ""
					cnt = 0
				End If
				cnt = cnt + 1
			Next
			If cnt > 0 Then
				outList.Add(line)
			End If
			If outList.Count > 0 Then
				Dim lastln = outList(outList.Count - 1)
				If lastln.Trim() = "" Then
					outList.RemoveAt(outList.Count - 1)
				End If
			End If
			Return outList
		End Function

	End Class
End Class
