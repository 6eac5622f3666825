' Saves an order by calling a stored procedure on an IBM i DB2 server and then recording invoice
' details for that order in a separate table. Lagre sends the object's order fields as in-out
' parameters, copies the values the procedure hands back into the object, and turns the
' procedure's text return code into a BilOrdreDanningReturMelding. Only when that code means
' success does it look up the order number in BILFAKTINF and then either insert or update that
' row, reusing the same command and the caller's Server connection. Database failures are not
' caught here and reach the caller.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Fakturering
Partial Public Class BilFakturering
    Partial Public Class BilOrdre

        ''' <summary>
        ''' Codes that Lagre returns. A member without an explicit value takes the one before it
        ''' plus one, so OK_00 is 0 and Feil_i_status_21 is 1, not 21; compare against members, not
        ''' the digits in their names. Lagre's Select produces only OK_00, Generell_feil_99 and the
        ''' 51, 52, 55 and 61 to 72 members.
        ''' </summary>
        Public Enum BilOrdreDanningReturMelding
            OK_00
            Feil_i_status_21
            Ordre_ikke_funnet_22 = 22
            Ikke_funnet_51 = 51
            Ikke_tillatt_52 = 52
            Sluttmeldt_53 = 53
            Fakturert_54 = 54
            Slettet_55 = 55
            Feil_i_ordrenummer_61 = 61
            Feil_i_kundenr_62 = 62
            Feil_i_ordredato_63 = 63
            Feil_i_registreringsnr_64 = 64
            Feil_i_selgernr_65 = 65
            Feil_i_ordretype_66 = 66
            Feil_i_fakturatype_67 = 67
            Feil_i_salgskanal_68 = 68
            Feil_i_mvakode_69 = 69
            Feil_i_betalingsmetode_70 = 70
            Feil_i_salgsted_71 = 71
            Feil_i_innbytteregnr_72 = 72
            Ikke_levert_20 = 20
            Ikke_avregnet_21 = 21
            Generell_feil_99 = 99

        End Enum


        ''' <summary>
        ''' Calls the order procedure and copies its output fields back into this object. Maps the
        ''' return code, then, for a saved order, inserts or updates the order's row in BILFAKTINF. Database errors
        ''' surface as exceptions; the result only reflects the procedure's return code.
        ''' </summary>
        Public Function Lagre(ByVal server As Server) As BilOrdreDanningReturMelding
            Dim result As BilOrdreDanningReturMelding = BilOrdreDanningReturMelding.OK_00
            Dim BilsalgsordreInfofilen As String
            Dim readCmd As String

            ' One command object carries all three statements: the procedure call, the lookup and
            ' the write. Using disposes it even when a step throws.
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' The markers are positional, so the order of the Add calls below, not the
                ' parameter names, decides which value reaches which procedure parameter.
                cmd.CommandText = "call ixnera.dbp209CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                ' Each parameter is in-out with the same type code and starts from the matching
                ' property. The procedure may overwrite it, and Lagre copies it back after the
                ' call.
                Dim ordrenrParam As New iDB2Parameter("ordrenr", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Bilsalgsordrenr}   '1
                Dim kundenrParam As New iDB2Parameter("kundenr", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Kundenr}          '2
                Dim ordredatoParam As New iDB2Parameter("ordredato", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Ordredato}    '3
                Dim regnrParam As New iDB2Parameter("regnr", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Registreringsnr}     '4
                Dim selgernrParam As New iDB2Parameter("selgernr", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Selgernr}      '5
                Dim ordretypeParam As New iDB2Parameter("ordretype", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Ordretype}              '6
                Dim ordrekategoriParam As New iDB2Parameter("ordrekategori", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Ordrekategori}              '7
                Dim salgskanalParam As New iDB2Parameter("salgskanal", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Salgskanal}        '8
                Dim mvakodeParam As New iDB2Parameter("mvakode", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Momskode}              '9
                Dim betalingsmetodeParam As New iDB2Parameter("betalingsmetode", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Betalingsmetode}        '10

                Dim salgstedParam As New iDB2Parameter("salgsted", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Salgsted}              '11
                Dim innbytteregnrParam As New iDB2Parameter("innbytteregnr", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Innbytteregnr}    '12 
                ' Innbytte info, seller name and order status are sent empty and only matter as
                ' outputs.
                Dim regnrinfoParam As New iDB2Parameter("regnrinfo", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '13 Innbytte_info
                Dim selgernavnParam As New iDB2Parameter("selgernavn", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim ordrestatusParam As New iDB2Parameter("ordrestatus", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}

                Dim bilprisParam As New iDB2Parameter("bilpris", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Bilpris}
                Dim engangsavgiftParam As New iDB2Parameter("engangsavgift", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Engangsavgift}

                Dim innbytteprisParam As New iDB2Parameter("belopfelt1", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Innbyttepris}
                Dim innbyttetakstParam As New iDB2Parameter("belopfelt2", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = Innbyttetakst}
                ' Amount fields 3 to 8 are sent empty, and their returned values are not read.
                Dim blf3 As New iDB2Parameter("belopfelt3", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim blf4 As New iDB2Parameter("belopfelt4", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim blf5 As New iDB2Parameter("belopfelt5", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim blf6 As New iDB2Parameter("belopfelt6", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim blf7 As New iDB2Parameter("belopfelt7", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim blf8 As New iDB2Parameter("belopfelt8", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = ""}

                ' The processing code goes in as "00" and is not read back.
                Dim behkodeParam As New iDB2Parameter("behkode", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = "00"}
                ' The return code starts as "22", which the Select below treats as success, so if
                ' the procedure leaves it unchanged Lagre reports OK_00.
                Dim returkodeParam As New iDB2Parameter("returkode", CType(7, iDB2DbType)) With {.Direction = ParameterDirection.InputOutput, .Value = "22"}

                With cmd.Parameters
                    .Add(ordrenrParam)
                    .Add(kundenrParam)
                    .Add(ordredatoParam)
                    .Add(regnrParam)
                    .Add(selgernrParam)
                    .Add(ordretypeParam)
                    .Add(ordrekategoriParam)
                    .Add(salgskanalParam)
                    .Add(mvakodeParam)
                    .Add(betalingsmetodeParam)
                    .Add(salgstedParam)
                    .Add(innbytteregnrParam)
                    .Add(regnrinfoParam)
                    .Add(selgernavnParam)
                    .Add(ordrestatusParam)
                    .Add(bilprisParam)
                    .Add(engangsavgiftParam)
                    .Add(innbytteprisParam)
                    .Add(innbyttetakstParam)
                    .Add(blf3)
                    .Add(blf4)
                    .Add(blf5)
                    .Add(blf6)
                    .Add(blf7)
                    .Add(blf8)
                    .Add(behkodeParam)
                    .Add(returkodeParam)
                End With

                ' Output values are read only after the call returns. From here on they replace
                ' what the object sent, including the order number that the later SQL uses.
                cmd.ExecuteNonQuery()
                With Me
                    ' Each returned value is turned into text and trimmed, so a padded value such
                    ' as "ABC   " is stored as "ABC".
                    .Bilsalgsordrenr = ordrenrParam.Value.ToString.Trim
                    .Kundenr = kundenrParam.Value.ToString.Trim
                    .Ordredato = ordredatoParam.Value.ToString.Trim
                    .Registreringsnr = regnrParam.Value.ToString.Trim
                    .Selgernr = selgernrParam.Value.ToString.Trim
                    .Ordretype = ordretypeParam.Value.ToString.Trim
                    .Ordrekategori = ordrekategoriParam.Value.ToString.Trim
                    .Salgskanal = salgskanalParam.Value.ToString.Trim
                    .Momskode = mvakodeParam.Value.ToString.Trim
                    .Betalingsmetode = betalingsmetodeParam.Value.ToString.Trim
                    .Salgsted = salgstedParam.Value.ToString.Trim
                    .Innbytteregnr = innbytteregnrParam.Value.ToString.Trim
                    .Innbytte_info = regnrinfoParam.Value.ToString.Trim
                    .Selgernavn = selgernavnParam.Value.ToString.Trim
                    .Ordrestatus = ordrestatusParam.Value.ToString.Trim

                    .Bilpris = bilprisParam.Value.ToString.Trim
                    .Engangsavgift = engangsavgiftParam.Value.ToString.Trim
                    .Innbyttepris = innbytteprisParam.Value.ToString.Trim
                    .Innbyttetakst = innbyttetakstParam.Value.ToString.Trim

                End With


                ' The code is trimmed before matching. Any value not listed, such as "00", "53" or
                ' an empty string, falls to Case Else and becomes Generell_feil_99.
                Dim s As String = returkodeParam.Value.ToString.Trim
                Select Case s
                    Case "51"
                        result = BilOrdreDanningReturMelding.Ikke_funnet_51
                    Case "52"
                        result = BilOrdreDanningReturMelding.Ikke_tillatt_52
                    Case "55"
                        result = BilOrdreDanningReturMelding.Slettet_55

                    Case "61"
                        result = BilOrdreDanningReturMelding.Feil_i_ordrenummer_61
                    Case "62"
                        result = BilOrdreDanningReturMelding.Feil_i_kundenr_62
                    Case "63"
                        result = BilOrdreDanningReturMelding.Feil_i_ordredato_63
                    Case "64"
                        result = BilOrdreDanningReturMelding.Feil_i_registreringsnr_64
                    Case "65"
                        result = BilOrdreDanningReturMelding.Feil_i_selgernr_65
                    Case "66"
                        result = BilOrdreDanningReturMelding.Feil_i_ordretype_66
                    Case "67"
                        result = BilOrdreDanningReturMelding.Feil_i_fakturatype_67
                    Case "68"
                        result = BilOrdreDanningReturMelding.Feil_i_salgskanal_68
                    Case "69"
                        result = BilOrdreDanningReturMelding.Feil_i_mvakode_69
                    Case "70"
                        result = BilOrdreDanningReturMelding.Feil_i_betalingsmetode_70
                    Case "71"
                        result = BilOrdreDanningReturMelding.Feil_i_salgsted_71
                    Case "72"
                        result = BilOrdreDanningReturMelding.Feil_i_innbytteregnr_72
                    ' A returned "22" counts as success here, even though the enum also has
                    ' Ordre_ikke_funnet_22.
                    Case "22"
                        result = BilOrdreDanningReturMelding.OK_00
                    Case Else

                        result = BilOrdreDanningReturMelding.Generell_feil_99
                End Select

                ' The info row belongs to a saved order, so a refused order writes none and
                ' returns its code.
                If result <> BilOrdreDanningReturMelding.OK_00 Then Return result
                ' The Sql_Write_Lib prefix picks the library holding BILFAKTINF. If the returned
                ' order number is empty or not numeric, CInt throws below, after the procedure has
                ' already run, and no info row is written.
                BilsalgsordreInfofilen = SystemSettings.Sql_Write_Lib & ".BILFAKTINF"
                ' CInt converts the returned order number, so "00123" is looked up and stored as
                ' 123.
                readCmd = "select * from " & BilsalgsordreInfofilen & " where bfonr='" & CInt(Bilsalgsordrenr) & "'"
                cmd.CommandText = readCmd
                ' Reading one row is enough. Any match means the order already has an info row, so
                ' NewOrder becomes False and the write is an update.
                Dim rs As iDB2DataReader = cmd.ExecuteReader()
                Dim NewOrder As Boolean
                NewOrder = True
                If rs.Read Then
                    NewOrder = False
                End If
                ' The reader is closed here so the same command is free to run the write below.
                rs.Close()
                rs = Nothing
                Dim sqlSetning As String
                sqlSetning = ""
                If NewOrder Then
                    ' A new row gets the invoice number, the payment code, the department text,
                    ' the invoice date and an empty status. Single quotes in text values are
                    ' doubled so they stay inside the SQL literals. The order number is written as
                    ' CInt's result, matching the lookup.
                    sqlSetning = "insert into " & BilsalgsordreInfofilen & " (bfonr,bffnr,bfstatus,bfbetmet,bfavdtxt,bffakdat) values ('" & CInt(Bilsalgsordrenr) & "','" & Replace(Fakturanr, "'", "''") & "','','" & Replace(Betalingskode, "'", "''") & "','" & Replace(Avdelingstekst, "'", "''") & "','" & Fakturadato.ToShortDateString.Replace("-", ".").Replace("/", ".") & "')"
                Else
                    ' An existing row keeps its invoice number and status; only the payment code,
                    ' department text and invoice date are replaced. The date comes from
                    ' ToShortDateString, so its field order follows the current culture, and any -
                    ' or / separator becomes a dot.
                    sqlSetning = "update " & BilsalgsordreInfofilen & " set bfbetmet='" & Replace(Betalingskode, "'", "''") & "', bfavdtxt='" & Replace(Avdelingstekst, "'", "''") & "', bffakdat='" & Fakturadato.ToShortDateString.Replace("-", ".").Replace("/", ".") & "' where bfonr='" & CInt(Bilsalgsordrenr) & "'"
                End If
                cmd.CommandText = sqlSetning
                cmd.ExecuteNonQuery()
            End Using

            ' Only OK_00 reaches this point, since every other code has already been returned.
            Return result
        End Function

    End Class
End Class
End Namespace
