' Wraps one stock part and its IBM i back-end calls. Each query builds its own iDB2Command on the
' connection held by the passed Iseries.Server object. It binds positional InputOutput char
' parameters, calls a stored procedure in the ixneRa library (or, once, a direct SQL select), and
' copies the returned values or result rows into strings or small row classes. Load fills the
' instance's string properties from one procedure call. Later instance methods use the loaded
' Partnumber as their default part key, while the Shared methods take the part number as an
' argument. No method here opens or closes the connection; every command is disposed by its Using
' block.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop.Parts
''' <summary>
''' Part state is held entirely as strings, exactly as the procedures return them after trimming.
''' Prices, quantities and dates are never parsed here, so callers must convert them themselves.
''' </summary>
Public Class Part
    Private m_partnumber As String
    Private m_storenumber As String
    Private m_parttext As String

    ''' <summary>
    ''' Holds the seven trimmed outputs of one dlp207R call. Every field starts as "", so a field
    ''' the call never sets reads as an empty string rather than Nothing.
    ''' </summary>
    Public Class HenvisningsData
        Public delenr As String = ""
        Public delenrtekst As String = ""
        Public nyttnr As String = ""
        Public nyttnrtekst As String = ""
        Public gammeltnr As String = ""
        Public gammeltnrtekst As String = ""
        Public returkode As String = ""
    End Class

    ''' <summary>
    ''' Looks up the referral numbers for part pnr. It calls dlp207R with only the part number
    ''' filled in and reads back all seven parameters after the call. The result is built from
    ''' whatever the procedure writes into the InputOutput parameters, so the delenr field reflects
    ''' the procedure's returned value, not necessarily pnr as passed.
    ''' </summary>
    Public Shared Function HentHenvisningsData(pnr As String, server As Iseries.Server) As HenvisningsData
        Dim henvData As New HenvisningsData
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' Each ? marker is positional, so the parameters must be added to the collection in
            ' the same order as the procedure's parameter list; the parameter names do not drive
            ' the binding.
            cmd.CommandText = "call ixneRa.dlp207R(?,?,?,?,?,?,?)"

            Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
            ' Every parameter is InputOutput so the procedure can overwrite it. Its new value is
            ' only available on the parameter object after ExecuteNonQuery returns.
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = pnr
            Dim param2 As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ""
            Dim param3 As New iDB2Parameter("nyttdelenr", iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = ""
            Dim param4 As New iDB2Parameter("nyttdelenrtekst", iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = ""
            Dim param5 As New iDB2Parameter("gammeltdelenr", iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = ""
            Dim param6 As New iDB2Parameter("gammeltdelenrtekst", iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = ""
            Dim param7 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            ' The return code goes in preset to "01". LeggTilHenvisningsNummer calls the same
            ' procedure with the same parameter layout but presets "21" and fills other inputs.
            param7.Value = "01"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
            End With

            cmd.ExecuteNonQuery()

            ' Trim strips the blank padding that fixed-length CHAR values carry, so an unfilled
            ' output comes back as "" and an output such as "123   " comes back as "123".
            henvData.delenr = param1.Value.ToString.Trim
            henvData.delenrtekst = param2.Value.ToString.Trim
            henvData.nyttnr = param3.Value.ToString.Trim
            henvData.nyttnrtekst = param4.Value.ToString.Trim
            henvData.gammeltnr = param5.Value.ToString.Trim
            henvData.gammeltnrtekst = param6.Value.ToString.Trim
            henvData.returkode = param7.Value.ToString.Trim
        End Using

        Return henvData
    End Function

    ''' <summary>
    ''' Oppretter henvisningsnr. Godtar blank gammelt nr
    ''' </summary>
    Public Shared Function LeggTilHenvisningsNummer(pnrHenvistFra As String, pnrHenvistTil As String, _
                        pnrGammelt As String, server As Iseries.Server) As String
        ' Starts empty and is replaced by the trimmed return-code parameter after the call; a
        ' failing call throws from ExecuteNonQuery instead of returning.
        Dim returnCode As String = ""

        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' Same procedure and parameter order as HentHenvisningsData. The two differ only in
            ' the values sent in: here the from-number, to-number and old number are supplied.
            cmd.CommandText = "call ixneRa.dlp207R(?,?,?,?,?,?,?)"

            Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = pnrHenvistFra
            Dim param2 As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ""
            Dim param3 As New iDB2Parameter("nyttdelenr", iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            ' The target part number travels in the nyttdelenr slot and the old number in the
            ' gammeltdelenr slot, so argument order to this method must match these positions.
            param3.Value = pnrHenvistTil
            Dim param4 As New iDB2Parameter("nyttdelenrtekst", iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = ""
            Dim param5 As New iDB2Parameter("gammeltdelenr", iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = pnrGammelt
            Dim param6 As New iDB2Parameter("gammeltdelenrtekst", iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = ""
            Dim param7 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            ' The preset return code sent for this call. Only this parameter is read back
            ' afterwards.
            param7.Value = "21"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
            End With

            cmd.ExecuteNonQuery()

            ' The texts the procedure may write into the other six parameters are discarded.
            ' Callers get only the trimmed return code, for example "21   " becoming "21".
            returnCode = param7.Value.ToString.Trim
        End Using

        Return returnCode
    End Function

    ''' <summary>
    ''' Returns one inner list per result row, each with exactly two trimmed strings taken from
    ''' columns 0 and 1. An empty outer list means the procedure produced no rows.
    ''' </summary>
    Public Shared Function VisHenvisningsListe(pnr As String, server As Iseries.Server) As List(Of List(Of String))
        'Henter en liste med alle henvisningsnr til et delenr
        Dim henvList As New List(Of List(Of String))
        Using cmd As New iDB2Command
            ' The single part number is bound as InputOutput, but results come back as a result
            ' set read through ExecuteReader rather than through parameters.
            cmd.CommandText = "call ixneRa.dlp005R(?)"
            cmd.Connection = server.Connection
            Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = pnr
            cmd.Parameters.Add(param1)

            Dim reader As iDB2DataReader = cmd.ExecuteReader
            Dim wArr As List(Of String)
            ' Each row gets a fresh inner list. Reusing one list would make every entry of
            ' henvList point at the same, last-written pair.
            While reader.Read = True
                wArr = New List(Of String)
                wArr.Add(reader(0).ToString.Trim)
                wArr.Add(reader(1).ToString.Trim)
                henvList.Add(wArr)
            End While
            ' The reader is closed inside the Using block, before the command is disposed.
            reader.Close()
        End Using

        Return henvList
    End Function

    ''' <summary>
    ''' Same procedure call and same result shape as VisHenvisningsListe. It ignores the instance's
    ''' own Partnumber and uses only the pnr argument.
    ''' </summary>
    Public Function Henvisningsnr(pnr As String, server As Iseries.Server) As List(Of List(Of String))
        'Henter en liste med alle henvisningsnr til et delenr
        Dim henvList As New List(Of List(Of String))
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dlp005R(?)"
            cmd.Connection = server.Connection
            Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = pnr
            cmd.Parameters.Add(param1)

            Dim reader As iDB2DataReader = cmd.ExecuteReader
            Dim wArr As List(Of String)
            While reader.Read = True
                wArr = New List(Of String)
                wArr.Add(reader(0).ToString.Trim)
                wArr.Add(reader(1).ToString.Trim)
                henvList.Add(wArr)
            End While
            reader.Close()
        End Using

        Return henvList
    End Function

    ''' <summary>
    ''' Asks dlp204R how many of a part exist for one brand code and returns the count. The part
    ''' defaults to the loaded Partnumber when queryPartNr is left blank.
    ''' </summary>
    Public Function QueryDistr(queryBrandCode As String, server As Iseries.Server, Optional queryPartNr As String = "") As Integer
        Dim ant As Integer = 0

        ' With no explicit part number the instance's Partnumber is used. Load or the Partnumber
        ' setter must therefore run first for the default to name a real part.
        If queryPartNr = "" Then queryPartNr = Partnumber

        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dlp204R(?,?,?,?)"
                .Connection = server.Connection

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = queryPartNr
                Dim param2 As New iDB2Parameter("merkekode", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = queryBrandCode
                ' The count is exchanged as a char parameter and comes back as text, which is
                ' converted below.
                Dim param3 As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = ""
                Dim param4 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.InputOutput
                param4.Value = "01"

                .Parameters.Add(param1)
                .Parameters.Add(param2)
                .Parameters.Add(param3)
                .Parameters.Add(param4)

                .ExecuteNonQuery()
                ' A blank count yields 0. Otherwise the text is converted with CLng and narrowed
                ' to Integer; for example " 12 " gives 12. Non-numeric text makes CLng throw, and
                ' a value beyond the Integer range fails on narrowing.
                If param3.Value.ToString.Trim <> "" Then
                    ant = CLng(param3.Value.ToString.Trim)
                End If
            End With
        End Using

        Return ant
    End Function

    ''' <summary>
    ''' One row of QueryExternalAmountAll. Amount is a string holding the converted Integer count,
    ''' such as "3".
    ''' </summary>
    Public Class QueryExternalAmountAllResultItem
        Public Property PartNr As String
        Public Property Amount As String
        Public Property FirmName As String
    End Class

    ''' <summary>
    ''' Asks every external partner for its amount of one part. It first fetches the prefix list,
    ''' then makes one dlp205R call per prefix, so n prefixes cost n + 1 procedure calls in
    ''' sequence.
    ''' </summary>
    Public Function QueryExternalAmountAll(server As Iseries.Server, Optional queryPartNr As String = "") As List(Of QueryExternalAmountAllResultItem)
        Dim queryPartNo As String = ""

        ' Resolves the part number once, so every partner row is queried for, and labelled with,
        ' the same part.
        If queryPartNr = "" Then
            queryPartNo = Partnumber
        Else
            queryPartNo = queryPartNr
        End If

        Dim resultList As New List(Of QueryExternalAmountAllResultItem)
        Dim prefixes As List(Of String) = GetQueryExternalPrefixes(server)

        For Each partner As String In prefixes
            Dim resultItem As New QueryExternalAmountAllResultItem
            Dim partnerName As String = ""
            ' QueryExternalAmount fills partnerName through its ByRef parameter. It is declared
            ' inside the loop so each row starts from "".
            Dim ant As Integer = QueryExternalAmount(partner, server, partnerName, queryPartNo)
            ' The Integer count is converted implicitly to the String property, for example 3
            ' becoming "3".
            resultItem.Amount = ant
            resultItem.FirmName = partnerName
            resultItem.PartNr = queryPartNo
            resultList.Add(resultItem)
        Next

        Return resultList
    End Function

    ''' <summary>
    ''' Fetches the partner prefixes from dlp205R, called with a blank part number and blank prefix
    ''' and with the return slot preset to "03". It returns one entry per character of the returned
    ''' string.
    ''' </summary>
    Public Function GetQueryExternalPrefixes(server As Iseries.Server) As List(Of String)
        Dim partnerList As New List(Of String)

        Using cmd As New iDB2Command
            Dim prefixes As String

            With cmd
                .CommandText = "call ixneRa.dlp205R(?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = ""
                Dim param2 As New iDB2Parameter("prefix", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""
                Dim param3 As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = ""
                Dim param4 As New iDB2Parameter("searchprio", iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.InputOutput
                param4.Value = ""
                Dim param5 As New iDB2Parameter("firma", iDB2DbType.iDB2Char)
                param5.Direction = ParameterDirection.InputOutput
                param5.Value = ""
                Dim param6 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                param6.Direction = ParameterDirection.InputOutput
                param6.Value = "03"

                .Parameters.Add(param1)
                .Parameters.Add(param2)
                .Parameters.Add(param3)
                .Parameters.Add(param4)
                .Parameters.Add(param5)
                .Parameters.Add(param6)

                .ExecuteNonQuery()
                ' The prefix string is read from the searchprio parameter, not from the prefix
                ' parameter, and only its ends are trimmed.
                prefixes = param4.Value.ToString.Trim
            End With

            Dim prefText As String

            ' Splits the string into one-character prefixes using a 1-based loop and Substring(i -
            ' 1, 1). For example, "ABC" gives "A", "B", "C". An empty string runs no iterations
            ' and gives an empty list. A blank inside the string, as in "A B", yields a " " entry
            ' of its own.
            For i As Integer = 1 To prefixes.Length
                prefText = prefixes.Substring(i - 1, 1)
                partnerList.Add(prefText)
            Next
        End Using

        Return partnerList
    End Function

    ''' <summary>
    ''' Asks dlp205R for one partner's amount of a part and returns it as Integer. The partner's
    ''' name is returned through the ByRef queryPartner argument, so callers must pass a variable to
    ''' receive it.
    ''' </summary>
    Public Function QueryExternalAmount(partnerPrefix As String, server As Iseries.Server, ByRef queryPartner As String, Optional queryPartNumber As String = "") As Integer
        Dim ant As Integer = 0

        ' Falls back to the loaded Partnumber when no part number is given, as QueryDistr does.
        If queryPartNumber = "" Then
            queryPartNumber = Partnumber
        End If

        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dlp205R(?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = queryPartNumber
                Dim param2 As New iDB2Parameter("prefix", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                ' An empty prefix is sent as is and also selects the "02" return-slot value below;
                ' any non-empty prefix, even " ", selects "01".
                param2.Value = partnerPrefix
                Dim param3 As New iDB2Parameter("antall", iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = ""
                Dim param4 As New iDB2Parameter("searchprio", iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.InputOutput
                param4.Value = ""
                Dim param5 As New iDB2Parameter("firma", iDB2DbType.iDB2Char)
                param5.Direction = ParameterDirection.InputOutput
                param5.Value = ""
                Dim param6 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                param6.Direction = ParameterDirection.InputOutput

                If partnerPrefix = "" Then
                    'Søker hele utbudet
                    param6.Value = "02"
                Else
                    'Søker enkelt leverandør
                    param6.Value = "01"
                End If

                .Parameters.Add(param1)
                .Parameters.Add(param2)
                .Parameters.Add(param3)
                .Parameters.Add(param4)
                .Parameters.Add(param5)
                .Parameters.Add(param6)

                .ExecuteNonQuery()
                ' The partner name is written back before the count is checked, so it is set even
                ' when the amount comes back blank.
                queryPartner = param5.Value.ToString.Trim

                ' A blank amount gives 0. Otherwise CLng converts the text, as in QueryDistr, and
                ' non-numeric text throws.
                If param3.Value.ToString.Trim = "" Then
                    ant = 0
                Else
                    ant = CLng(param3.Value.ToString.Trim)
                End If
            End With
        End Using

        Return ant
    End Function

    ''' <summary>
    ''' Fills this instance from dlw893cl for one part in one store. All 25 parameters are
    ''' InputOutput, and after the call every one is trimmed into the matching property, overwriting
    ''' earlier values. Call it before the instance methods that default to Partnumber.
    ''' </summary>
    Public Sub Load(partnumber As String, storenr As String, server As Iseries.Server)
        Using cmd As New iDB2Command
            ' 25 positional markers matched by the 25 parameters added below in the same order.
            ' Adding or removing one requires changing both the marker list and the Add sequence.
            cmd.CommandText = "call ixneRa.dlw893cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim param1 As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            ' The argument partnumber has the same name as the Partnumber property (Visual Basic
            ' names are case-insensitive). Inside this method the bare name means the argument, so
            ' the property is reached through Me.
            param1.Value = partnumber
            Dim param2 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = storenr
            Dim param3 As New iDB2Parameter("varetekst", iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            ' " " and "0" are only initial values for the output slots; each is replaced by what
            ' the procedure writes back.
            param3.Value = " "
            Dim param4 As New iDB2Parameter("lokalisering", iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = " "
            Dim param5 As New iDB2Parameter("alt_varenr", iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = " "
            Dim param6 As New iDB2Parameter("gmlt_varenr", iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = " "
            Dim param7 As New iDB2Parameter("nytt_varenr", iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            param7.Value = " "
            Dim param8 As New iDB2Parameter("maksrabatt", iDB2DbType.iDB2Char)
            param8.Direction = ParameterDirection.InputOutput
            param8.Value = "0"
            Dim param9 As New iDB2Parameter("sist_solgt_dato", iDB2DbType.iDB2Char)
            param9.Direction = ParameterDirection.InputOutput
            param9.Value = " "
            Dim param10 As New iDB2Parameter("sist_kjopt_dato", iDB2DbType.iDB2Char)
            param10.Direction = ParameterDirection.InputOutput
            param10.Value = " "
            Dim param11 As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char)
            param11.Direction = ParameterDirection.InputOutput
            param11.Value = "0"
            Dim param12 As New iDB2Parameter("uts_pris_u_mva", iDB2DbType.iDB2Char)
            param12.Direction = ParameterDirection.InputOutput
            param12.Value = "0"
            Dim param13 As New iDB2Parameter("uts_pris_m_mva", iDB2DbType.iDB2Char)
            param13.Direction = ParameterDirection.InputOutput
            param13.Value = "0"
            Dim param14 As New iDB2Parameter("tekst_mnd", iDB2DbType.iDB2Char)
            param14.Direction = ParameterDirection.InputOutput
            param14.Value = " "
            Dim param15 As New iDB2Parameter("ant_solgt_mnd", iDB2DbType.iDB2Char)
            param15.Direction = ParameterDirection.InputOutput
            param15.Value = " "
            Dim param16 As New iDB2Parameter("rest_imp", iDB2DbType.iDB2Char)
            param16.Direction = ParameterDirection.InputOutput
            param16.Value = " "
            Dim param17 As New iDB2Parameter("i_best", iDB2DbType.iDB2Char)
            param17.Direction = ParameterDirection.InputOutput
            param17.Value = " "
            Dim param18 As New iDB2Parameter("foresl_best", iDB2DbType.iDB2Char)
            param18.Direction = ParameterDirection.InputOutput
            param18.Value = " "
            Dim param19 As New iDB2Parameter("beholdning", iDB2DbType.iDB2Char)
            param19.Direction = ParameterDirection.InputOutput
            param19.Value = "0"
            Dim param20 As New iDB2Parameter("sum_best", iDB2DbType.iDB2Char)
            param20.Direction = ParameterDirection.InputOutput
            param20.Value = "0"
            Dim param21 As New iDB2Parameter("sum_foresl_best", iDB2DbType.iDB2Char)
            param21.Direction = ParameterDirection.InputOutput
            param21.Value = "0"
            Dim param22 As New iDB2Parameter("restnotert_kunder", iDB2DbType.iDB2Char)
            param22.Direction = ParameterDirection.InputOutput
            param22.Value = "0"
            Dim param23 As New iDB2Parameter("reservert_verksted", iDB2DbType.iDB2Char)
            param23.Direction = ParameterDirection.InputOutput
            param23.Value = "0"
            Dim param24 As New iDB2Parameter("disp_antall", iDB2DbType.iDB2Char)
            param24.Direction = ParameterDirection.InputOutput
            param24.Value = "0"
            Dim param25 As New iDB2Parameter("kostpris", iDB2DbType.iDB2Char)
            param25.Direction = ParameterDirection.InputOutput
            param25.Value = "0"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
                .Add(param8)
                .Add(param9)
                .Add(param10)
                .Add(param11)
                .Add(param12)
                .Add(param13)
                .Add(param14)
                .Add(param15)
                .Add(param16)
                .Add(param17)
                .Add(param18)
                .Add(param19)
                .Add(param20)
                .Add(param21)
                .Add(param22)
                .Add(param23)
                .Add(param24)
                .Add(param25)
            End With

            ' Runs the procedure. The property assignments that follow read the parameter objects,
            ' which now hold the returned values.
            cmd.ExecuteNonQuery()

            ' Partnumber and Storenumber are taken from the returned parameters, not from the
            ' arguments. After Load they hold the procedure's trimmed version of the keys.
            Me.Partnumber = param1.Value.ToString.Trim
            Me.Storenumber = param2.Value.ToString.Trim
            Me.Parttext = param3.Value.ToString.Trim
            Me.Location = param4.Value.ToString.Trim
            Me.Alt_Partnumber = param5.Value.ToString.Trim
            Me.Old_Partnumber = param6.Value.ToString.Trim
            Me.New_Partnumber = param7.Value.ToString.Trim
            ' Numeric outputs such as maksrabatt and the prices are stored as trimmed text, not
            ' converted.
            Me.Max_Discount = param8.Value.ToString.Trim
            Me.Last_Sold_Date = param9.Value.ToString.Trim
            Me.Last_Bought_Date = param10.Value.ToString.Trim
            Me.Nettoprice = param11.Value.ToString.Trim
            Me.Salesprice_No_Tax = param12.Value.ToString.Trim
            Me.Salesprice = param13.Value.ToString.Trim
            ' The month-text and sold-amount values are stored as single strings, exactly as
            ' returned, without splitting.
            Me.Text_Month_1_12 = param14.Value.ToString.Trim
            Me.Amount_Sold_1_12 = param15.Value.ToString.Trim
            Me.Rest_Imp = param16.Value.ToString.Trim
            Me.Ordered = param17.Value.ToString.Trim
            Me.Suggested_Ordered = param18.Value.ToString.Trim
            Me.Stock_Amount = param19.Value.ToString.Trim
            Me.Sum_Ordered = param20.Value.ToString.Trim
            Me.Sum_Suggested_Ordered = param21.Value.ToString.Trim
            Me.Rest_Customer = param22.Value.ToString.Trim
            Me.Reserved_Workshop = param23.Value.ToString.Trim
            Me.Disp_Amount = param24.Value.ToString.Trim
            Me.Costprice = param25.Value.ToString.Trim
        End Using
    End Sub

    Public Property Storenumber() As String
        Get
            Return m_storenumber
        End Get
        Set(ByVal value As String)
            m_storenumber = value
        End Set
    End Property

    ''' <summary>
    ''' Key used by GetReservDetails, GetRestCustomerDetails and GetOrderDetails, and the default
    ''' for QueryDistr, QueryExternalAmount and QueryExternalAmountAll. It is set by Load or
    ''' directly through this setter.
    ''' </summary>
    Public Property Partnumber() As String
        Get
            Return m_partnumber
        End Get
        Set(ByVal value As String)
            m_partnumber = value
        End Set
    End Property

    ''' <summary>
    ''' One row returned by dtp040r, mapped by column position 0 to 5. Every value is kept as text.
    ''' </summary>
    Public Class ReservDetails
        Public Property Partnr As String
        Public Property Text As String
        Public Property Regnr As String
        Public Property Indate As String
        Public Property Amount As String
        Public Property Ordernr As String
    End Class

    ''' <summary>
    ''' Lists the reserved-order rows for the part number varenr. It calls dtp040r with a blank
    ''' regnr and reads the result set row by row.
    ''' </summary>
    Public Shared Function ReservertOrdrer(varenr As String, server As Iseries.Server) As List(Of ReservDetails)
        Dim reservDetailsList As New List(Of ReservDetails)
        Using cmd As New iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp040r(?,?)"

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = varenr
                .Parameters.Add(param1)
                Dim param2 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                ' regnr is sent blank here. The same blank value is used in GetReservDetails.
                param2.Value = ""
                .Parameters.Add(param2)
            End With

            Dim reader As iDB2DataReader
            reader = cmd.ExecuteReader
            While reader.Read
                Dim reservDetail As New ReservDetails
                With reservDetail
                    ' Values are taken with ToString but not trimmed, unlike the other readers in
                    ' this class, so CHAR columns keep their trailing blanks.
                    .Partnr = reader(0).ToString
                    .Text = reader(1).ToString
                    .Regnr = reader(2).ToString
                    .Indate = reader(3).ToString
                    .Amount = reader(4).ToString
                    .Ordernr = reader(5).ToString
                End With
                reservDetailsList.Add(reservDetail)
            End While
            reader.Close()
        End Using

        Return reservDetailsList
    End Function

    ''' <summary>
    ''' Same call and row mapping as ReservertOrdrer, but keyed on the instance's Partnumber. Load
    ''' or the setter must therefore have set it.
    ''' </summary>
    Public Function GetReservDetails(server As Iseries.Server) As List(Of ReservDetails)
        Dim reservDetailsList As New List(Of ReservDetails)

        Using cmd As New iDB2Command
            Dim reader As iDB2DataReader

            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp040r(?,?)"

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = Me.Partnumber
                .Parameters.Add(param1)
                Dim param2 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""
                .Parameters.Add(param2)
            End With

            reader = cmd.ExecuteReader

            While reader.Read
                Dim reservDetail As New ReservDetails
                With reservDetail
                    .Partnr = reader(0).ToString
                    .Text = reader(1).ToString
                    .Regnr = reader(2).ToString
                    .Indate = reader(3).ToString
                    .Amount = reader(4).ToString
                    .Ordernr = reader(5).ToString
                End With
                reservDetailsList.Add(reservDetail)
            End While

            reader.Close()
        End Using

        Return reservDetailsList
    End Function

    ''' <summary>
    ''' One row returned by dtp039r, mapped by column position 0 to 10. Every value is kept as
    ''' untrimmed text.
    ''' </summary>
    Public Class RestCustomerDetails
        Public Property PartNr As String
        Public Property Storenr As String
        Public Property PartText As String
        Public Property CustId As String
        Public Property BestType As String
        Public Property OrderDate As String
        Public Property Rest As String
        Public Property OrderID As String
        Public Property Ordertype As String
        Public Property ExpDate As String
        Public Property ConfirmedEmpNr As String
    End Class

    ''' <summary>
    ''' Lists the back-order rows for the part number varenr. It calls dtp039r with a blank customer
    ''' number and builds one RestCustomerDetails per result row.
    ''' </summary>
    Public Shared Function Restordrer(varenr As String, server As Iseries.Server) As List(Of RestCustomerDetails)
        Dim restCustomerList As New List(Of RestCustomerDetails)

        Using cmd As New iDB2Command
            Dim reader As iDB2DataReader
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp039r(?,?)"

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = varenr
                Dim param2 As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""

                .Parameters.Add(param1)
                .Parameters.Add(param2)
            End With

            reader = cmd.ExecuteReader
            While reader.Read
                Dim restCustomerDetail As New RestCustomerDetails
                With restCustomerDetail
                    .PartNr = reader(0).ToString
                    .Storenr = reader(1).ToString
                    .PartText = reader(2).ToString
                    .CustId = reader(3).ToString
                    ' Column 4 goes to OrderDate and column 5 to BestType, which is the reverse of
                    ' the property order in the class. The mapping follows the result-set
                    ' position, not the declaration.
                    .OrderDate = reader(4).ToString
                    .BestType = reader(5).ToString
                    .Rest = reader(6).ToString
                    .OrderID = reader(7).ToString
                    .Ordertype = reader(8).ToString
                    .ExpDate = reader(9).ToString
                    .ConfirmedEmpNr = reader(10).ToString
                End With
                restCustomerList.Add(restCustomerDetail)
            End While
            ' The reader is closed before the command is disposed. Setting it to Nothing
            ' afterwards only drops the local reference.
            reader.Close()
            reader = Nothing
        End Using

        Return restCustomerList
    End Function

    ''' <summary>
    ''' Same call and mapping as Restordrer, keyed on the instance's Partnumber instead of an
    ''' argument.
    ''' </summary>
    Public Function GetRestCustomerDetails(server As Iseries.Server) As List(Of RestCustomerDetails)
        Dim restCustomerList As New List(Of RestCustomerDetails)

        Using cmd As New iDB2Command
            Dim reader As iDB2DataReader
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp039r(?,?)"

                Dim param1 As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = Partnumber
                Dim param2 As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""

                .Parameters.Add(param1)
                .Parameters.Add(param2)
            End With

            reader = cmd.ExecuteReader
            While reader.Read
                Dim restCustomerDetail As New RestCustomerDetails
                With restCustomerDetail
                    .PartNr = reader(0).ToString
                    .Storenr = reader(1).ToString
                    .PartText = reader(2).ToString
                    .CustId = reader(3).ToString
                    .OrderDate = reader(4).ToString
                    .BestType = reader(5).ToString
                    .Rest = reader(6).ToString
                    .OrderID = reader(7).ToString
                    .Ordertype = reader(8).ToString
                    .ExpDate = reader(9).ToString
                    .ConfirmedEmpNr = reader(10).ToString
                End With
                restCustomerList.Add(restCustomerDetail)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return restCustomerList
    End Function

    ''' <summary>
    ''' Typed back-order line built by RestBestillinger. Unlike the other row classes, quantities,
    ''' prices and dates are held as Double and Date.
    ''' </summary>
    Public Class RestBestillingLinje
        Public Property Varenummer As String
        Public Property Kundenr As String
        Public Property Ordrenr As String
        Public Property AntallBestilt As Double
        Public Property AntallLevert As Double
        Public Property Dato As Date
        Public Property Bestillingskode As String
        Public Property Selgernr As String
        Public Property RabattProsent As Double
        Public Property Enhetspris As Double
        Public Property Ordretype As String
        Public Property Rekvisisjonsnr As String
        Public Property Fakturatype As String
        Public Property Varetype As String
        Public Property ForventetLeveringsdato As Date
        Public Property Bekreftet As String
        Public Property AntallRest As Double
    End Class

    ''' <summary>
    ''' Reads back-order lines with a direct select joining the REST and RESK tables on the customer
    ''' number. It can filter by part number, by customer number, by both, or by neither.
    ''' </summary>
    Public Shared Function RestBestillinger(delenummer As String, kundenr As String, server As Iseries.Server) As List(Of RestBestillingLinje)
        Dim restBestillingsListe As New List(Of RestBestillingLinje)
        ' Table names are qualified with the library path from SystemSettings, so the same query
        ' runs against whichever library is configured.
        Dim reskTable As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        Dim restTable As String = SystemSettings.LibPath & ".REST" & Chr(34)

        Using da As New iDB2Command

            ' Each column is given an alias, and the reader loop below looks values up by these
            ' aliases, so selected columns may be reordered without breaking the mapping.
            Dim sqlCommand As String = "select " & _
                            "evnrfv varenummer," & _
                            "eknrfv kundenr," & _
                            "enrfv ordrenr," & _
                            "ebtpfv bestkode," & _
                            "ebesfv bestant," & _
                            "elevfv levant," & _
                            "edatfv dato," & _
                            "esnrfv selgernr," & _
                            "erabfv rabattprosent," & _
                            "eeprfv enhetspris," & _
                            "estpfv ordretype," & _
                            "erekfv rekvnr," & _
                            "eftpfv fakturatype," & _
                            "etxtfv varetekst," & _
                            "eflvfv forventetdato," & _
                            "eflbfv bekreftet," & _
                            "eautfv autpakksedd," & _
                            "erstfv restant," & _
                            "elnrfv lagernr," & _
                            "rktofr rkundenr," & _
                            "rnvnfr kundenavn" & _
                            " from " & restTable & " right join " & reskTable & " on rktofr=eknrfv "

            ' Adds a where clause and its parameters according to which filters are non-empty. The
            ' text before it ends in a space, so appending works. Parameters are added in marker
            ' order: with both filters given, delenr binds to the first ? and kundenr to the
            ' second. With both empty, no clause is added and the whole join is read.
            If delenummer <> "" And kundenr <> "" Then
                sqlCommand &= "where evnrfv=? and eknrfv=?"
                da.Parameters.Add(New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Value = delenummer})
                da.Parameters.Add(New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Value = kundenr})
            ElseIf delenummer <> "" And kundenr = "" Then
                sqlCommand &= "where evnrfv=?"
                da.Parameters.Add(New iDB2Parameter("delenr", iDB2DbType.iDB2Char) With {.Value = delenummer})
            ElseIf delenummer = "" And kundenr <> "" Then
                sqlCommand &= "where eknrfv=?"
                da.Parameters.Add(New iDB2Parameter("kundenr", iDB2DbType.iDB2Char) With {.Value = kundenr})
            End If

            ' The command text and connection are set only after the filter branch has finished
            ' building the text and its parameters.
            da.CommandText = sqlCommand
            da.Connection = server.Connection

            Dim reader As iDB2DataReader = da.ExecuteReader
            While reader.Read
                ' The right join also brings customers without a back order; they give no line.
                If IsDBNull(reader("varenummer")) Then Continue While
                Dim linje As New RestBestillingLinje
                With linje
                    .Varenummer = reader("varenummer").ToString.Trim
                    .Kundenr = reader("kundenr").ToString.Trim
                    .Ordrenr = reader("ordrenr").ToString.Trim
                    .Bestillingskode = reader("bestkode").ToString.Trim
                    ' Numeric and date columns are assigned to Double and Date by implicit
                    ' conversion. Every row that passes the null check must have non-null,
                    ' convertible values in these columns, or the assignment throws.
                    .AntallBestilt = reader("bestant")
                    .AntallLevert = reader("levant")
                    .Dato = reader("dato")
                    .Selgernr = reader("selgernr").ToString.Trim
                    .RabattProsent = reader("rabattprosent")
                    .Enhetspris = reader("enhetspris")
                    .Ordretype = reader("ordretype").ToString.Trim
                    .Rekvisisjonsnr = reader("rekvnr").ToString.Trim
                    .Fakturatype = reader("fakturatype").ToString.Trim
                    .ForventetLeveringsdato = reader("forventetdato")
                    .Bekreftet = reader("bekreftet").ToString.Trim
                    ' The outstanding quantity comes straight from the restant column; it is not
                    ' computed from the ordered and delivered quantities.
                    .AntallRest = reader("restant")
                End With
                restBestillingsListe.Add(linje)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return restBestillingsListe
    End Function

    ''' <summary>
    ''' One purchase-order row returned by dtp038r, mapped by column position 0 to 7. Every value is
    ''' kept as untrimmed text.
    ''' </summary>
    Public Class OrderDetails
        Public Property PartNr As String
        Public Property Storenr As String
        Public Property Bestnr As String
        Public Property Besttype As String
        Public Property Bestdato As String
        Public Property BestAnt As String
        Public Property Restnotert As String
        Public Property Leveringsuke As String
    End Class

    ''' <summary>
    ''' Lists the order rows for the instance's Partnumber by calling dtp038r with that single
    ''' parameter and reading its result set.
    ''' </summary>
    Public Function GetOrderDetails(server As Iseries.Server) As List(Of OrderDetails)
        Dim orderDetailsList As New List(Of OrderDetails)

        Using cmd As New iDB2Command
            Dim reader As iDB2DataReader
            Dim param1 As iDB2Parameter

            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp038r(?)"

                param1 = New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                ' Uses the instance key, so Load or the Partnumber setter must run first.
                param1.Value = Partnumber
                .Parameters.Add(param1)
            End With
            reader = cmd.ExecuteReader

            While reader.Read
                Dim orderDetail As New OrderDetails
                With orderDetail
                    .PartNr = reader(0).ToString
                    .Storenr = reader(1).ToString
                    .Bestnr = reader(2).ToString
                    .Besttype = reader(3).ToString
                    .Bestdato = reader(4).ToString
                    .BestAnt = reader(5).ToString
                    .Restnotert = reader(6).ToString
                    .Leveringsuke = reader(7).ToString
                End With
                orderDetailsList.Add(orderDetail)
            End While
            ' The reader is closed before the command is disposed. It is then set to Nothing, as
            ' in the other readers here.
            reader.Close()
            reader = Nothing
        End Using

        Return orderDetailsList
    End Function

    ''' <summary>
    ''' This and the following backing fields are written only by Load, or by their public setters.
    ''' Each holds the trimmed text of one dlw893cl output.
    ''' </summary>
    Private m_costprice As String
    Public Property Costprice() As String
        Get
            Return m_costprice
        End Get
        Set(ByVal value As String)
            m_costprice = value
        End Set
    End Property

    Private m_disp_amount As String
    ''' <summary>
    ''' Holds the returned disp_antall value as text.
    ''' </summary>
    Public Property Disp_Amount() As String
        Get
            Return m_disp_amount
        End Get
        Set(ByVal value As String)
            m_disp_amount = value
        End Set
    End Property

    Private m_reserved_workshop As String
    ''' <summary>
    ''' Holds the reservert_verksted output as text.
    ''' </summary>
    Public Property Reserved_Workshop() As String
        Get
            Return m_reserved_workshop
        End Get
        Set(ByVal value As String)
            m_reserved_workshop = value
        End Set
    End Property

    Private m_rest_customer As String
    ''' <summary>
    ''' Holds the restnotert_kunder output as text.
    ''' </summary>
    Public Property Rest_Customer() As String
        Get
            Return m_rest_customer
        End Get
        Set(ByVal value As String)
            m_rest_customer = value
        End Set
    End Property

    Private m_sum_suggested_ordered As String
    ''' <summary>
    ''' Holds sum_foresl_best as text.
    ''' </summary>
    Public Property Sum_Suggested_Ordered() As String
        Get
            Return m_sum_suggested_ordered
        End Get
        Set(ByVal value As String)
            m_sum_suggested_ordered = value
        End Set
    End Property

    Private m_sum_ordered As String
    ''' <summary>
    ''' Holds sum_best as text.
    ''' </summary>
    Public Property Sum_Ordered() As String
        Get
            Return m_sum_ordered
        End Get
        Set(ByVal value As String)
            m_sum_ordered = value
        End Set
    End Property

    Private m_stock_amount As String
    ''' <summary>
    ''' Holds the beholdning output as text.
    ''' </summary>
    Public Property Stock_Amount() As String
        Get
            Return m_stock_amount
        End Get
        Set(ByVal value As String)
            m_stock_amount = value
        End Set
    End Property

    Private m_suggested_ordered As String
    ''' <summary>
    ''' Holds foresl_best as text.
    ''' </summary>
    Public Property Suggested_Ordered() As String
        Get
            Return m_suggested_ordered
        End Get
        Set(ByVal value As String)
            m_suggested_ordered = value
        End Set
    End Property

    Private m_ordered As String
    ''' <summary>
    ''' Holds i_best as text.
    ''' </summary>
    Public Property Ordered() As String
        Get
            Return m_ordered
        End Get
        Set(ByVal value As String)
            m_ordered = value
        End Set
    End Property

    Private m_rest_imp As String
    ''' <summary>
    ''' Holds rest_imp as text.
    ''' </summary>
    Public Property Rest_Imp() As String
        Get
            Return m_rest_imp
        End Get
        Set(ByVal value As String)
            m_rest_imp = value
        End Set
    End Property

    Private m_amount_sold_1_12 As String
    ''' <summary>
    ''' Holds ant_solgt_mnd as one text value, not split per month.
    ''' </summary>
    Public Property Amount_Sold_1_12() As String
        Get
            Return m_amount_sold_1_12
        End Get
        Set(ByVal value As String)
            m_amount_sold_1_12 = value
        End Set
    End Property

    Private m_text_month_1_12 As String
    ''' <summary>
    ''' Holds tekst_mnd as one text value, not split per month.
    ''' </summary>
    Public Property Text_Month_1_12() As String
        Get
            Return m_text_month_1_12
        End Get
        Set(ByVal value As String)
            m_text_month_1_12 = value
        End Set
    End Property

    Private m_salesprice As String
    ''' <summary>
    ''' Holds uts_pris_m_mva as text.
    ''' </summary>
    Public Property Salesprice() As String
        Get
            Return m_salesprice
        End Get
        Set(ByVal value As String)
            m_salesprice = value
        End Set
    End Property

    Private m_salesprice_no_tax As String
    ''' <summary>
    ''' Holds uts_pris_u_mva as text.
    ''' </summary>
    Public Property Salesprice_No_Tax() As String
        Get
            Return m_salesprice_no_tax
        End Get
        Set(ByVal value As String)
            m_salesprice_no_tax = value
        End Set
    End Property

    Private m_nettoprice As String
    ''' <summary>
    ''' Holds the nettopris output as text.
    ''' </summary>
    Public Property Nettoprice() As String
        Get
            Return m_nettoprice
        End Get
        Set(ByVal value As String)
            m_nettoprice = value
        End Set
    End Property

    Private m_last_bought_date As String
    ''' <summary>
    ''' Holds sist_kjopt_dato as text, unparsed.
    ''' </summary>
    Public Property Last_Bought_Date() As String
        Get
            Return m_last_bought_date
        End Get
        Set(ByVal value As String)
            m_last_bought_date = value
        End Set
    End Property

    Private m_last_sold_date As String
    ''' <summary>
    ''' Holds sist_solgt_dato as text, unparsed.
    ''' </summary>
    Public Property Last_Sold_Date() As String
        Get
            Return m_last_sold_date
        End Get
        Set(ByVal value As String)
            m_last_sold_date = value
        End Set
    End Property

    Private m_max_discount As String
    ''' <summary>
    ''' Holds the maksrabatt output as text.
    ''' </summary>
    Public Property Max_Discount() As String
        Get
            Return m_max_discount
        End Get
        Set(ByVal value As String)
            m_max_discount = value
        End Set
    End Property

    Private m_new_partnumber As String
    ''' <summary>
    ''' Holds nytt_varenr as returned by Load.
    ''' </summary>
    Public Property New_Partnumber() As String
        Get
            Return m_new_partnumber
        End Get
        Set(ByVal value As String)
            m_new_partnumber = value
        End Set
    End Property

    Private m_old_partnumber As String
    ''' <summary>
    ''' Holds gmlt_varenr as returned by Load.
    ''' </summary>
    Public Property Old_Partnumber() As String
        Get
            Return m_old_partnumber
        End Get
        Set(ByVal value As String)
            m_old_partnumber = value
        End Set
    End Property

    Private m_alt_partnumber As String
    ''' <summary>
    ''' Holds alt_varenr as returned by Load.
    ''' </summary>
    Public Property Alt_Partnumber() As String
        Get
            Return m_alt_partnumber
        End Get
        Set(ByVal value As String)
            m_alt_partnumber = value
        End Set
    End Property

    Private m_location As String
    ''' <summary>
    ''' Holds the lokalisering output as text.
    ''' </summary>
    Public Property Location() As String
        Get
            Return m_location
        End Get
        Set(ByVal value As String)
            m_location = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_parttext, declared with the key fields at the top of the class. It is filled
    ''' from the varetekst output of Load.
    ''' </summary>
    Public Property Parttext() As String
        Get
            Return m_parttext
        End Get
        Set(ByVal value As String)
            m_parttext = value
        End Set
    End Property
End Class
End Namespace
