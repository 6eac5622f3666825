' Holds a single invoice-type string; it stays Nothing until assigned and is never validated.
Namespace SalesDesk
Public Class FakturertInfo
    Private _fakturatype As String
    Property Fakturatype() As String
        Get
            Return _fakturatype
        End Get
        Set(ByVal value As String)
            _fakturatype = value
        End Set
    End Property

End Class
End Namespace
