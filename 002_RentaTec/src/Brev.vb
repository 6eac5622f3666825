''' <summary>
''' Placeholder letter class whose Merge method does nothing yet.
''' </summary>
Public Class Brev
    Public Sub Merge()

    End Sub
End Class
