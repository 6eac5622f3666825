Option Strict On
''' <summary>
''' Form that sends one SMS message through the server, with the login settings kept in
''' UserSettings.txt under the user's application-data folder. On load the file's first three lines
''' (server, user, password) are trimmed, stored in LoginHelper, and used to read system info that
''' sets the SQL write library. If this fails, the SetUser dialog saves new settings and the form
''' closes, because they apply only after a restart. Placeholder texts clear on focus and return
''' when a box is left empty. Enter is suppressed and newlines become spaces, so the message stays
''' on one line. A send reply of "00" counts as success.
''' </summary>
Public Class Form1
    Private Shared configpath As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
    Private Sub tbSmsNumbers_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmsNumbers.GotFocus
        If tbSmsNumbers.Text = "[Mobiltelefon nummer mottaker]" Then
            tbSmsNumbers.Text = ""
        End If
    End Sub

    Private Sub tbSmsNumbers_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmsNumbers.LostFocus
        If tbSmsNumbers.Text = "" Then
            tbSmsNumbers.Text = "[Mobiltelefon nummer mottaker]"
        End If
    End Sub

    Private Sub tbSmsMsg_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmsMsg.GotFocus
        If tbSmsMsg.Text = "[meldingstekst]" Then
            tbSmsMsg.Text = ""
        End If
    End Sub

    Private Sub tbSmsMsg_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSmsMsg.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub tbSmsMsg_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmsMsg.LostFocus
        If tbSmsMsg.Text = "" Then
            tbSmsMsg.Text = "[meldingstekst]"
        End If
    End Sub

    Private Sub lnkSendSms_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSendSms.LinkClicked
        Using server As New RentaTec.Iseries.Server
            With server
                .Userid = LoginHelper.UserName
                .Password = LoginHelper.Password
                .Serveraddress = LoginHelper.ServerAdr
                Dim connected As Boolean = False
                Try
                    .Connect(True)
                    connected = True
                    Dim rfc As New RentaTec.Customer.MessageCenter
                    Dim Ms As New RentaTec.Customer.SmsMessage
                    Ms.Msg = tbSmsMsg.Text
                    Ms.Numbers.Add(tbSmsNumbers.Text)
                    Ms.SendDate = Now.Date
                    If rfc.SendSmsMessage(Ms, server, False) = "00" Then
                        MsgBox("Meldingen ble sendt", MsgBoxStyle.Information, "Melding sendt")
                        tbSmsMsg.Text = ""
                        tbSmsNumbers.Text = ""
                    Else
                        MsgBox("Meldingen ble ikke sendt.", MsgBoxStyle.Critical, "Melding ikke sendt")
                    End If
                    .Close()
                Catch ex As Exception
                    If connected Then
                        MsgBox("Meldingen ble ikke sendt: " & ex.Message, MsgBoxStyle.Critical, "Melding ikke sendt")
                        Exit Sub
                    End If
                    MsgBox("Kunne ikke koble til LordeVan. Vennligst legg inn serveradresse og brukerinformasjon.", MsgBoxStyle.Critical, "Kunne ikke logge inn")
                    Dim fb As New SetUser
                    If fb.ShowDialog = DialogResult.Cancel Then
                        MsgBox("Avslutter program....", MsgBoxStyle.Information, "Avbryter..")
                        Me.Close()
                    Else
                        Dim usrconnect As String = "" & fb.tbServerAdr.Text & vbNewLine & fb.tbUserId.Text & vbNewLine & fb.tbPassword.Text & vbNewLine & "Yes"
                        IO.File.WriteAllText(configpath & "\UserSettings.txt", usrconnect)
                    End If
                    MsgBox("Programmet må startes på nytt for at de nye innstillingene skal tre i kraft. Trykk OK og start deretter programmet på nytt.", MsgBoxStyle.Information, "Omstart kreves")
                    End
                End Try
            End With
        End Using
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ff As New RentaTec.CyvetraInfo.SystemInfo
        Try
            Dim usrtekst As String = IO.File.ReadAllText(configpath & "\UserSettings.txt")
            Dim usrsplit() As String = usrtekst.Split(CChar(vbNewLine))
            Dim Myserver As String = usrsplit(0).Trim
            Dim MyUser As String = usrsplit(1).Trim
            Dim MyPass As String = usrsplit(2).Trim
            LoginHelper.ServerAdr = Myserver
            LoginHelper.UserName = MyUser
            LoginHelper.Password = MyPass
            Using server As New RentaTec.Iseries.Server
                With server
                    .Userid = LoginHelper.UserName
                    .Password = LoginHelper.Password
                    .Serveraddress = LoginHelper.ServerAdr
                    .Connect(True)
                    ff.GetInfo(server)
                    RentaTec.SystemSettings.Sql_Write_Lib = ff.SqlLib
                    .Close()
                End With
            End Using
        Catch ex As Exception
            MsgBox("Påloggingsinformasjon er ikke satt opp enda.", MsgBoxStyle.Information, "Pålogging")
            MsgBox("Kunne ikke koble til LordeVan. Vennligst legg inn serveradresse og brukerinformasjon.", MsgBoxStyle.Critical, "Kunne ikke logge inn")
            Dim fb As New SetUser
            If fb.ShowDialog = DialogResult.Cancel Then
                MsgBox("Avslutter program....", MsgBoxStyle.Information, "Avbryter..")
                Me.Close()
            Else
                Dim usrconnect As String = "" & fb.tbServerAdr.Text & vbNewLine & fb.tbUserId.Text & vbNewLine & fb.tbPassword.Text & vbNewLine & "Yes"
                IO.File.WriteAllText(configpath & "\UserSettings.txt", usrconnect)
                MsgBox("Programmet må startes på nytt for at de nye innstillingene skal tre i kraft. Trykk OK og start deretter programmet på nytt.", MsgBoxStyle.Information, "Omstart kreves")
                Me.Close()
            End If
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim fb As New SetUser
        If fb.ShowDialog = DialogResult.Cancel Then
            MsgBox("Ingen innstillinger ble endret....", MsgBoxStyle.Information, "Avbryter..")
        Else
            Dim usrconnect As String = "" & fb.tbServerAdr.Text & vbNewLine & fb.tbUserId.Text & vbNewLine & fb.tbPassword.Text & vbNewLine & "Yes"
            IO.File.WriteAllText(configpath & "\UserSettings.txt", usrconnect)

        End If
    End Sub

    Private Sub tbSmsMsg_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmsMsg.TextChanged
        tbSmsMsg.Text = tbSmsMsg.Text.Replace(vbNewLine, " ")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim MeldingsTekstValg As New FasteTeksterValg
        MeldingsTekstValg.Owner = Me.ParentForm
        MeldingsTekstValg.StartPosition = FormStartPosition.CenterParent
        If MeldingsTekstValg.ShowDialog = DialogResult.OK Then
            tbSmsMsg.Text = MeldingsTekstValg.ValgtFastTekst
        End If
        MeldingsTekstValg.Dispose()

    End Sub
End Class
