' Holds one workshop order line as flat string fields. Each field is initialized to an empty
' string, so reads never return Nothing unless a caller assigns it, and no field is parsed or
' checked.
Namespace WorkShop
Public Class WorkshopOrderlineData
    Public ordernr As String = ""
    Public datalinenr As String = ""
    Public sequencenr As String = ""
    Public linetype As String = ""
    Public displayOption As String = ""
    Public text67 As String = ""
    Public replaceTxt As String = ""
    Public partorderCode As String = ""
    Public partnr As String = ""
    Public partpri As String = ""
    Public amount As String = ""
    Public discount As String = ""
    Public price As String = ""
    Public text25 As String = ""
    Public saleschannel As String = ""
    Public taxCode As String = ""
    Public unit As String = ""
    Public storenr As String = ""
    Public text40 As String = ""
    Public opcode As String = ""
    Public opnr As String = ""
End Class
End Namespace
