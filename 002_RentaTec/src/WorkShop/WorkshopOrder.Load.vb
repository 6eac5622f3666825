' Loads workshop order lines and reads or changes order data on the IBM i server by calling server
' programs through iDB2Command with positional InputOutput character parameters. Load fills the
' order's line state: it reads line rows, classifies each by its type code, and adds them to
' Items. It hides lines whose text starts with *BELOP, and after the reader is closed it deletes
' the last such line through DeletePriceLine. The other methods each open a command on the
' server's connection, seed their parameters, run the call, and read results back from the same
' parameters or from a data reader. Return codes written back by the programs decide whether a
' value is used (GetJournalId) or which ExecuteOrderReturnCode is reported (ReOpenOrder).
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries
Imports RentaTec.WorkshopOrderLinesItem.LineType
Imports RentaTec.WorkShop.WorkshopOrder
Namespace WorkShop
Partial Public Class WorkshopOrder

#Region "Properties"

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Rebuilds the line list for ordernr from the rows returned by dtp025R; offerPar is passed as
    ''' the second call parameter and again to DeletePriceLine, and defaults to an empty string when
    ''' no offer is given.
    ''' </summary>
    Public Sub Load(ByVal ordernr As String, ByVal server As Server, Optional ByVal offerPar As String = "")
        ' A fresh list is assigned on every call, so loading twice does not keep the lines of an
        ' earlier load in this field.
        _lineslist = New List(Of WorkshopOrderLinesItem)

        Using cmd As New iDB2Command()
            cmd.Connection = server.Connection()

            ' Both ? markers are bound in the order the parameters are added below: order number
            ' first, offer second.
            cmd.CommandText = "call ixneRa.dtp025R(?,?)"

            Dim par As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = ordernr

            Dim par2 As New iDB2Parameter("tilbud", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            par2.Value = offerPar

            cmd.Parameters.Add(par)
            cmd.Parameters.Add(par2)

            ' Each row is read by column position: text, type code, sequence number, data line
            ' number, then four info fields in columns 4 to 7.
            Dim dr As iDB2DataReader = cmd.ExecuteReader()

            ' Holds the most recent *BELOP price line seen; if several occur, only the last one
            ' survives the loop and is deleted afterwards.
            Dim lastPriceLine As WorkshopOrderLinesItem = Nothing

            While dr.Read()

                ' Reset per row, so only a row matched as *BELOP in this iteration is left out of
                ' Items.
                Dim deleteLastPriceLine As Boolean = False

                Dim newLine As New WorkshopOrderLinesItem()

                With newLine
                    .Ordernr = ordernr
                    ' The text is kept untrimmed here; the *BELOP test below trims its own copy.
                    .Txt = dr.Item(0).ToString()

                    ' Trimmed so padded codes from the character column match the Case labels.
                    Dim type As String = dr.Item(1).ToString().Trim()

                    .Sequencenr = dr.Item(2).ToString()
                    .Datalinenr = dr.Item(3).ToString()

                    ' Case labels compare whole strings, so "TX*" matches only that literal code,
                    ' not every code beginning with TX.
                    Select Case type
                        Case "TX*", "TXT", "TXF", "TXR"
                            .LineType = LineType.TextLine

                            ' Of the text codes, only TXR gets a permit whose second flag is
                            ' False.
                            If type = "TXT" Then .Permit = New Permits(True, True)
                            If type = "TXF" Or type = "TX*" Then .Permit = New Permits(True, True)
                            If type = "TXR" Then .Permit = New Permits(True, False)

                        Case "DLD", "DLF"
                            .LineType = LineType.PartLine
                            .Permit = New Permits(True, True)
                        Case "BLF"
                            .LineType = LineType.PriceLine
                            .Permit = New Permits(True, True)
                        ' BVB is the only price code given a False second permit flag.
                        Case "BVB"
                            .LineType = LineType.PriceLine
                            .Permit = New Permits(True, False)
                        Case "BLB", "BOB"
                            .LineType = LineType.PriceLine

                            If type = "BLB" Then .Permit = New Permits(True, True)
                            If type = "BOB" Then .Permit = New Permits(True, True)

                            ' The length check keeps Substring(0, 6) from throwing on shorter
                            ' texts; for example a trimmed text of "*Belop 120" gives "*Belop",
                            ' upper-cased to "*BELOP", so the line is hidden, while "*BEL" skips
                            ' the test. Only BLB and BOB lines are tested this way.
                            If .Txt.Trim().Length() >= 6 Then
                                If .Txt.Trim().Substring(0, 6).ToUpper() = "*BELOP" Then
                                    'Hide BELOP lines
                                    lastPriceLine = newLine
                                    deleteLastPriceLine = True
                                End If
                            End If

                        ' Unknown codes become Other and keep whatever Permit the new item starts
                        ' with, since none is assigned here.
                        Case Else
                            .LineType = LineType.Other
                    End Select

                    ' The trimmed code is stored alongside the mapped LineType, so callers can
                    ' still tell, say, BLB from BOB.
                    .LineTypeTxt = type

                    .Lineinfo = dr.Item(4).ToString().Trim()
                    .LineExtraInfo = dr.Item(5).ToString().Trim()
                    .OperasjonNr = dr.Item(6).ToString().Trim()
                    .Salgskanal = dr.Item(7).ToString().Trim()
                End With

                ' A hidden line is built fully but never added, so it stays out of Items even if
                ' the delete below fails.
                If Not deleteLastPriceLine Then Me.Items.Add(newLine)
            End While

            ' The reader is closed before DeletePriceLine runs, so the result set is finished
            ' before further calls go through the same server.
            dr.Close()
            dr = Nothing

            'Hide BELOP lines
            If Not lastPriceLine Is Nothing Then

                Try
                    ' One delete is issued per load at most, using the order, sequence and data
                    ' line numbers of the last hidden line; earlier hidden lines are only left out
                    ' of Items.
                    DeletePriceLine(lastPriceLine.Ordernr, lastPriceLine.Sequencenr, lastPriceLine.Datalinenr, server, offerPar)
                Catch ex As Exception
                    ' A failed delete is shown to the user and swallowed, so Load still returns
                    ' with the lines it read.
                    MsgBox(ex.ToString())
                End Try


            End If

        End Using
    End Sub

    ''' <summary>
    ''' Asks dtp245R for the part status of an order and returns the trimmed text the program writes
    ''' back into the return-code parameter.
    ''' </summary>
    Public Shared Function GetPartStatus(ByVal ordernr As String, ByVal server As Server) As String
        Dim status As String = ""

        Using cmd = New iDB2Command()
            With cmd

                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp245R(?,?)"

                Dim par1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                par1.Direction = ParameterDirection.InputOutput
                par1.Value = ordernr

                Dim par2 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                par2.Direction = ParameterDirection.InputOutput
                ' The status is read from this same InputOutput parameter, so if the program
                ' leaves it unchanged the caller gets the seed "01" back.
                par2.Value = "01"

                .Parameters.Add(par1)
                .Parameters.Add(par2)

                .ExecuteNonQuery()

                status = par2.Value.ToString().Trim()
            End With
        End Using
        

        Return status
    End Function


    ''' <summary>
    ''' Returns one inner list of four strings per row from dtp045R, in column order; with no rows
    ''' the result is an empty list, not Nothing.
    ''' </summary>
    Public Shared Function GetPartList(ByVal ordernr As String, ByVal server As Server) As List(Of List(Of String))
        Dim results As List(Of List(Of String)) = New List(Of List(Of String))

        Using cmd As New iDB2Command()
            cmd.CommandText = "call ixneRa.dtp045R(?)"

            cmd.Connection = server.Connection

            Dim par As New iDB2Parameter("ordernr", iDB2DbType.iDB2Char)
            par.Direction = ParameterDirection.InputOutput
            par.Value = ordernr

            cmd.Parameters.Add(par)

            Dim dr As iDB2DataReader = cmd.ExecuteReader()

            ' The Finally closes the reader even when reading a row throws, before the Using
            ' disposes the command.
            Try
                While dr.Read()
                    Dim item As List(Of String) = New List(Of String)

                    ' Each column value is converted to String as it is added, so columns 0 to 3
                    ' land in positions 0 to 3 of the inner list.
                    item.Add(dr.Item(0))
                    item.Add(dr.Item(1))
                    item.Add(dr.Item(2))
                    item.Add(dr.Item(3))

                    results.Add(item)
                End While
            Finally
                dr.Close()
                dr = Nothing
            End Try
        End Using

        Return results
    End Function


    ''' <summary>
    ''' Returns the journal number for an order from dtp234r, or an empty string when the program
    ''' does not report success.
    ''' </summary>
    Public Shared Function GetJournalId(ByVal ordernr As String, ByVal server As Server) As String
        Dim journalId As String = ""

        Using cmd As New iDB2Command()
            cmd.CommandText = "call ixneRa.dtp234r(?,?,?)"

            cmd.Connection = server.Connection

            Dim par1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            par1.Direction = ParameterDirection.InputOutput
            par1.Value = ordernr

            Dim par2 As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            ' Seeded with a single space; the program writes the journal number back into this
            ' parameter.
            par2.Value = " "

            Dim par3 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            par3.Direction = ParameterDirection.InputOutput
            par3.Value = "01"


            With cmd.Parameters
                .Add(par1)
                .Add(par2)
                .Add(par3)
            End With

            cmd.ExecuteNonQuery()

            ' Only return code "00" counts as success; any other code, including an untouched seed
            ' "01", leaves journalId empty.
            If par3.Value.ToString().Trim() = "00" Then
                journalId = par2.Value.ToString().Trim()
            End If
        End Using

        Return journalId
    End Function


    ''' <summary>
    ''' Reads the order date from dtp317r as slash-separated day, month and year text and turns it
    ''' into a Date.
    ''' </summary>
    Public Shared Function HentOrdredato(ByVal ordrenr As String, ByVal server As Server) As Date
        Dim forfallsdato As Date
        Using cmd = New iDB2Command()
            With cmd

                .CommandText = "call ixneRa.dtp317r(?,?,?)"
                .Connection = server.Connection

                Dim par1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                par1.Direction = ParameterDirection.InputOutput
                par1.Value = ordrenr

                Dim par2 As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                par2.Direction = ParameterDirection.InputOutput
                par2.Value = ""

                Dim par3 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                par3.Direction = ParameterDirection.InputOutput
                ' Seeded with "01"; EndreOrdredato calls the same program with "21" and a
                ' filled-in date instead.
                par3.Value = "01"

                .Parameters.Add(par1)
                .Parameters.Add(par2)
                .Parameters.Add(par3)

                .ExecuteNonQuery()

                Dim ordredato As String = par2.Value.ToString().Trim()
                ' Parts are read as day, month, year in that order, so parts "07", "03" and a
                ' four-digit year give New Date(year, 3, 7); fewer than three parts makes the
                ' indexing below throw, and an empty part cannot be converted by CInt.
                Dim dateArray() As String = ordredato.Split("/")

                Dim day As Integer = CInt(dateArray(0))
                Dim month As Integer = CInt(dateArray(1))
                Dim year As Integer = CInt(dateArray(2))

                forfallsdato = New Date(year, month, day)
            End With
        End Using

        Return forfallsdato

    End Function

    ''' <summary>
    ''' Sends nyDato to dtp317r as dd/mm/yyyy text and returns the date the program writes back,
    ''' parsed the same way as in HentOrdredato.
    ''' </summary>
    Public Shared Function EndreOrdredato(ByVal ordrenr As String, ByVal nyDato As Date, ByVal server As Server) As Date
        Dim forfallsdato As Date = nyDato

        ' Day and month are padded to two digits, so day 5 becomes "05" and day 12 stays "12"; the
        ' year is written as is.
        Dim day As String = nyDato.Day

        If day.Length() = 1 Then
            day = "0" & day
        End If

        Dim month As String = nyDato.Month()

        If month.Length() = 1 Then
            Month = "0" & month
        End If

        Dim year As String = nyDato.Year()
        Dim ordredato = day & "/" & month & "/" & year

        Using cmd = New iDB2Command()
            With cmd

                .CommandText = "call ixneRa.dtp317r(?,?,?)"
                .Connection = server.Connection

                Dim par1 As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                par1.Direction = ParameterDirection.InputOutput
                par1.Value = ordrenr

                Dim par2 As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                par2.Direction = ParameterDirection.InputOutput
                par2.Value = ordredato

                Dim par3 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                par3.Direction = ParameterDirection.InputOutput
                ' Seeded with "21" where HentOrdredato uses "01", with the new date already in the
                ' date parameter.
                par3.Value = "21"

                .Parameters.Add(par1)
                .Parameters.Add(par2)
                .Parameters.Add(par3)

                .ExecuteNonQuery()

                ' The text written back replaces nyDato as the result, so the caller gets the date
                ' the program returned rather than the one passed in.
                ordredato = par2.Value.ToString().Trim()
                Dim dateArray() As String = ordredato.Split("/")

                day = dateArray(0)
                month = dateArray(1)
                year = dateArray(2)

                ' The string parts are converted to integers as New Date is called; a non-numeric
                ' part throws.
                forfallsdato = New Date(year, month, day)


            End With
        End Using

        Return forfallsdato

    End Function


    ''' <summary>
    ''' Fetches the order's state from dtp223cl and copies all nineteen outputs other than the
    ''' return code into a new OrderItem.
    ''' </summary>
    Public Function GetOrderstatus(ByVal orderid As String, ByVal server As Server) As OrderItem
        Dim retVal As New OrderItem

        Using cmd = New iDB2Command()

            Dim paramOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            paramOrdrenr.Direction = ParameterDirection.InputOutput
            paramOrdrenr.Value = orderid

            Dim paramOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
            paramOrdrestatus.Direction = ParameterDirection.InputOutput
            paramOrdrestatus.Value = ""

            Dim paramDelestatusA As New iDB2Parameter("delestatusA", iDB2DbType.iDB2Char)
            paramDelestatusA.Direction = ParameterDirection.InputOutput
            paramDelestatusA.Value = ""

            Dim paramDelestatusB As New iDB2Parameter("delestatusB", iDB2DbType.iDB2Char)
            paramDelestatusB.Direction = ParameterDirection.InputOutput
            paramDelestatusB.Value = ""

            Dim paramTidstatusTID As New iDB2Parameter("tidstatustid", iDB2DbType.iDB2Char)
            paramTidstatusTID.Direction = ParameterDirection.InputOutput
            paramTidstatusTID.Value = ""

            Dim paramTidstatusTIDR As New iDB2Parameter("tidstatustidr", iDB2DbType.iDB2Char)
            paramTidstatusTIDR.Direction = ParameterDirection.InputOutput
            paramTidstatusTIDR.Value = ""

            Dim paramRekvisjonsstatus As New iDB2Parameter("rekvisisjonsstatus", iDB2DbType.iDB2Char)
            paramRekvisjonsstatus.Direction = ParameterDirection.InputOutput
            paramRekvisjonsstatus.Value = ""

            Dim paramBelop As New iDB2Parameter("beløp", iDB2DbType.iDB2Char)
            paramBelop.Direction = ParameterDirection.InputOutput
            paramBelop.Value = ""

            Dim paramOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
            paramOrdredato.Direction = ParameterDirection.InputOutput
            paramOrdredato.Value = ""

            Dim paramFakturatype As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
            paramFakturatype.Direction = ParameterDirection.InputOutput
            paramFakturatype.Value = ""

            Dim paramFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
            paramFakturadato.Direction = ParameterDirection.InputOutput
            paramFakturadato.Value = ""

            Dim paramForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
            paramForfallsdato.Direction = ParameterDirection.InputOutput
            paramForfallsdato.Value = ""

            Dim paramForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
            paramForfallstid.Direction = ParameterDirection.InputOutput
            paramForfallstid.Value = ""

            Dim paramRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            paramRegnr.Direction = ParameterDirection.InputOutput
            paramRegnr.Value = ""

            Dim paramRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
            paramRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
            paramRegnrBeskrivelse.Value = ""

            Dim paramBetalerskundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
            paramBetalerskundenr.Direction = ParameterDirection.InputOutput
            paramBetalerskundenr.Value = ""

            Dim paramKundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
            paramKundenavn.Direction = ParameterDirection.InputOutput
            paramKundenavn.Value = ""

            Dim paramSmsMedBelop As New iDB2Parameter("smsbelop", iDB2DbType.iDB2Char)
            paramSmsMedBelop.Direction = ParameterDirection.InputOutput
            paramSmsMedBelop.Value = ""

            Dim paramSmsUtenBelop As New iDB2Parameter("sms", iDB2DbType.iDB2Char)
            paramSmsUtenBelop.Direction = ParameterDirection.InputOutput
            paramSmsUtenBelop.Value = ""

            Dim paramReturnCode As New iDB2Parameter("returcode", iDB2DbType.iDB2Char)
            paramReturnCode.Direction = ParameterDirection.InputOutput
            ' Seeded with "01" here; ReOpenOrder calls the same program with "09" and reads the
            ' code back.
            paramReturnCode.Value = "01"

            ' The twenty parameters are bound to the twenty ? markers by their position in this
            ' list, so inserting or reordering one shifts every later value.
            With cmd.Parameters
                .Add(paramOrdrenr)
                .Add(paramOrdrestatus)
                .Add(paramDelestatusA)
                .Add(paramDelestatusB)
                .Add(paramTidstatusTID)
                .Add(paramTidstatusTIDR)
                .Add(paramRekvisjonsstatus)
                .Add(paramBelop)
                .Add(paramOrdredato)
                .Add(paramFakturatype)
                .Add(paramFakturadato)
                .Add(paramForfallsdato)
                .Add(paramForfallstid)
                .Add(paramRegnr)
                .Add(paramRegnrBeskrivelse)
                .Add(paramBetalerskundenr)
                .Add(paramKundenavn)
                .Add(paramSmsMedBelop)
                .Add(paramSmsUtenBelop)
                .Add(paramReturnCode)
            End With

            With cmd
                .CommandText = "call ixneRa.dtp223cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                .ExecuteNonQuery()
            End With

            With retVal
                ' No value is trimmed here, unlike the other methods in this file, so callers get
                ' the parameter text exactly as returned.
                .Custname = paramKundenavn.Value.ToString()
                .Invoicedate = paramFakturadato.Value.ToString()
                .Invoicetype = paramFakturatype.Value.ToString()
                .Orderdate = paramOrdredato.Value.ToString()
                ' The order number is taken from the parameter after the call, so it reflects
                ' whatever the program wrote back into it.
                .Ordernr = paramOrdrenr.Value.ToString()
                .Orderstatus = paramOrdrestatus.Value.ToString()
                .PartstatusA = paramDelestatusA.Value.ToString()
                .PartstatusB = paramDelestatusB.Value.ToString()
                .Payerscustid = paramBetalerskundenr.Value.ToString()
                .Price = paramBelop.Value.ToString()
                .Regnr = paramRegnr.Value.ToString()
                .Regnrdesc = paramRegnrBeskrivelse.Value.ToString()
                .Rekvisjonstatus = paramRekvisjonsstatus.Value.ToString()
                .SmsWithoutPrice = paramSmsUtenBelop.Value.ToString()
                .SmsWithPrice = paramSmsMedBelop.Value.ToString()
                .Termindate = paramForfallsdato.Value.ToString()
                .Termintime = paramForfallstid.Value.ToString()
                .TidstatusTID = paramTidstatusTID.Value.ToString()
                .TidstatusTIDR = paramTidstatusTIDR.Value.ToString()
            End With

        End Using

        Return retVal

    End Function

    ''' <summary>
    ''' Calls dtp223cl with the return code seeded "09" and maps the code the program returns onto
    ''' ExecuteOrderReturnCode.
    ''' </summary>
    Public Function ReOpenOrder(ByVal ordernr As String, ByVal server As Server) As ExecuteOrderReturnCode
        ' Starts as success, so "00" and any code not listed below are reported as Success_00.
        Dim retVal As ExecuteOrderReturnCode = ExecuteOrderReturnCode.Success_00

        Using cmd = New iDB2Command()
            With cmd
                .CommandText = "call ixneRa.dtp223cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection

                Dim paramOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
                paramOrdrenr.Direction = ParameterDirection.InputOutput
                paramOrdrenr.Value = ordernr

                Dim paramOrdrestatus As New iDB2Parameter("ordrestatus", iDB2DbType.iDB2Char)
                paramOrdrestatus.Direction = ParameterDirection.InputOutput
                paramOrdrestatus.Value = ""

                Dim paramDelestatusA As New iDB2Parameter("delestatusA", iDB2DbType.iDB2Char)
                paramDelestatusA.Direction = ParameterDirection.InputOutput
                paramDelestatusA.Value = ""

                Dim paramDelestatusB As New iDB2Parameter("delestatusB", iDB2DbType.iDB2Char)
                paramDelestatusB.Direction = ParameterDirection.InputOutput
                paramDelestatusB.Value = ""

                Dim paramTidstatusTID As New iDB2Parameter("tidstatustid", iDB2DbType.iDB2Char)
                paramTidstatusTID.Direction = ParameterDirection.InputOutput
                paramTidstatusTID.Value = ""

                Dim paramTidstatusTIDR As New iDB2Parameter("tidstatustidr", iDB2DbType.iDB2Char)
                paramTidstatusTIDR.Direction = ParameterDirection.InputOutput
                paramTidstatusTIDR.Value = ""

                Dim paramRekvisjonsstatus As New iDB2Parameter("rekvisisjonsstatus", iDB2DbType.iDB2Char)
                paramRekvisjonsstatus.Direction = ParameterDirection.InputOutput
                paramRekvisjonsstatus.Value = ""

                Dim paramBelop As New iDB2Parameter("beløp", iDB2DbType.iDB2Char)
                paramBelop.Direction = ParameterDirection.InputOutput
                paramBelop.Value = ""

                Dim paramOrdredato As New iDB2Parameter("ordredato", iDB2DbType.iDB2Char)
                paramOrdredato.Direction = ParameterDirection.InputOutput
                paramOrdredato.Value = ""

                Dim paramFakturatype As New iDB2Parameter("fakturatype", iDB2DbType.iDB2Char)
                paramFakturatype.Direction = ParameterDirection.InputOutput
                paramFakturatype.Value = ""

                Dim paramFakturadato As New iDB2Parameter("fakturadato", iDB2DbType.iDB2Char)
                paramFakturadato.Direction = ParameterDirection.InputOutput
                paramFakturadato.Value = ""

                Dim paramForfallsdato As New iDB2Parameter("forfallsdato", iDB2DbType.iDB2Char)
                paramForfallsdato.Direction = ParameterDirection.InputOutput
                paramForfallsdato.Value = ""

                Dim paramForfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2Char)
                paramForfallstid.Direction = ParameterDirection.InputOutput
                paramForfallstid.Value = ""

                Dim paramRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                paramRegnr.Direction = ParameterDirection.InputOutput
                paramRegnr.Value = ""

                Dim paramRegnrBeskrivelse As New iDB2Parameter("regnrbeskrivelse", iDB2DbType.iDB2Char)
                paramRegnrBeskrivelse.Direction = ParameterDirection.InputOutput
                paramRegnrBeskrivelse.Value = ""

                Dim paramBetalerskundenr As New iDB2Parameter("betalerskundenr", iDB2DbType.iDB2Char)
                paramBetalerskundenr.Direction = ParameterDirection.InputOutput
                paramBetalerskundenr.Value = ""

                Dim paramKundenavn As New iDB2Parameter("kundenavn", iDB2DbType.iDB2Char)
                paramKundenavn.Direction = ParameterDirection.InputOutput
                paramKundenavn.Value = ""

                ' These names differ from those in GetOrderstatus, but binding follows position,
                ' so the call lines up the same way.
                Dim paramSmsMedBelop As New iDB2Parameter("smsMedBelop", iDB2DbType.iDB2Char)
                paramSmsMedBelop.Direction = ParameterDirection.InputOutput
                paramSmsMedBelop.Value = ""

                Dim paramSmsUtenBelop As New iDB2Parameter("smsUtenBelop", iDB2DbType.iDB2Char)
                paramSmsUtenBelop.Direction = ParameterDirection.InputOutput
                paramSmsUtenBelop.Value = ""

                Dim paramReturnCode As New iDB2Parameter("returcode", iDB2DbType.iDB2Char)
                paramReturnCode.Direction = ParameterDirection.InputOutput
                paramReturnCode.Value = "09"

                With .Parameters
                    .Add(paramOrdrenr)
                    .Add(paramOrdrestatus)
                    .Add(paramDelestatusA)
                    .Add(paramDelestatusB)
                    .Add(paramTidstatusTID)
                    .Add(paramTidstatusTIDR)
                    .Add(paramRekvisjonsstatus)
                    .Add(paramBelop)
                    .Add(paramOrdredato)
                    .Add(paramFakturatype)
                    .Add(paramFakturadato)
                    .Add(paramForfallsdato)
                    .Add(paramForfallstid)
                    .Add(paramRegnr)
                    .Add(paramRegnrBeskrivelse)
                    .Add(paramBetalerskundenr)
                    .Add(paramKundenavn)
                    .Add(paramSmsMedBelop)
                    .Add(paramSmsUtenBelop)
                    .Add(paramReturnCode)
                End With

                .ExecuteNonQuery()

                ' Trimmed before matching so that padded codes compare equal to the two-character
                ' labels.
                Select Case paramReturnCode.Value.ToString().Trim()

                    Case "32" : retVal = ExecuteOrderReturnCode.EditNotAllowed_32
                    Case "51" : retVal = ExecuteOrderReturnCode.OrderNotFound_51
                    Case "53" : retVal = ExecuteOrderReturnCode.NotAllowed_53
                    Case "61" : retVal = ExecuteOrderReturnCode.ParameterError_61
                    Case "62" : retVal = ExecuteOrderReturnCode.WarningBPartsExists_62
                    Case "63" : retVal = ExecuteOrderReturnCode.CannotExecute_63
                    Case "99" : retVal = ExecuteOrderReturnCode.UnkownError_99

                End Select

            End With
        End Using

        Return retVal

    End Function
#End Region

End Class
End Namespace
