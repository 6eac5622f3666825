' Carries two string values, Fra and Til, with no parsing or validation.
Namespace CRM
Public Class InnmeldtPeriode

    Public Property Fra As String
    Public Property Til As String

End Class
End Namespace
