Imports RentaTec.Iseries


Namespace WorkShop

    ''' <summary>
    ''' Plain holder for invoicing settings tied to a registration number; it has no database code.
    ''' Every value is a string stored as given, with no parsing, range check or trimming. Callers
    ''' must convert dates, times, amounts and codes themselves.
    ''' </summary>
    Public Class OrderPolicy

#Region "Properties"

        ''' <summary>
        ''' Groups twenty-one string values for one registration number, with one private field
        ''' behind each public property and nothing but a plain get and set. No property touches
        ''' another field, so filling, validating and saving the values all happen in other code. An
        ''' instance only carries the values between callers.
        ''' </summary>
        Private _regnr As String
        Private _fakturatype As String
        Private _fk_inndato As String
        Private _fk_innkl As String
        ''' <summary>
        ''' FkKmstand is text, so a reading like "012345" keeps its leading zero and is only treated
        ''' as a number once a caller parses it.
        ''' </summary>
        Private _fk_kmstand As String
        Private _fk_klardato As String
        ''' <summary>
        ''' FkKlardato and FkKlarKl form a second date and time pair, stored apart in the same way
        ''' as the in-date pair.
        ''' </summary>
        Private _fk_klarkl As String
        Private _fk_selgernr As String
        Private _fk_lagerplass As String
        ''' <summary>
        ''' FkBrukerKnr, FkBetalerKnr and FkBrukerkode are three separate fields, and setting one
        ''' never changes the others.
        ''' </summary>
        Private _fk_brukerknr As String
        ''' <summary>
        ''' FkEgenandel, like FkMaksbelop, holds an amount as a string, so a value such as "1
        ''' 500,00" is kept exactly and only becomes a number when a caller parses it.
        ''' </summary>
        Private _fk_egenandel As String
        Private _fk_kunderef As String
        Private _fk_betalerknr As String
        Private _fk_maksbelop As String
        ''' <summary>
        ''' The field is spelled _fk_fakttype while its property is FkFaktype, so a search on one
        ''' spelling misses the other.
        ''' </summary>
        Private _fk_fakttype As String
        Private _fk_layout As String
        ''' <summary>
        ''' FkSalgskanal and FkLayout are free text like the rest, so an empty string and Nothing
        ''' remain distinct values.
        ''' </summary>
        Private _fk_salgskanal As String
        ''' <summary>
        ''' FkMvakode, FkArbtype and FkAvdeling accept any string, and this class checks no code
        ''' list.
        ''' </summary>
        Private _fk_mvakode As String
        Private _fk_arbtype As String
        Private _fk_avdeling As String
        Private _fk_brukerkode As String

        ''' <summary>
        ''' Regnr is stored as given, and nothing here trims it or looks anything up by it.
        ''' </summary>
        Public Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(ByVal value As String)
                _regnr = value
            End Set
        End Property
        ''' <summary>
        ''' FakturaType and FkFaktype use separate fields; setting one leaves the other unchanged.
        ''' </summary>
        Public Property FakturaType() As String
            Get
                Return _fakturatype
            End Get
            Set(ByVal value As String)
                _fakturatype = value
            End Set
        End Property
        ''' <summary>
        ''' FkInndato and FkInnKl are separate strings; nothing here combines them or checks their
        ''' format.
        ''' </summary>
        Public Property FkInndato() As String
            Get
                Return _fk_inndato
            End Get
            Set(ByVal value As String)
                _fk_inndato = value
            End Set
        End Property
        Public Property FkInnKl() As String
            Get
                Return _fk_innkl
            End Get
            Set(ByVal value As String)
                _fk_innkl = value
            End Set
        End Property
        Public Property FkKmstand() As String
            Get
                Return _fk_kmstand
            End Get
            Set(ByVal value As String)
                _fk_kmstand = value
            End Set
        End Property
        Public Property FkKlardato() As String
            Get
                Return _fk_klardato
            End Get
            Set(ByVal value As String)
                _fk_klardato = value
            End Set
        End Property
        Public Property FkKlarKl() As String
            Get
                Return _fk_klarkl
            End Get
            Set(ByVal value As String)
                _fk_klarkl = value
            End Set
        End Property
        Public Property FkSelgernr() As String
            Get
                Return _fk_selgernr
            End Get
            Set(ByVal value As String)
                _fk_selgernr = value
            End Set
        End Property
        Public Property FkLagerplass() As String
            Get
                Return _fk_lagerplass
            End Get
            Set(ByVal value As String)
                _fk_lagerplass = value
            End Set
        End Property
        Public Property FkBrukerKnr() As String
            Get
                Return _fk_brukerknr
            End Get
            Set(ByVal value As String)
                _fk_brukerknr = value
            End Set
        End Property
        Public Property FkEgenandel() As String
            Get
                Return _fk_egenandel
            End Get
            Set(ByVal value As String)
                _fk_egenandel = value
            End Set
        End Property
        Public Property FkKunderef() As String
            Get
                Return _fk_kunderef
            End Get
            Set(ByVal value As String)
                _fk_kunderef = value
            End Set
        End Property
        Public Property FkBetalerKnr() As String
            Get
                Return _fk_betalerknr
            End Get
            Set(ByVal value As String)
                _fk_betalerknr = value
            End Set
        End Property
        ''' <summary>
        ''' FkMaksbelop is a string, so an empty value and "0" stay distinct until a caller parses
        ''' it.
        ''' </summary>
        Public Property FkMaksbelop() As String
            Get
                Return _fk_maksbelop
            End Get
            Set(ByVal value As String)
                _fk_maksbelop = value
            End Set
        End Property
        Public Property FkFaktype() As String
            Get
                Return _fk_fakttype
            End Get
            Set(ByVal value As String)
                _fk_fakttype = value
            End Set
        End Property
        Public Property FkLayout() As String
            Get
                Return _fk_layout
            End Get
            Set(ByVal value As String)
                _fk_layout = value
            End Set
        End Property
        Public Property FkSalgskanal() As String
            Get
                Return _fk_salgskanal
            End Get
            Set(ByVal value As String)
                _fk_salgskanal = value
            End Set
        End Property
        Public Property FkMvakode() As String
            Get
                Return _fk_mvakode
            End Get
            Set(ByVal value As String)
                _fk_mvakode = value
            End Set
        End Property
        Public Property FkArbtype() As String
            Get
                Return _fk_arbtype
            End Get
            Set(ByVal value As String)
                _fk_arbtype = value
            End Set
        End Property
        Public Property FkAvdeling() As String
            Get
                Return _fk_avdeling
            End Get
            Set(ByVal value As String)
                _fk_avdeling = value
            End Set
        End Property
        Public Property FkBrukerkode() As String
            Get
                Return _fk_brukerkode
            End Get
            Set(ByVal value As String)
                _fk_brukerkode = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Leaves every property Nothing rather than empty, so code reading a fresh instance must
        ''' allow for that.
        ''' </summary>
        Public Sub New()

        End Sub

    End Class
End Namespace
