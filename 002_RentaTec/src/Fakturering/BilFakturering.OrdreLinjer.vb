' Reads and changes one car sales order on the iSeries, always keyed by the order's
' Bilsalgsordrenr and run over the connection of the Server passed in. The invoicing status comes
' from a single stored procedure call whose output parameters are copied into a
' FaktureringsStatus. Amount and text lines are read straight from the BDET table. Text lines are
' added or changed through the dbp210CL procedure, with code 22 in the LeggTil methods and 21 in
' the Endre methods, and the procedure's trimmed "retur" value is handed back. The two methods
' that take a Belopslinje then run an update on qspkfb keyed by the data line number the procedure
' returned, so that update must follow the call.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Fakturering
Partial Public Class BilFakturering

    ''' <summary>
    ''' Klasse for å representere bilsalgsordre objektet i LordeVanFakturering.
    ''' </summary>
    Partial Public Class BilOrdre

#Region "Subs og Functions"

        ''' <summary>
        ''' Funksjon som returnerer ordrens faktureringsstatus.
        ''' </summary>
        Public Function FakturaStatus(ByVal server As Iseries.Server) As FaktureringsStatus

            ' Filled only from the procedure's output values after the call. The invoice number is
            ' fetched separately at the end.
            Dim fa As New FaktureringsStatus

            Using comm As New iDB2Command

                ' The ? markers are bound by position, so the Add calls below must keep this exact
                ' order of 17 parameters. Reordering them would swap fields in the result without
                ' raising an error.
                comm.CommandText = "call ixneRa.dbp214cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm.Connection = server.Connection

                ' Every parameter is InputOutput so the procedure can write back into it. Only the
                ' order number carries real input here; the rest are sent empty and read back
                ' after the call.
                Dim onr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                onr.Direction = ParameterDirection.InputOutput
                onr.Value = Bilsalgsordrenr

                Dim odt As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                odt.Direction = ParameterDirection.InputOutput
                odt.Value = ""

                Dim blp As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                blp.Direction = ParameterDirection.InputOutput
                blp.Value = ""

                Dim ost As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                ost.Direction = ParameterDirection.InputOutput
                ost.Value = ""

                Dim otp As New iDB2Parameter("ordretype", iDB2DbType.iDB2Char)
                otp.Direction = ParameterDirection.InputOutput
                otp.Value = ""

                Dim ffm As New iDB2Parameter("fakturaformular", iDB2DbType.iDB2Char)
                ffm.Direction = ParameterDirection.InputOutput
                ffm.Value = ""

                Dim kan As New iDB2Parameter("kopierantall", iDB2DbType.iDB2Char)
                kan.Direction = ParameterDirection.InputOutput
                kan.Value = ""

                Dim kfm As New iDB2Parameter("kopierformular", iDB2DbType.iDB2Char)
                kfm.Direction = ParameterDirection.InputOutput
                kfm.Value = ""

                Dim pid As New iDB2Parameter("printerid", iDB2DbType.iDB2Char)
                pid.Direction = ParameterDirection.InputOutput
                pid.Value = ""

                Dim fdt As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                fdt.Direction = ParameterDirection.InputOutput
                fdt.Value = ""

                Dim frd As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                frd.Direction = ParameterDirection.InputOutput
                frd.Value = ""

                Dim ftd As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                ftd.Direction = ParameterDirection.InputOutput
                ftd.Value = ""

                Dim rnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                rnr.Direction = ParameterDirection.InputOutput
                rnr.Value = ""

                Dim rnb As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                rnb.Direction = ParameterDirection.InputOutput
                rnb.Value = ""

                Dim bkn As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                bkn.Direction = ParameterDirection.InputOutput
                bkn.Value = ""

                Dim bnv As New iDB2Parameter("betalersnavn", iDB2DbType.iDB2Char)
                bnv.Direction = ParameterDirection.InputOutput
                bnv.Value = ""

                Dim rtr As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                rtr.Direction = ParameterDirection.InputOutput
                ' Unlike the other parameters, retur starts as "01". Whatever the procedure leaves
                ' in it becomes Returstatus on the result.
                rtr.Value = "01"

                With comm.Parameters
                    .Add(onr)
                    .Add(odt)
                    .Add(blp)
                    .Add(ost)
                    .Add(otp)
                    .Add(ffm)
                    .Add(kan)
                    .Add(kfm)
                    .Add(pid)
                    .Add(fdt)
                    .Add(frd)
                    .Add(ftd)
                    .Add(rnr)
                    .Add(rnb)
                    .Add(bkn)
                    .Add(bnv)
                    .Add(rtr)
                End With

                ' After this call each parameter's Value holds what the procedure wrote, which is
                ' why the same parameter objects are read back below instead of new ones.
                comm.ExecuteNonQuery()

                With fa
                    ' Trim removes the padding that fixed-length character values carry, so
                    ' callers can compare fields to plain strings.
                    .Ordrenr = onr.Value.ToString.Trim
                    .Ordredato = odt.Value.ToString.Trim
                    .Belop = blp.Value.ToString.Trim
                    .Ordrestatus = ost.Value.ToString.Trim
                    .Ordretype = otp.Value.ToString.Trim
                    .FakturaFormular = ffm.Value.ToString.Trim
                    .KopierAntall = kan.Value.ToString.Trim
                    .KopierFormular = kfm.Value.ToString.Trim
                    .SkriverId = pid.Value.ToString.Trim
                    .Fakturadato = fdt.Value.ToString.Trim
                    .Forfallsdato = frd.Value.ToString.Trim
                    .Forfallstid = ftd.Value.ToString.Trim
                    .Regnr = rnr.Value.ToString.Trim
                    .Regnrbeskrivelse = rnb.Value.ToString.Trim
                    .BetalersKundenr = bkn.Value.ToString.Trim
                    .BetalersNavn = bnv.Value.ToString.Trim
                    .Returstatus = rtr.Value.ToString.Trim
                    ' dbp214cl has no invoice number slot; an invoiced order's invoice has it.
                    .Fakturanr = FinnFakturenr(Bilsalgsordrenr, server)
                End With

            End Using

            ' The command is already disposed here; fa holds only copied strings.
            Return fa

        End Function


