' One order row for a list: seven public string fields, each initialised empty rather than
' Nothing.
Namespace SalesDesk
Public Class OrderListItem
    Public ordrenr As String = ""
    Public kundenr As String = ""
    Public navn As String = ""
    Public dato As String = ""
    Public ordresum As String = ""
    Public status As String = ""
    Public regnr As String = ""
End Class
End Namespace
