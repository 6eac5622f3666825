' Holds one note as seven text properties with no behaviour of its own. Every backing field starts
' as an empty string, so a new Note never returns Nothing until a caller assigns it.
Namespace SalesDesk
''' <summary>
''' Nothing in this class loads, saves or checks its values, so any rules on length or format must
''' be kept by the code that fills it.
''' </summary>
Public Class Note

    Private _sekvens As String = ""
    Private _tekst As String = ""
    Private _korttekst As String = ""
    Private _endrekode As String = ""
    Private _opprettetav As String = ""
    Private _skrevettil As String = ""
    Private _lestav As String = ""

    Public Property Sekvens() As String
        Get
            Return _sekvens
        End Get
        Set(ByVal value As String)
            _sekvens = value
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

    Public Property KortTekst() As String
        Get
            Return _korttekst
        End Get
        Set(ByVal value As String)
            _korttekst = value
        End Set
    End Property

    Public Property Endrekode() As String
        Get
            Return _endrekode
        End Get
        Set(ByVal value As String)
            _endrekode = value
        End Set
    End Property

    Public Property OpprettetAv() As String
        Get
            Return _opprettetav
        End Get
        Set(ByVal value As String)
            _opprettetav = value
        End Set
    End Property

    Public Property SkrevetTil() As String
        Get
            Return _skrevettil
        End Get
        Set(ByVal value As String)
            _skrevettil = value
        End Set
    End Property

    Public Property LestAv() As String
        Get
            Return _lestav
        End Get
        Set(ByVal value As String)
            _lestav = value
        End Set
    End Property

End Class
End Namespace