#Region "Beløpslinje"

        ''' <summary>
        ''' Funksjon som sender tilbake en liste med beløpslinjer fra en bilsalgsordre.
        ''' </summary>
        ''' <returns>
        ''' Liste med beløpslinjer.
        ''' </returns>
        Public Function HentBelopslinjer(ByVal server As Iseries.Server) As List(Of Belopslinje)

            ' The table name is built from SystemSettings.LibPath. Every BDET statement in this
            ' file builds it the same way, so a change must be made in each method.
            Dim bdet As String = SystemSettings.LibPath & ".BDET"""
            Dim list As New List(Of Belopslinje)

            Using comm As New iDB2Command

                Dim cmd As String
                ' Only rows of line type BB or TX belong to the list, and rows whose qkodfb is 'U'
                ' are left out. The rows are sorted by qlinfb, so the list follows the line
                ' sequence number.
                cmd = "select * from " & bdet & " where qonrfb=? and (qltpfb='BB' or qltpfb='TX') and qkodfb <> 'U' order by qlinfb asc"

                comm.CommandText = cmd
                comm.Connection = server.Connection
                ' The single ? marker is bound to the order number, which keeps the value out of
                ' the SQL text.
                comm.Parameters.AddWithValue("ordrenr", Bilsalgsordrenr)

                Dim reader As iDB2DataReader = comm.ExecuteReader
                Dim bl As Belopslinje

                ' Each row becomes one new Belopslinje. An order with no matching rows returns an
                ' empty list, not Nothing.
                While reader.Read

                    bl = New Belopslinje

                    With bl

                        ' qrecfb decides how the row is read: "T" marks a text line, and any other
                        ' value is read as an amount line.
                        .Linjetype = reader("qrecfb").ToString.Trim

                        If .Linjetype = "T" Then

                            .Antall = reader("qantfb").ToString.Trim
                            .Belop = reader("qbelfb").ToString.Trim
                            .Belopkode = reader("qdatfb").ToString.Trim
                            .Datalinjenr = reader("qseqfb").ToString.Trim
                            .Sekvensnr = reader("qlinfb").ToString.Trim
                            .MvaKode = reader("qmvafb").ToString.Trim
                            .Salgskanal = reader("qsknfb").ToString.Trim
                            ' Text lines use TrimEnd only, so leading spaces in the text are kept
                            ' as indentation. Every other field is fully trimmed.
                            .Tekst = reader("qtxtfb").ToString.TrimEnd

                            ' qspkfb "1" is the same flag that LeggTilTekstLinje and
                            ' EndreTekstlinje write from VisKunTilbud. Any other value, including
                            ' blank, gives False.
                            If reader("qspkfb") = "1" Then
                                .VisKunTilbud = True
                            Else
                                .VisKunTilbud = False
                            End If

                        Else

                            'Setter gyldige verdier
                            .Antall = reader("qantfb").ToString.Trim
                            ' A zero quantity in the form "0,00" is shown as blank, so empty and
                            ' zero look the same to callers. Rabatt gets the same treatment below.
                            If .Antall = "0,00" Then .Antall = ""
                            .Belop = reader("qbelfb").ToString.Trim
                            .Belopkode = reader("qdatfb").ToString.Trim
                            .Datalinjenr = reader("qseqfb").ToString.Trim
                            .Sekvensnr = reader("qlinfb").ToString.Trim
                            .MvaKode = reader("qmvafb").ToString.Trim
                            .Rabatt = reader("qrabfb").ToString.Trim
                            If .Rabatt = "0,00" Then .Rabatt = ""
                            .Salgskanal = reader("qsknfb").Trim.Trim
                            ' Amount lines take their text from qtx2fb rather than qtxtfb.
                            ' BelopTotal is read as stored in qlsmfb, not computed as
                            ' HentBelopslinjeMedKode does.
                            .Tekst = reader("qtx2fb").ToString.Trim
                            .BelopTotal = reader("qlsmfb").ToString.Trim

                        End If

                    End With

                    list.Add(bl)

                End While

                ' The reader is closed here by hand because the Using block only disposes the
                ' command.
                reader.Close()
                reader = Nothing

            End Using

            Return list

        End Function

        ''' <summary>
        ''' Reads the amount line whose qdatfb equals kode, without the BB/TX filter that
        ''' HentBelopslinjer uses. If several rows match, each one overwrites the same Belopslinje,
        ''' so the last row read wins. If no row matches, Nothing is returned.
        ''' </summary>
        Private Function HentBelopslinjeMedKode(ByVal kode As String, ByVal server As Iseries.Server) As Belopslinje

            Dim bl As New Belopslinje
            Dim bdet As String = SystemSettings.LibPath & ".BDET"""
            Dim found As Boolean = False

            Using comm As New iDB2Command

                Dim cmd As String
                cmd = "select * from " & bdet & " where qonrfb=? and qdatfb=? and qkodfb <> 'U'"
                comm.CommandText = cmd
                comm.Connection = server.Connection
                comm.Parameters.AddWithValue("ordrenr", Bilsalgsordrenr)
                comm.Parameters.AddWithValue("kode", kode)

                Dim reader As iDB2DataReader = comm.ExecuteReader

                While reader.Read

                    found = True

                    With bl

                        'Setter gyldige verdier
                        .Antall = reader("qantfb").ToString.Trim
                        .Belop = reader("qbelfb").ToString.Trim
                        .Belopkode = reader("qdatfb").ToString.Trim
                        .Datalinjenr = reader("qseqfb").ToString.Trim
                        .Sekvensnr = reader("qlinfb").ToString.Trim
                        .MvaKode = reader("qmvafb").ToString.Trim
                        .Rabatt = reader("qrabfb").ToString.Trim
                        .Salgskanal = reader("qsknfb").Trim.Trim
                        .Tekst = reader("qtx2fb").ToString.Trim


                        ' When Belop is filled in, BelopTotal starts as the amount rounded to a whole
                        ' number by CInt, with halves going to the even number. It is replaced below
                        ' only when both Antall and Belop are filled in.
                        If Not .Belop.Trim = "" Then .BelopTotal = CInt(.Belop).ToString

                        ' Worked example: Antall "2", Belop "100", Rabatt "10" first gives 2 × 100
                        ' = 200. The discount is then applied as a percentage, giving 200 − 200 ×
                        ' 10 / 100 = 180.
                        If Not .Antall.Trim = "" AndAlso Not .Belop.Trim = "" Then

                            .BelopTotal = CDec(.Antall) * CDec(.Belop)

                            If Not .Rabatt.Trim = "" Then
                                ' Rabatt is read as a percentage of the line total, not as a fixed
                                ' amount.
                                .BelopTotal = CDec(.BelopTotal) - ((CDec(.BelopTotal) * CDec(.Rabatt)) / 100)
                            End If

                        End If

                    End With

                End While

                reader.Close()
                reader = Nothing

            End Using

            ' found tells "no row" apart from a row whose fields are all empty, since bl exists
            ' either way.
            If found Then
                Return bl
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Loads every amount line and copies Belop from the lines coded BP into bilprisen and EA
        ''' into engangsavgift. If a code is missing, the caller's variable keeps the value it came
        ''' in with. If a code appears twice, the later line in qlinfb order wins.
        ''' </summary>
        Public Sub HentBilPrisOgEngangsavgift(ByRef bilprisen As String, ByRef engangsavgift As String, ByVal server As Server)

            For Each bdlin As Belopslinje In Me.HentBelopslinjer(server)

                If bdlin.Belopkode.Trim = "BP" Then
                    bilprisen = bdlin.Belop
                End If

                If bdlin.Belopkode.Trim = "EA" Then
                    engangsavgift = bdlin.Belop
                End If

            Next

        End Sub

        ''' <summary>
        ''' Adds a text line. The procedure is sent the line's sequence number and text, but an
        ''' empty data line number. The number it returns is then used to store the VisKunTilbud
        ''' flag on the new row.
        ''' </summary>
        Public Function LeggTilTekstLinje(ByVal bl As Belopslinje, ByVal server As Server) As String

            Dim bdet As String = SystemSettings.LibPath & ".BDET"""
            Dim ret As String = ""

            Using comm As New iDB2Command

                comm.Connection = server.Connection
                comm.CommandText = "call ixneRa.dbp210CL(?,?,?,?,?,?,?)"

                Dim ordnr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordnr.Direction = ParameterDirection.InputOutput
                ordnr.Value = Bilsalgsordrenr

                Dim datnr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datnr.Direction = ParameterDirection.InputOutput
                ' Sent empty; after the call it holds the data line number the procedure assigned
                ' to the new line.
                datnr.Value = ""

                Dim seknr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                seknr.Direction = ParameterDirection.InputOutput
                seknr.Value = bl.Sekvensnr

                Dim ttxt As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                ttxt.Direction = ParameterDirection.InputOutput
                ttxt.Value = bl.Tekst

                Dim etxt As New iDB2Parameter("erstatt_tekst", iDB2DbType.iDB2Char)
                etxt.Direction = ParameterDirection.InputOutput
                etxt.Value = ""

                Dim bkod As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                bkod.Direction = ParameterDirection.InputOutput
                ' Code 22 is sent by both adding methods. The changing methods send 21 with the
                ' same parameter layout.
                bkod.Value = "22"

                Dim retr As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retr.Direction = ParameterDirection.InputOutput
                retr.Value = "00"

                With comm.Parameters
                    .Add(ordnr)
                    .Add(datnr)
                    .Add(seknr)
                    .Add(ttxt)
                    .Add(etxt)
                    .Add(bkod)
                    .Add(retr)
                End With

                comm.ExecuteNonQuery()
                ' The seven procedure parameters must be removed, because the update has only two
                ' ? markers, bound in order as order number and data line number.
                comm.Parameters.Clear()
                comm.Parameters.AddWithValue("ordrenr", Bilsalgsordrenr)
                ' datnr.Value is read after the procedure call, so the update targets the row the
                ' procedure just wrote.
                comm.Parameters.AddWithValue("datalinjenr", datnr.Value)
                ' VisKunTilbud is stored as '1' or '0' in qspkfb, the same values HentBelopslinjer
                ' reads back.
                If bl.VisKunTilbud Then
                    comm.CommandText = "update " & bdet & " set qspkfb='1' where qonrfb=? and qseqfb=?"
                    comm.ExecuteNonQuery()
                Else
                    comm.CommandText = "update " & bdet & " set qspkfb='0' where qonrfb=? and qseqfb=?"
                    comm.ExecuteNonQuery()
                End If

                ' The passed line is updated to look like a text line as HentBelopslinjer would
                ' return it, carrying the numbers the procedure handed back.
                bl.Linjetype = "T"
                bl.Datalinjenr = datnr.Value
                bl.Sekvensnr = seknr.Value

                ' The caller receives the procedure's trimmed return code. It starts as "00"
                ' before the call.
                ret = retr.Value.ToString.Trim

            End Using

            Return ret

        End Function

        ''' <summary>
        ''' Adds a text line without a sequence number and without the qspkfb update. The numbers
        ''' the procedure returns are written into tl, which the caller sees because tl is passed
        ''' ByRef.
        ''' </summary>
        Public Function LeggTilTekst(ByRef tl As TekstLinje, ByVal server As Server) As String

            Dim ret As String = ""

            Using comm As New iDB2Command

                comm.Connection = server.Connection
                comm.CommandText = "call ixneRa.dbp210CL(?,?,?,?,?,?,?)"

                Dim ordnr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordnr.Direction = ParameterDirection.InputOutput
                ordnr.Value = Bilsalgsordrenr

                Dim datnr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datnr.Direction = ParameterDirection.InputOutput
                datnr.Value = ""

                Dim seknr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                seknr.Direction = ParameterDirection.InputOutput
                ' Sent empty, so the sequence number read back into tl comes from the procedure.
                seknr.Value = ""

                Dim ttxt As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                ttxt.Direction = ParameterDirection.InputOutput
                ttxt.Value = tl.Tekst

                Dim etxt As New iDB2Parameter("erstatt_tekst", iDB2DbType.iDB2Char)
                etxt.Direction = ParameterDirection.InputOutput
                etxt.Value = ""

                Dim bkod As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                bkod.Direction = ParameterDirection.InputOutput
                bkod.Value = "22"

                Dim retr As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retr.Direction = ParameterDirection.InputOutput
                retr.Value = "00"

                With comm.Parameters
                    .Add(ordnr)
                    .Add(datnr)
                    .Add(seknr)
                    .Add(ttxt)
                    .Add(etxt)
                    .Add(bkod)
                    .Add(retr)
                End With

                comm.ExecuteNonQuery()

                tl.Datalinjenr = datnr.Value
                tl.Sekvensnr = seknr.Value

                ret = retr.Value.ToString.Trim

            End Using

            Return ret

        End Function

        ''' <summary>
        ''' Changes the text of an existing line identified by its data line number, then rewrites
        ''' the qspkfb flag on that row from VisKunTilbud.
        ''' </summary>
        Public Function EndreTekstlinje(ByVal bl As Belopslinje, ByVal server As Server) As String

            Dim bdet As String = SystemSettings.LibPath & ".BDET"""
            Dim ret As String = ""

            Using comm As New iDB2Command

                comm.Connection = server.Connection
                comm.CommandText = "call ixneRa.dbp210CL(?,?,?,?,?,?,?)"

                Dim ordnr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                ordnr.Direction = ParameterDirection.InputOutput
                ordnr.Value = Bilsalgsordrenr

                Dim datnr As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
                datnr.Direction = ParameterDirection.InputOutput
                datnr.Value = bl.Datalinjenr

                Dim seknr As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
                seknr.Direction = ParameterDirection.InputOutput
                ' Sent empty, so the value later stored in bl.Sekvensnr is whatever the procedure
                ' returns, not the line's previous sequence number.
                seknr.Value = ""

                Dim ttxt As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
                ttxt.Direction = ParameterDirection.InputOutput
                ttxt.Value = bl.Tekst

                Dim etxt As New iDB2Parameter("erstatt_tekst", iDB2DbType.iDB2Char)
                etxt.Direction = ParameterDirection.InputOutput
                etxt.Value = ""

                Dim bkod As New iDB2Parameter("behkode", iDB2DbType.iDB2Char)
                bkod.Direction = ParameterDirection.InputOutput
                bkod.Value = "21"

                Dim retr As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                retr.Direction = ParameterDirection.InputOutput
                retr.Value = "00"

                With comm.Parameters
                    .Add(ordnr)
                    .Add(datnr)
                    .Add(seknr)
                    .Add(ttxt)
                    .Add(etxt)
                    .Add(bkod)
                    .Add(retr)
                End With

                comm.ExecuteNonQuery()
                ' Same rebinding as in LeggTilTekstLinje: clear the parameters, then bind order
                ' number and data line number for the two-marker update.
                comm.Parameters.Clear()
                comm.Parameters.AddWithValue("ordrenr", Bilsalgsordrenr)
                comm.Parameters.AddWithValue("datalinjenr", datnr.Value)
                If bl.VisKunTilbud Then
                    comm.CommandText = "update " & bdet & " set qspkfb='1' where qonrfb=? and qseqfb=?"
                    comm.ExecuteNonQuery()
                Else
                    comm.CommandText = "update " & bdet & " set qspkfb='0' where qonrfb=? and qseqfb=?"
                    comm.ExecuteNonQuery()
                End If

                ' bl is marked as a text line and given the numbers the procedure returned.
                bl.Linjetype = "T"
                bl.Datalinjenr = datnr.Value
                bl.Sekvensnr = seknr.Value

                ret = retr.Value.ToString.Trim

            End Using

            Return ret

        End Function

        ''' <summary>
        ''' Changes a text line identified by both its data line number and sequence number taken
        ''' from tl, using code 21. The returned numbers are written back into tl, and no qspkfb
        ''' update is made.
        ''' </summary>
        Public Function EndreTekst(ByRef tl As TekstLinje, ByVal server As Server) As String

            Dim ret As String = ""

            Using comm As New idb2command

                comm.Connection = server.Connection
                comm.CommandText = "call ixneRa.dbp210CL(?,?,?,?,?,?,?)"

                Dim ordnr As New idb2parameter("ordrenr", iDB2DbType.iDB2Char)
                ordnr.Direction = ParameterDirection.InputOutput
                ordnr.Value = Bilsalgsordrenr

                Dim datnr As New idb2parameter("datalinjenr", iDB2DbType.iDB2Char)
                datnr.Direction = ParameterDirection.InputOutput
                ' Both identifiers come from tl, so tl must hold the numbers set by an earlier
                ' LeggTilTekst or EndreTekst call.
                datnr.Value = tl.Datalinjenr

                Dim seknr As New idb2parameter("sekvensnr", iDB2DbType.iDB2Char)
                seknr.Direction = ParameterDirection.InputOutput
                seknr.Value = tl.Sekvensnr

                Dim ttxt As New idb2parameter("tekst", iDB2DbType.iDB2Char)
                ttxt.Direction = ParameterDirection.InputOutput
                ttxt.Value = tl.Tekst

                Dim etxt As New idb2parameter("erstatt_tekst", iDB2DbType.iDB2Char)
                etxt.Direction = ParameterDirection.InputOutput
                etxt.Value = ""

                Dim bkod As New idb2parameter("behkode", iDB2DbType.iDB2Char)
                bkod.Direction = ParameterDirection.InputOutput
                bkod.Value = "21"

                Dim retr As New idb2parameter("retur", iDB2DbType.iDB2Char)
                retr.Direction = ParameterDirection.InputOutput
                retr.Value = "00"

                With comm.Parameters
                    .Add(ordnr)
                    .Add(datnr)
                    .Add(seknr)
                    .Add(ttxt)
                    .Add(etxt)
                    .Add(bkod)
                    .Add(retr)
                End With

                comm.ExecuteNonQuery()

                ' tl is ByRef, so the caller sees the identifiers as the procedure returned them.
                tl.Datalinjenr = datnr.Value
                tl.Sekvensnr = seknr.Value

                ' The return code is the same trimmed "retur" value used by the other dbp210CL
                ' methods.
                ret = retr.Value.ToString.Trim

            End Using

            Return ret

        End Function


#End Region

#End Region

    End Class

End Class
End Namespace
