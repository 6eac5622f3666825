' Looks up, registers and links vehicle model codes and brand codes over the DB2 for i connection
' exposed by an Iseries.Server. Both kinds of code live as rows of one BKOD table, told apart by
' xtypfb 'A' for models and 'J' for brands, and the link methods write those codes into the
' AUTMODREG and AUTSYSMRK tables. The nested AutosysSynkronisering class starts stored procedures,
' checks a job status, updates a description field and reads the BREG and BREGAU vehicle registers
' into lists of info objects. No method keeps state between calls, and none opens or closes the
' connection itself. Every call builds its own command on the caller's connection.
Imports iDB2 = IBM.Data.DB2.iSeries
Imports RentaTec.Biladministrasjon.Admin
Imports RentaTec.Iseries


Partial Public Class Biladministrasjon
    Partial Public Class Admin
        ''' <summary>
        ''' Returns the trimmed xtxtfb of the first BKOD row of type 'A' whose key equals
        ''' modellkode, or "" when no row matches; the key is matched exactly as passed, with no
        ''' trimming or case change.
        ''' </summary>
        Public Shared Function HentModellteksten(ByVal modellkode As String, ByVal server As Iseries.Server) As String
            Dim modellTekst As String = ""

            ' The appended table name ends with a literal double-quote character, so it forms one
            ' delimited identifier only together with the quoting that SystemSettings.LibPath
            ' supplies; the same suffix pattern recurs in the other BKOD, BREG and BREGAU lookups.
            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                comm.CommandText = "select xtxtfb from " & libKode & " where xkeyfb=@kode and xtypfb='A'"
                comm.Parameters.AddWithValue("@kode", modellkode)
                Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                If r.Read = True Then
                    modellTekst = r.Item("xtxtfb").ToString.Trim
                End If

                ' The reader has no Using block of its own, so it is closed here explicitly before
                ' the command is disposed.
                r.Close()
                r = Nothing

            End Using

            Return modellTekst
        End Function

        ''' <summary>
        ''' Reverse of HentModellteksten: finds the key of a type 'A' row by its text. The input is
        ''' uppercased and trimmed first, so only stored texts kept in uppercase without surrounding
        ''' blanks can match. There is no ORDER BY, so when several rows share a text, whichever
        ''' comes first wins; no match returns "".
        ''' </summary>
        Public Shared Function HentModellkoden(ByVal modelltekst As String, ByVal server As Iseries.Server) As String
            Dim modellkode As String = ""

            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                comm.CommandText = "select xkeyfb from " & libKode & " where xtxtfb=@tekst and xtypfb='A'"
                comm.Parameters.AddWithValue("@tekst", modelltekst.ToUpper.Trim)
                Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                If r.Read = True Then
                    modellkode = r.Item("xkeyfb").ToString.Trim
                End If

                r.Close()
                r = Nothing

            End Using

            Return modellkode
        End Function

        ''' <summary>
        ''' Maps one digit to a letter, "0" to "A" through "9" to "J". The String parameter is
        ''' compared with Integer Case values, so each digit string is converted to a number before
        ''' matching; a numeric value outside 0 to 9 falls through to "".
        ''' </summary>
        Private Shared Function verySimpleKrypt(ByVal number As String) As String
            Select Case number
                Case 0
                    Return "A"
                Case 1
                    Return "B"
                Case 2
                    Return "C"
                Case 3
                    Return "D"
                Case 4
                    Return "E"
                Case 5
                    Return "F"
                Case 6
                    Return "G"
                Case 7
                    Return "H"
                Case 8
                    Return "I"
                Case 9
                    Return "J"
            End Select

            Return ""
        End Function

        ''' <summary>
        ''' Builds a model key from the current clock: day and month as letters, the year digits
        ''' unchanged, then minute and second as letters. For example, day 7, month 3, minute 5 and
        ''' second 42 give "AHAD" + year + "AFEC".
        ''' </summary>
        Private Shared Function OpprettTilfeldigModellkode() As String
            Dim returnVal As String = ""

            Dim Dag As String = Date.Now.Day
            Dim Maaned As String = Date.Now.Month
            Dim Aar As String = Date.Now.Year
            Dim Minutt As String = Date.Now.Minute
            Dim Sekund As String = Date.Now.Second

            ' Zero-padding keeps every part at two digits, so each letter group is always four
            ' characters long and the key has a fixed layout.
            If Dag.Length = 1 Then Dag = "0" & Dag
            If Maaned.Length = 1 Then Maaned = "0" & Maaned
            If Minutt.Length = 1 Then Minutt = "0" & Minutt
            If Sekund.Length = 1 Then Sekund = "0" & Sekund

            Dim DagMaaned As String = Dag & Maaned
            Dim MinuttSekund As String = Minutt & Sekund


            Dim DagMaanedKeygen As String = ""
            For Each Siffer As Char In DagMaaned
                DagMaanedKeygen = DagMaanedKeygen & verySimpleKrypt(Siffer)
            Next

            Dim MinuttSekundKeyGen As String = ""
            For Each Siffer As Char In MinuttSekund
                MinuttSekundKeyGen = MinuttSekundKeyGen & verySimpleKrypt(Siffer)
            Next

            ' The hour is not part of the key. Calls made in the same minute and second of
            ' different hours on the same day produce identical keys, and the collision loop in
            ' RegistrerModellkoden handles those repeats.
            returnVal = DagMaanedKeygen & Aar.ToString & MinuttSekundKeyGen

            Return returnVal
        End Function

        ''' <summary>
        ''' Creates a new model code row of type 'A' and returns its key. When the generated key
        ''' already exists, a new key is generated a second later until an unused one is found.
        ''' </summary>
        Public Shared Function RegistrerModellkoden(ByVal modelltekst As String, ByVal server As Iseries.Server) As String
            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Dim modellkode As Object = OpprettTilfeldigModellkode()

            Dim eksisterendeModell As Boolean = False

            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                ' Repeats until a generated key has no type 'A' row. The flag is reset at the
                ' start of each pass so that a previous hit cannot end the loop early.
                Do
                    eksisterendeModell = False
                    comm.CommandText = "select * from " & libKode & " where xkeyfb='" & modellkode & "' and xtypfb='A'"
                    Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                    If r.Read = True Then
                        eksisterendeModell = True
                    End If

                    r.Close()
                    r = Nothing
                    If eksisterendeModell = True Then
                        ' Waiting one second guarantees that the seconds part, and with it the
                        ' key, differs from the one just found to exist.
                        System.Threading.Thread.Sleep(1000)
                        modellkode = OpprettTilfeldigModellkode()
                    End If
                Loop While eksisterendeModell
                ' The loop only exits when the flag is False, so this insert runs exactly once,
                ' using the last generated key.
                If eksisterendeModell = False Then
                    ' The key is spliced in as a literal because the method builds it from letters
                    ' and digits; the caller's model text goes in as a parameter and is stored as
                    ' given, without case change.
                    comm.CommandText = "insert into " & libKode & " (xtypfb,xkeyfb,xtxtfb) values ('A','" & modellkode & "',@tekst)"
                    comm.Parameters.AddWithValue("@tekst", modelltekst)
                    comm.ExecuteNonQuery()
                End If

            End Using

            ' Returns the key that was inserted, which callers can then write to a model row
            ' through KobleModellOgModellkode.
            Return modellkode
        End Function

        ''' <summary>
        ''' Stores a model code in the MODMKOD column of the AUTMODREG row whose MODID equals
        ''' modellId, using the library from SystemSettings.Sql_Dagv_Lib.
        ''' </summary>
        Public Shared Sub KobleModellOgModellkode(modellId As Integer, modellkode As String, ByVal server As Iseries.Server)
            Dim sqlLib As String = SystemSettings.Sql_Dagv_Lib
            Using comm As New iDB2.iDB2Command

                comm.Connection = server.Connection

                ' modellId is an Integer, so its decimal text is concatenated directly. When no
                ' row has that MODID, the update simply affects zero rows and this code raises
                ' nothing.
                comm.CommandText = "update " & sqlLib & ".AUTMODREG set MODMKOD=@kode where MODID=" & modellId
                comm.Parameters.AddWithValue("@kode", modellkode)
                comm.ExecuteNonQuery()
            End Using

        End Sub

        ''' <summary>
        ''' Sets MRKMRK to the brand code on every AUTSYSMRK row whose MRKKOD equals merkeId.
        ''' Despite its name, merkeId is passed as a string parameter.
        ''' </summary>
        Public Shared Sub KobleMerkeOgId(merkeId As String, merkekode As String, ByVal server As Iseries.Server)
            Dim sqlLib As String = SystemSettings.Sql_Dagv_Lib
            Using comm As New iDB2.iDB2Command

                comm.Connection = server.Connection

                comm.CommandText = "update " & sqlLib & ".AUTSYSMRK set MRKMRK=@merkekode where MRKKOD=@merkeid"
                comm.Parameters.AddWithValue("@merkekode", merkekode)
                comm.Parameters.AddWithValue("@merkeid", merkeId)
                comm.ExecuteNonQuery()
            End Using

        End Sub

        ''' <summary>
        ''' Same lookup as HentModellteksten but for brand rows (xtypfb 'J'); returns "" when the
        ''' code is unknown.
        ''' </summary>
        Public Shared Function HentMerketeksten(ByVal merkekode As String, ByVal server As Iseries.Server) As String
            Dim merketekst As String = ""

            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                comm.CommandText = "select xtxtfb from " & libKode & " where xkeyfb=@kode and xtypfb='J'"
                comm.Parameters.AddWithValue("@kode", merkekode)
                Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                If r.Read = True Then
                    merketekst = r.Item("xtxtfb").ToString.Trim
                End If

                r.Close()
                r = Nothing

            End Using

            Return merketekst
        End Function

        ''' <summary>
        ''' Same reverse lookup as HentModellkoden but for brand rows (xtypfb 'J'), with the text
        ''' uppercased and trimmed before matching.
        ''' </summary>
        Public Shared Function HentMerkekoden(ByVal merketekst As String, ByVal server As Iseries.Server) As String
            Dim merkekode As String = ""

            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                comm.CommandText = "select xkeyfb from " & libKode & " where xtxtfb=@tekst and xtypfb='J'"
                comm.Parameters.AddWithValue("@tekst", merketekst.ToUpper.Trim)
                Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                If r.Read = True Then
                    merkekode = r.Item("xkeyfb").ToString.Trim
                End If

                r.Close()
                r = Nothing

            End Using

            Return merkekode
        End Function

        ''' <summary>
        ''' Derives the brand key from the text itself rather than the clock. It takes the first 14
        ''' characters, uppercases and trims them, and strips all spaces, so "Alfa Romeo Giulia"
        ''' becomes "Alfa Romeo Giu" and then "ALFAROMEOGIU". Because spaces are removed after the
        ''' cut, the key can end up shorter than 14 characters.
        ''' </summary>
        Public Shared Function RegistrerMerkekoden(ByVal merketekst As String, ByVal server As Iseries.Server) As String
            Dim libKode As String = SystemSettings.LibPath & ".BKOD"""
            Dim merkekode As String

            If merketekst.Length > 14 Then
                merkekode = merketekst.Substring(0, 14)
            Else
                merkekode = merketekst
            End If

            merkekode = merkekode.ToUpper.Trim
            merkekode = merkekode.Replace(" ", "")

            Dim eksisterendeModell As Boolean = False

            Using comm As New iDB2.iDB2Command
                comm.Connection = server.Connection

                ' Checks for an existing brand row with the derived key before inserting, which
                ' keeps a second registration from adding a duplicate key.
                comm.CommandText = "select * from " & libKode & " where xkeyfb=@kode and xtypfb='J'"
                comm.Parameters.AddWithValue("@kode", merkekode)
                Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                If r.Read = True Then
                    eksisterendeModell = True
                End If

                r.Close()
                r = Nothing

                ' When the key already exists, nothing is written and the stored text is left
                ' unchanged, yet the key is still returned. Registering the same brand twice
                ' therefore yields the same key.
                If eksisterendeModell = False Then
                    ' The select's @kode parameter is still in the collection, so it must be
                    ' cleared before both insert parameters are added again.
                    comm.Parameters.Clear()
                    comm.CommandText = "insert into " & libKode & " (xtypfb,xkeyfb,xtxtfb) values ('J',@kode,@tekst)"
                    comm.Parameters.AddWithValue("@kode", merkekode)
                    comm.Parameters.AddWithValue("@tekst", merketekst)
                    comm.ExecuteNonQuery()
                End If

            End Using


            Return merkekode
        End Function

        ''' <summary>
        ''' Returns the rows produced by the stored procedure call below as code/text pairs. The
        ''' list always holds at least one entry, because a placeholder row is added first.
        ''' </summary>
        Public Shared Function ServiceTabellListe(server As Iseries.Server) As List(Of ServiceTabellRad)

            Dim returnValue As New List(Of ServiceTabellRad)

            ' The first entry has an empty code and the text "Ingen", so a picker built from this
            ' list always offers an empty choice ahead of the database rows.
            Dim nyRad As New ServiceTabellRad
            nyRad.Kode = ""
            nyRad.Text = "Ingen"
            returnValue.Add(nyRad)

            Using command As New iDB2.iDB2Command
                command.CommandText = "call ixneRa.dtp066r"
                command.Connection = server.Connection

                Dim tempReader As iDB2.iDB2DataReader = command.ExecuteReader()
                While tempReader.Read
                    nyRad = New ServiceTabellRad

                    ' Columns are read by position, code from column 0 and text from column 1, so
                    ' the procedure's result must keep that column order.
                    nyRad.Kode = tempReader.Item(0).ToString.Trim
                    nyRad.Text = tempReader.Item(1).ToString.Trim

                    returnValue.Add(nyRad)
                End While

                tempReader.Close()
                tempReader = Nothing

            End Using

            Return returnValue
        End Function

        Partial Public Class AutosysSynkronisering

            ''' <summary>
            ''' Writes a new description into bmbtfb of the BREGAU row whose bregfb equals regnr.
            ''' </summary>
            Public Shared Sub OppdaterBeskrivelsefelt(ByVal regnr As String, ByVal beskrivelse As String, server As Iseries.Server)
                Dim sqlLib As String = SystemSettings.LibPath & ".BREGAU"""
                Using comm As New iDB2.iDB2Command

                    ' Single and double quotes are stripped before the update, so a description
                    ' such as O'Neil "X" is saved as ONeil X.
                    beskrivelse = beskrivelse.Replace("'", "")
                    beskrivelse = beskrivelse.Replace("""", "")

                    comm.CommandText = "update " & sqlLib & " set bmbtfb=@beskrivelse where bregfb=@regnr"
                    comm.Parameters.AddWithValue("@beskrivelse", beskrivelse)
                    comm.Parameters.AddWithValue("@regnr", regnr)
                    comm.Connection = server.Connection
                    comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Calls a stored procedure with fifteen character parameters: fourteen set to "J",
            ''' then a final kode parameter set to "21".
            ''' </summary>
            Public Shared Sub KjorSynkronisering(ByVal server As Iseries.Server)
                Using comm As New iDB2.iDB2Command
                    ' The fifteen ? markers are bound by position, not by the parameter names
                    ' given below.
                    comm.CommandText = "call ixneRa.dbp219r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                    comm.Connection = server.Connection

                    Dim mkd As New iDB2.iDB2Parameter("mkd", iDB2.iDB2DbType.iDB2Char)
                    mkd.Direction = ParameterDirection.InputOutput
                    mkd.Value = "J"

                    Dim mbt As New iDB2.iDB2Parameter("mbt", iDB2.iDB2DbType.iDB2Char)
                    mbt.Direction = ParameterDirection.InputOutput
                    mbt.Value = "J"

                    Dim chn As New iDB2.iDB2Parameter("chn", iDB2.iDB2DbType.iDB2Char)
                    chn.Direction = ParameterDirection.InputOutput
                    chn.Value = "J"

                    Dim mar As New iDB2.iDB2Parameter("mar", iDB2.iDB2DbType.iDB2Char)
                    mar.Direction = ParameterDirection.InputOutput
                    mar.Value = "J"

                    Dim frg As New iDB2.iDB2Parameter("frg", iDB2.iDB2DbType.iDB2Char)
                    frg.Direction = ParameterDirection.InputOutput
                    frg.Value = "J"

                    Dim fku As New iDB2.iDB2Parameter("fku", iDB2.iDB2DbType.iDB2Char)
                    fku.Direction = ParameterDirection.InputOutput
                    fku.Value = "J"

                    Dim mrk As New iDB2.iDB2Parameter("mrk", iDB2.iDB2DbType.iDB2Char)
                    mrk.Direction = ParameterDirection.InputOutput
                    mrk.Value = "J"

                    Dim btp As New iDB2.iDB2Parameter("btp", iDB2.iDB2DbType.iDB2Char)
                    btp.Direction = ParameterDirection.InputOutput
                    btp.Value = "J"

                    Dim vkt As New iDB2.iDB2Parameter("vkt", iDB2.iDB2DbType.iDB2Char)
                    vkt.Direction = ParameterDirection.InputOutput
                    vkt.Value = "J"

                    Dim tgk As New iDB2.iDB2Parameter("tgk", iDB2.iDB2DbType.iDB2Char)
                    tgk.Direction = ParameterDirection.InputOutput
                    tgk.Value = "J"

                    Dim vol As New iDB2.iDB2Parameter("vol", iDB2.iDB2DbType.iDB2Char)
                    vol.Direction = ParameterDirection.InputOutput
                    vol.Value = "J"

                    Dim gum As New iDB2.iDB2Parameter("gum", iDB2.iDB2DbType.iDB2Char)
                    gum.Direction = ParameterDirection.InputOutput
                    gum.Value = "J"

                    Dim gar As New iDB2.iDB2Parameter("gar", iDB2.iDB2DbType.iDB2Char)
                    gar.Direction = ParameterDirection.InputOutput
                    gar.Value = "J"

                    Dim ath As New iDB2.iDB2Parameter("ath", iDB2.iDB2DbType.iDB2Char)
                    ath.Direction = ParameterDirection.InputOutput
                    ath.Value = "J"

                    Dim kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
                    kode.Direction = ParameterDirection.InputOutput
                    kode.Value = "21"


                    ' The order of these Add calls is the order in which the values reach the
                    ' procedure, so it must match the procedure's parameter list.
                    With comm.Parameters
                        .Add(mkd)
                        .Add(mbt)
                        .Add(chn)
                        .Add(mar)
                        .Add(frg)
                        .Add(fku)
                        .Add(mrk)
                        .Add(btp)
                        .Add(vkt)
                        .Add(tgk)
                        .Add(vol)
                        .Add(gum)
                        .Add(gar)
                        .Add(ath)
                        .Add(kode)
                    End With

                    ' All parameters are declared InputOutput, but none is read back after the
                    ' call, so anything the procedure returns through them is ignored.
                    comm.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Calls a stored procedure with one InputOutput character parameter set to "06"; the
            ''' parameter's value is not read after the call.
            ''' </summary>
            Public Shared Sub GenererAutosysdata(server As Iseries.Server)
                Using comm As New iDB2.iDB2Command
                    comm.CommandText = "call ixneRa.dbp220r(?)"

                    Dim kode As New iDB2.iDB2Parameter("kode", iDB2.iDB2DbType.iDB2Char)
                    kode.Direction = ParameterDirection.InputOutput
                    kode.Value = "06"

                    comm.Parameters.Add(kode)

                    comm.Connection = server.Connection
                    comm.ExecuteNonQuery()

                End Using
            End Sub

            ''' <summary>
            ''' Asks a status procedure about program "DBP505R" in the configured read library and
            ''' prefix. Returns True only when the first result row's STATUS column is exactly
            ''' "Fullført"; an empty result or any other status gives False.
            ''' </summary>
            Public Shared Function GenererAutoSysdataErFerdig(server As Iseries.Server) As Boolean
                Dim returnValue As Boolean = False

                ' Library name and prefix come from SystemSettings and are passed unchanged as the
                ' second and third procedure parameters.
                Dim tempLib = SystemSettings.Sql_Read_Lib_Prefix
                Dim libName = SystemSettings.Sql_Read_Lib

                Using comm As New iDB2.iDB2Command
                    comm.CommandText = "call ixnera.dap002r(?,?,?,?)"
                    comm.Connection = server.Connection

                    Dim prg As New iDB2.iDB2Parameter("prg", iDB2.iDB2DbType.iDB2Char)
                    prg.Direction = ParameterDirection.InputOutput
                    prg.Value = "DBP505R"

                    Dim [lib] As New iDB2.iDB2Parameter("lib", iDB2.iDB2DbType.iDB2Char)
                    [lib].Direction = ParameterDirection.InputOutput
                    [lib].Value = libName

                    Dim prfx As New iDB2.iDB2Parameter("prfx", iDB2.iDB2DbType.iDB2Char)
                    prfx.Direction = ParameterDirection.InputOutput
                    prfx.Value = tempLib

                    ' The fourth parameter is sent empty, and its value is not read after the
                    ' call.
                    Dim p4 As New iDB2.iDB2Parameter("p4", iDB2.iDB2DbType.iDB2Char)
                    p4.Direction = ParameterDirection.InputOutput
                    p4.Value = ""

                    comm.Parameters.Add(prg)
                    comm.Parameters.Add([lib])
                    comm.Parameters.Add(prfx)
                    comm.Parameters.Add(p4)
                    Dim r As iDB2.iDB2DataReader = comm.ExecuteReader
                    If r.Read() Then
                        ' The comparison is exact and case-sensitive, with no trimming, so STATUS
                        ' must equal "Fullført" character for character.
                        If r.Item("STATUS").ToString() = "Fullført" Then
                            returnValue = True
                        End If
                    End If

                    r.Close()
                    r = Nothing
                End Using

                Return returnValue
            End Function

            ''' <summary>
            ''' Reads every BREG row whose bkodfb is not 'U', ordered by registration number, and
            ''' replaces raw brand and model codes with their BKOD texts where such texts exist.
            ''' </summary>
            Public Shared Function HentFraBilregister(server As Iseries.Server) As List(Of BilregInfo)
                Dim libName As String = SystemSettings.LibPath & ".BREG"""
                Dim libModell As String = SystemSettings.LibPath & ".BKOD"""
                Dim _returnValue As New List(Of BilregInfo)

                ' BKOD is joined twice under separate aliases: B matches the brand code against
                ' type 'J' rows and C matches the model code against type 'A' rows. The left outer
                ' joins keep vehicles whose codes have no text, returning nulls in merkbet and
                ' modbet.
                Dim sqlText As String = "select bregfb regnr, bmrkfb merke, bmkdfb modell, bmbtfb modellbeskrivelse, bchnfb chassisnr, bmarfb aarsmodell, bfrgfb forstegangreg, bfkufb utvfarge, bbtpfb biltype," &
                                         "bvktfb vekt, btgkfb typegodkjenning, bvolfb motorvolum, bgumfb dekkdim, bgarfb girkode, bathfb drivhjul, B.XTXTFB merkbet, C.XTXTFB modbet from " & _
                                         libName & " LEFT OUTER JOIN " & libModell & " B ON B.XKEYFB=bmrkfb and B.XTYPFB='J' " & _
                                         " LEFT OUTER JOIN " & libModell & " C ON C.XKEYFB=bmkdfb and C.XTYPFB='A' " & _
                                         " where bkodfb <> 'U' order by bregfb asc"

                Using comm As New iDB2.iDB2Command
                    comm.CommandText = sqlText

                    comm.Connection = server.Connection

                    Dim r As iDB2.iDB2DataReader = comm.ExecuteReader

                    Dim temInfo As BilregInfo
                    Do While r.Read
                        temInfo = New BilregInfo
                        With temInfo
                            .Aarsmodell = r.Item("aarsmodell").ToString.Trim
                            .Biltype = r.Item("biltype").ToString.Trim
                            .Chassisnr = r.Item("chassisnr").ToString.Trim
                            .Dekkdimensjon = r.Item("dekkdim").ToString.Trim
                            .Drivhjul = r.Item("drivhjul").ToString.Trim
                            .ForsteGangRegistrert = r.Item("forstegangreg").ToString.Trim
                            .Girkode = r.Item("girkode").ToString.Trim
                            ' A null or blank joined text becomes "" after ToString and Trim, so
                            ' the raw brand code is used instead. For example, an unmatched brand
                            ' code "XYZ" yields Merke "XYZ".
                            .Merke = r.Item("merkbet").ToString.Trim
                            If .Merke = "" Then
                                .Merke = r.Item("merke").ToString.Trim
                            End If

                            ' Same fallback for the model: the raw model code is used when the
                            ' type 'A' text is missing or blank.
                            .Modell = r.Item("modbet").ToString.Trim
                            If .Modell = "" Then
                                .Modell = r.Item("modell").ToString.Trim
                            End If
                            .Modellbeskrivelse = r.Item("modellbeskrivelse").ToString.Trim
                            .Motorvolum = r.Item("motorvolum").ToString.Trim
                            .Regnr = r.Item("regnr").ToString.Trim
                            .Typegodkjenningskode = r.Item("typegodkjenning").ToString.Trim
                            .UtvendigFarge = r.Item("utvfarge").ToString.Trim
                            .Vekt = r.Item("vekt").ToString.Trim
                        End With

                        _returnValue.Add(temInfo)
                    Loop

                    r.Close()
                    r = Nothing

                End Using

                Return _returnValue
            End Function


            ''' <summary>
            ''' Reads BREGAU rows into SynkBilInfo objects. Unlike HentFraBilregister, it does no
            ''' BKOD join, so Merke and Modell keep their raw codes.
            ''' </summary>
            Public Shared Function HentFraAutosysregister(server As Iseries.Server) As List(Of SynkBilInfo)
                Dim libName As String = SystemSettings.LibPath & ".BREGAU"""

                Dim returnValue As New List(Of SynkBilInfo)

                ' Only rows whose bkodfb is not 'U' and whose bbevfb is '1' are included, ordered
                ' by registration number.
                Dim sqlText As String = "select bregfb regnr, bmrkfb merke, bmkdfb modell, bmbtfb modellbeskrivelse, bchnfb chassisnr, bmarfb aarsmodell, bfrgfb forstegangreg, bfkufb utvfarge, bbtpfb biltype," &
                                         "bvktfb vekt, btgkfb typegodkjenning, bvolfb motorvolum, bgumfb dekkdim, bgarfb girkode, bathfb drivhjul from " & _
                                         libName & " where bkodfb <> 'U' and bbevfb = '1' order by bregfb asc"

                ' Any exception is caught and discarded, so the caller receives the rows read
                ' before the failure, or an empty list if the query itself failed.
                Try

                    Using command As New iDB2.iDB2Command
                        command.CommandText = sqlText
                        command.Connection = server.Connection

                        Dim r As iDB2.iDB2DataReader = command.ExecuteReader
                        Try

                            Do While r.Read
                                Dim temInfo As New SynkBilInfo
                                With temInfo
                                    .Aarsmodell = r.Item("aarsmodell").ToString.Trim
                                    .Biltype = r.Item("biltype").ToString.Trim
                                    .Chassisnr = r.Item("chassisnr").ToString.Trim
                                    .Dekkdimensjon = r.Item("dekkdim").ToString.Trim
                                    .Drivhjul = r.Item("drivhjul").ToString.Trim
                                    .ForsteGangRegistrert = r.Item("forstegangreg").ToString.Trim
                                    .Girkode = r.Item("girkode").ToString.Trim
                                    .Merke = r.Item("merke").ToString.Trim
                                    .Modell = r.Item("modell").ToString.Trim
                                    .Modellbeskrivelse = r.Item("modellbeskrivelse").ToString.Trim
                                    .Motorvolum = r.Item("motorvolum").ToString.Trim
                                    .Regnr = r.Item("regnr").ToString.Trim
                                    .Typegodkjenningskode = r.Item("typegodkjenning").ToString.Trim
                                    .UtvendigFarge = r.Item("utvfarge").ToString.Trim
                                    .Vekt = r.Item("vekt").ToString.Trim
                                End With

                                returnValue.Add(temInfo)
                            Loop

                        Finally
                            ' Finally closes the reader even when mapping a row throws, before the
                            ' outer Catch discards the exception.
                            r.Close()
                        End Try
                        r = Nothing


                    End Using
                Catch ex As Exception

                End Try

                Return returnValue
            End Function

            Partial Public Class BilregInfo


                ''' <summary>
                ''' One BREG row after HentFraBilregister has mapped it; every value is stored as
                ''' trimmed text, with brand and model already replaced by their BKOD texts where
                ''' available.
                ''' </summary>
                Public Property Regnr As String
                Public Property Merke As String
                Public Property Modell As String
                Public Property Modellbeskrivelse As String
                Public Property Chassisnr As String
                Public Property Aarsmodell As String
                Public Property ForsteGangRegistrert As String
                Public Property UtvendigFarge As String
                Public Property Biltype As String

            End Class


        End Class

    End Class
End Class
