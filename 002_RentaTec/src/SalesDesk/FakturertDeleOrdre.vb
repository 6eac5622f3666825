' Public string fields summarising one billed order, each starting empty.
Namespace SalesDesk
Public Class FakturertDeleOrdre
    Public Ordrenr As String = ""
    Public Kundenavn As String = ""
    Public Dato As String = ""
    Public Ordresum As String = ""
End Class
End Namespace
