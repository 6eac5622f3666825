' Defines small data holders for car administration and DB2 for i data access for a single car and
' for registration-number lookups. Instance methods on Bil work on the current car through its
' Opplysninger object: Regnr keys the note rows in the BMRK table, and Chassisnr feeds the KID
' calculation. Shared methods look up or change rows in the BREG table, fetch invoice copies and
' read extra Autosys data. Every method except HentEkstraInfo creates its own iDB2Command on the
' caller's server.Connection and disposes it with Using. Table names are built from
' SystemSettings.LibPath and concatenated into the SQL, while values are passed as ? markers,
' bound in the order they are added.
Imports IBM.Data.DB2.iSeries


Partial Public Class Biladministrasjon

    Partial Public Class Admin

        ''' <summary>
        ''' Holds a code and a text that says how an amount is handled; it has no logic, and both
        ''' values are Nothing until assigned.
        ''' </summary>
        Public Class PaaKostSetting
            Public Property Kode As String
            Public Property Belopbehandling As String
        End Class


        ''' <summary>
        ''' Code and name pair whose properties start as empty strings, so readers get "" rather
        ''' than Nothing on an unfilled instance.
        ''' </summary>
        Public Class TrKode
            Public Property Kode As String = ""
            Public Property Navn As String = ""

        End Class

        ''' <summary>
        ''' Car model record where ModId is an Integer but the brand key MrkId is kept as a String;
        ''' callers converting between them must handle that themselves.
        ''' </summary>
        Public Class BilModell
            Public Property ModId As Integer

            Public Property ModTekst As String

            Public Property MrkId As String

            Public Property Biltype As String

            Public Property Modellkode As String

            Public Property Internkode As String

            Public Property Bilkode As String

        End Class

        ''' <summary>
        ''' Code and text row backed by explicit fields initialised to "", so both getters return ""
        ''' until set.
        ''' </summary>
        Public Class ServiceTabellRad
            Private m_Kode As String = ""
            Private m_Text As String = ""

            Public Property Kode() As String
                Get
                    Return m_Kode
                End Get
                Set(ByVal value As String)
                    m_Kode = value
                End Set
            End Property

            Public Property Text() As String
                Get
                    Return m_Text
                End Get
                Set(ByVal value As String)
                    m_Text = value
                End Set
            End Property

        End Class


    End Class


    Partial Public Class Bil
        ''' <summary>
        ''' These three objects are created with every Bil, so the instance methods can read
        ''' Opplysninger.Regnr and Opplysninger.Chassisnr without a null check on the container
        ''' itself.
        ''' </summary>
        Public Opplysninger As New Opplysninger
        Public LagerSekvens As New LagerSekvens
        Public SolgtSekvens As New SolgtSekvens

        ''' <summary>
        ''' Beregner KID for bil basert på serienummer, og eventuelt garanti fakturanummeret
        ''' </summary>
        Public Function BeregneKIDChassis(ByVal kundenr As String, ByVal server As Iseries.Server) As String
            Dim KID As String = ""

            Dim GFaktnr As String

            ' The trimmed chassis number is the source for the six-character number sent to the
            ' program below.
            GFaktnr = Me.Opplysninger.Chassisnr.Trim


            Using cmd As New iDB2Command()

                ' The five ? markers are bound by position, so the Add calls further down must
                ' stay in this order: kode, kundenr, fakturanr, beregnet_kid, returkode.
                cmd.CommandText = "Call ixnera.dap207r(?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim param_fil As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                param_fil.Value = "S"
                param_fil.Direction = ParameterDirection.InputOutput

                Dim param_kunde As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                param_kunde.Value = kundenr
                param_kunde.Direction = ParameterDirection.InputOutput

                Dim param_ordrenr As New iDB2Parameter("fakturanr", iDB2DbType.iDB2Char)
                ' Takes the last six characters, e.g. chassis "WVWZZZ1JZ3W123456" sends "123456";
                ' a chassis number shorter than six characters makes Substring throw
                ' ArgumentOutOfRangeException before the call runs.
                param_ordrenr.Value = GFaktnr.Substring(GFaktnr.Length - 6, 6)
                param_ordrenr.Direction = ParameterDirection.InputOutput

                Dim param_KID As New iDB2Parameter("beregnet_kid", iDB2DbType.iDB2Char)
                ' Sent empty and filled by the called program; it is the only parameter whose
                ' output is read back.
                param_KID.Value = ""
                param_KID.Direction = ParameterDirection.InputOutput

                Dim param_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                param_returkode.Value = "01"
                param_returkode.Direction = ParameterDirection.InputOutput

                With cmd.Parameters
                    .Add(param_fil)
                    .Add(param_kunde)
                    .Add(param_ordrenr)
                    .Add(param_KID)
                    .Add(param_returkode)
                End With

                cmd.ExecuteNonQuery()

                ' The result is the trimmed KID; the return code parameter is not read, so a blank
                ' KID from the program comes back as "".
                KID = param_KID.Value.ToString.Trim

            End Using

            Return KID

        End Function


        ''' <summary>
        ''' Gir en liste av alle merknader på bilen
        ''' </summary>
        Public Function Merknader(ByVal server As Iseries.Server) As List(Of Merknad)
            Dim Merknad As Merknad
            Dim BMRKlib As String

            ' Chr(34) appends a double quote directly after the table name; this same expression
            ' is repeated in each note method.
            BMRKlib = SystemSettings.LibPath + ".BMRK" + Chr(34)

            Dim liste As New List(Of Merknad)

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection

                With cmd
                    ' Rows are ordered by mseqfb, so the list comes back in ascending sequence
                    ' number order, and empty when the car has no notes.
                    .CommandText = "select * from " + BMRKlib + " where mregfb=? order by mseqfb asc"
                    .Parameters.AddWithValue("mregfb", Me.Opplysninger.Regnr)
                End With


                Dim dr As iDB2DataReader
                dr = cmd.ExecuteReader()

                Try
                    While dr.Read = True
                        Merknad = New Merknad


                        ' CStr and CInt convert the column values; a conversion that throws still
                        ' closes the reader through the Finally block.
                        Merknad.Tekst = CStr(dr("manmfb"))
                        Merknad.ID = CInt(dr("mseqfb"))

                        liste.Add(Merknad)

                    End While

                Finally
                    dr.Close()
                End Try
                dr = Nothing
            End Using

            Return liste

        End Function


        ''' <summary>
        ''' Inserts one note for the current Regnr with the given sequence number and text; mkodfb
        ''' is always written as an empty literal, and this method does not work out or check the
        ''' sequence number, so the caller chooses id.
        ''' </summary>
        Public Sub NyMerknad(ByVal txt As String, ByVal id As Integer, ByVal server As Iseries.Server)

            Dim BMRKlib As String
            BMRKlib = SystemSettings.LibPath + ".BMRK" + Chr(34)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection

                With cmd
                    .CommandText = "insert into " + BMRKlib + " (mkodfb,mregfb,mseqfb,manmfb) values ('',?,?,?)"
                    .Parameters.AddWithValue("mregfb", Me.Opplysninger.Regnr)
                    .Parameters.AddWithValue("mseqfb", id)
                    .Parameters.AddWithValue("manmfb", txt)

                End With

                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Replaces the text of the note identified by Regnr and id; when no row matches, the
        ''' update affects nothing and no error is raised here.
        ''' </summary>
        Public Sub EndreMerknad(ByVal txt As String, ByVal id As Integer, ByVal server As Iseries.Server)

            Dim BMRKlib As String
            BMRKlib = SystemSettings.LibPath + ".BMRK" + Chr(34)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection

                With cmd
                    .CommandText = "update " + BMRKlib + " set manmfb=? where mregfb=? and mseqfb=?"
                    ' Parameters are added in the order of the ? markers (text, regnr, sequence),
                    ' which is what binds them, not the names.
                    .Parameters.AddWithValue("manmfb", txt)
                    .Parameters.AddWithValue("mregfb", Me.Opplysninger.Regnr)
                    .Parameters.AddWithValue("mseqfb", id)

                End With

                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the note identified by the current Regnr and id; deleting a sequence number that
        ''' does not exist affects no rows.
        ''' </summary>
        Public Sub SlettMerknad(ByVal id As Integer, ByVal server As Iseries.Server)

            Dim BMRKlib As String
            BMRKlib = SystemSettings.LibPath + ".BMRK" + Chr(34)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection

                With cmd
                    .CommandText = "delete from " + BMRKlib + " where mregfb=? and mseqfb=?"
                    .Parameters.AddWithValue("mregfb", Me.Opplysninger.Regnr)
                    .Parameters.AddWithValue("mseqfb", id)

                End With

                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Hente fakturakopi på bil fra iseriesystem basert på fakturanummer
        ''' </summary>
        Public Shared Function VisFakturakopi(ByVal ordrenr As String, ByVal faktnr As String, ByVal server As Iseries.Server, Optional ByVal ftype As String = "F") As Bilfaktura
            Dim Bilfaktura As New Bilfaktura
            Dim Fakturainnhold As New List(Of Bilfakturalinje)
            Dim Fakturalinje As Bilfakturalinje

            Using cmd As New iDB2Command

                cmd.Connection = server.Connection

                ' With no order number, it is first looked up in BHHD from the invoice number and
                ' invoice type; if no row is found, ordrenr stays "" and the program call below
                ' still runs with it.
                If ordrenr = "" Then
                    Dim hodelib As String
                    hodelib = SystemSettings.LibPath + ".BHHD" + Chr(34)
                    Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                    cmd.CommandText = "select ponrfb from " + hodelib + " where pfnrfb=? and ptypfb=?"
                    ' CDec converts the invoice number, so a non-numeric faktnr throws
                    ' InvalidCastException here.
                    cmd.Parameters.AddWithValue("pfnrfb", CDec(faktnr))
                    cmd.Parameters.AddWithValue("ptypfb", ftype)

                    dr = cmd.ExecuteReader()
                    If dr.Read Then
                        ordrenr = dr("ponrfb").ToString.Trim()
                    End If
                    dr.Close()
                    dr = Nothing
                    ' The same command object is reused for the program call, so the parameters of
                    ' the lookup must be cleared first or they would be bound to the new ?
                    ' markers.
                    cmd.Parameters.Clear()

                End If
                ' The program returns the invoice copy as a result set; each row's LINJE column
                ' becomes one Bilfakturalinje, in the order the rows are read.
                cmd.CommandText = "call ixneRa.dbp014R(?,?)"

                Dim param_ordrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                param_ordrenr.Direction = ParameterDirection.InputOutput
                param_ordrenr.Value = ordrenr
                cmd.Parameters.Add(param_ordrenr)

                Dim param_retur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                param_retur.Direction = ParameterDirection.InputOutput
                param_retur.Value = "01"
                cmd.Parameters.Add(param_retur)

                Dim dr2 As IBM.Data.DB2.iSeries.iDB2DataReader
                dr2 = cmd.ExecuteReader()

                Do While dr2.Read
                    Fakturalinje = New Bilfakturalinje
                    Fakturalinje.Text = dr2("LINJE").ToString

                    Fakturainnhold.Add(Fakturalinje)
                Loop
                dr2.Close()
                dr2 = Nothing

                Bilfaktura.Innhold = Fakturainnhold
                ' Ordrenr is the resolved value, so a caller that passed only faktnr receives the
                ' order number found in BHHD.
                Bilfaktura.Ordrenr = ordrenr

            End Using

            Return Bilfaktura

        End Function

        ''' <summary>
        ''' Returnerer regnr basert på søkebegrep
        ''' </summary>
        Public Shared Function FinnRegnrFraSokebegrep(ByVal sokebegrep As String, ByVal server As RentaTec.Iseries.Server) As RegnrInfoSok
            ' Status is set to "" and never filled by this method; only Regnr carries a result.
            Dim rInfoSok As New RegnrInfoSok
            rInfoSok.Regnr = ""
            rInfoSok.Status = ""
            Using cmd As New iDB2Command

                cmd.CommandText = "call ixneRa.dbp001R(?)"
                cmd.Connection = server.Connection
                Dim param_sokebegrep As New iDB2Parameter("sokebegrep", iDB2DbType.iDB2Char)
                param_sokebegrep.Direction = ParameterDirection.InputOutput
                param_sokebegrep.Value = sokebegrep
                cmd.Parameters.Add(param_sokebegrep)


                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader

                dr = cmd.ExecuteReader()

                ' Only the first row returned by the program is used; with no rows Regnr stays "".
                If dr.Read Then
                    rInfoSok.Regnr = dr("regnr").ToString.Trim
                End If
                dr.Close()
                dr = Nothing

            End Using
            Return rInfoSok
        End Function

        ''' <summary>
        ''' Hent regnr basert på VIN. Tar også med regnr som er avregistrert!
        ''' </summary>
        Public Shared Function FinnRegnr(ByVal VIN As String, ByVal server As Iseries.Server) As RegnrInfoSok
            Dim BREGlib As String
            BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

            Dim rInfoSok As New RegnrInfoSok
            rInfoSok.Regnr = ""
            rInfoSok.Status = ""

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection

                    ' Matches the chassis number exactly as passed, with no Upper or Trim, unlike
                    ' FinnRegnrFraVin, and takes the first matching row; database errors are not
                    ' caught here.
                    .CommandText = "select bkodfb,bregfb from " + BREGlib + " where bchnfb=?"
                    .Parameters.AddWithValue("bchnfb", VIN)
                End With

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                dr = cmd.ExecuteReader()
                If dr.Read Then

                    rInfoSok.Status = dr("bkodfb").ToString.Trim
                    rInfoSok.Regnr = dr("bregfb").ToString.Trim
                End If
                dr.Close()
                dr = Nothing

            End Using

            Return rInfoSok

        End Function

        ''' <summary>
        ''' Utmelder maskinelt regnr
        ''' </summary>
        Public Shared Function UtmeldRegnr(ByVal regnr As String, ByVal server As Iseries.Server) As Boolean
            Dim BREGlib As String
            BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

            Dim success As Boolean = False

            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    Try
                        ' Sets bkodfb to 'U' for the given regnr; success is True whenever the
                        ' statement runs, including when no row matches, and False only when an
                        ' exception is thrown inside the Try.
                        .CommandText = "update " + BREGlib + " set bkodfb='U' where bregfb=?"
                        .Parameters.AddWithValue("bregfb", regnr)
                        .ExecuteNonQuery()
                        success = True

                    Catch ex As Exception
                        success = False
                    End Try
                End With

            End Using

            Return success

        End Function

        ''' <summary>
        ''' Gjenåpne et utmeldt regnr
        ''' </summary>
        Public Shared Function GjeninntaRegnr(ByVal regnr As String, ByVal server As Iseries.Server) As Boolean
            Dim BREGlib As String
            BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

            Dim success As Boolean = False
            Using cmd As New iDB2Command

                With cmd
                    .Connection = server.Connection
                    Try
                        ' Writes an empty bkodfb, the opposite of the 'U' set by UtmeldRegnr, with
                        ' the same success rule.
                        .CommandText = "update " + BREGlib + " set bkodfb='' where bregfb=?"
                        .Parameters.AddWithValue("bregfb", regnr)
                        .ExecuteNonQuery()
                        success = True
                    Catch ex As Exception
                        success = False
                    End Try
                End With

            End Using

            Return success

        End Function

        ''' <summary>
        ''' Hent regnr basert på internt nummer
        ''' </summary>
        Public Shared Function FinnRegnrFraInternnr(ByVal internr As String, ByVal server As Iseries.Server) As RegnrOppslagStatus
            Dim BREGlib As String

            Dim Oppslagstatus As New RegnrOppslagStatus
            ' Starting values: Kode stays "IF" and Regnr "" when no row matches, while any
            ' exception, including a Nothing internr failing on ToUpper, sets Kode to "X", so the
            ' caller can tell the two apart.
            Oppslagstatus.Kode = "IF"
            Oppslagstatus.Regnr = ""

            Try
                BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

                Using cmd As New iDB2Command

                    With cmd
                        .CommandText = "select bkodfb,bregfb from " + BREGlib + " where upper(binrfb)=?"
                        ' Both sides are compared in upper case, and the input is also trimmed,
                        ' e.g. " ab12 " searches for "AB12".
                        .Parameters.AddWithValue("binrfb", internr.ToUpper.Trim)
                        .Connection = server.Connection

                        Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                        dr = cmd.ExecuteReader()
                        If dr.Read Then
                            Oppslagstatus.Kode = dr("bkodfb").ToString.Trim
                            Oppslagstatus.Regnr = dr("bregfb").ToString.Trim
                        End If
                        dr.Close()
                        dr = Nothing

                    End With
                End Using
            Catch ex As Exception
                Oppslagstatus.Kode = "X"
            End Try
            Return Oppslagstatus

        End Function


        Public Shared Function FinnRegnrFraVinEllerInternnr(ByVal sokestring As String, ByVal server As Iseries.Server) As RegnrOppslagStatus
            Dim BREGlib As String

            Dim Oppslagstatus As New RegnrOppslagStatus
            Oppslagstatus.Kode = "IF"
            Oppslagstatus.Regnr = ""

            Try
                BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

                Using cmd As New iDB2Command

                    With cmd
                        ' One value is tested against both the chassis and the internal number
                        ' columns; if several rows match, only the first row read is used, and the
                        ' query has no ORDER BY to decide which one that is.
                        .CommandText = "select bkodfb,bregfb from " + BREGlib + " where upper(bchnfb)=? or upper(binrfb)=?"
                        .Parameters.AddWithValue("bchnfb", sokestring.ToUpper.Trim)
                        .Parameters.AddWithValue("binrfb", sokestring.ToUpper.Trim)
                        .Connection = server.Connection

                        Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                        dr = cmd.ExecuteReader()
                        If dr.Read Then
                            Oppslagstatus.Kode = dr("bkodfb").ToString.Trim
                            Oppslagstatus.Regnr = dr("bregfb").ToString.Trim

                        End If
                        dr.Close()
                        dr = Nothing

                    End With
                End Using
            Catch ex As Exception
                Oppslagstatus.Kode = "X"
            End Try
            Return Oppslagstatus

        End Function

        ''' <summary>
        ''' Hent regnr basert på VIN
        ''' </summary>
        Public Shared Function FinnRegnrFraVin(ByVal vin As String, ByVal server As Iseries.Server) As RegnrOppslagStatus
            Dim fantRegnr As Boolean = False
            Dim BREGlib As String

            Dim Oppslagstatus As New RegnrOppslagStatus
            Oppslagstatus.Kode = "IF"
            Oppslagstatus.Regnr = ""

            Try
                BREGlib = SystemSettings.LibPath + ".BREG" + Chr(34)

                Using cmd As New iDB2Command

                    With cmd
                        ' Case-insensitive, trimmed chassis match with the same "IF" and "X" Kode
                        ' rules as FinnRegnrFraInternnr.
                        .CommandText = "select bkodfb,bregfb from " + BREGlib + " where upper(bchnfb)=?"
                        .Parameters.AddWithValue("bchnfb", vin.ToUpper.Trim)
                        .Connection = server.Connection

                        Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader
                        dr = cmd.ExecuteReader()
                        If dr.Read Then
                            Oppslagstatus.Kode = dr("bkodfb").ToString.Trim
                            Oppslagstatus.Regnr = dr("bregfb").ToString.Trim
                            fantRegnr = True
                        End If
                        dr.Close()
                        dr = Nothing

                    End With
                End Using
            Catch ex As Exception
                Oppslagstatus.Kode = "X"
            End Try
            Return Oppslagstatus

        End Function

        ''' <summary>
        ''' Henter ekstra Autosys-informasjon for regnr
        ''' </summary>
        Public Shared Function HentEkstraAutosysData(ByVal regnr As String, ByVal server As Iseries.Server) As Ekstrainfo
            Dim ekstraInfo As New Ekstrainfo
            ' Data comes from RentaTec.AutoSys.IxneRays.HentAutoSysData; each string field is
            ' trimmed on the way into Ekstrainfo.
            Dim data = RentaTec.AutoSys.IxneRays.HentAutoSysData(regnr, server)
            With ekstraInfo
                .Motorytelse = data.Motorytelse.Trim
                .Slagvolum = data.Slagvolum.Trim
                .Drivstoffkode = data.Drivstoffkode.Trim
                .Drivstoff = data.Drivstoff.Trim
                .Lengde = data.Lengde.Trim
                .Bredde = data.Bredde.Trim
                .Totalvekt = data.Totalvekt.Trim
                .Egenvekt = data.Egenvekt.Trim
                .Varianten = data.Variant_.Trim
                .Versjon = data.Versjon.Trim
                .BruktimportertKode = data.Bruktimportert.Trim
                ' Bruktimportert2 is copied as is, without Trim, unlike the other fields.
                .Bruktimportert = data.Bruktimportert2
                .AvregistrertDato = data.AvregDato.Trim
                .Co2Utslipp = data.Co2Utslipp.Trim
                .RammeKarosseri = data.Rammekarosseri.Trim
                .Omdreininger = data.Omdreininger.Trim
                .Sitteplasser = data.SitteplasserTotalt.Trim
                ' ForsteRegDato is filled here only; HentEkstraInfo below leaves it unset.
                .ForsteRegDato = data.ForsteRegdatoNorge.Trim
            End With

            Return ekstraInfo
        End Function


        Public Shared Function HentEkstraInfo(ByVal regnr As String) As Ekstrainfo
            Dim ekstrainfo As New Ekstrainfo

            ' Opens its own connection instead of one from Iseries.Server, with the connection
            ' string of the appSetting autosysconnstr. A failed Open, or no such setting, returns an
            ' empty Ekstrainfo, the same as a regnr with no row. Errors after Open are not caught.
            Using connection As New iDB2Connection()
                connection.ConnectionString = If(Configuration.ConfigurationManager.AppSettings("autosysconnstr"), "")

                Try
                    connection.Open()
                Catch ex As Exception
                    Return ekstrainfo
                End Try

                Using cmd As New iDB2Command
                    cmd.Connection = connection

                    ' Each column gets an alias, and the reader below looks values up by these
                    ' aliases, so a renamed alias must be renamed in the matching dr(...) call
                    ' too; the schema is fixed here rather than taken from SystemSettings.LibPath.
                    cmd.CommandText = "select " _
                        & "TOTMYT motorytelse, " _
                        & "TOTSVO slagvolum, " _
                        & "TOTDSK drivstoffkode, " _
                        & "TOTDST drivstoff, " _
                        & "TOTLEN lengde, " _
                        & "TOTBRE bredde, " _
                        & "TOTTVK totalvekt, " _
                        & "TOTEVK egenvekt, " _
                        & "TOTVAT variant, " _
                        & "TOTVER versjon, " _
                        & "TOTBIM bruktimportkode, " _
                        & "TOTBIT bruktimportert, " _
                        & "TOTARD avregistrertdato, " _
                        & "TOTCO2 co2utslipp, " _
                        & "TOTRKA rammekarosseri, " _
                        & "TOTOMD omdreininger, " _
                        & "TOTSPT sitteplasser " _
                    & "from IXNERA_F.AUTSYSTOT where TOTREG=?"
                    cmd.Parameters.AddWithValue("regnr", regnr)

                    Dim dr As iDB2DataReader
                    dr = cmd.ExecuteReader()

                    ' Only the first row is read; when no row matches the regnr, every property
                    ' keeps the Ekstrainfo default.
                    If dr.Read Then
                        With ekstrainfo
                            .Motorytelse = dr("motorytelse").ToString.Trim
                            .Slagvolum = dr("slagvolum").ToString.Trim
                            .Drivstoffkode = dr("drivstoffkode").ToString.Trim
                            .Drivstoff = dr("drivstoff").ToString.Trim
                            .Lengde = dr("lengde").ToString.Trim
                            .Bredde = dr("bredde").ToString.Trim
                            .Totalvekt = dr("totalvekt").ToString.Trim
                            .Egenvekt = dr("egenvekt").ToString.Trim
                            .Varianten = dr("variant").ToString.Trim
                            .Versjon = dr("versjon").ToString.Trim
                            .BruktimportertKode = dr("bruktimportkode").ToString.Trim
                            .Bruktimportert = dr("bruktimportert").ToString.Trim
                            .AvregistrertDato = dr("avregistrertdato").ToString.Trim
                            .Co2Utslipp = dr("co2utslipp").ToString.Trim
                            .RammeKarosseri = dr("rammekarosseri").ToString.Trim
                            .Omdreininger = dr("omdreininger").ToString.Trim
                            .Sitteplasser = dr("sitteplasser").ToString.Trim
                        End With

                    End If
                    dr.Close()
                    dr = Nothing

                End Using
                ' Closes the connection explicitly before the Using block disposes it.
                connection.Close()

            End Using


            Return ekstrainfo


        End Function

    End Class


End Class
