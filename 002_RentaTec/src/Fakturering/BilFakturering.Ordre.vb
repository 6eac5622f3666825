' Reads, looks up, deletes and cancels a car sales order on an IBM i server through the iDB2
' provider, and declares plain holders for an order's text, sum, amount and status lines. Hent and
' KansellerOrdre call the same program dbp209CL with 27 positional InputOutput parameters. Hent
' sends the order number with blank fields and copies what comes back into this object's
' properties; KansellerOrdre sends most of those properties back with "21" in the return code
' slot. Both then read or delete the BILFAKTINF row whose bfonr is the order number after CInt,
' while FinnesOrdre and FinnFakturenr are shared lookups on ponrfb and SlettOrdre removes the
' order's BHEAD, BDET and BILFAKTINF rows. For KansellerOrdre to send stored values, Hent or the
' caller has to fill the properties first.
Imports RentaTec.Iseries
Imports System.Windows.Forms
Imports RentaTec.Skjemaer
Imports RentaTec.Libary
Imports iDB2 = IBM.Data.DB2.iSeries

Namespace Fakturering
    Partial Class BilFakturering

        Partial Class BilOrdre
            ''' <summary>
            ''' Fills this order from the server and reports the outcome as a
            ''' BilOrdreHentReturMelding. Bilsalgsordrenr must be set before the call. The dbp209CL
            ''' reply decides the return value, while the BILFAKTINF read afterwards only fills
            ''' Avdelingstekst, Betalingskode and Fakturadato. Database errors are not caught here
            ''' and reach the caller.
            ''' </summary>
            Function Hent(ByVal server As Iseries.Server) As BilOrdreHentReturMelding
                Dim returmelding_ As BilOrdreHentReturMelding
                ' In VB a Nothing string already compares equal to "", so the first test covers
                ' both cases. An unset order number returns Ordrenr_ikke_angitt_01 without
                ' touching the database.
                If Bilsalgsordrenr = "" OrElse Bilsalgsordrenr Is Nothing Then
                    Return BilOrdreHentReturMelding.Ordrenr_ikke_angitt_01
                End If
                ' Starting value only. The Select Case on the returned code below has a Case Else,
                ' so it replaces this on every path that gets that far.
                returmelding_ = BilOrdreHentReturMelding.OK_00

                ' Using disposes the command on every exit, including when a call throws. The
                ' connection comes from server and is neither opened nor closed here, so the
                ' caller controls its state.
                Using Kommando As New iDB2.iDB2Command
                    Dim ordrelest As String
                    Kommando.Connection = server.Connection
                    ' The 27 markers are filled in the order of the Add calls below, one marker
                    ' per parameter.
                    Kommando.CommandText = "call ixnera.dbp209CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    Dim p_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2VarChar)
                    ' Every parameter is InputOutput, so the program can write a value back into
                    ' any slot. The order number is the only real input in this call.
                    p_ordrenr.Direction = ParameterDirection.InputOutput
                    p_ordrenr.Value = Me.Bilsalgsordrenr

                    Dim p_kundenr As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2VarChar)
                    p_kundenr.Direction = ParameterDirection.InputOutput
                    ' The blank inputs from here on are slots for the program to fill. Their
                    ' returned values are copied into the properties after the call.
                    p_kundenr.Value = ""

                    Dim p_ordredato As New iDB2.iDB2Parameter("ordredato", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordredato.Direction = ParameterDirection.InputOutput
                    p_ordredato.Value = ""

                    Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2VarChar)
                    p_regnr.Direction = ParameterDirection.InputOutput
                    p_regnr.Value = ""

                    Dim p_selgernr As New iDB2.iDB2Parameter("selgernr", iDB2.iDB2DbType.iDB2VarChar)
                    p_selgernr.Direction = ParameterDirection.InputOutput
                    p_selgernr.Value = ""

                    Dim p_ordretype As New iDB2.iDB2Parameter("ordretype", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordretype.Direction = ParameterDirection.InputOutput
                    p_ordretype.Value = ""

                    Dim p_ordrekategori As New iDB2.iDB2Parameter("ordrekategori", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordrekategori.Direction = ParameterDirection.InputOutput
                    p_ordrekategori.Value = ""

                    Dim p_salgskanal As New iDB2.iDB2Parameter("salgskanal", iDB2.iDB2DbType.iDB2VarChar)
                    p_salgskanal.Direction = ParameterDirection.InputOutput
                    p_salgskanal.Value = ""

                    Dim p_mvakode As New iDB2.iDB2Parameter("mvakode", iDB2.iDB2DbType.iDB2VarChar)
                    p_mvakode.Direction = ParameterDirection.InputOutput
                    p_mvakode.Value = ""

                    Dim p_betalingsmetode As New iDB2.iDB2Parameter("betalingsmetode", iDB2.iDB2DbType.iDB2VarChar)
                    p_betalingsmetode.Direction = ParameterDirection.InputOutput
                    p_betalingsmetode.Value = ""

                    Dim p_salgsted As New iDB2.iDB2Parameter("salgsted", iDB2.iDB2DbType.iDB2VarChar)
                    p_salgsted.Direction = ParameterDirection.InputOutput
                    p_salgsted.Value = ""

                    Dim p_innbytteregnr As New iDB2.iDB2Parameter("innbytteregnr", iDB2.iDB2DbType.iDB2VarChar)
                    p_innbytteregnr.Direction = ParameterDirection.InputOutput
                    p_innbytteregnr.Value = ""

                    Dim p_regnrinfo As New iDB2.iDB2Parameter("regnrinfo", iDB2.iDB2DbType.iDB2VarChar)
                    p_regnrinfo.Direction = ParameterDirection.InputOutput
                    p_regnrinfo.Value = ""

                    Dim p_selgernavn As New iDB2.iDB2Parameter("selgernavn", iDB2.iDB2DbType.iDB2VarChar)
                    p_selgernavn.Direction = ParameterDirection.InputOutput
                    p_selgernavn.Value = ""

                    Dim p_ordrestatus As New iDB2.iDB2Parameter("ordrestatus", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordrestatus.Direction = ParameterDirection.InputOutput
                    p_ordrestatus.Value = ""

                    Dim p_bilpris As New iDB2.iDB2Parameter("bilpris", iDB2.iDB2DbType.iDB2VarChar)
                    p_bilpris.Direction = ParameterDirection.InputOutput
                    p_bilpris.Value = ""

                    Dim p_engangsavgift As New iDB2.iDB2Parameter("engangsavgift", iDB2.iDB2DbType.iDB2VarChar)
                    p_engangsavgift.Direction = ParameterDirection.InputOutput
                    p_engangsavgift.Value = ""

                    ' The slots named belopfelt1 and belopfelt2 are copied into Innbyttepris and
                    ' Innbyttetakst after the call.
                    Dim p_Innbyttepris As New iDB2.iDB2Parameter("belopfelt1", iDB2.iDB2DbType.iDB2VarChar)
                    p_Innbyttepris.Direction = ParameterDirection.InputOutput
                    p_Innbyttepris.Value = ""

                    Dim p_Innbyttetakst As New iDB2.iDB2Parameter("belopfelt2", iDB2.iDB2DbType.iDB2VarChar)
                    p_Innbyttetakst.Direction = ParameterDirection.InputOutput
                    p_Innbyttetakst.Value = ""

                    ' Slots belopfelt3 to belopfelt8 are sent blank, and nothing in this method
                    ' reads what the program writes into them.
                    Dim p3 As New iDB2.iDB2Parameter("belopfelt3", iDB2.iDB2DbType.iDB2VarChar)
                    p3.Direction = ParameterDirection.InputOutput
                    p3.Value = ""

                    Dim p4 As New iDB2.iDB2Parameter("belopfelt4", iDB2.iDB2DbType.iDB2VarChar)
                    p4.Direction = ParameterDirection.InputOutput
                    p4.Value = ""

                    Dim p5 As New iDB2.iDB2Parameter("belopfelt5", iDB2.iDB2DbType.iDB2VarChar)
                    p5.Direction = ParameterDirection.InputOutput
                    p5.Value = ""

                    Dim p6 As New iDB2.iDB2Parameter("belopfelt6", iDB2.iDB2DbType.iDB2VarChar)
                    p6.Direction = ParameterDirection.InputOutput
                    p6.Value = ""

                    Dim p7 As New iDB2.iDB2Parameter("belopfelt7", iDB2.iDB2DbType.iDB2VarChar)
                    p7.Direction = ParameterDirection.InputOutput
                    p7.Value = ""

                    Dim p8 As New iDB2.iDB2Parameter("belopfelt8", iDB2.iDB2DbType.iDB2VarChar)
                    p8.Direction = ParameterDirection.InputOutput
                    p8.Value = ""

                    Dim p_behkode As New iDB2.iDB2Parameter("behkode", iDB2.iDB2DbType.iDB2VarChar)
                    p_behkode.Direction = ParameterDirection.InputOutput
                    ' behkode goes in as "00" and returkode as "01". The program's reply in
                    ' returkode is what the Select Case below maps to a result. KansellerOrdre
                    ' sends the same behkode but a different return code.
                    p_behkode.Value = "00"

                    Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2VarChar)
                    p_returkode.Direction = ParameterDirection.InputOutput
                    p_returkode.Value = "01"

                    ' The Add order is the program's parameter order, so inserting or moving one
                    ' entry shifts every later field into the wrong slot. KansellerOrdre adds the
                    ' same list and must stay in step with this one.
                    With Kommando.Parameters
                        .Add(p_ordrenr)
                        .Add(p_kundenr)
                        .Add(p_ordredato)
                        .Add(p_regnr)
                        .Add(p_selgernr)
                        .Add(p_ordretype)
                        .Add(p_ordrekategori)
                        .Add(p_salgskanal)
                        .Add(p_mvakode)
                        .Add(p_betalingsmetode)
                        .Add(p_salgsted)
                        .Add(p_innbytteregnr)
                        .Add(p_regnrinfo)
                        .Add(p_selgernavn)
                        .Add(p_ordrestatus)
                        .Add(p_bilpris)
                        .Add(p_engangsavgift)
                        .Add(p_Innbyttepris)
                        .Add(p_Innbyttetakst)
                        .Add(p3)
                        .Add(p4)
                        .Add(p5)
                        .Add(p6)
                        .Add(p7)
                        .Add(p8)
                        .Add(p_behkode)
                        .Add(p_returkode)
                    End With
                    ' The call's own return value is not used; all results come back through the
                    ' parameter values read next. If the call throws, no property has been changed
                    ' yet.
                    Kommando.ExecuteNonQuery()
                    ' Copies 18 returned fields, trimmed of padding, and a DBNull value becomes ""
                    ' through ToString. The copy happens whatever code comes back, so after a
                    ' not-found reply the properties hold whatever the program left in the slots.
                    With Me
                        .Kundenr = p_kundenr.Value.ToString.Trim
                        .Ordredato = p_ordredato.Value.ToString.Trim
                        .Registreringsnr = p_regnr.Value.ToString.Trim
                        .Selgernr = p_selgernr.Value.ToString.Trim
                        .Ordretype = p_ordretype.Value.ToString.Trim
                        .Ordrekategori = p_ordrekategori.Value.ToString.Trim
                        .Salgskanal = p_salgskanal.Value.ToString.Trim
                        ' Momskode takes the slot named mvakode, and Innbytte_info further down
                        ' takes the slot named regnrinfo.
                        .Momskode = p_mvakode.Value.ToString.Trim
                        .Betalingsmetode = p_betalingsmetode.Value.ToString.Trim
                        .Salgsted = p_salgsted.Value.ToString.Trim
                        .Innbytteregnr = p_innbytteregnr.Value.ToString.Trim
                        .Innbytte_info = p_regnrinfo.Value.ToString.Trim
                        .Selgernavn = p_selgernavn.Value.ToString.Trim
                        .Ordrestatus = p_ordrestatus.Value.ToString.Trim
                        .Bilpris = p_bilpris.Value.ToString.Trim
                        .Engangsavgift = p_engangsavgift.Value.ToString.Trim
                        .Innbyttepris = p_Innbyttepris.Value.ToString.Trim
                        .Innbyttetakst = p_Innbyttetakst.Value.ToString.Trim
                    End With
                    ' Maps the reply: "00" gives OK_00, while "51", "52" and "55" each get their
                    ' own result. "61" gives the same Ordrenr_ikke_angitt_01 as an empty order
                    ' number. Any other reply, including an untouched "01", gives
                    ' Generell_feil_99.
                    Dim str As String = p_returkode.Value.ToString.Trim
                    Select Case str
                        Case "51"
                            returmelding_ = BilOrdreHentReturMelding.Ikke_funnet_51
                        Case "52"
                            returmelding_ = BilOrdreHentReturMelding.Ikke_tillatt_52
                        Case "55"
                            returmelding_ = BilOrdreHentReturMelding.Slettet_55
                        Case "61"
                            returmelding_ = BilOrdreHentReturMelding.Ordrenr_ikke_angitt_01
                        Case "00"
                            returmelding_ = BilOrdreHentReturMelding.OK_00
                        Case Else
                            returmelding_ = BilOrdreHentReturMelding.Generell_feil_99
                    End Select
                    ' The BILFAKTINF read runs whatever the return code was. It uses the
                    ' Sql_Write_Lib library, not the LibPath library used for BHEAD, BHHD and
                    ' BDET.
                    ordrelest = SystemSettings.Sql_Write_Lib & ".BILFAKTINF"
                    ' CInt turns the order number into an integer, so "000123" is compared as
                    ' '123'. A non-numeric order number throws here, after the properties were
                    ' already filled from the program call.
                    Kommando.CommandText = "select * from " & ordrelest & " where bfonr='" & CInt(Bilsalgsordrenr) & "'"
                    Dim dr As iDB2.iDB2DataReader
                    dr = Kommando.ExecuteReader

                    ' Only the first matching row is read. With no row, Avdelingstekst,
                    ' Betalingskode and Fakturadato keep whatever they held before the call.
                    If dr.Read() Then
                        Avdelingstekst = dr("bfavdtxt").ToString.Trim
                        Betalingskode = dr("bfbetmet").ToString.Trim
                        ' A null bffakdat sets Fakturadato to the current date and time, so an
                        ' order with no stored invoice date shows as invoiced now.
                        If IsDBNull(dr("bffakdat")) Then
                            Fakturadato = Date.Now
                        Else
                            Fakturadato = CDate(dr("bffakdat"))
                        End If
                    End If
                    ' The reader is closed inside the Using block, before the command is disposed.
                    dr.Close()
                    dr = Nothing
                End Using

                Return returmelding_
            End Function
            ''' <summary>
            ''' Returns True when at least one BHEAD row has ponrfb equal to ordrenr. The order
            ''' number is bound as given, without the CInt step used for bfonr, so its form must
            ''' match what BHEAD stores.
            ''' </summary>
            Shared Function FinnesOrdre(ByVal ordrenr As String, ByVal server As Iseries.Server) As Boolean
                Dim returnvalue As Boolean = False

                Dim bhead As String = SystemSettings.LibPath & ".BHEAD"""
                Using Kommando As New iDB2.iDB2Command
                    ' The ? marker is filled from the single parameter added next, so ordrenr is
                    ' sent as a value and is not pasted into the SQL text.
                    Kommando.CommandText = "select * from " & bhead & " where ponrfb=?"
                    Kommando.Parameters.AddWithValue("ponrfb", ordrenr)
                    Kommando.Connection = server.Connection
                    Dim dr As iDB2.iDB2DataReader
                    dr = Kommando.ExecuteReader
                    ' One Read is enough to prove a row exists; any further rows are dropped when
                    ' the reader closes.
                    If dr.Read Then
                        returnvalue = True
                    End If
                    dr.Close()
                    dr = Nothing
                End Using
                Return returnvalue
            End Function
            ''' <summary>
            ''' Returns the trimmed pfnrfb of a BHHD row whose ponrfb equals ordrenr, or "" when
            ''' none matches. The table here is BHHD even though the variable is named bhead.
            ''' </summary>
            Shared Function FinnFakturenr(ByVal ordrenr As String, ByVal server As Iseries.Server) As String
                Dim returnvalue As String = ""
                Dim bhead As String = SystemSettings.LibPath & ".BHHD"""
                Using Kommando As New iDB2.iDB2Command
                    Kommando.CommandText = "select pfnrfb from " & bhead & " where ponrfb=?"
                    Kommando.Parameters.AddWithValue("ponrfb", ordrenr)
                    Kommando.Connection = server.Connection
                    Dim dr As iDB2.iDB2DataReader
                    dr = Kommando.ExecuteReader
                    If dr.Read Then
                        ' With several matching rows, the first one the server returns wins. The
                        ' query has no ORDER BY, so this code does not fix which row that is.
                        returnvalue = dr("pfnrfb").ToString.Trim
                    End If
                    dr.Close()
                    dr = Nothing
                End Using
                Return returnvalue
            End Function
            ''' <summary>
            ''' Deletes this order's rows from BHEAD, BDET and BILFAKTINF, in that order, using
            ''' Bilsalgsordrenr, without calling dbp209CL as KansellerOrdre does. Nothing here
            ''' groups the three deletes. An exception from one leaves the earlier deletes done and
            ''' skips the later ones.
            ''' </summary>
            Sub SlettOrdre(ByVal server As Iseries.Server)
                Dim bhead As String = SystemSettings.LibPath & ".BHEAD"""
                Dim bdet As String = SystemSettings.LibPath & ".BDET"""
                Dim belopfakta As String = SystemSettings.Sql_Write_Lib & ".BILFAKTINF"
                Using Kommando As New iDB2.iDB2Command

                    Dim sqlstmt_bhead_cancel As String
                    Dim sqlstmt_bdet_cancel As String
                    Dim sqlstmt_belopfakta_cancel As String


                    ' BHEAD is matched on ponrfb and BDET on qonrfb. Both compare with the order
                    ' number exactly as held in Bilsalgsordrenr, leading zeros included.
                    sqlstmt_bhead_cancel = "delete from " & bhead & " where ponrfb=?"
                    sqlstmt_bdet_cancel = "delete from " & bdet & " where qonrfb=?"


                    Kommando.Connection = server.Connection
                    ' One parameter serves all three statements, since each has a single ? marker.
                    ' Only its value is changed before the last delete.
                    Kommando.Parameters.AddWithValue("ordrenr", Bilsalgsordrenr)

                    Kommando.CommandText = sqlstmt_bhead_cancel
                    ' The header delete runs before the detail delete. If it throws, both the BDET
                    ' and the BILFAKTINF rows stay.
                    Kommando.ExecuteNonQuery()
                    Kommando.CommandText = sqlstmt_bdet_cancel
                    Kommando.ExecuteNonQuery()


                    ' bfonr holds the order number as CInt gives it, as Hent and KansellerOrdre
                    ' compare it, without leading zeros.
                    Kommando.Parameters("ordrenr").Value = CStr(CInt(Bilsalgsordrenr))
                    ' Unlike Hent and KansellerOrdre, this delete binds bfonr through the
                    ' parameter instead of building it into the SQL text.
                    sqlstmt_belopfakta_cancel = "delete from " & belopfakta & " where bfonr=?"
                    Kommando.CommandText = sqlstmt_belopfakta_cancel
                    Kommando.ExecuteNonQuery()

                End Using

            End Sub
            ''' <summary>
            ''' Sends the order back through dbp209CL with "21" in the return code position, then
            ''' deletes its BILFAKTINF rows. Most inputs come from this object's properties, so the
            ''' program receives whatever Hent or the caller left in them. Any other code back throws,
            ''' and the rows stay.
            ''' </summary>
            Sub KansellerOrdre(ByVal server As Iseries.Server)
                Dim returmelding_ As BilOrdreDanningReturMelding
                returmelding_ = BilOrdreDanningReturMelding.OK_00


                ' Same layout as in Hent: the same program, 27 InputOutput parameters and the same
                ' Add order. The inputs are taken from properties instead of being left blank.
                Using Kommando As New iDB2.iDB2Command


                    Kommando.Connection = server.Connection
                    Kommando.CommandText = "call ixnera.dbp209CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    Dim p_ordrenr As New iDB2.iDB2Parameter("ordrenr", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordrenr.Direction = ParameterDirection.InputOutput
                    ' The order number and the eleven fields after it come from properties, which
                    ' Hent stores trimmed. An object never filled by Hent or the caller sends
                    ' whatever those properties hold.
                    p_ordrenr.Value = Me.Bilsalgsordrenr

                    Dim p_kundenr As New iDB2.iDB2Parameter("kundenr", iDB2.iDB2DbType.iDB2VarChar)
                    p_kundenr.Direction = ParameterDirection.InputOutput
                    p_kundenr.Value = Me.Kundenr

                    Dim p_ordredato As New iDB2.iDB2Parameter("ordredato", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordredato.Direction = ParameterDirection.InputOutput
                    p_ordredato.Value = Me.Ordredato

                    Dim p_regnr As New iDB2.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2VarChar)
                    p_regnr.Direction = ParameterDirection.InputOutput
                    p_regnr.Value = Me.Registreringsnr

                    Dim p_selgernr As New iDB2.iDB2Parameter("selgernr", iDB2.iDB2DbType.iDB2VarChar)
                    p_selgernr.Direction = ParameterDirection.InputOutput
                    p_selgernr.Value = Me.Selgernr

                    Dim p_ordretype As New iDB2.iDB2Parameter("ordretype", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordretype.Direction = ParameterDirection.InputOutput
                    p_ordretype.Value = Me.Ordretype

                    Dim p_ordrekategori As New iDB2.iDB2Parameter("ordrekategori", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordrekategori.Direction = ParameterDirection.InputOutput
                    p_ordrekategori.Value = Me.Ordrekategori

                    Dim p_salgskanal As New iDB2.iDB2Parameter("salgskanal", iDB2.iDB2DbType.iDB2VarChar)
                    p_salgskanal.Direction = ParameterDirection.InputOutput
                    p_salgskanal.Value = Me.Salgskanal

                    Dim p_mvakode As New iDB2.iDB2Parameter("mvakode", iDB2.iDB2DbType.iDB2VarChar)
                    p_mvakode.Direction = ParameterDirection.InputOutput
                    p_mvakode.Value = Me.Momskode

                    Dim p_betalingsmetode As New iDB2.iDB2Parameter("betalingsmetode", iDB2.iDB2DbType.iDB2VarChar)
                    p_betalingsmetode.Direction = ParameterDirection.InputOutput
                    p_betalingsmetode.Value = Me.Betalingsmetode

                    Dim p_salgsted As New iDB2.iDB2Parameter("salgsted", iDB2.iDB2DbType.iDB2VarChar)
                    p_salgsted.Direction = ParameterDirection.InputOutput
                    p_salgsted.Value = Me.Salgsted

                    Dim p_innbytteregnr As New iDB2.iDB2Parameter("innbytteregnr", iDB2.iDB2DbType.iDB2VarChar)
                    p_innbytteregnr.Direction = ParameterDirection.InputOutput
                    p_innbytteregnr.Value = Me.Innbytteregnr


                    Dim p_regnrinfo As New iDB2.iDB2Parameter("regnrinfo", iDB2.iDB2DbType.iDB2VarChar)
                    p_regnrinfo.Direction = ParameterDirection.InputOutput
                    ' regnrinfo, selgernavn and ordrestatus are sent blank, although Hent reads
                    ' them into Innbytte_info, Selgernavn and Ordrestatus. Those three properties
                    ' never reach the program from here.
                    p_regnrinfo.Value = ""

                    Dim p_selgernavn As New iDB2.iDB2Parameter("selgernavn", iDB2.iDB2DbType.iDB2VarChar)
                    p_selgernavn.Direction = ParameterDirection.InputOutput
                    p_selgernavn.Value = ""

                    Dim p_ordrestatus As New iDB2.iDB2Parameter("ordrestatus", iDB2.iDB2DbType.iDB2VarChar)
                    p_ordrestatus.Direction = ParameterDirection.InputOutput
                    p_ordrestatus.Value = ""

                    Dim p_bilpris As New iDB2.iDB2Parameter("bilpris", iDB2.iDB2DbType.iDB2VarChar)
                    p_bilpris.Direction = ParameterDirection.InputOutput
                    ' The four amount slots go back as the text Hent received, with no numeric
                    ' conversion in between.
                    p_bilpris.Value = Me.Bilpris

                    Dim p_engangsavgift As New iDB2.iDB2Parameter("engangsavgift", iDB2.iDB2DbType.iDB2VarChar)
                    p_engangsavgift.Direction = ParameterDirection.InputOutput
                    p_engangsavgift.Value = Me.Engangsavgift

                    Dim p_Innbyttepris As New iDB2.iDB2Parameter("belopfelt1", iDB2.iDB2DbType.iDB2VarChar)
                    p_Innbyttepris.Direction = ParameterDirection.InputOutput
                    p_Innbyttepris.Value = Me.Innbyttepris

                    Dim p_Innbyttetakst As New iDB2.iDB2Parameter("belopfelt2", iDB2.iDB2DbType.iDB2VarChar)
                    p_Innbyttetakst.Direction = ParameterDirection.InputOutput
                    p_Innbyttetakst.Value = Me.Innbyttetakst


                    Dim p_o3 As New iDB2.iDB2Parameter("belopfelt3", iDB2.iDB2DbType.iDB2VarChar)
                    p_o3.Direction = ParameterDirection.InputOutput
                    ' belopfelt3 to belopfelt8 stay blank, matching Hent.
                    p_o3.Value = ""

                    Dim p_o4 As New iDB2.iDB2Parameter("belopfelt4", iDB2.iDB2DbType.iDB2VarChar)
                    p_o4.Direction = ParameterDirection.InputOutput
                    p_o4.Value = ""

                    Dim p_o5 As New iDB2.iDB2Parameter("belopfelt5", iDB2.iDB2DbType.iDB2VarChar)
                    p_o5.Direction = ParameterDirection.InputOutput
                    p_o5.Value = ""

                    Dim p_o6 As New iDB2.iDB2Parameter("belopfelt6", iDB2.iDB2DbType.iDB2VarChar)
                    p_o6.Direction = ParameterDirection.InputOutput
                    p_o6.Value = ""

                    Dim p_o7 As New iDB2.iDB2Parameter("belopfelt7", iDB2.iDB2DbType.iDB2VarChar)
                    p_o7.Direction = ParameterDirection.InputOutput
                    p_o7.Value = ""

                    Dim p_o8 As New iDB2.iDB2Parameter("belopfelt8", iDB2.iDB2DbType.iDB2VarChar)
                    p_o8.Direction = ParameterDirection.InputOutput
                    p_o8.Value = ""

                    'hack kansellering 08.06.2015
                    Dim p_behkode As New iDB2.iDB2Parameter("behkode", iDB2.iDB2DbType.iDB2VarChar)
                    p_behkode.Direction = ParameterDirection.InputOutput
                    ' Same behkode as Hent. The two calls differ in the return code sent and in
                    ' which input slots are filled.
                    p_behkode.Value = "00"

                    Dim p_returkode As New iDB2.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2VarChar)
                    p_returkode.Direction = ParameterDirection.InputOutput
                    ' Hent sends "01" in this position. "21" back means OK, as in Oppdater.
                    p_returkode.Value = "21"

                    ' This list must keep the same order as the one in Hent, since both feed the
                    ' same program by position.
                    With Kommando.Parameters
                        .Add(p_ordrenr)
                        .Add(p_kundenr)
                        .Add(p_ordredato)
                        .Add(p_regnr)
                        .Add(p_selgernr)
                        .Add(p_ordretype)
                        .Add(p_ordrekategori)
                        .Add(p_salgskanal)
                        .Add(p_mvakode)
                        .Add(p_betalingsmetode)
                        .Add(p_salgsted)
                        .Add(p_innbytteregnr)
                        .Add(p_regnrinfo)
                        .Add(p_selgernavn)
                        .Add(p_ordrestatus)
                        .Add(p_bilpris)
                        .Add(p_engangsavgift)
                        .Add(p_Innbyttepris)
                        .Add(p_Innbyttetakst)
                        .Add(p_o3)
                        .Add(p_o4)
                        .Add(p_o5)
                        .Add(p_o6)
                        .Add(p_o7)
                        .Add(p_o8)
                        .Add(p_behkode)
                        .Add(p_returkode)
                    End With
                    ' Only the return code is read back after this call. The other slots the
                    ' program writes are ignored, so this object's properties keep their values
                    ' after cancelling.
                    Kommando.ExecuteNonQuery()
                    ' Example: a reply of "51" throws an Exception with the message "Feilkode 51
                    ' oppstod. Ordren ble ikke kansellert.". The reply is trimmed first, so a
                    ' padded "21 " still passes.
                    If p_returkode.Value.ToString.Trim <> "21" Then Throw New Exception("Feilkode " & p_returkode.Value.ToString.Trim & " oppstod. Ordren ble ikke kansellert.")
                    ' CInt runs only after the program accepted the cancel. A non-numeric order
                    ' number therefore throws here with the order already cancelled and its
                    ' BILFAKTINF rows left.
                    Dim belopfakta As String = SystemSettings.Sql_Write_Lib & ".BILFAKTINF"
                    Kommando.CommandText = "delete from " & belopfakta & " where bfonr='" & CInt(Bilsalgsordrenr) & "'"
                    Kommando.ExecuteNonQuery()

                End Using
            End Sub
            ''' <summary>
            ''' Plain holder for one text line of an order: the text, its data line and sequence
            ''' numbers as strings, and two flags. Nothing in this class checks or converts values;
            ''' the setters store what they are given.
            ''' </summary>
            Public Class TekstLinje
                Private _tekst As String
                Private _datalinjenr As String
                Private _sekvensnr As String
                ''' <summary>
                ''' Both flags start False, so a new line is not marked ByttTxt or VisPaaFaktura
                ''' until a caller sets them.
                ''' </summary>
                Private _byttTxt As Boolean = False
                Private _visPaaFaktura As Boolean = False
                Property VisPaaFaktura As Boolean
                    Get
                        Return _visPaaFaktura
                    End Get
                    Set(ByVal value As Boolean)
                        _visPaaFaktura = value
                    End Set
                End Property
                Property ByttTxt As Boolean
                    Get
                        Return _byttTxt
                    End Get
                    Set(ByVal value As Boolean)
                        _byttTxt = value
                    End Set
                End Property
                ''' <summary>
                ''' Tekst, Datalinjenr and Sekvensnr start as Nothing until a caller sets them.
                ''' </summary>
                Property Tekst As String
                    Get
                        Return _tekst
                    End Get
                    Set(ByVal value As String)
                        _tekst = value
                    End Set
                End Property
                Property Datalinjenr As String
                    Get
                        Return _datalinjenr
                    End Get
                    Set(ByVal value As String)
                        _datalinjenr = value
                    End Set
                End Property
                Property Sekvensnr As String
                    Get
                        Return _sekvensnr
                    End Get
                    Set(ByVal value As String)
                        _sekvensnr = value
                    End Set
                End Property
            End Class
            ''' <summary>
            ''' Holds one line of order sums, with keys and amounts alike stored as strings. The
            ''' setters store any text without parsing it.
            ''' </summary>
            Public Class SumLinje
                'tabell EORDSUM
                'eosordre Ordrenummer
                'eosseknr Ordrelinje sekvens nummer
                'eoslopnr Ordre linjenummer
                'eosnetto Nettopris for ordrelinje
                'eosmvabelop Momsbeløp for ordrelinjen
                'eosoresavr Beløp som ikke kan representeres med gyldig mva prosent. Tas med til regnskap som ørepenge
                'eosfmvagrl Grunnlaget for mva-beregning - normalt ordreliniens netto
                'eostotal Totalpris
                Private _ordre_ordrenr As String = ""
                Private _ordre_sekvensnr As String = ""
                Private _ordre_linjenr As String = ""
                ''' <summary>
                ''' Amounts start as "0" and the key fields as "", so no property of a new SumLinje
                ''' returns Nothing.
                ''' </summary>
                Private _ordre_netto As String = "0"
                Private _ordre_mvabelop As String = "0"
                Private _ordre_oresavrunding As String = "0"
                Private _ordre_faktisk_mvagrunnlag As String = "0"
                Private _ordre_total As String = "0"


                Property Ordrenr As String
                    Get
                        Return _ordre_ordrenr
                    End Get
                    Set(ByVal value As String)
                        _ordre_ordrenr = value
                    End Set
                End Property
                Property Sekvensnr As String
                    Get
                        Return _ordre_sekvensnr
                    End Get
                    Set(ByVal value As String)
                        _ordre_sekvensnr = value
                    End Set
                End Property
                Property Linjenr As String
                    Get
                        Return _ordre_linjenr
                    End Get
                    Set(ByVal value As String)
                        _ordre_linjenr = value
                    End Set
                End Property
                ''' <summary>
                ''' Netto, Mvabelop, Oresavrunding, Faktisk_Mvagrunnlag and Total are plain text.
                ''' Nothing in this class ties Total to the other amounts.
                ''' </summary>
                Property Netto As String
                    Get
                        Return _ordre_netto
                    End Get
                    Set(ByVal value As String)
                        _ordre_netto = value
                    End Set
                End Property
                Property Mvabelop As String
                    Get
                        Return _ordre_mvabelop
                    End Get
                    Set(ByVal value As String)
                        _ordre_mvabelop = value
                    End Set
                End Property
                Property Oresavrunding As String
                    Get
                        Return _ordre_oresavrunding
                    End Get
                    Set(ByVal value As String)
                        _ordre_oresavrunding = value
                    End Set
                End Property
                Property Faktisk_Mvagrunnlag As String
                    Get
                        Return _ordre_faktisk_mvagrunnlag
                    End Get
                    Set(ByVal value As String)
                        _ordre_faktisk_mvagrunnlag = value
                    End Set
                End Property
                Property Total As String
                    Get
                        Return _ordre_total
                    End Get
                    Set(ByVal value As String)
                        _ordre_total = value
                    End Set
                End Property
            End Class
            ''' <summary>
            ''' Holds one amount line of an order. MVABelop is the only Decimal and starts at 0. The
            ''' other values are strings that start as Nothing, and the two flags start False.
            ''' </summary>
            Public Class Belopslinje
                'tabell EORDBEH
                'eobordre Ordrenummer
                'eobseknr Ordrelinje sekvens nummer
                'eoblopnr Ordre linjenummer
                'eobbehlin Belopskode for ordrelinjen
                'eobtekst Ordrelinje tekst
                'eobantall Antall
                'eobnetto Beløp (pris)
                'eobrabat Rabatt % på ordrelinjen
                'eobmvakode Mva koden som er brukt
                'eobskkode Salgskanal for linjen
                Private _linjetype As String
                Private _tekst As String
                Private _antall As String
                Private _belop As String
                Private _belopTotal As String
                Private _rabatt As String
                Private _mvakode As String
                Private _salgskanal As String
                Private _sekvensnr As String
                Private _datalinjenr As String
                Private _mvabelop As Decimal
                Private _belopkode As String
                Private _txtLinjeByttTekstKode As Boolean = False
                Private _visKunTilbud As Boolean = False
                Property VisKunTilbud As Boolean
                    Get
                        Return _visKunTilbud
                    End Get
                    Set(ByVal value As Boolean)
                        _visKunTilbud = value
                    End Set
                End Property
                Property TxtLinjeByttTekstKode As Boolean
                    Get
                        Return _txtLinjeByttTekstKode
                    End Get
                    Set(ByVal value As Boolean)
                        _txtLinjeByttTekstKode = value
                    End Set
                End Property
                Property MVABelop As Decimal
                    Get
                        Return _mvabelop
                    End Get
                    Set(ByVal value As Decimal)
                        _mvabelop = value
                    End Set
                End Property
                Property Linjetype As String
                    Get
                        Return _linjetype
                    End Get
                    Set(ByVal value As String)
                        _linjetype = value
                    End Set
                End Property
                Property Tekst As String
                    Get
                        Return _tekst
                    End Get
                    Set(ByVal value As String)
                        _tekst = value
                    End Set
                End Property
                Property Antall As String
                    Get
                        Return _antall
                    End Get
                    Set(ByVal value As String)
                        _antall = value
                    End Set
                End Property
                Property Belop As String
                    Get
                        Return _belop
                    End Get
                    Set(ByVal value As String)
                        _belop = value
                    End Set
                End Property
                Property Rabatt As String
                    Get
                        Return _rabatt
                    End Get
                    Set(ByVal value As String)
                        _rabatt = value
                    End Set
                End Property
                Property MvaKode As String
                    Get
                        Return _mvakode
                    End Get
                    Set(ByVal value As String)
                        _mvakode = value
                    End Set
                End Property
                Property Salgskanal As String
                    Get
                        Return _salgskanal
                    End Get
                    Set(ByVal value As String)
                        _salgskanal = value
                    End Set
                End Property
                Property Sekvensnr As String
                    Get
                        Return _sekvensnr
                    End Get
                    Set(ByVal value As String)
                        _sekvensnr = value
                    End Set
                End Property
                Property Datalinjenr As String
                    Get
                        Return _datalinjenr
                    End Get
                    Set(ByVal value As String)
                        _datalinjenr = value
                    End Set
                End Property
                Property Belopkode As String
                    Get
                        Return _belopkode
                    End Get
                    Set(ByVal value As String)
                        _belopkode = value
                    End Set
                End Property
                ''' <summary>
                ''' BelopTotal is stored separately from Belop, Antall and Rabatt; nothing here
                ''' computes it from them.
                ''' </summary>
                Property BelopTotal As String
                    Get
                        Return _belopTotal
                    End Get
                    Set(ByVal value As String)
                        _belopTotal = value
                    End Set
                End Property
            End Class
            ''' <summary>
            ''' Holds one order status row as twelve strings, dates, times and amount included, so
            ''' values keep whatever format they were given. It carries more than the EORDSTAT
            ''' columns listed above, such as customer and registration data.
            ''' </summary>
            Public Class Ordrestatuser
                'tabell EORDSTAT
                'xsnr Angir ordrenr
                'XSTRIN Angir tidspunktet for ordrestatusen yymmdd
                'XSTFER Angir tidspunktet for ordrestatusen hhmmss
                'XSFOBO Beløp
                'XSTATU Beskriver ordrestatusen

                Private _ordrenr As String
                Private _ordrestatus As String
                Private _belop As String
                Private _ordredato As String
                Private _ordretype As String
                Private _fakturadato As String
                Private _forfallsdato As String
                Private _forfallstid As String
                Private _regnr As String
                Private _regnrbeskrivelse As String
                Private _kundenr As String
                Private _kundenavn As String
                Property Ordrenr As String
                    Get
                        Return _ordrenr
                    End Get
                    Set(ByVal value As String)
                        _ordrenr = value
                    End Set
                End Property
                Property Ordrestatus As String
                    Get
                        Return _ordrestatus
                    End Get
                    Set(ByVal value As String)
                        _ordrestatus = value
                    End Set
                End Property
                ''' <summary>
                ''' Belop is text as well, and it is not parsed on set or get.
                ''' </summary>
                Property Belop As String
                    Get
                        Return _belop
                    End Get
                    Set(ByVal value As String)
                        _belop = value
                    End Set
                End Property
                Property Ordredato As String
                    Get
                        Return _ordredato
                    End Get
                    Set(ByVal value As String)
                        _ordredato = value
                    End Set
                End Property
                Property Ordretype As String
                    Get
                        Return _ordretype
                    End Get
                    Set(ByVal value As String)
                        _ordretype = value
                    End Set
                End Property
                ''' <summary>
                ''' Fakturadato, Forfallsdato and Forfallstid are text here. The setters accept any
                ''' string without checking a date or time format.
                ''' </summary>
                Property Fakturadato As String
                    Get
                        Return _fakturadato
                    End Get
                    Set(ByVal value As String)
                        _fakturadato = value
                    End Set
                End Property
                Property Forfallsdato As String
                    Get
                        Return _forfallsdato
                    End Get
                    Set(ByVal value As String)
                        _forfallsdato = value
                    End Set
                End Property
                Property Forfallstid As String
                    Get
                        Return _forfallstid
                    End Get
                    Set(ByVal value As String)
                        _forfallstid = value
                    End Set
                End Property
                Property Regnr As String
                    Get
                        Return _regnr
                    End Get
                    Set(ByVal value As String)
                        _regnr = value
                    End Set
                End Property
                Property Regnrbeskrivelse As String
                    Get
                        Return _regnrbeskrivelse
                    End Get
                    Set(ByVal value As String)
                        _regnrbeskrivelse = value
                    End Set
                End Property
                Property Kundenr As String
                    Get
                        Return _kundenr
                    End Get
                    Set(ByVal value As String)
                        _kundenr = value
                    End Set
                End Property
                Property Kundenavn As String
                    Get
                        Return _kundenavn
                    End Get
                    Set(ByVal value As String)
                        _kundenavn = value
                    End Set
                End Property
            End Class
        End Class
    End Class

End Namespace
