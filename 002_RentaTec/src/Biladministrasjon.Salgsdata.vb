' Reads and writes the sale data held for a vehicle registration number on an IBM i database,
' using IBM's DB2 iSeries ADO.NET provider. Hentsolgtdata and OppdaterSolgtSekvens both call the
' stored procedure ixneRa.dbp205R with the same 32 InputOutput CHAR parameters in the same order.
' Hentsolgtdata copies the returned values into a SolgtSekvens. OppdaterSolgtSekvens sends a
' SolgtSekvens and turns the procedure's error-code output into a SolgtSekvensFeilstatuser. The
' remaining methods either call ixneRa.dbp202R or run single-column UPDATE statements against the
' BREG, BSLG and BLAG tables under SystemSettings.LibPath. Every method runs on the caller's
' server.Connection, and none of them opens or closes that connection.
Imports iDB2 = IBM.Data.DB2.iSeries

Partial Public Class Biladministrasjon


    Partial Public Class Bil

        ''' <summary>
        ''' Sends only the two keys, regnr and solgtsekvensnr, as real input. Every other data
        ''' parameter goes in as an empty string and is filled by the procedure on return. Being
        ''' Shared, this method needs no Bil instance. The whole exchange is one procedure call, so
        ''' the result reflects that single read.
        ''' </summary>
        Public Shared Function Hentsolgtdata(ByVal regnr As String, ByVal solgtsekvensnr As String, ByVal server As Iseries.Server) As Biladministrasjon.SolgtSekvens
            Dim returVerdi As New Biladministrasjon.SolgtSekvens
            Using comm As New iBM.Data.DB2.iSeries.iDB2Command()
                ' The ? markers are bound by position in the order of the Add calls further down,
                ' not by the names given to each iDB2Parameter. A parameter added out of order
                ' would silently pair a value with the wrong procedure field.
                comm.CommandText = "call ixneRa.dbp205R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm.Connection = server.Connection

                ' Every parameter is InputOutput, so the procedure can read the value sent and
                ' overwrite it in the same slot. That is why regnr and the sequence number are
                ' also read back afterwards rather than reused from the arguments.
                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                In_Regnr.Direction = ParameterDirection.InputOutput
                In_Regnr.Value = regnr

                Dim In_Salgsekvens As New iBM.Data.DB2.iSeries.iDB2Parameter("salgsekvens", iDB2.iDB2DbType.iDB2Char)
                In_Salgsekvens.Direction = ParameterDirection.InputOutput
                In_Salgsekvens.Value = solgtsekvensnr

                Dim In_Solgt_av_Selger_nr As New iBM.Data.DB2.iSeries.iDB2Parameter("solgtavselgernr", iDB2.iDB2DbType.iDB2Char)
                In_Solgt_av_Selger_nr.Direction = ParameterDirection.InputOutput
                ' This empty string is only a placeholder for the procedure to fill. The same
                ' pattern holds for every field down to salgsted.
                In_Solgt_av_Selger_nr.Value = ""

                Dim In_Solgt_dato As New iBM.Data.DB2.iSeries.iDB2Parameter("solgtdato", iDB2.iDB2DbType.iDB2Char)
                In_Solgt_dato.Direction = ParameterDirection.InputOutput
                In_Solgt_dato.Value = ""

                Dim In_Innbyttet_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("innbytteregnr", iDB2.iDB2DbType.iDB2Char)
                In_Innbyttet_Regnr.Direction = ParameterDirection.InputOutput
                In_Innbyttet_Regnr.Value = ""

                Dim In_Registrert_Dato As New iBM.Data.DB2.iSeries.iDB2Parameter("registreringsdato", iDB2.iDB2DbType.iDB2Char)
                In_Registrert_Dato.Direction = ParameterDirection.InputOutput
                In_Registrert_Dato.Value = ""

                Dim In_Kjoper_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("kjoperkode", iDB2.iDB2DbType.iDB2Char)
                In_Kjoper_kode.Direction = ParameterDirection.InputOutput
                In_Kjoper_kode.Value = ""

                Dim In_Betalings_maate_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("betalingsmaatekode", iDB2.iDB2DbType.iDB2Char)
                In_Betalings_maate_kode.Direction = ParameterDirection.InputOutput
                In_Betalings_maate_kode.Value = ""

                Dim In_forsikringsselskap As New iBM.Data.DB2.iSeries.iDB2Parameter("forsikringsselskap", iDB2.iDB2DbType.iDB2Char)
                In_forsikringsselskap.Direction = ParameterDirection.InputOutput
                In_forsikringsselskap.Value = ""

