' These methods add, change and delete amount lines and delete text lines on one car sales order
' through IBM i stored procedures, read and set the order's internal code, and write a car code
' into the order header. Each method builds an iDB2Command on the caller's already open
' connection, adds Char parameters in the exact order of the call's question marks, executes it,
' and then reads InputOutput values back. The three amount methods share dbp212CL and differ only
' in the action code ("22" add, "21" change, "23" delete) and in which inputs they fill. Every
' method is keyed on this instance's Bilsalgsordrenr.
Imports System.Data
Imports IBM.Data.DB2.iSeries
Imports System.Data.Common

Namespace Fakturering
Partial Public Class BilFakturering

    Partial Public Class BilOrdre

        ''' <summary>
        ''' Deletes one text line by calling dbp210CL with action "23", identified by order number,
        ''' datalinjenr, sekvensnr and the text itself. Unlike the amount methods, it returns the
        ''' raw trimmed return code string without mapping it, so the caller must interpret "00" and
        ''' the error codes itself.
        ''' </summary>
        Public Function SlettTekst(ByVal tl As TekstLinje, ByVal server As Iseries.Server) As String
            Dim returkode As String = ""
            Using cmd As New iDB2Command
                ' The connection belongs to the server object. Disposing the command at End Using
                ' does not close it, so the caller must open it beforehand and close it
                ' afterwards.
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dbp210CL(?,?,?,?,?,?,?)"

                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                Dim datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                datalinjenr.Value = tl.Datalinjenr

                Dim sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                sekvensnr.Value = tl.Sekvensnr

                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                tekst.Value = tl.Tekst

                ' On a delete no replacement text is supplied, so this slot is sent blank.
                Dim erstattTekst As New iDB2Parameter("erstatt_tekst", iDB2DbType.iDB2Char)
                erstattTekst.Direction = ParameterDirection.InputOutput
                erstattTekst.Value = ""

                Dim behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "23" 'Slett

                Dim retur As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                ' Seeded with "00" because the slot is InputOutput. The procedure writes its
                ' result into the same parameter, and that is read back after the call.
                retur.Value = "00" 'startverdi


                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(tekst)
                    .Add(erstattTekst)
                    .Add(behkode)
                    .Add(retur)
                End With

                ' Any database exception propagates to the caller. The Using block still disposes
                ' the command, and the return code is then never read.
                cmd.ExecuteNonQuery()

                ' Trim strips the padding a Char column carries, so a padded "00" compares equal
                ' to "00".
                returkode = retur.Value.ToString.Trim
            End Using
            Return returkode
        End Function
        ''' <summary>
        ''' Adds a new amount line with action "22". On return code "00" every field of bl is
        ''' overwritten with what the procedure handed back, including the datalinjenr it assigned.
        ''' This makes bl ready for a later EndreBelop or SletteBelop. On any other code bl is left
        ''' untouched and only the mapped enum reports the failure.
        ''' </summary>
        Public Function LeggTilBelop(ByVal bl As Belopslinje, ByVal server As Iseries.Server) As BelopslinjeReturMelding

            Dim returMelding As BelopslinjeReturMelding = BelopslinjeReturMelding.OK_00
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dbp212CL(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                'ordrenr
                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                'datalinjenr: blank for å legge til siste datalinje
                Dim datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                datalinjenr.Value = ""


                'sekvensnr
                Dim sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                sekvensnr.Value = bl.Sekvensnr

                'antall
                Dim antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                antall.Direction = ParameterDirection.InputOutput
                antall.Value = bl.Antall

                'rabatt
                Dim rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                rabatt.Value = bl.Rabatt

                'pris
                Dim pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                ' The procedure's price slot is fed from the Belop property, and the success
                ' branch copies it back into Belop.
                pris.Value = bl.Belop


                'salgskanal
                Dim salkan As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                salkan.Direction = ParameterDirection.InputOutput
                salkan.Value = bl.Salgskanal

                'mvakode
                Dim mvakode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                mvakode.Direction = ParameterDirection.InputOutput
                mvakode.Value = bl.MvaKode

                'tekst
                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                tekst.Value = bl.Tekst

                'Belopskode
                Dim belopskode As New iDB2Parameter("belopfeltskode", iDB2DbType.iDB2Char)
                belopskode.Direction = ParameterDirection.InputOutput
                belopskode.Value = bl.Belopkode


                'behandlingskode: endring 22(Leggetil)
                Dim behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "22" ' Legg til

                'returkode
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "00" 'startverdi

                ' The twelve markers must be added in this order: ordrenr, datalinjenr, sekvensnr,
                ' antall, rabatt, pris, salgskanal, momskode, tekst, belopfeltskode, behkode,
                ' returkode. Swapping two Add lines would silently send values into the wrong
                ' fields.
                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(antall)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(salkan)
                    .Add(mvakode)
                    .Add(tekst)
                    .Add(belopskode)
                    .Add(behkode)
                    .Add(returkode)

                End With

                cmd.ExecuteNonQuery()

                ' Success copies all nine line values back trimmed. The caller's object then
                ' reflects the values as stored, for example a blank datalinjenr sent in becomes
                ' the number the procedure chose.
                If returkode.Value.ToString.Trim = "00" Then  ' ok
                    returMelding = BelopslinjeReturMelding.OK_00
                    bl.Datalinjenr = datalinjenr.Value.ToString.Trim
                    bl.Sekvensnr = sekvensnr.Value.ToString.Trim
                    bl.Antall = antall.Value.ToString.Trim
                    bl.Rabatt = rabatt.Value.ToString.Trim
                    bl.Belop = pris.Value.ToString.Trim
                    bl.Salgskanal = salkan.Value.ToString.Trim
                    bl.MvaKode = mvakode.Value.ToString.Trim
                    bl.Tekst = tekst.Value.ToString.Trim
                    bl.Belopkode = belopskode.Value.ToString.Trim

                Else
                    ' Translates the procedure's two-character error code into the enum. Any code
                    ' not listed, for example "70" or an empty string, falls to Generell_feil_99.
                    ' This table is repeated in EndreBelop and SletteBelop and must be kept in
                    ' step across all three.
                    Select Case returkode.Value.ToString.Trim
                        Case "51" : returMelding = BelopslinjeReturMelding.Ikke_funnet_51 'Slett
                        Case "52" : returMelding = BelopslinjeReturMelding.Finnes_52 'Endreepost
                        Case "53" : returMelding = BelopslinjeReturMelding.Ikke_tillatt_53 'Endreordredata,Endre post   
                        Case "54" : returMelding = BelopslinjeReturMelding.Ugyldig_linjetype_54 'Slett,Endreepost
                        Case "56" : returMelding = BelopslinjeReturMelding.Tidligere_slettet_56 'Slett,Endreepost
                        Case "61" : returMelding = BelopslinjeReturMelding.Feil_i_antall_61 ' Endreepost
                        Case "62" : returMelding = BelopslinjeReturMelding.Feil_i_mvakode_62 'Endreepost
                        Case "63" : returMelding = BelopslinjeReturMelding.Feil_i_pris_63 'Endreepost
                        Case "64" : returMelding = BelopslinjeReturMelding.Feil_i_tekst_64 'Endreepost
                        Case "65" : returMelding = BelopslinjeReturMelding.Feil_i_salgskanal_65 'Endreepost
                        Case "00" : returMelding = BelopslinjeReturMelding.OK_00 'OK
                        Case Else
                            returMelding = BelopslinjeReturMelding.Generell_feil_99
                    End Select
                End If
            End Using
            Return returMelding

        End Function

        ''' <summary>
        ''' Changes an existing amount line with action "21". It differs from LeggTilBelop only in
        ''' sending bl.Datalinjenr to point at the line to change, so bl must already carry the
        ''' number from an earlier add or read.
        ''' </summary>
        Public Function EndreBelop(ByVal bl As Belopslinje, ByVal server As Iseries.Server) As BelopslinjeReturMelding

            Dim returMelding As BelopslinjeReturMelding = BelopslinjeReturMelding.OK_00
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dbp212CL(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                'ordrenr
                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                'datalinjenr
                Dim datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                ' An existing line number is required here. A blank would no longer point at a
                ' specific line as it does in LeggTilBelop.
                datalinjenr.Value = bl.Datalinjenr

                'sekvensnr
                Dim sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                sekvensnr.Value = bl.Sekvensnr

                'antall
                Dim antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                antall.Direction = ParameterDirection.InputOutput
                antall.Value = bl.Antall

                'rabatt
                Dim rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                rabatt.Value = bl.Rabatt

                'pris
                Dim pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                pris.Value = bl.Belop


                'salgskanal
                Dim salkan As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                salkan.Direction = ParameterDirection.InputOutput
                salkan.Value = bl.Salgskanal

                'mvakode
                Dim mvakode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                mvakode.Direction = ParameterDirection.InputOutput
                mvakode.Value = bl.MvaKode

                'tekst
                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                tekst.Value = bl.Tekst

                'Belopskode
                Dim belopskode As New iDB2Parameter("belopfeltskode", iDB2DbType.iDB2Char)
                belopskode.Direction = ParameterDirection.InputOutput
                belopskode.Value = bl.Belopkode


                'behandlingskode: endring 21(Endreepost)
                Dim behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                behkode.Value = "21" 'Endre post

                'returkode
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "00" 'startverdi

                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(antall)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(salkan)
                    .Add(mvakode)
                    .Add(tekst)
                    .Add(belopskode)
                    .Add(behkode)
                    .Add(returkode)

                End With

                cmd.ExecuteNonQuery()

                ' As in LeggTilBelop, a successful change refreshes every field of bl from the
                ' procedure's output slots.
                If returkode.Value.ToString.Trim = "00" Then  ' ok
                    returMelding = BelopslinjeReturMelding.OK_00
                    bl.Datalinjenr = datalinjenr.Value.ToString.Trim
                    bl.Sekvensnr = sekvensnr.Value.ToString.Trim
                    bl.Antall = antall.Value.ToString.Trim
                    bl.Rabatt = rabatt.Value.ToString.Trim
                    bl.Belop = pris.Value.ToString.Trim
                    bl.Salgskanal = salkan.Value.ToString.Trim
                    bl.MvaKode = mvakode.Value.ToString.Trim
                    bl.Tekst = tekst.Value.ToString.Trim
                    bl.Belopkode = belopskode.Value.ToString.Trim

                Else
                    ' Same code-to-enum mapping as LeggTilBelop. A new code must be added to all
                    ' three copies.
                    Select Case returkode.Value.ToString.Trim
                        Case "51" : returMelding = BelopslinjeReturMelding.Ikke_funnet_51 'Slett
                        Case "52" : returMelding = BelopslinjeReturMelding.Finnes_52 'Endreepost
                        Case "53" : returMelding = BelopslinjeReturMelding.Ikke_tillatt_53 'Endreordredata,Endre post   
                        Case "54" : returMelding = BelopslinjeReturMelding.Ugyldig_linjetype_54 'Slett,Endreepost
                        Case "56" : returMelding = BelopslinjeReturMelding.Tidligere_slettet_56 'Slett,Endreepost
                        Case "61" : returMelding = BelopslinjeReturMelding.Feil_i_antall_61 ' Endreepost
                        Case "62" : returMelding = BelopslinjeReturMelding.Feil_i_mvakode_62 'Endreepost
                        Case "63" : returMelding = BelopslinjeReturMelding.Feil_i_pris_63 'Endreepost
                        Case "64" : returMelding = BelopslinjeReturMelding.Feil_i_tekst_64 'Endreepost
                        Case "65" : returMelding = BelopslinjeReturMelding.Feil_i_salgskanal_65 'Endreepost
                        Case "00" : returMelding = BelopslinjeReturMelding.OK_00 'OK
                        Case Else
                            returMelding = BelopslinjeReturMelding.Generell_feil_99
                    End Select
                End If
            End Using
            Return returMelding

        End Function

        ''' <summary>
        ''' Writes the order's internal code through dbp218r. The third slot carries the operation
        ''' selector into the procedure: "21" here for set, "01" in SjekkErIntern for get. Nothing
        ''' is read back after the call, so a failure the procedure reports only through its return
        ''' slot goes unnoticed by the caller.
        ''' </summary>
        Public Sub SettInternkode(ByVal internkode As String, ByVal server As Iseries.Server)

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dbp218r(?,?,?)"
                cmd.Connection = server.Connection

                'Ordrenr
                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                'Internkode
                Dim ikode As New iDB2Parameter("internkode", iDB2DbType.iDB2Char)
                ikode.Direction = ParameterDirection.InputOutput
                ikode.Value = internkode

                'returkode
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                ' The value placed in this slot picks the operation, not an expected result. It
                ' must stay "21" for a set.
                returkode.Value = "21" 'Setter

                cmd.Parameters.Add(ordrenr)
                cmd.Parameters.Add(ikode)
                cmd.Parameters.Add(returkode)
                ' Only exceptions surface from this call. The output values are not inspected.
                cmd.ExecuteNonQuery()

            End Using

        End Sub


        ''' <summary>
        ''' Reads the internal code through the same dbp218r with selector "01" and an empty code
        ''' slot that the procedure fills. It returns True only when the trimmed code is exactly
        ''' "I". For example "I " gives True, while "i" or blank gives False, because the comparison
        ''' is case-sensitive. The local is named err but holds the is-internal answer.
        ''' </summary>
        Public Function SjekkErIntern(ByVal server As Iseries.Server) As Boolean
            Dim err As Boolean = False
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dbp218r(?,?,?)"
                cmd.Connection = server.Connection

                'Ordrenr
                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                'Internkode
                Dim ikode As New iDB2Parameter("internkode", iDB2DbType.iDB2Char)
                ikode.Direction = ParameterDirection.InputOutput
                ' Sent blank because this slot is the output for a read.
                ikode.Value = ""

                'returkode
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "01" 'getter

                cmd.Parameters.Add(ordrenr)
                cmd.Parameters.Add(ikode)
                cmd.Parameters.Add(returkode)
                cmd.ExecuteNonQuery()

                ' Reading happens after ExecuteNonQuery because the InputOutput value is only
                ' replaced once the call has run.
                If ikode.Value.ToString.Trim = "I" Then
                    err = True
                Else
                    err = False
                End If

            End Using
            Return err
        End Function
        ''' <summary>
        ''' Deletes an amount line with action "23". Only the order number and bl.Datalinjenr
        ''' identify the line, and every other data slot is sent blank. On "00" bl's fields are
        ''' overwritten with the trimmed outputs. Those slots start as the blanks sent here, so the
        ''' caller should not rely on bl's values after a successful delete.
        ''' </summary>
        Public Function SletteBelop(ByVal bl As Belopslinje, ByVal server As Iseries.Server) As BelopslinjeReturMelding

            Dim returMelding As BelopslinjeReturMelding = BelopslinjeReturMelding.OK_00
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dbp212CL(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                'ordrenr
                Dim ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = Bilsalgsordrenr

                'datalinjenr
                Dim datalinjenr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datalinjenr.Direction = ParameterDirection.InputOutput
                datalinjenr.Value = bl.Datalinjenr

                'sekvensnr
                Dim sekvensnr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                sekvensnr.Direction = ParameterDirection.InputOutput
                ' Unlike SlettTekst, no sequence number is sent. The line is selected by
                ' datalinjenr alone.
                sekvensnr.Value = ""

                'antall
                Dim antall As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                antall.Direction = ParameterDirection.InputOutput
                antall.Value = ""

                'rabatt
                Dim rabatt As New iDB2Parameter("rabatt", iDB2DbType.iDB2Char)
                rabatt.Direction = ParameterDirection.InputOutput
                rabatt.Value = ""

                'pris
                Dim pris As New iDB2Parameter("pris", iDB2DbType.iDB2Char)
                pris.Direction = ParameterDirection.InputOutput
                pris.Value = ""


                'salgskanal
                Dim salkan As New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char)
                salkan.Direction = ParameterDirection.InputOutput
                salkan.Value = ""

                'mvakode
                Dim mvakode As New iDB2Parameter("momskode", iDB2DbType.iDB2Char)
                mvakode.Direction = ParameterDirection.InputOutput
                mvakode.Value = ""

                'tekst
                Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                tekst.Direction = ParameterDirection.InputOutput
                tekst.Value = ""

                'Belopskode
                Dim belopskode As New iDB2Parameter("belopfeltskode", iDB2DbType.iDB2Char)
                belopskode.Direction = ParameterDirection.InputOutput
                belopskode.Value = ""


                'behandlingskode: 23(Slett)
                Dim behkode As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                behkode.Direction = ParameterDirection.InputOutput
                ' Same action code "23" as SlettTekst, but sent to the amount-line procedure
                ' dbp212CL.
                behkode.Value = "23" 'Slett

                'returkode
                Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                returkode.Value = "00" 'startverdi

                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(datalinjenr)
                    .Add(sekvensnr)
                    .Add(antall)
                    .Add(rabatt)
                    .Add(pris)
                    .Add(salkan)
                    .Add(mvakode)
                    .Add(tekst)
                    .Add(belopskode)
                    .Add(behkode)
                    .Add(returkode)

                End With

                cmd.ExecuteNonQuery()

                ' The return slot is seeded "00", so a success here means the slot reads "00"
                ' after the call.
                If returkode.Value.ToString.Trim = "00" Then  ' ok
                    returMelding = BelopslinjeReturMelding.OK_00
                    bl.Datalinjenr = datalinjenr.Value.ToString.Trim
                    bl.Sekvensnr = sekvensnr.Value.ToString.Trim
                    bl.Antall = antall.Value.ToString.Trim
                    bl.Rabatt = rabatt.Value.ToString.Trim
                    bl.Belop = pris.Value.ToString.Trim
                    bl.Salgskanal = salkan.Value.ToString.Trim
                    bl.MvaKode = mvakode.Value.ToString.Trim
                    bl.Tekst = tekst.Value.ToString.Trim
                    bl.Belopkode = belopskode.Value.ToString.Trim

                Else
                    ' Same mapping table as in the add and change methods. Unknown codes become
                    ' Generell_feil_99.
                    Select Case returkode.Value.ToString.Trim
                        Case "51" : returMelding = BelopslinjeReturMelding.Ikke_funnet_51 'Slett
                        Case "52" : returMelding = BelopslinjeReturMelding.Finnes_52 'Endreepost
                        Case "53" : returMelding = BelopslinjeReturMelding.Ikke_tillatt_53 'Endreordredata,Endre post   
                        Case "54" : returMelding = BelopslinjeReturMelding.Ugyldig_linjetype_54 'Slett,Endreepost
                        Case "56" : returMelding = BelopslinjeReturMelding.Tidligere_slettet_56 'Slett,Endreepost
                        Case "61" : returMelding = BelopslinjeReturMelding.Feil_i_antall_61 ' Endreepost
                        Case "62" : returMelding = BelopslinjeReturMelding.Feil_i_mvakode_62 'Endreepost
                        Case "63" : returMelding = BelopslinjeReturMelding.Feil_i_pris_63 'Endreepost
                        Case "64" : returMelding = BelopslinjeReturMelding.Feil_i_tekst_64 'Endreepost
                        Case "65" : returMelding = BelopslinjeReturMelding.Feil_i_salgskanal_65 'Endreepost
                        Case "00" : returMelding = BelopslinjeReturMelding.OK_00 'OK
                        Case Else
                            returMelding = BelopslinjeReturMelding.Generell_feil_99
                    End Select
                End If
            End Using
            Return returMelding

        End Function

        ''' <summary>
        ''' Writes the car code straight into the order header table with a parameterised UPDATE
        ''' instead of a procedure. It returns silently when there is no usable order number.
        ''' </summary>
        Public Sub OppdaterBilkode(ByVal bilkode As String, ByVal server As Iseries.Server)
            ' In VB, comparing a String to Nothing with = also matches an empty string, so this
            ' catches both Nothing and "" as well as an order number of "0". OrElse
            ' short-circuits, so Trim is never called on Nothing.
            If Bilsalgsordrenr = Nothing OrElse Bilsalgsordrenr.Trim = "0" Then Exit Sub
            ' Catches whitespace-only numbers that pass the first guard. For example "   " is not
            ' equal to "" and does not trim to "0", so it only exits here.
            If Bilsalgsordrenr.Trim = "" Then Exit Sub
            ' The literal ends with an escaped double quote, so the name comes out as LibPath
            ' followed by .BHEAD". LibPath must supply the matching opening quote for the
            ' identifier to parse.
            Dim bheadfile As String = SystemSettings.LibPath & ".BHEAD"""
            Using cmd As New iDB2Command
                ' The table name has to be concatenated because identifiers cannot be parameters.
                ' The two values go through markers, which are filled by position, so bilkode must
                ' stay added before the order number.
                cmd.CommandText = "update " & bheadfile & " set pbkdfb=? where ponrfb=?"
                cmd.Parameters.AddWithValue("@bilkode", bilkode)
                cmd.Parameters.AddWithValue("@ordrenr", Bilsalgsordrenr)
                cmd.Connection = server.Connection
                ' The row count is ignored. An order number with no matching header row updates
                ' nothing and raises no error.
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Class

End Namespace
