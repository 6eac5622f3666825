' Represents one remark tied to a registration number and a customer number, and does all its
' database work by calling stored programs on a caller-supplied iSeries connection. Edit, Delete
' and AddRemark all call the same program with the same six parameters in a fixed order. They
' differ only in the code placed in returkode and in where each value comes from: Delete takes
' everything from the instance, Edit mixes arguments with instance values, and AddRemark uses only
' its arguments and builds a new Remark from what the program writes back. RemarksExists asks a
' second program whether remarks exist and maps its return code onto RemarkExistsStatus, while
' GetRemarks reads every matching row into a list.
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace Remarks
	Public Class Remark
		''' <summary>
		''' These fields have no initializer, so the properties return Nothing until set, for
		''' example on a Remark created with New before GetRemarks or AddRemark fills it.
		''' </summary>
		Private _regnr As String
		Private _custid As String
		Private _sequence As String
		Private _displaycode As String
		Private _text As String

		''' <summary>
		''' Result of RemarksExists. Error_blank also covers any return code the mapping does not
		''' list, not only a blank one.
		''' </summary>
		Public Enum RemarkExistsStatus
			NoRemarks
			RemarksOnRegnrAndCustId
			RemarksOnRegnr
			RemarksOnCustId
			Error_99
			Error_blank
		End Enum

		Public Property Regnr() As String
			Get
				Return _regnr
			End Get
			Set(ByVal value As String)
				_regnr = value
			End Set
		End Property

		Public Property CustomerID() As String
			Get
				Return _custid
			End Get
			Set(ByVal value As String)
				_custid = value
			End Set
		End Property

		Public Property Sequence() As String
			Get
				Return _sequence
			End Get
			Set(ByVal value As String)
				_sequence = value
			End Set
		End Property

		Public Property Displaycode() As String
			Get
				Return _displaycode
			End Get
			Set(ByVal value As String)
				_displaycode = value
			End Set
		End Property

		Public Property Text() As String
			Get
				Return _text
			End Get
			Set(ByVal value As String)
				_text = value
			End Set
		End Property

		''' <summary>
		''' Builds the call from a mix of sources. An empty regnr or custid argument falls back to
		''' the instance's Regnr or CustomerID, and because VB's = treats Nothing as equal to "", a
		''' Nothing argument falls back too. Text and display code always come from the arguments,
		''' while the sequence always comes from Me.Sequence, so the instance must already carry the
		''' sequence of the remark being edited, as one read by GetRemarks does.
		''' </summary>
		Public Sub Edit(custid As String, regnr As String, newText As String, displaycode As String, server As RentaTec.Iseries.Server)
			Using cmd As New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp253cl(?,?,?,?,?,?)"
				cmd.Connection = server.Connection
				Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
				p_regnr.Direction = ParameterDirection.InputOutput
				If regnr = "" Then
					p_regnr.Value = Me.Regnr
				Else
					p_regnr.Value = regnr
				End If

				Dim p_custid As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2Char)
				p_custid.Direction = ParameterDirection.InputOutput
				If custid = "" Then
					p_custid.Value = Me.CustomerID
				Else
					p_custid.Value = custid
				End If

				Dim p_tekst As New iDB2.iDB2Parameter("tekst", iDB2.iDB2DbType.iDB2Char)
				p_tekst.Direction = ParameterDirection.InputOutput
				p_tekst.Value = newText

				Dim p_kunpaordre As New iDB2.iDB2Parameter("kunpaordre", iDB2.iDB2DbType.iDB2Char)
				p_kunpaordre.Direction = ParameterDirection.InputOutput
				p_kunpaordre.Value = displaycode

				Dim p_sekvens As New iDB2.iDB2Parameter("sekvens", iDB2.iDB2DbType.iDB2Char)
				p_sekvens.Direction = ParameterDirection.InputOutput
				p_sekvens.Value = Me.Sequence

				Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
				p_returkode.Direction = ParameterDirection.InputOutput
				' The returkode value sent in is what distinguishes this call from Delete ("23")
				' and AddRemark ("22") on the same program. Whatever the program writes back is
				' not read, and the instance's own Text and Displaycode are not updated after the
				' call.
				p_returkode.Value = "21"

				' The parameters are positional markers, so the Add order must match the order the
				' program expects: regnr, kundenr, tekst, kunpaordre, sekvens, returkode.
				cmd.Parameters.Add(p_regnr)
				cmd.Parameters.Add(p_custid)
				cmd.Parameters.Add(p_tekst)
				cmd.Parameters.Add(p_kunpaordre)
				cmd.Parameters.Add(p_sekvens)
				cmd.Parameters.Add(p_returkode)

				cmd.ExecuteNonQuery()

			End Using
		End Sub

		''' <summary>
		''' Sends every field from the instance, including Text and Displaycode, so the remark
		''' should be one that is already filled, for example from GetRemarks. The instance is left
		''' unchanged afterwards.
		''' </summary>
		Public Sub Delete(server As RentaTec.Iseries.Server)
			Using cmd As New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp253cl(?,?,?,?,?,?)"
				cmd.Connection = server.Connection
				Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
				p_regnr.Direction = ParameterDirection.InputOutput
				p_regnr.Value = Me.Regnr

				Dim p_custid As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2Char)
				p_custid.Direction = ParameterDirection.InputOutput
				p_custid.Value = Me.CustomerID

				Dim p_tekst As New iDB2.iDB2Parameter("tekst", iDB2.iDB2DbType.iDB2Char)
				p_tekst.Direction = ParameterDirection.InputOutput
				p_tekst.Value = Me.Text

				Dim p_kunpaordre As New iDB2.iDB2Parameter("kunpaordre", iDB2.iDB2DbType.iDB2Char)
				p_kunpaordre.Direction = ParameterDirection.InputOutput
				p_kunpaordre.Value = Me.Displaycode

				Dim p_sekvens As New iDB2.iDB2Parameter("sekvens", iDB2.iDB2DbType.iDB2Char)
				p_sekvens.Direction = ParameterDirection.InputOutput
				p_sekvens.Value = Me.Sequence

				Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
				p_returkode.Direction = ParameterDirection.InputOutput
				p_returkode.Value = "23"

				cmd.Parameters.Add(p_regnr)
				cmd.Parameters.Add(p_custid)
				cmd.Parameters.Add(p_tekst)
				cmd.Parameters.Add(p_kunpaordre)
				cmd.Parameters.Add(p_sekvens)
				cmd.Parameters.Add(p_returkode)

				cmd.ExecuteNonQuery()

			End Using

		End Sub

		''' <summary>
		''' Sends an empty sequence and, after the call, reads all five values back from the
		''' InputOutput parameters, trimmed of surrounding spaces. The returned Remark therefore
		''' carries whatever the program wrote, including any value placed in sekvens. The returkode
		''' value written back is not inspected here.
		''' </summary>
		Public Shared Function AddRemark(custid As String, regnr As String, remarktext As String, displaycode As String, server As RentaTec.Iseries.Server) As RentaTec.Remarks.Remark
			Dim newRemark As New RentaTec.Remarks.Remark()
			Using cmd As New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp253cl(?,?,?,?,?,?)"
				cmd.Connection = server.Connection

				Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
				p_regnr.Direction = ParameterDirection.InputOutput
				p_regnr.Value = regnr

				Dim p_custid As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2Char)
				p_custid.Direction = ParameterDirection.InputOutput
				p_custid.Value = custid

				Dim p_tekst As New iDB2.iDB2Parameter("tekst", iDB2.iDB2DbType.iDB2Char)
				p_tekst.Direction = ParameterDirection.InputOutput
				p_tekst.Value = remarktext

				Dim p_kunpaordre As New iDB2.iDB2Parameter("kunpaordre", iDB2.iDB2DbType.iDB2Char)
				p_kunpaordre.Direction = ParameterDirection.InputOutput
				p_kunpaordre.Value = displaycode

				Dim p_sekvens As New iDB2.iDB2Parameter("sekvens", iDB2.iDB2DbType.iDB2Char)
				p_sekvens.Direction = ParameterDirection.InputOutput
				p_sekvens.Value = ""

				Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
				p_returkode.Direction = ParameterDirection.InputOutput
				p_returkode.Value = "22"

				cmd.Parameters.Add(p_regnr)
				cmd.Parameters.Add(p_custid)
				cmd.Parameters.Add(p_tekst)
				cmd.Parameters.Add(p_kunpaordre)
				cmd.Parameters.Add(p_sekvens)
				cmd.Parameters.Add(p_returkode)

				cmd.ExecuteNonQuery()

				' These values come from the parameters, not from the method's arguments, so any
				' change the program made to them during the call is what the caller receives.
				newRemark.CustomerID = p_custid.Value.ToString.Trim
				newRemark.Regnr = p_regnr.Value.ToString.Trim
				newRemark.Sequence = p_sekvens.Value.ToString.Trim
				newRemark.Text = p_tekst.Value.ToString.Trim
				newRemark.Displaycode = p_kunpaordre.Value.ToString.Trim

			End Using

			Return newRemark

		End Function

		''' <summary>
		''' Sends "01" as the starting returkode, then classifies the trimmed code the program
		''' writes back. For example, "82" and "85" both give RemarksOnRegnr, "51" gives NoRemarks,
		''' and any unlisted value, including an empty one, gives Error_blank.
		''' </summary>
		Public Shared Function RemarksExists(custid As String, regnr As String, server As RentaTec.Iseries.Server) As RemarkExistsStatus
			Dim exists As RemarkExistsStatus = RemarkExistsStatus.NoRemarks

			Using cmd As New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp252r(?,?,?)"
				cmd.Connection = server.Connection

				Dim pregnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
				pregnr.Direction = ParameterDirection.InputOutput
				pregnr.Value = regnr

				Dim pkundenr As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2Char)
				pkundenr.Direction = ParameterDirection.InputOutput
				pkundenr.Value = custid

				Dim preturkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
				preturkode.Direction = ParameterDirection.InputOutput
				preturkode.Value = "01"

				cmd.Parameters.Add(pregnr)
				cmd.Parameters.Add(pkundenr)
				cmd.Parameters.Add(preturkode)

				cmd.ExecuteNonQuery()

				Dim resultCode As String = preturkode.Value.ToString.Trim
				If resultCode = "51" Then
					exists = RemarkExistsStatus.NoRemarks
				ElseIf resultCode = "81" Then
					exists = RemarkExistsStatus.RemarksOnRegnrAndCustId
				ElseIf resultCode = "82" Then
					exists = RemarkExistsStatus.RemarksOnRegnr
				ElseIf resultCode = "83" Then
					exists = RemarkExistsStatus.RemarksOnCustId
				ElseIf resultCode = "85" Then
					exists = RemarkExistsStatus.RemarksOnRegnr
				ElseIf resultCode = "99" Then
					exists = RemarkExistsStatus.Error_99
				Else
					exists = RemarkExistsStatus.Error_blank
				End If
			End Using

			Return exists
		End Function

		''' <summary>
		''' Reads columns by position (0 regnr, 1 customer, 2 sequence, 3 display code, 4 text) and
		''' trims each, so the called program's column order is part of the contract. When no rows
		''' come back, the result is an empty list, never Nothing.
		''' </summary>
		Public Shared Function GetRemarks(customerid As String, regnr As String, server As RentaTec.Iseries.Server) As List(Of RentaTec.Remarks.Remark)
			Dim marks As New List(Of RentaTec.Remarks.Remark)
			Using cmd As iDB2.iDB2Command = New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp050r(?,?)"
				cmd.Connection = server.Connection

				Dim pregnr As iDB2.iDB2Parameter = New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
				pregnr.Direction = ParameterDirection.InputOutput
				pregnr.Value = regnr

				Dim pkundenr As iDB2.iDB2Parameter = New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2Char)
				pkundenr.Direction = ParameterDirection.InputOutput
				pkundenr.Value = customerid

				cmd.Parameters.Add(pregnr)
				cmd.Parameters.Add(pkundenr)

				Dim reader As iDB2.iDB2DataReader = cmd.ExecuteReader()

				While (reader.Read())
					Dim r As RentaTec.Remarks.Remark = New RentaTec.Remarks.Remark
					r.Regnr = reader.Item(0).ToString.Trim
					r.CustomerID = reader.Item(1).ToString.Trim
					r.Sequence = reader.Item(2).ToString.Trim
					r.Displaycode = reader.Item(3).ToString.Trim
					r.Text = reader.Item(4).ToString.Trim

					marks.Add(r)
				End While

				' Closes the reader before the command is disposed at End Using.
				reader.Close()
				reader = Nothing

			End Using

			Return marks

		End Function

	End Class

End Namespace
