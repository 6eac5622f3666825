Imports RentaTec.Iseries
Namespace Fakturering
Partial Public Class BilFakturering
    ''' <summary>
    ''' Holds one stock row of a traded-in vehicle, as read by HentInnbytteKjoretoyInfo and written
    ''' by OppdaterInnbytteKjoretoyInfo. Regnr and Sekvens together are the row key in both the
    ''' select and the update.
    ''' </summary>
    Public Class InnbytteKjoretoyInfo
        ''' <summary>
        ''' Regnr and Sekvens start as "", so a new instance used as a key before both are set gives
        ''' empty strings rather than Nothing.
        ''' </summary>
        Private _regnr As String = ""
        ''' <summary>
        ''' Kept as text, so nothing here checks or normalises the value as a number. "007" and "7"
        ''' stay two different strings.
        ''' </summary>
        Private _sekvens As String = ""
        ''' <summary>
        ''' Prices are kept as text, as read from the database. The update turns a comma into a dot,
        ''' so a comma decimal separator such as "125000,50" is accepted here.
        ''' </summary>
        Private _innpris As String = ""
        ''' <summary>
        ''' Defaults to "" like Innpris, so reading it before any assignment gives an empty string
        ''' rather than Nothing.
        ''' </summary>
        Private _takstpris As String = ""
        ''' <summary>
        ''' A DateTime cannot be Nothing, so an unset or "no date" value shows up as
        ''' DateTime.MinValue rather than as an empty marker.
        ''' </summary>
        Private _lagerdato As DateTime
        ''' <summary>
        ''' Starts as "". The setter stores whatever it is given, padding included; no trimming
        ''' happens in this class.
        ''' </summary>
        Private _ansvarligselgernr As String = ""
        ''' <summary>
        ''' Salgspris and Klargjoringskode are filled on read but are never written back by the
        ''' update.
        ''' </summary>
        Private _salgspris As String = ""
        ''' <summary>
        ''' The field is spelled _klargjoringkode while its property is Klargjoringskode. Both names
        ''' refer to the same single value.
        ''' </summary>
        Private _klargjoringkode As String = ""


        ''' <summary>
        ''' A plain pass-through with no trimming or checks. A value set here comes back exactly as
        ''' stored, including Nothing if a caller assigns it.
        ''' </summary>
        Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(ByVal value As String)
                _regnr = value
            End Set
        End Property


        Property Sekvens() As String
            Get
                Return _sekvens
            End Get
            Set(ByVal value As String)
                _sekvens = value
            End Set
        End Property

        ''' <summary>
        ''' Written back trimmed, with commas turned into dots.
        ''' </summary>
        Property Innpris() As String
            Get
                Return _innpris
            End Get
            Set(ByVal value As String)
                _innpris = value
            End Set
        End Property

        Property Takstpris() As String
            Get
                Return _takstpris
            End Get
            Set(ByVal value As String)
                _takstpris = value
            End Set
        End Property

        ''' <summary>
        ''' Reading maps a stored 0 to Nothing, which leaves this at DateTime.MinValue. Any other
        ''' stored value must be a yyyymmdd number.
        ''' </summary>
        Property Lagerdato() As DateTime
            Get
                Return _lagerdato
            End Get
            Set(ByVal value As DateTime)
                ' DateTime is a value type, so the caller's value is copied in, time part
                ' included. Changing the caller's variable afterwards does not affect the stored
                ' date.
                _lagerdato = value
            End Set
        End Property

        ''' <summary>
        ''' Written back trimmed to laslfb of the stock row.
        ''' </summary>
        Property AnsvarligSelgernr() As String
            Get
                Return _ansvarligselgernr
            End Get
            Set(ByVal value As String)
                _ansvarligselgernr = value

            End Set
        End Property

        ''' <summary>
        ''' Defaults to "". Reading it on a fresh instance gives an empty string, which callers
        ''' cannot tell apart from a stored empty price.
        ''' </summary>
        Property Salgspris() As String
            Get
                Return _salgspris
            End Get
            Set(ByVal value As String)
                _salgspris = value
            End Set
        End Property

        ''' <summary>
        ''' Like every property in this class, it only stores and returns the field, so any format
        ''' rule for the code must be kept by the caller.
        ''' </summary>
        Property Klargjoringskode() As String
            Get
                Return _klargjoringkode
            End Get
            Set(ByVal value As String)
                _klargjoringkode = value
            End Set
        End Property
    End Class

    Partial Public Class BilFaktura
        ''' <summary>
        ''' No field from here down to _ordretype has an initializer, so each is Nothing on a new
        ''' instance until a reader assigns it. Only _avdelingtxt and _Internkode start as "".
        ''' Calling a string method such as Trim on an unset property throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _fakturertkode As String
        Private _betalingskode As String
        Private _fakturatype As String
        Private _ordrenr As String
        Private _regnr As String
        Private _kundenr As String
        Private _selgernr As String
        Private _momskode As String
        Private _rekvisisjonsnr As String
        Private _fakturadato As String
        Private _fakturanr As String
        Private _salgskanal As String
        Private _telefonnr As String
        Private _status As String
        Private _lagernr As String
        Private _sekvensLager As String
        Private _sekvensSalg As String
        Private _ordredato As String
        Private _ordrekategori As String
        Private _hovedordrenr As String
        Private _betalingsmetode As String
        Private _salgsted As String
        Private _innbytteregnr As String
        Private _bilkode As String
        Private _forfallsdato As String
        ''' <summary>
        ''' Prices and amounts are held as text. No arithmetic or parsing happens in this class, so
        ''' sums such as the total plus rounding are worked out before assignment.
        ''' </summary>
        Private _bilpris As String
        Private _engangsavgift As String
        ''' <summary>
        ''' Pris3 to Pris10 are eight separate fields with no shared array, so adding another price
        ''' slot means a new field and a new property.
        ''' </summary>
        Private _pris3 As String
        Private _pris4 As String
        Private _pris5 As String
        Private _pris6 As String
        Private _pris7 As String
        Private _pris8 As String
        Private _pris9 As String
        Private _pris10 As String
        Private _sumlinjesekvens As String
        Private _sumlinjenr As String
        Private _sumBelop As String
        Private _mvabelop As String
        Private _mvagrunnlag As String
        ''' <summary>
        ''' Held as text like the other amounts. Nothing here combines it with Totalbelop; any
        ''' addition happens wherever the object is filled.
        ''' </summary>
        Private _oreavrunding As String
        ''' <summary>
        ''' Kept apart from _mvagrunnlag. The two fields are independent, and nothing in this class
        ''' keeps them in step.
        ''' </summary>
        Private _faktiskmvagrunnlag As String
        Private _totalbelop As String
        Private _netto As String
        Private _ordretype As String
        Private _avdelingtxt As String = ""
        Private _Internkode As String

        ''' <summary>
        ''' Starts as "" so it is never Nothing, even when the reader that filled this object does
        ''' not select it.
        ''' </summary>
        Public Sub New()
            ' Goes through the Internkode setter, which only stores the value, so the effect is
            ' the same as assigning _Internkode directly.
            Internkode = ""
        End Sub
        ''' <summary>
        ''' Returns "" on a fresh instance because of the constructor. It can still return Nothing
        ''' if a caller assigns Nothing afterwards.
        ''' </summary>
        Public Property Internkode() As String
            Get
                Return _Internkode
            End Get
            Set(ByVal value As String)
                _Internkode = value
            End Set
        End Property


        ''' <summary>
        ''' Only HentFakturanr fills this. It is "" when no BILFAKTINF row matches.
        ''' </summary>
        Public Property AvdelingTxt() As String
            Get
                Return _avdelingtxt
            End Get
            Set(ByVal value As String)
                _avdelingtxt = value
            End Set
        End Property

        ''' <summary>
        ''' Only HentFaktura fills this, from bfstatus.
        ''' </summary>
        Public Property FakturertKode() As String
            Get
                Return _fakturertkode
            End Get
            Set(ByVal value As String)
                _fakturertkode = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _betalingskode and independent of Betalingsmetode. Setting one of these
        ''' properties does not change the other.
        ''' </summary>
        Public Property BetalingKode() As String
            Get
                Return _betalingskode
            End Get
            Set(ByVal value As String)
                _betalingskode = value
            End Set
        End Property
        ''' <summary>
        ''' Only HentFakturanr fills this.
        ''' </summary>
        Public Property Ordretype() As String
            Get
                Return _ordretype
            End Get
            Set(ByVal value As String)
                _ordretype = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing until assigned, unlike Internkode and AvdelingTxt, which start as "".
        ''' </summary>
        Public Property Netto() As String
            Get
                Return _netto
            End Get
            Set(ByVal value As String)
                _netto = value
            End Set
        End Property

        ''' <summary>
        ''' HentFakturanr stores the sum line total plus Oreavrunding here. HentFaktura stores the
        ''' sum line total exactly as read.
        ''' </summary>
        Public Property Totalbelop() As String
            Get
                Return _totalbelop
            End Get
            Set(ByVal value As String)
                _totalbelop = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the VAT amount as given. It is not derived from Mvagrunnlag or Momskode here, so
        ''' all three must be set consistently by the caller.
        ''' </summary>
        Public Property MvaBelop() As String
            Get
                Return _mvabelop
            End Get
            Set(ByVal value As String)
                _mvabelop = value
            End Set
        End Property

        Public Property Mvagrunnlag() As String
            Get
                Return _mvagrunnlag
            End Get
            Set(ByVal value As String)
                _mvagrunnlag = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the rounding amount as text, e.g. "0.40" or "-0.30". A sign, if any, stays part
        ''' of the string.
        ''' </summary>
        Public Property Oreavrunding() As String
            Get
                Return _oreavrunding
            End Get
            Set(ByVal value As String)
                _oreavrunding = value
            End Set
        End Property

        ''' <summary>
        ''' An independent value next to Mvagrunnlag. Reading one never reflects a change made to
        ''' the other.
        ''' </summary>
        Public Property FaktiskMvagrunnlag() As String
            Get
                Return _faktiskmvagrunnlag
            End Get
            Set(ByVal value As String)
                _faktiskmvagrunnlag = value
            End Set
        End Property

        ''' <summary>
        ''' HentFaktura and HentFakturanr fill both Fakturatype and Ordrekategori from the same
        ''' column, pftpfb. FinnSistInnbytteNota fills Fakturatype from ptypfb instead.
        ''' </summary>
        Public Property Fakturatype() As String
            Get
                Return _fakturatype
            End Get
            Set(ByVal value As String)
                _fakturatype = value
            End Set
        End Property

        Public Property Ordrenr() As String
            Get
                Return _ordrenr
            End Get
            Set(ByVal value As String)
                _ordrenr = value
            End Set
        End Property

        ''' <summary>
        ''' Separate from Innbytteregnr, so the invoiced vehicle and the traded-in vehicle can carry
        ''' different registration numbers on the same object.
        ''' </summary>
        Public Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(ByVal value As String)
                _regnr = value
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

        Public Property Selgernr() As String
            Get
                Return _selgernr
            End Get
            Set(ByVal value As String)
                _selgernr = value
            End Set
        End Property

        Public Property Momskode() As String
            Get
                Return _momskode
            End Get
            Set(ByVal value As String)
                _momskode = value
            End Set
        End Property

        Public Property Rekvisisjonsnr() As String
            Get
                Return _rekvisisjonsnr
            End Get
            Set(ByVal value As String)
                _rekvisisjonsnr = value
            End Set
        End Property

        ''' <summary>
        ''' Dates in this class are strings with no enforced format, unlike Lagerdato on
        ''' InnbytteKjoretoyInfo, which is a DateTime. Parsing is up to the caller.
        ''' </summary>
        Public Property Fakturadato() As String
            Get
                Return _fakturadato
            End Get
            Set(ByVal value As String)
                _fakturadato = value
            End Set
        End Property

        Public Property Fakturanr() As String
            Get
                Return _fakturanr
            End Get
            Set(ByVal value As String)
                _fakturanr = value
            End Set
        End Property

        Public Property Salgskanal() As String
            Get
                Return _salgskanal
            End Get
            Set(ByVal value As String)
                _salgskanal = value
            End Set
        End Property

        Public Property Telefonnr() As String
            Get
                Return _telefonnr
            End Get
            Set(ByVal value As String)
                _telefonnr = value
            End Set
        End Property

        ''' <summary>
        ''' Status has its own field and is independent of FakturertKode. Filling one leaves the
        ''' other as it was, which is Nothing on a new instance.
        ''' </summary>
        Public Property Status() As String
            Get
                Return _status
            End Get
            Set(ByVal value As String)
                _status = value
            End Set
        End Property

        Public Property Lagernr() As String
            Get
                Return _lagernr
            End Get
            Set(ByVal value As String)
                _lagernr = value
            End Set
        End Property

        ''' <summary>
        ''' SekvensLager and SekvensSalg are two unrelated sequence values. Neither is computed from
        ''' the other or from SumlinjeSekvens.
        ''' </summary>
        Public Property SekvensLager() As String
            Get
                Return _sekvensLager
            End Get
            Set(ByVal value As String)
                _sekvensLager = value
            End Set
        End Property

        Public Property SekvensSalg() As String
            Get
                Return _sekvensSalg
            End Get
            Set(ByVal value As String)
                _sekvensSalg = value
            End Set
        End Property

        ''' <summary>
        ''' Text like Fakturadato and Forfallsdato. No ordering between order date, invoice date and
        ''' due date is checked here.
        ''' </summary>
        Public Property Ordredato() As String
            Get
                Return _ordredato
            End Get
            Set(ByVal value As String)
                _ordredato = value
            End Set
        End Property

        ''' <summary>
        ''' Has its own field even when it is filled from the same column as Fakturatype. Changing
        ''' Fakturatype later does not update it.
        ''' </summary>
        Public Property Ordrekategori() As String
            Get
                Return _ordrekategori
            End Get
            Set(ByVal value As String)
                _ordrekategori = value
            End Set
        End Property

        ''' <summary>
        ''' Independent of Ordrenr, so a main order number can be stored alongside the order's own
        ''' number without either overwriting the other.
        ''' </summary>
        Public Property HovedOrdrenr() As String
            Get
                Return _hovedordrenr
            End Get
            Set(ByVal value As String)
                _hovedordrenr = value
            End Set
        End Property

        Public Property Betalingsmetode() As String
            Get
                Return _betalingsmetode
            End Get
            Set(ByVal value As String)
                _betalingsmetode = value
            End Set
        End Property

        Public Property Salgsted() As String
            Get
                Return _salgsted
            End Get
            Set(ByVal value As String)
                _salgsted = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing unless assigned. A missing trade-in therefore shows as Nothing here, not as "".
        ''' </summary>
        Public Property Innbytteregnr() As String
            Get
                Return _innbytteregnr
            End Get
            Set(ByVal value As String)
                _innbytteregnr = value
            End Set
        End Property

        Public Property Bilkode() As String
            Get
                Return _bilkode
            End Get
            Set(ByVal value As String)
                _bilkode = value
            End Set
        End Property

        ''' <summary>
        ''' Due date as text with no format check. Comparing it with Fakturadato requires parsing
        ''' both first.
        ''' </summary>
        Public Property Forfallsdato() As String
            Get
                Return _forfallsdato
            End Get
            Set(ByVal value As String)
                _forfallsdato = value
            End Set
        End Property

        Public Property Bilpris() As String
            Get
                Return _bilpris
            End Get
            Set(ByVal value As String)
                _bilpris = value
            End Set
        End Property

        Public Property Engangsavgift() As String
            Get
                Return _engangsavgift
            End Get
            Set(ByVal value As String)
                _engangsavgift = value
            End Set
        End Property

        ''' <summary>
        ''' Pris3 to Pris10 map in order to the columns pb03fb to pb10fb.
        ''' </summary>
        Public Property Pris3() As String
            Get
                Return _pris3
            End Get
            Set(ByVal value As String)
                _pris3 = value
            End Set
        End Property

        Public Property Pris4() As String
            Get
                Return _pris4
            End Get
            Set(ByVal value As String)
                _pris4 = value
            End Set
        End Property

        Public Property Pris5() As String
            Get
                Return _pris5
            End Get
            Set(ByVal value As String)
                _pris5 = value
            End Set
        End Property

        Public Property Pris6() As String
            Get
                Return _pris6
            End Get
            Set(ByVal value As String)
                _pris6 = value
            End Set
        End Property

        Public Property Pris7() As String
            Get
                Return _pris7
            End Get
            Set(ByVal value As String)
                _pris7 = value
            End Set
        End Property

        Public Property Pris8() As String
            Get
                Return _pris8
            End Get
            Set(ByVal value As String)
                _pris8 = value
            End Set
        End Property

        Public Property Pris9() As String
            Get
                Return _pris9
            End Get
            Set(ByVal value As String)
                _pris9 = value
            End Set
        End Property

        Public Property Pris10() As String
            Get
                Return _pris10
            End Get
            Set(ByVal value As String)
                _pris10 = value
            End Set
        End Property
        ''' <summary>
        ''' HentFaktura and HentFakturanr fill this from psqtfb, the sequence the sum line is joined
        ''' on. FinnSistInnbytteNota fills it from psqsfb and puts psqtfb in Sumlinjenr.
        ''' </summary>
        Public Property SumlinjeSekvens() As String
            Get
                Return _sumlinjesekvens
            End Get
            Set(ByVal value As String)
                _sumlinjesekvens = value
            End Set
        End Property

        ''' <summary>
        ''' A separate field from SumlinjeSekvens. Which column lands in which of the two depends on
        ''' the reader that fills the object, so callers should not assume one is derived from the
        ''' other.
        ''' </summary>
        Public Property Sumlinjenr() As String
            Get
                Return _sumlinjenr
            End Get
            Set(ByVal value As String)
                _sumlinjenr = value
            End Set
        End Property

        ''' <summary>
        ''' Only FinnSistInnbytteNota fills this, with the sum line total of the credit note, which
        ''' is always negative, e.g. "-85000.00".
        ''' </summary>
        Public Property SumBelop() As String
            Get
                Return _sumBelop
            End Get
            Set(value As String)
                ' The setter parameter has no ByVal keyword, but ByVal is the Visual Basic
                ' default, so it behaves the same as the other setters.
                _sumBelop = value
            End Set
        End Property

    End Class
End Class
End Namespace
