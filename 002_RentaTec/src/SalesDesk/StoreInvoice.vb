' Holds one stored invoice as a set of text fields, covering order and invoice identity, print
' settings, dates, payer and a result code. Every backing field starts as an empty string, so a
' property that was never assigned reads as "" rather than Nothing, and string methods can be
' called on it without a null check unless a caller later assigns Nothing. No logic sits between
' the properties: amounts, dates, counts and codes are stored exactly as given, with no parsing or
' cross-checks.
Namespace SalesDesk
    Public Class StoreInvoice
        Private _ordernr As String = ""
        ''' <summary>
        ''' Ordrenr
        ''' </summary>
        Public Property Ordernr() As String
            Get
                Return _ordernr
            End Get
            Set(ByVal value As String)
                _ordernr = value
            End Set
        End Property


        Private _orderdato As String = ""
        ''' <summary>
        ''' Orderdato
        ''' </summary>
        Public Property Orderdato() As String
            Get
                Return _orderdato
            End Get
            Set(ByVal value As String)
                _orderdato = value
            End Set
        End Property


        ''' <summary>
        ''' Belop is text, so an amount such as "1234,50" is kept as written; summing or comparing
        ''' amounts needs an explicit parse by the caller using the intended culture.
        ''' </summary>
        Private _belop As String = ""
        ''' <summary>
        ''' Kronebeløp
        ''' </summary>
        Public Property Belop() As String
            Get
                Return _belop
            End Get
            Set(ByVal value As String)
                _belop = value
            End Set
        End Property


        Private _orderstatus As String = ""
        ''' <summary>
        ''' Orderstatus
        ''' </summary>
        Public Property Orderstatus() As String
            Get
                Return _orderstatus
            End Get
            Set(ByVal value As String)
                _orderstatus = value
            End Set
        End Property


        ''' <summary>
        ''' Starts as "", whereas FakturertInfo.Fakturatype starts as Nothing; code that copies
        ''' between the two must expect either value.
        ''' </summary>
        Private _fakturatype As String = ""
        ''' <summary>
        ''' Fakturatype
        ''' </summary>
        Public Property Fakturatype() As String
            Get
                Return _fakturatype
            End Get
            Set(ByVal value As String)
                _fakturatype = value
            End Set
        End Property


        ''' <summary>
        ''' Formularkode_faktura and Formularkode_kopi are set independently; an empty one does not
        ''' take the other's value.
        ''' </summary>
        Private _formularkode_faktura As String = ""
        Public Property Formularkode_faktura() As String
            Get
                Return _formularkode_faktura
            End Get
            Set(ByVal value As String)
                _formularkode_faktura = value
            End Set
        End Property


        ''' <summary>
        ''' Antall_kopier is a count held as text, so the default "" and "0" are distinct values
        ''' here, and nothing converts either one to a number.
        ''' </summary>
        Private _antall_kopier As String = ""
        ''' <summary>
        ''' Antall kopier
        ''' </summary>
        Public Property Antall_kopier() As String
            Get
                Return _antall_kopier
            End Get
            Set(ByVal value As String)
                _antall_kopier = value
            End Set
        End Property


        Private _formularkode_kopi As String = ""
        ''' <summary>
        ''' Formularkode for kopi
        ''' </summary>
        Public Property Formularkode_kopi() As String
            Get
                Return _formularkode_kopi
            End Get
            Set(ByVal value As String)
                _formularkode_kopi = value
            End Set
        End Property


        ''' <summary>
        ''' Skriverid is stored unchanged; the class does not check it against anything.
        ''' </summary>
        Private _skriverid As String = ""
        Public Property Skriverid() As String
            Get
                Return _skriverid
            End Get
            Set(ByVal value As String)
                _skriverid = value
            End Set
        End Property


        ''' <summary>
        ''' Fakturadato, Forfallsdato and Forfallstid are independent strings; no due date is
        ''' derived here from the invoice date plus a term, so callers must set all three
        ''' consistently.
        ''' </summary>
        Private _fakturadato As String = ""
        ''' <summary>
        ''' Fakturadato
        ''' </summary>
        Public Property Fakturadato() As String
            Get
                Return _fakturadato
            End Get
            Set(ByVal value As String)
                _fakturadato = value
            End Set
        End Property


        Private _forfallsdato As String = ""
        ''' <summary>
        ''' Forfallsdato
        ''' </summary>
        Public Property Forfallsdato() As String
            Get
                Return _forfallsdato
            End Get
            Set(ByVal value As String)
                _forfallsdato = value
            End Set
        End Property


        Private _forfallstid As String = ""
        ''' <summary>
        ''' Forfallstid
        ''' </summary>
        Public Property Forfallstid() As String
            Get
                Return _forfallstid
            End Get
            Set(ByVal value As String)
                _forfallstid = value
            End Set
        End Property


        ''' <summary>
        ''' Regnr and Regnrbeskrivelse are separate fields; changing one does not update the other.
        ''' </summary>
        Private _regnr As String = ""
        ''' <summary>
        ''' Regnr
        ''' </summary>
        Public Property Regnr() As String
            Get
                Return _regnr
            End Get
            Set(ByVal value As String)
                _regnr = value
            End Set
        End Property


        Private _regnrbeskrivelse As String = ""
        ''' <summary>
        ''' Regnr beskrivelse
        ''' </summary>
        Public Property Regnrbeskrivelse() As String
            Get
                Return _regnrbeskrivelse
            End Get
            Set(ByVal value As String)
                _regnrbeskrivelse = value
            End Set
        End Property


        ''' <summary>
        ''' Betalerskundenr and Betalersnavn are not linked, so a caller that sets a new payer
        ''' number must also set the matching name.
        ''' </summary>
        Private _betalerskundenr As String = ""
        Public Property Betalerskundenr() As String
            Get
                Return _betalerskundenr
            End Get
            Set(ByVal value As String)
                _betalerskundenr = value
            End Set
        End Property


        Private _betalersnavn As String = ""
        Public Property Betalersnavn() As String
            Get
                Return _betalersnavn
            End Get
            Set(ByVal value As String)
                _betalersnavn = value
            End Set
        End Property


        ''' <summary>
        ''' Reads "" until a result is assigned, which lets a caller tell an invoice with no stored
        ''' outcome from one that has a code.
        ''' </summary>
        Private _returkode As String = ""
        ''' <summary>
        ''' Retur av kassen (Ok, Error)
        ''' </summary>
        Public Property Returkode() As String
            Get
                Return _returkode
            End Get
            Set(ByVal value As String)
                _returkode = value
            End Set
        End Property
    End Class
End Namespace
