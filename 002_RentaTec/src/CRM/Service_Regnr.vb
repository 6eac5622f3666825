Namespace CRM
''' <summary>
''' Service and customer data for one vehicle, all held as text. Every string member starts as "",
''' so unset properties return "" rather than Nothing.
''' </summary>
Public Class Service_Regnr
    ''' <summary>
    ''' The class has no constructor, so each new instance gets these initializers and starts with
    ''' every text member at "". A setter stores whatever it receives, so assigning Nothing makes
    ''' the matching getter return Nothing from then on.
    ''' </summary>
    Private _regnr As String = ""
    Private _kundenr As String = ""
    ''' <summary>
    ''' BeregnetService and BeregnetServiceTekst use separate fields. Setting one never changes the
    ''' other, so a caller that changes either must set both to keep them in step.
    ''' </summary>
    Private _beregnetService As String = ""
    ''' <summary>
    ''' Dates and mileages are kept as text in whatever format the caller supplies; this class never
    ''' parses them.
    ''' </summary>
    Private _beregnetNesteServicedato As String = ""
    ''' <summary>
    ''' The kilometre reading and the date of the last workshop visit are independent fields.
    ''' Nothing checks that they describe the same visit, or that either is set when the other is.
    ''' </summary>
    Private _sisteVerkstedbesokKmstand As String = ""
    Private _sisteVerkstedbesokDato As String = ""
    Private _aarsaksKode As String = ""
    ''' <summary>
    ''' The service agreement code and the service agreement date are also unrelated in the code.
    ''' Clearing the code leaves any date already stored in place.
    ''' </summary>
    Private _serviceavtaleKode As String = ""
    Private _serviceavtaleDato As String = ""
    Private _leasingKode As String = ""
    Private _biltype As String = ""
    Private _bilkode As String = ""
    Private _navn As String = ""
    Private _adresse1 As String = ""
    Private _adresse2 As String = ""
    Private _postadresse As String = ""
    Private _mobilnr As String = ""
    Private _merke As String = ""
    Private _modellkode As String = ""
    Private _modellbetegnelse As String = ""
    ''' <summary>
    ''' Fregdato keeps the caller's text exactly as given. The year for the same value lives in the
    ''' separate Integer field declared further down.
    ''' </summary>
    Private _fregdato As String = ""
    Private _aarsmodell As String = ""
    Private _beregnetServiceTekst As String = ""
    ''' <summary>
    ''' The only numeric member; it stays 0 until set and is never derived from Fregdato here, so
    ''' callers must set both.
    ''' </summary>
    Private _fregdatoAar As Integer
    ''' <summary>
    ''' This field backs BeregnetKmStand. It is separate from SisteVerkstedbesokKmstand, and no code
    ''' here compares the two or derives one from the other.
    ''' </summary>
    Private _beregnetKmStand As String = ""
    ''' <summary>
    ''' Utfortkode is an auto-implemented property, so the compiler supplies its backing field. The
    ''' initializer gives it the same "" starting value as the explicit fields above.
    ''' </summary>
    Public Property Utfortkode As String = ""
    ''' <summary>
    ''' Getters and setters pass values through unchanged, with no trimming, parsing or validation.
    ''' </summary>
    Public Property BeregnetKmStand() As String
        Get
            Return _beregnetKmStand
        End Get
        Set(value As String)
            _beregnetKmStand = value
        End Set
    End Property
    ''' <summary>
    ''' No normalisation is done here. Text with different spacing or letter case stays different
    ''' when callers compare Regnr values.
    ''' </summary>
    Public Property Regnr() As String
        Get
            Return _regnr
        End Get
        Set(value As String)
            _regnr = value
        End Set
    End Property
    ''' <summary>
    ''' Kundenr is a separate field from Navn and the address fields. A caller that changes the
    ''' customer number must replace those fields itself, or they keep the previous customer's data.
    ''' </summary>
    Public Property Kundenr() As String
        Get
            Return _kundenr
        End Get
        Set(value As String)
            _kundenr = value
        End Set
    End Property
    Public Property BeregnetService() As String
        Get
            Return _beregnetService
        End Get
        Set(value As String)
            _beregnetService = value
        End Set
    End Property
    Public Property BeregnetNesteServiceDato() As String
        Get
            Return _beregnetNesteServicedato
        End Get
        Set(value As String)
            _beregnetNesteServicedato = value
        End Set
    End Property
    Public Property SisteVerkstedbesokKmstand() As String
        Get
            Return _sisteVerkstedbesokKmstand
        End Get
        Set(value As String)
            _sisteVerkstedbesokKmstand = value
        End Set
    End Property
    Public Property SisteVerkstedbesokDato() As String
        Get
            Return _sisteVerkstedbesokDato
        End Get
        Set(value As String)
            _sisteVerkstedbesokDato = value
        End Set
    End Property
    Public Property Aarsakskode As String
        Get
            Return _aarsaksKode
        End Get
        Set(value As String)
            _aarsaksKode = value
        End Set
    End Property
    Public Property Serviceavtalekode As String
        Get
            Return _serviceavtaleKode
        End Get
        Set(value As String)
            _serviceavtaleKode = value
        End Set
    End Property
    Public Property Serviceavtaledato As String
        Get
            Return _serviceavtaleDato
        End Get
        Set(value As String)
            _serviceavtaleDato = value
        End Set
    End Property
    Public Property Leasingkode As String
        Get
            Return _leasingKode
        End Get
        Set(value As String)
            _leasingKode = value
        End Set
    End Property
    Public Property Biltype As String
        Get
            Return _biltype
        End Get
        Set(value As String)
            _biltype = value
        End Set
    End Property
    Public Property Bilkode As String
        Get
            Return _bilkode
        End Get
        Set(value As String)
            _bilkode = value
        End Set
    End Property
    Public Property Navn As String
        Get
            Return _navn
        End Get
        Set(value As String)
            _navn = value
        End Set
    End Property
    Public Property Adresse1 As String
        Get
            Return _adresse1
        End Get
        Set(value As String)
            _adresse1 = value
        End Set
    End Property
    Public Property Adresse2 As String
        Get
            Return _adresse2
        End Get
        Set(value As String)
            _adresse2 = value
        End Set
    End Property
    Public Property Postadresse As String
        Get
            Return _postadresse
        End Get
        Set(value As String)
            _postadresse = value
        End Set
    End Property
    Public Property Mobilnr As String
        Get
            Return _mobilnr
        End Get
        Set(value As String)
            _mobilnr = value
        End Set
    End Property
    Public Property Merke As String
        Get
            Return _merke
        End Get
        Set(value As String)
            _merke = value
        End Set
    End Property
    Public Property Modellkode As String
        Get
            Return _modellkode
        End Get
        Set(value As String)
            _modellkode = value
        End Set
    End Property
    Public Property Modellbetegnelse As String
        Get
            Return _modellbetegnelse
        End Get
        Set(value As String)
            _modellbetegnelse = value
        End Set
    End Property
    Public Property Fregdato As String
        Get
            Return _fregdato
        End Get
        Set(value As String)
            _fregdato = value
        End Set
    End Property
    Public Property Aarsmodell As String
        Get
            Return _aarsmodell
        End Get
        Set(value As String)
            _aarsmodell = value
        End Set
    End Property
    Public Property BeregnetServiceTekst As String
        Get
            Return _beregnetServiceTekst
        End Get
        Set(value As String)
            _beregnetServiceTekst = value
        End Set
    End Property
    ''' <summary>
    ''' Only this property returns a number. For example, setting Fregdato to "2015-03-01" on a new
    ''' instance leaves FregDatoAar at 0 until it is assigned 2015.
    ''' </summary>
    Public Property FregDatoAar As Integer
        Get
            Return _fregdatoAar
        End Get
        Set(value As Integer)
            _fregdatoAar = value
        End Set
    End Property
    ''' <summary>
    ''' Address fields also start as "", matching the rest of the class.
    ''' </summary>
    Public Property Postnr As String = ""
    ''' <summary>
    ''' Postnr and Poststed are separate from Postadresse. Setting Postadresse does not split it
    ''' into these two, and setting these does not rebuild Postadresse.
    ''' </summary>
    Public Property Poststed As String = ""
    Public Property Land As String = ""

    ''' <summary>
    ''' Samtykke is held as free text rather than a Boolean. Any string is accepted, so what counts
    ''' as consent is up to the code that reads it.
    ''' </summary>
    Public Property Samtykke As String = ""
    ''' <summary>
    ''' Reservasjonskode starts at "" like every other text member. No code here ties it to
    ''' Aarsakskode, Leasingkode or the other codes.
    ''' </summary>
    Public Property Reservasjonskode As String = ""
End Class


End Namespace
