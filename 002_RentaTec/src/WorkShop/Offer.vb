Namespace WorkShop
''' <summary>
''' Plain holder for an offer; it has no database code, and HentTilbudHistorikkRegnr fills Tilbud,
''' not this class. Dato and Tidspunkt are separate strings stored as given, without parsing.
''' </summary>
Public Class Offer
    ''' <summary>
    ''' Carries seven independent string values for one offer, each read and written straight
    ''' through its own private field with no other logic.
    ''' </summary>
    Private _dagboknr As String
    Private _kundenr As String
    Private _regnr As String
    Private _dato As String
    Private _tidspunkt As String
    ''' <summary>
    ''' Tilbudsnr and Dagboknr are stored apart, so setting one leaves the other unchanged.
    ''' </summary>
    Private _tilbudsnr As String
    ''' <summary>
    ''' Status accepts any string, including Nothing, and this class checks no set of allowed
    ''' values.
    ''' </summary>
    Private _status As String

    Public Property Dagboknr() As String
        Get
            Return _dagboknr
        End Get
        Set(ByVal value As String)
            _dagboknr = value
        End Set
    End Property

    Public Property Kundenr() As String
        Get
            Return _kundenr
        End Get
        Set(ByVal value As String)
            _kundenr = value
        End Set
    End Property

    Public Property Regnr() As String
        Get
            Return _regnr
        End Get
        Set(ByVal value As String)
            _regnr = value
        End Set
    End Property

    Public Property Dato() As String
        Get
            Return _dato
        End Get
        Set(ByVal value As String)
            _dato = value
        End Set
    End Property

    Public Property Tidspunkt() As String
        Get
            Return _tidspunkt
        End Get
        Set(ByVal value As String)
            _tidspunkt = value
        End Set
    End Property

    Public Property Tilbudsnr() As String
        Get
            Return _tilbudsnr
        End Get
        Set(ByVal value As String)
            _tilbudsnr = value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

End Class
End Namespace