'#Lovet leveringsdato på
                Dim In_Lovet_lev_Dato As New iBM.Data.DB2.iSeries.iDB2Parameter("lovetlevertdato", iDB2.iDB2DbType.iDB2Char)
                In_Lovet_lev_Dato.Direction = ParameterDirection.InputOutput
                In_Lovet_lev_Dato.Value = ""

'#Tegn på at ekstrautstyr er levert
                Dim In_Ekstautstyr_levert As New iBM.Data.DB2.iSeries.iDB2Parameter("ekstrautstyr", iDB2.iDB2DbType.iDB2Char)
                In_Ekstautstyr_levert.Direction = ParameterDirection.InputOutput
                In_Ekstautstyr_levert.Value = ""

                Dim In_Faktura_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturakode", iDB2.iDB2DbType.iDB2Char)
                In_Faktura_kode.Direction = ParameterDirection.InputOutput
                In_Faktura_kode.Value = ""

                Dim In_Kontraktnr As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktnr", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktnr.Direction = ParameterDirection.InputOutput
                In_Kontraktnr.Value = ""

                Dim In_Kontraktdato As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktdato", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktdato.Direction = ParameterDirection.InputOutput
                In_Kontraktdato.Value = ""

                Dim In_Kontraktkundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktkundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktkundenr.Direction = ParameterDirection.InputOutput
                In_Kontraktkundenr.Value = ""

