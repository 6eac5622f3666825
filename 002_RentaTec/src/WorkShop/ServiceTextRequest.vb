' Holds a text line request for a workshop order and maps its returned status code to Norwegian
' text.
Namespace WorkShop
Public Class ServiceTextRequest
    Public ordernr As String
    Public datalinenr As String
    Public sequencenr As String
    Public linetype As String
    Public onlyinvoice As String
    Public text As String
    Public replacetxt As String
    Public offer As String
    ''' <summary>
    ''' Only opnr starts as an empty string; every other field starts as Nothing.
    ''' </summary>
    Public opnr As String = ""
    Public returnedstatus As String
    Public ReadOnly Property ReturnedStatusText() As String
        Get
            Dim res As String = ""
            Select Case returnedstatus
                ' "00" has its own text only in this class. "99" and every unlisted code share
                ' "Ukjent feil.".
                Case "00"
                    res = "Ingen feil."
                Case "51"
                    res = "Ikke funnet."
                Case "52"
                    res = "Finnes fra før."
                Case "53"
                    res = "Ikke tillatt."
                Case "56"
                    res = "Tidligere slettet."
                Case "99"
                    res = "Ukjent feil."
                Case Else
                    res = "Ukjent feil."
            End Select
            Return res
        End Get
    End Property

End Class
End Namespace
