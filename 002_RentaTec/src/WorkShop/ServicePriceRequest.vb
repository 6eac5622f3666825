' Holds the string fields of one order line request, such as amount, discount, price, sales
' channel, tax code and operation code and number. ReturnedStatusText maps the status code in
' returnedstatus to Norwegian text.
Namespace WorkShop
Public Class ServicePriceRequest
    Public ordernr As String
    Public datalinenr As String
    Public sequencenr As String
    Public linetype As String
    Public onlyinvoice As String
    Public amount As String
    Public discount As String
    Public price As String
    Public saleschannel As String
    Public taxcode As String
    Public text As String
    Public operationcode As String
    Public operationnr As String
    Public offer As String
    Public returnedstatus As String
    Public ReadOnly Property ReturnedStatusText() As String
        Get
            Dim res As String = ""
            Select Case returnedstatus
                Case "51"
                    res = "Ikke funnet."
                Case "52"
                    res = "Finnes fra før."
                Case "53"
                    res = "Ikke tillatt."
                Case "54"
                    res = "Ugyldig linjenr."
                Case "56"
                    res = "Tidligere slettet."
                Case "61"
                    res = "Feil i kun på faktura."
                Case "65"
                    res = "Feil i momskode."
                Case "66"
                    res = "Feil i pris."
                Case "67"
                    res = "Feil i tekst."
                Case "68"
                    res = "Feil i salgskanal."
                Case "69"
                    res = "Feil i operasjonskode."
                Case "70"
                    res = "Feil i operasjonsnr."
                ' "99" yields an empty string, while any unlisted value yields "Ukjent feil.", so
                ' an empty result is not the same as an unknown code. "52" is listed here but not
                ' in ServicePartRequest.
                Case "99"
                    res = ""
                Case Else
                    res = "Ukjent feil."
            End Select
            Return res
        End Get
    End Property

End Class
End Namespace
