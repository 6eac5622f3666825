''' <summary>
''' Holds one entry in a vehicle's history as plain settable properties with no validation. Only the
''' date is a real Date, while amount, VAT code, seller and reference stay text. SelgerNrOgNavn
''' combines seller number and name for display.
''' </summary>
Public Class Bilhistorikk
    ''' <summary>
    ''' No initialisers, so every text field is Nothing until it is assigned.
    ''' </summary>
    Private _type, _selgernr, _selger, _belop, _ref, _mvakode As String
    ''' <summary>
    ''' Until set, this holds the Date type's minimum value rather than Nothing.
    ''' </summary>
    Private _dato As Date

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property

    Public Property Dato() As Date
        Get
            Return _dato
        End Get
        Set(ByVal value As Date)
            _dato = value
        End Set
    End Property

    Public Property Belop() As String
        Get
            Return _belop
        End Get
        Set(ByVal value As String)
            _belop = value
        End Set
    End Property

    Public Property Mvakode As String
        Get
            Return _mvakode
        End Get
        Set(value As String)
            _mvakode = value
        End Set
    End Property

    Public Property Selgernr As String
        Get
            Return _selgernr
        End Get
        Set(ByVal value As String)
            _selgernr = value
        End Set
    End Property

    Public Property Selger As String
        Get
            Return _selger
        End Get
        Set(ByVal value As String)
            _selger = value
        End Set
    End Property

    Public ReadOnly Property SelgerNrOgNavn As String
        Get
            ' VB's + on two strings treats Nothing as empty, so number "12" with no name set gives
            ' "12 ".
            Return _selgernr + " " + _selger
        End Get

    End Property

    Public Property Referanse As String
        Get
            Return _ref
        End Get
        Set(value As String)
            _ref = value
        End Set
    End Property

End Class
