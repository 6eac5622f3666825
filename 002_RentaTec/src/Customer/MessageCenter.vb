' Stores reusable message texts in SMSTEKSTER and sends, lists and deletes messages through the
' iDB2 provider. Each method builds its own command on the caller's server connection, so the
' methods do not depend on each other's call order. OppdaterFastMeldingstekstBrukt maintains the
' usage count (SMSTRANK) and last-used stamp (SMSTSBD), and HentFasteMeldingstekster can sort on
' either. Sending, deleting and log lookup call ixneRa stored procedures, and success is read from
' codes passed back in InputOutput parameters.
Imports IBM.Data.DB2.iSeries
Namespace Customer
Public Class MessageCenter
    ''' <summary>
    ''' One SMSTEKSTER row as loaded by HentFasteMeldingstekster: SMSTID and SMSTTXT only, without
    ''' usage count or stamp.
    ''' </summary>
    Public Class FastMeldingstekst
        Property ID As Integer
        Property Tekst As String
    End Class

    ''' <summary>
    ''' Reads the current SMSTRANK, writes it back plus one, and stamps SMSTSBD with local time as a
    ''' yyyyMMddHHmm number. An unknown id leaves the count at 0 and the update matches no row.
    ''' </summary>
    Public Sub OppdaterFastMeldingstekstBrukt(id As Integer, server As Iseries.Server)
        Dim naa As Date = Date.Now
        ' Parts are padded to two digits so the stamp has a fixed width: month 3, day 5, hour 9,
        ' minute 7 give the year followed by 03050907, and later times are always numerically
        ' larger.
        Dim year As String = naa.Year
        Dim mnd As String = naa.Month
        If mnd.Length = 1 Then mnd = "0" & mnd
        Dim dag As String = naa.Day
        If dag.Length = 1 Then dag = "0" & dag
        Dim time As String = naa.Hour
        If time.Length = 1 Then time = "0" & time
        Dim minut As String = naa.Minute
        If minut.Length = 1 Then minut = "0" & minut
        Dim countvalue As Integer = 0

        Using command = New iDB2Command
            command.Connection = server.Connection

            'Hent forrige verdi:
            command.CommandText = "select SMSTRANK from " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER where SMSTID= " & id
            ' The reader must be closed before the same command runs the update below.
            Dim reader = command.ExecuteReader
            If reader.Read Then
                countvalue = reader.Item("SMSTRANK") + 1
            End If
            reader.Close()
            reader = Nothing

            command.CommandText = "update " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER set SMSTSBD=" & CLng(year & mnd & dag & time & minut) & ", SMSTRANK=" & (countvalue) & " where SMSTID=" & id
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Function HentFasteMeldingstekster(server As Iseries.Server, Optional sortering As String = "opprettet") As List(Of FastMeldingstekst)
        Dim Meldingstekster As New List(Of FastMeldingstekst)

        Using cmd As New iDB2Command
            cmd.CommandText = "select * from " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER"

            ' Any unrecognised sortering value falls back to newest SMSTID first, the same as the
            ' default.
            Select Case sortering
                Case "opprettet" : cmd.CommandText &= " order by SMSTID desc"
                Case "oftestbrukt" : cmd.CommandText &= " order by SMSTRANK desc"
                Case "sistbrukt" : cmd.CommandText &= " order by SMSTSBD desc"
                Case Else : cmd.CommandText &= " order by SMSTID desc"
            End Select

            cmd.Connection = server.Connection
            Dim reader As iDB2DataReader = cmd.ExecuteReader
            Do While reader.Read
                Dim MS As New FastMeldingstekst
                MS.ID = reader("SMSTID")
                MS.Tekst = reader("SMSTTXT").ToString
                Meldingstekster.Add(MS)
            Loop
            reader.Close()
            reader = Nothing
        End Using
        Return Meldingstekster
    End Function

    Public Sub EndreFastMeldingstekst(id As Integer, tekst As String, server As Iseries.Server)
        ' Quotes are removed because the text is placed inside a single-quoted SQL literal, so a
        ' text containing them is saved without them.
        tekst = tekst.Replace("'", "")
        tekst = tekst.Replace("""", "")

        Using cmd As New iDB2Command
            cmd.CommandText = "update " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER set SMSTTXT='" & tekst & "' where SMSTID=" & id
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using

    End Sub

    Public Sub LagreFastMeldingstekst(tekst As String, server As Iseries.Server)
        ' New rows start with SMSTRANK 0 and an SMSTSBD below any stamp
        ' OppdaterFastMeldingstekstBrukt writes, so unused texts sort last; SMSTID is left for the
        ' database to fill.
        tekst = tekst.Replace("'", "")
        tekst = tekst.Replace("""", "")

        Using cmd As New iDB2Command
            cmd.CommandText = "insert into " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER (SMSTTXT,SMSTRANK,SMSTSBD) values ('" & tekst & "',0,000101010101)"
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using

    End Sub

    Public Sub SlettFastMeldingstekst(id As Integer, server As Iseries.Server)

        Using cmd As New iDB2Command
            cmd.CommandText = "delete from " & SystemSettings.Sql_Write_Lib & ".SMSTEKSTER where SMSTID=" & id
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using

    End Sub

    ''' <summary>
    ''' A non-empty mottaker is bound to both the phone and e-mail conditions, so either kind
    ''' matches; empty means all recipients. Dates are compared as text, so their format must sort
    ''' in date order.
    ''' </summary>
    Public Function MsgHistorikk(mottaker As String, fradato As String, tildato As String, server As Iseries.Server) As List(Of MsgHistorikkItem)
        Dim lst As New List(Of MsgHistorikkItem)

        Using cmd As New iDB2Command
            cmd.CommandTimeout = 240
            cmd.Connection = server.Connection
            If mottaker <> "" Then
                cmd.CommandText = "select FTNRFS,FEADFS,FTXTFS,FSD2FS,FSK2FS,FSD3FS,FSK3FS,FMNRFS,FSTSFS from " & SystemSettings.Sql_Dagv_Lib & ".DSIF001 where (FTNRFS=? or FEADFS=?) and FSD2FS BETWEEN ? AND ? order by FSD2FS desc"
                ' The ? markers are positional, so parameters must be added as phone, e-mail, from
                ' date, to date.
                Dim pTlf As New iDB2Parameter("mottakertlf", iDB2DbType.iDB2Char)
                pTlf.Value = mottaker
                cmd.Parameters.Add(pTlf)
                Dim pEpost As New iDB2Parameter("mottakerepost", iDB2DbType.iDB2Char)
                pEpost.Value = mottaker
                cmd.Parameters.Add(pEpost)
            Else
                cmd.CommandText = "select FTNRFS,FEADFS,FTXTFS,FSD2FS,FSK2FS,FSD3FS,FSK3FS,FMNRFS,FSTSFS from " & SystemSettings.Sql_Dagv_Lib & ".DSIF001 where FSD2FS BETWEEN ? AND ? order by FSD2FS desc"
            End If
            Dim pFra As New iDB2Parameter("fradato", iDB2DbType.iDB2Char)
            pFra.Value = fradato
            cmd.Parameters.Add(pFra)
            Dim pTil As New iDB2Parameter("tildato", iDB2DbType.iDB2Char)
            pTil.Value = tildato
            cmd.Parameters.Add(pTil)
            Dim reader As iDB2DataReader = Nothing
            ' Any exception is swallowed, so the caller gets the rows read so far, possibly none.
            Try
                reader = cmd.ExecuteReader
                Do While reader.Read
                    Dim itm As New MsgHistorikkItem

                    ' A non-blank phone column marks the row as SMS; otherwise the e-mail address
                    ' is the recipient.
                    If reader("FTNRFS").trim <> "" Then
                        itm.mottaker = reader("FTNRFS").ToString
                        itm.erSms = True
                    Else
                        itm.mottaker = reader("FEADFS").ToString
                        itm.erSms = False
                    End If

                    itm.tekst = reader("FTXTFS").ToString
                    itm.planlagt_sendt_dato = reader("FSD2FS").ToString
                    itm.planlagt_sendt_kl = reader("FSK2FS").ToString
                    itm.sendt_dato = reader("FSD3FS").ToString
                    itm.sendt_kl = reader("FSK3FS").ToString
                    itm.linjenr = reader("FMNRFS").ToString
                    itm.status = reader("FSTSFS").ToString
                    lst.Add(itm)
                Loop
                reader.Close()
                ' Cleared so the Finally block does not close it a second time.
                reader = Nothing
            Catch ex As Exception

            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try
        End Using

        Return lst
    End Function

    ''' <summary>
    ''' Fields default to "" or False, so unset values are empty rather than Nothing; dates and
    ''' times stay raw text.
    ''' </summary>
    Public Class MsgHistorikkItem
        Public mottaker As String = ""
        Public tekst As String = ""
        Public planlagt_sendt_dato As String = ""
        Public planlagt_sendt_kl As String = ""
        Public sendt_dato As String = ""
        Public sendt_kl As String = ""
        Public erSms As Boolean = False
        Public linjenr As String = ""
        Public status As String = ""
    End Class

    ''' <summary>
    ''' Sends code "23" in the second parameter and returns True only when the procedure passes back
    ''' "00" there.
    ''' </summary>
    Public Function DeleteMessage(msgnr As String, server As Iseries.Server) As Boolean
        Dim result As Boolean = False
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp324r(?,?)"
            Dim p0 As New iDB2Parameter("mldnr", iDB2DbType.iDB2Char)
            p0.Direction = ParameterDirection.InputOutput
            p0.Value = msgnr

            Dim p1 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            p1.Direction = ParameterDirection.InputOutput
            p1.Value = "23"

            cmd.Parameters.Add(p0)
            cmd.Parameters.Add(p1)

            cmd.ExecuteNonQuery()
            If p1.Value = "00" Then
                result = True
            Else
                result = False
            End If

        End Using
        Return result
    End Function

    ''' <summary>
    ''' Columns are read by position 0 to 8, so the mapping depends on the column order of dtp041r's
    ''' result set; no rows gives an empty list.
    ''' </summary>
    Public Function GetMessageLog(number As String, server As Iseries.Server) As List(Of MessageHistoryItem)
        Dim messages As New List(Of MessageHistoryItem)
        Dim msghistorikk As MessageHistoryItem
        Using cmd As New iDB2Command
            cmd.CommandTimeout = 240
            cmd.CommandText = "call ixneRa.dtp041r(?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("nummer", iDB2DbType.iDB2Char)
            p1.Direction = ParameterDirection.InputOutput
            p1.Value = number
            cmd.Parameters.Add(p1)

            Dim READER As iDB2DataReader = cmd.ExecuteReader()
            While READER.Read
                msghistorikk = New MessageHistoryItem
                With msghistorikk
                    .Number = READER.Item(0).ToString
                    .Description = READER.Item(1).ToString
                    .Planned_Send_Date = READER.Item(2).ToString
                    .Planned_Send_Time = READER.Item(3).ToString
                    .Send_Date = READER.Item(4).ToString
                    .Send_Time = READER.Item(5).ToString
                    .Message = READER.Item(6).ToString
                    .LinjeNr = READER.Item(7).ToString
                    .Status = READER.Item(8).ToString
                End With
                messages.Add(msghistorikk)
            End While
            READER.Close()
            READER = Nothing
        End Using
        Return messages
    End Function

    ''' <summary>
    ''' Adds "mailto:" unless already present in any case, escapes subject and body, and joins them
    ''' with ? then &amp;: address x, subject "Hi there", body "ok" gives
    ''' mailto:x?subject=Hi%20there&amp;body=ok. Returns False only if Process.Start throws.
    ''' </summary>
    Public Function OpenEmail(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
        Dim result As Boolean = True
        Dim startup As String = EmailAddress
        If LCase(Left(startup, 7)) <> "mailto:" Then
            startup = "mailto:" & startup
        End If

        If Subject <> "" Then
            startup = startup & "?subject=" & Uri.EscapeDataString(Subject)
        End If

        If Body <> "" Then
            startup = startup & IIf(Subject = "", "?", "&")
            startup = startup & "body=" & Uri.EscapeDataString(Body)
        End If

        Try
            Process.Start(startup)
        Catch
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Pads one-character values: 7 gives "07", 12 stays "12".
    ''' </summary>
    Private Function Format2Digit(digit As Integer) As String
        Dim res As String = digit
        If res.Length = 1 Then
            res = "0" & res
        End If
        Return res
    End Function

    ''' <summary>
    ''' Produces dd/MM/yyyy text for the send date parameter of dtp239r.
    ''' </summary>
    Private Function GetSendDate(d As DateTime) As String
        Dim day As Integer = d.Day
        Dim month As Integer = d.Month
        Dim year As Integer = d.Year
        Return Format2Digit(day) & "/" & Format2Digit(month) & "/" & year.ToString
    End Function

    ''' <summary>
    ''' Seconds are always ":00", so SendDate is used only to the minute.
    ''' </summary>
    Private Function GetSendTime(d As DateTime) As String
        Dim hour As Integer = d.Hour
        Dim minute As Integer = d.Minute
        Return Format2Digit(hour) & ":" & Format2Digit(minute) & ":00"
    End Function

    ''' <summary>
    ''' Makes one dtp239r call per number in Numbers, all sharing one send date and time; an empty
    ''' list returns "".
    ''' </summary>
    Public Function SendSmsMessage(SmsMessage As SmsMessage, server As Iseries.Server, Optional isMassQue As Boolean = False) As String
        Dim return_code As String = ""
        Dim send_date = GetSendDate(SmsMessage.SendDate)
        Dim send_time = GetSendTime(SmsMessage.SendDate)
        For Each mobnr In SmsMessage.Numbers
            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dtp239r(?,?,?,?,?,?)"
                End With

                Dim p0 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                p0.Direction = ParameterDirection.InputOutput
                ' Code "96" is sent when isMassQue is set, "97" otherwise.
                If isMassQue Then
                    p0.Value = "96"
                Else
                    p0.Value = "97"
                End If

                Dim p1 As New iDB2Parameter("mobnr", iDB2DbType.iDB2Char)
                p1.Direction = ParameterDirection.InputOutput
                p1.Value = mobnr

                Dim p2 As New iDB2Parameter("melding", iDB2DbType.iDB2Char)
                p2.Direction = ParameterDirection.InputOutput
                p2.Value = SmsMessage.Msg

                Dim p3 As New iDB2Parameter("senddate", iDB2DbType.iDB2Char)
                p3.Direction = ParameterDirection.InputOutput
                p3.Value = send_date

                Dim p4 As New iDB2Parameter("sendkl", iDB2DbType.iDB2Char)
                p4.Direction = ParameterDirection.InputOutput
                p4.Value = send_time

                Dim p5 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                p5.Direction = ParameterDirection.InputOutput
                ' "22" is only the value sent in; the value passed back after the call is the
                ' return code.
                p5.Value = "22"

                With cmd.Parameters
                    .Add(p0)
                    .Add(p1)
                    .Add(p2)
                    .Add(p3)
                    .Add(p4)
                    .Add(p5)
                End With
                cmd.ExecuteNonQuery()

                ' The first code other than "00" is kept while remaining numbers are still sent:
                ' codes "00", "05", "00" return "05".
                If return_code = "" Or return_code = "00" Then
                    return_code = p5.Value.ToString.Trim
                End If


            End Using
        Next
        Return return_code
    End Function

End Class
End Namespace
