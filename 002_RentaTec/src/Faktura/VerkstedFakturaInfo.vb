' Plain data holder for one invoice record. Every field is a public String that starts as ""
' rather than Nothing, and nothing here converts, validates or formats the amounts, dates or codes
' it carries.
Namespace Faktura
    Public Class VerkstedFakturaInfo
        Public ordrenr As String = ""
        Public ordredato As String = ""
        Public belop As String = ""
        Public ordrestatus As String = ""
        Public fakturatype As String = ""
        Public formularkode As String = ""
        Public antall_kopier As String = ""
        Public formularkode_kopier As String = ""
        Public skriverid As String = ""
        Public fakturadato As String = ""
        Public forfallsdato As String = ""
        Public forfallstid As String = ""
        Public regnr As String = ""
        Public regnrbeskrivelse As String = ""
        Public betalerskundenr As String = ""
        Public betalersnavn As String = ""
        Public cmdreturkode As String = ""
    End Class
End Namespace
