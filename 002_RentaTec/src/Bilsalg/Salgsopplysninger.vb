' Carries one car's sale details as public string fields, filled and read by other code; it has no
' methods.
Imports IBM.Data.DB2.iSeries

Namespace Bilsalg
Public Class Salgsopplysninger
    Public Regnr As String
    Public Salgssekvens As String
    Public Solgt_av_selgernr As String
    Public Solgt_dato As String
    Public Innbytte_regnr As String
    Public Registrerings_dato As String
    Public Kjoperkode As String
    Public Betalingsmåtekode As String

End Class
End Namespace