'#Kommisjonfakturanr (Momskode ved salg)
                Dim In_Kommisjonsfakturanr As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjonnr", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsfakturanr.Direction = ParameterDirection.InputOutput
                In_Kommisjonsfakturanr.Value = ""

                Dim In_Kommisjonsdato As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjondato", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsdato.Direction = ParameterDirection.InputOutput
                In_Kommisjonsdato.Value = ""

                Dim In_Kommisjonsuktenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjonkundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsuktenr.Direction = ParameterDirection.InputOutput
                In_Kommisjonsuktenr.Value = ""

                Dim In_Fakturanr As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturanr", iDB2.iDB2DbType.iDB2Char)
                In_Fakturanr.Direction = ParameterDirection.InputOutput
                In_Fakturanr.Value = ""

                Dim In_Fakturadato As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", iDB2.iDB2DbType.iDB2Char)
                In_Fakturadato.Direction = ParameterDirection.InputOutput
                In_Fakturadato.Value = ""

                Dim In_Fakturakundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturakundenr", iDB2.iDB2DbType.iDB2Char)
                In_Fakturakundenr.Direction = ParameterDirection.InputOutput
                In_Fakturakundenr.Value = ""

                Dim In_Kreditnotanr As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotanr", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotanr.Direction = ParameterDirection.InputOutput
                In_Kreditnotanr.Value = ""

                Dim In_Kreditnotadato As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotadato", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotadato.Direction = ParameterDirection.InputOutput
                In_Kreditnotadato.Value = ""

                Dim In_Kreditnotakundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotakundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotakundenr.Direction = ParameterDirection.InputOutput
                In_Kreditnotakundenr.Value = ""

                Dim In_Innbyttekode As New iBM.Data.DB2.iSeries.iDB2Parameter("innbyttekode", iDB2.iDB2DbType.iDB2Char)
                In_Innbyttekode.Direction = ParameterDirection.InputOutput
                In_Innbyttekode.Value = ""

                Dim In_Statuskode As New iBM.Data.DB2.iSeries.iDB2Parameter("statuskode", iDB2.iDB2DbType.iDB2Char)
                In_Statuskode.Direction = ParameterDirection.InputOutput
                In_Statuskode.Value = ""

                Dim In_SisteForfall As New iBM.Data.DB2.iSeries.iDB2Parameter("siste_forfall_dato", iDB2.iDB2DbType.iDB2Char)
                In_SisteForfall.Direction = ParameterDirection.InputOutput
                In_SisteForfall.Value = ""

                Dim In_KmstandLevering As New iBM.Data.DB2.iSeries.iDB2Parameter("kmstand_ved_levering", iDB2.iDB2DbType.iDB2Char)
                In_KmstandLevering.Direction = ParameterDirection.InputOutput
                In_KmstandLevering.Value = ""

                Dim In_Kode As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturalayoutkode", iDB2.iDB2DbType.iDB2Char)
                In_Kode.Direction = ParameterDirection.InputOutput
                In_Kode.Value = ""

                Dim In_Solgtsted As New iBM.Data.DB2.iSeries.iDB2Parameter("salgsted", iDB2.iDB2DbType.iDB2Char)
                In_Solgtsted.Direction = ParameterDirection.InputOutput
                In_Solgtsted.Value = ""

                Dim Return_Kode As New iBM.Data.DB2.iSeries.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                Return_Kode.Direction = ParameterDirection.InputOutput
                ' The returkode slot is sent preset to "01" and read back after the call as the
                ' status of the call. OppdaterSolgtSekvens calls the same procedure with "21"
                ' preset instead. In this method, returkode and the two keys are the only values
                ' sent that are not empty.
                Return_Kode.Value = "01"

                Dim In_Feilstatuskoder As New iBM.Data.DB2.iSeries.iDB2Parameter("feilstatuskoder", iDB2.iDB2DbType.iDB2Char)
                In_Feilstatuskoder.Direction = ParameterDirection.InputOutput
                ' The procedure may return error codes in this slot. This read method discards
                ' them, while OppdaterSolgtSekvens parses them.
                In_Feilstatuskoder.Value = ""

                ' This Add order is the positional contract with dbp205R. It must stay identical
                ' to the order in OppdaterSolgtSekvens, because both methods drive the same
                ' procedure signature.
                With comm.Parameters
                    .Add(In_Regnr)
                    .Add(In_Salgsekvens)

                    .Add(In_Solgt_av_Selger_nr)
                    .Add(In_Solgt_dato)
                    .Add(In_Innbyttet_Regnr)
                    .Add(In_Registrert_Dato)
                    .Add(In_Kjoper_kode)
                    .Add(In_Betalings_maate_kode)
                    .Add(In_forsikringsselskap)

                    .Add(In_Lovet_lev_Dato)
                    .Add(In_Ekstautstyr_levert)
                    .Add(In_Faktura_kode)
                    .Add(In_Kontraktnr)
                    .Add(In_Kontraktdato)
                    .Add(In_Kontraktkundenr)
                    .Add(In_Kommisjonsfakturanr)
                    .Add(In_Kommisjonsdato)
                    .Add(In_Kommisjonsuktenr)

                    .Add(In_Fakturanr)
                    .Add(In_Fakturadato)
                    .Add(In_Fakturakundenr)
                    .Add(In_Kreditnotanr)
                    .Add(In_Kreditnotadato)
                    .Add(In_Kreditnotakundenr)
                    .Add(In_Innbyttekode)
                    .Add(In_Statuskode)
                    .Add(In_SisteForfall)
                    .Add(In_KmstandLevering)
                    .Add(In_Kode)
                    .Add(In_Solgtsted)
                    .Add(Return_Kode)
                    .Add(In_Feilstatuskoder)
                End With

                ' Output values appear in each parameter's Value only after this call returns. Any
                ' provider exception propagates to the caller. Using disposes only the command,
                ' not the shared connection.
                comm.ExecuteNonQuery()

                ' Only "00" fills returVerdi. Any other code leaves every field at its default, so
                ' a missing sale record comes back as an empty SolgtSekvens, not as Nothing or an
                ' exception. Trim strips the padding of the fixed-width CHAR outputs. The
                ' feilstatuskoder output is not copied into the result.
                If Return_Kode.Value.ToString.Trim = "00" Then
                    With returVerdi
                        .Regnr = In_Regnr.Value.ToString.Trim
                        .Sekvens = In_Salgsekvens.Value.ToString.Trim

                        .SolgtAv = In_Solgt_av_Selger_nr.Value.ToString.Trim
                        .SolgtDato = In_Solgt_dato.Value.ToString.Trim
                        .InnbytteRegnr = In_Innbyttet_Regnr.Value.ToString.Trim

                        .RegistrertDato = In_Registrert_Dato.Value.ToString.Trim
                        .KjoperKode = In_Kjoper_kode.Value.ToString.Trim

                        ' The betalingsmaatekode output lands in BetalingsBetingelse, so the
                        ' property name differs from the parameter name.
                        .BetalingsBetingelse = In_Betalings_maate_kode.Value.ToString.Trim
                        .Forsikringselskap = In_forsikringsselskap.Value.ToString.Trim


                        .LovetLevertDato = In_Lovet_lev_Dato.Value.ToString.Trim
                        .EkstrautstyrLevert = In_Ekstautstyr_levert.Value.ToString.Trim

                        .FakturaKode = In_Faktura_kode.Value.ToString.Trim

                        .Kontraktnr = In_Kontraktnr.Value.ToString.Trim
                        .KontraktDato = In_Kontraktdato.Value.ToString.Trim
                        .KontraktKundenr = In_Kontraktkundenr.Value.ToString.Trim

                        .KommisjonFakturanr = In_Kommisjonsfakturanr.Value.ToString.Trim
                        .KommisjonDato = In_Kommisjonsdato.Value.ToString.Trim
                        .KommisjonFakturaKundenr = In_Kommisjonsuktenr.Value.ToString.Trim

                        .Fakturanr = In_Fakturanr.Value.ToString.Trim
                        .FakturaDato = In_Fakturadato.Value.ToString.Trim
                        .FakturaKundenr = In_Fakturakundenr.Value.ToString.Trim

                        .Kreditnotanr = In_Kreditnotanr.Value.ToString.Trim
                        .KreditnotaDato = In_Kreditnotadato.Value.ToString.Trim
                        .KreditnotaKundenr = In_Kreditnotakundenr.Value.ToString.Trim

                        .Innbyttkode = In_Innbyttekode.Value.ToString.Trim
                        .Status = In_Statuskode.Value.ToString.Trim
                        .SisteForfall = In_SisteForfall.Value.ToString.Trim
                        .KmstandVedLevering = In_KmstandLevering.Value.ToString.Trim
                        ' The fakturalayoutkode output, held in the parameter variable In_Kode, is
                        ' stored as Fakturatype.
                        .Fakturatype = In_Kode.Value.ToString.Trim
                        .Salgsted = In_Solgtsted.Value.ToString.Trim

                    End With
                End If
            End Using
            ' The result is always the instance created at the top, so callers never receive
            ' Nothing. To tell a found record from a missing one, they must check its fields, for
            ' example an empty Regnr.
            Return returVerdi
        End Function

        ''' <summary>
        ''' Sets the insurance company column bfslfb on the BREG row for regnr. Nothing in either
        ''' argument is sent as "". Any exception from the update is passed on to the caller; the
        ''' affected-row count is not reported.
        ''' </summary>
        Public Sub OppdaterSalgdataBilreg(ByVal regnr As String, ByVal forsikringsselskap As String, ByVal server As Iseries.Server)
            ' The VB literal appends .BREG followed by one double-quote character. The table
            ' reference is therefore LibPath's text plus that suffix, so LibPath has to supply the
            ' matching quoting.
            Dim filPath As String = SystemSettings.LibPath & ".BREG"""

            Using comm As New iBM.Data.DB2.iSeries.iDB2Command
                comm.Connection = server.Connection

                ' Only the value and the key are bound parameters. The first ? receives bfslfb and
                ' the second receives bregfb, matching the Add order below. Every BREG row whose
                ' bregfb equals regnr is updated.
                comm.CommandText = "update " & filPath & " set bfslfb=? where bregfb=?"

                Dim In_Forsikringsselskap As New iBM.Data.DB2.iSeries.iDB2Parameter("forsikringsselskap", iDB2.iDB2DbType.iDB2Char)
                In_Forsikringsselskap.Value = If(forsikringsselskap, "")
                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                In_Regnr.Value = If(regnr, "")
                comm.Parameters.Add(In_Forsikringsselskap)
                comm.Parameters.Add(In_Regnr)

                comm.ExecuteNonQuery()

            End Using
        End Sub

        ''' <summary>
        ''' Sends every field of ss to dbp205R and reports the procedure's error statuses. ss must
        ''' not be Nothing, since its properties are read without a check. Only Kontraktnr,
        ''' KommisjonFakturanr, Fakturanr and Kreditnotanr are converted from Nothing to an empty
        ''' string. All other properties are passed to the provider exactly as they are.
        ''' </summary>
        Public Function OppdaterSolgtSekvens(ByVal ss As Biladministrasjon.SolgtSekvens, ByVal server As Iseries.Server) As Biladministrasjon.SolgtSekvensFeilstatuser
            Dim returVerdi As New Biladministrasjon.SolgtSekvensFeilstatuser
            Using comm As New iBM.Data.DB2.iSeries.iDB2Command()
                comm.CommandText = "call ixneRa.dbp205R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                comm.Connection = server.Connection

                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                In_Regnr.Direction = ParameterDirection.InputOutput
                ' Unlike Hentsolgtdata, every slot here carries caller data instead of a
                ' placeholder. The returned values of the data fields are never read back into ss.
                In_Regnr.Value = ss.Regnr

                Dim In_Salgsekvens As New iBM.Data.DB2.iSeries.iDB2Parameter("salgsekvens", iDB2.iDB2DbType.iDB2Char)
                In_Salgsekvens.Direction = ParameterDirection.InputOutput
                In_Salgsekvens.Value = ss.Sekvens

                Dim In_Solgt_av_Selger_nr As New iBM.Data.DB2.iSeries.iDB2Parameter("solgtavselgernr", iDB2.iDB2DbType.iDB2Char)
                In_Solgt_av_Selger_nr.Direction = ParameterDirection.InputOutput
                In_Solgt_av_Selger_nr.Value = ss.SolgtAv

                Dim In_Solgt_dato As New iBM.Data.DB2.iSeries.iDB2Parameter("solgtdato", iDB2.iDB2DbType.iDB2Char)
                In_Solgt_dato.Direction = ParameterDirection.InputOutput
                In_Solgt_dato.Value = ss.SolgtDato

                Dim In_Innbyttet_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("innbytteregnr", iDB2.iDB2DbType.iDB2Char)
                In_Innbyttet_Regnr.Direction = ParameterDirection.InputOutput
                In_Innbyttet_Regnr.Value = ss.InnbytteRegnr

                Dim In_Registrert_Dato As New iBM.Data.DB2.iSeries.iDB2Parameter("registreringsdato", iDB2.iDB2DbType.iDB2Char)
                In_Registrert_Dato.Direction = ParameterDirection.InputOutput
                In_Registrert_Dato.Value = ss.RegistrertDato

                Dim In_Kjoper_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("kjoperkode", iDB2.iDB2DbType.iDB2Char)
                In_Kjoper_kode.Direction = ParameterDirection.InputOutput
                In_Kjoper_kode.Value = ss.KjoperKode

                Dim In_Betalings_maate_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("betalingsmaatekode", iDB2.iDB2DbType.iDB2Char)
                In_Betalings_maate_kode.Direction = ParameterDirection.InputOutput
                In_Betalings_maate_kode.Value = ss.BetalingsBetingelse

                Dim In_forsikringsselskap As New iBM.Data.DB2.iSeries.iDB2Parameter("forsikringsselskap", iDB2.iDB2DbType.iDB2Char)
                In_forsikringsselskap.Direction = ParameterDirection.InputOutput
                In_forsikringsselskap.Value = ss.Forsikringselskap
'#Lovet leveringsdato på
                Dim In_Lovet_lev_Dato As New iBM.Data.DB2.iSeries.iDB2Parameter("lovetlevertdato", iDB2.iDB2DbType.iDB2Char)
                In_Lovet_lev_Dato.Direction = ParameterDirection.InputOutput
                In_Lovet_lev_Dato.Value = ss.LovetLevertDato

'#Tegn på at ekstrautstyr er levert
                Dim In_Ekstautstyr_levert As New iBM.Data.DB2.iSeries.iDB2Parameter("ekstrautstyr", iDB2.iDB2DbType.iDB2Char)
                In_Ekstautstyr_levert.Direction = ParameterDirection.InputOutput
                In_Ekstautstyr_levert.Value = ss.EkstrautstyrLevert

                Dim In_Faktura_kode As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturakode", iDB2.iDB2DbType.iDB2Char)
                In_Faktura_kode.Direction = ParameterDirection.InputOutput
                In_Faktura_kode.Value = ss.FakturaKode

                Dim In_Kontraktnr As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktnr", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktnr.Direction = ParameterDirection.InputOutput
                ' When the contract number is Nothing, it is sent as an empty string. The same
                ' substitution is applied to the three other number fields handled below.
                If ss.Kontraktnr Is Nothing Then
                    In_Kontraktnr.Value = ""
                Else
                    In_Kontraktnr.Value = ss.Kontraktnr
                End If

                Dim In_Kontraktdato As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktdato", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktdato.Direction = ParameterDirection.InputOutput
                In_Kontraktdato.Value = ss.KontraktDato

                Dim In_Kontraktkundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kontraktkundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kontraktkundenr.Direction = ParameterDirection.InputOutput
                In_Kontraktkundenr.Value = ss.KontraktKundenr

'#Kommisjonfakturanr (Momskode ved salg)
                Dim In_Kommisjonsfakturanr As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjonnr", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsfakturanr.Direction = ParameterDirection.InputOutput
                If ss.KommisjonFakturanr Is Nothing Then
                    In_Kommisjonsfakturanr.Value = ""
                Else
                    In_Kommisjonsfakturanr.Value = ss.KommisjonFakturanr
                End If

                Dim In_Kommisjonsdato As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjondato", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsdato.Direction = ParameterDirection.InputOutput
                In_Kommisjonsdato.Value = ss.KommisjonDato

                Dim In_Kommisjonsuktenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kommisjonkundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kommisjonsuktenr.Direction = ParameterDirection.InputOutput
                In_Kommisjonsuktenr.Value = ss.KommisjonFakturaKundenr

                Dim In_Fakturanr As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturanr", iDB2.iDB2DbType.iDB2Char)
                In_Fakturanr.Direction = ParameterDirection.InputOutput
                If ss.Fakturanr Is Nothing Then
                    In_Fakturanr.Value = ""
                Else
                    In_Fakturanr.Value = ss.Fakturanr
                End If

                Dim In_Fakturadato As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturadato", iDB2.iDB2DbType.iDB2Char)
                In_Fakturadato.Direction = ParameterDirection.InputOutput
                In_Fakturadato.Value = ss.FakturaDato

                Dim In_Fakturakundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturakundenr", iDB2.iDB2DbType.iDB2Char)
                In_Fakturakundenr.Direction = ParameterDirection.InputOutput
                In_Fakturakundenr.Value = ss.FakturaKundenr

                Dim In_Kreditnotanr As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotanr", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotanr.Direction = ParameterDirection.InputOutput
                If ss.Kreditnotanr Is Nothing Then
                    In_Kreditnotanr.Value = ""
                Else
                    In_Kreditnotanr.Value = ss.Kreditnotanr
                End If

                Dim In_Kreditnotadato As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotadato", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotadato.Direction = ParameterDirection.InputOutput
                In_Kreditnotadato.Value = ss.KreditnotaDato

                Dim In_Kreditnotakundenr As New iBM.Data.DB2.iSeries.iDB2Parameter("kreditnotakundenr", iDB2.iDB2DbType.iDB2Char)
                In_Kreditnotakundenr.Direction = ParameterDirection.InputOutput
                In_Kreditnotakundenr.Value = ss.KreditnotaKundenr

                Dim In_Innbyttekode As New iBM.Data.DB2.iSeries.iDB2Parameter("innbyttekode", iDB2.iDB2DbType.iDB2Char)
                In_Innbyttekode.Direction = ParameterDirection.InputOutput
                In_Innbyttekode.Value = ss.Innbyttkode

                Dim In_Statuskode As New iBM.Data.DB2.iSeries.iDB2Parameter("statuskode", iDB2.iDB2DbType.iDB2Char)
                In_Statuskode.Direction = ParameterDirection.InputOutput
                In_Statuskode.Value = ss.Status

                Dim In_SisteForfall As New iBM.Data.DB2.iSeries.iDB2Parameter("siste_forfall_dato", iDB2.iDB2DbType.iDB2Char)
                In_SisteForfall.Direction = ParameterDirection.InputOutput
                In_SisteForfall.Value = ss.SisteForfall

                Dim In_KmstandLevering As New iBM.Data.DB2.iSeries.iDB2Parameter("kmstand_ved_levering", iDB2.iDB2DbType.iDB2Char)
                In_KmstandLevering.Direction = ParameterDirection.InputOutput
                In_KmstandLevering.Value = ss.KmstandVedLevering

                Dim In_Kode As New iBM.Data.DB2.iSeries.iDB2Parameter("fakturalayoutkode", iDB2.iDB2DbType.iDB2Char)
                In_Kode.Direction = ParameterDirection.InputOutput
                In_Kode.Value = ss.Fakturatype

                Dim In_Solgtsted As New iBM.Data.DB2.iSeries.iDB2Parameter("salgsted", iDB2.iDB2DbType.iDB2Char)
                In_Solgtsted.Direction = ParameterDirection.InputOutput
                In_Solgtsted.Value = ss.Salgsted

                Dim Return_Kode As New iBM.Data.DB2.iSeries.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                Return_Kode.Direction = ParameterDirection.InputOutput
                ' This preset returkode of "21" is the only difference in how the call is set up
                ' compared with Hentsolgtdata, whose preset is "01". The procedure text and the
                ' parameter list are otherwise identical.
                Return_Kode.Value = "21"


                Dim In_Feilstatuskoder As New iBM.Data.DB2.iSeries.iDB2Parameter("feilstatuskoder", iDB2.iDB2DbType.iDB2Char)
                In_Feilstatuskoder.Direction = ParameterDirection.InputOutput
                ' The procedure returns its error codes in this slot. The text is read back after
                ' execution.
                In_Feilstatuskoder.Value = ""

                ' The Add order must match Hentsolgtdata and the procedure's parameter list
                ' position for position.
                With comm.Parameters
                    .Add(In_Regnr)
                    .Add(In_Salgsekvens)

                    .Add(In_Solgt_av_Selger_nr)
                    .Add(In_Solgt_dato)
                    .Add(In_Innbyttet_Regnr)
                    .Add(In_Registrert_Dato)
                    .Add(In_Kjoper_kode)
                    .Add(In_Betalings_maate_kode)
                    .Add(In_forsikringsselskap)

                    .Add(In_Lovet_lev_Dato)
                    .Add(In_Ekstautstyr_levert)
                    .Add(In_Faktura_kode)
                    .Add(In_Kontraktnr)
                    .Add(In_Kontraktdato)
                    .Add(In_Kontraktkundenr)
                    .Add(In_Kommisjonsfakturanr)
                    .Add(In_Kommisjonsdato)
                    .Add(In_Kommisjonsuktenr)

                    .Add(In_Fakturanr)
                    .Add(In_Fakturadato)
                    .Add(In_Fakturakundenr)
                    .Add(In_Kreditnotanr)
                    .Add(In_Kreditnotadato)
                    .Add(In_Kreditnotakundenr)
                    .Add(In_Innbyttekode)
                    .Add(In_Statuskode)
                    .Add(In_SisteForfall)
                    .Add(In_KmstandLevering)
                    .Add(In_Kode)
                    .Add(In_Solgtsted)
                    .Add(Return_Kode)
                    .Add(In_Feilstatuskoder)
                End With

                comm.ExecuteNonQuery()

                ' The raw feilstatuskoder text, untrimmed, is handed to LesSolgtsekvensFeilkoder,
                ' and its result replaces the empty instance created at the top. The returkode
                ' check then only ever sets FeilFinnes to True and never clears it. With "00",
                ' whatever the parser decided stands. With any other value, including an unchanged
                ' "21", FeilFinnes ends up True.
                returVerdi = LesSolgtsekvensFeilkoder(In_Feilstatuskoder.Value.ToString)
                If Not Return_Kode.Value.ToString.Trim = "00" Then
                    returVerdi.FeilFinnes = True
                End If

            End Using

            Return returVerdi

        End Function

        ''' <summary>
        ''' Calls ixneRa.dbp202R with the registration number and a returkode preset to "22".
        ''' Neither returned value is inspected, so the caller learns of a failure only through an
        ''' exception from the provider.
        ''' </summary>
        Public Shared Sub LeggUtNyttRegnr(ByVal regnr As String, ByVal server As Iseries.Server)
            Using comm As New iBM.Data.DB2.iSeries.iDB2Command

                With comm
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dbp202R(?,?)"

                    Dim In_regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                    In_regnr.Direction = ParameterDirection.InputOutput
                    ' regnr is passed through unchanged, with no Nothing substitution, unlike the
                    ' UPDATE methods in this class.
                    In_regnr.Value = regnr

                    Dim Return_Kode As New iBM.Data.DB2.iSeries.iDB2Parameter("returkode", iDB2.iDB2DbType.iDB2Char)
                    Return_Kode.Direction = ParameterDirection.InputOutput
                    Return_Kode.Value = "22"

                    .Parameters.Add(In_regnr)
                    .Parameters.Add(Return_Kode)

                    .ExecuteNonQuery()
                End With

            End Using
        End Sub

        ''' <summary>
        ''' Sets ssdtfb on the BSLG rows whose sregfb equals regnr and whose sseqfb equals sekvens.
        ''' Only regnr is bound as a parameter; both integers are written into the SQL text with
        ''' CStr. For example, datestamp 123 and sekvens 4 produce "set ssdtfb=123 where sregfb=?
        ''' and sseqfb=4". A negative integer keeps its minus sign.
        ''' </summary>
        Public Shared Sub OppdaterSolgtDato(ByVal datestamp As Integer, ByVal regnr As String, ByVal sekvens As Integer, ByVal server As Iseries.Server)
            ' As with BREG, the suffix is .BREG's counterpart .BSLG plus one double-quote
            ' character, so LibPath has to supply the matching quoting.
            Dim filPath As String = SystemSettings.LibPath & ".BSLG"""

            Using comm As New iBM.Data.DB2.iSeries.iDB2Command
                comm.Connection = server.Connection
                ' Because the integers are part of the statement text, each distinct datestamp and
                ' sekvens pair yields a different SQL string. Only the registration number travels
                ' as a bound value.
                comm.CommandText = "update " & filPath & " set ssdtfb=" & CStr(datestamp) & " where sregfb=? and sseqfb=" & CStr(sekvens)

                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                ' A regnr of Nothing becomes an empty string, so the statement then matches only
                ' rows whose key is blank.
                In_Regnr.Value = If(regnr, "")
                comm.Parameters.Add(In_Regnr)

                comm.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Sets lidtfb on the BLAG rows keyed by lregfb and lseqfb. It follows the same pattern as
        ''' OppdaterSolgtDato: the integers are placed into the SQL text and regnr is bound. For
        ''' example, datestamp 7 and sekvens 2 produce "set lidtfb=7 where lregfb=? and lseqfb=2".
        ''' </summary>
        Public Shared Sub OppdaterLagerDato(ByVal datestamp As Integer, ByVal regnr As String, ByVal sekvens As Integer, ByVal server As Iseries.Server)
            Dim filPath As String = SystemSettings.LibPath & ".BLAG"""

            Using comm As New iBM.Data.DB2.iSeries.iDB2Command
                comm.Connection = server.Connection
                comm.CommandText = "update " & filPath & " set lidtfb=" & CStr(datestamp) & " where lregfb=? and lseqfb=" & CStr(sekvens)

                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                In_Regnr.Value = If(regnr, "")
                comm.Parameters.Add(In_Regnr)

                comm.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Uses the same BLAG table and key as OppdaterLagerDato but writes lflifb instead of
        ''' lidtfb. Calling both with the same arguments updates two separate columns of the same
        ''' rows.
        ''' </summary>
        Public Shared Sub OppdaterForventetDato(ByVal datestamp As Integer, ByVal regnr As String, ByVal sekvens As Integer, ByVal server As Iseries.Server)
            Dim filPath As String = SystemSettings.LibPath & ".BLAG"""

            Using comm As New iBM.Data.DB2.iSeries.iDB2Command
                comm.Connection = server.Connection
                comm.CommandText = "update " & filPath & " set lflifb=" & CStr(datestamp) & " where lregfb=? and lseqfb=" & CStr(sekvens)

                Dim In_Regnr As New iBM.Data.DB2.iSeries.iDB2Parameter("regnr", iDB2.iDB2DbType.iDB2Char)
                In_Regnr.Value = If(regnr, "")
                comm.Parameters.Add(In_Regnr)

                ' The number of rows changed is not returned, so a key with no matching row
                ' completes silently, just like in the other UPDATE methods.
                comm.ExecuteNonQuery()
            End Using
        End Sub

    End Class


End Class
