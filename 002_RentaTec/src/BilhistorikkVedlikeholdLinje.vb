''' <summary>
''' Carries one maintenance line of a vehicle's history as string properties. Each property is
''' backed by a field preset to an empty string, so a fresh object reads back "" rather than
''' Nothing. Nothing is parsed or checked here: dates, amounts, codes and sequence numbers stay
''' text, so converting them falls to the code that fills or reads the line. Getters and setters
''' pass values straight through to the fields.
''' </summary>
Public Class BilhistorikkVedlikeholdLinje
    Private _regnr As String = ""
    Private _transaksjonskode As String = ""
    ''' <summary>
    ''' Kept as text in whatever format the source supplied; nothing here turns it into a Date.
    ''' </summary>
    Private _transaksjonsdato As String = ""
    Private _referansenr As String = ""
    ''' <summary>
    ''' Amount as text, so any sum or comparison needs parsing by the caller.
    ''' </summary>
    Private _belop As String = ""
    Private _mvakode As String = ""
    Private _selgerNr As String = ""
    ''' <summary>
    ''' Stock and sold sequences are separate text fields; nothing here ties them to each other or
    ''' to Recordnr.
    ''' </summary>
    Private _lagersekvens As String = ""
    Private _solgtsekvens As String = ""
    Private _historikk_budsjett As String = ""
    ''' <summary>
    ''' Record number held as text, not as a numeric key.
    ''' </summary>
    Private _recordnr As String = ""
    Private _bilmerke_modell As String = ""
    ''' <summary>
    ''' Declared without As, so this field is an Object holding a string rather than a String field.
    ''' </summary>
    Private _selger_navn = ""
    Private _betalernr As String = ""

    Public Property Regnr() As String
        Get
            Return Me._regnr
        End Get
        Set(ByVal value As String)
            Me._regnr = value
        End Set
    End Property

    Public Property Transaksjonskode() As String
        Get
            Return Me._transaksjonskode
        End Get
        Set(ByVal value As String)
            Me._transaksjonskode = value
        End Set
    End Property

    Public Property Transaksjonsdato() As String
        Get
            Return Me._transaksjonsdato
        End Get
        Set(ByVal value As String)
            Me._transaksjonsdato = value
        End Set
    End Property

    Public Property Referansenr() As String
        Get
            Return Me._referansenr
        End Get
        Set(ByVal value As String)
            Me._referansenr = value
        End Set
    End Property

    Public Property Belop() As String
        Get
            Return Me._belop
        End Get
        Set(ByVal value As String)
            Me._belop = value
        End Set
    End Property

    Public Property Mvakode() As String
        Get
            Return Me._mvakode
        End Get
        Set(ByVal value As String)
            Me._mvakode = value
        End Set
    End Property

    Public Property SelgerNr() As String
        Get
            Return Me._selgerNr
        End Get
        Set(ByVal value As String)
            Me._selgerNr = value
        End Set
    End Property

    Public Property Lagersekvens() As String
        Get
            Return Me._lagersekvens
        End Get
        Set(ByVal value As String)
            Me._lagersekvens = value
        End Set
    End Property

    Public Property Solgtsekvens() As String
        Get
            Return Me._solgtsekvens
        End Get
        Set(ByVal value As String)
            Me._solgtsekvens = value
        End Set
    End Property

    Public Property Historikk_budsjett() As String
        Get
            Return Me._historikk_budsjett
        End Get
        Set(ByVal value As String)
            Me._historikk_budsjett = value
        End Set
    End Property

    Public Property Recordnr() As String
        Get
            Return Me._recordnr
        End Get
        Set(ByVal value As String)
            Me._recordnr = value
        End Set
    End Property

    Public Property Bilmerke_modell() As String
        Get
            Return Me._bilmerke_modell
        End Get
        Set(ByVal value As String)
            Me._bilmerke_modell = value
        End Set
    End Property

    Public Property Selger_navn() As String
        Get
            ' Converts the Object field back to String on return: the initial "" comes back as "",
            ' and a stored string round-trips unchanged.
            Return Me._selger_navn
        End Get
        Set(ByVal value As String)
            Me._selger_navn = value
        End Set
    End Property

    Public Property BetalerNr() As String
        Get
            Return Me._betalernr
        End Get
        Set(ByVal value As String)
            Me._betalernr = value
        End Set
    End Property


End Class
