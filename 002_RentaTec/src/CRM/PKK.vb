' Reads, saves and runs the selection and pick setup for the ixneRa programs on the IBM i server,
' and reads the batch run status and the list of due vehicles. Each method builds its own
' iDB2Command as a CALL with positional VarChar parameters on the connection of the Server passed
' in, so no state is kept between calls. The parameters are InputOutput, so the program's answers
' come back in the same parameters and are read after ExecuteNonQuery, usually trimmed. The usual
' flow is HentPkkUtvelgelseKriterier to load the stored criteria, then KjorPkkUtvelgelseKriterier
' to save edited criteria, which calls StartPkkUtplukk only when the program answers "00".
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries
Namespace CRM
''' <summary>
''' Groups the calls to the ixneRa programs that read and save the selection criteria, read and
''' start the pick, update customers, list due vehicles and read the batch run status. Every call
''' runs on the connection of the Server passed in.
''' </summary>
Public Class PKK
    ''' <summary>
    ''' Holds one status row from the run status program, each property being the trimmed text of
    ''' the column with the same name.
    ''' </summary>
    Public Class KjorStatus
            Public Property Rutine() As String
            Public Property Tekst() As String
            Public Property DatoStartet() As String
            Public Property KlokkenStartet() As String
            Public Property DatoFerdig() As String
            Public Property KlokkenFerdig() As String
            Public Property BrukerID() As String
            Public Property Status() As String
        End Class
        ''' <summary>
        ''' Carries the selection criteria in the order the dtp307r parameters expect, all as
        ''' strings, whether they hold codes, counts or limits.
        ''' </summary>
        Public Class PkkUtvelgelseKriterier
        ''' <summary>
        ''' Set by HentPkkUtvelgelseKriterier to True only when the program returns kode "00", so a
        ''' False value means the other properties may be empty rather than stored criteria.
        ''' </summary>
        Public Property HarData As Boolean = False

        Public Property BilmerkeFra() As String
        Public Property BilmerkeTil() As String
        Public Property BilmodellFra() As String
        Public Property BilmodellTil() As String
        Public Property Bilstatus01() As String
        Public Property Bilstatus02() As String
        Public Property Bilstatus03() As String
        Public Property Bilstatus04() As String
        Public Property Bilstatus05() As String
        Public Property KlassifiseringskodeFra() As String
        Public Property KlassifiseringskodeTil() As String
        Public Property AntallMndTilInnkalling() As String
        Public Property Postnr01Fra() As String
        Public Property Postnr01Til() As String
        Public Property Postnr02Fra() As String
        Public Property Postnr02Til() As String
        Public Property Postnr03Fra() As String
        Public Property Postnr03Til() As String
        Public Property Postnr04Fra() As String
        Public Property Postnr04Til() As String
        Public Property Postnr05Fra() As String
        Public Property Postnr05Til() As String
        Public Property Postnr06Fra() As String
        Public Property Postnr06Til() As String
        Public Property Postnr07Fra() As String
        Public Property Postnr07Til() As String
        Public Property Postnr08Fra() As String
        Public Property Postnr08Til() As String
        Public Property Postnr09Fra() As String
        Public Property Postnr09Til() As String
        Public Property Postnr10Fra() As String
        Public Property Postnr10Til() As String
        Public Property MaksBeregnetKmstand() As String
        Public Property MaksMndSidenSisteVerkstedbesok() As String
    End Class
    ''' <summary>
    ''' Carries the pick choices that dtp308r returns, in the same order as its first six
    ''' parameters.
    ''' </summary>
    Public Class UtplukkValg
        Public Property SkjermId() As String
        Public Property Utskriftskode() As String
        Public Property Epost() As String
        Public Property EpostAdresse() As String
        Public Property FormularListe() As String
        Public Property SkriverId() As String
    End Class

    ''' <summary>
    ''' Shared, unlike the other methods, and returns the status from the rows that dap002r yields
    ''' rather than from its output parameters.
    ''' </summary>
    Public Shared Function CheckKjorStatus(ByVal qslib As String, ByVal prefix As String, ByVal server As Server) As KjorStatus
        Dim ks As New KjorStatus
        Using cmd As New iDB2Command
            ' The four markers match the four parameters added below, in the order they are added,
            ' because the call binds by position.
            cmd.CommandText = "Call ixnera.dap002r(?,?,?,?)"

            Dim rutine As New iDB2Parameter("rutine", iDB2DbType.iDB2VarChar)
            rutine.Direction = ParameterDirection.InputOutput
            ' The routine value sent is fixed, so only qslib and prefix vary from call to call.
            rutine.Value = "DGH230"

            Dim [lib] As New iDB2Parameter("libr", iDB2DbType.iDB2VarChar)
            [lib].Direction = ParameterDirection.InputOutput
            [lib].Value = qslib

            Dim prefix_ As New iDB2Parameter("prefix", iDB2DbType.iDB2VarChar)
            prefix_.Direction = ParameterDirection.InputOutput
            prefix_.Value = prefix

            Dim retur As New iDB2Parameter("retur", iDB2DbType.iDB2VarChar)
            retur.Direction = ParameterDirection.InputOutput
            ' Sent empty, and its returned value is never read; the status comes only from the
            ' result rows.
            retur.Value = ""

            With cmd.Parameters
                .Add(rutine)
                .Add([lib])
                .Add(prefix_)
                .Add(retur)
            End With
            ' The connection is taken from the Server as it is; this method neither opens nor
            ' closes it.
            cmd.Connection = server.Connection
            Dim re As iDB2DataReader = cmd.ExecuteReader
            ' Each row overwrites the same KjorStatus, so with several rows the last one wins, and
            ' with no rows every property stays Nothing.
            Do While re.Read
                With ks
                    .Rutine = re("RUTINE").ToString.Trim
                    .Tekst = re("TEKST").ToString.Trim
                    .DatoStartet = re("DATOSTARTET").ToString.Trim
                    .KlokkenStartet = re("KLOKKENSTARTET").ToString.Trim
                    .DatoFerdig = re("DATOFERDIG").ToString.Trim
                    .KlokkenFerdig = re("KLOKKENFERDIG").ToString.Trim
                    .BrukerID = re("BRUKERID").ToString.Trim
                    .Status = re("STATUS").ToString.Trim
                End With
            Loop
            ' The reader is closed before End Using disposes the command.
            re.Close()
            re = Nothing
        End Using
        Return ks
    End Function
    ''' <summary>
    ''' Saves the criteria in puk and, when the program accepts them, starts the pick; uv is only
    ''' used if that happens.
    ''' </summary>
    Public Sub KjorPkkUtvelgelseKriterier(ByVal puk As PkkUtvelgelseKriterier, ByVal uv As UtplukkValg, ByVal server As Server)
        Using cmd As New iDB2Command
            ' Thirty-five markers: thirty-four criteria values followed by kode, matching
            ' HentPkkUtvelgelseKriterier so the same program reads and saves.
            cmd.CommandText = "call ixneRa.dtp307r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection


            ' Each criterion goes straight from its puk property with no checks or trimming, so
            ' any format rule is left to the program.
            Dim bilmerkefra As New iDB2Parameter("bilmerkefra", iDB2DbType.iDB2VarChar)
            bilmerkefra.Direction = ParameterDirection.InputOutput
            bilmerkefra.Value = puk.BilmerkeFra

            Dim bilmerketil As New iDB2Parameter("bilmerketil", iDB2DbType.iDB2VarChar)
            bilmerketil.Direction = ParameterDirection.InputOutput
            bilmerketil.Value = puk.BilmerkeTil

            Dim bilmodellfra As New iDB2Parameter("bilmodellfra", iDB2DbType.iDB2VarChar)
            bilmodellfra.Direction = ParameterDirection.InputOutput
            bilmodellfra.Value = puk.BilmodellFra

            Dim bilmodelltil As New iDB2Parameter("bilmodelltil", iDB2DbType.iDB2VarChar)
            bilmodelltil.Direction = ParameterDirection.InputOutput
            bilmodelltil.Value = puk.BilmodellTil

            Dim bilstatus01 As New iDB2Parameter("bilstatus01", iDB2DbType.iDB2VarChar)
            bilstatus01.Direction = ParameterDirection.InputOutput
            bilstatus01.Value = puk.Bilstatus01

            Dim bilstatus02 As New iDB2Parameter("bilstatus02", iDB2DbType.iDB2VarChar)
            bilstatus02.Direction = ParameterDirection.InputOutput
            bilstatus02.Value = puk.Bilstatus02

            Dim bilstatus03 As New iDB2Parameter("bilstatus03", iDB2DbType.iDB2VarChar)
            bilstatus03.Direction = ParameterDirection.InputOutput
            bilstatus03.Value = puk.Bilstatus03

            Dim bilstatus04 As New iDB2Parameter("bilstatus04", iDB2DbType.iDB2VarChar)
            bilstatus04.Direction = ParameterDirection.InputOutput
            bilstatus04.Value = puk.Bilstatus04

            Dim bilstatus05 As New iDB2Parameter("bilstatus05", iDB2DbType.iDB2VarChar)
            bilstatus05.Direction = ParameterDirection.InputOutput
            bilstatus05.Value = puk.Bilstatus05

            Dim klassifiseringfra As New iDB2Parameter("klassifiseringfra", iDB2DbType.iDB2VarChar)
            klassifiseringfra.Direction = ParameterDirection.InputOutput
            klassifiseringfra.Value = puk.KlassifiseringskodeFra

            Dim klassifiseringtil As New iDB2Parameter("klassifiseringtil", iDB2DbType.iDB2VarChar)
            klassifiseringtil.Direction = ParameterDirection.InputOutput
            klassifiseringtil.Value = puk.KlassifiseringskodeTil

            Dim antallMndTilInnkalling As New iDB2Parameter("antallMndTilInnkalling", iDB2DbType.iDB2VarChar)
            antallMndTilInnkalling.Direction = ParameterDirection.InputOutput
            antallMndTilInnkalling.Value = puk.AntallMndTilInnkalling

            Dim postnr01fra As New iDB2Parameter("postnr01fra", iDB2DbType.iDB2VarChar)
            postnr01fra.Direction = ParameterDirection.InputOutput
            postnr01fra.Value = puk.Postnr01Fra

            Dim postnr01til As New iDB2Parameter("postnr01til", iDB2DbType.iDB2VarChar)
            postnr01til.Direction = ParameterDirection.InputOutput
            postnr01til.Value = puk.Postnr01Til

            Dim postnr02fra As New iDB2Parameter("postnr02fra", iDB2DbType.iDB2VarChar)
            postnr02fra.Direction = ParameterDirection.InputOutput
            postnr02fra.Value = puk.Postnr02Fra

            Dim postnr02til As New iDB2Parameter("postnr02til", iDB2DbType.iDB2VarChar)
            postnr02til.Direction = ParameterDirection.InputOutput
            postnr02til.Value = puk.Postnr02Til

            Dim postnr03fra As New iDB2Parameter("postnr03fra", iDB2DbType.iDB2VarChar)
            postnr03fra.Direction = ParameterDirection.InputOutput
            postnr03fra.Value = puk.Postnr03Fra

            Dim postnr03til As New iDB2Parameter("postnr03til", iDB2DbType.iDB2VarChar)
            postnr03til.Direction = ParameterDirection.InputOutput
            postnr03til.Value = puk.Postnr03Til

            Dim postnr04fra As New iDB2Parameter("postnr04fra", iDB2DbType.iDB2VarChar)
            postnr04fra.Direction = ParameterDirection.InputOutput
            postnr04fra.Value = puk.Postnr04Fra

            Dim postnr04til As New iDB2Parameter("postnr04til", iDB2DbType.iDB2VarChar)
            postnr04til.Direction = ParameterDirection.InputOutput
            postnr04til.Value = puk.Postnr04Til

            Dim postnr05fra As New iDB2Parameter("postnr05fra", iDB2DbType.iDB2VarChar)
            postnr05fra.Direction = ParameterDirection.InputOutput
            postnr05fra.Value = puk.Postnr05Fra

            Dim postnr05til As New iDB2Parameter("postnr05til", iDB2DbType.iDB2VarChar)
            postnr05til.Direction = ParameterDirection.InputOutput
            postnr05til.Value = puk.Postnr05Til

            Dim postnr06fra As New iDB2Parameter("postnr06fra", iDB2DbType.iDB2VarChar)
            postnr06fra.Direction = ParameterDirection.InputOutput
            postnr06fra.Value = puk.Postnr06Fra

            Dim postnr06til As New iDB2Parameter("postnr06til", iDB2DbType.iDB2VarChar)
            postnr06til.Direction = ParameterDirection.InputOutput
            postnr06til.Value = puk.Postnr06Til

            Dim postnr07fra As New iDB2Parameter("postnr07fra", iDB2DbType.iDB2VarChar)
            postnr07fra.Direction = ParameterDirection.InputOutput
            postnr07fra.Value = puk.Postnr07Fra

            Dim postnr07til As New iDB2Parameter("postnr07til", iDB2DbType.iDB2VarChar)
            postnr07til.Direction = ParameterDirection.InputOutput
            postnr07til.Value = puk.Postnr07Til

            Dim postnr08fra As New iDB2Parameter("postnr08fra", iDB2DbType.iDB2VarChar)
            postnr08fra.Direction = ParameterDirection.InputOutput
            postnr08fra.Value = puk.Postnr08Fra

            Dim postnr08til As New iDB2Parameter("postnr08til", iDB2DbType.iDB2VarChar)
            postnr08til.Direction = ParameterDirection.InputOutput
            postnr08til.Value = puk.Postnr08Til

            Dim postnr09fra As New iDB2Parameter("postnr09fra", iDB2DbType.iDB2VarChar)
            postnr09fra.Direction = ParameterDirection.InputOutput
            postnr09fra.Value = puk.Postnr09Fra

            Dim postnr09til As New iDB2Parameter("postnr09til", iDB2DbType.iDB2VarChar)
            postnr09til.Direction = ParameterDirection.InputOutput
            postnr09til.Value = puk.Postnr09Til

            Dim postnr10fra As New iDB2Parameter("postnr10fra", iDB2DbType.iDB2VarChar)
            postnr10fra.Direction = ParameterDirection.InputOutput
            postnr10fra.Value = puk.Postnr10Fra

            Dim postnr10til As New iDB2Parameter("postnr10til", iDB2DbType.iDB2VarChar)
            postnr10til.Direction = ParameterDirection.InputOutput
            postnr10til.Value = puk.Postnr10Til

            Dim maksBeregnetKmstand As New iDB2Parameter("maksBeregnetKmstand", iDB2DbType.iDB2VarChar)
            maksBeregnetKmstand.Direction = ParameterDirection.InputOutput
            maksBeregnetKmstand.Value = puk.MaksBeregnetKmstand

            ' The parameter name differs slightly from the property name, but only the position in
            ' the list matters to the call.
            Dim MaksMndSidenSistVerkstedbesok As New iDB2Parameter("MaksMndSidenSistVerkstedbesok", iDB2DbType.iDB2VarChar)
            MaksMndSidenSistVerkstedbesok.Direction = ParameterDirection.InputOutput
            MaksMndSidenSistVerkstedbesok.Value = puk.MaksMndSidenSisteVerkstedbesok

            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            kode.Direction = ParameterDirection.InputOutput
            ' Kode "21" tells the program to save, where "01" is what HentPkkUtvelgelseKriterier
            ' sends to read; the program writes its answer back into this same parameter.
            kode.Value = "21"

            ' The Add order must match the order of the program's parameters; swapping two lines
            ' would store one criterion in the other's field without any error.
            With cmd.Parameters
                .Add(bilmerkefra)
                .Add(bilmerketil)
                .Add(bilmodellfra)
                .Add(bilmodelltil)
                .Add(bilstatus01)
                .Add(bilstatus02)
                .Add(bilstatus03)
                .Add(bilstatus04)
                .Add(bilstatus05)
                .Add(klassifiseringfra)
                .Add(klassifiseringtil)
                .Add(antallMndTilInnkalling)
                .Add(postnr01fra)
                .Add(postnr01til)
                .Add(postnr02fra)
                .Add(postnr02til)
                .Add(postnr03fra)
                .Add(postnr03til)
                .Add(postnr04fra)
                .Add(postnr04til)
                .Add(postnr05fra)
                .Add(postnr05til)
                .Add(postnr06fra)
                .Add(postnr06til)
                .Add(postnr07fra)
                .Add(postnr07til)
                .Add(postnr08fra)
                .Add(postnr08til)
                .Add(postnr09fra)
                .Add(postnr09til)
                .Add(postnr10fra)
                .Add(postnr10til)
                .Add(maksBeregnetKmstand)
                .Add(MaksMndSidenSistVerkstedbesok)
                .Add(kode)
            End With

            ' Because every parameter is InputOutput, after this call kode holds the program's
            ' return code instead of "21".
            cmd.ExecuteNonQuery()

            ' Only a return of "00" starts the pick; with any other code the method returns
            ' normally, so the caller sees no difference between the two outcomes.
            If kode.Value.ToString.Trim = "00" Then
                StartPkkUtplukk(uv, server)
            End If

        End Using

    End Sub



    ''' <summary>
    ''' Reads the stored pick choices and then sends them back with the output choices from uv and
    ''' kode "06", in two calls on one command.
    ''' </summary>
    Public Sub StartPkkUtplukk(ByVal uv As UtplukkValg, ByVal server As Server)
        Using cmd As New iDB2Command
            ' The same program and parameter list as HentPkkUtplukkValg, so the first call below
            ' is the same read that method does.
            cmd.CommandText = "call ixneRa.dtp308r(?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim skjermid As New iDB2Parameter("skjerm_id", iDB2DbType.iDB2VarChar)
            skjermid.Direction = ParameterDirection.InputOutput
            ' All six choice parameters start empty so that the read call fills them with the
            ' stored values.
            skjermid.Value = ""

            Dim utskriftskode As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2VarChar)
            utskriftskode.Direction = ParameterDirection.InputOutput
            utskriftskode.Value = ""

            Dim epost As New iDB2Parameter("epost", iDB2DbType.iDB2VarChar)
            epost.Direction = ParameterDirection.InputOutput
            epost.Value = ""

            Dim epostadresse As New iDB2Parameter("epostadresse", iDB2DbType.iDB2VarChar)
            epostadresse.Direction = ParameterDirection.InputOutput
            epostadresse.Value = ""

            Dim formularliste As New iDB2Parameter("formular_list", iDB2DbType.iDB2VarChar)
            formularliste.Direction = ParameterDirection.InputOutput
            formularliste.Value = ""

            Dim skriverid As New iDB2Parameter("skriver_id", iDB2DbType.iDB2VarChar)
            skriverid.Direction = ParameterDirection.InputOutput
            skriverid.Value = ""

            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            kode.Direction = ParameterDirection.InputOutput
            ' Kode "01" makes the first call a read.
            kode.Value = "01"

            With cmd.Parameters
                .Add(skjermid)
                .Add(utskriftskode)
                .Add(epost)
                .Add(epostadresse)
                .Add(formularliste)
                .Add(skriverid)
                .Add(kode)
            End With
            ' After this call the parameters hold what the program returned, and those values are
            ' what the second call sends for every field not set below.
            cmd.ExecuteNonQuery()

            ' Only the print code and the e-mail flag are always taken from uv; screen id, form
            ' list and printer id stay as returned by the read.
            utskriftskode.Value = uv.Utskriftskode
            epost.Value = uv.Epost
            ' The address from uv is sent only when the flag is "J"; otherwise the address
            ' returned by the read is sent back unchanged.
            If uv.Epost = "J" Then
                epostadresse.Value = uv.EpostAdresse
            End If
            ' Kode "06" makes the second call on the same parameters the one that runs the pick.
            kode.Value = "06"

            ' The kode returned by this call is not checked, so a refusal by the program does not
            ' reach the caller.
            cmd.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>
    ''' Calls dtp261r with kode "06" as its only parameter; nothing is read back.
    ''' </summary>
    Public Sub UpdatePkkCustomers(ByVal server As Server)
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp261r(?)"
            cmd.Connection = server.Connection

            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            ' Setting Value before Direction has no effect on the call; both are in place before
            ' execution.
            kode.Value = "06"
            kode.Direction = ParameterDirection.InputOutput

            cmd.Parameters.Add(kode)
            ' The kode the program returns is ignored, so this method gives no result and raises
            ' only if the call itself fails.
            cmd.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>
    ''' Lists the vehicles for one classification code, with owner details. An exception from the
    ''' call itself or from a badly formed row reaches the caller; the reader is closed first.
    ''' </summary>
    Public Function GetPkkList(ByVal classcode As String, ByVal server As Server) As List(Of PKK_Regnr)
        ' Returned empty, not Nothing, when the program yields no rows.
        Dim pkkrl As New List(Of PKK_Regnr)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp052r(?)"

                ' The class code is passed through untrimmed and unchecked.
                Dim klass As New iDB2Parameter("klass", iDB2DbType.iDB2VarChar)
                klass.Direction = ParameterDirection.InputOutput
                klass.Value = classcode

                .Parameters.Add(klass)

                ' Declared outside the Try so the Finally block can close it if ExecuteReader or a
                ' row fails.
                Dim re As iDB2DataReader = Nothing
                Try
                    re = .ExecuteReader
                    Do While re.Read
                        Dim pkki As New PKK_Regnr
                        With pkki
                            ' Columns are read by position, so the program's result set must keep
                            ' this column order; a name change in the result set has no effect
                            ' here.
                            .Regnr = re(0).ToString
                            .Custnr = re(1).ToString
                            .PkkDate = re(2).ToString
                            ' Only an 8-character date is reformatted, from YYYYMMDD to
                            ' DD/MM/YYYY; for example "20240315" becomes "15/03/2024". Any other
                            ' length is kept as the raw text.
                            If .PkkDate.Trim.Length = 8 Then
                                .PkkDate = .PkkDate.Substring(6, 2) & "/" & .PkkDate.Substring(4, 2) & "/" & .PkkDate.Substring(0, 4)
                            End If
                            .Classification = re(3).ToString
                            .Name = re(4).ToString
                            .Address1 = re(5).ToString
                            .Address2 = re(6).ToString
                            .Postadr = re(7).ToString
                            .Cellphone = re(8).ToString
                            .Brand = re(9).ToString
                            .Modell = re(10).ToString
                            ' The first registration date and year model are kept as raw text with
                            ' no reformatting.
                            .FirstRegDate = re(11).ToString
                            .YearModell = re(12).ToString
                            ' The versions are compared as strings, which orders zero-padded
                            ' five-character values like numbers: "02010" passes and "01900" does
                            ' not. Below that version these three properties keep their default
                            ' values.
                            If SystemSettings.i5_wg_version >= "01950" Then
                                ' Poststed is read from column 7, the same column as Postadr.
                                .Poststed = re(7).ToString
                                .Postnr = re(13).ToString
                                .Land = re(14).ToString
                            End If

                            ' Columns 15 to 17 are read whatever the version is. So the result set
                            ' must always reach column 17, or the row throws.
                            .Samtykke = re(15).ToString.Trim
                            ' Samtykke and Reservasjonskode are trimmed, unlike the name and
                            ' address columns above, which keep any padding.
                            .Reservasjonskode = re(16).ToString.Trim
                            Dim temp As String = re(17).ToString.Trim
                            ' A value of "0" means there is no workshop visit, so the property is
                            ' left empty instead of being formatted as a date.
                            If temp = "0" Then
                                .SistVerkstedBesok = ""
                            Else
                                Dim r As String = temp
                                ' Any other value is taken as YYYYMMDD and shown as DD/MM/YYYY. A
                                ' value shorter than 8 characters throws in Substring.
                                Dim aar As String = r.Substring(0, 4)
                                Dim mnd As String = r.Substring(4, 2)
                                Dim dag As String = r.Substring(6, 2)
                                ' For example "20230115" becomes "15/01/2023".
                                .SistVerkstedBesok = dag & "/" & mnd & "/" & aar
                            End If
                        End With
                        ' One PKK_Regnr is added for each row, in the order the program returns
                        ' them, with no filtering.
                        pkkrl.Add(pkki)
                    Loop
                    ' Setting re to Nothing after closing it stops the Finally block from closing
                    ' it a second time on the normal path.
                    re.Close()
                    re = Nothing
                Finally
                    ' Reached with a live reader only when an exception left the loop early; the
                    ' exception still reaches the caller after this.
                    If re IsNot Nothing Then re.Close()
                End Try


            End With


        End Using
        ' The list is returned only after the command is disposed; an exception means nothing is
        ' returned.
        Return pkkrl

    End Function

    ''' <summary>
    ''' Reads the stored pick choices by calling dtp308r with kode "01" and every other parameter
    ''' empty.
    ''' </summary>
    Public Function HentPkkUtplukkValg(ByVal server As Server) As UtplukkValg
        Dim uv As New UtplukkValg
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp308r(?,?,?,?,?,?,?)"

            cmd.Connection = server.Connection

            Dim Skjerm_Id As New iDB2Parameter("skjerm_id", iDB2DbType.iDB2VarChar)
            Skjerm_Id.Direction = ParameterDirection.InputOutput
            Skjerm_Id.Value = ""

            Dim Utskriftskode As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2VarChar)
            Utskriftskode.Direction = ParameterDirection.InputOutput
            Utskriftskode.Value = ""

            Dim epost As New iDB2Parameter("epost", iDB2DbType.iDB2VarChar)
            epost.Direction = ParameterDirection.InputOutput
            epost.Value = ""

            Dim epost_adresse As New iDB2Parameter("epostadresse", iDB2DbType.iDB2VarChar)
            epost_adresse.Direction = ParameterDirection.InputOutput
            epost_adresse.Value = ""

            Dim formular_list As New iDB2Parameter("formular_list", iDB2DbType.iDB2VarChar)
            formular_list.Direction = ParameterDirection.InputOutput
            formular_list.Value = ""

            Dim skriver_id As New iDB2Parameter("skriver_id", iDB2DbType.iDB2VarChar)
            skriver_id.Direction = ParameterDirection.InputOutput
            skriver_id.Value = ""

            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            kode.Direction = ParameterDirection.InputOutput
            ' The same read code StartPkkUtplukk uses for its first call.
            kode.Value = "01"

            With cmd.Parameters
                .Add(Skjerm_Id)
                .Add(Utskriftskode)
                .Add(epost)
                .Add(epost_adresse)
                .Add(formular_list)
                .Add(skriver_id)
                .Add(kode)
            End With

            ' The returned kode is not checked here, so a failed read gives an object with
            ' whatever the parameters hold, possibly all empty strings.
            cmd.ExecuteNonQuery()

            With uv
                ' Every returned value is trimmed, so padding from fixed-length fields on the
                ' server side does not reach the caller.
                .SkjermId = Skjerm_Id.Value.ToString.Trim
                .Utskriftskode = Utskriftskode.Value.ToString.Trim
                .Epost = epost.Value.ToString.Trim
                .EpostAdresse = epost_adresse.Value.ToString.Trim
                .FormularListe = formular_list.Value.ToString.Trim
                .SkriverId = skriver_id.Value.ToString.Trim
            End With
        End Using
        Return uv
    End Function

    ''' <summary>
    ''' Reads the stored criteria into a new object and uses the returned kode to tell whether any
    ''' were found.
    ''' </summary>
    Public Function HentPkkUtvelgelseKriterier(ByVal server As Server) As PkkUtvelgelseKriterier
        Dim puk As New PkkUtvelgelseKriterier
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp307r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim bilmerkefra As New iDB2Parameter("bilmerkefra", iDB2DbType.iDB2VarChar)
            bilmerkefra.Direction = ParameterDirection.InputOutput
            ' Every criterion is sent empty so the program can fill it; these are the same
            ' positions KjorPkkUtvelgelseKriterier uses to save.
            bilmerkefra.Value = ""

            Dim bilmerketil As New iDB2Parameter("bilmerketil", iDB2DbType.iDB2VarChar)
            bilmerketil.Direction = ParameterDirection.InputOutput
            bilmerketil.Value = ""

            Dim bilmodellfra As New iDB2Parameter("bilmodellfra", iDB2DbType.iDB2VarChar)
            bilmodellfra.Direction = ParameterDirection.InputOutput
            bilmodellfra.Value = ""

            Dim bilmodelltil As New iDB2Parameter("bilmodelltil", iDB2DbType.iDB2VarChar)
            bilmodelltil.Direction = ParameterDirection.InputOutput
            bilmodelltil.Value = ""

            Dim bilstatus01 As New iDB2Parameter("bilstatus01", iDB2DbType.iDB2VarChar)
            bilstatus01.Direction = ParameterDirection.InputOutput
            bilstatus01.Value = ""

            Dim bilstatus02 As New iDB2Parameter("bilstatus02", iDB2DbType.iDB2VarChar)
            bilstatus02.Direction = ParameterDirection.InputOutput
            bilstatus02.Value = ""

            Dim bilstatus03 As New iDB2Parameter("bilstatus03", iDB2DbType.iDB2VarChar)
            bilstatus03.Direction = ParameterDirection.InputOutput
            bilstatus03.Value = ""

            Dim bilstatus04 As New iDB2Parameter("bilstatus04", iDB2DbType.iDB2VarChar)
            bilstatus04.Direction = ParameterDirection.InputOutput
            bilstatus04.Value = ""

            Dim bilstatus05 As New iDB2Parameter("bilstatus05", iDB2DbType.iDB2VarChar)
            bilstatus05.Direction = ParameterDirection.InputOutput
            bilstatus05.Value = ""

            Dim klassifiseringfra As New iDB2Parameter("klassifiseringfra", iDB2DbType.iDB2VarChar)
            klassifiseringfra.Direction = ParameterDirection.InputOutput
            klassifiseringfra.Value = ""

            Dim klassifiseringtil As New iDB2Parameter("klassifiseringtil", iDB2DbType.iDB2VarChar)
            klassifiseringtil.Direction = ParameterDirection.InputOutput
            klassifiseringtil.Value = ""

            Dim antallMndTilInnkalling As New iDB2Parameter("antallMndTilInnkalling", iDB2DbType.iDB2VarChar)
            antallMndTilInnkalling.Direction = ParameterDirection.InputOutput
            antallMndTilInnkalling.Value = ""

            Dim postnr01fra As New iDB2Parameter("postnr01fra", iDB2DbType.iDB2VarChar)
            postnr01fra.Direction = ParameterDirection.InputOutput
            postnr01fra.Value = ""

            Dim postnr01til As New iDB2Parameter("postnr01til", iDB2DbType.iDB2VarChar)
            postnr01til.Direction = ParameterDirection.InputOutput
            postnr01til.Value = ""

            Dim postnr02fra As New iDB2Parameter("postnr02fra", iDB2DbType.iDB2VarChar)
            postnr02fra.Direction = ParameterDirection.InputOutput
            postnr02fra.Value = ""

            Dim postnr02til As New iDB2Parameter("postnr02til", iDB2DbType.iDB2VarChar)
            postnr02til.Direction = ParameterDirection.InputOutput
            postnr02til.Value = ""

            Dim postnr03fra As New iDB2Parameter("postnr03fra", iDB2DbType.iDB2VarChar)
            postnr03fra.Direction = ParameterDirection.InputOutput
            postnr03fra.Value = ""

            Dim postnr03til As New iDB2Parameter("postnr03til", iDB2DbType.iDB2VarChar)
            postnr03til.Direction = ParameterDirection.InputOutput
            postnr03til.Value = ""

            Dim postnr04fra As New iDB2Parameter("postnr04fra", iDB2DbType.iDB2VarChar)
            postnr04fra.Direction = ParameterDirection.InputOutput
            postnr04fra.Value = ""

            Dim postnr04til As New iDB2Parameter("postnr04til", iDB2DbType.iDB2VarChar)
            postnr04til.Direction = ParameterDirection.InputOutput
            postnr04til.Value = ""

            Dim postnr05fra As New iDB2Parameter("postnr05fra", iDB2DbType.iDB2VarChar)
            postnr05fra.Direction = ParameterDirection.InputOutput
            postnr05fra.Value = ""

            Dim postnr05til As New iDB2Parameter("postnr05til", iDB2DbType.iDB2VarChar)
            postnr05til.Direction = ParameterDirection.InputOutput
            postnr05til.Value = ""

            Dim postnr06fra As New iDB2Parameter("postnr06fra", iDB2DbType.iDB2VarChar)
            postnr06fra.Direction = ParameterDirection.InputOutput
            postnr06fra.Value = ""

            Dim postnr06til As New iDB2Parameter("postnr06til", iDB2DbType.iDB2VarChar)
            postnr06til.Direction = ParameterDirection.InputOutput
            postnr06til.Value = ""

            Dim postnr07fra As New iDB2Parameter("postnr07fra", iDB2DbType.iDB2VarChar)
            postnr07fra.Direction = ParameterDirection.InputOutput
            postnr07fra.Value = ""

            Dim postnr07til As New iDB2Parameter("postnr07til", iDB2DbType.iDB2VarChar)
            postnr07til.Direction = ParameterDirection.InputOutput
            postnr07til.Value = ""

            Dim postnr08fra As New iDB2Parameter("postnr08fra", iDB2DbType.iDB2VarChar)
            postnr08fra.Direction = ParameterDirection.InputOutput
            postnr08fra.Value = ""

            Dim postnr08til As New iDB2Parameter("postnr08til", iDB2DbType.iDB2VarChar)
            postnr08til.Direction = ParameterDirection.InputOutput
            postnr08til.Value = ""

            Dim postnr09fra As New iDB2Parameter("postnr09fra", iDB2DbType.iDB2VarChar)
            postnr09fra.Direction = ParameterDirection.InputOutput
            postnr09fra.Value = ""

            Dim postnr09til As New iDB2Parameter("postnr09til", iDB2DbType.iDB2VarChar)
            postnr09til.Direction = ParameterDirection.InputOutput
            postnr09til.Value = ""

            Dim postnr10fra As New iDB2Parameter("postnr10fra", iDB2DbType.iDB2VarChar)
            postnr10fra.Direction = ParameterDirection.InputOutput
            postnr10fra.Value = ""

            Dim postnr10til As New iDB2Parameter("postnr10til", iDB2DbType.iDB2VarChar)
            postnr10til.Direction = ParameterDirection.InputOutput
            postnr10til.Value = ""

            Dim maksBeregnetKmstand As New iDB2Parameter("maksBeregnetKmstand", iDB2DbType.iDB2VarChar)
            maksBeregnetKmstand.Direction = ParameterDirection.InputOutput
            maksBeregnetKmstand.Value = ""

            Dim MaksMndSidenSistVerkstedbesok As New iDB2Parameter("MaksMndSidenSistVerkstedbesok", iDB2DbType.iDB2VarChar)
            MaksMndSidenSistVerkstedbesok.Direction = ParameterDirection.InputOutput
            MaksMndSidenSistVerkstedbesok.Value = ""

            Dim kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
            kode.Direction = ParameterDirection.InputOutput
            ' Kode "01" asks the program to read, not save.
            kode.Value = "01"
            With cmd.Parameters
                .Add(bilmerkefra)
                .Add(bilmerketil)
                .Add(bilmodellfra)
                .Add(bilmodelltil)
                .Add(bilstatus01)
                .Add(bilstatus02)
                .Add(bilstatus03)
                .Add(bilstatus04)
                .Add(bilstatus05)
                .Add(klassifiseringfra)
                .Add(klassifiseringtil)
                .Add(antallMndTilInnkalling)
                .Add(postnr01fra)
                .Add(postnr01til)
                .Add(postnr02fra)
                .Add(postnr02til)
                .Add(postnr03fra)
                .Add(postnr03til)
                .Add(postnr04fra)
                .Add(postnr04til)
                .Add(postnr05fra)
                .Add(postnr05til)
                .Add(postnr06fra)
                .Add(postnr06til)
                .Add(postnr07fra)
                .Add(postnr07til)
                .Add(postnr08fra)
                .Add(postnr08til)
                .Add(postnr09fra)
                .Add(postnr09til)
                .Add(postnr10fra)
                .Add(postnr10til)
                .Add(maksBeregnetKmstand)
                .Add(MaksMndSidenSistVerkstedbesok)
                .Add(kode)
            End With

            ' After this call each parameter holds the value the program returned for it.
            cmd.ExecuteNonQuery()

            With puk
                ' The properties are filled even when kode is not "00", so the caller should check
                ' HarData before trusting them.
                .BilmerkeFra = bilmerkefra.Value.ToString.Trim
                .BilmerkeTil = bilmerketil.Value.ToString.Trim
                .BilmodellFra = bilmodellfra.Value.ToString.Trim
                .BilmodellTil = bilmodelltil.Value.ToString.Trim
                .Bilstatus01 = bilstatus01.Value.ToString.Trim
                .Bilstatus02 = bilstatus02.Value.ToString.Trim
                .Bilstatus03 = bilstatus03.Value.ToString.Trim
                .Bilstatus04 = bilstatus04.Value.ToString.Trim
                .Bilstatus05 = bilstatus05.Value.ToString.Trim
                .KlassifiseringskodeFra = klassifiseringfra.Value.ToString.Trim
                .KlassifiseringskodeTil = klassifiseringtil.Value.ToString.Trim
                .AntallMndTilInnkalling = antallMndTilInnkalling.Value.ToString.Trim
                .Postnr01Fra = postnr01fra.Value.ToString.Trim
                .Postnr01Til = postnr01til.Value.ToString.Trim
                .Postnr02Fra = postnr02fra.Value.ToString.Trim
                .Postnr02Til = postnr02til.Value.ToString.Trim
                .Postnr03Fra = postnr03fra.Value.ToString.Trim
                .Postnr03Til = postnr03til.Value.ToString.Trim
                .Postnr04Fra = postnr04fra.Value.ToString.Trim
                .Postnr04Til = postnr04til.Value.ToString.Trim
                .Postnr05Fra = postnr05fra.Value.ToString.Trim
                .Postnr05Til = postnr05til.Value.ToString.Trim
                .Postnr06Fra = postnr06fra.Value.ToString.Trim
                .Postnr06Til = postnr06til.Value.ToString.Trim
                .Postnr07Fra = postnr07fra.Value.ToString.Trim
                .Postnr07Til = postnr07til.Value.ToString.Trim
                .Postnr08Fra = postnr08fra.Value.ToString.Trim
                .Postnr08Til = postnr08til.Value.ToString.Trim
                .Postnr09Fra = postnr09fra.Value.ToString.Trim
                .Postnr09Til = postnr09til.Value.ToString.Trim
                .Postnr10Fra = postnr10fra.Value.ToString.Trim
                .Postnr10Til = postnr10til.Value.ToString.Trim
                .MaksBeregnetKmstand = maksBeregnetKmstand.Value.ToString.Trim
                .MaksMndSidenSisteVerkstedbesok = MaksMndSidenSistVerkstedbesok.Value.ToString.Trim
                ' Only the exact code "00" after trimming counts as data found; any other code,
                ' including an empty one, sets HarData to False.
                If kode.Value.ToString.Trim = "00" Then
                    .HarData = True
                Else
                    .HarData = False
                End If

            End With


        End Using
        ' A new object is returned on each call, so changes the caller makes to it do not affect
        ' the server until passed to KjorPkkUtvelgelseKriterier.
        Return puk
    End Function

End Class
End Namespace
