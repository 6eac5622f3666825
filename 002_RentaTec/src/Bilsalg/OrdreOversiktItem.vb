' Holds one row of an order overview as plain string properties, each backed by its own private
' field. The OrdreOversikt list methods fill it directly from trimmed reader columns. No value is
' parsed or checked, so dates, sums and codes keep their text form from the database. Which
' properties get filled depends on the query; Fakturanr, Internnr and AvdelingTxt are set only by
' OppgjorteOrdrer.
Namespace Bilsalg
Public Class OrdreOversiktItem
    Private _ordretype As String
    Private _ordrenr As String
    Private _fakturanr As String
    Private _regnr As String
    Private _kundenr As String
    Private _selgernr As String
    Private _salgskanal As String
    Private _ordredato As String
    Private _sumlinje_sekvens As String
    Private _salgsted As String
    Private _innbytteregnr As String
    Private _bilkode As String
    Private _forfall As String
    Private _ordresum As String
    Private _bilmerkekode As String
    Private _bilaarsmodell As String
    Private _kundenavn As String
    Private _sluttmeldtstatus As String
    Private _ordrekategori As String
    Private _internnr As String

    ''' <summary>
    ''' This is the only field with an initializer. AvdelingTxt therefore reads "" on an item the
    ''' query never filled, while every other property reads Nothing.
    ''' </summary>
    Private _avdtxt As String = ""


    ''' <summary>
    ''' Holds the department text from the extra invoice table. It is "" when the left join finds no
    ''' row or the column is null.
    ''' </summary>
    Public Property AvdelingTxt As String
        Get
            Return _avdtxt
        End Get
        Set(ByVal value As String)
            _avdtxt = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the settled-order query, from binrfb in the car table.
    ''' </summary>
    Public Property Internnr As String
        Get
            Return _internnr
        End Get
        Set(ByVal value As String)
            _internnr = value
        End Set
    End Property


    Public Property Ordretype As String
        Get
            Return _ordretype
        End Get
        Set(ByVal value As String)
            _ordretype = value
        End Set
    End Property

    Public Property Ordrenr As String
        Get
            Return _ordrenr
        End Get
        Set(ByVal value As String)
            _ordrenr = value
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

    Public Property Regnr As String
        Get
            Return _regnr
        End Get
        Set(ByVal value As String)
            _regnr = value
        End Set
    End Property

    Public Property Kundenr As String
        Get
            Return _kundenr
        End Get
        Set(ByVal value As String)
            _kundenr = value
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

    Public Property Salgskanal As String
        Get
            Return _salgskanal
        End Get
        Set(ByVal value As String)
            _salgskanal = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the raw numeric date as text: pfdtfb in OppgjorteOrdrer and podtfb in the two BHEAD
    ''' lists. Callers must convert it themselves.
    ''' </summary>
    Public Property Ordredato As String
        Get
            Return _ordredato
        End Get
        Set(ByVal value As String)
            _ordredato = value
        End Set
    End Property

    ''' <summary>
    ''' Holds psqtfb, which the queries use together with the order number to choose the detail row
    ''' that supplies Ordresum.
    ''' </summary>
    Public Property Sumlinje_sekvens As String
        Get
            Return _sumlinje_sekvens
        End Get
        Set(ByVal value As String)
            _sumlinje_sekvens = value
        End Set
    End Property

    Public Property Salgsted As String
        Get
            Return _salgsted
        End Get
        Set(ByVal value As String)
            _salgsted = value
        End Set
    End Property

    Public Property Innbytteregnr As String
        Get
            Return _innbytteregnr
        End Get
        Set(ByVal value As String)
            _innbytteregnr = value
        End Set
    End Property

    Public Property Bilkode As String
        Get
            Return _bilkode
        End Get
        Set(ByVal value As String)
            _bilkode = value
        End Set
    End Property

    Public Property Forfall As String
        Get
            Return _forfall
        End Get
        Set(ByVal value As String)
            _forfall = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the qtotfb total from that detail row as text. It is "" when no detail row matches.
    ''' </summary>
    Public Property Ordresum As String
        Get
            Return _ordresum
        End Get
        Set(ByVal value As String)
            _ordresum = value
        End Set
    End Property

    Public Property Bilmerkekode As String
        Get
            Return _bilmerkekode
        End Get
        Set(ByVal value As String)
            _bilmerkekode = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the query alias aarsmodell, not from a column of the same name.
    ''' </summary>
    Public Property Bilaarsmodell As String
        Get
            Return _bilaarsmodell
        End Get
        Set(ByVal value As String)
            _bilaarsmodell = value
        End Set
    End Property

    Public Property Kundenavn As String
        Get
            Return _kundenavn
        End Get
        Set(ByVal value As String)
            _kundenavn = value
        End Set
    End Property

    Public Property Sluttmeldtstatus As String
        Get
            Return _sluttmeldtstatus
        End Get
        Set(ByVal value As String)
            _sluttmeldtstatus = value
        End Set
    End Property


    Public Property Ordrekategori As String
        Get
            Return _ordrekategori
        End Get
        Set(value As String)
            _ordrekategori = value
        End Set
    End Property
End Class
End Namespace
