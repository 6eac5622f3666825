' Defines two plain data holders for workshop service orders, and neither of them calculates,
' validates or reads anything. ServiceOrderLine describes one line by its description, line type,
' an internal line number and a data-file reference. It can also carry a ServiceOrderDataLine and
' a ServiceOrder.LineStatus. ServiceOrderPartLine is a flat record of thirty text fields for a
' part line, and each field starts as an empty string. Both classes keep numbers and amounts as
' strings, so callers must handle parsing, formatting and consistency between fields.
Namespace WorkShop

    ''' <summary>
    ''' Holds one line's values exactly as given; it never checks that LineType belongs to a known
    ''' set or that LineNr and DatafileLineNr match, so keeping that mapping correct is the caller's
    ''' job.
    ''' </summary>
    Public Class ServiceOrderLine
        'Beskrivelse av linje (Varenavn, Tekst)
        Private m_description As String
        'Linjetype
        Private m_linetype As String

        'Linje Nr -> Systeminntern Array nummer
        Private m_linenr As String
        'Datafil referanse for lineNr.. 
        Private m_datafilelinenr As String 'Hold som referanse i tilfelle av TekstRader ++
        'Skal kundeanmerkning vises rett også? 
        Private m_lineNotify As Boolean = False
        'Diverse info om linje - f. eks pris, 
        Private m_lineinfo As String = ""

        ''' <summary>
        ''' Has no initializer, and no constructor sets it, so a new line holds the default value of
        ''' ServiceOrder.LineStatus until PartLineStatus is assigned.
        ''' </summary>
        Private m_PartLineStatus As WorkShop.ServiceOrder.LineStatus
        ''' <summary>
        ''' Holds the default value of ServiceOrderDataLine until DataLine is assigned; no
        ''' constructor takes one, so code that reads DataLine must allow for the unset case.
        ''' </summary>
        Private m_dataline As ServiceOrderDataLine

        ''' <summary>
        ''' Leaves Description, LineType, LineNr and DatafileLineNr as Nothing, while LineInfo is
        ''' the empty string and LineNotify is False from their field initializers; set the
        ''' properties afterwards, for example with an object initializer.
        ''' </summary>
        Sub New()

        End Sub
        ''' <summary>
        ''' Default class used to build up the service order
        '''     Build up by linetypes rather than indents
        ''' </summary>
        ''' <param name="description">Description of line (Tekst, varenavn e.t.c)</param>
        ''' <param name="linetype">Linetype</param>
        ''' <param name="linenr">Systeminternt nummber (between datafile and object)</param>
        ''' <param name="datafilelinenr">Referansenummer i datafil</param>
        Public Sub New(ByVal description As String, ByVal linetype As String, ByVal linenr As String, ByVal datafilelinenr As String)
            ' Assigns through the properties rather than the fields, so any check added to a
            ' setter also applies here; LineInfo keeps its initial empty string and LineNotify
            ' stays False.
            Me.Description = description
            Me.LineType = linetype
            Me.LineNr = linenr
            Me.DatafileLineNr = datafilelinenr
        End Sub
        ''' <summary>
        ''' Same as the four-argument constructor plus LineInfo; passing Nothing for lineinfo
        ''' replaces the empty-string default with Nothing, so callers that read LineInfo without a
        ''' null check should pass an empty string instead.
        ''' </summary>
        Public Sub New(ByVal description As String, ByVal linetype As String, ByVal linenr As String, ByVal datafilelinenr As String, ByVal lineinfo As String)
            Me.Description = description
            Me.LineType = linetype
            Me.LineNr = linenr
            Me.DatafileLineNr = datafilelinenr
            Me.LineInfo = lineinfo
        End Sub
        ''' <summary>
        ''' A plain get and set with no notification, so replacing the data line does not refresh
        ''' Description or any other value on this line; keep them in step yourself.
        ''' </summary>
        Public Property DataLine As ServiceOrderDataLine
            Get
                Return m_dataline
            End Get
            Set(ByVal value As ServiceOrderDataLine)
                m_dataline = value
            End Set
        End Property
        ''' <summary>
        ''' Changes only through this setter; nothing in the class derives it from LineType or
        ''' DataLine.
        ''' </summary>
        Public Property PartLineStatus As ServiceOrder.LineStatus
            Get
                Return m_PartLineStatus
            End Get
            Set(value As ServiceOrder.LineStatus)
                m_PartLineStatus = value
            End Set
        End Property
        Public Property LineInfo As String
            Get
                Return m_lineinfo
            End Get
            Set(ByVal value As String)
                m_lineinfo = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False; the class stores the flag but never acts on it itself.
        ''' </summary>
        Public Property LineNotify As Boolean
            Get
                Return m_lineNotify
            End Get
            Set(ByVal value As Boolean)
                m_lineNotify = value
            End Set
        End Property
        Public Property Description As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                m_description = value
            End Set
        End Property
        Public Property LineType As String
            Get
                Return m_linetype
            End Get
            Set(ByVal value As String)
                m_linetype = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as text, so sorting lines by LineNr is lexical: "10" sorts before "9". Parse it
        ''' to an integer first when order matters.
        ''' </summary>
        Public Property LineNr As String
            Get
                Return m_linenr
            End Get
            Set(ByVal value As String)
                m_linenr = value
            End Set
        End Property
        ''' <summary>
        ''' Independent of LineNr: changing one never updates the other, so code that renumbers
        ''' lines must set both.
        ''' </summary>
        Public Property DatafileLineNr As String
            Get
                Return m_datafilelinenr
            End Get
            Set(ByVal value As String)
                m_datafilelinenr = value
            End Set
        End Property
    End Class

   
    ''' <summary>
    ''' Flat record of one part line; it has no constructor, so callers create it empty and fill the
    ''' properties one by one, and it holds no reference to a ServiceOrderLine.
    ''' </summary>
    Public Class ServiceOrderPartLine
        ''' <summary>
        ''' Every field starts as an empty string, so any property read on a fresh instance returns
        ''' an empty string, not Nothing; the setters accept Nothing, and once one is used that
        ''' guarantee no longer holds for that property.
        ''' </summary>
        Private _ordernr As String = ""
        Private _sequence As String = ""
        Private _line As String = ""
        Private _partnr As String = ""
        Private _text As String = ""
        ''' <summary>
        ''' Quantity and money fields are text, so decimal separators and number formats are
        ''' whatever the producer wrote; parse them with the matching culture before calculating.
        ''' </summary>
        Private _amount As String = ""
        Private _price As String = ""
        Private _discount As String = ""
        ''' <summary>
        ''' Not computed from Amount, Price and Discount: setting Amount to "2" and Price to "50"
        ''' leaves SumLine as an empty string until it is assigned.
        ''' </summary>
        Private _sumLine As String = ""
        Private _tax As String = ""
        Private _delcode As String = ""
        Private _unit As String = ""
        Private _saleschannel As String = ""
        Private _store As String = ""
        Private _seller As String = ""
        Private _location As String = ""
        ''' <summary>
        ''' Amount_Delivered and Amount_Rest are independent: with Amount "5" and Amount_Delivered
        ''' "3", Amount_Rest keeps whatever was last set rather than becoming "2".
        ''' </summary>
        Private _amount_delivered As String = ""
        Private _amount_rest As String = ""
        Private _ordertype As String = ""
        Private _partspri As String = ""
        Private _restcode As String = ""
        Private _onlyOnInvoice As String = ""
        Private _programinfo As String = ""
        Private _programdata As String = ""
        Private _lagerbeholdning As String = ""
        Private _alternativtnr As String = ""
        Private _tilgjengeligbeholdning As String = ""
        ''' <summary>
        ''' This field and _netpris below are separate fields behind Nettopris and Netpris; writing
        ''' one leaves the other unchanged, so read and write the same one consistently.
        ''' </summary>
        Private _nettopris As String = ""
        Private _varegruppe As String = ""
        Private _netpris As String = ""

        ''' <summary>
        ''' Declared first but backed by the last field, _netpris, not by _nettopris.
        ''' </summary>
        Public Property Netpris As String
            Get
                Return _netpris
            End Get
            Set(value As String)
                _netpris = value
            End Set
        End Property
        Public Property AlternativtNr As String
            Get
                Return _alternativtnr
            End Get
            Set(value As String)
                _alternativtnr = value
            End Set
        End Property
        Public Property LagerBeholdning As String
            Get
                Return _lagerbeholdning
            End Get
            Set(value As String)
                _lagerbeholdning = value
            End Set
        End Property
        Public Property Programinfo As String
            Get
                Return _programinfo
            End Get
            Set(value As String)
                _programinfo = value
            End Set
        End Property
        Public Property Programdata As String
            Get
                Return _programdata
            End Get
            Set(value As String)
                _programdata = value
            End Set
        End Property
        ''' <summary>
        ''' A string, not a Boolean; the class gives its content no meaning, so compare it against
        ''' the exact values the producer writes.
        ''' </summary>
        Public Property OnlyOnInvoice As String
            Get
                Return _onlyOnInvoice
            End Get
            Set(value As String)
                _onlyOnInvoice = value
            End Set
        End Property
        Public Property Ordernr As String
            Get
                Return _ordernr
            End Get
            Set(value As String)
                _ordernr = value
            End Set
        End Property
        Public Property Sequence As String
            Get
                Return _sequence
            End Get
            Set(value As String)
                _sequence = value
            End Set
        End Property
        Public Property Line As String
            Get
                Return _line
            End Get
            Set(value As String)
                _line = value
            End Set
        End Property
        Public Property Partnr As String
            Get
                Return _partnr
            End Get
            Set(value As String)
                _partnr = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property
        Public Property Amount As String
            Get
                Return _amount
            End Get
            Set(value As String)
                _amount = value
            End Set
        End Property
        Public Property Price As String
            Get
                Return _price
            End Get
            Set(value As String)
                _price = value
            End Set
        End Property
        Public Property Discount As String
            Get
                Return _discount
            End Get
            Set(value As String)
                _discount = value
            End Set
        End Property
        Public Property SumLine As String
            Get
                Return _sumLine
            End Get
            Set(value As String)
                _sumLine = value
            End Set
        End Property
        Public Property Tax As String
            Get
                Return _tax
            End Get
            Set(value As String)
                _tax = value
            End Set
        End Property
        Public Property Delcode As String
            Get
                Return _delcode
            End Get
            Set(value As String)
                _delcode = value
            End Set
        End Property
        Public Property Unit As String
            Get
                Return _unit
            End Get
            Set(value As String)
                _unit = value
            End Set
        End Property
        Public Property Saleschannel As String
            Get
                Return _saleschannel
            End Get
            Set(value As String)
                _saleschannel = value
            End Set
        End Property
        Public Property Store As String
            Get
                Return _store
            End Get
            Set(value As String)
                _store = value
            End Set
        End Property
        Public Property Seller As String
            Get
                Return _seller
            End Get
            Set(value As String)
                _seller = value
            End Set
        End Property
        Public Property Location As String
            Get
                Return _location
            End Get
            Set(value As String)
                _location = value
            End Set
        End Property
        ''' <summary>
        ''' Stored exactly as given; no check keeps it at or below Amount.
        ''' </summary>
        Public Property Amount_Delivered As String
            Get
                Return _amount_delivered
            End Get
            Set(value As String)
                _amount_delivered = value
            End Set
        End Property
        Public Property Amount_Rest As String
            Get
                Return _amount_rest
            End Get
            Set(value As String)
                _amount_rest = value
            End Set
        End Property
        Public Property Ordertype As String
            Get
                Return _ordertype
            End Get
            Set(value As String)
                _ordertype = value
            End Set
        End Property
        Public Property PartsPri As String
            Get
                Return _partspri
            End Get
            Set(value As String)
                _partspri = value
            End Set
        End Property
        Public Property RestCode As String
            Get
                Return _restcode
            End Get
            Set(value As String)
                _restcode = value
            End Set
        End Property
        Public Property TilgjengeligBeholdning As String
            Get
                Return _tilgjengeligbeholdning
            End Get
            Set(value As String)
                _tilgjengeligbeholdning = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by _nettopris; a value stored through Netpris is not visible here.
        ''' </summary>
        Public Property Nettopris As String
            Get
                Return _nettopris
            End Get
            Set(value As String)
                _nettopris = value
            End Set
        End Property
        ''' <summary>
        ''' Last property; a new field needs both an empty-string initializer and a property like
        ''' this one, or a fresh instance could return Nothing for it.
        ''' </summary>
        Public Property Varegruppe As String
            Get
                Return _varegruppe
            End Get
            Set(value As String)
                _varegruppe = value
            End Set
        End Property

    End Class
End Namespace
