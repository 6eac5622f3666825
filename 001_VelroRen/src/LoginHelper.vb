Option Strict On
Public Module LoginHelper
    ''' <summary>
    ''' Koble reads these on each connection, so set them first.
    ''' </summary>
    Public UserName As String = ""
    Public Password As String = ""
    Public ServerAdr As String = ""
End Module
