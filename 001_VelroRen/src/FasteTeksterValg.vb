Option Strict On
Public Class FasteTeksterValg
    Private _valgtFastTekst As String = ""
    ' The ID of the text shown in tbTekst for editing; 0 while tbTekst holds a new text.
    Private _endreId As Integer

    Public ReadOnly Property ValgtFastTekst() As String
        Get
            Return _valgtFastTekst
        End Get
    End Property

    ''' <summary>
    ''' Opens a new server connection with the credentials in LoginHelper. Each caller disposes it
    ''' through Using, so each load, save or delete gets its own connection.
    ''' </summary>
    Private Function Koble() As RentaTec.Iseries.Server
        Dim server As New RentaTec.Iseries.Server
        server.Userid = LoginHelper.UserName
        server.Password = LoginHelper.Password
        server.Serveraddress = LoginHelper.ServerAdr
        server.Connect(True)
        Return server
    End Function

    ''' <summary>
    ''' Rebuilds the list from the server each time and wires each display's events to this form. It
    ''' ends by resetting the editor, so after a save or delete tbTekst is empty and _endreId is 0.
    ''' </summary>
    Private Sub VisTekster(ByVal server As RentaTec.Iseries.Server)
        flpTekster.Controls.Clear()
        Dim mc As New RentaTec.Customer.MessageCenter
        For Each ft In mc.HentFasteMeldingstekster(server)
            Dim tekst As New FastTekstDisplay
            tekst.ID = ft.ID
            tekst.Meldingstekst = ft.Tekst
            AddHandler tekst.OnValgt, AddressOf Tekst_OnValgt
            AddHandler tekst.OnEndre, AddressOf Tekst_OnEndre
            flpTekster.Controls.Add(tekst)
        Next
        btnNy_Click(Nothing, Nothing)
    End Sub

    Private Sub FasteTeksterValg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Using server = Koble()
            RentaTec.CyvetraInfo.SystemInfo.LagSMSTeksterTabell(server)
            VisTekster(server)
            server.Close()
        End Using
    End Sub

    Private Sub Tekst_OnValgt(ByVal sender As Object)
        ' Setting DialogResult to OK closes the form when it is shown modally, with ValgtFastTekst
        ' holding the chosen text.
        _valgtFastTekst = CType(sender, FastTekstDisplay).Meldingstekst
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Tekst_OnEndre(ByVal sender As Object)
        Dim tekst = CType(sender, FastTekstDisplay)
        ' Remembering the ID makes the next save update this text instead of adding a new one.
        _endreId = tekst.ID
        tbTekst.Text = tekst.Meldingstekst
        btnSlett.Enabled = True
    End Sub

    Private Sub btnNy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNy.Click
        _endreId = 0
        tbTekst.Text = ""
        btnSlett.Enabled = False
    End Sub

    Private Sub btnLagre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLagre.Click
        Using server = Koble()
            Dim mc As New RentaTec.Customer.MessageCenter
            ' A zero ID means the editor holds a new text, so it is added; any other ID updates
            ' that text in place.
            If _endreId = 0 Then
                mc.LagreFastMeldingstekst(tbTekst.Text, server)
            Else
                mc.EndreFastMeldingstekst(_endreId, tbTekst.Text, server)
            End If
            VisTekster(server)
            server.Close()
        End Using
    End Sub

    Private Sub btnSlett_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSlett.Click
        Using server = Koble()
            Dim mc As New RentaTec.Customer.MessageCenter
            ' btnSlett is enabled by Tekst_OnEndre and disabled by btnNy_Click, so _endreId names
            ' the text being edited when this runs.
            mc.SlettFastMeldingstekst(_endreId, server)
            VisTekster(server)
            server.Close()
        End Using
    End Sub
End Class
