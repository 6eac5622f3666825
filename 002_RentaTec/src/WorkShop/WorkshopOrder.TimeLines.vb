' Wraps IBM i programs that are run as "call" statements over the shared iSeries connection: one
' updates a price line on a workshop order, and two others change, delete or total the time lines
' of an order. Each method builds a fixed set of character parameters, all InputOutput, sets a
' processing code that picks the operation, runs the call once and then reads results back from
' the same parameter objects. The same time-line program handles both editing (code "21") and
' deleting (code "23"), while totals come from a separate program with code "01". The
' two-character return code that comes back is mapped to an enum, except for the totals call,
' which does not read it. The methods use server.Connection as they find it, never opening or
' closing it, and they do not catch exceptions, so database errors reach the caller.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Partial Public Class WorkshopOrder
#Region "Public functions"
    ''' <summary>
    ''' Updates one price line by calling dtp220CL, then optionally calls AddSuplements for the same
    ''' order. Order-level values come from ordernr and offerPar, line-level values come from data,
    ''' and the line's identity (data line and sequence number) comes from lineitem. The result is
    ''' the program's return code as mapped by GetPriceReturnCode; exceptions from the call
    ''' propagate, and AddSuplements is then skipped.
    ''' </summary>
    Public Shared Function EditPriceLine(ordernr As String, data As WorkshopOrderlineData,
                                         lineitem As WorkshopOrderLinesItem,
                                         server As Iseries.Server,
                                         Optional offerPar As String = "",
                                         Optional doAddSuplements As Boolean = True) As PriceReturnCode
        ' Only a fallback; it is overwritten as soon as the call finishes, so it is returned
        ' unchanged only if that assignment is never reached.
        Dim returnCode As PriceReturnCode = PriceReturnCode.Success_00
        Using cmd = New iDB2Command()
            ' The sixteen question marks are positional, so the program receives values in the
            ' order they are added to cmd.Parameters below, not in the order the parameter
            ' variables are declared.
            cmd.CommandText = "call ixneRa.dtp220CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            ' Every parameter is iDB2Char and InputOutput, because the called program reads and
            ' writes fixed character fields. None of the output values except the return code are
            ' read back here.
            Dim sqlParOrdrenr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = ordernr}
            Dim sqlParMomskode = New iDB2Parameter("momskode", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.taxCode}
            Dim sqlParOpkode = New iDB2Parameter("opkode", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.opcode}
            Dim sqlParBelopstekst = New iDB2Parameter("belopstekst", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.text40}
            Dim sqlParDatalinjenr = New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = lineitem.Datalinenr}
            Dim sqlParOpnr = New iDB2Parameter("opnr", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.opnr}
            Dim sqlParSekvensnr = New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = lineitem.Sequencenr}
            Dim sqlParLinjetype = New iDB2Parameter("linjetype", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.linetype}
            Dim sqlParKunPaaFaktura = New iDB2Parameter("kunpaafaktura", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.displayOption}
            Dim sqlParTilbud = New iDB2Parameter("tilbud", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = offerPar}
            ' Amount, discount and price are passed through RemoveNonInteger before being sent as
            ' character data; the program receives that result, not the raw text in data.
            Dim sqlParAntall = New iDB2Parameter("antall", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = RemoveNonInteger(data.amount)}
            Dim sqlParRabatt = New iDB2Parameter("rabatt", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = RemoveNonInteger(data.discount)}
            Dim sqlParPris = New iDB2Parameter("pris", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = RemoveNonInteger(data.price)}
            Dim sqlParSalgskanal = New iDB2Parameter("salgskanal", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = data.saleschannel}
            ' Processing code "21" is a fixed constant sent to dtp220CL; its meaning is defined by
            ' that program.
            Dim sqlParBehkode = New iDB2Parameter("behkode", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = "21"}
            ' Preset to "00" so the field always has a value going in; the program overwrites it
            ' with its result code.
            Dim sqlParReturkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {
                        .Direction = ParameterDirection.InputOutput, .Value = "00"}

            ' This order defines the call signature, for example datalinjenr second and sekvensnr
            ' third even though they are declared later. Moving an Add line sends the value to the
            ' wrong program field.
            With cmd.Parameters
                .Add(sqlParOrdrenr)
                .Add(sqlParDatalinjenr)
                .Add(sqlParSekvensnr)
                .Add(sqlParLinjetype)
                .Add(sqlParKunPaaFaktura)
                .Add(sqlParAntall)
                .Add(sqlParRabatt)
                .Add(sqlParPris)
                .Add(sqlParSalgskanal)
                .Add(sqlParMomskode)
                .Add(sqlParBelopstekst)
                .Add(sqlParOpkode)
                .Add(sqlParOpnr)
                .Add(sqlParTilbud)
                .Add(sqlParBehkode)
                .Add(sqlParReturkode)
            End With

            ' Runs the program synchronously. Output values are available on the parameter objects
            ' as soon as this returns.
            cmd.ExecuteNonQuery()
            ' CStr converts the returned value to a string before GetPriceReturnCode maps it, and
            ' this is the only output used.
            returnCode = GetPriceReturnCode(CStr(sqlParReturkode.Value))
        End Using
        ' Runs after the command has been disposed and whatever returnCode holds, so a failed
        ' price update can still be followed by AddSuplements; pass doAddSuplements False to skip
        ' it.
        If doAddSuplements Then
            AddSuplements(ordernr, server, offerPar)
        End If
        ' Holds the program's result, not the AddSuplements outcome, which is not captured.
        Return returnCode
    End Function
    ''' <summary>
    ''' Funksjonen kaller dtp233CL for å slette en tidslinje.
    ''' </summary>
    ''' <param name="tidlinje">Tidlinjen som skal slettes.
    ''' </param>     
    Public Shared Function SletteTidlinje(ByVal tidlinje As Tidlinje, ByVal server As Iseries.Server) As TidlinjeReturkode
        ' Starts as Ingen_feil_00 and is replaced once the return code has been read after the
        ' call.
        Dim tidlinjerk As New TidlinjeReturkode
        tidlinjerk = TidlinjeReturkode.Ingen_feil_00
        Using cmd = New iDB2Command()
            ' Same program and the same fourteen-field layout as EndreTidlinje; only the
            ' processing code differs, so any change to the parameter list must be made in both
            ' methods.
            cmd.CommandText = "call ixneRa.dtp233CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            ' Every field of the time line is sent, even for a delete, because the program expects
            ' the full record in fixed positions.
            Dim sqlparordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            sqlparordrenr.Direction = ParameterDirection.InputOutput
            sqlparordrenr.Value = tidlinje.Ordrenr
            Dim sqlpardatalinjenummer As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            sqlpardatalinjenummer.Direction = ParameterDirection.InputOutput
            sqlpardatalinjenummer.Value = tidlinje.DatalinjeNummer
            Dim sqlparsekvensnummer As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
            sqlparsekvensnummer.Direction = ParameterDirection.InputOutput
            sqlparsekvensnummer.Value = tidlinje.SekvensNummer
            Dim sqlparlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            sqlparlinjetype.Direction = ParameterDirection.InputOutput
            sqlparlinjetype.Value = tidlinje.Linjetype
            Dim sqlpareffektivtid As New iDB2Parameter("sum_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpareffektivtid.Direction = ParameterDirection.InputOutput
            sqlpareffektivtid.Value = tidlinje.Sum_Effektiv_Tid
            Dim sqlparfakturertid As New iDB2Parameter("sum_fakturert_tid", iDB2DbType.iDB2Char)
            sqlparfakturertid.Direction = ParameterDirection.InputOutput
            sqlparfakturertid.Value = tidlinje.Sum_Fakturert_Tid
            Dim sqlparmekanikernr As New iDB2Parameter("mekanikernr", iDB2DbType.iDB2Char)
            sqlparmekanikernr.Direction = ParameterDirection.InputOutput
            sqlparmekanikernr.Value = tidlinje.MekanikerNr
            Dim sqlparmekanikertekst As New iDB2Parameter("mekanikertekst", iDB2DbType.iDB2Char)
            sqlparmekanikertekst.Direction = ParameterDirection.InputOutput
            sqlparmekanikertekst.Value = tidlinje.MekanikerTekst
            Dim sqlpartimer_effektiv_tid As New iDB2Parameter("timer_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpartimer_effektiv_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_effektiv_tid.Value = tidlinje.Timer_Effektiv_Tid
            Dim sqlpartimer_fakturert_tid As New iDB2Parameter("timer_fakturert_tid", iDB2DbType.iDB2Char)
            sqlpartimer_fakturert_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_fakturert_tid.Value = tidlinje.Timer_Fakturert_Tid
            Dim sqlpartimepris As New iDB2Parameter("timepris", iDB2DbType.iDB2Char)
            sqlpartimepris.Direction = ParameterDirection.InputOutput
            sqlpartimepris.Value = tidlinje.Timepris
            Dim sqlpardato As New iDB2Parameter("dato", iDB2DbType.iDB2Char)
            sqlpardato.Direction = ParameterDirection.InputOutput
            sqlpardato.Value = tidlinje.Dato
            Dim sqlparbehandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
            sqlparbehandlingskode.Direction = ParameterDirection.InputOutput
            ' Processing code "23" is what separates this call from the edit in EndreTidlinje,
            ' which sends "21" to the same program.
            sqlparbehandlingskode.Value = "23"
            Dim sqlparreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            sqlparreturkode.Direction = ParameterDirection.InputOutput
            ' Initialised to "00" and replaced by the program with its result code.
            sqlparreturkode.Value = "00"
            ' Positional order shared with EndreTidlinje and HentTidlinjeSum: order and line
            ' identity, line type, the two sums, mechanic number and text, the two hour fields,
            ' hourly price, date, processing code, return code.
            With cmd.Parameters
                .Add(sqlparordrenr)
                .Add(sqlpardatalinjenummer)
                .Add(sqlparsekvensnummer)
                .Add(sqlparlinjetype)
                .Add(sqlpareffektivtid)
                .Add(sqlparfakturertid)
                .Add(sqlparmekanikernr)
                .Add(sqlparmekanikertekst)
                .Add(sqlpartimer_effektiv_tid)
                .Add(sqlpartimer_fakturert_tid)
                .Add(sqlpartimepris)
                .Add(sqlpardato)
                .Add(sqlparbehandlingskode)
                .Add(sqlparreturkode)
            End With
            ' Output values other than the return code are ignored, so the caller's tidlinje is
            ' not changed by a delete.
            cmd.ExecuteNonQuery()
            ' Trim removes the padding of the fixed-width character field, so a padded value such
            ' as "51" followed by spaces still matches the codes below.
            Dim returkode As String = sqlparreturkode.Value.ToString.Trim
            If returkode = "51" Then
                tidlinjerk = TidlinjeReturkode.Ikke_funnet_51
            ElseIf returkode = "52" Then
                tidlinjerk = TidlinjeReturkode.Finnes_52
            ElseIf returkode = "53" Then
                tidlinjerk = TidlinjeReturkode.Ikke_tillatt_53
            ElseIf returkode = "54" Then
                tidlinjerk = TidlinjeReturkode.Ugyldig_linjetype_54
            ElseIf returkode = "56" Then
                tidlinjerk = TidlinjeReturkode.Slettet_56
            ElseIf returkode = "61" Then
                tidlinjerk = TidlinjeReturkode.Feil_i_mekanikernr_61
            ElseIf returkode = "62" Then
                tidlinjerk = TidlinjeReturkode.Feil_i_dato_62
            ElseIf returkode = "99" Then
                tidlinjerk = TidlinjeReturkode.Generell_feil_99
            Else
                ' Any code not listed, including "00" and also unlisted values such as "55", is
                ' treated as success, so a new code from the program is reported as Ingen_feil_00.
                tidlinjerk = TidlinjeReturkode.Ingen_feil_00
            End If
        End Using
        ' Returns the mapped code; a result of Slettet_56 comes only from the program sending
        ' "56".
        Return tidlinjerk
    End Function

    ''' <summary>
    ''' Edits one time line through dtp233CL with processing code "21". tidlinje is ByRef, and on
    ''' success every field is replaced with the values the program sends back. On any listed error
    ''' code tidlinje keeps the values the caller passed in. For example, if the call returns "61",
    ''' the method returns Feil_i_mekanikernr_61 and tidlinje is left untouched.
    ''' </summary>
    Public Shared Function EndreTidlinje(ByRef tidlinje As Tidlinje, ByVal server As Iseries.Server) As TidlinjeReturkode
        Dim tidlinjerk As New TidlinjeReturkode
        tidlinjerk = TidlinjeReturkode.Ingen_feil_00
        Using cmd = New iDB2Command()
            ' Identical command text to SletteTidlinje; the processing code further down is the
            ' only thing that makes this an edit.
            cmd.CommandText = "call ixneRa.dtp233CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            Dim sqlparordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            sqlparordrenr.Direction = ParameterDirection.InputOutput
            sqlparordrenr.Value = tidlinje.Ordrenr
            Dim sqlpardatalinjenummer As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            sqlpardatalinjenummer.Direction = ParameterDirection.InputOutput
            sqlpardatalinjenummer.Value = tidlinje.DatalinjeNummer
            Dim sqlparsekvensnummer As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
            sqlparsekvensnummer.Direction = ParameterDirection.InputOutput
            sqlparsekvensnummer.Value = tidlinje.SekvensNummer
            Dim sqlparlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            sqlparlinjetype.Direction = ParameterDirection.InputOutput
            sqlparlinjetype.Value = tidlinje.Linjetype
            Dim sqlpareffektivtid As New iDB2Parameter("sum_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpareffektivtid.Direction = ParameterDirection.InputOutput
            sqlpareffektivtid.Value = tidlinje.Sum_Effektiv_Tid
            Dim sqlparfakturertid As New iDB2Parameter("sum_fakturert_tid", iDB2DbType.iDB2Char)
            sqlparfakturertid.Direction = ParameterDirection.InputOutput
            sqlparfakturertid.Value = tidlinje.Sum_Fakturert_Tid
            Dim sqlparmekanikernr As New iDB2Parameter("mekanikernr", iDB2DbType.iDB2Char)
            sqlparmekanikernr.Direction = ParameterDirection.InputOutput
            sqlparmekanikernr.Value = tidlinje.MekanikerNr
            Dim sqlparmekanikertekst As New iDB2Parameter("mekanikertekst", iDB2DbType.iDB2Char)
            sqlparmekanikertekst.Direction = ParameterDirection.InputOutput
            sqlparmekanikertekst.Value = tidlinje.MekanikerTekst
            Dim sqlpartimer_effektiv_tid As New iDB2Parameter("timer_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpartimer_effektiv_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_effektiv_tid.Value = tidlinje.Timer_Effektiv_Tid
            Dim sqlpartimer_fakturert_tid As New iDB2Parameter("timer_fakturert_tid", iDB2DbType.iDB2Char)
            sqlpartimer_fakturert_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_fakturert_tid.Value = tidlinje.Timer_Fakturert_Tid
            Dim sqlpartimepris As New iDB2Parameter("timepris", iDB2DbType.iDB2Char)
            sqlpartimepris.Direction = ParameterDirection.InputOutput
            sqlpartimepris.Value = tidlinje.Timepris
            Dim sqlpardato As New iDB2Parameter("dato", iDB2DbType.iDB2Char)
            sqlpardato.Direction = ParameterDirection.InputOutput
            sqlpardato.Value = tidlinje.Dato
            Dim sqlparbehandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
            sqlparbehandlingskode.Direction = ParameterDirection.InputOutput
            ' Processing code "21" selects the edit behaviour of dtp233CL, where "23" in
            ' SletteTidlinje selects delete.
            sqlparbehandlingskode.Value = "21"
            Dim sqlparreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            sqlparreturkode.Direction = ParameterDirection.InputOutput
            sqlparreturkode.Value = "00"
            With cmd.Parameters
                .Add(sqlparordrenr)
                .Add(sqlpardatalinjenummer)
                .Add(sqlparsekvensnummer)
                .Add(sqlparlinjetype)
                .Add(sqlpareffektivtid)
                .Add(sqlparfakturertid)
                .Add(sqlparmekanikernr)
                .Add(sqlparmekanikertekst)
                .Add(sqlpartimer_effektiv_tid)
                .Add(sqlpartimer_fakturert_tid)
                .Add(sqlpartimepris)
                .Add(sqlpardato)
                .Add(sqlparbehandlingskode)
                .Add(sqlparreturkode)
            End With
            ' After this call each InputOutput parameter holds the value the program left in that
            ' field, which may differ from what was sent, for example recalculated sums.
            cmd.ExecuteNonQuery()
            ' Trimmed for the same reason as in SletteTidlinje: padded character fields would not
            ' match the two-character codes otherwise.
            Dim returkode As String = sqlparreturkode.Value.ToString.Trim
            If returkode = "51" Then
                tidlinjerk = TidlinjeReturkode.Ikke_funnet_51
            ElseIf returkode = "52" Then
                tidlinjerk = TidlinjeReturkode.Finnes_52
            ElseIf returkode = "53" Then
                tidlinjerk = TidlinjeReturkode.Ikke_tillatt_53
            ElseIf returkode = "54" Then
                tidlinjerk = TidlinjeReturkode.Ugyldig_linjetype_54
            ElseIf returkode = "56" Then
                tidlinjerk = TidlinjeReturkode.Slettet_56
            ElseIf returkode = "61" Then
                tidlinjerk = TidlinjeReturkode.Feil_i_mekanikernr_61
            ElseIf returkode = "62" Then
                tidlinjerk = TidlinjeReturkode.Feil_i_dato_62
            ElseIf returkode = "99" Then
                tidlinjerk = TidlinjeReturkode.Generell_feil_99
            Else
                ' Only this branch writes back, so any unlisted code also counts as success and
                ' overwrites tidlinje with whatever the program returned.
                tidlinjerk = TidlinjeReturkode.Ingen_feil_00
                ' Each value is trimmed before it is stored, so callers get field contents without
                ' the padding of the fixed-width fields. Values the program changed, for example
                ' the sums, replace the caller's input.
                With tidlinje
                    .Ordrenr = sqlparordrenr.Value.ToString.Trim
                    .DatalinjeNummer = sqlpardatalinjenummer.Value.ToString.Trim
                    .SekvensNummer = sqlparsekvensnummer.Value.ToString.Trim
                    .Linjetype = sqlparlinjetype.Value.ToString.Trim
                    .Sum_Effektiv_Tid = sqlpareffektivtid.Value.ToString.Trim
                    .Sum_Fakturert_Tid = sqlparfakturertid.Value.ToString.Trim
                    .MekanikerNr = sqlparmekanikernr.Value.ToString.Trim
                    .MekanikerTekst = sqlparmekanikertekst.Value.ToString.Trim
                    .Timer_Effektiv_Tid = sqlpartimer_effektiv_tid.Value.ToString.Trim
                    .Timer_Fakturert_Tid = sqlpartimer_fakturert_tid.Value.ToString.Trim
                    .Timepris = sqlpartimepris.Value.ToString.Trim
                    .Dato = sqlpardato.Value.ToString.Trim
                End With
            End If
        End Using
        ' The caller reads both this code and the updated tidlinje; on success they must use the
        ' modified object rather than any copy taken before the call.
        Return tidlinjerk
    End Function
    ''' <summary>
    ''' Funksjon for å hente en sum av alle tidlinjene for en ordre.
    ''' </summary>
    ''' <param name="ordrenr">Ordrenummeret som tidslinjene ligger inn under.</param>
    ''' <param name="server">Iseriesserveren det kjøres mot.</param>
    Public Shared Function HentTidlinjeSum(ordrenr As String, server As Iseries.Server) As TidlinjeSum
        ' Gets the order-level totals by calling dtp232CL with processing code "01" and only the
        ' order number filled in. Every other field is sent blank. Only the order number and the
        ' two sums are read back into a new TidlinjeSum. The return code is never inspected, so a
        ' failed lookup still produces a TidlinjeSum built from whatever the fields hold after the
        ' call; only an exception from the call stops it.
        Dim tidlinjesum As New TidlinjeSum
        Using cmd = New iDB2Command()
            cmd.Connection = server.Connection
            ' A different program from the one that edits and deletes, but with the same
            ' fourteen-field positional layout, so the Add order below must match dtp233CL's as
            ' well.
            cmd.CommandText = "call ixneRa.dtp232CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim sqlparordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            sqlparordrenr.Direction = ParameterDirection.InputOutput
            sqlparordrenr.Value = ordrenr
            Dim sqlpardatalinjenummer As New iDB2Parameter("datalinjenr", iDB2DbType.iDB2Char)
            sqlpardatalinjenummer.Direction = ParameterDirection.InputOutput
            ' Line-level fields are sent empty because the call asks about the whole order, not a
            ' single time line.
            sqlpardatalinjenummer.Value = ""
            Dim sqlparsekvensnummer As New iDB2Parameter("sekvensnr", iDB2DbType.iDB2Char)
            sqlparsekvensnummer.Direction = ParameterDirection.InputOutput
            sqlparsekvensnummer.Value = ""
            Dim sqlparlinjetype As New iDB2Parameter("linjetype", iDB2DbType.iDB2Char)
            sqlparlinjetype.Direction = ParameterDirection.InputOutput
            sqlparlinjetype.Value = ""
            Dim sqlpareffektivtid As New iDB2Parameter("sum_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpareffektivtid.Direction = ParameterDirection.InputOutput
            sqlpareffektivtid.Value = ""
            Dim sqlparfakturertid As New iDB2Parameter("sum_fakturert_tid", iDB2DbType.iDB2Char)
            sqlparfakturertid.Direction = ParameterDirection.InputOutput
            sqlparfakturertid.Value = ""
            Dim sqlparmekanikernr As New iDB2Parameter("mekanikernr", iDB2DbType.iDB2Char)
            sqlparmekanikernr.Direction = ParameterDirection.InputOutput
            sqlparmekanikernr.Value = ""
            Dim sqlparmekanikertekst As New iDB2Parameter("mekanikertekst", iDB2DbType.iDB2Char)
            sqlparmekanikertekst.Direction = ParameterDirection.InputOutput
            sqlparmekanikertekst.Value = ""
            Dim sqlpartimer_effektiv_tid As New iDB2Parameter("timer_effektiv_tid", iDB2DbType.iDB2Char)
            sqlpartimer_effektiv_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_effektiv_tid.Value = ""
            Dim sqlpartimer_fakturert_tid As New iDB2Parameter("timer_fakturert_tid", iDB2DbType.iDB2Char)
            sqlpartimer_fakturert_tid.Direction = ParameterDirection.InputOutput
            sqlpartimer_fakturert_tid.Value = ""
            Dim sqlpartimepris As New iDB2Parameter("timepris", iDB2DbType.iDB2Char)
            sqlpartimepris.Direction = ParameterDirection.InputOutput
            sqlpartimepris.Value = ""
            Dim sqlpardato As New iDB2Parameter("dato", iDB2DbType.iDB2Char)
            sqlpardato.Direction = ParameterDirection.InputOutput
            sqlpardato.Value = ""
            Dim sqlparbehandlingskode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char)
            sqlparbehandlingskode.Direction = ParameterDirection.InputOutput
            ' Processing code "01" selects the summing behaviour of dtp232CL.
            sqlparbehandlingskode.Value = "01"
            Dim sqlparreturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            sqlparreturkode.Direction = ParameterDirection.InputOutput
            sqlparreturkode.Value = "00"
            With cmd.Parameters
                .Add(sqlparordrenr)
                .Add(sqlpardatalinjenummer)
                .Add(sqlparsekvensnummer)
                .Add(sqlparlinjetype)
                .Add(sqlpareffektivtid)
                .Add(sqlparfakturertid)
                .Add(sqlparmekanikernr)
                .Add(sqlparmekanikertekst)
                .Add(sqlpartimer_effektiv_tid)
                .Add(sqlpartimer_fakturert_tid)
                .Add(sqlpartimepris)
                .Add(sqlpardato)
                .Add(sqlparbehandlingskode)
                .Add(sqlparreturkode)
            End With
            ' The program fills the output fields in place; the single-line fields such as
            ' mechanic and date are ignored afterwards.
            cmd.ExecuteNonQuery()
            ' Only three outputs are copied. The order number is taken from the program's output
            ' rather than the ordrenr argument, and each value is trimmed of field padding.
            With tidlinjesum
                .Ordrenr = sqlparordrenr.Value.ToString.Trim
                .Sum_Effektiv_Tid = sqlpareffektivtid.Value.ToString.Trim
                .Sum_Fakturert_Tid = sqlparfakturertid.Value.ToString.Trim
            End With
        End Using
        ' Returns a new object on every call; nothing is cached, so each call goes to the database
        ' again.
        Return tidlinjesum
    End Function

#End Region

End Class

End Namespace
