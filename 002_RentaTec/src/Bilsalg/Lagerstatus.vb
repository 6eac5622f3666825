' Carries a car's stock status values and a return code, all as strings, with no behaviour of its
' own.
Imports IBM.Data.DB2.iSeries

Namespace Bilsalg
Public Class Lagerstatus
    Public Regnr As String
    Public Bilstatus As String
    Public Lagersekvens As String
    Public Solgtsekvens As String
    Public AntallAnmerkninger As String
    Public AntallStyrskode As String

    Public Returkode As String
End Class
End Namespace
