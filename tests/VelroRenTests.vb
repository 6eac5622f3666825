Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports RentaTec.Customer
Imports RentaTec.CyvetraInfo
Imports VelroRen

''' <summary>The SMS program's screens, driven through their own handlers (needs a display: Xvfb).</summary>
Public Class VelroRenTests

    ''' <summary>Answers the modal dialogs that a handler opens, in turn: message boxes are closed and
    ''' their captions kept; SetUser and FasteTeksterValg get the next answer.</summary>
    Private Class Dialogs
        Implements IDisposable
        ''' <summary>
        ''' Titles of the modal forms that were closed without an answer, in the order the timer
        ''' found them. Tests compare these with the expected message boxes.
        ''' </summary>
        Public ReadOnly Captions As New List(Of String)
        ''' <summary>
        ''' One answer for each SetUser or FasteTeksterValg dialog, used in turn. A dialog with no
        ''' answer left makes Dequeue throw, which is caught as a failure below.
        ''' </summary>
        Private ReadOnly answers As Queue(Of Action(Of Form))
        ' Forms already open (left by an earlier failure) are not answered.
        Private ReadOnly seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        ''' <summary>
        ''' Only the first failure is kept. Dispose rethrows it on the test's thread, where a throw
        ''' inside a timer tick would not surface.
        ''' </summary>
        Private failure As Exception
        ''' <summary>
        ''' A WinForms Timer ticks through the message loop, so it keeps firing while a handler sits
        ''' in a modal dialog's loop. That is how dialogs get answered from inside the call under
        ''' test.
        ''' </summary>
        Private WithEvents timer As New Timer With {.Interval = 50}

        Sub New(ParamArray answers() As Action(Of Form))
            Me.answers = New Queue(Of Action(Of Form))(answers)
            ' The timer starts at construction, so the Dialogs must exist before the handler that
            ' opens a dialog is invoked.
            timer.Start()
        End Sub

        Private Sub Answer(sender As Object, e As EventArgs) Handles timer.Tick
            ' ToList takes a snapshot, because closing forms changes Application.OpenForms during
            ' the loop.
            For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso Not seen.Contains(x)).ToList
                ' The form is marked before it is answered, so a dialog still open on the next
                ' tick is not handled twice.
                seen.Add(f)
                If TypeOf f Is SetUser OrElse TypeOf f Is FasteTeksterValg Then
                    Try
                        answers.Dequeue()(f)
                    Catch ex As Exception
                        failure = If(failure, ex)
                        ' Closing the dialog after a failed answer lets the handler under test
                        ' return instead of waiting forever.
                        f.Close()
                    End Try
                Else
                    Captions.Add(f.Text)
                    f.Close()
                End If
            Next
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            timer.Dispose()
            ' Because Dispose runs at the end of a Using block, a failed answer fails the test
            ' there.
            If failure IsNot Nothing Then Throw New Exception("A dialog's answer failed", failure)
        End Sub
    End Class

    Private Shared Sub Handle(target As Object, handler As String)
        ' Invokes a private instance event handler by its exact name, with Nothing for both sender
        ' and event args, as a click would but without the UI.
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {Nothing, Nothing})
    End Sub

    Private Shared ReadOnly Property SettingsFile As String
        Get
            ' Reads Form1's private shared configpath by reflection. The settings file the form
            ' loads and saves sits there as UserSettings.txt.
            Return GetType(Form1).GetField("configpath", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing) & "/UserSettings.txt"
        End Get
    End Property

    Private Shared Function SetUserAnswer(server As String, user As String, pass As String, result As DialogResult) As Action(Of Form)
        Return Sub(f)
                   Dim su = CType(f, SetUser)
                   su.tbServerAdr.Text = server
                   su.tbUserId.Text = user
                   su.tbPassword.Text = pass
                   ' Setting DialogResult on a modal form closes it, which returns control to the
                   ' handler that opened it.
                   su.DialogResult = result
               End Sub
    End Function

    Private Shared Function LoadForm1() As (Form As Form1, Captions As List(Of String))
        Dim form As New Form1
        ' A single SetUser answer that cancels is queued, so a load that asks for settings is
        ' refused.
        Using d As New Dialogs(SetUserAnswer("", "", "", DialogResult.Cancel))
            Handle(form, "Form1_Load")
            ' The Return runs Dispose first, so a failed answer throws before the caller sees the
            ' captions.
            Return (form, d.Captions)
        End Using
    End Function

    ''' <summary>Form1 started on good settings.</summary>
    Private Shared Function StartForm1() As Form1
        ' The settings file holds four lines: server address, user id, password and "Yes".
        File.WriteAllText(SettingsFile, Address & vbNewLine & UserId & vbNewLine & Password & vbNewLine & "Yes")
        Dim started = LoadForm1()
        ' No message box during load means sign-on succeeded without asking for settings.
        Assert.Empty(started.Captions)
        Return started.Form
    End Function

    Private Shared Function Tile(dialog As Form, tekst As String) As FastTekstDisplay
        Return CType(dialog, FasteTeksterValg).flpTekster.Controls.OfType(Of FastTekstDisplay).Single(Function(t) t.Meldingstekst = tekst)
    End Function

    <Fact>
    Public Sub VR_J1_StartSignsOnOrAsksForTheSettings()
        ' With no settings file, Form1_Load asks for them.
        File.Delete(SettingsFile)
        Dim form As New Form1
        Using d As New Dialogs(SetUserAnswer(Address, UserId, Password, DialogResult.OK))
            Handle(form, "Form1_Load")
            ' In this run the sign-on box, the failure message and a restart notice appear in that
            ' order, while the SetUser answer is saved.
            Assert.Equal({"Pålogging", "Kunne ikke logge inn", "Omstart kreves"}, d.Captions)
        End Using
        ' The answered settings are written back in the four-line form.
        Assert.Equal(Address & vbNewLine & UserId & vbNewLine & Password & vbNewLine & "Yes", File.ReadAllText(SettingsFile))

        ' Clearing Sql_Write_Lib first means the next assertion proves a good load sets it to
        ' LVSQLDTA.
        SystemSettings.Sql_Write_Lib = ""
        Dim started = LoadForm1()
        Assert.Empty(started.Captions)
        Assert.Equal("LVSQLDTA", SystemSettings.Sql_Write_Lib)
        Assert.Equal({Address, UserId, Password}, {LoginHelper.ServerAdr, LoginHelper.UserName, LoginHelper.Password})

        File.WriteAllText(SettingsFile, Address & vbNewLine & UserId & vbNewLine & "feil" & vbNewLine & "Yes")
        ' With a wrong password the sign-on fails. The queued Cancel answer then ends the load
        ' with "Avbryter..".
        Assert.Equal({"Pålogging", "Kunne ikke logge inn", "Avbryter.."}, LoadForm1().Captions)
    End Sub

    <Fact>
    Public Sub VR_J2_SendSmsToANumber()
        Dim server = Connect()
        ' Earlier queue rows for this number are cleared, so the Single below finds only this
        ' send.
        Exec(server, "delete from dagvdta.dsif001 where ftnrfs = ?", "4791234567")
        Dim form = StartForm1()
        ' No answers are queued: only message boxes are expected.
        Using d As New Dialogs()
            form.tbSmsNumbers.Text = "4791234567"
            form.tbSmsMsg.Text = "Bilen din er klar" & vbNewLine & "til henting"
            Handle(form, "lnkSendSms_LinkClicked")
            Assert.Equal({"Melding sendt"}, d.Captions)
            Assert.Equal({"", ""}, {form.tbSmsNumbers.Text, form.tbSmsMsg.Text})
            ' An empty number is not queued: dtp239r hands "22" back, and the form says so.
            form.tbSmsMsg.Text = "Uten nummer"
            Handle(form, "lnkSendSms_LinkClicked")
            ' With the number box emptied by the first send, the second send is refused. The
            ' message text is kept so it can be sent again.
            Assert.Equal({"Melding sendt", "Melding ikke sendt"}, d.Captions)
            Assert.Equal("Uten nummer", form.tbSmsMsg.Text)
        End Using
        Dim today = Date.Today.ToString("yyyyMMdd")
        Dim sent = New MessageCenter().MsgHistorikk("4791234567", today, today, server).Single
        Assert.Equal({"4791234567", "Bilen din er klar til henting", today, "000000"},
                     {sent.mottaker.Trim, sent.tekst.Trim, sent.planlagt_sendt_dato, sent.planlagt_sendt_kl})
        Assert.Equal(0, Scalar(server, "select count(*) from dagvdta.dsif001 where ftxtfs = ?", "Uten nummer"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VR_J4_J5_PickAFixedText()
        Dim server = Connect()
        ' LagSMSTeksterTabell is called first so the table exists for the insert.
        SystemInfo.LagSMSTeksterTabell(server)
        Exec(server, "delete from lvsqldta.smstekster where smsttxt = ?", "Velkommen til service")
        Exec(server, "insert into lvsqldta.smstekster (smsttxt, smstrank, smstsbd) values (?, 2, 0)", "Velkommen til service")
        Dim form = StartForm1()
        ' Taken in the yyyyMMddHHmm form that smstsbd uses, so the stored stamp can be
        ' range-checked.
        Dim before = CLng(Now.ToString("yyyyMMddHHmm"))
        ' The answer clicks Velg on the tile whose text matches.
        Using d As New Dialogs(Sub(f) Handle(Tile(f, "Velkommen til service"), "btnVelg_Click"))
            Handle(form, "Button1_Click")
        End Using
        Assert.Equal("Velkommen til service", form.tbSmsMsg.Text)
        ' Picking a text raises its rank from 2 to 3 and stamps smstsbd with the current minute.
        Assert.Equal(3L, CLng(Scalar(server, "select smstrank from lvsqldta.smstekster where smsttxt = ?", "Velkommen til service")))
        Assert.InRange(CLng(Scalar(server, "select smstsbd from lvsqldta.smstekster where smsttxt = ?", "Velkommen til service")),
                       before, CLng(Now.ToString("yyyyMMddHHmm")))
        server.Close()
    End Sub

    <Fact>
    Public Sub VR_J4_KeepFixedTextsInTheDialog()
        Dim server = Connect()
        ' With the table dropped, the dialog's first save has to work without it existing
        ' beforehand.
        Exec(server, "drop table if exists lvsqldta.smstekster")
        Dim form = StartForm1()
        Dim shown As New List(Of String)
        Using d As New Dialogs(Sub(f)
                                   Dim valg = CType(f, FasteTeksterValg)
                                   ' Saved with quotes, this text is found afterwards as "Dekkene
                                   ' er klare", so the quotes are removed.
                                   valg.tbTekst.Text = "Dekkene er 'klare'"
                                   Handle(valg, "btnLagre_Click")
                                   valg.tbTekst.Text = "Ring verkstedet"
                                   Handle(valg, "btnLagre_Click")
                                   ' Endre on a tile makes the next Lagre replace that tile's text
                                   ' instead of adding a new one.
                                   Handle(Tile(valg, "Dekkene er klare"), "btnEndre_Click")
                                   valg.tbTekst.Text = "Dekkene kan hentes"
                                   Handle(valg, "btnLagre_Click")
                                   Handle(Tile(valg, "Ring verkstedet"), "btnEndre_Click")
                                   ' Slett removes the tile selected through Endre.
                                   Handle(valg, "btnSlett_Click")
                                   ' The tiles are read before cancelling, while the dialog is
                                   ' still populated.
                                   shown.AddRange(valg.flpTekster.Controls.OfType(Of FastTekstDisplay).Select(Function(t) t.Meldingstekst))
                                   valg.DialogResult = DialogResult.Cancel
                               End Sub)
            Handle(form, "Button1_Click")
        End Using
        ' Cancelling the dialog puts the "[meldingstekst]" placeholder into the message box.
        Assert.Equal("[meldingstekst]", form.tbSmsMsg.Text)
        Assert.Equal({"Dekkene kan hentes"}, shown)
        ' The stored texts match the tiles, so each edit and delete reached the table.
        Assert.Equal({"Dekkene kan hentes"}, New MessageCenter().HentFasteMeldingstekster(server).Select(Function(t) t.Tekst))
        server.Close()
    End Sub

    <Fact>
    Public Sub VR_J3_ChangeSettings()
        Dim form = StartForm1()
        Dim changed = "ibmi-ny" & vbNewLine & "NYBRUKER" & vbNewLine & "hemmelig" & vbNewLine & "Yes"
        Using d As New Dialogs(SetUserAnswer("ibmi-ny", "NYBRUKER", "hemmelig", DialogResult.OK))
            Handle(form, "LinkLabel1_LinkClicked")
            ' A confirmed change of settings shows no message box.
            Assert.Empty(d.Captions)
        End Using
        Assert.Equal(changed, File.ReadAllText(SettingsFile))
        Using d As New Dialogs(SetUserAnswer(Address, UserId, Password, DialogResult.Cancel))
            Handle(form, "LinkLabel1_LinkClicked")
            ' Cancelling shows "Avbryter..", and the file keeps the earlier change.
            Assert.Equal({"Avbryter.."}, d.Captions)
        End Using
        Assert.Equal(changed, File.ReadAllText(SettingsFile))
    End Sub
End Class
