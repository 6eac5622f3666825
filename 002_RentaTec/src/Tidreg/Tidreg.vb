' Declares two plain data holders with no methods. Every field is a public String that starts as
' an empty string, so a new instance has no Nothing fields and nothing is parsed or checked.
Namespace Tidreg
    Public Class StemplingsInfo
        Public ansattnr As String = ""
        Public ansattstatus As String = ""
        Public ordrenr As String = ""
        Public arbeidstype As String = ""
        Public faktkode As String = ""
        Public avdnr As String = ""
        Public inndato As String = ""
        Public innkl As String = ""
        Public utdato As String = ""
        Public utkl As String = ""
        Public returkode As String = ""
        Public skiftkode As String = ""
        Public lopenr As String = ""
        ''' <summary>
        ''' Even this field is text, so any arithmetic on it needs a conversion first.
        ''' </summary>
        Public antallmin As String = ""
    End Class

    ''' <summary>
    ''' Same pattern: four text fields with no validation of format or order.
    ''' </summary>
    Public Class ArbeidsMatriseInfo
        Public dato As String = ""
        Public frakl As String = ""
        Public tilkl As String = ""
        Public kode As String = ""
    End Class
End Namespace
