Option Strict On
''' <summary>
''' This declaration adds no members.
''' </summary>
Public Class SetUser

End Class
