' Carries one part line of a workshop order as public string fields, and turns the status code
' left in returnedstatus into Norwegian text for the user. Every field, quantities and prices
' included, is a plain string with no checks, so values are passed on exactly as set.
Namespace WorkShop
Public Class ServicePartRequest
    ''' <summary>
    ''' These fields have no initializers, so they start as Nothing, unlike WorkshopOrderlineData,
    ''' whose fields start as empty strings.
    ''' </summary>
    Public ordernr As String
    Public datalinenr As String
    Public sequencenr As String
    Public linetype As String
    Public onlyinvoice As String
    Public delivercode As String
    Public partnr As String
    Public amount As String
    Public amountdelivered As String
    Public amountrest As String
    Public ordercode As String
    Public restcode As String
    Public discount As String
    Public price As String
    Public parttxt As String
    Public saleschannel As String
    Public taxcode As String
    Public unitdesc As String
    Public storenr As String
    Public proginfo As String
    Public progdata As String
    Public offer As String
    Public returnedstatus As String
    ''' <summary>
    ''' Matches returnedstatus exactly against the listed codes. Any other value falls to Case Else
    ''' and yields "Ukjent feil.", including Nothing, an empty string, or a padded code such as "51
    ''' ". Trim the status before reading this property.
    ''' </summary>
    Public ReadOnly Property ReturnedStatusText() As String
        Get
            Dim res As String = ""
            Select Case returnedstatus
                Case "51"
                    res = "Ikke funnet."
                Case "53"
                    res = "Ikke tillatt."
                Case "54"
                    res = "Ugyldig linjenr."
                Case "56"
                    res = "Tidligere slettet."
                Case "61"
                    res = "Feil i -kun på faktura-."
                Case "62"
                    res = "Feil i skaffekode."
                Case "63"
                    res = "Feil i delenummer."
                Case "64"
                    res = "Feil i antall."
                Case "65"
                    res = "Feil i mvakode."
                Case "66"
                    res = "Feil i pris."
                Case "67"
                    res = "Feil i tekst."
                Case "68"
                    res = "Feil i salgskanal."
                Case "69"
                    res = "Varenummer er ikke på lager. Restnoter eller reserver delen. Del blir levert på ordre når den er bestilt og ankommet delelager."
                Case "70"
                    res = "Feil i bestillingskode."
                Case "71"
                    res = "Delen tidligere restnotert på denne ordren."
                Case "81"
                    res = "Varenummer er ikke på lager med angitte antall. Kan reserveres."
                Case "82"
                    res = "Delen er reservert på annen ordre. Du kan overstyre denne reservasjonen ved å velge dette i felt for Lev. alt."
                Case "83"
                    res = "Alternativt varenummer."
                Case "84"
                    res = "Miljøavgiftskode."
                Case Else
                    res = "Ukjent feil."
            End Select
            Return res
        End Get
    End Property

End Class
End Namespace
