Option Strict On
''' <summary>
''' User control that shows one stored message text and offers two buttons, one to choose it and one
''' to edit it. Setting Meldingstekst stores the text and copies it to the label, while
''' UpdateTekstField changes only the label. Choosing connects to the server with the LoginHelper
''' credentials, records through MessageCenter that the text with this ID was used, and then raises
''' OnValgt. A failure there only shows a message box, and OnValgt is still raised. Editing just
''' raises OnEndre and leaves the work to the host form.
''' </summary>
Public Class FastTekstDisplay
    Public Sub UpdateTekstField(ByVal tekst As String)
        lblMldTxt.Text = tekst
    End Sub
    Public Event OnValgt(ByVal sender As Object)
    Public Event OnEndre(ByVal sender As Object)
    Private _mldtxt As String
    Private _id As Integer
    Private Sub btnVelg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVelg.Click
        Try
            Using server As New RentaTec.Iseries.Server
                With server
                    .Userid = LoginHelper.UserName
                    .Password = LoginHelper.Password
                    .Serveraddress = LoginHelper.ServerAdr
                    .Connect(True)
                    Dim mc As New RentaTec.Customer.MessageCenter
                    mc.OppdaterFastMeldingstekstBrukt(Me.ID, server)
                    .Close()
                End With
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        RaiseEvent OnValgt(Me)
    End Sub
    Private Sub btnEndre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEndre.Click
        RaiseEvent OnEndre(Me)
    End Sub
    Public Property Meldingstekst() As String
        Get
            Return _mldtxt
        End Get
        Set(ByVal value As String)
            _mldtxt = value
            Me.lblMldTxt.Text = _mldtxt
        End Set
    End Property
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
End Class
