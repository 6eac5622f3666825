' Holds the values that describe one Verkstedfaktura as plain strings and lists. It does no
' computation, formatting or validation of its own. Callers fill the scalar properties and add
' entries to the line lists, then read them back; every getter and setter only passes a value
' through to its private field. Amounts, dates, counts and kilometre readings all stay strings, so
' any parsing or arithmetic happens outside this class. A Car and a Customer object can be
' attached alongside the text fields, but they are not linked to those fields in any way.
Imports RentaTec.Customer
Namespace Faktura
Public Class Verkstedfaktura
    ''' <summary>
    ''' Referanse is the only auto-implemented property here. It has no named backing field and
    ''' starts as "", like the explicit fields below.
    ''' </summary>
    Property Referanse As String = ""
    ''' <summary>
    ''' BilmerkeTekst reads and writes _bilmerkekodetekst, not _bilmerkekode. Renaming either the
    ''' property or the field means keeping this pairing intact.
    ''' </summary>
    Public Property BilmerkeTekst() As String
        Get
            Return _bilmerkekodetekst
        End Get
        Set(ByVal value As String)
            _bilmerkekodetekst = value
        End Set
    End Property
    ''' <summary>
    ''' BilmodellTekst is backed by _bilmodellkodetekst. _bilmodellkodetekst2 is a different field
    ''' and is never touched by this property.
    ''' </summary>
    Public Property BilmodellTekst() As String
        Get
            Return _bilmodellkodetekst
        End Get
        Set(ByVal value As String)
            _bilmodellkodetekst = value
        End Set
    End Property
    ''' <summary>
    ''' Km is kept as text with no numeric check, so a value such as "12 345", an empty string or
    ''' letters are all stored and returned unchanged.
    ''' </summary>
    Public Property Km() As String
        Get
            Return _km
        End Get
        Set(ByVal value As String)
            _km = value
        End Set
    End Property
    ''' <summary>
    ''' Inndato is also text with no date parsing. Its format is whatever the caller assigned.
    ''' </summary>
    Public Property Inndato() As String
        Get
            Return _inndato
        End Get
        Set(ByVal value As String)
            _inndato = value
        End Set
    End Property

    ''' <summary>
    ''' Every scalar field starts as "", so an untouched property reads back as an empty string
    ''' rather than Nothing. The setters do not guard against Nothing, so assigning Nothing replaces
    ''' that default and later string calls on the value can throw.
    ''' </summary>
    Private _ordrenr As String = ""
    Private _aksjekapitalLedetekst As String = ""
    Private _aksjekapitalbelop As String = ""
    Private _heravinnbetalttekst As String = ""
    Private _heravinnbetaltbelop As String = ""
    Private _selskapsformledetekst As String = ""
    Private _selskapsformtekst As String = ""
    Private _foretaksnummerledetekst As String = ""
    Private _foretaksnummer As String = ""
    Private _betalersnavn As String = ""
    Private _tekstfakturanr As String = ""
    Private _fakturanr As String = ""
    Private _betalersadresse As String = ""
    Private _betalersadresse2 As String = ""
    Private _fakturadato As String = ""
    Private _utskriftsklokkeslett As String = ""
    Private _betalerspostadresse As String = ""
    Private _regnr As String = ""
    Private _betalerskundenr As String = ""
    Private _forfallsdato As String = ""
    Private _fakturatypetekst As String = ""
    Private _KID As String = ""
    Private _ledeteksthovedkontor As String = ""
    Private _hovedkontornavn As String = ""
    Private _hovedkontoradresse1 As String = ""
    Private _hovedkontoradresse2 As String = ""
    Private _hovedkontorpostadresse As String = ""
    Private _originalfaktura As String = ""
    Private _sumOre As String = ""
    Private _sumNetto As String = ""
    Private _sumGrunnlag As String = ""
    Private _sumMva As String = ""
    Private _sumTotal As String = ""
    Private _ordrenrMva As String = ""
    Private _overfortMvaBelop As String = ""
    Private _kodeOverfortMva As String = ""
    Private _sumArbeid As String = ""
    Private _sumDeler As String = ""
    Private _firmanavn As String = ""
    Private _firmaadresse1 As String = ""
    Private _firmaadresse2 As String = ""
    Private _firmapostadresse As String = ""
    Private _firmatelefon As String = ""
    Private _firmabankgiro As String = ""
    Private _selgernavna As String = ""
    Private _cmdretur As String = ""

    ''' <summary>
    ''' The typed lists and Footerlinjer are created with each instance. Callers can therefore call
    ''' Add straight away without assigning a list first.
    ''' </summary>
    Private _linjer As New List(Of VerkstedfakturaLinje)
    Private _arbeidslinjer As New List(Of ArbeidsLinje)
    Private _delelinjer As New List(Of Delelinje)
    Private _tekstlinjer As New List(Of Tekstlinje)
    Private _fakturalinjer As New List(Of Fakturalinje)
    Private _footerlinjer As New List(Of String)
    ''' <summary>
    ''' _bil and _bruker have no initializer and stay Nothing until set. Code reading Bil or Bruker
    ''' must check for Nothing before using members of the result.
    ''' </summary>
    Private _bil As Car
    Private _bilmerkekode As String = ""
    Private _bilmerkekodetekst As String = ""
    Private _bilmodellkode As String = ""
    Private _bilmodellkodetekst As String = ""
    Private _bilmodellkodetekst2 As String = ""
    Private _bruker As RentaTec.Customer.Customer
    Private _inndato As String = ""
    Private _km As String = ""

    ''' <summary>
    ''' A generic line made of a Type string and its Linje text. Nothing restricts which Type values
    ''' are allowed or how Linje is formatted.
    ''' </summary>
    Class VerkstedfakturaLinje
        Property Type As String = ""
        Property Linje As String = ""
    End Class
    ''' <summary>
    ''' All work-line values are strings, and Totalpris is not computed from Antall, Timepris and
    ''' Rabatt. For example, Antall "2" and Timepris "500" leave Totalpris at "" until a caller sets
    ''' it.
    ''' </summary>
    Class ArbeidsLinje
        Property Operasjonskode As String = ""
        Property Tekst As String = ""
        Property Antall As String = ""
        Property Timepris As String = ""
        Property Rabatt As String = ""
        Property Totalpris As String = ""
    End Class
    ''' <summary>
    ''' Part lines follow the same rule: Totalpris is stored as given and is never derived from
    ''' Antall, Pris or Rabatt.
    ''' </summary>
    Class Delelinje
        Property Delenr As String = ""
        Property Deletekst As String = ""
        Property Antall As String = ""
        Property Pris As String = ""
        Property Totalpris As String = ""
        Property Rabatt As String = ""
    End Class
   
    ''' <summary>
    ''' Fakturalinje carries both Delenr and Operasjonskode plus a Linjetype, so one list can hold
    ''' either kind of line. Nothing here converts ArbeidsLinje or Delelinje entries into
    ''' Fakturalinje, so Fakturalinjer is filled independently of those two lists.
    ''' </summary>
    Class Fakturalinje
        Property Linjetype As String = ""
        Property Delenr As String = ""
        Property Operasjonskode As String = ""
        Property Tekst As String = ""
        Property Antall As String = ""
        Property Pris As String = ""
        Property Rabatt As String = ""
        Property Totalpris As String = ""
    End Class
    ''' <summary>
    ''' Wraps a single string, so each Tekstlinjer entry is an object, for example New Tekstlinje
    ''' With {.Tekst = "..."}, rather than a bare string as in Footerlinjer.
    ''' </summary>
    Class Tekstlinje
        Property Tekst As String = ""
    End Class

   



    Public Property Ordrenr As String
        Get
            Return _ordrenr
        End Get
        Set(ByVal value As String)
            _ordrenr = value
        End Set
    End Property
    ''' <summary>
    ''' Each Ledetekst property holds label text kept apart from the value it goes with:
    ''' AksjekapitalLedetekst with AksjekapitalBelop, SelskapsformLedetekst with SelskapsformTekst,
    ''' and ForetaksnummerLedetekst with Foretaksnummer. Nothing links a label to its value, so each
    ''' must be set on its own.
    ''' </summary>
    Public Property AksjekapitalLedetekst As String
        Get
            Return _aksjekapitalLedetekst
        End Get
        Set(ByVal value As String)
            _aksjekapitalLedetekst = value
        End Set
    End Property
    Public Property AksjekapitalBelop As String
        Get
            Return _aksjekapitalbelop
        End Get
        Set(ByVal value As String)
            _aksjekapitalbelop = value
        End Set
    End Property
    ''' <summary>
    ''' HeravInnbetaltTekst and HeravInnbetaltBelop form another label and value pair. There is no
    ''' check that the amount relates to AksjekapitalBelop.
    ''' </summary>
    Public Property HeravInnbetaltTekst As String
        Get
            Return _heravinnbetalttekst
        End Get
        Set(ByVal value As String)
            _heravinnbetalttekst = value
        End Set
    End Property
    Public Property HeravInnbetaltBelop As String
        Get
            Return _heravinnbetaltbelop
        End Get
        Set(ByVal value As String)
            _heravinnbetaltbelop = value
        End Set
    End Property
    Public Property SelskapsformLedetekst As String
        Get
            Return _selskapsformledetekst
        End Get
        Set(ByVal value As String)
            _selskapsformledetekst = value
        End Set
    End Property
    Public Property SelskapsformTekst As String
        Get
            Return _selskapsformtekst
        End Get
        Set(ByVal value As String)
            _selskapsformtekst = value
        End Set
    End Property
    Public Property ForetaksnummerLedetekst As String
        Get
            Return _foretaksnummerledetekst
        End Get
        Set(ByVal value As String)
            _foretaksnummerledetekst = value
        End Set
    End Property
    Public Property Foretaksnummer As String
        Get
            Return _foretaksnummer
        End Get
        Set(ByVal value As String)
            _foretaksnummer = value
        End Set
    End Property
    Public Property Betalersnavn As String
        Get
            Return _betalersnavn
        End Get
        Set(ByVal value As String)
            _betalersnavn = value
        End Set
    End Property
    ''' <summary>
    ''' TekstFakturanr is stored separately from Fakturanr, and neither is generated here.
    ''' </summary>
    Public Property TekstFakturanr As String
        Get
            Return _tekstfakturanr
        End Get
        Set(ByVal value As String)
            _tekstfakturanr = value
        End Set
    End Property
    Public Property Fakturanr As String
        Get
            Return _fakturanr
        End Get
        Set(ByVal value As String)
            _fakturanr = value
        End Set
    End Property
    ''' <summary>
    ''' The payer address uses three independent strings: Betalersadresse, Betalersadresse2 and
    ''' Betalerspostadresse. An unused second line simply stays "".
    ''' </summary>
    Public Property Betalersadresse As String
        Get
            Return _betalersadresse
        End Get
        Set(ByVal value As String)
            _betalersadresse = value
        End Set
    End Property
    Public Property Betalersadresse2 As String
        Get
            Return _betalersadresse2
        End Get
        Set(ByVal value As String)
            _betalersadresse2 = value
        End Set
    End Property
    ''' <summary>
    ''' Fakturadato, Utskriftsklokkeslett and Forfallsdato are strings. No ordering between
    ''' Fakturadato and Forfallsdato is checked.
    ''' </summary>
    Public Property Fakturadato As String
        Get
            Return _fakturadato
        End Get
        Set(ByVal value As String)
            _fakturadato = value
        End Set
    End Property
    Public Property Utskriftsklokkeslett As String
        Get
            Return _utskriftsklokkeslett
        End Get
        Set(ByVal value As String)
            _utskriftsklokkeslett = value
        End Set
    End Property
    Public Property Betalerspostadresse As String
        Get
            Return _betalerspostadresse
        End Get
        Set(ByVal value As String)
            _betalerspostadresse = value
        End Set
    End Property
    Public Property Regnr As String
        Get
            Return _regnr
        End Get
        Set(ByVal value As String)
            _regnr = value
        End Set
    End Property
    Public Property Betalerskundenr As String
        Get
            Return _betalerskundenr
        End Get
        Set(ByVal value As String)
            _betalerskundenr = value
        End Set
    End Property
    Public Property Forfallsdato As String
        Get
            Return _forfallsdato
        End Get
        Set(ByVal value As String)
            _forfallsdato = value
        End Set
    End Property
    Public Property FakturatypeTekst As String
        Get
            Return _fakturatypetekst
        End Get
        Set(ByVal value As String)
            _fakturatypetekst = value
        End Set
    End Property
    ''' <summary>
    ''' KID is stored verbatim, with no length or character check in this class.
    ''' </summary>
    Public Property KID As String
        Get
            Return _KID
        End Get
        Set(ByVal value As String)
            _KID = value
        End Set
    End Property
    Public Property LedetekstHovedkontor As String
        Get
            Return _ledeteksthovedkontor
        End Get
        Set(ByVal value As String)
            _ledeteksthovedkontor = value
        End Set
    End Property
    Public Property Hovedkontornavn As String
        Get
            Return _hovedkontornavn
        End Get
        Set(ByVal value As String)
            _hovedkontornavn = value
        End Set
    End Property
    Public Property Hovedkontoradresse1 As String
        Get
            Return _hovedkontoradresse1
        End Get
        Set(ByVal value As String)
            _hovedkontoradresse1 = value
        End Set
    End Property
    Public Property Hovedkontoradresse2 As String
        Get
            Return _hovedkontoradresse2
        End Get
        Set(ByVal value As String)
            _hovedkontoradresse2 = value
        End Set
    End Property
    Public Property HovedkontorPostadresse As String
        Get
            Return _hovedkontorpostadresse
        End Get
        Set(ByVal value As String)
            _hovedkontorpostadresse = value
        End Set
    End Property
    ''' <summary>
    ''' Originalfaktura is a plain string like the rest. Nothing here interprets its content.
    ''' </summary>
    Public Property Originalfaktura As String
        Get
            Return _originalfaktura
        End Get
        Set(ByVal value As String)
            _originalfaktura = value
        End Set
    End Property
    ''' <summary>
    ''' SumOre, SumNetto, SumGrunnlag, SumMva and SumTotal are independent strings. SumTotal is not
    ''' derived from SumNetto and SumMva, SumArbeid is not derived from Arbeidslinjer, and SumDeler
    ''' is not derived from Delelinjer. The class therefore accepts totals that disagree with the
    ''' lines.
    ''' </summary>
    Public Property SumOre As String
        Get
            Return _sumOre
        End Get
        Set(ByVal value As String)
            _sumOre = value
        End Set
    End Property
    Public Property SumNetto As String
        Get
            Return _sumNetto
        End Get
        Set(ByVal value As String)
            _sumNetto = value
        End Set
    End Property
    Public Property SumGrunnlag As String
        Get
            Return _sumGrunnlag
        End Get
        Set(ByVal value As String)
            _sumGrunnlag = value
        End Set
    End Property
    Public Property SumMva As String
        Get
            Return _sumMva
        End Get
        Set(ByVal value As String)
            _sumMva = value
        End Set
    End Property
    Public Property SumTotal As String
        Get
            Return _sumTotal
        End Get
        Set(ByVal value As String)
            _sumTotal = value
        End Set
    End Property
    ''' <summary>
    ''' OrdrenrMva, OverfortMvaBelop and KodeOverfortMva are stored apart from Ordrenr and SumMva.
    ''' No field here ties them together.
    ''' </summary>
    Public Property OrdrenrMva As String
        Get
            Return _ordrenrMva
        End Get
        Set(ByVal value As String)
            _ordrenrMva = value
        End Set
    End Property
    Public Property OverfortMvaBelop As String
        Get
            Return _overfortMvaBelop
        End Get
        Set(ByVal value As String)
            _overfortMvaBelop = value
        End Set
    End Property
    Public Property KodeOverfortMva As String
        Get
            Return _kodeOverfortMva
        End Get
        Set(ByVal value As String)
            _kodeOverfortMva = value
        End Set
    End Property
    Public Property SumArbeid As String
        Get
            Return _sumArbeid
        End Get
        Set(ByVal value As String)
            _sumArbeid = value
        End Set
    End Property
    Public Property SumDeler As String
        Get
            Return _sumDeler
        End Get
        Set(ByVal value As String)
            _sumDeler = value
        End Set
    End Property
    ''' <summary>
    ''' The Firma values form a separate group from the Hovedkontor values. Neither group falls back
    ''' to the other when left empty.
    ''' </summary>
    Public Property Firmanavn As String
        Get
            Return _firmanavn
        End Get
        Set(ByVal value As String)
            _firmanavn = value
        End Set
    End Property
    Public Property Firmaadresse1 As String
        Get
            Return _firmaadresse1
        End Get
        Set(ByVal value As String)
            _firmaadresse1 = value
        End Set
    End Property
    Public Property Firmaadresse2 As String
        Get
            Return _firmaadresse2
        End Get
        Set(ByVal value As String)
            _firmaadresse2 = value
        End Set
    End Property
    Public Property Firmapostadresse As String
        Get
            Return _firmapostadresse
        End Get
        Set(ByVal value As String)
            _firmapostadresse = value
        End Set
    End Property
    Public Property Firmatelefon As String
        Get
            Return _firmatelefon
        End Get
        Set(ByVal value As String)
            _firmatelefon = value
        End Set
    End Property
    Public Property Firmabankgiro As String
        Get
            Return _firmabankgiro
        End Get
        Set(ByVal value As String)
            _firmabankgiro = value
        End Set
    End Property
    ''' <summary>
    ''' Selgernavn is backed by _selgernavna, whose name ends in an extra "a".
    ''' </summary>
    Public Property Selgernavn As String
        Get
            Return _selgernavna
        End Get
        Set(ByVal value As String)
            _selgernavna = value
        End Set
    End Property
    ''' <summary>
    ''' CmdRetur is another pass-through string, and nothing in this class reads it.
    ''' </summary>
    Public Property CmdRetur As String
        Get
            Return _cmdretur
        End Get
        Set(ByVal value As String)
            _cmdretur = value
        End Set
    End Property
    ''' <summary>
    ''' Each list property returns the live list, so Add or Remove on the result changes this
    ''' instance. The setter swaps the reference. Assigning Nothing makes later Add calls throw
    ''' NullReferenceException, and assigning one list to two instances makes changes show in both.
    ''' </summary>
    Public Property Linjer As List(Of VerkstedfakturaLinje)
        Get
            Return _linjer
        End Get
        Set(ByVal value As List(Of VerkstedfakturaLinje))
            _linjer = value
        End Set
    End Property
    Public Property Arbeidslinjer As List(Of ArbeidsLinje)
        Get
            Return _arbeidslinjer
        End Get
        Set(ByVal value As List(Of ArbeidsLinje))
            _arbeidslinjer = value
        End Set
    End Property
    Public Property Delelinjer As List(Of Delelinje)
        Get
            Return _delelinjer
        End Get
        Set(ByVal value As List(Of Delelinje))
            _delelinjer = value
        End Set
    End Property
    Public Property Tekstlinjer As List(Of Tekstlinje)
        Get
            Return _tekstlinjer
        End Get
        Set(ByVal value As List(Of Tekstlinje))
            _tekstlinjer = value
        End Set
    End Property
    ''' <summary>
    ''' Fakturalinjer follows the same live-list rule. Entries keep the order in which they were
    ''' added, as List preserves insertion order.
    ''' </summary>
    Public Property Fakturalinjer As List(Of Fakturalinje)
        Get
            Return _fakturalinjer
        End Get
        Set(ByVal value As List(Of Fakturalinje))
            _fakturalinjer = value
        End Set
    End Property
    ''' <summary>
    ''' Footer lines are bare strings in insertion order, with no per-line structure unlike the
    ''' other lists.
    ''' </summary>
    Public Property Footerlinjer As List(Of String)
        Get
            Return _footerlinjer
        End Get
        Set(ByVal value As List(Of String))
            _footerlinjer = value
        End Set
    End Property
    ''' <summary>
    ''' Setting Bil does not fill BilmerkeTekst, BilmodellTekst, Regnr or Km. Those strings must be
    ''' copied across by the caller if they should match the car.
    ''' </summary>
    Public Property Bil As Car
        Get
            Return _bil
        End Get
        Set(ByVal value As Car)
            _bil = value
        End Set
    End Property
    ''' <summary>
    ''' Setting Bruker likewise leaves Betalersnavn, Betalerskundenr and the payer address strings
    ''' unchanged.
    ''' </summary>
    Public Property Bruker As RentaTec.Customer.Customer
        Get
            Return _bruker
        End Get
        Set(ByVal value As RentaTec.Customer.Customer)
            _bruker = value
        End Set
    End Property
End Class
End Namespace
