' Plain data holder for one order row: string fields default to empty, flags to False and integer
' totals to zero, so no field starts as Nothing.
Namespace Tidreg
Public Class TidregOrdre
    Public Regnr As String = ""
    Public Ordrenr As String = ""
    Public Inndato As String = ""
    Public Tavledato As String = ""
    Public TavleKlokke As String = ""
    Public TavleAntallMinutter As String = ""
    Public MekanikerId As String = ""
    Public MekanikerNavn As String = ""
    Public MekanikerStempletInn As Boolean = False
    Public OrdreStempletInn As Boolean = False
    Public TotaltStemplet As Integer = 0
    Public TotaltFakturerbartStemplet As Integer = 0
    Public Dagboknr As Integer = 0

End Class
End Namespace
