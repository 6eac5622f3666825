' Sends a car sales order through the iSeries procedure ixnera.dbp209CL, copies the values the
' procedure returns onto the order object, and turns its two-digit return code into a
' BilOrdreDanningReturMelding. Oppdater then makes sure BILFAKTINF in the write library has a row
' for the order, either inserting one or updating its payment code, department text and invoice
' date. LagreFakturanrPaaOrdre writes an invoice number onto that existing row. HentSumLinje reads
' the order's sum line from BDET and works out a VAT amount from it. All three methods run on the
' given server's connection and bind their values through LeggTilVerdi.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Linq
Imports IBM.Data.DB2.iSeries


Namespace Fakturering
Partial Public Class BilFakturering


    Partial Public Class BilOrdre

        ''' <summary>
        ''' Runs the procedure, refreshes the order's fields from its output, then inserts or
        ''' updates the BILFAKTINF row. The returned value reflects only the procedure's return
        ''' code, and the BILFAKTINF write happens whatever that code was. Nothing here catches
        ''' database errors, so they reach the caller as exceptions rather than as a return value.
        ''' </summary>
        Public Function Oppdater(ByVal server As Iseries.Server) As BilOrdreDanningReturMelding
            Dim ReturMelding As BilOrdreDanningReturMelding
            ReturMelding = BilOrdreDanningReturMelding.OK_00
            ' One command object serves the procedure call, the existence lookup and the write in
            ' turn, so its text and parameters are replaced between the steps.
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                Dim unikselect As String
                Dim Nyoppføring As Boolean
                Dim sokString As String
                cmd.Connection = server.Connection
                ' The call has 27 positional placeholders, bound by position to the 27 parameters
                ' added in the Add list below. A new parameter must take the same place in both
                ' this text and that list.
                cmd.CommandText = "call ixnera.dbp209CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Every parameter is InputOutput, so the procedure can read the order's current
                ' values and also send back new ones, which are copied onto the object after the
                ' call.
                Dim ordrenr As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With ordrenr
                    .Direction = ParameterDirection.InputOutput
                    .Value = Bilsalgsordrenr
                End With
                Dim kundenrp As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With kundenrp
                    .Direction = ParameterDirection.InputOutput
                    .Value = Kundenr
                End With
                Dim ordredatoP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordredato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With ordredatoP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Ordredato
                End With
                Dim regnrp As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("regnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With regnrp
                    .Direction = ParameterDirection.InputOutput
                    .Value = Registreringsnr
                End With
                Dim selgernrP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("selgernr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With selgernrP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Selgernr
                End With
                Dim ordretypeP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordretype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With ordretypeP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Ordretype
                End With
                Dim ordrekategoriP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordrekategori", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With ordrekategoriP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Ordrekategori
                End With
                Dim salgskanalP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With salgskanalP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Salgskanal

                End With
                Dim mvakode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("mvakode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With mvakode
                    .Direction = ParameterDirection.InputOutput
                    .Value = Momskode

                End With
                Dim betalingsmetodeP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("betalingsmetode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With betalingsmetodeP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Betalingsmetode

                End With
                Dim salgstedP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("salgsted", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With salgstedP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Salgsted

                End With
                Dim innbytteregnrP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("innbytteregnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With innbytteregnrP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Innbytteregnr

                End With
                ' The info, seller name and status parameters, like belopfelt3 to belopfelt8
                ' further down, go in empty and serve only to carry output. Of these, only the
                ' first three are read back.
                Dim regnsinfo As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("regnrinfo", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With regnsinfo
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim selgernavnP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("selgernavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With selgernavnP
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim ordrestatusP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordrestatus", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With ordrestatusP
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim bilprisP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("bilpris", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With bilprisP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Bilpris

                End With
                Dim engangsavgiftP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("engangsavgift", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With engangsavgiftP
                    .Direction = ParameterDirection.InputOutput
                    .Value = Engangsavgift

                End With
                Dim belop1 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop1
                    .Direction = ParameterDirection.InputOutput
                    .Value = Innbyttepris

                End With
                Dim belop2 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop2
                    .Direction = ParameterDirection.InputOutput
                    .Value = Innbyttetakst


                End With
                Dim belop3 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt3", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop3
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim belop4 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt4", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop4
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim belop5 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt5", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop5
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim belop6 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt6", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop6
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim belop7 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt7", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop7
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                Dim belop8 As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("belopfelt8", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With belop8
                    .Direction = ParameterDirection.InputOutput
                    .Value = ""

                End With
                ' The processing code starts at "00" and the return code at "21", which is the
                ' code later treated as success.
                Dim behandlingskode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("behkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With behandlingskode
                    .Direction = ParameterDirection.InputOutput
                    .Value = "00"

                End With
                Dim returkodeP As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Numeric)
                With returkodeP
                    .Direction = ParameterDirection.InputOutput
                    .Value = "21"

                End With


                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(kundenrp)
                    .Add(ordredatoP)
                    .Add(regnrp)
                    .Add(selgernrP)
                    .Add(ordretypeP)
                    .Add(ordrekategoriP)
                    .Add(salgskanalP)
                    .Add(mvakode)
                    .Add(betalingsmetodeP)
                    .Add(salgstedP)
                    .Add(innbytteregnrP)
                    .Add(regnsinfo)
                    .Add(selgernavnP)
                    .Add(ordrestatusP)
                    .Add(bilprisP)
                    .Add(engangsavgiftP)
                    .Add(belop1)
                    .Add(belop2)
                    .Add(belop3)
                    .Add(belop4)
                    .Add(belop5)
                    .Add(belop6)
                    .Add(belop7)
                    .Add(belop8)
                    .Add(behandlingskode)
                    .Add(returkodeP)

                End With
                cmd.ExecuteNonQuery()
                ' Each output is turned into text and trimmed, so any padding from the procedure
                ' is dropped, and a DBNull output becomes an empty string. The order number and
                ' belopfelt3 to belopfelt8 are not read back.
                With Me
                    .Kundenr = kundenrp.Value.ToString.Trim
                    .Ordredato = ordredatoP.Value.ToString.Trim
                    .Registreringsnr = regnrp.Value.ToString.Trim
                    .Selgernr = selgernrP.Value.ToString.Trim
                    .Ordretype = ordretypeP.Value.ToString.Trim
                    .Ordrekategori = ordrekategoriP.Value.ToString.Trim
                    .Salgskanal = salgskanalP.Value.ToString.Trim
                    .Momskode = mvakode.Value.ToString.Trim
                    .Betalingsmetode = betalingsmetodeP.Value.ToString.Trim
                    .Salgsted = salgstedP.Value.ToString.Trim
                    .Innbytteregnr = innbytteregnrP.Value.ToString.Trim
                    .Innbytte_info = regnsinfo.Value.ToString.Trim
                    .Selgernavn = selgernavnP.Value.ToString.Trim
                    .Ordrestatus = ordrestatusP.Value.ToString.Trim
                    .Bilpris = bilprisP.Value.ToString.Trim
                    .Engangsavgift = engangsavgiftP.Value.ToString.Trim
                    .Innbyttepris = belop1.Value.ToString.Trim
                    .Innbyttetakst = belop2.Value.ToString.Trim
                End With
                ' For example, "64" becomes Feil_i_registreringsnr_64 and "21" becomes OK_00. Any
                ' code that is not listed, including "00", becomes Generell_feil_99.
                Dim returverdi As String = returkodeP.Value.ToString.Trim
                Select Case returverdi
                    Case "51"
                        ReturMelding = BilOrdreDanningReturMelding.Ikke_funnet_51
                    Case "52"
                        ReturMelding = BilOrdreDanningReturMelding.Ikke_tillatt_52
                    Case "55"
                        ReturMelding = BilOrdreDanningReturMelding.Slettet_55
                    Case "61"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_ordrenummer_61
                    Case "62"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_kundenr_62
                    Case "63"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_ordredato_63
                    Case "64"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_registreringsnr_64
                    Case "65"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_selgernr_65
                    Case "66"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_ordretype_66
                    Case "67"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_fakturatype_67
                    Case "68"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_salgskanal_68
                    Case "69"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_mvakode_69
                    Case "70"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_betalingsmetode_70
                    Case "71"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_salgsted_71
                    Case "72"
                        ReturMelding = BilOrdreDanningReturMelding.Feil_i_innbytteregnr_72
                    Case "21" 'Det viser seg at returkoden 21 betyr OK. Mens 00 betyr noe annet... 
                        ReturMelding = BilOrdreDanningReturMelding.OK_00

                    Case Else
                        ReturMelding = BilOrdreDanningReturMelding.Generell_feil_99
                End Select

                ' The lookup on bfonr decides whether the order's BILFAKTINF row is inserted or
                ' updated.
                unikselect = SystemSettings.Sql_Write_Lib + ".BILFAKTINF"
                sokString = "select * from " + unikselect + " where bfonr=?"
                cmd.CommandText = sokString
                cmd.Parameters.Clear()
                ' CInt followed by CStr normalises the order number, so "000457" becomes "457" and
                ' the key matches however the number is padded. An order number that is not
                ' numeric throws here.
                LeggTilVerdi(cmd, "bfonr", CStr(CInt(Bilsalgsordrenr)))
                Dim rs As iDB2DataReader = cmd.ExecuteReader
                ' Only whether a row exists matters. The reader is closed before the command is
                ' reused for the write.
                Nyoppføring = True
                If rs.Read Then
                    Nyoppføring = False
                End If
                rs.Close()
                rs = Nothing
                Dim oppdaterString As String
                oppdaterString = ""

                ' The parameters are cleared again because the lookup's bfonr would otherwise stay
                ' first in the positional list.
                cmd.Parameters.Clear()
                If Nyoppføring Then
                    ' A new row gets the invoice number and an empty status. The LeggTilVerdi
                    ' calls below follow the column order of the values list, skipping bfstatus,
                    ' which is a literal.
                    oppdaterString = "insert into " + unikselect + " (bfonr,bffnr,bfstatus,bfbetmet,bfavdtxt,bffakdat) values (?,?,'',?,?,?)"
                    LeggTilVerdi(cmd, "bfonr", CStr(CInt(Bilsalgsordrenr)))
                    LeggTilVerdi(cmd, "bffnr", Fakturanr)
                    LeggTilVerdi(cmd, "bfbetmet", Betalingskode)
                    LeggTilVerdi(cmd, "bfavdtxt", Avdelingstekst)
                    ' The date is written as day.month.year, whatever the machine's culture.
                    LeggTilVerdi(cmd, "bffakdat", Fakturadato.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture))
                Else
                    ' An existing row keeps its bffnr and bfstatus, and only the payment code,
                    ' department text and invoice date change. bfonr is added last because its
                    ' placeholder comes last.
                    oppdaterString = "update " + unikselect + " set bfbetmet=?, bfavdtxt=?, bffakdat=? where bfonr=?"
                    LeggTilVerdi(cmd, "bfbetmet", Betalingskode)
                    LeggTilVerdi(cmd, "bfavdtxt", Avdelingstekst)
                    LeggTilVerdi(cmd, "bffakdat", Fakturadato.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    LeggTilVerdi(cmd, "bfonr", CStr(CInt(Bilsalgsordrenr)))
                End If
                cmd.CommandText = oppdaterString
                cmd.ExecuteNonQuery()

            End Using

            Return ReturMelding
        End Function

        ''' <summary>
        ''' Adds a parameter with a name and value but no database type. Because the SQL uses ?
        ''' markers, the order of the calls is what matches values to columns. A Nothing value is
        ''' sent as an empty string.
        ''' </summary>
        Private Shared Sub LeggTilVerdi(ByVal cmd As IBM.Data.DB2.iSeries.iDB2Command, ByVal navn As String, ByVal verdi As Object)
            Dim p As New IBM.Data.DB2.iSeries.iDB2Parameter()
            p.ParameterName = navn
            p.Value = If(verdi, CObj(""))
            cmd.Parameters.Add(p)
        End Sub

        ''' <summary>
        ''' Writes the given invoice number onto the order's BILFAKTINF row. If Oppdater has not yet
        ''' created that row, the update matches nothing and no row is added.
        ''' </summary>
        Public Sub LagreFakturanrPaaOrdre(ByVal fakturanr As String, ByVal server As Iseries.Server)
            Dim unikSelect As String
            unikSelect = SystemSettings.Sql_Write_Lib + ".BILFAKTINF"


            Using cmd2 As New IBM.Data.DB2.iSeries.iDB2Command
                cmd2.Connection = server.Connection
                cmd2.CommandText = "update " + unikSelect + " set bffnr=? where bfonr=?"
                LeggTilVerdi(cmd2, "bffnr", fakturanr)
                LeggTilVerdi(cmd2, "bfonr", CStr(CInt(Bilsalgsordrenr)))
                cmd2.ExecuteNonQuery()

            End Using

        End Sub
        ''' <summary>
        ''' Reads the order's sum line from BDET (qltpfb 'SM', qrecfb 'S', qkodfb other than 'U')
        ''' and fills a SumLinje with its amounts as text plus a derived VAT amount. With an empty
        ''' order number or no matching row, the new SumLinje comes back without any of these values
        ''' set.
        ''' </summary>
        Public Function HentSumLinje(server As Iseries.Server) As SumLinje
            Dim unikselect As String
            Dim SumLinje As New SumLinje

            unikselect = SystemSettings.LibPath + ".BDET" + Chr(34)
            If Not Bilsalgsordrenr = "" Then
                Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                    With cmd
                        ' The column aliases let the reader below look up fields by readable names
                        ' instead of the raw BDET column names.
                        .CommandText = "select qonrfb ordrenr,qseqfb sekvensnr,qlinfb linjenr, qntofb netto,qmvbfb mva,qtotfb total,qgrlfb mvagrunnlag, qorefb oreavrunding,qfgrfb faktiskmvagrunnlag from " + unikselect + " where qonrfb=? and qkodfb <> 'U' and qltpfb='SM' and qrecfb='S'"

                    End With
                    ' The order number is bound as a Decimal here, unlike the normalised text form
                    ' used for BILFAKTINF.
                    LeggTilVerdi(cmd, "qonrfb", CDec(Bilsalgsordrenr))
                    cmd.Connection = server.Connection


                    Dim rs As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader()

                    ' Only the first matching row is used.
                    If rs.Read Then
                        With SumLinje
                            .Faktisk_Mvagrunnlag = rs("faktiskmvagrunnlag").ToString
                            .Linjenr = rs("linjenr").ToString
                            .Netto = rs("netto").ToString
                            .Ordrenr = rs("ordrenr").ToString
                            .Oresavrunding = rs("oreavrunding").ToString
                            .Sekvensnr = rs("sekvensnr").ToString
                            ' The total is parsed and printed again, so it takes the current
                            ' culture's number format. It throws, as does the VAT basis parse
                            ' below, if the column text is not a number in that culture.
                            .Total = CStr(CDec(rs("total").ToString))
                            ' The VAT is the basis times 1.25 minus the basis, which is 25 percent
                            ' of the basis. It is computed in Double and rounded to two decimals
                            ' with Math.Round's default round-half-to-even rule, so a basis of
                            ' 1000 gives 1250 - 1000 = 250.
                            Dim Mvabelop As Decimal = CDec(System.Math.Round(Convert.ToDouble(CDec(.Faktisk_Mvagrunnlag)) * 1.25 - Convert.ToDouble(CDec(.Faktisk_Mvagrunnlag)), 2))
                            Dim MvabelopTekst As String
                            MvabelopTekst = Mvabelop.ToString
                            ' A whole amount prints without a decimal separator, so ",00" is
                            ' appended and 250 becomes "250,00". An amount such as 250.5 keeps its
                            ' single decimal and gets nothing appended.
                            If MvabelopTekst.Replace(".", ",").Contains(",") = False Then
                                MvabelopTekst += ",00"
                            End If
                            .Mvabelop = MvabelopTekst
                        End With

                    End If
                    rs.Close()
                    rs = Nothing

                End Using
            End If
            Return SumLinje

        End Function
    End Class

End Class
End Namespace
