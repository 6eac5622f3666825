' Holds two plain data carriers for the CRM namespace. Each is a set of string properties backed
' by private fields, with no logic beyond storing and returning a value. PKK_DataFactory groups a
' workshop identity with one customer's name, address, contact details and a registration number.
' PKK_Regnr groups a vehicle's registration, dates, brand and model with owner contact details,
' consent and status codes. Neither class reads or writes a database itself: callers fill the
' properties and read them back, and no setter validates, trims or converts its input.
Imports RentaTec.Iseries

Namespace CRM

	''' <summary>
	''' Carries one customer-and-workshop record. Every backing field starts as an empty string, so
	''' a property read before any assignment returns "" rather than Nothing.
	''' </summary>
	Public Class PKK_DataFactory
		Private _VerkstedID As String = ""
		Private _VerkstedNavn As String = ""
		Private _KundeID As String = ""
		Private _Fornavn As String = ""
		Private _Etternavn As String = ""
		Private _Adresse As String = ""
		Private _Postnr As String = ""
		Private _Poststed As String = ""
		Private _Mobil As String = ""
		Private _Epost As String = ""
		Private _Regnr As String = ""

		''' <summary>
		''' This setter, and every setter below, stores the value exactly as given, so Nothing or
		''' untrimmed text passes straight through to whoever reads the property later.
		''' </summary>
		Public Property VerkstedID() As String
			Get
				Return _VerkstedID
			End Get
			Set(ByVal value As String)
				_VerkstedID = value
			End Set
		End Property

		Public Property VerkstedNavn() As String
			Get
				Return _VerkstedNavn
			End Get
			Set(ByVal value As String)
				_VerkstedNavn = value
			End Set
		End Property

		Public Property KundeID() As String
			Get
				Return _KundeID
			End Get
			Set(ByVal value As String)
				_KundeID = value
			End Set
		End Property

		Public Property Fornavn() As String
			Get
				Return _Fornavn
			End Get
			Set(ByVal value As String)
				_Fornavn = value
			End Set
		End Property

		Public Property Etternavn() As String
			Get
				Return _Etternavn
			End Get
			Set(ByVal value As String)
				_Etternavn = value
			End Set
		End Property

		Public Property Adresse() As String
			Get
				Return _Adresse
			End Get
			Set(ByVal value As String)
				_Adresse = value
			End Set
		End Property

		''' <summary>
		''' The postal code is kept as text, so leading zeros survive: "0150" stays four characters,
		''' where a numeric type would turn it into 150.
		''' </summary>
		Public Property Postnr() As String
			Get
				Return _Postnr
			End Get
			Set(ByVal value As String)
				_Postnr = value
			End Set
		End Property

		Public Property Poststed() As String
			Get
				Return _Poststed
			End Get
			Set(ByVal value As String)
				_Poststed = value
			End Set
		End Property

		Public Property Mobil() As String
			Get
				Return _Mobil
			End Get
			Set(ByVal value As String)
				_Mobil = value
			End Set
		End Property

		Public Property Epost() As String
			Get
				Return _Epost
			End Get
			Set(ByVal value As String)
				_Epost = value
			End Set
		End Property

		Public Property Regnr() As String
			Get
				Return _Regnr
			End Get
			Set(ByVal value As String)
				_Regnr = value
			End Set
		End Property


	End Class


	''' <summary>
	''' Carries one vehicle's registration and owner data. Dates and the model year are held as
	''' strings, so no date parsing or range check happens here and whatever format the source
	''' supplies is kept unchanged.
	''' </summary>
	Public Class PKK_Regnr
		Private _regnr As String = ""
		Private _custnr As String = ""
		Private _pkkdate As String = ""
		Private _classification As String = ""
		Private _name As String = ""
		Private _address1 As String = ""
		Private _address2 As String = ""
		Private _postadr As String = ""
		Private _cellphone As String = ""
		Private _brand As String = ""
		Private _modell As String = ""
		Private _yearmodell As String = ""
		Private _firstregdate As String = ""
		Private _samtykke As String = ""
		Private _reservasjonskode As String = ""
		Private _UtfortKode As String = ""
		''' <summary>
		''' Unlike every other field in this class, this one has no initializer, so
		''' SistVerkstedBesok returns Nothing until it is set. String methods such as Trim called on
		''' that result would throw, while VB concatenation or comparison with "" treats it as
		''' empty.
		''' </summary>
		Private _SistVerkstedBesok As String
		Private _Postnr As String = ""
		Private _Poststed As String = ""
		Private _Land As String = ""

		Public Property UtfortKode() As String
			Get
				Return _UtfortKode
			End Get
			Set(ByVal value As String)
				_UtfortKode = value
			End Set
		End Property

		Public Property SistVerkstedBesok() As String
			Get
				Return _SistVerkstedBesok
			End Get
			Set(ByVal value As String)
				_SistVerkstedBesok = value
			End Set
		End Property

		Public Property Regnr() As String
			Get
				Return _regnr
			End Get
			Set(ByVal value As String)
				_regnr = value
			End Set
		End Property

		Public Property Custnr() As String
			Get
				Return _custnr
			End Get
			Set(ByVal value As String)
				_custnr = value
			End Set
		End Property

		Public Property PkkDate() As String
			Get
				Return _pkkdate
			End Get
			Set(ByVal value As String)
				_pkkdate = value
			End Set
		End Property

		Public Property Classification() As String
			Get
				Return _classification
			End Get
			Set(ByVal value As String)
				_classification = value
			End Set
		End Property

		Public Property Name() As String
			Get
				Return _name
			End Get
			Set(ByVal value As String)
				_name = value
			End Set
		End Property

		Public Property Address1() As String
			Get
				Return _address1
			End Get
			Set(ByVal value As String)
				_address1 = value
			End Set
		End Property

		Public Property Address2() As String
			Get
				Return _address2
			End Get
			Set(ByVal value As String)
				_address2 = value
			End Set
		End Property

		''' <summary>
		''' Postadr is stored independently of Postnr and Poststed below; setting one does not
		''' update the others.
		''' </summary>
		Public Property Postadr() As String
			Get
				Return _postadr
			End Get
			Set(ByVal value As String)
				_postadr = value
			End Set
		End Property

		Public Property Cellphone() As String
			Get
				Return _cellphone
			End Get
			Set(ByVal value As String)
				_cellphone = value
			End Set
		End Property

		Public Property Brand() As String
			Get
				Return _brand
			End Get
			Set(ByVal value As String)
				_brand = value
			End Set
		End Property

		Public Property Modell() As String
			Get
				Return _modell
			End Get
			Set(ByVal value As String)
				_modell = value
			End Set
		End Property

		Public Property YearModell() As String
			Get
				Return _yearmodell
			End Get
			Set(ByVal value As String)
				_yearmodell = value
			End Set
		End Property

		Public Property FirstRegDate() As String
			Get
				Return _firstregdate
			End Get
			Set(ByVal value As String)
				_firstregdate = value
			End Set
		End Property

		''' <summary>
		''' Samtykke and Reservasjonskode hold codes as raw text; this class neither interprets nor
		''' restricts their values.
		''' </summary>
		Public Property Samtykke() As String
			Get
				Return _samtykke
			End Get
			Set(ByVal value As String)
				_samtykke = value
			End Set
		End Property

		Public Property Reservasjonskode() As String
			Get
				Return _reservasjonskode
			End Get
			Set(ByVal value As String)
				_reservasjonskode = value
			End Set
		End Property

		Public Property Postnr() As String
			Get
				Return _Postnr
			End Get
			Set(ByVal value As String)
				_Postnr = value
			End Set
		End Property

		Public Property Poststed() As String
			Get
				Return _Poststed
			End Get
			Set(ByVal value As String)
				_Poststed = value
			End Set
		End Property

		Public Property Land() As String
			Get
				Return _Land
			End Get
			Set(ByVal value As String)
				_Land = value
			End Set
		End Property


	End Class

End Namespace
