' Wraps two calls to stored programs on an iSeries connection supplied by the caller. One call
' triggers a server-side step with a fixed code and returns nothing; the other reads a result set
' and turns each row into a SelCrmListItem of string fields. The class keeps no state between
' calls, and neither method opens or closes server.Connection, so the caller owns its lifetime.
Imports RentaTec.Iseries
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace CRM
	Public Class Sel_CRM

		Sub New()

		End Sub

		''' <summary>
		''' Passes the fixed code "06" as the single parameter. Although the parameter is
		''' InputOutput, whatever the program writes back is not read, and errors from the call
		''' surface as exceptions.
		''' </summary>
		Public Sub UpdateSelCrmList(server As RentaTec.Iseries.Server)
			Using cmd As New iDB2.iDB2Command
				cmd.CommandText = "call ixneRa.dtp263r(?)"
				cmd.Connection = server.Connection

				Dim kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
				kode.Value = "06" : kode.Direction = ParameterDirection.InputOutput

				cmd.Parameters.Add(kode)

				cmd.ExecuteNonQuery()
			End Using
		End Sub

		''' <summary>
		''' Maps columns by ordinal position, so the called program's result set must keep this
		''' column order. A row with fewer than 30 columns makes reader.Item throw at the first
		''' missing index, and an empty result set returns an empty list.
		''' </summary>
		Public Function GetSelList(server As RentaTec.Iseries.Server) As List(Of SelCrmListItem)
			Dim items As New List(Of SelCrmListItem)

			Using command As New iDB2.iDB2Command()
				command.CommandText = "call ixneRa.dtp058r()"
				command.Connection = server.Connection

				Dim reader As iDB2.iDB2DataReader = command.ExecuteReader()
				Try

					While (reader.Read())
						Dim itm As New SelCrmListItem
						With itm
							.regnr = reader.Item(0).ToString
							.kundenr = reader.Item(1).ToString
							.biltype = reader.Item(2).ToString
							.bilkode = reader.Item(3).ToString
							.km_siden_verkbes = reader.Item(4).ToString
							.mnd_siden_verkbes = reader.Item(5).ToString
							.siste_kmstand = reader.Item(6).ToString
							.ber_km_pr_dag = reader.Item(7).ToString
							.f_regdato = reader.Item(8).ToString
							.aarsmod = reader.Item(9).ToString
							.dato_siste_verkbes = reader.Item(10).ToString
							.servavtkode = reader.Item(11).ToString
							.servavtutl = reader.Item(12).ToString
							.bilstatuskode = reader.Item(13).ToString
							.servtabkode = reader.Item(14).ToString
							.berkmstand = reader.Item(15).ToString
							.tlfpriv = reader.Item(16).ToString
							.modbet = reader.Item(17).ToString
							.eiersnavn = reader.Item(18).ToString
							.eiersadr = reader.Item(19).ToString
							.eiersadr2 = reader.Item(20).ToString
							.postadr = reader.Item(21).ToString
							.bilmerke = reader.Item(22).ToString
							.aktkode = reader.Item(23).ToString
							.modellkode = reader.Item(24).ToString
							.mobilnr = reader.Item(25).ToString

							' Compares version strings as text, which orders correctly only when
							' both strings have the same width with leading zeros: "01960" passes
							' and "01900" does not. Below the threshold, postnr, land and poststed
							' keep their empty defaults. Poststed reads column 21, the same column
							' already stored in postadr.
							If SystemSettings.i5_wg_version >= "01950" Then
								.postnr = reader.Item(26).ToString.Trim
								.land = reader.Item(27).ToString.Trim
								.poststed = reader.Item(21).ToString.Trim
							End If
							.Samtykke_reklame = reader.Item(28).ToString.Trim
							.Reservasjonskode = reader.Item(29).ToString.Trim
						End With

						items.Add(itm)
					End While

				Finally
					' The Finally block closes the reader even when a column read throws, and it
					' does so before Using disposes the command.
					reader.Close()
					reader = Nothing
				End Try

			End Using

			Return items

		End Function
	End Class

	''' <summary>
	''' One row from GetSelList. Every field is a public string defaulting to "", so fields skipped
	''' by the version check stay empty rather than Nothing. Only postnr, land, poststed,
	''' Samtykke_reklame and Reservasjonskode are trimmed when filled.
	''' </summary>
	Public Class SelCrmListItem
		Public regnr As String = ""
		Public kundenr As String = ""
		Public biltype As String = ""
		Public bilkode As String = ""
		Public km_siden_verkbes As String = ""
		Public mnd_siden_verkbes As String = ""
		Public siste_kmstand As String = ""
		Public ber_km_pr_dag As String = ""
		Public f_regdato As String = ""
		Public aarsmod As String = ""
		Public dato_siste_verkbes As String = ""
		Public servavtkode As String = ""
		Public servavtutl As String = ""
		Public bilstatuskode As String = ""
		Public servtabkode As String = ""
		Public berkmstand As String = ""
		Public tlfpriv As String = ""
		Public modbet As String = ""
		Public eiersnavn As String = ""
		Public eiersadr As String = ""
		Public eiersadr2 As String = ""
		Public postadr As String = ""
		Public bilmerke As String = ""
		Public aktkode As String = ""
		Public modellkode As String = ""
		Public mobilnr As String = ""
		Public postnr As String = ""
		Public poststed As String = ""
		Public land As String = ""
		Public Samtykke_reklame As String = ""
		Public Reservasjonskode As String = ""

	End Class

End Namespace
