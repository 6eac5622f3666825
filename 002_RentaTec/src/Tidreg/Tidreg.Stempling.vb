' Clocks workers in and out of orders on an IBM i server, corrects and deletes clockings, attaches
' notes, and reads current clockings, history and lookup lists. Every method takes an
' Iseries.Server and uses its Connection on an iDB2Command inside a Using block. It binds values
' to positional ? markers in order, then copies output parameters or reader columns into result
' objects. Instance methods that call dtp212cl share the lazily built StempleParams list, and
' HentStemplinger is the only place that sets the running clocking returned by LopendeStempling.
' Dates travel as day/month/year text and times as hours:minutes:seconds text.
Imports IBM.Data.DB2.iSeries
Imports System.Text

Namespace Tidreg

    Public Class Tidreg
        ''' <summary>
        ''' Twelve parameter objects for dtp212cl. StempleParams creates them on first use, and
        ''' every later dtp212cl call on this instance reuses the same objects rather than building
        ''' new ones.
        ''' </summary>
        Private _stempleParams As List(Of iDB2Parameter)


        ''' <summary>
        ''' Objektet inneholder en stempling
        ''' </summary>
        Dim _lopendeStempling As Stempling


        ''' <summary>
        ''' Returnerer eventuell løpende stempling
        ''' </summary>
        ''' <returns>Returnerer null om ingen stempling finnes</returns>
        Public ReadOnly Property LopendeStempling() As Stempling
            Get
                ' Returns the field exactly as HentStemplinger left it. Nothing in this class
                ' clears it, so after a call that finds no running row, a running clocking found
                ' by an earlier call on this instance is still returned.
                Return _lopendeStempling
            End Get
        End Property

        ''' <summary>
        ''' Builds the list on first access and returns the same list afterwards. What matters is
        ''' each parameter's position: callers index the list 0 to 11 and add the items in that
        ''' order, because the ? markers in the CALL text bind by position, not by name.
        ''' </summary>
        Private ReadOnly Property StempleParams() As List(Of iDB2Parameter)
            Get
                If _stempleParams Is Nothing Then
                    ' All twelve are declared iDB2Char with an empty start value, including the
                    ' positions the list below marks as *DATE and *TIME. Dates and times are
                    ' therefore sent as text such as 05/03/2024 and 07:04:09.
                    _stempleParams = New List(Of iDB2Parameter)

                    'DTP212CL PARAMETERE'
                    'ORDRENUMMER				*CHAR				7
                    'ANSATTNR				*CHAR				7
                    'JOBBTYPE				*CHAR				7
                    'FAKTURERINGSKODE		*CHAR				7
                    'AVDELING				*CHAR				7
                    'SKIFTKODE				*CHAR				7
                    'FRADATO				*DATE				7
                    'FRAKL					*TIME				7
                    'TILDATO				*DATE				7
                    'TILKL					*TIME				7
                    'LOPENUMMER				*CHAR				7
                    'BEHANDLINGSKODE		*CHAR				1

                    'DTP212CL PARAMETERE'
                    '0ordrenummer				*CHAR				7
                    '1ansattnr				*CHAR				7
                    '2jobbtype				*CHAR				7
                    '3faktureringskode		*CHAR				7
                    '4avdeling				*CHAR				7
                    '5skiftkode				*CHAR				7
                    '6fradato				*DATE				7
                    '7frakl					*TIME				7
                    '8tildato				*DATE				7
                    '9tilkl					*TIME				7
                    '10lopenummer				*CHAR				7
                    '11kode				*CHAR				1

                    'STEMPLE INN & UT'
                    'ORDRENUMMER
                    Dim p0 As New iDB2Parameter("ordrenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'ANSATTNR
                    Dim p1 As New iDB2Parameter("ansattnummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'JOBBTYPE
                    Dim p2 As New iDB2Parameter("jobbtype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'FAKTURERINGSKODE
                    Dim p3 As New iDB2Parameter("faktureringskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'AVDELING
                    Dim p4 As New iDB2Parameter("avdeling", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'SKIFTKODE
                    Dim p5 As New iDB2Parameter("skiftkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'FRADATO
                    Dim p6 As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'FRAKL
                    Dim p7 As New iDB2Parameter("frakl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'TILDATO
                    Dim p8 As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'TILKL
                    Dim p9 As New iDB2Parameter("tilkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'LOPENUMMER
                    Dim p10 As New iDB2Parameter("lopenummer", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                    'FUNKSJONSKODE
                    Dim p11 As New iDB2Parameter("kode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}

                    ' The array order p0 to p11 fixes the index each caller uses and follows the
                    ' DTP212CL parameter list above. Reordering here would shift every value sent
                    ' by HentStempling, StempleInn, SlettStempling and StempleKorriger.
                    _stempleParams.AddRange(New iDB2Parameter() {p0, p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11})
                End If
                Return _stempleParams
            End Get
        End Property


        ''' <summary>
        ''' Calls dtp061r with the date and time range as text and turns each returned row into an
        ''' ArbeidsMatriseInfo holding display strings. Columns are read by position: 0 date, 1 from
        ''' time, 2 to time, 3 code. Rows keep the order the program returns them in, and a program
        ''' that returns no rows gives an empty list.
        ''' </summary>
        Public Shared Function HentArbeidsMatrise(ByVal fradato As String, ByVal tildato As String, ByVal frakl As String, ByVal tilkl As String, ByVal server As Iseries.Server) As List(Of ArbeidsMatriseInfo)
            Dim resultat As New List(Of ArbeidsMatriseInfo)

            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                ' The four values fill the four ? markers in the order the parameters are added
                ' below, not by their names.
                cmd.CommandText = "call ixneRa.dtp061r(?,?,?,?)"

                Dim pFradato As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fradato}
                Dim pTildato As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tildato}
                Dim pFrakl As New iDB2Parameter("frakl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = frakl}
                Dim pTilkl As New iDB2Parameter("tilkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilkl}

                cmd.Parameters.Add(pFradato)
                cmd.Parameters.Add(pTildato)
                cmd.Parameters.Add(pFrakl)
                cmd.Parameters.Add(pTilkl)

                Dim rdr = cmd.ExecuteReader
                Dim i As Integer = 1

                While rdr.Read()

                    Dim arbeidsMatrideInfo As New ArbeidsMatriseInfo
                    ' The first column is converted to Date implicitly and the next two with
                    ' CDate. A null or unparsable value in any of them raises an exception, and no
                    ' list is returned.
                    Dim dato As Date = rdr(0)
                    Dim frakl1 As Date = CDate(rdr(1))
                    Dim tilkl1 As Date = CDate(rdr(2))

                    ' Hour, Minute and Second are Integers converted to String and then padded to
                    ' two digits below. For 9:05:07 this gives 9, 5 and 7, which become 09, 05 and
                    ' 07 after padding.
                    Dim timerFrakl As String = frakl1.Hour
                    Dim minuttFrakl As String = frakl1.Minute
                    Dim sekundFrakl As String = frakl1.Second

                    If timerFrakl.Length = 1 Then
                        timerFrakl = "0" & timerFrakl
                    End If

                    If minuttFrakl.Length = 1 Then
                        minuttFrakl = "0" & minuttFrakl
                    End If

                    If sekundFrakl.Length = 1 Then
                        sekundFrakl = "0" & sekundFrakl
                    End If

                    Dim timerTilkl As String = tilkl1.Hour
                    Dim minuttTilkl As String = tilkl1.Minute
                    Dim sekundTilkl As String = tilkl1.Second

                    If timerTilkl.Length = 1 Then
                        timerTilkl = "0" & timerTilkl
                    End If

                    If minuttTilkl.Length = 1 Then
                        minuttTilkl = "0" & minuttTilkl
                    End If

                    If sekundTilkl.Length = 1 Then
                        sekundTilkl = "0" & sekundTilkl
                    End If

                    ' Unlike the times, the date parts are not padded. The 5th of March 2024
                    ' becomes 5/3/2024, while a from time of 9:05:07 becomes 09:05:07.
                    arbeidsMatrideInfo.dato = dato.Day & "/" & dato.Month & "/" & dato.Year
                    arbeidsMatrideInfo.frakl = timerFrakl & ":" & minuttFrakl & ":" & sekundFrakl
                    arbeidsMatrideInfo.tilkl = timerTilkl & ":" & minuttTilkl & ":" & sekundTilkl
                    arbeidsMatrideInfo.kode = rdr(3).ToString

                    resultat.Add(arbeidsMatrideInfo)
                    i = i + 1

                End While

                ' The reader is closed here because it has no Using block of its own. The command
                ' itself is disposed when the Using ends.
                rdr.Close()
                rdr = Nothing
            End Using

            Return resultat
        End Function

        ''' <summary>
        ''' Row type filled by HentHistorikk and HentSistStemplingAnsatt. Both methods always set
        ''' Kode, Pris_kode and Skift_kode to an empty string. StempletMinutter starts at 0, and
        ''' that is the value HentSistStemplingAnsatt returns when no row matches.
        ''' </summary>
        Public Class InnstempletHistorikkItem
            Public Kode As String
            Public Ansattnr As String
            Public Inn_dato As String
            Public Inn_klokken As String
            Public Ut_dato As String
            Public Ut_klokken As String
            Public Avdeling As String
            Public Skift_kode As String
            Public Jobb_type As String
            Public Fakt_kode As String
            Public Pris_kode As String
            Public Ordrenr_verksted As String
            Public Ansattnavn As String
            Public StempletMinutter As Integer = 0
            Public LopeNummer As String
        End Class

        ''' <summary>
        ''' Result of StempleUt. status is "OK" only when the program answers "00" in its
        ''' behandlingskode parameter; otherwise it stays Nothing. antallminutter is 0 when the
        ''' program returns blank minutes.
        ''' </summary>
        Public Class StempleUtKvittering
            Public ansattnr As String
            Public ordrenr As String
            Public antallminutter As Long
            Public jobbtype As String
            Public skiftkode As String
            Public status As String
        End Class

        'Endrer stempling på ett spesifikt tidspunkt
        'Returverdier
        '00: OK
        '01: UGYLDIG KLOKKESLETT

        Public Shared Function EndreStemplingsInfo(ByVal ansattnr As String, ByVal nyInndato As String, ByVal nyInnkl As String, ByVal server As Iseries.Server, Optional ByVal skiftkode As String = "") As StemplingsInfo
            ' Sends the employee number with a new in-date, in-time and optional shift code to
            ' dtp270r and returns every output parameter. Only positions 00, 06, 07 and 08 carry
            ' input; the rest start empty and are filled by the program. The last parameter starts
            ' as "21", and its returned value is the only sign of whether the program accepted the
            ' change. The method itself throws only when the call fails.
            Dim resultat As New StemplingsInfo

            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dtp270r(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                ' Parameters are added below in the commented order 00 to 11. That order, not the
                ' names, binds them to the twelve ? markers.
                Dim pAnsattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ansattnr} '00
                Dim pAnsattstatus As New iDB2Parameter("ansattstatus", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '01
                Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '02
                Dim pArbeidstype As New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '03
                Dim pFakturakode As New iDB2Parameter("faktureringskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '04
                Dim pAvdelingsnr As New iDB2Parameter("avdelingsnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '05
                Dim pSkiftkode As New iDB2Parameter("skiftkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = skiftkode} '06
                Dim pInndato As New iDB2Parameter("inndato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = nyInndato} '07
                Dim pInnkl As New iDB2Parameter("innkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = nyInnkl} '08
                Dim pUtdato As New iDB2Parameter("utdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '09
                Dim pUtkl As New iDB2Parameter("utkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '10
                Dim pRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"} '11

                cmd.Parameters.Add(pAnsattnr)
                cmd.Parameters.Add(pAnsattstatus)
                cmd.Parameters.Add(pOrdrenr)
                cmd.Parameters.Add(pArbeidstype)
                cmd.Parameters.Add(pFakturakode)
                cmd.Parameters.Add(pAvdelingsnr)
                cmd.Parameters.Add(pSkiftkode)
                cmd.Parameters.Add(pInndato)
                cmd.Parameters.Add(pInnkl)
                cmd.Parameters.Add(pUtdato)
                cmd.Parameters.Add(pUtkl)
                cmd.Parameters.Add(pRetur)

                cmd.ExecuteNonQuery()

                With resultat
                    .ansattnr = CType(pAnsattnr.Value, String)
                    .ansattstatus = CType(pAnsattstatus.Value, String)
                    .ordrenr = CType(pOrdrenr.Value, String)
                    .arbeidstype = CType(pArbeidstype.Value, String)
                    .faktkode = CType(pFakturakode.Value, String)
                    .avdnr = CType(pAvdelingsnr.Value, String)
                    ' Only skiftkode, inndato and innkl are trimmed. The other fields keep
                    ' whatever trailing blanks the fixed-width character parameters come back
                    ' with, so a comparison against them sees those blanks.
                    .skiftkode = pSkiftkode.Value.ToString.Trim
                    .inndato = pInndato.Value.ToString.Trim
                    .innkl = pInnkl.Value.ToString.Trim
                    .utdato = CType(pUtdato.Value, String)
                    .utkl = CType(pUtkl.Value, String)
                    .returkode = CType(pRetur.Value, String)
                End With

            End Using

            Return resultat

        End Function

        ''' <summary>
        ''' Reads the current clocking data for one employee through the same dtp270r call as
        ''' EndreStemplingsInfo. The differences are a blank in-date, in-time and shift code, and
        ''' "01" instead of "21" as the starting return value. The returned StemplingsInfo is filled
        ''' the same way, so the same trimming rules apply.
        ''' </summary>
        Public Shared Function HentStemplingsInfo(ByVal ansattnr As String, ByVal server As Iseries.Server) As StemplingsInfo
            Dim resultat As New StemplingsInfo

            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dtp270r(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim pAnsattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ansattnr} '00
                Dim pAnsattstatus As New iDB2Parameter("ansattstatus", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '01
                Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '02
                Dim pArbeidstype As New iDB2Parameter("arbeidstype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '03
                Dim pFakturakode As New iDB2Parameter("faktureringskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '04
                Dim pAvdelingsnr As New iDB2Parameter("avdelingsnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '05
                Dim pSkiftkode As New iDB2Parameter("skiftkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '06
                Dim pInndato As New iDB2Parameter("inndato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '07
                Dim pInnkl As New iDB2Parameter("innkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '08
                Dim pUtdato As New iDB2Parameter("utdato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '09
                Dim pUtkl As New iDB2Parameter("utkl", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '10
                Dim pRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01"} '11

                cmd.Parameters.Add(pAnsattnr)
                cmd.Parameters.Add(pAnsattstatus)
                cmd.Parameters.Add(pOrdrenr)
                cmd.Parameters.Add(pArbeidstype)
                cmd.Parameters.Add(pFakturakode)
                cmd.Parameters.Add(pAvdelingsnr)
                cmd.Parameters.Add(pSkiftkode)
                cmd.Parameters.Add(pInndato)
                cmd.Parameters.Add(pInnkl)
                cmd.Parameters.Add(pUtdato)
                cmd.Parameters.Add(pUtkl)
                cmd.Parameters.Add(pRetur)

                cmd.ExecuteNonQuery()

                With resultat
                    .ansattnr = CType(pAnsattnr.Value, String)
                    .ansattstatus = CType(pAnsattstatus.Value, String)
                    .ordrenr = CType(pOrdrenr.Value, String)
                    .arbeidstype = CType(pArbeidstype.Value, String)
                    .faktkode = CType(pFakturakode.Value, String)
                    .avdnr = CType(pAvdelingsnr.Value, String)
                    .skiftkode = pSkiftkode.Value.ToString.Trim
                    .inndato = pInndato.Value.ToString.Trim
                    .innkl = pInnkl.Value.ToString.Trim
                    .utdato = CType(pUtdato.Value, String)
                    .utkl = CType(pUtkl.Value, String)
                    .returkode = CType(pRetur.Value, String)
                End With

            End Using

            Return resultat

        End Function


        ''' <summary>
        ''' One row from dtp062r: an employee id and an order number, both trimmed.
        ''' </summary>
        Public Class InnstempledeMekanikereItem
            Public mekanikerid As String
            Public ordrenr As String
        End Class

        ''' <summary>
        ''' Calls dtp062r with a blank order number and collects the first two columns of each row.
        ''' The parameter is never read back, and when the program returns no rows the list is
        ''' empty.
        ''' </summary>
        Public Shared Function InnstempledeMekanikere(ByVal server As Iseries.Server) As List(Of InnstempledeMekanikereItem)
            Dim resultat As New List(Of InnstempledeMekanikereItem)

            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dtp062r(?)"
                cmd.Connection = server.Connection

                Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}

                cmd.Parameters.Add(pOrdrenr)

                Dim rdr = cmd.ExecuteReader()

                While rdr.Read

                    Dim item As New InnstempledeMekanikereItem
                    item.mekanikerid = rdr(0).ToString.Trim
                    item.ordrenr = rdr(1).ToString.Trim
                    resultat.Add(item)

                End While

                rdr.Close()
                rdr = Nothing

            End Using

            Return resultat

        End Function


        ''' <summary>
        ''' Looks up one clocking by its running number through dtp212cl with code "1". It sends
        ''' blanks in the text positions, and 01/01/0001 and 00:00:00 in the date and time
        ''' positions. After the call it reads indexes 0 to 10 back from the shared parameter
        ''' objects and copies them, untrimmed, into a StemplingData; index 11 is not read. The
        ''' first StempleInn overload sends the same code "1", but with employee data and a blank
        ''' running number.
        ''' </summary>
        Public Function HentStempling(ByVal lnr As String, ByVal server As Iseries.Server) As StemplingData
            Dim res As StemplingData

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        ' .Add returns the added parameter, so .Value sets the value on the shared
                        ' object from StempleParams. Every index 0 to 11 is assigned, so no value
                        ' from an earlier call on this instance is carried into this one.
                        .Add(StempleParams(0)).Value = ""
                        .Add(StempleParams(1)).Value = ""
                        .Add(StempleParams(2)).Value = ""
                        .Add(StempleParams(3)).Value = ""
                        .Add(StempleParams(4)).Value = ""
                        .Add(StempleParams(5)).Value = ""
                        .Add(StempleParams(6)).Value = "01/01/0001"
                        .Add(StempleParams(7)).Value = "00:00:00"
                        .Add(StempleParams(8)).Value = "01/01/0001"
                        .Add(StempleParams(9)).Value = "00:00:00"
                        .Add(StempleParams(10)).Value = lnr
                        .Add(StempleParams(11)).Value = "1"

                    End With

                    .ExecuteNonQuery()

                    With .Parameters
                        ' Values are read by index from the command's collection, which holds the
                        ' same objects as StempleParams. They follow the DTP212CL order: 0 order,
                        ' 1 employee, 2 job type, 3 invoicing code, 4 department, 5 shift, 6 to 9
                        ' dates and times, 10 running number.
                        Dim ordrenummer As String = .Item(0).Value.ToString
                        Dim ansattnr As String = .Item(1).Value.ToString
                        Dim faktureringskode As String = .Item(3).Value.ToString
                        Dim avdeling As String = .Item(4).Value.ToString
                        Dim jobbtype As String = .Item(2).Value.ToString
                        Dim frakl As String = .Item(7).Value.ToString
                        Dim tilkl As String = .Item(9).Value.ToString
                        Dim skiftkode As String = .Item(5).Value.ToString
                        Dim fradato As String = .Item(6).Value.ToString
                        Dim tildato As String = .Item(8).Value.ToString
                        Dim lopenummer As String = .Item(10).Value.ToString


                        res = New StemplingData With {.Ordrenummer = ordrenummer, _
                                                      .Ansattnr = ansattnr, _
                                                      .Jobbtype = jobbtype, _
                                                      .Fakturakode = faktureringskode, _
                                                      .Avdeling = avdeling, _
                                                      .Skiftkode = skiftkode, _
                                                      .Fradato = fradato, _
                                                      .Frakl = frakl, _
                                                      .Tildato = tildato, _
                                                      .Tilkl = tilkl, _
                                                      .Lopenummer = lopenummer}
                    End With

                End With
            End Using


            Return res
        End Function


        ''' <summary>
        ''' Clocks an employee in on an order with code "1", using the placeholder date and time
        ''' values and a single space as running number; skiftkode defaults to an empty string.
        ''' Afterwards each note line is written through InsertNote with sequences 1, 2, 3 in array
        ''' order. If the main call throws, no notes are written, and a Nothing or empty array
        ''' writes none.
        ''' </summary>
        Public Sub StempleInn(ByVal ordrenummer As String, _
                              ByVal ansattnr As String, _
                              ByVal jobbtype As String, _
                              ByVal faktureringskode As String, _
                              ByVal avdeling As String, _
                              ByVal anmerkning() As String, _
                              ByVal server As Iseries.Server, _
                              Optional ByVal skiftkode As String = "")


            Using cmd As New iDB2Command()

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = ordrenummer
                        .Add(StempleParams(1)).Value = ansattnr
                        .Add(StempleParams(2)).Value = jobbtype
                        .Add(StempleParams(3)).Value = faktureringskode
                        .Add(StempleParams(4)).Value = avdeling
                        .Add(StempleParams(5)).Value = skiftkode
                        .Add(StempleParams(6)).Value = "01/01/0001"
                        .Add(StempleParams(7)).Value = "00:00:00"
                        .Add(StempleParams(8)).Value = "01/01/0001"
                        .Add(StempleParams(9)).Value = "00:00:00"
                        ' All three StempleInn overloads send a single space here, not an empty
                        ' string. HentStempling, SlettStempling and StempleKorriger send a real
                        ' running number in this position.
                        .Add(StempleParams(10)).Value = " "
                        .Add(StempleParams(11)).Value = "1"
                    End With

                    .ExecuteNonQuery()

                End With
            End Using
            ' Notes are keyed by employee number, not by running number, because InsertNote passes
            ' ansattnr in its first position. StempleKorriger instead keys its notes by running
            ' number through InsertNoteCorrect.
            If anmerkning IsNot Nothing Then
                If anmerkning.Length > 0 Then
                    For i As Integer = 0 To anmerkning.Length - 1
                        InsertNote(anmerkning(i), i + 1, ansattnr, server)
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' Calls dtp2121cl with code "7" and a running number, sending the same placeholder dates
        ''' and times as StempleUt, and copies the output back trimmed. Only ansattnr, arbeidstype,
        ''' avdnr, skiftkode, the in and out dates and times, and antallmin are set. The
        ''' order-number and invoicing-code outputs are not read, and ordrenr, faktkode, returkode
        ''' and lopenr of the result are not assigned here.
        ''' </summary>
        Public Function HentUtStempletInfo(ByVal lopenr As String, ByVal server As Iseries.Server) As StemplingsInfo
            Dim resultat As New StemplingsInfo

            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                ' dtp2121cl takes thirteen positional parameters, one more than dtp212cl. The
                ' minute count sits at index 10, which moves the running number to 11 and the code
                ' to 12.
                cmd.CommandText = "call ixneRa.dtp2121cl(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '00
                Dim pAnsattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '01
                Dim pJobbtype As New iDB2Parameter("jobbtype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '02
                Dim pFakutkode As New iDB2Parameter("faktureringskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '03
                Dim pAvdeling As New iDB2Parameter("avdeling", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '04
                Dim pSkifkode As New iDB2Parameter("skifkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '05
                Dim pFradato As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01/01/0001"} '06
                Dim pFraklokke As New iDB2Parameter("fraklokke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "00:00:00"} '07
                Dim pTildato As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01/01/0001"} '08
                Dim pTilklokke As New iDB2Parameter("tilklokke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "00:00:00"} '09
                Dim pAntallMinutter As New iDB2Parameter("antallminutter", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '10
                Dim pLopenr As New iDB2Parameter("lopenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = lopenr} '11
                Dim pKode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "7"} '12

                cmd.Parameters.Add(pOrdrenr)
                cmd.Parameters.Add(pAnsattnr)
                cmd.Parameters.Add(pJobbtype)
                cmd.Parameters.Add(pFakutkode)
                cmd.Parameters.Add(pAvdeling)
                cmd.Parameters.Add(pSkifkode)
                cmd.Parameters.Add(pFradato)
                cmd.Parameters.Add(pFraklokke)
                cmd.Parameters.Add(pTildato)
                cmd.Parameters.Add(pTilklokke)
                cmd.Parameters.Add(pAntallMinutter)
                cmd.Parameters.Add(pLopenr)
                cmd.Parameters.Add(pKode)

                cmd.ExecuteNonQuery()

                With resultat
                    .ansattnr = pAnsattnr.Value.ToString.Trim
                    .arbeidstype = pJobbtype.Value.ToString.Trim
                    .avdnr = pAvdeling.Value.ToString.Trim
                    .skiftkode = pSkifkode.Value.ToString.Trim
                    .inndato = pFradato.Value.ToString.Trim
                    .innkl = pFraklokke.Value.ToString.Trim
                    .utdato = pTildato.Value.ToString.Trim
                    .utkl = pTilklokke.Value.ToString.Trim
                    .antallmin = pAntallMinutter.Value.ToString.Trim
                End With

            End Using

            Return resultat

        End Function

        'Returnerer kvittering med status "OK" om stemplingen gikk bra
        Public Function StempleUt(ByVal ansattNr As String, ByVal server As Iseries.Server, Optional ByVal skiftkode As String = "") As StempleUtKvittering
            ' Clocks an employee out by calling dtp2121cl with code "6", the employee number and
            ' an optional shift code; the other positions start blank or hold the placeholder date
            ' and time. The result receives the employee, order, job type and shift code, all
            ' trimmed, plus the minute count the program returns.
            Dim resultat As New StempleUtKvittering

            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp2121cl(?,?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '00
                Dim pAnsattnr As New iDB2Parameter("ansattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ansattNr} '01
                Dim pJobbtype As New iDB2Parameter("jobbtype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '02
                Dim pFakutkode As New iDB2Parameter("faktureringskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '03
                Dim pAvdeling As New iDB2Parameter("avdeling", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '04
                Dim pSkifkode As New iDB2Parameter("skifkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = skiftkode} '05
                Dim pFradato As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01/01/0001"} '06
                Dim pFraklokke As New iDB2Parameter("fraklokke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "00:00:00"} '07
                Dim pTildato As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "01/01/0001"} '08
                Dim pTilklokke As New iDB2Parameter("tilklokke", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "00:00:00"} '09
                Dim pAntallMinutter As New iDB2Parameter("antallminutter", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '10
                Dim pLopenr As New iDB2Parameter("lopenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""} '11
                Dim pKode As New iDB2Parameter("behandlingskode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "6"} '12

                cmd.Parameters.Add(pOrdrenr)
                cmd.Parameters.Add(pAnsattnr)
                cmd.Parameters.Add(pJobbtype)
                cmd.Parameters.Add(pFakutkode)
                cmd.Parameters.Add(pAvdeling)
                cmd.Parameters.Add(pSkifkode)
                cmd.Parameters.Add(pFradato)
                cmd.Parameters.Add(pFraklokke)
                cmd.Parameters.Add(pTildato)
                cmd.Parameters.Add(pTilklokke)
                cmd.Parameters.Add(pAntallMinutter)
                cmd.Parameters.Add(pLopenr)
                cmd.Parameters.Add(pKode)

                cmd.ExecuteNonQuery()

                'Bestemmer status
                If pKode.Value.ToString.Trim = "00" Then
                    ' The status comes from the value the program writes back into the same
                    ' parameter that carried "6" in. Any answer other than "00" after trimming
                    ' leaves status Nothing, and no exception signals that case.
                    resultat.status = "OK"
                End If

                'Bestemmer minutter
                resultat.ansattnr = pAnsattnr.Value.ToString.Trim
                If pAntallMinutter.Value.ToString.Trim <> "" Then
                    ' The trimmed text is converted implicitly to Long, so "45" gives 45. A blank
                    ' value is handled by the Else branch as 0, and non-numeric text raises an
                    ' InvalidCastException before the result is returned.
                    resultat.antallminutter = pAntallMinutter.Value.ToString.Trim
                Else
                    resultat.antallminutter = 0
                End If

                resultat.jobbtype = pJobbtype.Value.ToString.Trim
                resultat.ordrenr = pOrdrenr.Value.ToString.Trim
                resultat.skiftkode = pSkifkode.Value.ToString.Trim

            End Using

            Return resultat
        End Function


        ''' <summary>
        ''' Deletes through dtp212cl with code "4". It passes every field of the given
        ''' StemplingsInfo unchanged, in the order the shared list expects, with info.lopenr as the
        ''' running number. The overload below sends only a running number and leaves the other
        ''' fields blank.
        ''' </summary>
        Public Sub SlettStempling(ByVal info As StemplingsInfo, ByVal server As Iseries.Server)

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = info.ordrenr
                        .Add(StempleParams(1)).Value = info.ansattnr
                        .Add(StempleParams(2)).Value = info.arbeidstype
                        .Add(StempleParams(3)).Value = info.faktkode
                        .Add(StempleParams(4)).Value = info.avdnr
                        .Add(StempleParams(5)).Value = info.skiftkode
                        .Add(StempleParams(6)).Value = info.inndato
                        .Add(StempleParams(7)).Value = info.innkl
                        .Add(StempleParams(8)).Value = info.utdato
                        .Add(StempleParams(9)).Value = info.utkl
                        .Add(StempleParams(10)).Value = info.lopenr
                        .Add(StempleParams(11)).Value = "4"

                    End With

                    .ExecuteNonQuery()

                End With
            End Using
        End Sub

        ''' <summary>
        ''' Makes the same code "4" call, identified only by the running number in tidlinje. The
        ''' other text fields are blank, and the date and time positions get the placeholder values.
        ''' </summary>
        Public Sub SlettStempling(ByVal tidlinje As String, ByVal server As Iseries.Server)

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = ""
                        .Add(StempleParams(1)).Value = ""
                        .Add(StempleParams(2)).Value = ""
                        .Add(StempleParams(3)).Value = ""
                        .Add(StempleParams(4)).Value = ""
                        .Add(StempleParams(5)).Value = ""
                        .Add(StempleParams(6)).Value = "01/01/0001"
                        .Add(StempleParams(7)).Value = "00:00:00"
                        .Add(StempleParams(8)).Value = "01/01/0001"
                        .Add(StempleParams(9)).Value = "00:00:00"
                        .Add(StempleParams(10)).Value = tidlinje
                        .Add(StempleParams(11)).Value = "4"
                    End With

                    .ExecuteNonQuery()

                End With
            End Using
        End Sub

        ''' <summary>
        ''' Registers a clocking with explicit from and to dates and times given as text, using code
        ''' "3" instead of the first overload's "1" and a shift code supplied by the caller. The
        ''' strings are neither checked nor formatted here. The DateTime overload below shows the
        ''' form it builds, such as 05/03/2024 and 07:04:09. Notes are then written by employee
        ''' number, as in the first overload.
        ''' </summary>
        Public Sub StempleInn(ByVal ordrenummer As String, _
                              ByVal ansattnr As String, _
                              ByVal jobbtype As String, _
                              ByVal faktureringskode As String, _
                              ByVal avdeling As String, _
                              ByVal fradato As String, _
                              ByVal frakl As String, _
                              ByVal tildato As String, _
                              ByVal tilkl As String, _
                              ByVal skiftkode As String, _
                              ByVal anmerkning() As String, _
                              ByVal server As Iseries.Server)

            Using cmd As New iDB2Command()

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = ordrenummer
                        .Add(StempleParams(1)).Value = ansattnr
                        .Add(StempleParams(2)).Value = jobbtype
                        .Add(StempleParams(3)).Value = faktureringskode
                        .Add(StempleParams(4)).Value = avdeling
                        .Add(StempleParams(5)).Value = skiftkode
                        .Add(StempleParams(6)).Value = fradato
                        .Add(StempleParams(7)).Value = frakl
                        .Add(StempleParams(8)).Value = tildato
                        .Add(StempleParams(9)).Value = tilkl
                        .Add(StempleParams(10)).Value = " "
                        .Add(StempleParams(11)).Value = "3"
                    End With

                    .ExecuteNonQuery()

                End With
            End Using
            ' This note loop matches the one in the other StempleInn overloads, so the sequence
            ' numbers restart at 1 on each call.
            If anmerkning IsNot Nothing Then
                If anmerkning.Length > 0 Then
                    For i As Integer = 0 To anmerkning.Length - 1
                        InsertNote(anmerkning(i), i + 1, ansattnr, server)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Makes the same code "3" call as the string overload, but builds the text from two
        ''' DateTime values and always sends an empty shift code.
        ''' </summary>
        Public Sub StempleInn(ByVal ordrenummer As String, _
                              ByVal ansattnr As String, _
                              ByVal jobbtype As String, _
                              ByVal faktureringskode As String, _
                              ByVal avdeling As String, _
                              ByVal fromDateTime As DateTime, _
                              ByVal toDateTime As DateTime, _
                              ByVal anmerkning() As String, _
                              ByVal server As Iseries.Server)


            ' Each component is padded to two digits by prefixing "0" when its text has one
            ' character. For the 5th of March 2024 at 7:04:09, the from date becomes 05/03/2024
            ' and the from time 07:04:09. Hour uses the 24-hour scale, so 19:30 becomes 19:30:00.
            Dim fraDayStr As String = fromDateTime.Day.ToString

            If fraDayStr.Length = 1 Then
                fraDayStr = "0" & fraDayStr
            End If

            Dim fraMonthStr As String = fromDateTime.Month.ToString

            If fraMonthStr.Length = 1 Then
                fraMonthStr = "0" & fraMonthStr
            End If

            Dim fraHourStr As String = fromDateTime.Hour.ToString

            If fraHourStr.Length = 1 Then
                fraHourStr = "0" & fraHourStr
            End If

            Dim fraMinStr As String = fromDateTime.Minute.ToString

            If fraMinStr.Length = 1 Then
                fraMinStr = "0" & fraMinStr
            End If

            Dim fraSecStr As String = fromDateTime.Second.ToString

            If fraSecStr.Length = 1 Then
                fraSecStr = "0" & fraSecStr
            End If

            Dim tilDayStr As String = toDateTime.Day.ToString

            If tilDayStr.Length = 1 Then
                tilDayStr = "0" & tilDayStr
            End If

            Dim tilMonthStr As String = toDateTime.Month.ToString

            If tilMonthStr.Length = 1 Then
                tilMonthStr = "0" & tilMonthStr
            End If

            Dim tilHourStr As String = toDateTime.Hour.ToString

            If tilHourStr.Length = 1 Then
                tilHourStr = "0" & tilHourStr
            End If

            Dim tilMinStr As String = toDateTime.Minute.ToString

            If tilMinStr.Length = 1 Then
                tilMinStr = "0" & tilMinStr
            End If

            Dim tilSecStr As String = toDateTime.Second.ToString

            If tilSecStr.Length = 1 Then
                tilSecStr = "0" & tilSecStr
            End If

            Using cmd As New iDB2Command()

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = ordrenummer
                        .Add(StempleParams(1)).Value = ansattnr
                        .Add(StempleParams(2)).Value = jobbtype
                        .Add(StempleParams(3)).Value = faktureringskode
                        .Add(StempleParams(4)).Value = avdeling
                        .Add(StempleParams(5)).Value = ""
                        ' The year is appended as its plain text without padding, so a year below
                        ' 1000 gives fewer than four digits.
                        .Add(StempleParams(6)).Value = fraDayStr & "/" & fraMonthStr & "/" & fromDateTime.Year
                        .Add(StempleParams(7)).Value = fraHourStr & ":" & fraMinStr & ":" & fraSecStr
                        .Add(StempleParams(8)).Value = tilDayStr & "/" & tilMonthStr & "/" & toDateTime.Year
                        .Add(StempleParams(9)).Value = tilHourStr & ":" & tilMinStr & ":" & tilSecStr
                        .Add(StempleParams(10)).Value = " "
                        .Add(StempleParams(11)).Value = "3"
                    End With

                    .ExecuteNonQuery()

                End With
            End Using
            If anmerkning IsNot Nothing Then
                If anmerkning.Length > 0 Then
                    For i As Integer = 0 To anmerkning.Length - 1
                        InsertNote(anmerkning(i), i + 1, ansattnr, server)
                    Next
                End If
            End If
        End Sub

        'Kan brukes for å legge til notat på en allerede innstemplet person. 
        Public Sub SkrivNotatAktivStempling(ByVal anmerkning() As String, ByVal ansattnr As String, ByVal server As Iseries.Server)
            If anmerkning IsNot Nothing Then
                If anmerkning.Length > 0 Then
                    For i As Integer = 0 To anmerkning.Length - 1
                        InsertNote(anmerkning(i), i + 1, ansattnr, server)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Calls dtp216cl with the employee number in the first position, the sequence as text, the
        ''' note text, and a return code that starts as "21". The returned code is not read, so the
        ''' caller learns nothing unless the call itself throws. server is passed ByRef but never
        ''' reassigned.
        ''' </summary>
        Private Sub InsertNote(ByVal txt As String, ByVal sekvens As Integer, ByVal ansatt As String, ByRef server As Iseries.Server)

            Dim strSql = "call ixneRa.dtp216cl(?,?,?,?)"

            Dim p1 As New iDB2Parameter("linjenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ansatt}
            Dim p2 As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = sekvens.ToString}
            Dim p3 As New iDB2Parameter("txt", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = txt}
            Dim p4 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"}

            Using cmd As New iDB2Command()
                cmd.CommandText = strSql
                cmd.Connection = server.Connection
                With cmd.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                    .Add(p4)
                End With
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Makes the same dtp216cl call as InsertNote, but the first position carries a running
        ''' number instead of an employee number, and the sequence arrives as a String. Callers pass
        ''' i + 1 as an Integer, which is converted implicitly, so the first line is sent as "1".
        ''' </summary>
        Private Sub InsertNoteCorrect(ByVal txt As String, ByVal sekvens As String, ByVal lopenr As String, ByVal server As Iseries.Server)

            Dim strSql = "call ixneRa.dtp216cl(?,?,?,?)"

            Dim p1 As New iDB2Parameter("linjenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = lopenr}
            Dim p2 As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = sekvens.ToString}
            Dim p3 As New iDB2Parameter("txt", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = txt}
            Dim p4 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "21"}

            Using cmd As New iDB2Command()
                cmd.CommandText = strSql
                cmd.Connection = server.Connection
                With cmd.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                    .Add(p4)
                End With
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        'Kan brukes for å endre et eksisterende notat på en tid
        Public Sub OppdaterNotatStempling(ByVal anmerkning() As String, ByVal lopenr As String, ByVal server As Iseries.Server)
            ' Writes the lines against a running number through InsertNoteCorrect, numbering them
            ' 1, 2, 3 in array order as StempleKorriger does. A Nothing or empty array makes no
            ' call.
            If anmerkning IsNot Nothing Then
                If anmerkning.Length > 0 Then
                    For i As Integer = 0 To anmerkning.Length - 1
                        InsertNoteCorrect(anmerkning(i), i + 1, lopenr, server)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Corrects an existing clocking, identified by lopenummer, by calling dtp212cl with code
        ''' "2" and the new from and to times. The times are built from DateTime values with the
        ''' same two-digit padding as the DateTime StempleInn overload, and the shift code is always
        ''' sent empty. Notes go through InsertNoteCorrect keyed by the running number, so they
        ''' attach to this clocking rather than to the employee.
        ''' </summary>
        Public Sub StempleKorriger(ByVal ordrenummer As String, _
                              ByVal ansattnr As String, _
                              ByVal jobbtype As String, _
                              ByVal faktureringskode As String, _
                              ByVal avdeling As String, _
                              ByVal fromDateTime As DateTime, _
                              ByVal toDateTime As DateTime, _
                              ByVal lopenummer As String, _
                              ByVal anmerkninger() As String, _
                              ByVal server As Iseries.Server)


            ' All five parts are read first and padded afterwards. The order differs from the
            ' StempleInn overload, but the result is the same: the 1st of December 2024 at 8:00:00
            ' gives 01/12/2024 and 08:00:00.
            Dim fraDayStr As String = fromDateTime.Day.ToString
            Dim fraMonthStr As String = fromDateTime.Month.ToString
            Dim fraHourStr As String = fromDateTime.Hour.ToString
            Dim fraMinStr As String = fromDateTime.Minute.ToString
            Dim fraSecStr As String = fromDateTime.Second.ToString

            If fraDayStr.Length = 1 Then
                fraDayStr = "0" & fraDayStr
            End If

            If fraMonthStr.Length = 1 Then
                fraMonthStr = "0" & fraMonthStr
            End If

            If fraHourStr.Length = 1 Then
                fraHourStr = "0" & fraHourStr
            End If

            If fraMinStr.Length = 1 Then
                fraMinStr = "0" & fraMinStr
            End If

            If fraSecStr.Length = 1 Then
                fraSecStr = "0" & fraSecStr
            End If

            Dim tilDayStr As String = toDateTime.Day.ToString
            Dim tilHourStr As String = toDateTime.Hour.ToString
            Dim tilMonthStr As String = toDateTime.Month.ToString
            Dim tilMinStr As String = toDateTime.Minute.ToString
            Dim tilSecStr As String = toDateTime.Second.ToString

            If tilDayStr.Length = 1 Then
                tilDayStr = "0" & tilDayStr
            End If

            If tilMonthStr.Length = 1 Then
                tilMonthStr = "0" & tilMonthStr
            End If

            If tilHourStr.Length = 1 Then
                tilHourStr = "0" & tilHourStr
            End If

            If tilMinStr.Length = 1 Then
                tilMinStr = "0" & tilMinStr
            End If

            If tilSecStr.Length = 1 Then
                tilSecStr = "0" & tilSecStr
            End If

            Using cmd As New iDB2Command()

                With cmd
                    .Connection = server.Connection
                    '-------------------------
                    .CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"

                    With .Parameters
                        .Add(StempleParams(0)).Value = ordrenummer
                        .Add(StempleParams(1)).Value = ansattnr
                        .Add(StempleParams(2)).Value = jobbtype
                        .Add(StempleParams(3)).Value = faktureringskode
                        .Add(StempleParams(4)).Value = avdeling
                        .Add(StempleParams(5)).Value = ""
                        .Add(StempleParams(6)).Value = fraDayStr & "/" & fraMonthStr & "/" & fromDateTime.Year
                        .Add(StempleParams(7)).Value = fraHourStr & ":" & fraMinStr & ":" & fraSecStr
                        .Add(StempleParams(8)).Value = tilDayStr & "/" & tilMonthStr & "/" & toDateTime.Year
                        .Add(StempleParams(9)).Value = tilHourStr & ":" & tilMinStr & ":" & tilSecStr
                        .Add(StempleParams(10)).Value = lopenummer
                        ' The running number in position 10 together with code "2" is the only
                        ' combination of values in this class that is sent to dtp212cl by
                        ' StempleKorriger alone.
                        .Add(StempleParams(11)).Value = "2"
                    End With

                    .ExecuteNonQuery()

                End With
            End Using
            If anmerkninger IsNot Nothing Then
                If anmerkninger.Length > 0 Then
                    For i As Integer = 0 To anmerkninger.Length - 1
                        InsertNoteCorrect(anmerkninger(i), i + 1, lopenummer, server)
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' Calls dtp285cl with an employee range and a department range, and returns the trimmed
        ''' text the program writes into the fifth parameter, which starts as "26". That string is
        ''' the method's only report of the outcome.
        ''' </summary>
        Public Function KollektivUtstempling(ByVal frameknr As String, ByVal tilmeknr As String, ByVal fraavdnr As String, ByVal tilavdnr As String, ByVal server As Iseries.Server) As String

            Dim res As String = ""

            Using cmd As New iDB2Command()
                With cmd
                    .CommandText = "call ixneRa.dtp285cl(?,?,?,?,?)"
                    .Connection = server.Connection

                    Dim p0 As New iDB2Parameter("framek", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = frameknr}
                    Dim p1 As New iDB2Parameter("tilmek", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilmeknr}
                    Dim p2 As New iDB2Parameter("fraavd", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fraavdnr}
                    Dim p3 As New iDB2Parameter("tilavd", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilavdnr}
                    Dim p4 As New iDB2Parameter("retur", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "26"}


                    .Parameters.Add(p0)
                    .Parameters.Add(p1)
                    .Parameters.Add(p2)
                    .Parameters.Add(p3)
                    .Parameters.Add(p4)

                    .ExecuteNonQuery()
                    ' The value is read after ExecuteNonQuery, so it is the program's answer. A
                    ' null value turns into an empty string through ToString.
                    res = p4.Value.ToString.Trim
                End With
            End Using

            Return res
        End Function

        ''' <summary>
        ''' Reads orders with one SQL query joining dtiq001, dsit001, dtia001 for the mechanic name
        ''' and dtir001 for time totals. The schema names come from SystemSettings and are
        ''' concatenated into the SQL text. A row qualifies when its tavledato lies in the range, or
        ''' when it has no dtiq001 match and its levdato lies in the range, so the same two dates
        ''' are bound twice. Rows come back ordered by tavledato and tavlekl, newest first.
        ''' </summary>
        Public Shared Function HentPlanlagteOrdrer(ByVal fradato As Date, ByVal tildato As Date, ByVal server As Iseries.Server) As List(Of TidregOrdre)
            Dim resultat As New List(Of TidregOrdre)

            Using cmd As New iDB2Command
                Dim [lib] As String = SystemSettings.Sql_Tidr_Lib
                Dim lib2 As String = SystemSettings.Sql_Dagv_Lib
                Dim strSql As String = "select ifnull(p.qansft,0) ansattnr,ifnull(p.qdnrft,0) lopenr,ifnull(p.qseqft,0) sekvens_ordre,p.qidtft tavledato,p.qiklft tavlekl,ifnull(p.qtmnft,0) tavle_lengde_min,d.tdnrfs dagboknr,d.tknrfs kundenr,d.tregfs regnr,d.tsd3fs levdato, d.ton2fs ordrenr,d.ttl3fs mobilnr, d.tsn1fs selgernr_opprettet, ifnull(m.anvnft,'') mekanikernavn, ifnull(t.rskdft,0) tid_status,ifnull(t.rmntft,0) tid_total_betalbart,ifnull(t.rtmnft,0) tid_total from " & [lib] & ".dtiq001 p right join " & lib2 & ".dsit001 d on d.tdnrfs=p.qdnrft and d.ton2fs <> 0 left join " & [lib] & ".dtia001 m on m.aansft=p.qansft left join " & [lib] & ".dtir001 t on t.raonft=d.ton2fs where p.qidtft between ? and ? or ((d.tsd3fs between ? and ?) and p.qidtft is null) order by p.qidtft desc,p.qiklft desc"
                cmd.CommandText = strSql
                cmd.Connection = server.Connection
                ' CStr on a Date uses the current culture's short date format, so the text sent
                ' depends on the regional settings of the machine running this code.
                cmd.Parameters.Add("fradato", iDB2DbType.iDB2Char).Value = CStr(fradato)
                cmd.Parameters.Add("tildato", iDB2DbType.iDB2Char).Value = CStr(tildato)
                cmd.Parameters.Add("fradato2", iDB2DbType.iDB2Char).Value = CStr(fradato)
                cmd.Parameters.Add("tildato2", iDB2DbType.iDB2Char).Value = CStr(tildato)
                Dim rdr As iDB2DataReader = cmd.ExecuteReader
                While rdr.Read
                    Dim item As New TidregOrdre
                    With item
                        .Regnr = rdr("regnr").ToString.Trim
                        .Inndato = rdr("levdato").ToString.Trim
                        .MekanikerId = rdr("ansattnr").ToString.Trim
                        ' mekanikernavn is assigned without ToString. The ifnull in the query
                        ' turns a missing name into an empty string, so no null reaches this line
                        ' from that column.
                        .MekanikerNavn = rdr("mekanikernavn")
                        .Ordrenr = rdr("ordrenr").ToString.Trim
                        .TavleAntallMinutter = rdr("tavle_lengde_min").ToString.Trim
                        .Tavledato = rdr("tavledato").ToString.Trim
                        .TavleKlokke = rdr("tavlekl").ToString.Trim
                        ' dagboknr, tid_total and tid_total_betalbart go through CInt. The last
                        ' two are wrapped in ifnull in the query, and dagboknr comes from dsit001,
                        ' which the right join keeps for every row.
                        .Dagboknr = CInt(rdr("dagboknr"))
                        .TotaltStemplet = CInt(rdr("tid_total"))
                        .TotaltFakturerbartStemplet = CInt(rdr("tid_total_betalbart"))
                        ' A tid_status that is blank or "0" gives False, and "1" gives True. Any
                        ' other value leaves OrdreStempletInn at its default. The ifnull in the
                        ' query turns a missing dtir001 match into 0.
                        If rdr("tid_status").ToString.Trim = "" Or rdr("tid_status").ToString.Trim = "0" Then
                            .OrdreStempletInn = False
                        ElseIf rdr("tid_status").ToString.Trim = "1" Then
                            .OrdreStempletInn = True
                        End If
                    End With

                    resultat.Add(item)
                End While

                rdr.Close()
                rdr = Nothing
            End Using
            Return resultat
        End Function


        ''' <summary>
        ''' Lists dsit001 orders whose TSD3FS lies in the range and whose TON2FS is not 0, newest
        ''' first, with left joins to dtiq001 and dtir001. Because the joins are outer, an order
        ''' with several dtiq001 matches appears once per match. An order with no match gets null
        ''' columns, which ToString turns into empty strings. MekanikerNavn is always empty here,
        ''' unlike in HentPlanlagteOrdrer.
        ''' </summary>
        Public Shared Function HentOrdreOversikt(ByVal fradato As Date, ByVal tildato As Date, ByVal server As Iseries.Server) As List(Of TidregOrdre)
            Dim resultat As New List(Of TidregOrdre)

            Using cmd As New iDB2Command
                Dim [lib] As String = SystemSettings.Sql_Tidr_Lib
                Dim lib2 As String = SystemSettings.Sql_Dagv_Lib
                Dim strSql As String = "select TDNRFS,TKNRFS,TREGFS,TSD3FS,TSK3FS,TON2FS,QANSFT,QDNRFT,QIDTFT,QIKLFT,QTMNFT,RAONFT,RSKDFT,RMNTFT,RTMNFT from " & lib2 & ".DSIT001 LEFT OUTER JOIN " & [lib] & ".DTIQ001 ON " & lib2 & ".DSIT001.TDNRFS=" & [lib] & ".DTIQ001.QDNRFT LEFT OUTER JOIN " & [lib] & ".DTIR001 ON " & lib2 & ".DSIT001.TON2FS=" & [lib] & ".DTIR001.RAONFT where (" & lib2 & ".DSIT001.TSD3FS between ? and ?) and TON2FS <> 0 order by " & lib2 & ".DSIT001.TSD3FS DESC"
                cmd.CommandText = strSql
                cmd.Connection = server.Connection
                cmd.Parameters.Add("fradato", iDB2DbType.iDB2Char).Value = CStr(fradato)
                cmd.Parameters.Add("tildato", iDB2DbType.iDB2Char).Value = CStr(tildato)
                Dim rdr As iDB2DataReader = cmd.ExecuteReader
                While rdr.Read
                    Dim item As New TidregOrdre
                    With item
                        .Inndato = rdr("TSD3FS").ToString.Trim
                        .MekanikerId = rdr("QANSFT").ToString.Trim
                        .MekanikerNavn = ""
                        .Ordrenr = rdr("TON2FS").ToString.Trim
                        .TavleAntallMinutter = rdr("QTMNFT").ToString.Trim
                        .Tavledato = rdr("QIDTFT").ToString.Trim
                        .TavleKlokke = rdr("QIKLFT").ToString.Trim
                        ' The totals are not wrapped in ifnull, so a missing dtir001 match reads
                        ' as DBNull. Its ToString is empty, IsNumeric rejects it and the total
                        ' becomes 0; a value such as "125" becomes 125.
                        If IsNumeric(rdr("RTMNFT").ToString.Trim) Then
                            .TotaltStemplet = CInt(rdr("RTMNFT").ToString.Trim)
                        Else
                            .TotaltStemplet = 0
                        End If
                        If IsNumeric(rdr("RMNTFT").ToString.Trim) Then
                            .TotaltFakturerbartStemplet = CInt(rdr("RMNTFT").ToString.Trim)
                        Else
                            .TotaltFakturerbartStemplet = 0
                        End If

                        ' Only "1" counts as clocked in. A blank from a missing join and every
                        ' other value give False, which differs from HentPlanlagteOrdrer, where
                        ' unknown values leave the field unset.
                        If rdr("RSKDFT").ToString.Trim = "1" Then
                            .OrdreStempletInn = True
                        Else
                            .OrdreStempletInn = False
                        End If

                    End With

                    resultat.Add(item)

                End While

                rdr.Close()
                rdr = Nothing

            End Using

            Return resultat
        End Function

        ''' <summary>
        ''' Calls dtp021R for one employee and parses each row's first column, one text line per
        ''' clocking, into Stempling objects. A row marked as running updates the running clocking
        ''' instead of entering the list. A row is skipped without error when its second column is
        ''' not a whole number, or when any exception is raised while its fields are read, for
        ''' example because it splits into fewer than eight fields.
        ''' </summary>
        Public Function HentStemplinger(ByVal ansattnr As String, ByVal server As Iseries.Server) As List(Of Stempling)
            Dim resultat As New List(Of Stempling)

            Dim nrToUse As String
            nrToUse = ansattnr
            ' An empty employee number is sent as "0". Nothing also equals "" in a Visual Basic
            ' string comparison, so Nothing is sent as "0" too.
            If nrToUse = "" Then
                nrToUse = "0"
            End If

            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp021R(?)"

                ' The parameter is added and then fetched by name to set its direction and value.
                ' The name serves only that lookup, since the single ? marker binds by position.
                cmd.Parameters.Add("ansatt", iDB2DbType.iDB2Char)
                cmd.Parameters("ansatt").Direction = ParameterDirection.InputOutput
                cmd.Parameters("ansatt").Value = nrToUse

                Dim rdr As iDB2DataReader = cmd.ExecuteReader

                ' i counts every row read, including rows skipped later, and its only use is the
                ' first-row test further down.
                Dim i As Integer = 0
                While rdr.Read()

                    ' Column 0 holds the whole clocking as one space-separated text line, and
                    ' column 1 the line number; no other column is read.
                    Dim order_tid As String = rdr(0).ToString

                    'Renser teksten slik at vi får den riktig for å parse
                    Dim tempStr As String = ""
                    Dim chr As Char
                    Dim enumerator As System.CharEnumerator = order_tid.GetEnumerator

                    ' Starting with lastWasSpace True drops leading blanks, and each run of blanks
                    ' after a non-blank becomes one ";". So "  A123  07  01.03  08:00 " becomes
                    ' "A123;07;01.03;08:00;", and Split then yields a trailing empty item. A blank
                    ' inside a field also splits that field in two.
                    Dim lastWasSpace As Boolean = True
                    'Fjerner blanke områder og setter inn separator
                    While enumerator.MoveNext
                        chr = enumerator.Current
                        If chr.ToString = " " Then
                            If lastWasSpace = False Then
                                tempStr = tempStr & ";"
                            End If
                            lastWasSpace = True
                        Else
                            lastWasSpace = False
                            tempStr = tempStr & chr.ToString
                        End If
                    End While

                    Dim linjenr As String = rdr(1).ToString
                    Dim longLinjenr As Long = 0
                    ' Rows whose line number is not a valid Long are skipped silently, though they
                    ' still advance i.
                    If Long.TryParse(linjenr, longLinjenr) Then

                        Dim items As String() = tempStr.Split(";"c)
                        Try
                            Dim ordre As String = ""
                            Dim avdeling As String = ""
                            Dim startDato As String = ""
                            Dim startKlokke As String = ""
                            Dim sluttDato As String = ""
                            Dim sluttKlokke As String = ""
                            Dim fakturakode As String = ""
                            Dim jobbtype As String = ""

                            ' Both branches read the same eight positions: 0 order, 1 department,
                            ' 2 start date, 3 start time, 4 end date, 5 end time, 6 invoicing
                            ' code, 7 job type. A row with fewer than eight items throws here and
                            ' is dropped by the Catch.
                            If longLinjenr <> 0 Then

                                ordre = items(0)
                                avdeling = items(1)
                                startDato = items(2)
                                startKlokke = items(3)
                                sluttDato = items(4)
                                sluttKlokke = items(5)
                                fakturakode = items(6)
                                jobbtype = items(7)
                            Else
                                ordre = items(0)
                                avdeling = items(1)
                                startDato = items(2)
                                startKlokke = items(3)
                                sluttDato = items(4)
                                sluttKlokke = items(5)
                                fakturakode = items(6)
                                jobbtype = items(7)
                            End If


                            ' A row is the running clocking when item 6 or 7 reads "løper". It
                            ' replaces LopendeStempling with an empty job type, and is not added to
                            ' the list.
                            Dim hasStempling As Boolean

                            'Sjekker om stemplingen er lopende
                            If items(7).Trim = "løper" Or items(6).Trim = "løper" Then
                                'Oppretter stemplingen som løpende stempling
                                _lopendeStempling = New Stempling(ordre, ordre, ansattnr, "", startDato, startKlokke, sluttKlokke, "", CStr(longLinjenr))
                            Else
                                hasStempling = True
                                ' The first row read (i = 0) is dropped while no running clocking
                                ' is known. Because _lopendeStempling is never cleared, a running
                                ' clocking set by an earlier call on this instance keeps that
                                ' first row in the list.
                                If LopendeStempling Is Nothing And i = 0 Then
                                    hasStempling = False
                                End If

                                If hasStempling Then

                                    'Legger stemplingen til i listen over stemplinger som skal hentes
                                    Dim stempling As New Stempling(ordre, ordre, ansattnr, jobbtype, startDato, startKlokke, sluttKlokke, "", CStr(longLinjenr))
                                    ' ordre fills both of the first two constructor arguments,
                                    ' only the end time is passed while sluttDato is not, and an
                                    ' empty string comes before the line number. The line number
                                    ' is the text of the parsed Long, so "00042" becomes "42".
                                    resultat.Add(stempling)

                                End If
                            End If
                        Catch ex As Exception
                        End Try

                    End If

                    i = i + 1

                End While

                rdr.Close()
                rdr = Nothing

            End Using
            Return resultat
        End Function

        ''' <summary>
        ''' Row type for VisStemplingsHistorikk. Every field is text, including Antall_minutter, and
        ''' each comes from the result column with the matching position 0 to 15.
        ''' </summary>
        Public Class StemplingHistorikkItem
            Public Ansattnr As String
            Public Inn_dato As String
            Public Inn_klokken As String
            Public Ut_dato As String
            Public Ut_klokken As String
            Public Antall_minutter As String
            Public Avdeling As String
            Public Skift_kode As String
            Public Jobb_type As String
            Public Fakt_kode As String
            Public Pris_kode As String
            Public Ordrenr_verksted As String
            Public Linjenr As String
            Public Anmerkning As String
            Public Importkode As String
            Public Ansattnavn As String
        End Class

        ''' <summary>
        ''' Queries dtds001 joined to dtia001 for the employee name. Results are limited to in-dates
        ''' in the given range, departments 0 to 899 and job types other than MØ and HO, and come
        ''' back newest first by in-date and in-time. The dates are passed unchanged as text and
        ''' compared with the stored values.
        ''' </summary>
        Public Shared Function HentHistorikk(ByVal server As Iseries.Server, ByVal fradato As String, ByVal tildato As String, Optional ByVal ansattnr As String = "") As List(Of InnstempletHistorikkItem)
            Dim resultatListe As New List(Of InnstempletHistorikkItem)

            Using cmd As New iDB2Command()
                Dim [lib] As String = SystemSettings.Sql_Tidr_Lib
                cmd.Connection = server.Connection
                cmd.CommandText = "select t.sansft ansattnr,t.sdaift inndato,t.sinkft innkl,t.sdauft utdato,t.sutkft utkl,t.smntft antall_minutter,t.savdft avd,t.sjtpft jobbtype,t.sfkdft fakturakode,t.saonft ordrenr, t.slnrft lopenr,a.anvnft navn from " & [lib] & ".dtds001 t right join " & [lib] & ".dtia001 a on a.aansft=t.sansft where (t.sdaift between ? and ?) and (t.savdft between 0 and 899) and (t.sjtpft <> 'MØ' and t.sjtpft <> 'HO')"
                cmd.Parameters.Add("fradato", iDB2DbType.iDB2Char).Value = fradato
                cmd.Parameters.Add("tildato", iDB2DbType.iDB2Char).Value = tildato
                ' The employee filter is appended before the ORDER BY, and its parameter is added
                ' third to match the third ? marker. Appending it after the ORDER BY, or adding
                ' the parameter in another order, would break the positional binding.
                If ansattnr <> "" Then
                    cmd.CommandText = cmd.CommandText & " and t.sansft=?"
                    cmd.Parameters.Add("ansattnr", iDB2DbType.iDB2Char).Value = ansattnr
                End If

                cmd.CommandText = cmd.CommandText & " order by t.sdaift desc,t.sinkft desc"
                Dim rdr As iDB2DataReader = cmd.ExecuteReader

                While rdr.Read()
                    ' Dates, times, job type and minutes are assigned straight from the reader
                    ' without ToString or Trim, so they keep column padding, and a null in any of
                    ' them raises a cast exception. The other text fields are trimmed.
                    Dim item As New InnstempletHistorikkItem With {.Ansattnavn = rdr("navn").ToString.Trim, _
                                                                    .Ansattnr = rdr("ansattnr").ToString.Trim, _
                                                                    .Avdeling = rdr("avd").ToString.Trim, _
                                                                    .Fakt_kode = rdr("fakturakode").ToString.Trim, _
                                                                    .Inn_dato = rdr("inndato"), _
                                                                    .Inn_klokken = rdr("innkl"), _
                                                                    .Jobb_type = rdr("jobbtype"), _
                                                                    .Kode = "", _
                                                                    .Ordrenr_verksted = rdr("ordrenr").ToString.Trim, _
                                                                    .Pris_kode = "", _
                                                                    .Skift_kode = "", _
                                                                    .Ut_dato = rdr("utdato"), _
                                                                    .Ut_klokken = rdr("utkl"), _
                                                                    .StempletMinutter = rdr("antall_minutter"), _
                                                                    .LopeNummer = rdr("lopenr").ToString.Trim}

                    resultatListe.Add(item)
                End While

                rdr.Close()
                rdr = Nothing
            End Using

            Return resultatListe
        End Function


        ''' <summary>
        ''' Returns the most recent dtds001 row for an employee, optionally limited to one order. It
        ''' uses the same column list and ordering as HentHistorikk, but without the date,
        ''' department or job-type filters. Only the first row is read; with no match the method
        ''' returns a new item whose text fields are Nothing and whose StempletMinutter is 0.
        ''' </summary>
        Public Shared Function HentSistStemplingAnsatt(ByVal ansattnr As String, ByVal ordrenr As String, ByVal server As Iseries.Server) As InnstempletHistorikkItem
            Dim resultatListe As New InnstempletHistorikkItem

            Using cmd As New iDB2Command()
                Dim [lib] As String = SystemSettings.Sql_Tidr_Lib
                cmd.Connection = server.Connection
                cmd.CommandText = "select t.sansft ansattnr,t.sdaift inndato,t.sinkft innkl,t.sdauft utdato,t.sutkft utkl,t.smntft antall_minutter,t.savdft avd,t.sjtpft jobbtype,t.sfkdft fakturakode,t.saonft ordrenr, t.slnrft lopenr,a.anvnft navn from " & [lib] & ".dtds001 t right join " & [lib] & ".dtia001 a on a.aansft=t.sansft where t.sansft=?"
                cmd.Parameters.Add("ansattnr", iDB2DbType.iDB2Char).Value = ansattnr
                ' As in HentHistorikk, the order filter is added before the ORDER BY, so the
                ' second ? marker binds to the second parameter.
                If ordrenr <> "" Then
                    cmd.CommandText = cmd.CommandText & " and t.saonft=?"
                    cmd.Parameters.Add("ordrenr", iDB2DbType.iDB2Char).Value = ordrenr
                End If

                cmd.CommandText = cmd.CommandText & " order by t.sdaift desc,t.sinkft desc"

                Dim rdr As iDB2DataReader = cmd.ExecuteReader

                If rdr.Read() Then
                    With resultatListe
                        .Ansattnavn = rdr("navn").ToString.Trim
                        .Ansattnr = rdr("ansattnr").ToString.Trim
                        .Avdeling = rdr("avd").ToString.Trim
                        .Fakt_kode = rdr("fakturakode").ToString.Trim
                        .Inn_dato = rdr("inndato")
                        .Inn_klokken = rdr("innkl")
                        .Jobb_type = rdr("jobbtype")
                        .Kode = ""
                        .Ordrenr_verksted = rdr("ordrenr").ToString.Trim
                        .Pris_kode = ""
                        .Skift_kode = ""
                        .Ut_dato = rdr("utdato")
                        .Ut_klokken = rdr("utkl")
                        .StempletMinutter = rdr("antall_minutter")
                        .LopeNummer = rdr("lopenr").ToString.Trim
                    End With
                End If

                rdr.Close()
                rdr = Nothing
            End Using

            Return resultatListe
        End Function

        ''' <summary>
        ''' Row type for HentInnstemplede. Lopenr, Avdeling and Jobb_type are filled only when the
        ''' row's code is non-blank.
        ''' </summary>
        Public Class InnstempletItem
            Public Kode As String
            Public Ansattnr As String
            Public Inn_dato As String
            Public Inn_klokken As String
            Public Ut_dato As String
            Public Ut_klokken As String
            Public Avdeling As String
            Public Skift_kode As String
            Public Jobb_type As String
            Public Fakt_kode As String
            Public Pris_kode As String
            Public Ordrenr_verksted As String
            Public Ansattnavn As String
            Public Lopenr As String
        End Class

        'Funksjonen returnerer en liste av innstemplet personer basert på aktivt stempling

        Public Shared Function HentInnstemplede(ByVal server As Iseries.Server) As List(Of InnstempletItem)
            ' Lists dtia001 rows with department below 900, a code other than U and a non-zero
            ' order number, newest first. For each row with a non-blank code, a second query runs
            ' on the same connection while the outer reader is still open. It fetches the latest
            ' dtds001 row for that employee and order and takes the department, job type, in and
            ' out times and running number from it. Rows with a blank code keep the times from
            ' dtia001 itself.
            Dim resultatListe As New List(Of InnstempletItem)

            Using cmd As New iDB2Command()
                Dim rdr As iDB2DataReader
                Dim [lib] As String = SystemSettings.Sql_Tidr_Lib
                cmd.Connection = server.Connection
                cmd.CommandText = "select akodft kode,aansft ansattnr,aaonft ordrenr,ajtpft jobbtype,afkdft fakturakode,aavdft avdeling,askdft skiftkode,astdft lagernr,apkdft priskode,adaift inndato, asklft innkl,adauft utdato,asutft utkl,anvnft navn from " & [lib] & ".dtia001 where (aavdft < 900) and akodft <> 'U' and aaonft <> 0 order by inndato desc,innkl desc"

                rdr = cmd.ExecuteReader()


                While rdr.Read()
                    Dim res As New InnstempletItem
                    ' CStr raises an exception if one of these columns is null, and that exception
                    ' ends the whole call.
                    res.Kode = CStr(rdr("kode"))
                    res.Ansattnr = CStr(rdr("ansattnr"))
                    res.Ordrenr_verksted = CStr(rdr("ordrenr"))

                    Dim inDato As String = ""
                    Dim inKlokken As String = ""
                    Dim lopenr As String
                    Dim utDato As String = ""
                    Dim utKlokken As String = ""
                    lopenr = ""

                    If res.Kode.Trim <> "" Then
                        Using cmd2 As New iDB2Command()
                            cmd2.Connection = server.Connection
                            ' Sorting by slnrft descending and fetching only the first row picks
                            ' the row with the highest slnrft for this employee and order pair.
                            cmd2.CommandText = "select * from " & [lib] & ".dtds001 where sansft=? and saonft=? order by slnrft desc fetch first 1 rows only"
                            cmd2.Parameters.Add("sansft", iDB2DbType.iDB2Char).Value = res.Ansattnr
                            cmd2.Parameters.Add("saonft", iDB2DbType.iDB2Char).Value = res.Ordrenr_verksted

                            Dim rdr2 As iDB2DataReader = cmd2.ExecuteReader()

                            ' If no dtds001 row exists, the date, time and running-number fields
                            ' become empty strings, while Avdeling and Jobb_type stay Nothing.
                            If rdr2.Read Then
                                res.Avdeling = CStr(rdr2("savdft"))
                                res.Jobb_type = CStr(rdr2("sjtpft"))
                                inDato = CStr(rdr2("sdaift"))
                                inKlokken = CStr(rdr2("sinkft"))
                                utDato = CStr(rdr2("sdauft"))
                                utKlokken = CStr(rdr2("sutkft"))
                                lopenr = CStr(rdr2("slnrft"))
                            End If

                            rdr2.Close()
                            rdr2 = Nothing

                            res.Inn_dato = inDato
                            res.Inn_klokken = inKlokken
                            res.Ut_dato = utDato
                            res.Ut_klokken = utKlokken
                            res.Lopenr = lopenr

                        End Using
                    Else
                        ' In this branch Avdeling, Jobb_type and Lopenr are not assigned and stay
                        ' Nothing. The avdeling column of the outer query is used in neither
                        ' branch.
                        res.Inn_dato = CStr(rdr("inndato"))
                        res.Inn_klokken = CStr(rdr("innkl"))
                        res.Ut_dato = CStr(rdr("utdato"))
                        res.Ut_klokken = CStr(rdr("utkl"))
                    End If

                    res.Skift_kode = CStr(rdr("skiftkode"))
                    res.Fakt_kode = CStr(rdr("fakturakode"))
                    res.Pris_kode = CStr(rdr("priskode"))
                    res.Ansattnavn = CStr(rdr("navn"))

                    resultatListe.Add(res)

                End While

                rdr.Close()
                rdr = Nothing
            End Using

            Return resultatListe
        End Function


        Public Shared Function HentSisteStemplinger(ByVal server As Iseries.Server)

        End Function

        'DTP024
        Public Shared Function VisStemplingsHistorikk(ByVal fradato As String, _
                                                ByVal tildato As String, _
                                                ByVal mekanikerid As String, _
                                                ByVal server As Iseries.Server) As List(Of StemplingHistorikkItem)

            ' Calls dtp024R with the same id as both from and to employee, a blank order range and
            ' the date range as given text, so the results cover one employee. Columns are read by
            ' position 0 to 15, in the order of StemplingHistorikkItem. All are trimmed except
            ' Ut_klokken, which is read with GetString and keeps any padding.
            Dim resultat As New List(Of StemplingHistorikkItem)

            Using cmd As New iDB2Command()
                Dim rdr As iDB2DataReader

                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp024R(?,?,?,?,?,?)"

                Dim nr1 As New iDB2Parameter("fraansatt", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = mekanikerid}
                Dim nr2 As New iDB2Parameter("tilansatt", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = mekanikerid}
                Dim nr3 As New iDB2Parameter("fraordre", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim nr4 As New iDB2Parameter("tilordre", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ""}
                Dim nr5 As New iDB2Parameter("fradato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fradato}
                Dim nr6 As New iDB2Parameter("tildato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tildato}

                With cmd.Parameters
                    .Add(nr1)
                    .Add(nr2)
                    .Add(nr3)
                    .Add(nr4)
                    .Add(nr5)
                    .Add(nr6)
                End With

                rdr = cmd.ExecuteReader

                While rdr.Read()
                    Dim res As New StemplingHistorikkItem With {.Ansattnr = rdr(0).ToString.Trim, _
                                                                .Inn_dato = rdr(1).ToString.Trim, _
                                                                .Inn_klokken = rdr(2).ToString.Trim, _
                                                                .Ut_dato = rdr(3).ToString.Trim, _
                                                                .Ut_klokken = rdr.GetString(4), _
                                                                .Antall_minutter = rdr(5).ToString.Trim, _
                                                                .Avdeling = rdr(6).ToString.Trim, _
                                                                .Skift_kode = rdr(7).ToString.Trim, _
                                                                .Jobb_type = rdr(8).ToString.Trim, _
                                                                .Fakt_kode = rdr(9).ToString.Trim, _
                                                                .Pris_kode = rdr(10).ToString.Trim, _
                                                                .Ordrenr_verksted = rdr(11).ToString.Trim, _
                                                                .Linjenr = rdr(12).ToString.Trim, _
                                                                .Anmerkning = rdr(13).ToString.Trim, _
                                                                .Importkode = rdr(14).ToString.Trim, _
                                                                .Ansattnavn = rdr(15).ToString.Trim}

                    resultat.Add(res)
                End While

                rdr.Close()
                rdr = Nothing

            End Using

            Return resultat
        End Function


        ''' <summary>
        ''' Searches dtp024R by date, employee and order ranges. An exception, such as CStr on a null
        ''' column, reaches the caller.
        ''' </summary>
        Public Function SokStemplinger(ByVal fraDato As Date, ByVal tilDato As Date, ByVal server As Iseries.Server, Optional ByVal fraAnsattNr As String = "", Optional ByVal tilAnsattNr As String = "", Optional ByVal fraOrdreNr As String = "", Optional ByVal tilOrdreNr As String = "") As List(Of StemplingSokResultat)
            ' Calls the same dtp024R program as VisStemplingsHistorikk, but with separate from and
            ' to ranges for employee and order, all optional and blank by default. The Date
            ' arguments are formatted here, and result columns are read by name rather than by
            ' position.
            Dim resultat As New List(Of StemplingSokResultat)

            Dim fraDtStr As String = ""
            Dim tilDtStr As String = ""

            ' Comparing a Date with Nothing tests for the default value 01/01/0001 00:00:00, so
            ' passing the default Date sends an empty string and leaves that end of the range
            ' blank. Otherwise day and month are padded, so the 5th of March 2024 gives
            ' 05/03/2024.
            If fraDato <> Nothing Then
                Dim dateDayStr As String = fraDato.Day
                If dateDayStr.Length = 1 Then
                    dateDayStr = "0" & dateDayStr
                End If

                Dim dateMonthStr As String = fraDato.Month
                If dateMonthStr.Length = 1 Then
                    dateMonthStr = "0" & dateMonthStr
                End If

                fraDtStr = dateDayStr & "/" & dateMonthStr & "/" & fraDato.Year.ToString
            End If

            If tilDato <> Nothing Then
                Dim dateDayStr As String = tilDato.Day
                If dateDayStr.Length = 1 Then
                    dateDayStr = "0" & dateDayStr
                End If

                Dim dateMonthStr As String = tilDato.Month
                If dateMonthStr.Length = 1 Then
                    dateMonthStr = "0" & dateMonthStr
                End If

                tilDtStr = dateDayStr & "/" & dateMonthStr & "/" & tilDato.Year.ToString
            End If

            Dim strSql As String = "call ixneRa.dtp024R(?,?,?,?,?,?)"
            Dim p1 As New iDB2Parameter("fraAnsattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fraAnsattNr}
            Dim p2 As New iDB2Parameter("tilAnsattnr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilAnsattNr}
            Dim p3 As New iDB2Parameter("fraOrdrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fraOrdreNr}
            Dim p4 As New iDB2Parameter("tilOrdrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilOrdreNr}
            Dim p5 As New iDB2Parameter("fraDato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = fraDtStr}
            Dim p6 As New iDB2Parameter("tilDato", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = tilDtStr}

            Using cmd As New iDB2Command()

                cmd.Connection = server.Connection
                cmd.CommandText = strSql

                With cmd.Parameters
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                    .Add(p4)
                    .Add(p5)
                    .Add(p6)
                End With
                Dim rdr As iDB2DataReader = cmd.ExecuteReader()
                While rdr.Read

                    Dim isNote As Boolean
                    Dim isImportert As Boolean

                    ' A Dim without an initializer inside a loop keeps its value between
                    ' iterations in Visual Basic. So an ANMERKNING other than blank, "0" or "1"
                    ' leaves isNote as the previous row set it; isImportert, by contrast, is reset
                    ' to False on every row.
                    If rdr("ANMERKNING").ToString.Trim = "" Then
                        isNote = False

                    ElseIf rdr("ANMERKNING").ToString.Trim = "0" Then
                        isNote = False

                    ElseIf rdr("ANMERKNING").ToString.Trim = "1" Then
                        isNote = True
                    End If

                    isImportert = False

                    ' IMPORTKODE is compared without trimming, so only the exact text "I" marks
                    ' the row as imported.
                    If rdr("IMPORTKODE").ToString = "I" Then
                        isImportert = True

                    End If

                    ' Dates and times use ToString, so a null there becomes an empty string. The
                    ' remaining columns, including ANTALL_MINUTTER and LINJENR, are converted with
                    ' CStr.
                    Dim res As New StemplingSokResultat(CStr(rdr("ANSATTNR")), rdr("INN_DATO").ToString, rdr("INN_KLOKKEN").ToString, rdr("UT_DATO").ToString, rdr("UT_KLOKKEN").ToString, CStr(rdr("ANTALL_MINUTTER")), CStr(rdr("AVDELING")), CStr(rdr("SKIFT_KODE")), CStr(rdr("JOBB_TYPE")), CStr(rdr("FAKT_KODE")), CStr(rdr("PRIS_KODE")), CStr(rdr("ORDRENR_VERKSTED")), CStr(rdr("LINJENR")), isNote, isImportert)
                    resultat.Add(res)
                End While

                rdr.Close()
                rdr = Nothing
            End Using

            Return resultat
        End Function

        'DTP02 - Rutiner tilhørende tidsregvedlikehold'
        Public Shared Sub MerkSomImportert(ByVal ordrenr As String, ByVal nr As String, ByVal server As Iseries.Server)

            ' Calls dtp286r with an order number, the nr value in the second position and a return
            ' code starting as "22". The code is not read afterwards, so the method reports
            ' nothing back and fails only if the call throws.
            Using cmd As New iDB2Command()

                cmd.CommandText = "call ixneRa.dtp286r(?,?,?)"
                cmd.Connection = server.Connection

                Dim p1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = ordrenr} '00
                Dim p2 As New iDB2Parameter("jobbtype", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = nr} '01
                Dim p3 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = "22"} '02

                cmd.Parameters.Add(p1)
                cmd.Parameters.Add(p2)
                cmd.Parameters.Add(p3)

                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Calls dtp023R without parameters and builds one Specs.Section per row from the trimmed
        ''' first two columns, in the order the program returns them.
        ''' </summary>
        Public Shared Function GetSections(ByVal server As Iseries.Server) As List(Of Specs.Section)

            Dim res As New List(Of RentaTec.Specs.Section)
            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp023R"


                Dim rdr As iDB2DataReader = cmd.ExecuteReader()

                While rdr.Read()
                    Dim meko As Specs.Section
                    meko = New Specs.Section(rdr(0).ToString.Trim, rdr(1).ToString.Trim)
                    res.Add(meko)
                End While

                rdr.Close()
                rdr = Nothing

            End Using
            Return res

        End Function

        ''' <summary>
        ''' Follows the same pattern as GetSections with dtp022R, building Specs.Jobtype values from
        ''' the trimmed first two columns of each row.
        ''' </summary>
        Public Shared Function GetJobTypes(ByVal server As Iseries.Server) As List(Of Specs.Jobtype)
            Dim res As New List(Of RentaTec.Specs.Jobtype)

            Using cmd As New iDB2Command()
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp022R"

                Dim rdr As iDB2DataReader = cmd.ExecuteReader()
                While rdr.Read
                    Dim mekotype As Specs.Jobtype
                    mekotype = New Specs.Jobtype(rdr(0).ToString.Trim, rdr(1).ToString.Trim)
                    res.Add(mekotype)
                End While
                rdr.Close()
                rdr = Nothing

            End Using
            Return res
        End Function

        ''' <summary>
        ''' Reads the notes stored for one line number through dtp026R, taking TEKST, SEKVENS and
        ''' SPERRET by name with CStr, so a null in any of them ends the call with an exception.
        ''' When the program returns no rows, the list is empty.
        ''' </summary>
        Public Function GetNotes(ByVal linjenr As String, ByVal server As Iseries.Server) As List(Of StemplingsNote)

            Dim resultatListe As New List(Of StemplingsNote)

            Using cmd As New iDB2Command()
                cmd.CommandText = "call ixneRa.dtp026R(?)"
                Dim nr1 As New iDB2Parameter("linjenr", iDB2DbType.iDB2Char) With {.Direction = ParameterDirection.InputOutput, .Value = linjenr}
                cmd.Parameters.Add(nr1)

                cmd.Connection = server.Connection
                Dim rdr = cmd.ExecuteReader
                While rdr.Read

                    Dim stempling = New StemplingsNote()
                    stempling.note = CStr(rdr("TEKST"))
                    stempling.sekvens = CStr(rdr("SEKVENS"))
                    stempling.sperret = CStr(rdr("SPERRET"))
                    resultatListe.Add(stempling)

                End While

                rdr.Close()
                rdr = Nothing

            End Using


            Return resultatListe
        End Function

    End Class

End Namespace
