' Holds one car's stock-list entry as plain string fields, each starting as an empty string rather
' than Nothing.
Imports IBM.Data.DB2.iSeries

Namespace Bilsalg
Public Class LagerListeBil
    Public regnr As String = ""
    Public merke As String = ""
    Public modell As String = ""
    Public aarsmodell As String = ""
    Public regdato As String = ""
    Public status As String = ""
    Public ankommetlagerdato As String = ""
    Public forventetlevert As String = ""

End Class
End Namespace
