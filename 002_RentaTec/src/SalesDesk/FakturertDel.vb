' Holds one billed line of an order as seven text properties; nothing here fills, validates or
' computes them.
Namespace SalesDesk
Public Class FakturertDel
    ''' <summary>
    ''' No field has an initializer, so each one is Nothing until it is set.
    ''' </summary>
    Private _ordrenr As String
    Private _delenr As String
    Private _tekst As String
    Private _antall As String
    Private _pris As String
    Private _rabatt As String
    Private _linjesum As String

    ''' <summary>
    ''' Ordrenr links the line to an order by value only; there is no reference to an order object.
    ''' </summary>
    Public Property Ordrenr() As String
        Get
            Return _ordrenr
        End Get
        Set(ByVal value As String)
            _ordrenr = value
        End Set
    End Property

    Public Property Delenr() As String
        Get
            Return _delenr
        End Get
        Set(ByVal value As String)
            _delenr = value
        End Set
    End Property

    Public Property Tekst() As String
        Get
            Return _tekst
        End Get
        Set(ByVal value As String)
            _tekst = value
        End Set
    End Property

    ''' <summary>
    ''' Antall, Pris, Rabatt and Linjesum are strings, so no arithmetic happens here; Linjesum is
    ''' stored as given and is not derived from the other three.
    ''' </summary>
    Public Property Antall() As String
        Get
            Return _antall
        End Get
        Set(ByVal value As String)
            _antall = value
        End Set
    End Property

    Public Property Pris() As String
        Get
            Return _pris
        End Get
        Set(ByVal value As String)
            _pris = value
        End Set
    End Property

    Public Property Rabatt() As String
        Get
            Return _rabatt
        End Get
        Set(ByVal value As String)
            _rabatt = value
        End Set
    End Property

    Public Property Linjesum() As String
        Get
            Return _linjesum
        End Get
        Set(ByVal value As String)
            _linjesum = value
        End Set
    End Property
End Class
End Namespace
