' Carries one order line as a bag of text values: each property only stores and returns its
' backing field, with no parsing, validation or rules linking fields. Quantities, prices, discount
' and line sum are all strings, so converting them to numbers and checking their format falls to
' the code that fills or reads the object. Only Programinfo and Programdata start as empty
' strings; every other value is Nothing until assigned.
Namespace SalesDesk
	Public Class OrderLine
		''' <summary>
		''' Unset values are Nothing, so calling a string method such as Trim on Text before it is
		''' assigned throws, while VB concatenation treats it as empty.
		''' </summary>
		Private _text As String
		''' <summary>
		''' Tekst
		''' </summary>
		Public Property Text() As String
			Get
				Return _text
			End Get
			Set(ByVal value As String)
				_text = value
			End Set
		End Property


		Private _orderlinenr As String
		''' <summary>
		''' Ordrelinjenr
		''' </summary>
		Public Property OrderLineNr() As String
			Get
				Return _orderlinenr
			End Get
			Set(ByVal value As String)
				_orderlinenr = value
			End Set
		End Property


		Private _datalinenr As String
		''' <summary>
		''' Datalinjenr
		''' </summary>
		Public Property DataLineNr() As String
			Get
				Return _datalinenr
			End Get
			Set(ByVal value As String)
				_datalinenr = value
			End Set
		End Property


		Private _linetype As String
		''' <summary>
		''' Linjetype
		''' </summary>
		Public Property LineType() As String
			Get
				Return _linetype
			End Get
			Set(ByVal value As String)
				_linetype = value
			End Set
		End Property


		Private _partnr As String
		''' <summary>
		''' Ultimo varenr
		''' </summary>
		Public Property Partnr() As String
			Get
				Return _partnr
			End Get
			Set(ByVal value As String)
				_partnr = value
			End Set
		End Property


		''' <summary>
		''' Price is held exactly as assigned, with no culture, decimal separator or range enforced,
		''' so "12,50" and "12.50" are both stored unchanged; Amount and Discount below behave the
		''' same way.
		''' </summary>
		Private _price As String
		''' <summary>
		''' Price
		''' </summary>
		Public Property Price() As String
			Get
				Return _price
			End Get
			Set(ByVal value As String)
				_price = value
			End Set
		End Property


		Private _amount As String
		''' <summary>
		''' Amount
		''' </summary>
		Public Property Amount() As String
			Get
				Return _amount
			End Get
			Set(ByVal value As String)
				_amount = value
			End Set
		End Property


		Private _discount As String
		''' <summary>
		''' Discount
		''' </summary>
		Public Property Discount() As String
			Get
				Return _discount
			End Get
			Set(ByVal value As String)
				_discount = value
			End Set
		End Property


		Private _skaffekode As String
		''' <summary>
		''' Skaffekode
		''' </summary>
		Public Property Skaffekode() As String
			Get
				Return _skaffekode
			End Get
			Set(ByVal value As String)
				_skaffekode = value
			End Set
		End Property


		''' <summary>
		''' AntallLevert and AntallRestnotert are independent strings; nothing here checks that they
		''' add up to any other quantity on the line.
		''' </summary>
		Private _antlev As String
		''' <summary>
		''' Antall levert
		''' </summary>
		Public Property AntallLevert() As String
			Get
				Return _antlev
			End Get
			Set(ByVal value As String)
				_antlev = value
			End Set
		End Property


		Private _antrest As String
		''' <summary>
		''' Antall restnotert
		''' </summary>
		Public Property AntallRestnotert() As String
			Get
				Return _antrest
			End Get
			Set(ByVal value As String)
				_antrest = value
			End Set
		End Property


		Private _bestkode As String
		''' <summary>
		''' Bestillingskode
		''' </summary>
		Public Property Bestillingskode() As String
			Get
				Return _bestkode
			End Get
			Set(ByVal value As String)
				_bestkode = value
			End Set
		End Property


		Private _salgskanal As String
		''' <summary>
		''' Salgskanal
		''' </summary>
		Public Property Salgskanal() As String
			Get
				Return _salgskanal
			End Get
			Set(ByVal value As String)
				_salgskanal = value
			End Set
		End Property


		''' <summary>
		''' Enhetsbetegnelse below has no As clause, so the property is typed Object and its setter
		''' accepts any value, converted to String on assignment: 5 is stored as "5".
		''' </summary>
		Private _enhetsbetegnelse As String
		''' <summary>
		''' Enhetsbetegnelse
		''' </summary>
		Public Property Enhetsbetegnelse()
			Get
				Return _enhetsbetegnelse
			End Get
			Set(ByVal value)
				' The implicit conversion to String happens here; assigning Nothing leaves the
				' field Nothing.
				_enhetsbetegnelse = value
			End Set
		End Property


		Private _lagernr As String
		''' <summary>
		''' Lagernr
		''' </summary>
		Public Property Lagernr() As String
			Get
				Return _lagernr
			End Get
			Set(ByVal value As String)
				_lagernr = value
			End Set
		End Property


		''' <summary>
		''' ProgramInfo
		''' </summary>
		''' <remarks>
		''' Inneholder kommentar, '/BETF', '09', ordrenr.
		''' Delimnted med # (Hash)
		''' </remarks>
		Public Property Programinfo As String = ""

		''' <summary>
		''' Like the auto-property Programinfo above, this starts as an empty string, so reading it
		''' before assignment gives "" rather than Nothing; splitting "" on # yields one empty
		''' element, not zero.
		''' </summary>
		Private _programdata As String = ""
		''' <summary>
		''' Programdata
		''' </summary>
		''' <remarks>
		''' Lastinfo, frakt, utlegg(oppdragsnr),ultimo varenr, ultimo BOM
		''' Delimnted med # (Hash)
		''' </remarks>
		Public Property Programdata() As String
			Get
				Return _programdata
			End Get
			Set(ByVal value As String)
				_programdata = value
			End Set
		End Property


		Private _statuskode As String
		''' <summary>
		''' Statuskode
		''' </summary>
		Public Property Statuskode() As String
			Get
				Return _statuskode
			End Get
			Set(ByVal value As String)
				_statuskode = value
			End Set
		End Property


		Private _ordernr As String
		''' <summary>
		''' Ordernr
		''' </summary>
		Public Property Ordernr() As String
			Get
				Return _ordernr
			End Get
			Set(ByVal value As String)
				_ordernr = value
			End Set
		End Property


		''' <summary>
		''' Linjesum is stored on its own; nothing recomputes it when Price, Amount or Discount
		''' change, so a caller that edits one of those must update the sum itself.
		''' </summary>
		Private _linjesum As String

		''' <summary>
		''' Linjesum
		''' </summary>
		Public Property Linjesum() As String
			Get
				Return _linjesum
			End Get
			Set(ByVal value As String)
				_linjesum = value
			End Set
		End Property


		Private _taxcode As String
		''' <summary>
		''' Varens taxcode
		''' </summary>
		Public Property Taxcode() As String
			Get
				Return _taxcode
			End Get
			Set(ByVal value As String)
				_taxcode = value
			End Set
		End Property


		Private _lagerplass As String
		''' <summary>
		''' Lagerplass
		''' </summary>
		Public Property Lagerplass() As String
			Get
				Return _lagerplass
			End Get
			Set(ByVal value As String)
				_lagerplass = value
			End Set
		End Property


		Private _selger As String
		''' <summary>
		''' Selger
		''' </summary>
		Public Property Selger() As String
			Get
				Return _selger
			End Get
			Set(ByVal value As String)
				_selger = value
			End Set
		End Property


		Private _restkode As String
		''' <summary>
		''' Restkoden
		''' </summary>
		Public Property Restkode() As String
			Get
				Return _restkode
			End Get
			Set(ByVal value As String)
				_restkode = value
			End Set
		End Property


		''' <summary>
		''' Nettopris is not derived from Price and Discount here; all three are set and read
		''' independently.
		''' </summary>
		Private _nettopris As String
		''' <summary>
		''' Nettopris
		''' </summary>
		Public Property Nettopris() As String
			Get
				Return _nettopris
			End Get
			Set(ByVal value As String)
				_nettopris = value
			End Set
		End Property


		Private _varegruppe As String
		''' <summary>
		''' Varegruppe
		''' </summary>
		Public Property Varegruppe() As String
			Get
				Return _varegruppe
			End Get
			Set(ByVal value As String)
				_varegruppe = value
			End Set
		End Property
	End Class
End Namespace
