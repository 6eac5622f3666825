' Department.All ignores its server argument and always returns a new, empty list.
Namespace WorkShop


    Public Class Department
        Sub New()

        End Sub

        Public Shared Function All(ByVal server As Iseries.Server) As Generic.List(Of Department)
            Dim deps As New Generic.List(Of Department)

            Return deps
        End Function
    End Class
End Namespace
