' Holds a note string plus sekvens and sperret strings, all defaulting to empty.
Namespace Tidreg
Public Class StemplingsNote
    Public note As String = ""
    Public sekvens As String = ""
    Public sperret As String = ""
End Class
End Namespace
