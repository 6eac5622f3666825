Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries


Namespace Faktura

    ''' <summary>
    ''' Shared helpers around stored procedures in the ixneRa library. Every call binds its
    ''' parameters as InputOutput CHAR values to positional "?" markers. The order of the
    ''' Parameters.Add calls must match the procedure's parameter order and the number of markers,
    ''' or every later value shifts. No method opens or closes server.Connection, so it must already
    ''' be open.
    ''' </summary>
    Public Class VerkstedRutiner


        ''' <summary>
        ''' Runs dtp316r for one order and turns its two-character return code into flags, with the
        ''' faulty line's number, text and code as the program returns them. At most one specific flag
        ''' is set, and HarFeil is True whenever one is.
        ''' </summary>
        Public Shared Function FeilsjekkSalgskanal(ordrenr As String, server As Server) As FeilsjekkSalgskanalResult
            ' res is created before the command, so the constructor's defaults hold for any field
            ' the code below does not set. The three text fields are overwritten after every call.
            ' Each flag changes only when the return code matches its branch.
            Dim res = New FeilsjekkSalgskanalResult

            Using cmd As New iDB2Command
                ' Disposing the command at End Using leaves server.Connection as it was, so the
                ' same open connection can serve the next call from this class or from the caller.
                cmd.Connection = server.Connection

                ' Five markers for the five parameters added below. The order number is sent as
                ' given, and the other three inputs go out blank.
                cmd.CommandText = "call ixneRa.dtp316r(?,?,?,?,?)"

                Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenr.Direction = ParameterDirection.InputOutput
                ' The order number goes in exactly as the caller passed it, with no trimming or
                ' padding. The parameter is InputOutput, so the procedure could write a value back
                ' into it, but this method never reads it after the call.
                prOrdrenr.Value = ordrenr

                Dim prLinjenr As New iDB2Parameter("linjenr", iDB2DbType.iDB2Char)
                prLinjenr.Direction = ParameterDirection.InputOutput
                ' Blank on the way in. After the call this parameter holds the line number the
                ' procedure reports, which is trimmed and copied into LinjenrMedFeil.
                prLinjenr.Value = ""


                Dim prFeilkode As New iDB2Parameter("feilkode", iDB2DbType.iDB2Char)
                prFeilkode.Direction = ParameterDirection.InputOutput
                ' Blank on the way in. After the call it holds the error code text for the faulty
                ' line, which ends up trimmed in Feilkoder.
                prFeilkode.Value = ""

                Dim prLinjetekst As New iDB2Parameter("linjetekst", iDB2DbType.iDB2Char)
                prLinjetekst.Direction = ParameterDirection.InputOutput
                ' Blank on the way in. It returns the faulty line's text, and only surrounding
                ' blanks are removed before it is stored in LinjetekstMedFeil.
                prLinjetekst.Value = ""


                Dim prReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                prReturkode.Direction = ParameterDirection.InputOutput
                prReturkode.Value = "01"


                ' The Add calls set the binding order: ordrenr, linjenr, feilkode, linjetekst,
                ' returkode. feilkode is bound third and linjetekst fourth, which is not the order
                ' they are read back below. That does not matter, because each value is read
                ' through its own variable and not by position.
                cmd.Parameters.Add(prOrdrenr)
                cmd.Parameters.Add(prLinjenr)
                cmd.Parameters.Add(prFeilkode)
                cmd.Parameters.Add(prLinjetekst)
                cmd.Parameters.Add(prReturkode)


                ' Any provider error during the call becomes an exception that leaves the method
                ' before res is returned. The caller therefore gets either a complete result or an
                ' exception, never a half-filled result.
                cmd.ExecuteNonQuery()
                ' Trimmed before comparison, so padding from the CHAR parameter does not stop "00"
                ' from matching.
                Dim returKode = prReturkode.Value.ToString.Trim
                ' All three texts are copied before the return code is examined, so they are
                ' filled for "00" and for unlisted codes too. Whether these fields are empty says
                ' nothing about success; only the flags do.
                res.LinjenrMedFeil = prLinjenr.Value.ToString.Trim
                res.LinjetekstMedFeil = prLinjetekst.Value.ToString.Trim
                res.Feilkoder = prFeilkode.Value.ToString.Trim

                ' Codes not listed below, including an unchanged "01", set no flag, so the result
                ' then reads as no error.
                If returKode = "00" Then ' OK
                    res.HarFeil = False
                ElseIf returKode = "52" Then ' Ordrenummer ikke funnet, eller fompr ikke 0
                    ' "52" and "51" set the same two flags, and returKode is a local variable that
                    ' is not kept. A caller therefore cannot tell these two codes apart from the
                    ' result. A call returning "51" gives HarFeil True and FeilOrdrenr True,
                    ' exactly as "52" does.
                    res.HarFeil = True
                    res.FeilOrdrenr = True
                ElseIf returKode = "51" Then ' Ordrenummer ikke funnet, eller fompr ikke 0
                    res.HarFeil = True
                    res.FeilOrdrenr = True
                ElseIf returKode = "53" Then  ' Salgskanal eller Mvakode er ugyldig/null .. fest i toppbanner
                    res.HarFeil = True
                    ' For "53", FeilOrdrenr, MvaFlyttetMenIntern, AvvikMvakode and UkjentFeil keep
                    ' their constructor value of False. Only this flag and HarFeil become True.
                    res.FeilSalgskanalEllerMvakode = True
                ElseIf returKode = "54" Then  ' Salgskanal internt ... feilet pga at det er mva (må flyttes)
                    res.HarFeil = True
                    ' "54" alone sets MvaFlyttetMenIntern, together with HarFeil.
                    res.MvaFlyttetMenIntern = True
                ElseIf returKode = "81" Then  ' Avvik mva
                    res.HarFeil = True
                    ' "81" alone sets AvvikMvakode, together with HarFeil.
                    res.AvvikMvakode = True
                ElseIf returKode = "99" Then  ' Ukjent/annen feil
                    res.HarFeil = True
                    ' "99" maps to UkjentFeil. A code that matches no branch at all, such as "01"
                    ' or "70", sets neither this flag nor HarFeil.
                    res.UkjentFeil = True
                End If
            End Using

            ' The return happens after End Using, so the command is already disposed. res holds
            ' only strings and Booleans copied out of the parameters, so it does not depend on the
            ' command.
            Return res

        End Function

        'Overstyring av betaler
        Public Shared Sub HentOverstyrtBetalerOrdre2(ordrenr As String, ByRef navn As String, ByRef adr1 As String, ByRef adr2 As String, ByRef postnr As String, ByRef poststed As String, ByRef land As String, ByRef retur As String, ByVal server As Server)
            'Overstyring av betaler
            'Henter navn og adresse
            Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            ' Reads the overriding payer for an order through the nine-parameter dtp311r, with
            ' postal code, place and country as separate values. The incoming return code is "01".
            prOrdrenr.Direction = ParameterDirection.InputOutput
            ' Unlike FeilsjekkSalgskanal, the parameters here are built before the command exists.
            ' They are plain objects until the Parameters.Add calls inside the Using block attach
            ' them to the command.
            prOrdrenr.Value = ordrenr

            Dim prKode As iDB2Parameter
            prKode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            prKode.Direction = ParameterDirection.InputOutput
            ' The write methods send this same kode with "21" as the incoming return code.
            prKode.Value = "4"

            Dim prNavn As iDB2Parameter
            prNavn = New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            prNavn.Direction = ParameterDirection.InputOutput
            ' The name and address parameters go in blank. Whatever the procedure writes into them
            ' is what the ByRef arguments receive after the call.
            prNavn.Value = ""


            Dim prAdr1 As iDB2Parameter
            prAdr1 = New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            prAdr1.Direction = ParameterDirection.InputOutput
            prAdr1.Value = ""


            Dim prAdr2 As iDB2Parameter
            prAdr2 = New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            prAdr2.Direction = ParameterDirection.InputOutput
            prAdr2.Value = ""


            Dim prPostnr As iDB2Parameter
            prPostnr = New iDB2Parameter("postnr", iDB2DbType.iDB2Char)
            prPostnr.Direction = ParameterDirection.InputOutput
            prPostnr.Value = ""


            Dim prPoststed As iDB2Parameter
            prPoststed = New iDB2Parameter("poststed", iDB2DbType.iDB2Char)
            prPoststed.Direction = ParameterDirection.InputOutput
            prPoststed.Value = ""


            Dim prLand As iDB2Parameter
            prLand = New iDB2Parameter("land", iDB2DbType.iDB2Char)
            prLand.Direction = ParameterDirection.InputOutput
            prLand.Value = ""


            Dim prRetur As iDB2Parameter
            prRetur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            prRetur.Direction = ParameterDirection.InputOutput
            prRetur.Value = "01"


            ' Within this With block, members starting with a dot refer to cmd, and in the nested
            ' With they refer to cmd.Parameters. Leaving either With block disposes nothing; only
            ' End Using disposes the command.
            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection

                    ' Nine markers for nine parameters. HentOverstyrtBetalerOrdre calls the same
                    ' procedure with seven, using one postal address field instead of three.
                    .CommandText = "call ixneRa.dtp311r(?,?,?,?,?,?,?,?,?)"


                    With .Parameters
                        ' Binding is by position: ordrenr, kode, navn, adr1, adr2, postnr,
                        ' poststed, land, and retur last. Moving any Add changes which procedure
                        ' parameter each value lands in.
                        .Add(prOrdrenr)
                        .Add(prKode)
                        .Add(prNavn)
                        .Add(prAdr1)
                        .Add(prAdr2)
                        .Add(prPostnr)
                        .Add(prPoststed)
                        .Add(prLand)
                        .Add(prRetur)
                    End With

                    ' The ByRef arguments are assigned only after End Using. If this call throws,
                    ' they keep the values the caller passed in.
                    .ExecuteNonQuery()

                End With
            End Using

            ' The name, both address lines and retur are returned untrimmed, so trailing CHAR
            ' padding stays; only postnr, poststed and land are trimmed. Callers must trim retur
            ' before comparing it.
            navn = prNavn.Value.ToString()
            adr1 = prAdr1.Value.ToString
            adr2 = prAdr2.Value.ToString()
            postnr = prPostnr.Value.ToString.Trim()  'Fjernet mellomrom
            poststed = prPoststed.Value.ToString.Trim()
            land = prLand.Value.ToString.Trim()
            ' Nothing here inspects retur, so the method returns normally whatever code the
            ' procedure returns. Only the caller can decide from retur whether navn and the
            ' address values mean anything.
            retur = prRetur.Value.ToString()
        End Sub

        ''' <summary>
        ''' Reads the overriding payer through the seven-parameter dtp311r, where postal code and
        ''' place come back as one postadr value. All five outputs, retur included, are returned
        ''' untrimmed.
        ''' </summary>
        Public Shared Sub HentOverstyrtBetalerOrdre(ordrenr As String, ByRef navn As String, ByRef adr1 As String, ByRef adr2 As String, ByRef postadr As String, ByRef retur As String, ByVal server As Server)
            'Overstyring av betaler
            'Henter navn og adresse
            Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            prOrdrenr.Direction = ParameterDirection.InputOutput
            ' This uses the same order number and the same kode "4" as the nine-parameter read.
            ' The two reads differ only in how many parameters are bound and in how the postal
            ' part comes back.
            prOrdrenr.Value = ordrenr

            Dim prKode As iDB2Parameter
            prKode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            prKode.Direction = ParameterDirection.InputOutput
            prKode.Value = "4"

            Dim prNavn As iDB2Parameter
            prNavn = New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            prNavn.Direction = ParameterDirection.InputOutput
            prNavn.Value = ""


            Dim prAdr1 As iDB2Parameter
            prAdr1 = New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            prAdr1.Direction = ParameterDirection.InputOutput
            prAdr1.Value = ""


            Dim prAdr2 As iDB2Parameter
            prAdr2 = New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            prAdr2.Direction = ParameterDirection.InputOutput
            prAdr2.Value = ""


            Dim prPostadr As iDB2Parameter
            prPostadr = New iDB2Parameter("postadr", iDB2DbType.iDB2Char)
            prPostadr.Direction = ParameterDirection.InputOutput
            prPostadr.Value = ""


            Dim prRetur As iDB2Parameter
            prRetur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            prRetur.Direction = ParameterDirection.InputOutput
            prRetur.Value = "01"


            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection

                    ' The marker count in this call text and the list of Adds below have to change
                    ' together. Each of the seven markers takes the parameter added in the same
                    ' position.
                    .CommandText = "call ixneRa.dtp311r(?,?,?,?,?,?,?)"


                    With .Parameters
                        ' The order is ordrenr, kode, navn, adr1, adr2, postadr, retur. postadr
                        ' takes the sixth position, which the nine-parameter form gives to postnr.
                        .Add(prOrdrenr)
                        .Add(prKode)
                        .Add(prNavn)
                        .Add(prAdr1)
                        .Add(prAdr2)
                        .Add(prPostadr)
                        .Add(prRetur)
                    End With

                    ' As in the nine-parameter read, the ByRef outputs are assigned only after the
                    ' command has run and been disposed. An exception therefore leaves them as the
                    ' caller passed them.
                    .ExecuteNonQuery()

                End With
            End Using

            navn = prNavn.Value.ToString()
            adr1 = prAdr1.Value.ToString
            adr2 = prAdr2.Value.ToString()
            postadr = prPostadr.Value.ToString()
            retur = prRetur.Value.ToString()
        End Sub

        ''' <summary>
        ''' Writes an overriding payer for the order through the nine-parameter dtp311r. The inputs
        ''' are sent as given, with no trimming or length check, and only retur is read back.
        ''' </summary>
        Public Shared Sub OverstyrBetalerOrdre2(ordrenr As String, navn As String, adr1 As String, adr2 As String, postnr As String, poststed As String, land As String, ByRef retur As String, ByVal server As Server)
            Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            prOrdrenr.Direction = ParameterDirection.InputOutput
            ' Every input is bound as the caller gives it. The procedure receives these strings in
            ' the positions below, and this method fixes kode at "4" and retur at "21".
            prOrdrenr.Value = ordrenr

            Dim prKode As iDB2Parameter
            prKode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            prKode.Direction = ParameterDirection.InputOutput
            prKode.Value = "4"

            Dim prNavn As iDB2Parameter
            prNavn = New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            prNavn.Direction = ParameterDirection.InputOutput
            prNavn.Value = navn


            Dim prAdr1 As iDB2Parameter
            prAdr1 = New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            prAdr1.Direction = ParameterDirection.InputOutput
            prAdr1.Value = adr1


            Dim prAdr2 As iDB2Parameter
            prAdr2 = New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            prAdr2.Direction = ParameterDirection.InputOutput
            prAdr2.Value = adr2


            Dim prPostnr As iDB2Parameter
            prPostnr = New iDB2Parameter("postnr", iDB2DbType.iDB2Char)
            prPostnr.Direction = ParameterDirection.InputOutput
            prPostnr.Value = postnr


            Dim prPoststed As iDB2Parameter
            prPoststed = New iDB2Parameter("poststed", iDB2DbType.iDB2Char)
            prPoststed.Direction = ParameterDirection.InputOutput
            prPoststed.Value = poststed


            Dim prLand As iDB2Parameter
            prLand = New iDB2Parameter("land", iDB2DbType.iDB2Char)
            prLand.Direction = ParameterDirection.InputOutput
            prLand.Value = land


            Dim prRetur As iDB2Parameter
            prRetur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            prRetur.Direction = ParameterDirection.InputOutput
            ' The read methods call the same procedure with the same kode but send "01" in this
            ' position.
            prRetur.Value = "21"

            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection

                    ' This is the same nine-marker call text as HentOverstyrtBetalerOrdre2. In
                    ' this code, what separates the write from the read is the "21" in the retur
                    ' slot and the name and address values that are filled in rather than blank.
                    .CommandText = "call ixneRa.dtp311r(?,?,?,?,?,?,?,?,?)"


                    With .Parameters
                        ' The order must match the read form exactly: ordrenr, kode, navn, adr1,
                        ' adr2, postnr, poststed, land, retur. A value read there can then be
                        ' written back through the same position.
                        .Add(prOrdrenr)
                        .Add(prKode)
                        .Add(prNavn)
                        .Add(prAdr1)
                        .Add(prAdr2)
                        .Add(prPostnr)
                        .Add(prPoststed)
                        .Add(prLand)
                        .Add(prRetur)
                    End With

                    ' The name and address parameters are InputOutput, but only retur is copied
                    ' back after the call. Anything the procedure writes into the other eight is
                    ' discarded.
                    .ExecuteNonQuery()

                End With
            End Using

            ' retur is returned untrimmed.
            retur = prRetur.Value.ToString
        End Sub

        ''' <summary>
        ''' Seven-parameter counterpart of OverstyrBetalerOrdre2, with postal code and place in one
        ''' postadr value. Only retur is read back, untrimmed.
        ''' </summary>
        Public Shared Sub OverstyrBetalerOrdre(ordrenr As String, navn As String, adr1 As String, adr2 As String, postadr As String, ByRef retur As String, ByVal server As Server)
            Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            prOrdrenr.Direction = ParameterDirection.InputOutput
            ' This mirrors OverstyrBetalerOrdre2, with postadr in place of postnr, poststed and
            ' land. ordrenr, kode "4" and retur "21" are set the same way.
            prOrdrenr.Value = ordrenr

            Dim prKode As iDB2Parameter
            prKode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            prKode.Direction = ParameterDirection.InputOutput
            prKode.Value = "4"

            Dim prNavn As iDB2Parameter
            prNavn = New iDB2Parameter("navn", iDB2DbType.iDB2Char)
            prNavn.Direction = ParameterDirection.InputOutput
            prNavn.Value = navn


            Dim prAdr1 As iDB2Parameter
            prAdr1 = New iDB2Parameter("adr1", iDB2DbType.iDB2Char)
            prAdr1.Direction = ParameterDirection.InputOutput
            prAdr1.Value = adr1


            Dim prAdr2 As iDB2Parameter
            prAdr2 = New iDB2Parameter("adr2", iDB2DbType.iDB2Char)
            prAdr2.Direction = ParameterDirection.InputOutput
            prAdr2.Value = adr2


            Dim prPostadr As iDB2Parameter
            prPostadr = New iDB2Parameter("postadr", iDB2DbType.iDB2Char)
            prPostadr.Direction = ParameterDirection.InputOutput
            ' postadr is sent as one value. This method neither splits nor joins postal code and
            ' place, so the caller must pass it in the form the procedure expects.
            prPostadr.Value = postadr

            Dim prRetur As iDB2Parameter
            prRetur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            prRetur.Direction = ParameterDirection.InputOutput
            prRetur.Value = "21"

            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection

                    ' The seven markers match the seven Adds below and the seven-parameter read in
                    ' HentOverstyrtBetalerOrdre.
                    .CommandText = "call ixneRa.dtp311r(?,?,?,?,?,?,?)"


                    With .Parameters
                        ' The order is ordrenr, kode, navn, adr1, adr2, postadr, retur, the same
                        ' as HentOverstyrtBetalerOrdre. A value read by that method can therefore
                        ' be written back through the same slot.
                        .Add(prOrdrenr)
                        .Add(prKode)
                        .Add(prNavn)
                        .Add(prAdr1)
                        .Add(prAdr2)
                        .Add(prPostadr)
                        .Add(prRetur)
                    End With

                    .ExecuteNonQuery()

                End With
            End Using

            ' If ExecuteNonQuery throws, this line is never reached and retur keeps the value the
            ' caller passed in.
            retur = prRetur.Value.ToString()
        End Sub


        ''' <summary>
        ''' Reads invoice details for an order from dtp225cl, with all outputs sent blank and the
        ''' return code set to "01". Every output is trimmed. The object is returned whatever
        ''' cmdreturkode says, so the caller has to check it. GenererFaktura takes this object and
        ''' sends its fields back to the same procedure.
        ''' </summary>
        Public Shared Function HentFakturaInfo(ordrenr As String, server As Server) As VerkstedFakturaInfo
            ' result is filled field by field only after the call has succeeded. If the call
            ' throws, the exception leaves the method before the With block and nothing is
            ' returned.
            Dim result As New VerkstedFakturaInfo

            Using cmd As New iDB2Command
                ' Seventeen markers for the seventeen parameters added below. GenererFaktura uses
                ' the same list in the same order.
                cmd.CommandText = "call ixneRa.dtp225cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Setting the connection after the call text is harmless, because both assignments
                ' only configure the command before it runs.
                cmd.Connection = server.Connection

                Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenr.Direction = ParameterDirection.InputOutput
                ' ordrenr is the only value this call supplies. It is also read back and trimmed
                ' below, so result.ordrenr holds the procedure's copy and not the caller's
                ' argument.
                prOrdrenr.Value = ordrenr
                Dim prOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                prOrdredato.Direction = ParameterDirection.InputOutput
                prOrdredato.Value = ""
                Dim prBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                prBelop.Direction = ParameterDirection.InputOutput
                prBelop.Value = ""
                Dim prOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                prOrdrestatus.Direction = ParameterDirection.InputOutput
                prOrdrestatus.Value = ""
                Dim prFakturatype As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                prFakturatype.Direction = ParameterDirection.InputOutput
                prFakturatype.Value = ""
                Dim prFormularkode_faktura As New iDB2Parameter("formularkode_faktura", iDB2DbType.iDB2Char)
                prFormularkode_faktura.Direction = ParameterDirection.InputOutput
                prFormularkode_faktura.Value = ""
                Dim prAntall_kopier As New iDB2Parameter("antall_kopier", iDB2DbType.iDB2Char)
                prAntall_kopier.Direction = ParameterDirection.InputOutput
                ' antall_kopier is a CHAR parameter like all the others, so the copy count reaches
                ' result as text and not as a number. Any arithmetic on it needs a conversion by
                ' the caller.
                prAntall_kopier.Value = ""
                Dim prFormularkode_kopi As New iDB2Parameter("formularkode_kopi", iDB2DbType.iDB2Char)
                prFormularkode_kopi.Direction = ParameterDirection.InputOutput
                prFormularkode_kopi.Value = ""
                Dim prSkriverid As New iDB2Parameter("skriverid", iDB2DbType.iDB2Char)
                prSkriverid.Direction = ParameterDirection.InputOutput
                prSkriverid.Value = ""

                Dim prFakturaDato = New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                prFakturaDato.Direction = ParameterDirection.InputOutput
                prFakturaDato.Value = ""
                Dim prForfallsdato = New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                prForfallsdato.Direction = ParameterDirection.InputOutput
                prForfallsdato.Value = ""
                Dim prForfallstid = New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                prForfallstid.Direction = ParameterDirection.InputOutput
                prForfallstid.Value = ""

                Dim prRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                prRegnr.Direction = ParameterDirection.InputOutput
                prRegnr.Value = ""
                Dim prRegnrBeskrivelse = New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                prRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                prRegnrBeskrivelse.Value = ""
                Dim prBetalerskundenr = New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                prBetalerskundenr.Direction = ParameterDirection.InputOutput
                prBetalerskundenr.Value = ""
                Dim prBetalersNavn = New iDB2Parameter("betalers_navn", iDB2DbType.iDB2Char)
                prBetalersNavn.Direction = ParameterDirection.InputOutput
                prBetalersNavn.Value = ""


                Dim prCmdReturkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                prCmdReturkode.Direction = ParameterDirection.InputOutput
                prCmdReturkode.Value = "01"


                With cmd.Parameters
                    ' The groups are ordrenr, eight order and print fields, three invoice-date and
                    ' due fields, four vehicle and payer fields, and then returkode. The blank
                    ' lines between the groups have no effect on binding.
                    .Add(prOrdrenr)
                    .Add(prOrdredato)
                    .Add(prBelop)
                    .Add(prOrdrestatus)
                    .Add(prFakturatype)
                    .Add(prFormularkode_faktura)
                    .Add(prAntall_kopier)
                    .Add(prFormularkode_kopi)
                    .Add(prSkriverid)

                    .Add(prFakturaDato)
                    .Add(prForfallsdato)
                    .Add(prForfallstid)

                    .Add(prRegnr)
                    .Add(prRegnrBeskrivelse)
                    .Add(prBetalerskundenr)
                    .Add(prBetalersNavn)
                    .Add(prCmdReturkode)
                End With


                ' ExecuteNonQuery is enough here, because everything this call returns comes back
                ' through the parameters. No result set is read, unlike the dtp281r calls further
                ' down.
                cmd.ExecuteNonQuery()


                With result
                    ' Values are trimmed here, so GenererFaktura later sends them back without
                    ' their padding.
                    .ordrenr = prOrdrenr.Value.ToString().Trim()
                    .ordredato = prOrdredato.Value.ToString().Trim()
                    .belop = prBelop.Value.ToString().Trim()
                    .ordrestatus = prOrdrestatus.Value.ToString().Trim()
                    .fakturatype = prFakturatype.Value.ToString().Trim()
                    ' formularkode_faktura is stored in the field formularkode, and
                    ' formularkode_kopi in formularkode_kopier. GenererFaktura maps them back by
                    ' these same field names, so renaming either side breaks the round trip.
                    .formularkode = prFormularkode_faktura.Value.ToString().Trim()
                    .antall_kopier = prAntall_kopier.Value.ToString().Trim()
                    .formularkode_kopier = prFormularkode_kopi.Value.ToString().Trim()
                    .skriverid = prSkriverid.Value.ToString().Trim()

                    .fakturadato = prFakturaDato.Value.ToString().Trim()
                    .forfallsdato = prForfallsdato.Value.ToString().Trim()
                    .forfallstid = prForfallstid.Value.ToString().Trim()

                    .regnr = prRegnr.Value.ToString().Trim()
                    .regnrbeskrivelse = prRegnrBeskrivelse.Value.ToString().Trim()
                    .betalerskundenr = prBetalerskundenr.Value.ToString().Trim()
                    .betalersnavn = prBetalersNavn.Value.ToString().Trim()
                    ' cmdreturkode is trimmed like the rest, so a caller can compare it with a
                    ' bare two-character code and padding does not matter.
                    .cmdreturkode = prCmdReturkode.Value.ToString().Trim()
                End With

            End Using

            ' result is returned after End Using. It contains only strings, so it no longer needs
            ' the disposed command.
            Return result
        End Function


        ''' <summary>
        ''' Builds an invoice in four steps. It sends the details back to dtp225cl, collects vehicle
        ''' and journal data, and polls dtp280r until it reports a final code. Only when that code
        ''' is "85" does it read the header, totals and lines from dtp281r. For any other code the
        ''' result holds only the vehicle and journal data and CmdRetur.
        ''' </summary>
        Public Shared Function GenererFaktura(vfi As VerkstedFakturaInfo, server As Server) As Verkstedfaktura
            ' result starts empty, and each step below fills its own part. An exception in any
            ' step ends the method without returning the partly filled object.
            Dim result As New Verkstedfaktura

            Using cmd As New iDB2Command
                ' Seventeen markers, as in HentFakturaInfo, for the seventeen parameters added
                ' below.
                cmd.CommandText = "call ixneRa.dtp225cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenr.Direction = ParameterDirection.InputOutput
                ' Every input here comes from vfi as it is. A caller may change fields of the
                ' object from HentFakturaInfo, such as fakturadato or skriverid, before passing it
                ' in, and the procedure then receives those changed values.
                prOrdrenr.Value = vfi.ordrenr

                Dim prOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                prOrdredato.Direction = ParameterDirection.InputOutput
                prOrdredato.Value = vfi.ordredato

                Dim prBelop As New iDB2Parameter("belop", iDB2DbType.iDB2Char)
                prBelop.Direction = ParameterDirection.InputOutput
                prBelop.Value = vfi.belop

                Dim prOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                prOrdrestatus.Direction = ParameterDirection.InputOutput
                prOrdrestatus.Value = vfi.ordrestatus

                Dim prFakturatype As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                prFakturatype.Direction = ParameterDirection.InputOutput
                prFakturatype.Value = vfi.fakturatype

                Dim prFormularkode_faktura As New iDB2Parameter("formularkode_faktura", iDB2DbType.iDB2Char)
                prFormularkode_faktura.Direction = ParameterDirection.InputOutput
                ' vfi.formularkode feeds the formularkode_faktura slot and vfi.formularkode_kopier
                ' feeds the formularkode_kopi slot. This is the inverse of the mapping in
                ' HentFakturaInfo.
                prFormularkode_faktura.Value = vfi.formularkode

                Dim prAntall_kopier As New iDB2Parameter("antall_kopier", iDB2DbType.iDB2Char)
                prAntall_kopier.Direction = ParameterDirection.InputOutput
                prAntall_kopier.Value = vfi.antall_kopier

                Dim prFormularkode_kopi As New iDB2Parameter("formularkode_kopi", iDB2DbType.iDB2Char)
                prFormularkode_kopi.Direction = ParameterDirection.InputOutput
                prFormularkode_kopi.Value = vfi.formularkode_kopier

                Dim prSkriverid As New iDB2Parameter("skriverid", iDB2DbType.iDB2Char)
                prSkriverid.Direction = ParameterDirection.InputOutput
                prSkriverid.Value = vfi.skriverid

                Dim prFakturaDato = New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                prFakturaDato.Direction = ParameterDirection.InputOutput
                prFakturaDato.Value = vfi.fakturadato

                Dim prForfallsdato = New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                prForfallsdato.Direction = ParameterDirection.InputOutput
                prForfallsdato.Value = vfi.forfallsdato

                Dim prForfallstid = New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                prForfallstid.Direction = ParameterDirection.InputOutput
                prForfallstid.Value = vfi.forfallstid

                Dim prRegnr = New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                prRegnr.Direction = ParameterDirection.InputOutput
                prRegnr.Value = vfi.regnr

                Dim prRegnrBeskrivelse = New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                prRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                prRegnrBeskrivelse.Value = vfi.regnrbeskrivelse

                Dim prBetalerskundenr = New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                prBetalerskundenr.Direction = ParameterDirection.InputOutput
                prBetalerskundenr.Value = vfi.betalerskundenr

                Dim prBetalersNavn = New iDB2Parameter("betalers_navn", iDB2DbType.iDB2Char)
                prBetalersNavn.Direction = ParameterDirection.InputOutput
                prBetalersNavn.Value = vfi.betalersnavn

                Dim prReturkode = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                prReturkode.Direction = ParameterDirection.InputOutput
                ' This is the same procedure and parameter list as HentFakturaInfo. Here the
                ' details come from vfi and the incoming return code is "08". None of this call's
                ' outputs are read back; only its effect on the order is used.
                prReturkode.Value = "08"


                With cmd.Parameters
                    ' The Add order is the same as in HentFakturaInfo. If the two lists differ, a
                    ' field's value is handed to the neighbouring procedure parameter.
                    .Add(prOrdrenr)
                    .Add(prOrdredato)
                    .Add(prBelop)
                    .Add(prOrdrestatus)
                    .Add(prFakturatype)
                    .Add(prFormularkode_faktura)
                    .Add(prAntall_kopier)
                    .Add(prFormularkode_kopi)
                    .Add(prSkriverid)

                    .Add(prFakturaDato)
                    .Add(prForfallsdato)
                    .Add(prForfallstid)

                    .Add(prRegnr)
                    .Add(prRegnrBeskrivelse)
                    .Add(prBetalerskundenr)
                    .Add(prBetalersNavn)
                    .Add(prReturkode)
                End With


                ' End Using disposes this first command before the vehicle lookup starts. The
                ' later steps create their own commands on the same connection.
                cmd.ExecuteNonQuery()
            End Using


            ' Finn ut kjenntegnet og modelltekst fra car-klassen
            Dim car As New Car
            ' The car is loaded from vfi.regnr, the registration number sent in the call above,
            ' and not from anything the procedure returned.
            car.load(vfi.regnr, server, False)

            Dim bilmerkeTekst As String = ""
            Dim bilmodellTekst As String = ""
            Dim bilmerkeTekst56 As String = ""
            Dim bilmodellTekst56 As String = ""
            Dim tekst20 As String = ""

            ' HentTekster gets car.RegNr as it stands after load. The five text variables above
            ' receive its results in the order brand, brand 56, a 20 text, model, model 56.
            car.HentTekster(car.RegNr, bilmerkeTekst, bilmerkeTekst56, tekst20, bilmodellTekst, bilmodellTekst56, server)

            ' The brand text comes only from the 56 variant and falls back to car.Brand when
            ' blank. The model text prefers the 56 variant, then the plain text, then
            ' car.ModelDesc.
            result.BilmerkeTekst = bilmerkeTekst56
            ' With brand 56 "", model "X" and model 56 "", BilmerkeTekst falls back to car.Brand
            ' and BilmodellTekst stays "X". With model 56 "X5", the model becomes "X5" instead.
            result.BilmodellTekst = bilmodellTekst

            If bilmodellTekst56.Trim <> "" Then
                result.BilmodellTekst = bilmodellTekst56
            End If

            If result.BilmerkeTekst.Trim = "" Then
                result.BilmerkeTekst = car.Brand
            End If

            If result.BilmodellTekst.Trim = "" Then
                result.BilmodellTekst = car.ModelDesc
            End If

            ' Hent bruker og referanse
            Dim custRef As String = ""
            Dim custIdUser As String = ""
            Dim CustomerUser As String = ""
            Dim custRefFax As String = ""
            ' An order without a known vehicle leaves RegNr blank, and GetCustomerRefs throws for that.
            If car.RegNr <> "" Then
                car.GetCustomerRefs(custRef, custIdUser, custRefFax, CustomerUser, server, "")
            End If


            ' Bil is set to the loaded car even when RegNr is blank, so this method always returns
            ' a Car object in Bil. HentFakturaKopi can leave Bil unset.
            result.Bil = car
            Dim jour = New RentaTec.WorkShop.OrderJournal
            ' Bruker, Referanse, arrival time and km come from the order journal found by order
            ' number.
            Dim journalId As String = RentaTec.WorkShop.WorkshopOrder.GetJournalId(vfi.ordrenr, server)
            jour.Load(journalId, server, "")

            custIdUser = jour.CustIdUser
            ' Bruker is taken from CustomerUser and Referanse from CustRef, both directly from the
            ' loaded journal.
            result.Bruker = jour.CustomerUser
            result.Referanse = jour.CustRef
            ' Only the hour and minute of InTime are kept and the seconds are set to 0. An InTime
            ' of 14:37:52 gives 14:37:00 on the InDate day. Inndato is stored as text in the
            ' format Date.ToString gives under the current culture.
            Dim inDato As New Date(jour.InDate.Year, jour.InDate.Month, jour.InDate.Day, _
                jour.InTime.Hour, jour.InTime.Minute, 0)
            result.Inndato = inDato.ToString
            result.Km = jour.CalcKm

            ' cmdRetur starts empty so the loop below runs at least once.
            Dim cmdRetur As String = ""

            ' Starte skriving av faktura
            Using cmdSkriv As New iDB2Command
                cmdSkriv.Connection = server.Connection
                ' The same command object and its two parameters are reused on every round of the
                ' loop below, rather than built afresh each time.
                cmdSkriv.CommandText = "call ixneRa.dtp280r(?,?)"

                Dim prOrdrenrS As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenrS.Direction = ParameterDirection.InputOutput
                ' ordrenr is set once and not reset in the loop. Because it is InputOutput,
                ' whatever the procedure writes back into it is what the next round sends.
                prOrdrenrS.Value = vfi.ordrenr

                Dim prCmdReturS As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                prCmdReturS.Direction = ParameterDirection.InputOutput
                prCmdReturS.Value = "01"

                cmdSkriv.Parameters.Add(prOrdrenrS)
                ' Only two parameters are bound, ordrenr first and retur second, matching the two
                ' markers.
                cmdSkriv.Parameters.Add(prCmdReturS)

                ' cmdkall counts completed calls, not sleeps or loop tests.
                Dim cmdkall As Integer = 0
                ' Polls dtp280r until it returns "52", "85" or "99". Each round sleeps 500 ms and
                ' the loop stops after 40 calls in any case, so it waits at most about 20 seconds
                ' plus call time. When it stops on the count, cmdRetur holds whatever the 40th
                ' call returned.
                While cmdRetur <> "52" AndAlso cmdRetur <> "85" AndAlso cmdRetur <> "99"

                    ' Reset before every call. The parameter is InputOutput, so without this the
                    ' previous round's output would be sent back in as input.
                    prCmdReturS.Value = "01"

                    ' Each round is a full, separate call. Between calls the loop waits only
                    ' through the fixed sleep below.
                    cmdSkriv.ExecuteNonQuery()

                    ' The pause follows every call, including one that returns a final code, so
                    ' even an "85" on the first try costs 500 ms.
                    System.Threading.Thread.Sleep(500)

                    ' Trimmed so that both the loop test and the "85" check below compare bare
                    ' codes. If the first call returns a code other than "52", "85" or "99" and
                    ' the second returns "85", the loop ends after two calls and about one second
                    ' of sleeping.
                    cmdRetur = prCmdReturS.Value.ToString.Trim

                    ' The count is checked after the call, so at most 40 calls are made.
                    cmdkall = cmdkall + 1

                    If cmdkall = 40 Then
                        Exit While
                    End If
                End While
            End Using

            ' Only "85" goes on to read the invoice. For "52", "99" or a code left after 40 calls,
            ' the caller gets the code through CmdRetur and no header fields or lines are filled.
            If cmdRetur.Trim <> "85" Then
                ' Only this code tells the caller how the wait ended. "52" or "99" means the loop
                ' stopped on that code, and any other value except "85" means the 40-call limit
                ' was reached.
                result.CmdRetur = cmdRetur
            Else

                ' This first stores the dtp280r code. The assignments inside the reader block
                ' below replace it with dtp281r's own return code, so a generated invoice reports
                ' dtp281r's code.
                result.CmdRetur = cmdRetur
                Using cmdFaktura As New iDB2Command
                    ' 46 markers for the 46 parameters added below. HentFakturaKopi uses the same
                    ' list in the same order.
                    cmdFaktura.CommandText = "call ixneRa.dtp281r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    cmdFaktura.Connection = server.Connection

                    Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                    prOrdrenr.Direction = ParameterDirection.InputOutput
                    ' dtp281r gets the order number from vfi. The other 44 parameters between it
                    ' and the return code go in blank and act as outputs.
                    prOrdrenr.Value = vfi.ordrenr

                    Dim prAksjekapitalLedetekst As New iDB2Parameter("aksjekapitalledetekst", iDB2DbType.iDB2Char)
                    prAksjekapitalLedetekst.Direction = ParameterDirection.InputOutput
                    prAksjekapitalLedetekst.Value = ""

                    Dim prAksjekapitalBelop As New iDB2Parameter("aksjekapitalbelop", iDB2DbType.iDB2Char)
                    prAksjekapitalBelop.Direction = ParameterDirection.InputOutput
                    prAksjekapitalBelop.Value = ""

                    Dim prHeravInnbetaltTekst As New iDB2Parameter("heravinnbetalttekst", iDB2DbType.iDB2Char)
                    prHeravInnbetaltTekst.Direction = ParameterDirection.InputOutput
                    prHeravInnbetaltTekst.Value = ""

                    Dim prHeravInnbetaltBelop As New iDB2Parameter("heravinnbetaltbelop", iDB2DbType.iDB2Char)
                    prHeravInnbetaltBelop.Direction = ParameterDirection.InputOutput
                    prHeravInnbetaltBelop.Value = ""

                    Dim prSelskapsformLedetekst As New iDB2Parameter("selskapsformledetekst", iDB2DbType.iDB2Char)
                    prSelskapsformLedetekst.Direction = ParameterDirection.InputOutput
                    prSelskapsformLedetekst.Value = ""

                    Dim prSelskapsformTekst As New iDB2Parameter("selskapsformtekst", iDB2DbType.iDB2Char)
                    prSelskapsformTekst.Direction = ParameterDirection.InputOutput
                    prSelskapsformTekst.Value = ""

                    Dim prForetaksnummerLedetekst As New iDB2Parameter("foretaksnummerledetekst", iDB2DbType.iDB2Char)
                    prForetaksnummerLedetekst.Direction = ParameterDirection.InputOutput
                    prForetaksnummerLedetekst.Value = ""

                    Dim prForetaksnummer As New iDB2Parameter("foretaksnummer", iDB2DbType.iDB2Char)
                    prForetaksnummer.Direction = ParameterDirection.InputOutput
                    prForetaksnummer.Value = ""


                    Dim prBetalersnavn As New iDB2Parameter("betalersnavn", iDB2DbType.iDB2Char)
                    prBetalersnavn.Direction = ParameterDirection.InputOutput
                    prBetalersnavn.Value = ""

                    Dim prTekstFakturanr As New iDB2Parameter("tekstfakturanr", iDB2DbType.iDB2Char)
                    prTekstFakturanr.Direction = ParameterDirection.InputOutput
                    prTekstFakturanr.Value = ""

                    Dim prFakturanr As New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
                    prFakturanr.Direction = ParameterDirection.InputOutput
                    prFakturanr.Value = ""


                    Dim prBetalersadresse As New iDB2Parameter("betalersadresse1", iDB2DbType.iDB2Char)
                    prBetalersadresse.Direction = ParameterDirection.InputOutput
                    prBetalersadresse.Value = ""

                    Dim prBetalersadresse2 As New iDB2Parameter("betalersadresse2", iDB2DbType.iDB2Char)
                    prBetalersadresse2.Direction = ParameterDirection.InputOutput
                    prBetalersadresse2.Value = ""

                    Dim prFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                    prFakturadato.Direction = ParameterDirection.InputOutput
                    prFakturadato.Value = ""

                    Dim prUtskriftsklokkeslett As New iDB2Parameter("utskriftsklokkeslett", iDB2DbType.iDB2Char)
                    prUtskriftsklokkeslett.Direction = ParameterDirection.InputOutput
                    prUtskriftsklokkeslett.Value = ""


                    Dim prBetalerspostadresse As New iDB2Parameter("betalerspostadresse", iDB2DbType.iDB2Char)
                    prBetalerspostadresse.Direction = ParameterDirection.InputOutput
                    prBetalerspostadresse.Value = ""

                    Dim prRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    prRegnr.Direction = ParameterDirection.InputOutput
                    prRegnr.Value = ""

                    Dim prBetalerskundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                    prBetalerskundenr.Direction = ParameterDirection.InputOutput
                    prBetalerskundenr.Value = ""

                    Dim prForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                    prForfallsdato.Direction = ParameterDirection.InputOutput
                    prForfallsdato.Value = ""

                    Dim prFakturatypeTekst As New iDB2Parameter("fakturatypetekst", iDB2DbType.iDB2Char)
                    prFakturatypeTekst.Direction = ParameterDirection.InputOutput
                    prFakturatypeTekst.Value = ""

                    Dim prKID As New iDB2Parameter("KID", iDB2DbType.iDB2Char)
                    prKID.Direction = ParameterDirection.InputOutput
                    prKID.Value = ""

                    Dim prLedeteksthovedkontor As New iDB2Parameter("ledeteksthovedkontor", iDB2DbType.iDB2Char)
                    prLedeteksthovedkontor.Direction = ParameterDirection.InputOutput
                    prLedeteksthovedkontor.Value = ""

                    Dim prHovedkontornavn As New iDB2Parameter("hovedkontornavn", iDB2DbType.iDB2Char)
                    prHovedkontornavn.Direction = ParameterDirection.InputOutput
                    prHovedkontornavn.Value = ""

                    Dim prHovedkontoradresse1 As New iDB2Parameter("hovedkontoradresse1", iDB2DbType.iDB2Char)
                    prHovedkontoradresse1.Direction = ParameterDirection.InputOutput
                    prHovedkontoradresse1.Value = ""

                    Dim prHovedkontoradresse2 As New iDB2Parameter("hovedkontoradresse2", iDB2DbType.iDB2Char)
                    prHovedkontoradresse2.Direction = ParameterDirection.InputOutput
                    prHovedkontoradresse2.Value = ""

                    Dim prHovedkontorPostadresse As New iDB2Parameter("hovedkontorpostadresse", iDB2DbType.iDB2Char)
                    prHovedkontorPostadresse.Direction = ParameterDirection.InputOutput
                    prHovedkontorPostadresse.Value = ""

                    Dim prOriginalfaktura As New iDB2Parameter("originalfaktura", iDB2DbType.iDB2Char)
                    prOriginalfaktura.Direction = ParameterDirection.InputOutput
                    prOriginalfaktura.Value = ""

                    Dim prSumOre As New iDB2Parameter("sumOre", iDB2DbType.iDB2Char)
                    prSumOre.Direction = ParameterDirection.InputOutput
                    prSumOre.Value = ""

                    Dim prSumNetto As New iDB2Parameter("sumNetto", iDB2DbType.iDB2Char)
                    prSumNetto.Direction = ParameterDirection.InputOutput
                    prSumNetto.Value = ""

                    Dim prSumGrunnlag As New iDB2Parameter("sumGrunnlag", iDB2DbType.iDB2Char)
                    prSumGrunnlag.Direction = ParameterDirection.InputOutput
                    prSumGrunnlag.Value = ""

                    Dim prSumMva As New iDB2Parameter("sumMva", iDB2DbType.iDB2Char)
                    prSumMva.Direction = ParameterDirection.InputOutput
                    prSumMva.Value = ""

                    Dim prSumTotal As New iDB2Parameter("sumTotal", iDB2DbType.iDB2Char)
                    prSumTotal.Direction = ParameterDirection.InputOutput
                    prSumTotal.Value = ""

                    Dim prOrdrenrMva As New iDB2Parameter("ordrenrMva", iDB2DbType.iDB2Char)
                    prOrdrenrMva.Direction = ParameterDirection.InputOutput
                    prOrdrenrMva.Value = ""

                    Dim prOverfortMvaBelop As New iDB2Parameter("overfortMvaBelop", iDB2DbType.iDB2Char)
                    prOverfortMvaBelop.Direction = ParameterDirection.InputOutput
                    prOverfortMvaBelop.Value = ""

                    Dim prKodeOverfortMva As New iDB2Parameter("kode_overfort_mva", iDB2DbType.iDB2Char)
                    prKodeOverfortMva.Direction = ParameterDirection.InputOutput
                    prKodeOverfortMva.Value = ""

                    Dim prSumArbeid As New iDB2Parameter("sumArbeid", iDB2DbType.iDB2Char)
                    prSumArbeid.Direction = ParameterDirection.InputOutput
                    prSumArbeid.Value = ""

                    Dim prSumDeler As New iDB2Parameter("sumDeler", iDB2DbType.iDB2Char)
                    prSumDeler.Direction = ParameterDirection.InputOutput
                    prSumDeler.Value = ""

                    Dim prFirmanavn As New iDB2Parameter("firmaNavn", iDB2DbType.iDB2Char)
                    prFirmanavn.Direction = ParameterDirection.InputOutput
                    prFirmanavn.Value = ""

                    Dim prFirmaadresse1 As New iDB2Parameter("firmaAdresse1", iDB2DbType.iDB2Char)
                    prFirmaadresse1.Direction = ParameterDirection.InputOutput
                    prFirmaadresse1.Value = ""

                    Dim prFirmaadresse2 As New iDB2Parameter("firmaAdresse2", iDB2DbType.iDB2Char)
                    prFirmaadresse2.Direction = ParameterDirection.InputOutput
                    prFirmaadresse2.Value = ""

                    Dim prFirmapostadresse As New iDB2Parameter("firmaPostadresse", iDB2DbType.iDB2Char)
                    prFirmapostadresse.Direction = ParameterDirection.InputOutput
                    prFirmapostadresse.Value = ""

                    Dim prFirmatelefon As New iDB2Parameter("firmaTelefon", iDB2DbType.iDB2Char)
                    prFirmatelefon.Direction = ParameterDirection.InputOutput
                    prFirmatelefon.Value = ""

                    Dim prFirmabankgiro As New iDB2Parameter("firmaBankgiro", iDB2DbType.iDB2Char)
                    prFirmabankgiro.Direction = ParameterDirection.InputOutput
                    prFirmabankgiro.Value = ""

                    Dim prSelgernavn As New iDB2Parameter("selgerNavn", iDB2DbType.iDB2Char)
                    prSelgernavn.Direction = ParameterDirection.InputOutput
                    prSelgernavn.Value = ""

                    Dim prCmdReturfakt = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                    prCmdReturfakt.Direction = ParameterDirection.InputOutput
                    ' HentFakturaKopi sends "07" here instead for a test invoice.
                    prCmdReturfakt.Value = "06"

                    With cmdFaktura.Parameters
                        ' This Add order has to match the procedure and is repeated in
                        ' HentFakturaKopi. A change to dtp281r's parameter list therefore has to
                        ' be made in both methods.
                        .Add(prOrdrenr)
                        .Add(prAksjekapitalLedetekst)
                        .Add(prAksjekapitalBelop)
                        .Add(prHeravInnbetaltTekst)
                        .Add(prHeravInnbetaltBelop)
                        .Add(prSelskapsformLedetekst)
                        .Add(prSelskapsformTekst)
                        .Add(prForetaksnummerLedetekst)
                        .Add(prForetaksnummer)
                        .Add(prBetalersnavn)
                        .Add(prTekstFakturanr)
                        .Add(prFakturanr)
                        .Add(prBetalersadresse)
                        .Add(prBetalersadresse2)
                        .Add(prFakturadato)
                        .Add(prUtskriftsklokkeslett)
                        .Add(prBetalerspostadresse)
                        .Add(prRegnr)
                        .Add(prBetalerskundenr)
                        .Add(prForfallsdato)
                        .Add(prFakturatypeTekst)
                        .Add(prKID)
                        .Add(prLedeteksthovedkontor)
                        .Add(prHovedkontornavn)
                        .Add(prHovedkontoradresse1)
                        .Add(prHovedkontoradresse2)
                        .Add(prHovedkontorPostadresse)
                        .Add(prOriginalfaktura)
                        .Add(prSumOre)
                        .Add(prSumNetto)
                        .Add(prSumGrunnlag)
                        .Add(prSumMva)
                        .Add(prSumTotal)
                        .Add(prOrdrenrMva)
                        .Add(prOverfortMvaBelop)
                        .Add(prKodeOverfortMva)
                        .Add(prSumArbeid)
                        .Add(prSumDeler)
                        .Add(prFirmanavn)
                        .Add(prFirmaadresse1)
                        .Add(prFirmaadresse2)
                        .Add(prFirmapostadresse)
                        .Add(prFirmatelefon)
                        .Add(prFirmabankgiro)
                        .Add(prSelgernavn)
                        .Add(prCmdReturfakt)
                    End With


                    Dim dr As iDB2DataReader
                    ' The call returns output parameters and a result set. The output values are
                    ' copied first and the rows are read afterwards in the While loop.
                    dr = cmdFaktura.ExecuteReader()
                    ' The Try begins right after the reader opens. A failure while copying values
                    ' or reading rows still reaches the Finally that closes the reader.
                    Try
                        'VERKSTEDSFAKTURA SETT INN VERDIER
                        With result
                            ' Every output is trimmed as it is copied, so padded CHAR values reach
                            ' the invoice as bare text.
                            .Ordrenr = prOrdrenr.Value.ToString().Trim()
                            .AksjekapitalLedetekst = prAksjekapitalLedetekst.Value.ToString().Trim()
                            .AksjekapitalBelop = prAksjekapitalBelop.Value.ToString().Trim()
                            .HeravInnbetaltTekst = prHeravInnbetaltTekst.Value.ToString().Trim()
                            .HeravInnbetaltBelop = prHeravInnbetaltBelop.Value.ToString().Trim()
                            .SelskapsformLedetekst = prSelskapsformLedetekst.Value.ToString().Trim()
                            .SelskapsformTekst = prSelskapsformTekst.Value.ToString().Trim()
                            .ForetaksnummerLedetekst = prForetaksnummerLedetekst.Value.ToString().Trim()
                            .Foretaksnummer = prForetaksnummer.Value.ToString().Trim()
                            .Betalersnavn = prBetalersnavn.Value.ToString().Trim()
                            .TekstFakturanr = prTekstFakturanr.Value.ToString().Trim()
                            ' Fakturanr is taken as returned. Only HentFakturaKopi replaces it
                            ' with a mask for a test invoice.
                            .Fakturanr = prFakturanr.Value.ToString().Trim()
                            .Betalersadresse = prBetalersadresse.Value.ToString().Trim()
                            .Betalersadresse2 = prBetalersadresse2.Value.ToString().Trim()
                            .Fakturadato = prFakturadato.Value.ToString().Trim()
                            .Utskriftsklokkeslett = prUtskriftsklokkeslett.Value.ToString().Trim()
                            ' A four-character time such as "0930" is shown as "09:30". Any other
                            ' length is kept unchanged, so "930" stays "930".
                            If .Utskriftsklokkeslett.Length = 4 Then
                                Dim utskriftsTid As String = ""
                                utskriftsTid = .Utskriftsklokkeslett.Substring(0, 2) & ":" & .Utskriftsklokkeslett.Substring(2, 2)
                                .Utskriftsklokkeslett = utskriftsTid
                            End If
                            .Betalerspostadresse = prBetalerspostadresse.Value.ToString().Trim()
                            .Regnr = prRegnr.Value.ToString().Trim()
                            .Betalerskundenr = prBetalerskundenr.Value.ToString().Trim()
                            .Forfallsdato = prForfallsdato.Value.ToString().Trim()
                            .FakturatypeTekst = prFakturatypeTekst.Value.ToString().Trim()
                            .KID = prKID.Value.ToString().Trim()
                            .LedetekstHovedkontor = prLedeteksthovedkontor.Value.ToString().Trim()
                            .Hovedkontornavn = prHovedkontornavn.Value.ToString().Trim()
                            .Hovedkontoradresse1 = prHovedkontoradresse1.Value.ToString().Trim()
                            .Hovedkontoradresse2 = prHovedkontoradresse2.Value.ToString().Trim()
                            .HovedkontorPostadresse = prHovedkontorPostadresse.Value.ToString().Trim()
                            .Originalfaktura = prOriginalfaktura.Value.ToString().Trim()
                            .SumOre = prSumOre.Value.ToString().Trim()
                            .SumNetto = prSumNetto.Value.ToString().Trim()
                            .SumGrunnlag = prSumGrunnlag.Value.ToString().Trim()
                            .SumMva = prSumMva.Value.ToString().Trim()
                            .SumTotal = prSumTotal.Value.ToString().Trim()
                            .OrdrenrMva = prOrdrenrMva.Value.ToString().Trim()
                            .OverfortMvaBelop = prOverfortMvaBelop.Value.ToString().Trim()
                            ' KodeOverfortMva, OverfortMvaBelop, SumMva and SumTotal are the four
                            ' fields the recalculation reads, so all of them are assigned before
                            ' the call on the next line. Moving the call above these assignments
                            ' would make it see a new Verkstedfaktura's values instead.
                            .KodeOverfortMva = prKodeOverfortMva.Value.ToString().Trim()
                            'Omkalkulering av sumbeløp dersom mva er flyttet
                            OmkalkulerFlyttetMva(result)
                            ' The recalculation does not touch the fields from SumArbeid on, so it
                            ' does not matter that they are assigned after it.
                            .SumArbeid = prSumArbeid.Value.ToString().Trim()
                            .SumDeler = prSumDeler.Value.ToString().Trim()
                            .Firmanavn = prFirmanavn.Value.ToString().Trim()
                            .Firmaadresse1 = prFirmaadresse1.Value.ToString().Trim()
                            .Firmaadresse2 = prFirmaadresse2.Value.ToString().Trim()
                            .Firmapostadresse = prFirmapostadresse.Value.ToString().Trim()
                            .Firmatelefon = prFirmatelefon.Value.ToString().Trim()
                            .Firmabankgiro = prFirmabankgiro.Value.ToString().Trim()
                            .Selgernavn = prSelgernavn.Value.ToString().Trim()
                            ' This first copy of the return code is taken before any row is read.
                            ' It is overwritten after the loop.
                            .CmdRetur = prCmdReturfakt.Value.ToString().Trim()


                            'VERKSTEDSFAKTURA LINJEVISNING
                            While dr.Read()
                                Dim linjetype As String
                                Dim beløp As String
                                ' Columns 0 and 1 are read by position and the rest by name. The first
                                ' two columns of the result set must stay in their place, or both the
                                ' line type and the raw lines in Linjer shift.
                                linjetype = dr(0).ToString.Trim
                                beløp = dr(1).ToString.Trim()

                                ' There is no Case Else, so the seven type codes listed are the
                                ' only ones that feed Arbeidslinjer, Delelinjer, Tekstlinjer,
                                ' Footerlinjer and Fakturalinjer.
                                Select Case linjetype
                                    ' Work lines are added twice: to Arbeidslinjer, and with type "A"
                                    ' to Fakturalinjer. Fakturalinjer keeps every kind of line in
                                    ' result-set order.
                                    Case "BLB", "BOB", "BVB"
                                        ' Work rows fill only quantity, discount, text and line
                                        ' sum. ArbeidsLinje gets no price or part number from the
                                        ' row.
                                        Dim fal As New Verkstedfaktura.ArbeidsLinje
                                        With fal
                                            .Antall = dr.Item("ANTALL").ToString.Trim
                                            .Rabatt = dr.Item("RABATT").ToString.Trim
                                            ' TrimEnd keeps leading spaces, so indentation in the text
                                            ' survives.
                                            .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                            ' A BOB row with ANTALL " 2,0 ", RABATT "", TEXT48 "
                                            ' Oil change" and LINJESUM " 900,00" gives Antall
                                            ' "2,0", Rabatt "", Tekst "  Oil change" and Totalpris
                                            ' "900,00".
                                            .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                        End With
                                        .Arbeidslinjer.Add(fal)

                                        'Vanlig fakturalinje
                                        Dim flinje As New Verkstedfaktura.Fakturalinje
                                        With flinje
                                            ' Every work line is marked "A" in Fakturalinjer,
                                            ' whichever of the three work codes the row had. BLB,
                                            ' BOB and BVB rows cannot be told apart there.
                                            .Linjetype = "A"
                                            .Antall = dr.Item("ANTALL").ToString.Trim
                                            .Rabatt = dr.Item("RABATT").ToString.Trim
                                            .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                            .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                        End With
                                        .Fakturalinjer.Add(flinje)


                                    Case "BDD", "BDR"
                                        ' BDD and BDR rows are handled the same way, with the same
                                        ' fields.
                                        Dim delelinje As New Verkstedfaktura.Delelinje
                                        With delelinje
                                            .Antall = dr.Item("ANTALL").ToString.Trim
                                            ' The part number comes from VARENR, the same column
                                            ' that TXT rows put in front of their text.
                                            .Delenr = dr.Item("VARENR").ToString.Trim
                                            .Deletekst = dr.Item("TEXT48").ToString.TrimEnd
                                            .Rabatt = dr.Item("RABATT").ToString.Trim
                                            .Pris = dr.Item("PRIS").ToString.Trim
                                            .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                            ' A part row without a line sum has its quantity blanked,
                                            ' but only in Delelinjer. The Fakturalinje built below
                                            ' still carries ANTALL.
                                            If .Totalpris.Trim = "" Then
                                                ' A BDR row with ANTALL "1" and a blank LINJESUM
                                                ' gives a Delelinje with Antall "" and Totalpris "".
                                                ' Its Fakturalinje keeps Antall "1".
                                                .Antall = ""
                                            End If
                                        End With
                                        .Delelinjer.Add(delelinje)

                                        'Vanlig fakturalinje
                                        Dim flinje As New Verkstedfaktura.Fakturalinje
                                        With flinje
                                            ' Part lines are marked "D" in Fakturalinjer. In this
                                            ' copy the TEXT48 text goes into Tekst, not into
                                            ' Deletekst as in the Delelinje.
                                            .Linjetype = "D"
                                            .Antall = dr.Item("ANTALL").ToString.Trim
                                            .Delenr = dr.Item("VARENR").ToString.Trim
                                            .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                            .Rabatt = dr.Item("RABATT").ToString.Trim
                                            .Pris = dr.Item("PRIS").ToString.Trim
                                            .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                        End With
                                        .Fakturalinjer.Add(flinje)

                                    Case "TXT"
                                        ' Only rows with no layout code become text lines here. Rows
                                        ' with any layout code appear only in Linjer.
                                        If dr.Item("LAYOUTKODE").ToString.Trim = "" Then
                                            ' Text lines read DATALINJE, not TEXT48, so they use a
                                            ' different text column from work and part rows.
                                            Dim ftl As New Verkstedfaktura.Tekstlinje
                                            With ftl
                                                Dim tmpStr As String = ""
                                                ' A non-blank VARENR is put in front of the text with
                                                ' one space between.
                                                If dr.Item("VARENR").ToString.Trim <> "" Then
                                                    ' VARENR "12345" with DATALINJE "  Checked brakes  "
                                                    ' gives "12345   Checked brakes". With a blank
                                                    ' VARENR, the text is just "  Checked brakes".
                                                    tmpStr = dr.Item("VARENR").ToString.Trim & " "
                                                End If
                                                .Tekst = tmpStr & dr.Item("DATALINJE").ToString.TrimEnd
                                            End With
                                            .Tekstlinjer.Add(ftl)

                                            'Vanlig fakturalinje
                                            Dim flinje As New Verkstedfaktura.Fakturalinje
                                            With flinje
                                                .Linjetype = "T"
                                                ' The Fakturalinje reuses the text already built, so
                                                ' the VARENR prefix appears in both Tekstlinjer and
                                                ' Fakturalinjer.
                                                .Tekst = ftl.Tekst
                                            End With
                                            .Fakturalinjer.Add(flinje)
                                        End If

                                    ' Footer rows go only to Footerlinjer and Linjer, as plain strings
                                    ' with leading spaces kept.
                                    Case "TFF"
                                        Dim ftl As String
                                        ' Footer rows are kept as strings, not line objects, and
                                        ' get no Fakturalinjer entry. The ordered invoice line
                                        ' list therefore leaves them out.
                                        ftl = dr.Item("DATALINJE").ToString.TrimEnd
                                        .Footerlinjer.Add(ftl)

                                End Select

                                ' Every row is also added raw to Linjer, whatever its type, including
                                ' types not matched above and text rows skipped above.
                                Dim flin As New Verkstedfaktura.VerkstedfakturaLinje
                                ' Type and Linje are trimmed on both sides. Leading spaces are
                                ' dropped here, unlike in the TrimEnd texts above.
                                flin.Type = dr(0).ToString.Trim
                                flin.Linje = dr(1).ToString.Trim

                                .Linjer.Add(flin)
                            End While

                            ' Read again after all rows have been consumed, so CmdRetur holds the
                            ' value present once the reader is exhausted.
                            .CmdRetur = prCmdReturfakt.Value.ToString().Trim()


                            ' After the close, dr is set to Nothing, so the Finally block below
                            ' finds Nothing and does not close the reader a second time.
                            dr.Close()
                            dr = Nothing

                        End With
                    Finally
                        ' dr is still open here only when something above threw. The reader is
                        ' closed before the exception leaves, and End Using then disposes the
                        ' command.
                        If Not dr Is Nothing Then
                            dr.Close()
                        End If
                    End Try
                End Using
            End If

            ' For an outcome other than "85", result still holds Bil, the vehicle texts, Bruker,
            ' Referanse, Inndato and Km from the earlier steps, together with CmdRetur.
            Return result
        End Function

        ''' <summary>
        ''' Starts e-invoice processing for an order with dtp312r and kode "06". Nothing returned
        ''' through the parameters is read, so only an exception from the call reaches the caller.
        ''' </summary>
        Public Shared Sub StartEhfBehandling(ordrenr As String, server As Server)
            ' The call blocks until dtp312r returns. Nothing waits or polls afterwards, unlike
            ' GenererFaktura with dtp280r.
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection

                cmd.CommandText = "call ixneRa.dtp312r(?,?)"

                Dim prOrdrenr = New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenr.Direction = ParameterDirection.InputOutput
                prOrdrenr.Value = ordrenr
                Dim prKode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                prKode.Direction = ParameterDirection.InputOutput
                ' "06" is a fixed kode, and this method offers no way to send another.
                prKode.Value = "06"

                cmd.Parameters.Add(prOrdrenr)
                ' ordrenr first and kode second, matching the two markers.
                cmd.Parameters.Add(prKode)

                cmd.ExecuteNonQuery()
            End Using

        End Sub

        ''' <summary>
        ''' Adds the VAT moved to this order (code "H") to SumMva and SumTotal, or takes the VAT
        ''' moved from it (code "F") off them, and formats both. GenererFaktura and HentFakturaKopi
        ''' share it, so an invoice and its copy show the same totals. CDbl throws on an empty or
        ''' non-numeric amount with either code.
        ''' </summary>
        Private Shared Sub OmkalkulerFlyttetMva(faktura As Verkstedfaktura)
            With faktura
                ' The codes are compared exactly, but both callers trim KodeOverfortMva first, so
                ' a padded "H" from the procedure still matches. Any other value leaves the sums
                ' as dtp281r returned them.
                If .KodeOverfortMva = "H" Then
                    Dim overfortMvaBelop, sumMva, sumTotal As Double
                    ' Dots are removed before conversion, so a returned "1.250,00" becomes
                    ' "1250,00" before CDbl reads it under the current culture.
                    overfortMvaBelop = CDbl(.OverfortMvaBelop.Replace(".", ""))
                    sumMva = CDbl(.SumMva.Replace(".", ""))
                    sumTotal = CDbl(.SumTotal.Replace(".", ""))
                    ' With code "H", SumMva 250, SumTotal 1250 and OverfortMvaBelop 50 give a
                    ' SumMva of 300 and a SumTotal of 1300 before formatting.
                    .SumMva = CStr(sumMva + overfortMvaBelop)
                    sumTotal += overfortMvaBelop
                    ' FormatCurrency uses the current culture's currency format, and every
                    ' ordinary space in its output is then turned into a dot. The stored text
                    ' therefore depends on the culture the process runs under.
                    .SumMva = FormatCurrency(.SumMva)
                    .SumMva = .SumMva.ToString.Replace(" ", ".")
                    .SumTotal = FormatCurrency(sumTotal)
                    .SumTotal = .SumTotal.ToString.Replace(" ", ".")
                ' With code "F", the same 250, 1250 and 50 give a SumMva of 200 and a SumTotal of
                ' 1200 before formatting.
                ElseIf .KodeOverfortMva = "F" Then
                    Dim overfortMvaBelop, sumMva, sumTotal As Double
                    overfortMvaBelop = CDbl(.OverfortMvaBelop.Replace(".", ""))
                    sumMva = CDbl(.SumMva.Replace(".", ""))
                    sumTotal = CDbl(.SumTotal.Replace(".", ""))
                    ' SumMva is turned into text by CStr and then passed to FormatCurrency, which
                    ' reads the text as a number again. SumTotal is formatted directly from the
                    ' Double.
                    .SumMva = CStr(sumMva - overfortMvaBelop)
                    sumTotal = sumTotal - overfortMvaBelop
                    .SumMva = FormatCurrency(.SumMva)
                    .SumMva = CStr(.SumMva.Replace(" ", "."))
                    .SumTotal = FormatCurrency(sumTotal)
                    .SumTotal = CStr(.SumTotal.Replace(" ", "."))
                End If
            End With
        End Sub

        Public Shared Function LagEhfFaktura(ordrenr As String, server As Server) As Xml.XmlDocument
            Dim verkstedFaktura = HentFakturaKopi(ordrenr, server, False)

            Dim res As New Xml.XmlDocument


            Return res
        End Function

        ''' <summary>
        ''' Builds an invoice copy from dtp281r without calling dtp280r first. Vehicle data comes
        ''' from the order journal's car. If that car is Nothing, the vehicle texts stay empty and
        ''' Bil is left unset.
        ''' </summary>
        Public Shared Function HentFakturaKopi(ordrenr As String, server As Server, Optional ByVal testfaktura As Boolean = False) As Verkstedfaktura
            ' Unlike GenererFaktura, the journal is loaded first, and the car is taken from the
            ' journal instead of being loaded by registration number.
            Dim result As New Verkstedfaktura

            Dim jour = New RentaTec.WorkShop.OrderJournal
            Dim journalId As String = RentaTec.WorkShop.WorkshopOrder.GetJournalId(ordrenr, server)
            ' GetJournalId finds the journal from the order number, and Load fills jour before any
            ' of its fields are read below.
            jour.Load(journalId, server, "")

            ' Referanse is set here and Bruker further down, both from the journal as in
            ' GenererFaktura.
            result.Referanse = jour.CustRef
            ' Seconds are dropped here the same way as in GenererFaktura.
            Dim inDato As New Date(jour.InDate.Year, jour.InDate.Month, jour.InDate.Day, _
                   jour.InTime.Hour, jour.InTime.Minute, 0)
            result.Inndato = inDato.ToString
            result.Km = jour.CalcKm

            ' Hent bil- og brukerinfo
            Dim custRef As String = ""
            Dim custIdUser As String = ""
            Dim customerUser As String = ""
            Dim custRefFax As String = ""
            Dim bilmerkeTekst56 As String = ""
            Dim bilmodellTekst As String = ""
            Dim bilmerkeTekst As String = ""
            Dim tekst20 As String = ""
            Dim bilmodellTekst56 As String = ""

            ' The journal's car may be Nothing; every use of it below is guarded for that.
            If Not jour.Car Is Nothing Then
                jour.Car.GetCustomerRefs(custRef, custIdUser, custRefFax, customerUser, server, "")
                ' HentTekster gets the journal car's own RegNr. Its results feed the same brand
                ' and model selection as in GenererFaktura.
                jour.Car.HentTekster(jour.Car.RegNr, bilmerkeTekst, bilmerkeTekst56, tekst20, bilmodellTekst, bilmodellTekst56, server)
            End If
            ' With no car, every text variable stays "", so BilmerkeTekst and BilmodellTekst end
            ' as "". The two fallbacks below are then skipped by their Nothing checks.
            result.BilmerkeTekst = bilmerkeTekst56
            result.BilmodellTekst = bilmodellTekst

            If bilmodellTekst56.Trim <> "" Then
                result.BilmodellTekst = bilmodellTekst56
            End If

            If result.BilmerkeTekst.Trim = "" AndAlso Not jour.Car Is Nothing Then
                result.BilmerkeTekst = jour.Car.Brand
            End If

            If result.BilmodellTekst.Trim = "" AndAlso Not jour.Car Is Nothing Then
                result.BilmodellTekst = jour.Car.ModelDesc
            End If

            If Not jour.Car Is Nothing Then
                result.Bil = jour.Car
            End If


            result.Bruker = jour.CustomerUser
            custIdUser = jour.CustIdUser


            ' Declared outside Try so that Finally can dispose it even when building the
            ' parameters or reading fails.
            Dim cmd As New iDB2Command
            ' The outer Try/Finally does the work of a Using block for cmd. The inner Try below
            ' handles the reader the same way GenererFaktura does.
            Try
                cmd.CommandText = "call ixneRa.dtp281r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim prOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                prOrdrenr.Direction = ParameterDirection.InputOutput
                ' The order number comes straight from the argument, because this method takes no
                ' VerkstedFakturaInfo.
                prOrdrenr.Value = ordrenr

                Dim prAksjekapitalLedetekst As New iDB2Parameter("aksjekapitalledetekst", iDB2DbType.iDB2Char)
                prAksjekapitalLedetekst.Direction = ParameterDirection.InputOutput
                prAksjekapitalLedetekst.Value = ""

                Dim prAksjekapitalBelop As New iDB2Parameter("aksjekapitalbelop", iDB2DbType.iDB2Char)
                prAksjekapitalBelop.Direction = ParameterDirection.InputOutput
                prAksjekapitalBelop.Value = ""

                Dim prHeravInnbetaltTekst As New iDB2Parameter("heravinnbetalttekst", iDB2DbType.iDB2Char)
                prHeravInnbetaltTekst.Direction = ParameterDirection.InputOutput
                prHeravInnbetaltTekst.Value = ""

                Dim prHeravInnbetaltBelop As New iDB2Parameter("heravinnbetaltbelop", iDB2DbType.iDB2Char)
                prHeravInnbetaltBelop.Direction = ParameterDirection.InputOutput
                prHeravInnbetaltBelop.Value = ""

                Dim prSelskapsformLedetekst As New iDB2Parameter("selskapsformledetekst", iDB2DbType.iDB2Char)
                prSelskapsformLedetekst.Direction = ParameterDirection.InputOutput
                prSelskapsformLedetekst.Value = ""

                Dim prSelskapsformTekst As New iDB2Parameter("selskapsformtekst", iDB2DbType.iDB2Char)
                prSelskapsformTekst.Direction = ParameterDirection.InputOutput
                prSelskapsformTekst.Value = ""

                Dim prForetaksnummerLedetekst As New iDB2Parameter("foretaksnummerledetekst", iDB2DbType.iDB2Char)
                prForetaksnummerLedetekst.Direction = ParameterDirection.InputOutput
                prForetaksnummerLedetekst.Value = ""

                Dim prForetaksnummer As New iDB2Parameter("foretaksnummer", iDB2DbType.iDB2Char)
                prForetaksnummer.Direction = ParameterDirection.InputOutput
                prForetaksnummer.Value = ""


                Dim prBetalersnavn As New iDB2Parameter("betalersnavn", iDB2DbType.iDB2Char)
                prBetalersnavn.Direction = ParameterDirection.InputOutput
                prBetalersnavn.Value = ""

                Dim prTekstFakturanr As New iDB2Parameter("tekstfakturanr", iDB2DbType.iDB2Char)
                prTekstFakturanr.Direction = ParameterDirection.InputOutput
                prTekstFakturanr.Value = ""

                Dim prFakturanr As New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
                prFakturanr.Direction = ParameterDirection.InputOutput
                prFakturanr.Value = ""

                Dim prBetalersadresse As New iDB2Parameter("betalersadresse1", iDB2DbType.iDB2Char)
                prBetalersadresse.Direction = ParameterDirection.InputOutput
                prBetalersadresse.Value = ""

                Dim prBetalersadresse2 As New iDB2Parameter("betalersadresse2", iDB2DbType.iDB2Char)
                prBetalersadresse2.Direction = ParameterDirection.InputOutput
                prBetalersadresse2.Value = ""

                Dim prFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                prFakturadato.Direction = ParameterDirection.InputOutput
                prFakturadato.Value = ""

                Dim prUtskriftsklokkeslett As New iDB2Parameter("utskriftsklokkeslett", iDB2DbType.iDB2Char)
                prUtskriftsklokkeslett.Direction = ParameterDirection.InputOutput
                prUtskriftsklokkeslett.Value = ""

                Dim prBetalerspostadresse As New iDB2Parameter("betalerspostadresse", iDB2DbType.iDB2Char)
                prBetalerspostadresse.Direction = ParameterDirection.InputOutput
                prBetalerspostadresse.Value = ""

                Dim prRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                prRegnr.Direction = ParameterDirection.InputOutput
                prRegnr.Value = ""

                Dim prBetalerskundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                prBetalerskundenr.Direction = ParameterDirection.InputOutput
                prBetalerskundenr.Value = ""

                Dim prForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                prForfallsdato.Direction = ParameterDirection.InputOutput
                prForfallsdato.Value = ""

                Dim prFakturatypeTekst As New iDB2Parameter("fakturatypetekst", iDB2DbType.iDB2Char)
                prFakturatypeTekst.Direction = ParameterDirection.InputOutput
                prFakturatypeTekst.Value = ""

                Dim prKID As New iDB2Parameter("KID", iDB2DbType.iDB2Char)
                prKID.Direction = ParameterDirection.InputOutput
                prKID.Value = ""

                Dim prLedeteksthovedkontor As New iDB2Parameter("ledeteksthovedkontor", iDB2DbType.iDB2Char)
                prLedeteksthovedkontor.Direction = ParameterDirection.InputOutput
                prLedeteksthovedkontor.Value = ""

                Dim prHovedkontornavn As New iDB2Parameter("hovedkontornavn", iDB2DbType.iDB2Char)
                prHovedkontornavn.Direction = ParameterDirection.InputOutput
                prHovedkontornavn.Value = ""

                Dim prHovedkontoradresse1 As New iDB2Parameter("hovedkontoradresse1", iDB2DbType.iDB2Char)
                prHovedkontoradresse1.Direction = ParameterDirection.InputOutput
                prHovedkontoradresse1.Value = ""

                Dim prHovedkontoradresse2 As New iDB2Parameter("hovedkontoradresse2", iDB2DbType.iDB2Char)
                prHovedkontoradresse2.Direction = ParameterDirection.InputOutput
                prHovedkontoradresse2.Value = ""

                Dim prHovedkontorPostadresse As New iDB2Parameter("hovedkontorpostadresse", iDB2DbType.iDB2Char)
                prHovedkontorPostadresse.Direction = ParameterDirection.InputOutput
                prHovedkontorPostadresse.Value = ""

                Dim prOriginalfaktura As New iDB2Parameter("originalfaktura", iDB2DbType.iDB2Char)
                prOriginalfaktura.Direction = ParameterDirection.InputOutput
                prOriginalfaktura.Value = ""

                Dim prSumOre As New iDB2Parameter("sumOre", iDB2DbType.iDB2Char)
                prSumOre.Direction = ParameterDirection.InputOutput
                prSumOre.Value = ""

                Dim prSumNetto As New iDB2Parameter("sumNetto", iDB2DbType.iDB2Char)
                prSumNetto.Direction = ParameterDirection.InputOutput
                prSumNetto.Value = ""

                Dim prSumGrunnlag As New iDB2Parameter("sumGrunnlag", iDB2DbType.iDB2Char)
                prSumGrunnlag.Direction = ParameterDirection.InputOutput
                prSumGrunnlag.Value = ""

                Dim prSumMva As New iDB2Parameter("sumMva", iDB2DbType.iDB2Char)
                prSumMva.Direction = ParameterDirection.InputOutput
                prSumMva.Value = ""

                Dim prSumTotal As New iDB2Parameter("sumTotal", iDB2DbType.iDB2Char)
                prSumTotal.Direction = ParameterDirection.InputOutput
                prSumTotal.Value = ""

                Dim prOrdrenrMva As New iDB2Parameter("ordrenrMva", iDB2DbType.iDB2Char)
                prOrdrenrMva.Direction = ParameterDirection.InputOutput
                prOrdrenrMva.Value = ""

                Dim prOverfortMvaBelop As New iDB2Parameter("overfortMvaBelop", iDB2DbType.iDB2Char)
                prOverfortMvaBelop.Direction = ParameterDirection.InputOutput
                prOverfortMvaBelop.Value = ""

                Dim prKodeOverfortMva As New iDB2Parameter("kode_overfort_mva", iDB2DbType.iDB2Char)
                prKodeOverfortMva.Direction = ParameterDirection.InputOutput
                prKodeOverfortMva.Value = ""

                Dim prSumArbeid As New iDB2Parameter("sumArbeid", iDB2DbType.iDB2Char)
                prSumArbeid.Direction = ParameterDirection.InputOutput
                prSumArbeid.Value = ""

                Dim prSumDeler As New iDB2Parameter("sumDeler", iDB2DbType.iDB2Char)
                prSumDeler.Direction = ParameterDirection.InputOutput
                prSumDeler.Value = ""

                Dim prFirmanavn As New iDB2Parameter("firmaNavn", iDB2DbType.iDB2Char)
                prFirmanavn.Direction = ParameterDirection.InputOutput
                prFirmanavn.Value = ""

                Dim prFirmaadresse1 As New iDB2Parameter("firmaAdresse1", iDB2DbType.iDB2Char)
                prFirmaadresse1.Direction = ParameterDirection.InputOutput
                prFirmaadresse1.Value = ""

                Dim prFirmaadresse2 As New iDB2Parameter("firmaAdresse2", iDB2DbType.iDB2Char)
                prFirmaadresse2.Direction = ParameterDirection.InputOutput
                prFirmaadresse2.Value = ""

                Dim prFirmapostadresse As New iDB2Parameter("firmaPostadresse", iDB2DbType.iDB2Char)
                prFirmapostadresse.Direction = ParameterDirection.InputOutput
                prFirmapostadresse.Value = ""

                Dim prFirmatelefon As New iDB2Parameter("firmaTelefon", iDB2DbType.iDB2Char)
                prFirmatelefon.Direction = ParameterDirection.InputOutput
                prFirmatelefon.Value = ""

                Dim prFirmabankgiro As New iDB2Parameter("firmaBankgiro", iDB2DbType.iDB2Char)
                prFirmabankgiro.Direction = ParameterDirection.InputOutput
                prFirmabankgiro.Value = ""

                Dim prSelgernavn As New iDB2Parameter("selgerNavn", iDB2DbType.iDB2Char)
                prSelgernavn.Direction = ParameterDirection.InputOutput
                prSelgernavn.Value = ""

                Dim prCmdRetur = New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                prCmdRetur.Direction = ParameterDirection.InputOutput
                ' "07" is sent for a test invoice and "06" otherwise. The same flag also decides
                ' which fields are masked below.
                If testfaktura = True Then
                    prCmdRetur.Value = "07"
                Else
                    prCmdRetur.Value = "06"
                End If


                With cmd.Parameters
                    .Add(prOrdrenr)
                    .Add(prAksjekapitalLedetekst)
                    .Add(prAksjekapitalBelop)
                    .Add(prHeravInnbetaltTekst)
                    .Add(prHeravInnbetaltBelop)
                    .Add(prSelskapsformLedetekst)
                    .Add(prSelskapsformTekst)
                    .Add(prForetaksnummerLedetekst)
                    .Add(prForetaksnummer)
                    .Add(prBetalersnavn)
                    .Add(prTekstFakturanr)
                    .Add(prFakturanr)
                    .Add(prBetalersadresse)
                    .Add(prBetalersadresse2)
                    .Add(prFakturadato)
                    .Add(prUtskriftsklokkeslett)
                    .Add(prBetalerspostadresse)
                    .Add(prRegnr)
                    .Add(prBetalerskundenr)
                    .Add(prForfallsdato)
                    .Add(prFakturatypeTekst)
                    .Add(prKID)
                    .Add(prLedeteksthovedkontor)
                    .Add(prHovedkontornavn)
                    .Add(prHovedkontoradresse1)
                    .Add(prHovedkontoradresse2)
                    .Add(prHovedkontorPostadresse)
                    .Add(prOriginalfaktura)
                    .Add(prSumOre)
                    .Add(prSumNetto)
                    .Add(prSumGrunnlag)
                    .Add(prSumMva)
                    .Add(prSumTotal)
                    .Add(prOrdrenrMva)
                    .Add(prOverfortMvaBelop)
                    .Add(prKodeOverfortMva)
                    .Add(prSumArbeid)
                    .Add(prSumDeler)
                    .Add(prFirmanavn)
                    .Add(prFirmaadresse1)
                    .Add(prFirmaadresse2)
                    .Add(prFirmapostadresse)
                    .Add(prFirmatelefon)
                    .Add(prFirmabankgiro)
                    .Add(prSelgernavn)
                    .Add(prCmdRetur)
                End With


                ' As in GenererFaktura, the output values are copied before the rows are read.
                Dim dr As iDB2DataReader
                dr = cmd.ExecuteReader()
                Try
                    'VERKSTEDSFAKTURA SETT INN VERDIER
                    With result
                        ' Values are copied in the same field order as GenererFaktura, except that
                        ' three fields are masked for a test invoice.
                        .Ordrenr = prOrdrenr.Value.ToString().Trim()
                        .AksjekapitalLedetekst = prAksjekapitalLedetekst.Value.ToString().Trim()
                        .AksjekapitalBelop = prAksjekapitalBelop.Value.ToString().Trim()
                        .HeravInnbetaltTekst = prHeravInnbetaltTekst.Value.ToString().Trim()
                        .HeravInnbetaltBelop = prHeravInnbetaltBelop.Value.ToString().Trim()
                        .SelskapsformLedetekst = prSelskapsformLedetekst.Value.ToString().Trim()
                        .SelskapsformTekst = prSelskapsformTekst.Value.ToString().Trim()
                        .ForetaksnummerLedetekst = prForetaksnummerLedetekst.Value.ToString().Trim()
                        .Foretaksnummer = prForetaksnummer.Value.ToString().Trim()
                        .Betalersnavn = prBetalersnavn.Value.ToString().Trim()
                        .TekstFakturanr = prTekstFakturanr.Value.ToString().Trim()
                        ' For a test invoice, the invoice number, invoice date and due date show "**"
                        ' whatever the procedure returned.
                        If testfaktura = True Then
                            ' With testfaktura True and a returned fakturanr "100234", Fakturanr
                            ' is "**". With False, it is "100234".
                            .Fakturanr = "**"
                        Else
                            .Fakturanr = prFakturanr.Value.ToString().Trim()
                        End If
                        .Betalersadresse = prBetalersadresse.Value.ToString().Trim()
                        .Betalersadresse2 = prBetalersadresse2.Value.ToString().Trim()
                        If testfaktura = True Then
                            .Fakturadato = "**"
                        Else
                            .Fakturadato = prFakturadato.Value.ToString().Trim()
                        End If
                        .Utskriftsklokkeslett = prUtskriftsklokkeslett.Value.ToString().Trim()
                        ' The time is formatted the same way as in GenererFaktura, for test and
                        ' ordinary copies alike.
                        If .Utskriftsklokkeslett.Length = 4 Then
                            Dim utskriftsTid As String
                            utskriftsTid = .Utskriftsklokkeslett.Substring(0, 2) & ":" & .Utskriftsklokkeslett.Substring(2, 2)
                            .Utskriftsklokkeslett = utskriftsTid
                        End If
                        .Betalerspostadresse = prBetalerspostadresse.Value.ToString().Trim()
                        .Regnr = prRegnr.Value.ToString().Trim()
                        .Betalerskundenr = prBetalerskundenr.Value.ToString().Trim()
                        If testfaktura = True Then
                            .Forfallsdato = "**"
                        Else
                            .Forfallsdato = prForfallsdato.Value.ToString().Trim()
                        End If
                        .FakturatypeTekst = prFakturatypeTekst.Value.ToString().Trim()
                        .KID = prKID.Value.ToString().Trim()
                        .LedetekstHovedkontor = prLedeteksthovedkontor.Value.ToString().Trim()
                        .Hovedkontornavn = prHovedkontornavn.Value.ToString().Trim()
                        .Hovedkontoradresse1 = prHovedkontoradresse1.Value.ToString().Trim()
                        .Hovedkontoradresse2 = prHovedkontoradresse2.Value.ToString().Trim()
                        .HovedkontorPostadresse = prHovedkontorPostadresse.Value.ToString().Trim()
                        .Originalfaktura = prOriginalfaktura.Value.ToString().Trim()
                        .SumOre = prSumOre.Value.ToString().Trim()
                        .SumNetto = prSumNetto.Value.ToString().Trim()
                        .SumGrunnlag = prSumGrunnlag.Value.ToString().Trim()
                        .SumMva = prSumMva.Value.ToString().Trim()
                        .SumTotal = prSumTotal.Value.ToString().Trim()
                        .OrdrenrMva = prOrdrenrMva.Value.ToString().Trim()
                        .OverfortMvaBelop = prOverfortMvaBelop.Value.ToString().Trim()
                        ' OmkalkulerFlyttetMva follows on the next line, after the four fields it
                        ' reads. A test copy still has its totals recalculated, because only the
                        ' number and the two dates are masked.
                        .KodeOverfortMva = prKodeOverfortMva.Value.ToString().Trim()
                        'Omkalkulering av sumbeløp dersom mva er flyttet
                        OmkalkulerFlyttetMva(result)
                        .SumArbeid = prSumArbeid.Value.ToString().Trim()
                        .SumDeler = prSumDeler.Value.ToString().Trim()
                        .Firmanavn = prFirmanavn.Value.ToString().Trim()
                        .Firmaadresse1 = prFirmaadresse1.Value.ToString().Trim()
                        .Firmaadresse2 = prFirmaadresse2.Value.ToString().Trim()
                        .Firmapostadresse = prFirmapostadresse.Value.ToString().Trim()
                        .Firmatelefon = prFirmatelefon.Value.ToString().Trim()
                        .Firmabankgiro = prFirmabankgiro.Value.ToString().Trim()
                        .Selgernavn = prSelgernavn.Value.ToString().Trim()
                        ' CmdRetur here holds dtp281r's code. Unlike GenererFaktura, this method
                        ' never stores a dtp280r code.
                        .CmdRetur = prCmdRetur.Value.ToString().Trim()


                        'VERKSTEDSFAKTURA LINJEVISNING
                        While dr.Read()
                            Dim linjetype As String
                            Dim beløp As String
                            ' Row handling matches GenererFaktura line for line, except for the
                            ' TXT layout test below.
                            linjetype = dr(0).ToString.Trim
                            beløp = dr(1).ToString.Trim()

                            Select Case linjetype
                                Case "BLB", "BOB", "BVB"
                                    Dim fal As New Verkstedfaktura.ArbeidsLinje
                                    With fal
                                        .Antall = dr.Item("ANTALL").ToString.Trim
                                        .Rabatt = dr.Item("RABATT").ToString.Trim
                                        .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                        .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                    End With
                                    .Arbeidslinjer.Add(fal)

                                    'Vanlig fakturalinje
                                    Dim flinje As New Verkstedfaktura.Fakturalinje
                                    With flinje
                                        .Linjetype = "A"
                                        .Antall = dr.Item("ANTALL").ToString.Trim
                                        .Rabatt = dr.Item("RABATT").ToString.Trim
                                        .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                        .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                    End With
                                    .Fakturalinjer.Add(flinje)


                                Case "BDD", "BDR"
                                    Dim delelinje As New Verkstedfaktura.Delelinje
                                    With delelinje
                                        .Antall = dr.Item("ANTALL").ToString.Trim
                                        .Delenr = dr.Item("VARENR").ToString.Trim
                                        .Deletekst = dr.Item("TEXT48").ToString.TrimEnd
                                        .Rabatt = dr.Item("RABATT").ToString.Trim
                                        .Pris = dr.Item("PRIS").ToString.Trim
                                        .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                        If .Totalpris.Trim = "" Then
                                            .Antall = ""
                                        End If
                                    End With
                                    .Delelinjer.Add(delelinje)

                                    'Vanlig fakturalinje
                                    Dim flinje As New Verkstedfaktura.Fakturalinje
                                    With flinje
                                        .Linjetype = "D"
                                        .Antall = dr.Item("ANTALL").ToString.Trim
                                        .Delenr = dr.Item("VARENR").ToString.Trim
                                        .Tekst = dr.Item("TEXT48").ToString.TrimEnd
                                        .Rabatt = dr.Item("RABATT").ToString.Trim
                                        .Pris = dr.Item("PRIS").ToString.Trim
                                        .Totalpris = dr.Item("LINJESUM").ToString.Trim
                                    End With
                                    .Fakturalinjer.Add(flinje)

                                Case "TXT"
                                    ' Unlike GenererFaktura, rows with layout code "##BOLD" are also
                                    ' taken as text lines here. The layout code itself is not stored
                                    ' in the line, so Tekstlinjer and Fakturalinjer cannot tell bold
                                    ' rows from plain ones.
                                    If dr.Item("LAYOUTKODE").ToString.Trim = "" Or dr.Item("LAYOUTKODE").ToString.Trim = "##BOLD" Then
                                        ' A TXT row with layout code "##BOLD" becomes a text line
                                        ' here, while GenererFaktura adds that row only to Linjer.
                                        ' A row with any other non-blank layout code goes only to
                                        ' Linjer in both methods.
                                        Dim ftl As New Verkstedfaktura.Tekstlinje
                                        With ftl
                                            Dim tmpStr As String = ""
                                            If dr.Item("VARENR").ToString.Trim <> "" Then
                                                tmpStr = dr.Item("VARENR").ToString.Trim & " "
                                            End If
                                            .Tekst = tmpStr & dr.Item("DATALINJE").ToString.TrimEnd
                                        End With
                                        .Tekstlinjer.Add(ftl)

                                        'Vanlig fakturalinje
                                        Dim flinje As New Verkstedfaktura.Fakturalinje
                                        With flinje
                                            .Linjetype = "T"
                                            .Tekst = ftl.Tekst
                                        End With
                                        .Fakturalinjer.Add(flinje)
                                    End If

                                Case "TFF"
                                    Dim ftl As String
                                    ftl = dr.Item("DATALINJE").ToString.TrimEnd
                                    .Footerlinjer.Add(ftl)

                            End Select

                            ' Every row still lands in Linjer, so Linjer and Fakturalinjer can
                            ' differ in length. A TFF row, for example, adds one entry to Linjer
                            ' and none to Fakturalinjer.
                            Dim flin As New Verkstedfaktura.VerkstedfakturaLinje
                            flin.Type = dr(0).ToString.Trim
                            flin.Linje = dr(1).ToString.Trim

                            .Linjer.Add(flin)
                        End While


                        ' Read again after the rows are consumed, as in GenererFaktura.
                        .CmdRetur = prCmdRetur.Value.ToString().Trim()


                        ' Setting dr to Nothing keeps the inner Finally from closing the reader
                        ' again.
                        dr.Close()
                        dr = Nothing


                    End With
                Finally
                    ' This closes the reader when reading threw. The outer Finally then disposes
                    ' the command.
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If
                End Try
            Finally
                If Not cmd Is Nothing Then
                    ' This runs on the normal path and after any exception, so the command is
                    ' disposed in both cases, as End Using would do.
                    cmd.Dispose()
                End If
            End Try
            ' By this point both Finally blocks have run, so the reader is closed and the command
            ' disposed. result holds only copied values.
            Return result
        End Function

        ''' <summary>
        ''' Outcome of FeilsjekkSalgskanal. The constructor starts with every flag False and every
        ''' text empty. That is also the result for return code "00" and for any code the check does
        ''' not list.
        ''' </summary>
        Public Class FeilsjekkSalgskanalResult

            ''' <summary>
            ''' Each property is set explicitly. For the Booleans this matches their default, and
            ''' the strings become "" rather than Nothing, so callers can call Trim or compare them
            ''' without a null check.
            ''' </summary>
            Public Sub New()
                HarFeil = False
                FeilOrdrenr = False
                FeilSalgskanalEllerMvakode = False
                MvaFlyttetMenIntern = False
                AvvikMvakode = False
                UkjentFeil = False
                LinjenrMedFeil = ""
                LinjetekstMedFeil = ""
                Feilkoder = ""
            End Sub

            Public Property HarFeil As Boolean
            ''' <summary>
            ''' Set for return codes "51" and "52" alike.
            ''' </summary>
            Public Property FeilOrdrenr As Boolean
            ''' <summary>
            ''' Set only for return code "53".
            ''' </summary>
            Public Property FeilSalgskanalEllerMvakode As Boolean
            ''' <summary>
            ''' Set only for return code "54".
            ''' </summary>
            Public Property MvaFlyttetMenIntern As Boolean
            ''' <summary>
            ''' Set only for return code "81".
            ''' </summary>
            Public Property AvvikMvakode As Boolean
            ''' <summary>
            ''' Set only for return code "99".
            ''' </summary>
            Public Property UkjentFeil As Boolean
            ''' <summary>
            ''' Filled after every call, trimmed, whatever the return code. It is empty only when
            ''' the procedure returns it blank.
            ''' </summary>
            Public Property LinjenrMedFeil As String
            Public Property LinjetekstMedFeil As String
            ''' <summary>
            ''' Holds the error code text as the procedure returns it, trimmed, with no splitting or
            ''' parsing.
            ''' </summary>
            Public Property Feilkoder As String
        End Class
    End Class
End Namespace
