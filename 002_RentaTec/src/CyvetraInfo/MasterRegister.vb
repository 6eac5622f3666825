Imports iDB2 = IBM.Data.DB2.iSeries

Namespace CyvetraInfo
Public Class MasterRegister


	''' <summary>
	''' Holder for the seventeen values that HentVerkstedInfo returns; every property is text with
	''' its surrounding blanks removed, so fields that look numeric, such as AntallPaBelopslinjer,
	''' must be parsed by the caller.
	''' </summary>
	Public Class VerkstedInfo
		Public Property SkjermId As String
		Public Property Lagernr As String
		Public Property Firmakode As String
		Public Property Okonomisystemkode As String
		Public Property SelekteringSalgskanal As String
		Public Property StandardLayoutkode As String
		Public Property TidbehandlingskodeOperasjoner As String
		Public Property Salgskanalkode As String
		Public Property Tidregistrering As String
		Public Property Operasjonsbehandlingskode As String
		Public Property Fastprissystemkode As String
		Public Property TidlinjerMaTastes As String
		Public Property UtskriftVedSletting As String
		Public Property AntallPaBelopslinjer As String
		Public Property EkstraDelerabatt As String
		Public Property IkkeSkrivRegnrFaktura As String
		Public Property KID_PaKreditfaktura As String
	End Class

	''' <summary>
	''' Calls the stored procedure once with eighteen CHAR in/out parameters, and copies the first
	''' seventeen returned values into a new VerkstedInfo. The caller owns server and its
	''' connection, and this method neither opens nor closes it. Any database error from the call
	''' propagates out, with the command still disposed by Using.
	''' </summary>
	Public Shared Function HentVerkstedInfo(server As Iseries.Server) As VerkstedInfo
		Dim info As New VerkstedInfo()

		Using cmd As New iDB2.iDB2Command
			' Each ? marker is bound by position, not by the names given to the parameters below,
			' so the Add order in the With block must match the procedure's own parameter order;
			' eighteen markers pair with eighteen parameters.
			cmd.CommandText = "Call ixnera.dap205r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
			' ExecuteNonQuery needs this connection to be open already, and opening it is left to
			' the caller.
			cmd.Connection = server.Connection

			' InputOutput lets one parameter carry a value in and bring the procedure's value
			' back; each field here sends an empty value and is read again after the call.
			Dim PSkjermId As New iDB2.iDB2Parameter("skjermid", iDB2.iDB2DbType.iDB2Char) : PSkjermId.Direction = ParameterDirection.InputOutput
			PSkjermId.Value = ""

			Dim Plagernummer As New iDB2.iDB2Parameter("lagernummer", iDB2.iDB2DbType.iDB2Char) : Plagernummer.Direction = ParameterDirection.InputOutput
			Plagernummer.Value = ""

			Dim Pfirmakode As New iDB2.iDB2Parameter("firmakode", iDB2.iDB2DbType.iDB2Char) : Pfirmakode.Direction = ParameterDirection.InputOutput
			Pfirmakode.Value = ""

			Dim PokonomisystemKode As New iDB2.iDB2Parameter("okonomisystemkode", iDB2.iDB2DbType.iDB2Char) : PokonomisystemKode.Direction = ParameterDirection.InputOutput
			PokonomisystemKode.Value = ""

			Dim PselekteringSalgskanal As New iDB2.iDB2Parameter("selekteringSalgskan", iDB2.iDB2DbType.iDB2Char) : PselekteringSalgskanal.Direction = ParameterDirection.InputOutput
			PselekteringSalgskanal.Value = ""

			Dim PstandardLayoutkode As New iDB2.iDB2Parameter("standardLayoutkode", iDB2.iDB2DbType.iDB2Char) : PstandardLayoutkode.Direction = ParameterDirection.InputOutput
			PstandardLayoutkode.Value = ""

			Dim PtidbehandlingskodeOperasjoner As New iDB2.iDB2Parameter("tidbehandlingskodeOperasjoner", iDB2.iDB2DbType.iDB2Char) : PtidbehandlingskodeOperasjoner.Direction = ParameterDirection.InputOutput
			PtidbehandlingskodeOperasjoner.Value = ""

			Dim PsalgskanalKode As New iDB2.iDB2Parameter("salgskanalkode", iDB2.iDB2DbType.iDB2Char) : PsalgskanalKode.Direction = ParameterDirection.InputOutput
			PsalgskanalKode.Value = ""

			Dim Ptidregistrering As New iDB2.iDB2Parameter("tidregistrering", iDB2.iDB2DbType.iDB2Char) : Ptidregistrering.Direction = ParameterDirection.InputOutput
			Ptidregistrering.Value = ""

			Dim PopperasjonsbehandlingsKode As New iDB2.iDB2Parameter("operasjonsbehandlingskode", iDB2.iDB2DbType.iDB2Char) : PopperasjonsbehandlingsKode.Direction = ParameterDirection.InputOutput
			PopperasjonsbehandlingsKode.Value = ""

			Dim pfastPrisSystemKode As New iDB2.iDB2Parameter("fastprissystemKode", iDB2.iDB2DbType.iDB2Char) : pfastPrisSystemKode.Direction = ParameterDirection.InputOutput
			pfastPrisSystemKode.Value = ""

			Dim Ptidlinjermatastes As New iDB2.iDB2Parameter("tidlinjerMaTastes", iDB2.iDB2DbType.iDB2Char) : Ptidlinjermatastes.Direction = ParameterDirection.InputOutput
			Ptidlinjermatastes.Value = ""

			Dim PutskriftVedSletting As New iDB2.iDB2Parameter("utskriftVedSletting", iDB2.iDB2DbType.iDB2Char) : PutskriftVedSletting.Direction = ParameterDirection.InputOutput
			PutskriftVedSletting.Value = ""

			Dim PantallPaBelopslinjer As New iDB2.iDB2Parameter("antallPaBelopslinjer", iDB2.iDB2DbType.iDB2Char) : PantallPaBelopslinjer.Direction = ParameterDirection.InputOutput
			PantallPaBelopslinjer.Value = ""

			Dim PekstraDelerabatt As New iDB2.iDB2Parameter("ekstraDelerabatt", iDB2.iDB2DbType.iDB2Char) : PekstraDelerabatt.Direction = ParameterDirection.InputOutput
			PekstraDelerabatt.Value = ""

			Dim PikkeSkrivRegnrFaktura As New iDB2.iDB2Parameter("ikkeSkrivRegnrFaktura", iDB2.iDB2DbType.iDB2Char) : PikkeSkrivRegnrFaktura.Direction = ParameterDirection.InputOutput
			PikkeSkrivRegnrFaktura.Value = ""

			Dim PKID_PaKreditfaktura As New iDB2.iDB2Parameter("KID_PaKreditfaktura", iDB2.iDB2DbType.iDB2Char) : PKID_PaKreditfaktura.Direction = ParameterDirection.InputOutput
			PKID_PaKreditfaktura.Value = ""

			' This parameter is seeded with "01" rather than an empty value like the others, so
			' the procedure receives a non-blank value in this position.
			Dim Preturkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char) : Preturkode.Direction = ParameterDirection.InputOutput
			Preturkode.Value = "01"

			' Adding a parameter here is what links it to a marker, so inserting, removing or
			' reordering one shifts every later value onto the wrong procedure argument.
			With cmd.Parameters
				.Add(PSkjermId)
				.Add(Plagernummer)
				.Add(Pfirmakode)
				.Add(PokonomisystemKode)
				.Add(PselekteringSalgskanal)
				.Add(PstandardLayoutkode)
				.Add(PtidbehandlingskodeOperasjoner)
				.Add(PsalgskanalKode)
				.Add(Ptidregistrering)
				.Add(PopperasjonsbehandlingsKode)
				.Add(pfastPrisSystemKode)
				.Add(Ptidlinjermatastes)
				.Add(PutskriftVedSletting)
				.Add(PantallPaBelopslinjer)
				.Add(PekstraDelerabatt)
				.Add(PikkeSkrivRegnrFaktura)
				.Add(PKID_PaKreditfaktura)
				.Add(Preturkode)
			End With

			' Output values are only available after this call returns; reading Value before it
			' would give back the seeded inputs.
			cmd.ExecuteNonQuery()

			' CHAR results come back padded with trailing blanks to the column width, so each
			' value is trimmed, and a field the procedure leaves blank ends up as an empty string.
			With info
				.SkjermId = PSkjermId.Value.ToString().Trim()
				.Lagernr = Plagernummer.Value.ToString().Trim()
				.Firmakode = Pfirmakode.Value.ToString().Trim()
				.Okonomisystemkode = PokonomisystemKode.Value.ToString().Trim()
				.SelekteringSalgskanal = PselekteringSalgskanal.Value.ToString().Trim()
				.StandardLayoutkode = PstandardLayoutkode.Value.ToString().Trim()
				.TidbehandlingskodeOperasjoner = PtidbehandlingskodeOperasjoner.Value.ToString().Trim()
				.Salgskanalkode = PsalgskanalKode.Value.ToString().Trim()
				.Tidregistrering = Ptidregistrering.Value.ToString().Trim()
				.Operasjonsbehandlingskode = PopperasjonsbehandlingsKode.Value.ToString().Trim()
				.Fastprissystemkode = pfastPrisSystemKode.Value.ToString().Trim()
				.TidlinjerMaTastes = Ptidlinjermatastes.Value.ToString().Trim()
				.UtskriftVedSletting = PutskriftVedSletting.Value.ToString().Trim()
				.AntallPaBelopslinjer = PantallPaBelopslinjer.Value.ToString().Trim()
				.EkstraDelerabatt = PekstraDelerabatt.Value.ToString().Trim()
				.IkkeSkrivRegnrFaktura = PikkeSkrivRegnrFaktura.Value.ToString().Trim()
				.KID_PaKreditfaktura = PKID_PaKreditfaktura.Value.ToString().Trim()
			End With
		End Using

		' A new instance is built on each call and nothing is cached, so every lookup runs the
		' procedure again.
		Return info
	End Function
End Class
End Namespace
