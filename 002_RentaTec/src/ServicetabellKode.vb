''' <summary>
''' A plain code and text pair for one service table entry; both fields start as empty strings,
''' never Nothing.
''' </summary>
Public Class ServicetabellKode

    Public Kode As String
    Public Tekst As String

    Sub New()

        Me.Kode = ""
        Me.Tekst = ""

    End Sub

End Class
