' Represents one customer record of the iSeries back end and moves it between this object, the
' stored programs in ixneRa and the RESK and RESKT tables. Load fills the object from dtp2042cl
' and then fetches the e-mail or EHF choice, the zone and reservation from dtp313r, and the
' shipping value from RESKT. Save and SaveSpecialHegre send the fields back through dtp2042cl,
' write the shipping value with LagreForsendelse and finish by calling Load, so the object ends up
' holding what the program stored. A customer flagged PartialRendered holds only a few fields; its
' lazy getters and both saves first run RenderPartial, which opens its own connection from stored
' credentials and calls Load. All other methods use the connection of the Server the caller
' passes, and Save and Delete pad the customer number to six digits, for example 42 as 000042.
Imports RentaTec.Formats.StringFormats
Imports IBM.Data.DB2.iSeries
Imports RentaTec.WorkShop
Imports RentaTec.Formats

Namespace Customer
    ''' <summary>
    ''' Customer record with its related data. Most methods call stored programs in ixneRa over
    ''' the connection of the Iseries.Server passed in, then copy the InputOutput parameters back.
    ''' Save and SaveSpecialHegre throw on a return code other than 00. Delete, DeleteOverride and
    ''' the credit methods return the code, and Load stores it in ErrorCode. RESK and RESKT are read
    ''' with SQL against the library named in SystemSettings.
    ''' </summary>
    Public Class Customer
        ''' <summary>
        ''' Stays Nothing until GetPredefined runs; each call to that method replaces the whole
        ''' object rather than updating it.
        ''' </summary>
        Private _Predefined As PredefinedOrderOptions
        Public Property Predefined As PredefinedOrderOptions
            Get
                Return _Predefined
            End Get
            Set(value As PredefinedOrderOptions)
                _Predefined = value
            End Set
        End Property
        ''' <summary>
        ''' Plain holder for the values dtp258r returns for part orders and service orders.
        ''' PredefinedExists comes from the program's return code, and the other values are copied
        ''' whatever that code was.
        ''' </summary>
        Public Class PredefinedOrderOptions
            ''' <summary>
            ''' Defaults to False, and GetPredefined only turns it True on return code 00.
            ''' </summary>
            Private _predefinedExists As Boolean
            Public Property PredefinedExists As Boolean
                Get
                    Return _predefinedExists
                End Get
                Set(value As Boolean)
                    _predefinedExists = value
                End Set
            End Property

            Private _invoicetypePartorder As String
            Public Property InvoicetypePartorder As String
                Get
                    Return _invoicetypePartorder
                End Get
                Set(value As String)
                    _invoicetypePartorder = value
                End Set
            End Property

            Private _taxcodePartorder As String
            Public Property TaxcodePartorder As String
                Get
                    Return _taxcodePartorder
                End Get
                Set(value As String)
                    _taxcodePartorder = value
                End Set
            End Property

            Private _saleschannelPartorder As String
            Public Property SaleschannelPartorder As String
                Get
                    Return _saleschannelPartorder
                End Get
                Set(value As String)
                    _saleschannelPartorder = value
                End Set
            End Property

            Private _saleschannelcodePartorder As String
            Public Property SaleschannelcodePartorder As String
                Get
                    Return _saleschannelcodePartorder
                End Get
                Set(value As String)
                    _saleschannelcodePartorder = value
                End Set
            End Property

            Private _projectnrPartorder As String
            Public Property ProjectnrPartorder As String
                Get
                    Return _projectnrPartorder
                End Get
                Set(value As String)
                    _projectnrPartorder = value
                End Set
            End Property

            Private _invoicetypeServiceorder As String
            Public Property InvoicetypeServiceorder As String
                Get
                    Return _invoicetypeServiceorder
                End Get
                Set(value As String)
                    _invoicetypeServiceorder = value
                End Set
            End Property

            Private _taxcodeServiceorder As String
            Public Property TaxcodeServiceorder As String
                Get
                    Return _taxcodeServiceorder
                End Get
                Set(value As String)
                    _taxcodeServiceorder = value
                End Set
            End Property

            Private _saleschannelServiceorder As String
            Public Property SaleschannelServiceorder As String
                Get
                    Return _saleschannelServiceorder
                End Get
                Set(value As String)
                    _saleschannelServiceorder = value
                End Set
            End Property

            Private _saleschannelcodeServiceorder As String
            Public Property SaleschannelcodeServiceorder As String
                Get
                    Return _saleschannelcodeServiceorder
                End Get
                Set(value As String)
                    _saleschannelcodeServiceorder = value
                End Set
            End Property

            Private _projectnrServiceorder As String
            Public Property ProjectnrServiceorder As String
                Get
                    Return _projectnrServiceorder
                End Get
                Set(value As String)
                    _projectnrServiceorder = value
                End Set
            End Property

            Private _layoutServiceorder As String
            Public Property LayoutServiceorder As String
                Get
                    Return _layoutServiceorder
                End Get
                Set(value As String)
                    _layoutServiceorder = value
                End Set
            End Property

            Public Sub New()

            End Sub

        End Class

        ''' <summary>
        ''' Holder filled by getExtraInfo. Every value, the credit limit and balance included, is
        ''' kept as the untrimmed string the program returned, so a caller that needs a number must
        ''' trim and parse it.
        ''' </summary>
        Public Class CustomerExtraInfo
            Private _betalingsbetkode As String
            Public Property BetalingsbetingelseKode As String
                Get
                    Return _betalingsbetkode
                End Get
                Set(value As String)
                    _betalingsbetkode = value
                End Set
            End Property

            Private _kredittgrense As String
            Public Property Kredittgrense As String
                Get
                    Return _kredittgrense
                End Get
                Set(value As String)
                    _kredittgrense = value
                End Set
            End Property

            Private _saldo As String
            Public Property Saldo As String
                Get
                    Return _saldo
                End Get
                Set(value As String)
                    _saldo = value
                End Set
            End Property

            Private _betalingsbettext As String
            Public Property BetalingsbetingelseText As String
                Get
                    Return _betalingsbettext
                End Get
                Set(value As String)
                    _betalingsbettext = value
                End Set
            End Property

            Public Sub New()

            End Sub
        End Class


        ''' <summary>
        ''' Kept in column rforfrt of RESKT, not in the dtp2042cl record. Load reads it,
        ''' LagreForsendelse writes it, and Save and SaveSpecialHegre call LagreForsendelse after a
        ''' successful store.
        ''' </summary>
        Private _forsendelse As String = ""
        Public Property Forsendelse As String
            Get
                Return _forsendelse
            End Get
            Set(value As String)
                _forsendelse = value
            End Set
        End Property

        ''' <summary>
        ''' The six delivery fields exist only in the 33-parameter layout of CustomerDbParameters2,
        ''' at positions 27 to 32. Save sends them and Load reads them back; SaveSpecialHegre,
        ''' Delete and DeleteOverride use the shorter layout and do not carry them.
        ''' </summary>
        Private _lev_navn As String = ""
        Public Property Lev_Navn As String
            Get
                Return _lev_navn
            End Get
            Set(value As String)
                _lev_navn = value
            End Set
        End Property

        Private _lev_adr1 As String = ""
        Public Property Lev_Adresse1 As String
            Get
                Return _lev_adr1
            End Get
            Set(value As String)
                _lev_adr1 = value
            End Set
        End Property

        Private _lev_adr2 As String = ""
        Public Property Lev_Adresse2 As String
            Get
                Return _lev_adr2
            End Get
            Set(value As String)
                _lev_adr2 = value
            End Set
        End Property

        Private _lev_postnr As String = ""
        Public Property Lev_Postnr As String
            Get
                Return _lev_postnr
            End Get
            Set(value As String)
                _lev_postnr = value
            End Set
        End Property

        Private _lev_poststed As String = ""
        Public Property Lev_Poststed As String
            Get
                Return _lev_poststed
            End Get
            Set(value As String)
                _lev_poststed = value
            End Set
        End Property

        Private _lev_land As String = ""
        Public Property Lev_Land As String
            Get
                Return _lev_land
            End Get
            Set(value As String)
                _lev_land = value
            End Set
        End Property

        ''' <summary>
        ''' Travels in the land slot, position 7, which only the CustomerDbParameters2 layout has;
        ''' Load fills it and Save sends it.
        ''' </summary>
        Private _countrycode As String = ""
        Public Property Countrycode As String
            Get
                Return _countrycode
            End Get
            Set(value As String)
                _countrycode = value
            End Set
        End Property

        ''' <summary>
        ''' Filled by Load from dtp313r only when that call returns 00, otherwise left as it was;
        ''' OppdaterSoneOgReservasjon writes it back together with ReservertReklame.
        ''' </summary>
        Private _sone As String = ""
        Public Property Sone As String
            Get
                Return _sone
            End Get
            Set(value As String)
                _sone = value
            End Set
        End Property

        Private _reservertReklame As String = ""
        Public Property ReservertReklame As String
            Get
                Return _reservertReklame
            End Get
            Set(value As String)
                _reservertReklame = value
            End Set
        End Property

        ''' <summary>
        ''' Sent by Save at position 26 and by SaveSpecialHegre at position 25; Load reads it back
        ''' without trimming, unlike most other fields.
        ''' </summary>
        Private _enkeltfakturakode As String = ""
        Public Property Enkeltfakturakode As String
            Get
                Return _enkeltfakturakode
            End Get
            Set(value As String)
                _enkeltfakturakode = value
            End Set
        End Property

        Private _samlefakturakode As String = ""
        Public Property SamlefakturaKode As String
            Get
                Return _samlefakturakode
            End Get
            Set(value As String)
                _samlefakturakode = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as 00 and only Load changes it. Load does not throw on another code, so a caller
        ''' must check this after Load; after Save it holds the code of the reload Save ends with.
        ''' </summary>
        Private _errorCode As String = "00"
        Public ReadOnly Property ErrorCode As String
            Get
                Return _errorCode
            End Get
        End Property

        ''' <summary>
        ''' The backing field _catcode is declared further down; Load reads this value untrimmed
        ''' from position 24.
        ''' </summary>
        Public Property Catcode As String
            Get
                Return _catcode
            End Get
            Set(value As String)
                _catcode = value
            End Set
        End Property

        ''' <summary>
        ''' A String field given the Integer 1, so it holds "1". Save and SaveSpecialHegre read that
        ''' value as a customer not yet stored and send start code 22 instead of 21. After Load it
        ''' holds the number the program returned, without leading zeros: 000042 becomes "42".
        ''' </summary>
        Private _id As String = 1
        Private _searchTerm As String = ""
        Private _name As String = ""
        Private _address1 As String = ""
        Private _address2 As String = ""
        Private _zipcode As String = ""
        Private _city As String = ""
        Private _phoneHome As String = ""
        Private _phoneWork As String = ""
        Private _cellPhone As String = ""
        Private _faxHome As String = ""
        Private _faxWork As String = ""
        Private _email As String = ""
        Private _bankaccount As String = ""
        ''' <summary>
        ''' Its default is DateTime.MinValue, which equals Nothing; GetDateStr sends that as an
        ''' empty string and GetDate gives it back for an empty date.
        ''' </summary>
        Private _birthdate As DateTime
        ''' <summary>
        ''' Load assigns the program's string to this Long through an implicit conversion, and only
        ''' when the string is not blank.
        ''' </summary>
        Private _personnumber As Long = 0
        Private _municipalitynumber As Integer
        Private _status As String = ""
        Private _gender As String = ""
        Private _segment As String = ""
        Private _isBusiness As Boolean = False
        Private _orgnr As String = ""
        ''' <summary>
        ''' Defaults to True, so a new customer saved without changing it is sent the tax-duty code
        ''' A.
        ''' </summary>
        Private _taxduty As Boolean = True
        Private _catcode As String = ""
        ''' <summary>
        ''' Field initializers run before any constructor body and in declaration order, so this is
        ''' built from the still empty name and address fields and holds a comma followed by three
        ''' spaces. Load rebuilds it after reading a record, and the setter replaces it.
        ''' </summary>
        Private _custcard As String = Name & ", " & Address1 & " " & ZipCode & " " & City

        ''' <summary>
        ''' SearchTerm, Name and the four address properties below never trigger RenderPartial, so
        ''' on a partial customer they return what is already held.
        ''' </summary>
        Public Property SearchTerm As String
            Get
                Return _searchTerm
            End Get
            Set(ByVal value As String)
                _searchTerm = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public Property Address1 As String
            Get
                Return _address1
            End Get
            Set(value As String)
                _address1 = value
            End Set
        End Property

        Public Property Address2 As String
            Get
                Return _address2
            End Get
            Set(value As String)
                _address2 = value
            End Set
        End Property

        Public Property ZipCode As String
            Get
                Return _zipcode
            End Get
            Set(value As String)
                _zipcode = value
            End Set
        End Property

        Public Property City As String
            Get
                Return _city
            End Get
            Set(value As String)
                _city = value
            End Set
        End Property

        ''' <summary>
        ''' When True, the lazy getters below and both save methods first load the full record
        ''' through RenderPartial. RenderPartial clears it only after Load has succeeded, so a
        ''' failed load leaves it set and the next lazy read tries again.
        ''' </summary>
        Protected Friend PartialRendered As Boolean = False
        ''' <summary>
        ''' Credentials and server address RenderPartial uses to open its own connection; the lazy
        ''' getters have no Server argument, so they need these to reach the database.
        ''' </summary>
        Protected Friend PartialRenderedUsr As String = ""
        Protected Friend PartialRenderedPsw As String = ""
        Protected Friend PartialRenderedServ As String = ""

        ''' <summary>
        ''' The first read on a partial customer runs a full Load, which also overwrites name,
        ''' address and every other field with the stored values. A name or address edited before
        ''' that read is lost at this point; only the save methods keep such edits, through
        ''' CompletePartial.
        ''' </summary>
        Public Property PhoneHome As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _phoneHome
            End Get
            Set(value As String)
                _phoneHome = value
            End Set
        End Property

        Public Property PhoneWork As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _phoneWork
            End Get
            Set(value As String)
                _phoneWork = value
            End Set
        End Property

        ''' <summary>
        ''' Like the other lazy getters, it checks the flag on every read, but only the first read
        ''' reloads, because a successful RenderPartial clears the flag.
        ''' </summary>
        Public Property CellPhone As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _cellPhone
            End Get
            Set(value As String)
                _cellPhone = value
            End Set
        End Property

        Public Property FaxHome As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _faxHome
            End Get
            Set(value As String)
                _faxHome = value
            End Set
        End Property

        Public Property FaxWork As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _faxWork
            End Get
            Set(value As String)
                _faxWork = value
            End Set
        End Property

        Public Property Email As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _email
            End Get
            Set(value As String)
                _email = value
            End Set
        End Property

        Public Property BankAccount As String
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _bankaccount
            End Get
            Set(value As String)
                _bankaccount = value
            End Set
        End Property

        ''' <summary>
        ''' On a partial customer this returns the date Load parsed with GetDate, or
        ''' DateTime.MinValue when the stored date had no slash.
        ''' </summary>
        Public Property BirthDate As DateTime
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _birthdate
            End Get
            Set(value As DateTime)
                _birthdate = value
            End Set
        End Property

        ''' <summary>
        ''' Lazy like the phone numbers; the value is whatever Load last converted, or 0 for a
        ''' customer never loaded.
        ''' </summary>
        Public Property PersonNumber As Long
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _personnumber
            End Get
            Set(value As Long)
                _personnumber = value
            End Set
        End Property
        ''' <summary>
        ''' Load assigns through this setter, not the field; only the getter checks PartialRendered,
        ''' so that assignment cannot start another reload.
        ''' </summary>
        Public Property MunicipalityNumber As Integer
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _municipalitynumber
            End Get
            Set(value As Integer)
                _municipalitynumber = value
            End Set
        End Property


        ''' <summary>
        ''' Gender, Segment and Status are not lazy: they return the current field without loading,
        ''' so on a partial customer they can be empty while the lazy fields are not.
        ''' </summary>
        Public Property Gender As String
            Get
                Return _gender
            End Get
            Set(value As String)
                _gender = value
            End Set
        End Property

        Public Property Segment As String
            Get
                Return _segment
            End Get
            Set(value As String)
                _segment = value
            End Set
        End Property

        Public Property Status As String
            Get
                Return _status
            End Get
            Set(value As String)
                _status = value
            End Set
        End Property

        ''' <summary>
        ''' Lazy; Load sets it True only when position 21 comes back as 1, and Save sends 1 or an
        ''' empty string for it.
        ''' </summary>
        Public Property IsBusiness As Boolean
            Get
                If PartialRendered = True Then
                    RenderPartial()
                End If
                Return _isBusiness
            End Get
            Set(value As Boolean)
                _isBusiness = value
            End Set
        End Property

        ''' <summary>
        ''' Holds whatever string a caller sets; Save and Delete pad it to six digits when they send
        ''' it, and Load stores it back unpadded.
        ''' </summary>
        Public Property ID As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property

        ''' <summary>
        ''' Free slot for the caller; no method of this class reads or writes it.
        ''' </summary>
        Private _tag As Object
        Public Property Tag As Object
            Get
                Return _tag
            End Get
            Set(value As Object)
                _tag = value
            End Set
        End Property

        Public Property OrganizationNumber As String
            Get
                Return _orgnr
            End Get
            Set(value As String)
                _orgnr = value
            End Set
        End Property

        ''' <summary>
        ''' Save and SaveSpecialHegre send A for True and a single space for False; Load sets True
        ''' only when the stored code trims to A.
        ''' </summary>
        Public Property taxDuty As Boolean
            Get
                Return _taxduty
            End Get
            Set(value As Boolean)
                _taxduty = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored text, not a fresh join; only Load and this setter change it, so edits
        ''' to name or address do not show here until the next Load.
        ''' </summary>
        Public Property CustCard As String
            Get
                Return _custcard
            End Get
            Set(value As String)
                _custcard = value
            End Set
        End Property

        ''' <summary>
        ''' Built fresh on every read from the current fields; for name Smith, id 42, address Main
        ''' St 1, zip 0150 and city Oslo it gives "Smith, 42, Main St 1 0150 Oslo".
        ''' </summary>
        Public ReadOnly Property CustCard2 As String
            Get
                Return Name & ", " & ID & ", " & Address1 & " " & ZipCode & " " & City
            End Get
        End Property

        ''' <summary>
        ''' Same join as CustCard but starts with the search term and leaves out the id.
        ''' </summary>
        Public ReadOnly Property CustCardSearchterm As String
            Get
                Return SearchTerm & ", " & Address1 & " " & ZipCode & " " & City
            End Get
        End Property

        ''' <summary>
        ''' Set by VelgKundeEpostValg, VelgKundeEHFValg and HentKundeEpostValg; after any of those
        ''' three, this flag and KundeEHFValgt are never both True.
        ''' </summary>
        Private _KundeEpostValgt As Boolean
        Public Property KundeEpostValgt As Boolean
            Get
                Return _KundeEpostValgt
            End Get
            Set(value As Boolean)
                _KundeEpostValgt = value
            End Set
        End Property

        Private _KundeEHFValgt As Boolean
        Public Property KundeEHFValgt As Boolean
            Get
                Return _KundeEHFValgt
            End Get
            Set(value As Boolean)
                _KundeEHFValgt = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a fresh list of 33 InputOutput VarChar parameters for Save and Load. The question
        ''' marks in the call are positional, so this order is what the index numbers in Save and
        ''' Load refer to: 0 id, 1 to 6 search term, name and address, 7 land, 8 to 14 contact and
        ''' bank, 15 birth date, 16 person number, 17 municipality, 18 to 20 status, gender and
        ''' segment, 21 business flag, 22 org number, 23 tax duty, 24 to 26 codes, 27 to 32 delivery
        ''' address.
        ''' </summary>
        Private ReadOnly Property CustomerDbParameters2 As List(Of iDB2Parameter)
            Get
                Dim list = New List(Of iDB2Parameter)

                ' Each slot starts as an empty string and is InputOutput, so the same list serves
                ' Save, which fills the values, and Load, which reads back what the program wrote
                ' into them.
                Dim par_kid As New iDB2Parameter("KID", "")
                par_kid.Direction = Data.ParameterDirection.InputOutput
                par_kid.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_kid)

                Dim par_searchterm As New iDB2Parameter("searchterm", "")
                par_searchterm.Direction = Data.ParameterDirection.InputOutput
                par_searchterm.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_searchterm)

                Dim par_name As New iDB2Parameter("name", "")
                par_name.Direction = Data.ParameterDirection.InputOutput
                par_name.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_name)

                Dim par_address1 As New iDB2Parameter("address1", "")
                par_address1.iDB2DbType = iDB2DbType.iDB2VarChar
                par_address1.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_address1)

                Dim par_address2 As New iDB2Parameter("address2", "")
                par_address2.iDB2DbType = iDB2DbType.iDB2VarChar
                par_address2.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_address2)

                Dim par_zipcode As New iDB2Parameter("zipcode", "")
                par_zipcode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_zipcode.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_zipcode)

                Dim par_city As New iDB2Parameter("city", "")
                par_city.iDB2DbType = iDB2DbType.iDB2VarChar
                par_city.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_city)

                ' This slot is the only one in the first 27 that CustomerDbParameters lacks, so
                ' every later index here is one higher than in that list.
                Dim par_land As New iDB2Parameter("land", "")
                par_land.iDB2DbType = iDB2DbType.iDB2VarChar
                par_land.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_land)

                Dim par_phonehome As New iDB2Parameter("phonehome", "")
                par_phonehome.iDB2DbType = iDB2DbType.iDB2VarChar
                par_phonehome.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_phonehome)

                Dim par_phonework As New iDB2Parameter("phonework", "")
                par_phonework.iDB2DbType = iDB2DbType.iDB2VarChar
                par_phonework.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_phonework)

                Dim par_cellphone As New iDB2Parameter("cellphone", "")
                par_cellphone.iDB2DbType = iDB2DbType.iDB2VarChar
                par_cellphone.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_cellphone)

                Dim par_faxhome As New iDB2Parameter("faxhome", "")
                par_faxhome.iDB2DbType = iDB2DbType.iDB2VarChar
                par_faxhome.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_faxhome)

                Dim par_faxwork As New iDB2Parameter("faxwork", "")
                par_faxwork.iDB2DbType = iDB2DbType.iDB2VarChar
                par_faxwork.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_faxwork)

                Dim par_email As New iDB2Parameter("email", "")
                par_email.iDB2DbType = iDB2DbType.iDB2VarChar
                par_email.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_email)

                Dim par_bankaccount As New iDB2Parameter("bankaccount", "")
                par_bankaccount.iDB2DbType = iDB2DbType.iDB2VarChar
                par_bankaccount.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_bankaccount)

                Dim par_birthdate As New iDB2Parameter("birthdate", "")
                par_birthdate.iDB2DbType = iDB2DbType.iDB2VarChar
                par_birthdate.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_birthdate)

                Dim par_personnumber As New iDB2Parameter("personnumber", "")
                par_personnumber.iDB2DbType = iDB2DbType.iDB2VarChar
                par_personnumber.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_personnumber)

                Dim par_municipalitynumber As New iDB2Parameter("municipalitynumber", "")
                par_municipalitynumber.iDB2DbType = iDB2DbType.iDB2VarChar
                par_municipalitynumber.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_municipalitynumber)

                Dim par_status As New iDB2Parameter("status", "")
                par_status.iDB2DbType = iDB2DbType.iDB2VarChar
                par_status.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_status)

                Dim par_gender As New iDB2Parameter("gender", "")
                par_gender.iDB2DbType = iDB2DbType.iDB2VarChar
                par_gender.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_gender)

                Dim par_segment As New iDB2Parameter("segment", "")
                par_segment.iDB2DbType = iDB2DbType.iDB2VarChar
                par_segment.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_segment)

                Dim par_isbiz As New iDB2Parameter("biz", "")
                par_isbiz.iDB2DbType = iDB2DbType.iDB2VarChar
                par_isbiz.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_isbiz)

                Dim par_orgnr As New iDB2Parameter("orgnr", "")
                par_orgnr.iDB2DbType = iDB2DbType.iDB2VarChar
                par_orgnr.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_orgnr)

                Dim par_taxduty As New iDB2Parameter("mvapliktig", "")
                par_taxduty.iDB2DbType = iDB2DbType.iDB2VarChar
                par_taxduty.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_taxduty)

                ' Unlike the slots above, the type is given in the constructor and the empty value
                ' is set separately; the start value is the same empty string.
                Dim par_catcode As New iDB2Parameter("catcode", iDB2DbType.iDB2VarChar)
                par_catcode.Direction = ParameterDirection.InputOutput
                par_catcode.Value = ""
                list.Add(par_catcode)

                Dim par_samlefakturakode As New iDB2Parameter("samlefakturakode", iDB2DbType.iDB2VarChar)
                par_samlefakturakode.Direction = ParameterDirection.InputOutput
                par_samlefakturakode.Value = ""
                list.Add(par_samlefakturakode)

                Dim par_enkeltfakturakode As New iDB2Parameter("enkeltfakturakode", iDB2DbType.iDB2VarChar)
                par_enkeltfakturakode.Direction = ParameterDirection.InputOutput
                par_enkeltfakturakode.Value = ""
                list.Add(par_enkeltfakturakode)

                ' The six delivery-address slots exist only in this list; they sit at positions 27
                ' to 32, after the invoice codes.
                Dim par_lev_navn As New iDB2Parameter("leveringsnavn", iDB2DbType.iDB2VarChar)
                par_lev_navn.Direction = ParameterDirection.InputOutput
                par_lev_navn.Value = ""
                list.Add(par_lev_navn)

                Dim par_lev_adr1 As New iDB2Parameter("leveringsadr1", iDB2DbType.iDB2VarChar)
                par_lev_adr1.Direction = ParameterDirection.InputOutput
                par_lev_adr1.Value = ""
                list.Add(par_lev_adr1)

                Dim par_lev_adr2 As New iDB2Parameter("leveringsadr2", iDB2DbType.iDB2VarChar)
                par_lev_adr2.Direction = ParameterDirection.InputOutput
                par_lev_adr2.Value = ""
                list.Add(par_lev_adr2)

                Dim par_lev_postnr As New iDB2Parameter("leveringspostnr", iDB2DbType.iDB2VarChar)
                par_lev_postnr.Direction = ParameterDirection.InputOutput
                par_lev_postnr.Value = ""
                list.Add(par_lev_postnr)

                Dim par_lev_poststed As New iDB2Parameter("leveringspoststed", iDB2DbType.iDB2VarChar)
                par_lev_poststed.Direction = ParameterDirection.InputOutput
                par_lev_poststed.Value = ""
                list.Add(par_lev_poststed)

                Dim par_lev_land As New iDB2Parameter("leveringsland", iDB2DbType.iDB2VarChar)
                par_lev_land.Direction = ParameterDirection.InputOutput
                par_lev_land.Value = ""
                list.Add(par_lev_land)

                Return list
            End Get
        End Property

        ''' <summary>
        ''' Shorter layout of 26 parameters with no land slot and no delivery address, used by
        ''' SaveSpecialHegre, Delete and DeleteOverride, whose calls have 27 question marks: these
        ''' 26 plus the return code. Because land is missing, phone home sits at 7 here against 8 in
        ''' CustomerDbParameters2.
        ''' </summary>
        Private ReadOnly Property CustomerDbParameters As List(Of iDB2Parameter)
            Get
                Dim list = New List(Of iDB2Parameter)

                Dim par_kid As New iDB2Parameter("KID", "")
                par_kid.Direction = Data.ParameterDirection.InputOutput
                par_kid.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_kid)

                Dim par_searchterm As New iDB2Parameter("searchterm", "")
                par_searchterm.Direction = Data.ParameterDirection.InputOutput
                par_searchterm.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_searchterm)

                Dim par_name As New iDB2Parameter("name", "")
                par_name.Direction = Data.ParameterDirection.InputOutput
                par_name.iDB2DbType = iDB2DbType.iDB2VarChar
                list.Add(par_name)

                Dim par_address1 As New iDB2Parameter("address1", "")
                par_address1.iDB2DbType = iDB2DbType.iDB2VarChar
                par_address1.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_address1)

                Dim par_address2 As New iDB2Parameter("address2", "")
                par_address2.iDB2DbType = iDB2DbType.iDB2VarChar
                par_address2.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_address2)

                Dim par_zipcode As New iDB2Parameter("zipcode", "")
                par_zipcode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_zipcode.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_zipcode)

                Dim par_city As New iDB2Parameter("city", "")
                par_city.iDB2DbType = iDB2DbType.iDB2VarChar
                par_city.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_city)

                Dim par_phonehome As New iDB2Parameter("phonehome", "")
                par_phonehome.iDB2DbType = iDB2DbType.iDB2VarChar
                par_phonehome.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_phonehome)

                Dim par_phonework As New iDB2Parameter("phonework", "")
                par_phonework.iDB2DbType = iDB2DbType.iDB2VarChar
                par_phonework.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_phonework)

                Dim par_cellphone As New iDB2Parameter("cellphone", "")
                par_cellphone.iDB2DbType = iDB2DbType.iDB2VarChar
                par_cellphone.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_cellphone)

                Dim par_faxhome As New iDB2Parameter("faxhome", "")
                par_faxhome.iDB2DbType = iDB2DbType.iDB2VarChar
                par_faxhome.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_faxhome)

                Dim par_faxwork As New iDB2Parameter("faxwork", "")
                par_faxwork.iDB2DbType = iDB2DbType.iDB2VarChar
                par_faxwork.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_faxwork)

                Dim par_email As New iDB2Parameter("email", "")
                par_email.iDB2DbType = iDB2DbType.iDB2VarChar
                par_email.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_email)

                Dim par_bankaccount As New iDB2Parameter("bankaccount", "")
                par_bankaccount.iDB2DbType = iDB2DbType.iDB2VarChar
                par_bankaccount.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_bankaccount)

                Dim par_birthdate As New iDB2Parameter("birthdate", "")
                par_birthdate.iDB2DbType = iDB2DbType.iDB2VarChar
                par_birthdate.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_birthdate)

                Dim par_personnumber As New iDB2Parameter("personnumber", "")
                par_personnumber.iDB2DbType = iDB2DbType.iDB2VarChar
                par_personnumber.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_personnumber)

                Dim par_municipalitynumber As New iDB2Parameter("municipalitynumber", "")
                par_municipalitynumber.iDB2DbType = iDB2DbType.iDB2VarChar
                par_municipalitynumber.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_municipalitynumber)

                Dim par_status As New iDB2Parameter("status", "")
                par_status.iDB2DbType = iDB2DbType.iDB2VarChar
                par_status.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_status)

                Dim par_gender As New iDB2Parameter("gender", "")
                par_gender.iDB2DbType = iDB2DbType.iDB2VarChar
                par_gender.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_gender)

                Dim par_segment As New iDB2Parameter("segment", "")
                par_segment.iDB2DbType = iDB2DbType.iDB2VarChar
                par_segment.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_segment)

                Dim par_isbiz As New iDB2Parameter("biz", "")
                par_isbiz.iDB2DbType = iDB2DbType.iDB2VarChar
                par_isbiz.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_isbiz)

                Dim par_orgnr As New iDB2Parameter("orgnr", "")
                par_orgnr.iDB2DbType = iDB2DbType.iDB2VarChar
                par_orgnr.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_orgnr)

                Dim par_taxduty As New iDB2Parameter("mvapliktig", "")
                par_taxduty.iDB2DbType = iDB2DbType.iDB2VarChar
                par_taxduty.Direction = Data.ParameterDirection.InputOutput
                list.Add(par_taxduty)

                Dim par_catcode As New iDB2Parameter("catcode", iDB2DbType.iDB2VarChar)
                par_catcode.Direction = ParameterDirection.InputOutput
                par_catcode.Value = ""
                list.Add(par_catcode)

                Dim par_sfak As New iDB2Parameter("samlefakturakode", iDB2DbType.iDB2VarChar)
                par_sfak.Direction = ParameterDirection.InputOutput
                par_sfak.Value = ""
                list.Add(par_sfak)

                Dim par_etk As New iDB2Parameter("enkeltfakturakode", iDB2DbType.iDB2VarChar)
                par_etk.Direction = ParameterDirection.InputOutput
                par_etk.Value = ""
                list.Add(par_etk)

                Return list
            End Get
        End Property

        ''' <summary>
        ''' Only GetCreditStatus sets this; it stays empty until that runs, and GetCreditStatus
        ''' stores 0 when the program returns a blank code.
        ''' </summary>
        Private _customerCreditStatus As String = ""
        Public ReadOnly Property CustomerCreditStatus As String
            Get
                Return _customerCreditStatus
            End Get
        End Property

        ''' <summary>
        ''' Leaves every field at its initializer, so the id is "1" and the object is treated as a
        ''' new customer by Save.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Writes the fields directly, so CustCard keeps the value its initializer built and
        ''' PartialRendered stays False.
        ''' </summary>
        Public Sub New(name As String, Optional address1 As String = "", Optional zipcode As String = "", Optional city As String = "", Optional isbusiness As Boolean = False)
            _name = name
            _address1 = address1
            _zipcode = zipcode
            _city = city
            _isBusiness = isbusiness
        End Sub

        ''' <summary>
        ''' Right-aligns a value in 15 characters by putting spaces in front: "22334455", 8
        ''' characters, gets 7 spaces. A value of 15 characters or more comes back unchanged, since
        ''' the loop then runs zero times; a Nothing argument throws at the Length call.
        ''' </summary>
        Private Function AddBlanks(str As String) As String
            Dim s As String
            s = str
            Dim length As Integer
            length = s.Length
            Dim add As Integer
            add = 15 - length

            Dim spaces As String
            spaces = ""
            ' Builds the padding one space at a time; add can be zero or negative, and then the
            ' loop body is skipped.
            For i = 1 To add
                spaces = spaces & " "
            Next

            s = spaces & s

            Return s
        End Function

        ''' <summary>
        ''' Stores the EHF choice through dtp309r: True writes code H, False writes an empty code.
        ''' The two local flags are set before the call runs, so they change even when the call
        ''' throws, and the program's return code is not read.
        ''' </summary>
        Public Sub VelgKundeEHFValg(valg As Boolean, server As RentaTec.Iseries.Server)

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp309r(?,?,?)"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID
                Dim par_kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
                par_kode.Direction = ParameterDirection.InputOutput
                ' E-mail and EHF share the single code slot, so choosing EHF replaces an e-mail
                ' choice, and False clears both.
                If valg = True Then
                    par_kode.Value = "H"
                    Me.KundeEpostValgt = False
                    Me.KundeEHFValgt = True
                Else
                    par_kode.Value = ""
                    Me.KundeEHFValgt = False
                    Me.KundeEpostValgt = False
                End If

                Dim par_retur As New iDB2Parameter("retur", iDB2DbType.iDB2VarChar)
                par_retur.Direction = ParameterDirection.InputOutput
                ' 21 is the start code this class sends on writes to programs such as dtp309r,
                ' dtp293R and dtp313r, against 01 on reads.
                par_retur.Value = "21"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_kode)
                cmd.Parameters.Add(par_retur)
                cmd.ExecuteNonQuery()

            End Using
        End Sub

        ''' <summary>
        ''' Mirror of VelgKundeEHFValg writing code E; choosing e-mail clears the EHF flag, and
        ''' False clears both.
        ''' </summary>
        Public Sub VelgKundeEpostValg(valg As Boolean, server As RentaTec.Iseries.Server)

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp309r(?,?,?)"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID
                Dim par_kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
                par_kode.Direction = ParameterDirection.InputOutput
                If valg = True Then
                    par_kode.Value = "E"
                    Me.KundeEpostValgt = True
                    Me.KundeEHFValgt = False
                Else
                    par_kode.Value = ""
                    Me.KundeEpostValgt = False
                    Me.KundeEHFValgt = False
                End If


                Dim par_retur As New iDB2Parameter("retur", iDB2DbType.iDB2VarChar)
                par_retur.Direction = ParameterDirection.InputOutput
                par_retur.Value = "21"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_kode)
                cmd.Parameters.Add(par_retur)
                cmd.ExecuteNonQuery()

            End Using
        End Sub

        ''' <summary>
        ''' Reads the shared code slot of dtp309r with start code 01. E sets the e-mail flag and H
        ''' the EHF flag; any other result, blank included, leaves both flags as they were. Load
        ''' calls this and ignores any exception it throws.
        ''' </summary>
        Public Sub HentKundeEpostValg(server As RentaTec.Iseries.Server)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp309r(?,?,?)"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                Dim par_kode As New iDB2Parameter("kode", iDB2DbType.iDB2VarChar)
                par_kode.Direction = ParameterDirection.InputOutput
                par_kode.Value = ""

                Dim par_retur As New iDB2Parameter("retur", iDB2DbType.iDB2VarChar)
                par_retur.Direction = ParameterDirection.InputOutput
                par_retur.Value = "01"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_kode)
                cmd.Parameters.Add(par_retur)
                cmd.ExecuteNonQuery()
                ' Trim allows a code padded with blanks to match; the program writes only this one
                ' slot for the choice.
                If par_kode.Value.ToString.Trim = "E" Then
                    Me.KundeEpostValgt = True
                    Me.KundeEHFValgt = False
                ElseIf par_kode.Value.ToString.Trim = "H" Then
                    Me.KundeEHFValgt = True
                    Me.KundeEpostValgt = False
                End If

            End Using
        End Sub

        ''' <summary>
        ''' Looks up the name column rnvnfr of RESK for one customer with plain SQL. It is Shared,
        ''' so it needs no loaded customer, and it returns an empty string when no row matches.
        ''' </summary>
        Public Shared Function HentKundenavn(kundenr As String, server As Iseries.Server) As String
            Dim kundenavn As String = ""
            ' The table name is the library plus a quoted name that holds the prefix, a dot and
            ' RESK; with library LIB and prefix P it reads LIB."P.RESK", where the quotes keep the
            ' dot part of one name.
            Dim sqlread As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESK"""

            Using cmd As New iDB2Command
                ' The number is bound as a parameter and compared for exact equality with rktofr;
                ' no padding is done here, so the caller must pass it in the form the table
                ' stores.
                cmd.CommandText = "select rnvnfr from " & sqlread & " where rktofr=?"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.Input
                par_kundenr.Value = If(kundenr, "")
                cmd.Parameters.Add(par_kundenr)

                Dim reader As iDB2DataReader
                reader = cmd.ExecuteReader

                ' Only the first matching row is read; its name is trimmed.
                If reader.Read Then
                    kundenavn = reader("rnvnfr").ToString.Trim
                End If
                reader.Close()
                reader = Nothing
            End Using
            Return kundenavn
        End Function

        ''' <summary>
        ''' Returns the return code of dtp294R itself as the status, trimmed. The number goes to the
        ''' program exactly as the caller passes it, without padding.
        ''' </summary>
        Public Shared Function UbetaltePosterStatus(kundenr As String, server As Iseries.Server) As String
            Dim status As String = ""
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp294R(?,?)"

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = kundenr

                Dim par_retur As New iDB2Parameter("retur", iDB2DbType.iDB2VarChar)
                par_retur.Direction = ParameterDirection.InputOutput
                par_retur.Value = "01"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_retur)

                cmd.ExecuteNonQuery()

                status = par_retur.Value.ToString.Trim
            End Using
            Return status
        End Function

        ''' <summary>
        ''' Reads credit code and due time from dtp293R with start code 01 and hands them, trimmed,
        ''' to the caller through the ByRef arguments along with the return code; nothing on the
        ''' object changes.
        ''' </summary>
        Public Sub HentKredittBetingelser(ByRef kredittkode As String, ByRef forfallstid As String, ByRef returkode As String, server As Iseries.Server)

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp293R(?,?,?,?)"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                Dim par_kredittkode As New iDB2Parameter("kredittkode", iDB2DbType.iDB2VarChar)
                par_kredittkode.Direction = ParameterDirection.InputOutput
                par_kredittkode.Value = ""

                Dim par_forfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2VarChar)
                par_forfallstid.Direction = ParameterDirection.InputOutput
                par_forfallstid.Value = ""

                Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "01"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_kredittkode)
                cmd.Parameters.Add(par_forfallstid)
                cmd.Parameters.Add(par_returkode)

                cmd.ExecuteNonQuery()

                kredittkode = par_kredittkode.Value.ToString.Trim
                forfallstid = par_forfallstid.Value.ToString.Trim
                returkode = par_returkode.Value.ToString.Trim
            End Using

        End Sub

        ''' <summary>
        ''' Same program and layout as HentKredittBetingelser, but sends the new values and start
        ''' code 21; it returns the program's trimmed return code and does not throw on failure.
        ''' </summary>
        Public Function OppdaterKredittBetingelser(kredittkode As String, forfallstid As String, server As Iseries.Server) As String
            Dim returkode As String = ""

            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp293R(?,?,?,?)"
                cmd.Connection = server.Connection

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                Dim par_kredittkode As New iDB2Parameter("kredittkode", iDB2DbType.iDB2VarChar)
                par_kredittkode.Direction = ParameterDirection.InputOutput
                par_kredittkode.Value = kredittkode

                Dim par_forfallstid As New iDB2Parameter("forfallstid", iDB2DbType.iDB2VarChar)
                par_forfallstid.Direction = ParameterDirection.InputOutput
                par_forfallstid.Value = forfallstid

                Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "21"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_kredittkode)
                cmd.Parameters.Add(par_forfallstid)
                cmd.Parameters.Add(par_returkode)

                cmd.ExecuteNonQuery()

                returkode = par_returkode.Value.ToString.Trim

            End Using
            Return returkode
        End Function

        ''' <summary>
        ''' Calls dtp049r with the customer's id as it stands and turns each result row into a list
        ''' of five strings, untrimmed: order number, customer id, name, order note and column 5.
        ''' Column 3 is not copied.
        ''' </summary>
        Public Shared Function GetOpenOrders(customer As Customer, server As Iseries.Server) As List(Of List(Of String))
            Dim list As New List(Of List(Of String))

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp049r(?)"

                Dim param_customerid As New iDB2Parameter("kundeid", iDB2DbType.iDB2VarChar)
                param_customerid.Direction = ParameterDirection.InputOutput
                param_customerid.Value = customer.ID

                cmd.Parameters.Add(param_customerid)

                Dim dbreader As iDB2DataReader
                dbreader = cmd.ExecuteReader

                While dbreader.Read
                    ' Rows whose column 5 trims and upper-cases to S are skipped, so " s" is
                    ' dropped as well as "S"; every other value, blank included, is kept.
                    If Not ((dbreader(5)).ToString.Trim.ToUpper = "S") Then
                        Dim item As New List(Of String)
                        item.Add(dbreader(0).ToString) 'Ordrenummer
                        item.Add(dbreader(1).ToString) 'Kundeid
                        item.Add(dbreader(2).ToString) 'Kundenavn
                        item.Add(dbreader(4).ToString) 'Orderbeskrivelse i notat
                        item.Add(dbreader(5).ToString) 'Juridisk eiendom, S, =solgt
                        list.Add(item)
                    End If
                End While
                dbreader.Close()
                dbreader = Nothing
            End Using
            Return list
        End Function

        ''' <summary>
        ''' Reads the order journals of this customer from dtp020R with code 01; each row gives
        ''' journal id from column 0, created date from column 1 and status from column 3, all
        ''' trimmed.
        ''' </summary>
        Public Function GetOrders(server As Iseries.Server, Optional loadAll As Boolean = False) As List(Of OrderJournal)
            Dim orders As New List(Of OrderJournal)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.CommandText = "call ixneRa.dtp020R(?,?)"
                cmd.Connection = server.Connection

                Dim par_kundeid As New IBM.Data.DB2.iSeries.iDB2Parameter("kundeid", Me.ID)
                par_kundeid.Direction = Data.ParameterDirection.InputOutput
                par_kundeid.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar

                Dim par_kode As New IBM.Data.DB2.iSeries.iDB2Parameter("kode", "01")
                par_kode.Direction = Data.ParameterDirection.InputOutput
                par_kode.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar

                cmd.Parameters.Add(par_kundeid)
                cmd.Parameters.Add(par_kode)
                Dim reader As iDB2DataReader
                reader = cmd.ExecuteReader

                While reader.Read
                    Dim order As New OrderJournal
                    order.CreatedDate = reader(1).ToString.Trim
                    order.Status = reader(3).ToString.Trim
                    order.JournalId = reader(0).ToString.Trim
                    ' With loadAll each row starts a further OrderJournal.Load on the same
                    ' connection while this reader is still open, so the number of calls grows
                    ' with the number of rows.
                    If loadAll = True Then
                        order.Load(order.JournalId, server, "")
                    End If

                    orders.Add(order)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return orders
        End Function

        ''' <summary>
        ''' Turns the program's day/month/year string into a DateTime after removing apostrophes.
        ''' </summary>
        Private Function GetDate(d As String) As DateTime
            Dim td As DateTime
            d = d.Replace("'", "")

            ' IndexOf must be above 0, so a string with no slash, or one that starts with a slash,
            ' takes the Else branch.
            If d.IndexOf("/") > 0 Then
                Dim ny = d.Split("/"c)
                ' The parts are read as day, month, year: "05/03/1980" gives 5 March 1980. Fewer
                ' than three parts throws IndexOutOfRangeException, and a part that is not a
                ' number throws from CInt.
                td = New DateTime(CInt(ny(2)), CInt(ny(1)), CInt(ny(0)))
            Else
                ' Nothing for a DateTime is DateTime.MinValue, which GetDateStr turns back into an
                ' empty string, so an empty date survives a Load and Save round trip.
                td = Nothing
            End If

            Return td
        End Function

        ''' <summary>
        ''' Formats a date as dd/mm/yyyy for the birth-date slot; 5 March 1980 becomes "05/03/1980".
        ''' </summary>
        Private Function GetDateStr(d As DateTime) As String
            Dim s As String = ""
            ' DateTime.MinValue, the value of an unset birth date, is sent as an empty string.
            If d = Nothing Then Return ""
            If IsDate(d) Then
                Dim day As String = d.Day
                Dim month As String = d.Month
                Dim year As String = d.Year

                ' Day and month are taken as strings of their numbers, so one digit gets a leading
                ' zero: 5 becomes "05", while 12 stays "12".
                If day.Length = 1 Then day = "0" & day
                If month.Length = 1 Then month = "0" & month

                s = day & "/" & month & "/" & year
                Return s
            End If
            Return "0/0/0"
        End Function

        ''' <summary>
        ''' Creates a remark for this customer through dtp253cl with an empty regnr and sequence,
        ''' and start code 22. The returned Remark is built from what the program writes back into
        ''' the InputOutput slots, so it carries the sequence the program assigns; the return code
        ''' is not read.
        ''' </summary>
        Public Function AddRemark(remarktext As String, displaycode As String, server As Iseries.Server) As Remarks.Remark
            Dim newremark As New Remarks.Remark
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp253cl(?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim par_regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                par_regnr.Direction = ParameterDirection.InputOutput
                par_regnr.Value = ""

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID


                Dim par_tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2VarChar)
                par_tekst.Direction = ParameterDirection.InputOutput
                par_tekst.Value = remarktext

                Dim par_kunpaordre As New iDB2Parameter("kunpaordre", iDB2DbType.iDB2VarChar)
                par_kunpaordre.Direction = ParameterDirection.InputOutput
                par_kunpaordre.Value = displaycode

                Dim par_sekvens As New iDB2Parameter("sekvens", iDB2DbType.iDB2VarChar)
                par_sekvens.Direction = ParameterDirection.InputOutput
                par_sekvens.Value = ""

                Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "22"

                cmd.Parameters.Add(par_regnr)
                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_tekst)
                cmd.Parameters.Add(par_kunpaordre)
                cmd.Parameters.Add(par_sekvens)
                cmd.Parameters.Add(par_returkode)

                cmd.ExecuteNonQuery()

                ' Each value is copied back from its parameter, not from the arguments, so the
                ' remark reflects what the program stored, trimmed.
                newremark.CustomerID = par_kundenr.Value.ToString.Trim
                newremark.Regnr = par_regnr.Value.ToString.Trim
                newremark.Sequence = par_sekvens.Value.ToString.Trim
                newremark.Text = par_tekst.Value.ToString.Trim
                newremark.Displaycode = par_kunpaordre.Value.ToString.Trim
            End Using
            Return newremark
        End Function

        ''' <summary>
        ''' Lists this customer's remarks from dtp050r, sending an empty regnr; each row maps
        ''' columns 0 to 4 to regnr, customer id, sequence, display code and text, all trimmed.
        ''' </summary>
        Public Function GetRemarks(server As Iseries.Server) As List(Of Remarks.Remark)
            Dim remarks As New List(Of Remarks.Remark)
            Using cmd As New iDB2Command
                cmd.CommandText = "call ixneRa.dtp050r(?,?)"
                cmd.Connection = server.Connection

                Dim par_regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                par_regnr.Direction = ParameterDirection.InputOutput
                par_regnr.Value = ""

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                cmd.Parameters.Add(par_regnr)
                cmd.Parameters.Add(par_kundenr)

                Dim reader As iDB2DataReader
                reader = cmd.ExecuteReader

                While reader.Read
                    Dim remark As New Remarks.Remark
                    remark.Regnr = reader(0).ToString.Trim
                    remark.CustomerID = reader(1).ToString.Trim
                    remark.Sequence = reader(2).ToString.Trim
                    remark.Displaycode = reader(3).ToString.Trim
                    remark.Text = reader(4).ToString.Trim
                    remarks.Add(remark)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return remarks
        End Function

        ''' <summary>
        ''' Fetches predefined order settings from dtp258r for the customer and regnr given, not for
        ''' this object's ID, and stores them in Predefined.
        ''' </summary>
        Public Sub GetPredefined(customerid As String, regnr As String, server As Iseries.Server)
            Dim predefined As New PredefinedOrderOptions

            Using cmd As New iDB2Command
                With cmd
                    .CommandText = "call ixneRa.dtp258r(?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    .Connection = server.Connection

                    Dim par_kundeid As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                    par_kundeid.Direction = ParameterDirection.InputOutput
                    par_kundeid.Value = customerid

                    Dim par_regnr As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
                    par_regnr.Direction = ParameterDirection.InputOutput
                    ' A Nothing regnr is sent as an empty string, since the parameter's value is
                    ' set in both branches.
                    If regnr IsNot Nothing Then
                        par_regnr.Value = regnr
                    Else
                        par_regnr.Value = ""
                    End If


                    Dim par_partorder_invoicetype As New iDB2Parameter("faktdeleordre", iDB2DbType.iDB2VarChar)
                    par_partorder_invoicetype.Direction = ParameterDirection.InputOutput
                    par_partorder_invoicetype.Value = ""

                    Dim par_partorder_taxcode As New iDB2Parameter("momsdeleordre", iDB2DbType.iDB2VarChar)
                    par_partorder_taxcode.Direction = ParameterDirection.InputOutput
                    par_partorder_taxcode.Value = ""

                    Dim par_partorder_saleschannel As New iDB2Parameter("salgskanaldeleordre", iDB2DbType.iDB2VarChar)
                    par_partorder_saleschannel.Direction = ParameterDirection.InputOutput
                    par_partorder_saleschannel.Value = ""

                    Dim par_partorder_saleschannelcode As New iDB2Parameter("salgskanalkodedeleordre", iDB2DbType.iDB2VarChar)
                    par_partorder_saleschannelcode.Direction = ParameterDirection.InputOutput
                    par_partorder_saleschannelcode.Value = ""

                    Dim par_partorder_projectnr As New iDB2Parameter("prosjektnrdeleordre", iDB2DbType.iDB2VarChar)
                    par_partorder_projectnr.Direction = ParameterDirection.InputOutput
                    par_partorder_projectnr.Value = ""

                    Dim par_service_invoicetype As New iDB2Parameter("faktverkstedordre", iDB2DbType.iDB2VarChar)
                    par_service_invoicetype.Direction = ParameterDirection.InputOutput
                    par_service_invoicetype.Value = ""

                    Dim par_service_taxcode As New iDB2Parameter("momsverkstedordre", iDB2DbType.iDB2VarChar)
                    par_service_taxcode.Direction = ParameterDirection.InputOutput
                    par_service_taxcode.Value = ""

                    Dim par_service_saleschannel As New iDB2Parameter("salgskanalverkstedordre", iDB2DbType.iDB2VarChar)
                    par_service_saleschannel.Direction = ParameterDirection.InputOutput
                    par_service_saleschannel.Value = ""

                    Dim par_service_saleschannelcode As New iDB2Parameter("salgskanalkodeverkstedordre", iDB2DbType.iDB2VarChar)
                    par_service_saleschannelcode.Direction = ParameterDirection.InputOutput
                    par_service_saleschannelcode.Value = ""

                    Dim par_service_projectnr As New iDB2Parameter("prosjektnrverkstedordre", iDB2DbType.iDB2VarChar)
                    par_service_projectnr.Direction = ParameterDirection.InputOutput
                    par_service_projectnr.Value = ""

                    Dim par_layoutcode As New iDB2Parameter("layoutkodeveksted", iDB2DbType.iDB2VarChar)
                    par_layoutcode.Direction = ParameterDirection.InputOutput
                    par_layoutcode.Value = ""

                    Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                    par_returkode.Direction = ParameterDirection.InputOutput
                    par_returkode.Value = "01"

                    With .Parameters
                        .Add(par_kundeid)
                        .Add(par_regnr)
                        .Add(par_partorder_invoicetype)
                        .Add(par_partorder_taxcode)
                        .Add(par_partorder_saleschannel)
                        .Add(par_partorder_saleschannelcode)
                        .Add(par_partorder_projectnr)
                        .Add(par_service_invoicetype)
                        .Add(par_service_taxcode)
                        .Add(par_service_saleschannel)
                        .Add(par_service_saleschannelcode)
                        .Add(par_service_projectnr)
                        .Add(par_layoutcode)
                        .Add(par_returkode)
                    End With

                    .ExecuteNonQuery()
                    With predefined
                        ' 51 and 99 give False and 00 gives True; any other code leaves
                        ' PredefinedExists at its default False.
                        If par_returkode.Value.ToString.Trim = "51" Then '51 = Foreløpig ordre, ingen predefinerte settinger funnet
                            .PredefinedExists = False
                        ElseIf par_returkode.Value.ToString.Trim = "00" Then '00 = data hentet
                            .PredefinedExists = True
                        ElseIf par_returkode.Value.ToString.Trim = "99" Then '99 = eksisterer ikke (endre)
                            .PredefinedExists = False
                        End If
                        ' The ten values are copied whatever the return code was, so they can be
                        ' empty when PredefinedExists is False.
                        .InvoicetypePartorder = par_partorder_invoicetype.Value.ToString.Trim
                        .TaxcodePartorder = par_partorder_taxcode.Value.ToString.Trim
                        .SaleschannelPartorder = par_partorder_saleschannel.Value.ToString.Trim
                        .SaleschannelcodePartorder = par_partorder_saleschannelcode.Value.ToString.Trim
                        .ProjectnrPartorder = par_partorder_projectnr.Value.ToString.Trim
                        .InvoicetypeServiceorder = par_service_invoicetype.Value.ToString.Trim
                        .TaxcodeServiceorder = par_service_taxcode.Value.ToString.Trim
                        .SaleschannelServiceorder = par_service_saleschannel.Value.ToString.Trim
                        .SaleschannelcodeServiceorder = par_service_saleschannelcode.Value.ToString.Trim
                        .ProjectnrServiceorder = par_service_projectnr.Value.ToString.Trim
                        .LayoutServiceorder = par_layoutcode.Value.ToString.Trim
                    End With
                End With
            End Using
            ' Replaces Predefined with the new object only after the command has run; if the call
            ' throws, the previous Predefined stays.
            Me.Predefined = predefined
        End Sub

        ''' <summary>
        ''' Fetches payment terms, credit limit and balance from dtp259r with start code 01 and
        ''' replaces Extrainfo with a new CustomerExtraInfo; the return code is not read.
        ''' </summary>
        Public Sub getExtraInfo(server As Iseries.Server)

            Using cmd As New iDB2Command
                With cmd
                    .Connection = server.Connection
                    .CommandText = "call ixneRa.dtp259r(?,?,?,?,?,?)"

                    Dim par_kundeid As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                    par_kundeid.Direction = ParameterDirection.InputOutput
                    par_kundeid.Value = Me.ID

                    Dim par_paymentcode As New iDB2Parameter("betbetingkode", iDB2DbType.iDB2VarChar)
                    par_paymentcode.Direction = ParameterDirection.InputOutput
                    par_paymentcode.Value = ""

                    Dim par_credit As New iDB2Parameter("kredgrense", iDB2DbType.iDB2VarChar)
                    par_credit.Direction = ParameterDirection.InputOutput
                    par_credit.Value = ""

                    Dim par_balance As New iDB2Parameter("saldo", iDB2DbType.iDB2VarChar)
                    par_balance.Direction = ParameterDirection.InputOutput
                    par_balance.Value = ""

                    Dim par_paymenttext As New iDB2Parameter("betbetingtekst", iDB2DbType.iDB2VarChar)
                    par_paymenttext.Direction = ParameterDirection.InputOutput
                    par_paymenttext.Value = ""

                    Dim par_returncode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                    par_returncode.Direction = ParameterDirection.InputOutput
                    par_returncode.Value = "01"

                    With .Parameters
                        .Add(par_kundeid)
                        .Add(par_paymentcode)
                        .Add(par_credit)
                        .Add(par_balance)
                        .Add(par_paymenttext)
                        .Add(par_returncode)
                    End With

                    .ExecuteNonQuery()

                    Dim extra As New CustomerExtraInfo
                    With extra
                        ' Values are kept as returned, without Trim, unlike most other reads in
                        ' this class.
                        .BetalingsbetingelseKode = par_paymentcode.Value.ToString
                        .BetalingsbetingelseText = par_paymenttext.Value.ToString
                        .Kredittgrense = par_credit.Value.ToString
                        .Saldo = par_balance.Value.ToString
                    End With

                    Me.Extrainfo = extra
                End With
            End Using

        End Sub

        Private _extrainfo As CustomerExtraInfo
        Public Property Extrainfo As CustomerExtraInfo
            Get
                Return _extrainfo
            End Get
            Set(value As CustomerExtraInfo)
                _extrainfo = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the customer through dtp2042cl using the shorter 26-parameter layout, so country
        ''' code and delivery address are not sent. The order is the same as in Save: check name,
        ''' complete a partial customer, pad the id, call, throw on a code other than 00, then write
        ''' shipping and reload.
        ''' </summary>
        Public Sub SaveSpecialHegre(server As Iseries.Server)
            ' The check comes before CompletePartial, and CompletePartial keeps name and address
            ' as they are, so the name checked here is the one that gets sent.
            If Me.Name = "" Then
                Throw New Exception("Property Name can not be blank.")
            End If
            ' Loads the missing fields of a partial customer before they are read into parameters
            ' below; for a full customer it does nothing.
            CompletePartial()

            Dim str As String = ""
            ' Pads to six digits: "42" has length 2 and becomes "000042". An id that trims to
            ' empty or is longer than six characters leaves str empty, and the empty string is
            ' sent as the id.
            Select Case Len(_id.ToString.Trim)
                Case 1
                    str = "00000" & _id.ToString
                Case 2
                    str = "0000" & _id.ToString
                Case 3
                    str = "000" & _id.ToString
                Case 4
                    str = "00" & _id.ToString
                Case 5
                    str = "0" & _id.ToString
                Case 6
                    str = _id.ToString

            End Select
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' 27 question marks: the 26 layout parameters plus the return code added below.
                cmd.CommandText = "call ixneRa.dtp2042cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each param In Me.CustomerDbParameters
                    cmd.Parameters.Add(param)
                Next

                Dim test As String = "21"
                ' _id still "1" from its initializer marks an unsaved customer and sends 22; any
                ' other id sends 21. The program writes its result code into the same slot.
                If Me._id = 1 Then
                    test = "22"
                Else
                    test = "21"
                End If
                Dim par_returncode As New iDB2Parameter("returncode", test)
                par_returncode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_returncode.Direction = ParameterDirection.InputOutput
                cmd.Parameters.Add(par_returncode)

                ' Indices follow CustomerDbParameters, where there is no land slot: 7 is phone
                ' home, 14 birth date, 20 business flag and 23 to 25 the codes.
                cmd.Parameters(0).Value = str
                cmd.Parameters(1).Value = _searchTerm.Replace("'", "")
                cmd.Parameters(2).Value = _name.Replace("'", "")
                cmd.Parameters(3).Value = _address1.Replace("'", "")
                cmd.Parameters(4).Value = _address2.Replace("'", "")
                cmd.Parameters(5).Value = _zipcode.Replace("'", "")
                cmd.Parameters(6).Value = _city.Replace("'", "")
                ' AddBlanks right-aligns each number to 15 characters, as traced at AddBlanks.
                cmd.Parameters(7).Value = Me.AddBlanks(_phoneHome.Replace("'", ""))
                cmd.Parameters(8).Value = Me.AddBlanks(_phoneWork.Replace("'", ""))

                cmd.Parameters(10).Value = Me.AddBlanks(_faxHome.Replace("'", ""))
                cmd.Parameters(11).Value = Me.AddBlanks(_faxWork.Replace("'", ""))

                ' Each slot keeps the value assigned to it last, so the phone and fax numbers the
                ' program receives are these, without the leading blanks.
                cmd.Parameters(7).Value = _phoneHome.Replace("'", "")
                cmd.Parameters(8).Value = _phoneWork.Replace("'", "")
                cmd.Parameters(9).Value = _cellPhone.Replace("'", "")

                cmd.Parameters(10).Value = _faxHome.Replace("'", "")
                cmd.Parameters(11).Value = _faxWork.Replace("'", "")
                cmd.Parameters(12).Value = _email.Replace("'", "")
                cmd.Parameters(13).Value = _bankaccount.Replace("'", "")

                cmd.Parameters(14).Value = GetDateStr(_birthdate)

                cmd.Parameters(15).Value = _personnumber
                cmd.Parameters(16).Value = _municipalitynumber
                cmd.Parameters(17).Value = _status.Replace("'", "")
                cmd.Parameters(18).Value = _gender.Replace("'", "")
                cmd.Parameters(19).Value = _segment.Replace("'", "")
                ' Business customers are sent 1, others an empty string; Load reads only 1 back as
                ' True.
                If Not _isBusiness = True Then
                    cmd.Parameters(20).Value = ""
                Else
                    cmd.Parameters(20).Value = "1"
                End If

                cmd.Parameters(21).Value = _orgnr
                ' A for tax duty and one space for none.
                If _taxduty = True Then
                    cmd.Parameters(22).Value = "A"
                Else
                    cmd.Parameters(22).Value = " "
                End If

                cmd.Parameters(23).Value = Me.Catcode
                cmd.Parameters(24).Value = Me.SamlefakturaKode
                cmd.Parameters(25).Value = Me.Enkeltfakturakode

                cmd.ExecuteNonQuery()

                ' On any code other than 00 nothing more happens: the id is not updated, shipping
                ' is not written and no reload runs, and the exception message holds the code.
                If Not par_returncode.Value.ToString.Trim = "00" Then
                    Throw New Exception("Feilkode " & par_returncode.Value.ToString.Trim & " oppstod. Kunde ble ikke lagret.")
                End If

                ' Parameter 0 is the id slot in this layout as well, so a newly created customer
                ' takes the number the program returned; shipping and the reload both use it.
                _id = cmd.Parameters(0).Value.ToString.Trim
                LagreForsendelse(server)
                Load(cmd.Parameters(0).Value, server)
            End Using
        End Sub

        ''' <summary>
        ''' Writes Forsendelse to RESKT for this customer: a select first checks for a row, then an
        ''' update or an insert follows. The two steps are separate statements.
        ''' </summary>
        Public Sub LagreForsendelse(server As Iseries.Server)
            Dim sqlread As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESKT"""
            Dim finnes As Boolean = False
            Dim sqlstring As String

            'Les først
            sqlstring = "select rktofrt, rforfrt from " & sqlread & " where rktofrt=?"
            Using readCommand As New iDB2Command
                readCommand.CommandText = sqlstring
                readCommand.Connection = server.Connection
                Dim readparam As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                readparam.Direction = ParameterDirection.Input
                ' An ID of Nothing is sent as an empty string for the select; the update and
                ' insert send Me.ID as it is.
                readparam.Value = If(Me.ID, "")
                readCommand.Parameters.Add(readparam)
                Dim reader As iDB2DataReader = readCommand.ExecuteReader
                If reader.Read Then
                    finnes = True
                End If
                reader.Close()
                reader = Nothing
            End Using

            ' A row exists: only rforfrt is changed, and the key stays as it was.
            If finnes = True Then 'Rad funnet
                'Rad finnes, = update
                sqlstring = "update " & sqlread & " set rforfrt=? where rktofrt=?"
                Using updateCommand As New iDB2Command
                    updateCommand.CommandText = sqlstring
                    updateCommand.Connection = server.Connection
                    Dim forsendelseparam As New iDB2Parameter("forsendelse", iDB2DbType.iDB2VarChar)
                    forsendelseparam.Direction = ParameterDirection.Input
                    forsendelseparam.Value = Me.Forsendelse

                    Dim kundeidparam As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                    kundeidparam.Direction = ParameterDirection.Input
                    kundeidparam.Value = Me.ID

                    updateCommand.Parameters.Add(forsendelseparam)
                    updateCommand.Parameters.Add(kundeidparam)
                    updateCommand.ExecuteNonQuery()
                End Using
            Else
                'Rad ikke funnet, = insert
                sqlstring = "insert into " & sqlread & " (rktofrt, rforfrt) values (?,?)"
                ' No row yet: one is created with the customer number and the shipping value.
                Using insertCommand As New iDB2Command
                    insertCommand.CommandText = sqlstring
                    insertCommand.Connection = server.Connection
                    Dim kundeparm As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                    kundeparm.Direction = ParameterDirection.Input
                    kundeparm.Value = Me.ID

                    Dim forsendelseparam As New iDB2Parameter("forsendelse", iDB2DbType.iDB2VarChar)
                    forsendelseparam.Direction = ParameterDirection.Input
                    forsendelseparam.Value = Me.Forsendelse

                    insertCommand.Parameters.Add(kundeparm)
                    insertCommand.Parameters.Add(forsendelseparam)
                    insertCommand.ExecuteNonQuery()
                End Using
            End If

        End Sub

        ''' <summary>
        ''' Reads the credit code from dtp237r for the id formatted by
        ''' StringFormats.FormatCustomerId with length 6, and stores it, trimmed, in
        ''' CustomerCreditStatus; the return code is not read.
        ''' </summary>
        Public Sub GetCreditStatus(server As Iseries.Server)
            Dim creditstring As String = ""
            Dim kid As String = ""
            kid = StringFormats.FormatCustomerId(ID.ToString, 6)
            Using cmd As New iDB2Command
                With cmd
                    .CommandText = "call ixneRa.dtp237r(?,?,?)"
                    .Connection = server.Connection

                    Dim par_kid As New iDB2Parameter("kid", iDB2DbType.iDB2VarChar)
                    par_kid.Direction = ParameterDirection.InputOutput
                    par_kid.Value = kid

                    Dim par_credit As New iDB2Parameter("kredkode", iDB2DbType.iDB2VarChar)
                    par_credit.Direction = ParameterDirection.InputOutput
                    ' The credit slot starts as a single space, and a blank answer is stored as 0
                    ' below.
                    par_credit.Value = " "

                    Dim par_returkode As New iDB2Parameter("retkode", iDB2DbType.iDB2VarChar)
                    par_returkode.Direction = ParameterDirection.InputOutput
                    par_returkode.Value = "01"

                    With .Parameters
                        .Add(par_kid)
                        .Add(par_credit)
                        .Add(par_returkode)
                    End With
                    .ExecuteNonQuery()

                    creditstring = par_credit.Value.ToString.Trim

                    ' A blank result becomes 0, so CustomerCreditStatus is never empty after this
                    ' method has run.
                    If creditstring = "" Then
                        creditstring = "0"
                    End If
                End With
            End Using

            _customerCreditStatus = creditstring

        End Sub

        ''' <summary>
        ''' Stores the full record through dtp2042cl with the 33-parameter layout, including country
        ''' code and delivery address. It throws if the name is blank or the program returns a code
        ''' other than 00; on success it writes shipping and reloads.
        ''' </summary>
        Public Sub Save(server As Iseries.Server)
            ' An empty name is refused before any call; a name of blanks only passes this check.
            If Me.Name = "" Then
                Throw New Exception("Property Name can not be blank.")
            End If
            ' Loads the rest of a partial customer so those fields are not sent empty; name and
            ' address keep the values the caller holds.
            CompletePartial()

            Dim str As String = ""
            ' Same padding as in SaveSpecialHegre: "7" becomes "000007", and a length of 0 or more
            ' than 6 sends an empty id.
            Select Case Len(_id.ToString.Trim)
                Case 1
                    str = "00000" & _id.ToString
                Case 2
                    str = "0000" & _id.ToString
                Case 3
                    str = "000" & _id.ToString
                Case 4
                    str = "00" & _id.ToString
                Case 5
                    str = "0" & _id.ToString
                Case 6
                    str = _id.ToString

            End Select
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                ' 34 question marks: the 33 parameters of CustomerDbParameters2 plus the return
                ' code.
                cmd.CommandText = "call ixneRa.dtp2042cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each param In CustomerDbParameters2
                    cmd.Parameters.Add(param)
                Next

                Dim test As String = "21"
                ' Start code 22 for an id still at "1", 21 otherwise; Load sends 01 to the same
                ' program.
                If Me._id = 1 Then
                    test = "22"
                Else
                    test = "21"
                End If
                Dim par_returncode As New iDB2Parameter("returncode", test)
                par_returncode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_returncode.Direction = ParameterDirection.InputOutput
                cmd.Parameters.Add(par_returncode)

                ' Apostrophes are removed from the text fields, so "O'Hara" is sent as "OHara".
                cmd.Parameters(0).Value = str
                cmd.Parameters(1).Value = _searchTerm.Replace("'", "")
                cmd.Parameters(2).Value = _name.Replace("'", "")
                cmd.Parameters(3).Value = _address1.Replace("'", "")
                cmd.Parameters(4).Value = _address2.Replace("'", "")
                cmd.Parameters(5).Value = _zipcode.Replace("'", "")
                cmd.Parameters(6).Value = _city.Replace("'", "")
                ' Country code goes in slot 7, which is why every later index is one higher than
                ' in SaveSpecialHegre.
                cmd.Parameters(7).Value = _countrycode.Replace("'", "")
                ' These are fields, not properties: a partial customer was completed above.
                cmd.Parameters(8).Value = _phoneHome.Replace("'", "")
                cmd.Parameters(9).Value = _phoneWork.Replace("'", "")
                cmd.Parameters(10).Value = _cellPhone.Replace("'", "")

                cmd.Parameters(11).Value = _faxHome.Replace("'", "")
                cmd.Parameters(12).Value = _faxWork.Replace("'", "")
                cmd.Parameters(13).Value = _email.Replace("'", "")
                cmd.Parameters(14).Value = _bankaccount.Replace("'", "")

                cmd.Parameters(15).Value = GetDateStr(_birthdate)

                ' Person number and municipality number go into VarChar slots as numbers, so an
                ' unset value is sent as 0.
                cmd.Parameters(16).Value = _personnumber
                cmd.Parameters(17).Value = _municipalitynumber
                cmd.Parameters(18).Value = _status.Replace("'", "")
                cmd.Parameters(19).Value = _gender.Replace("'", "")
                cmd.Parameters(20).Value = _segment.Replace("'", "")
                ' 1 for a business customer and an empty string otherwise; Load reads only 1 as
                ' True.
                If Not _isBusiness = True Then
                    cmd.Parameters(21).Value = ""
                Else
                    cmd.Parameters(21).Value = "1"
                End If

                cmd.Parameters(22).Value = _orgnr
                ' A for tax duty and one space for none, the same codes Load checks for.
                If _taxduty = True Then
                    cmd.Parameters(23).Value = "A"
                Else
                    cmd.Parameters(23).Value = " "
                End If

                ' The invoice codes and delivery fields are sent through their properties as they
                ' are, without removing apostrophes.
                cmd.Parameters(24).Value = Me.Catcode
                cmd.Parameters(25).Value = Me.SamlefakturaKode
                cmd.Parameters(26).Value = Me.Enkeltfakturakode

                cmd.Parameters(27).Value = Me.Lev_Navn
                cmd.Parameters(28).Value = Me.Lev_Adresse1
                cmd.Parameters(29).Value = Me.Lev_Adresse2
                cmd.Parameters(30).Value = Me.Lev_Postnr
                cmd.Parameters(31).Value = Me.Lev_Poststed
                cmd.Parameters(32).Value = Me.Lev_Land

                cmd.ExecuteNonQuery()

                ' On failure the exception carries the program's code; the id, RESKT and the
                ' loaded fields are left untouched.
                If Not par_returncode.Value.ToString.Trim = "00" Then
                    Throw New Exception("Feilkode " & par_returncode.Value.ToString.Trim & " oppstod. Kunde ble ikke lagret.")
                End If

                ' The shipping choice is written to RESKT under the id the program hands back in
                ' parameter 0, which is InputOutput, so a new customer gets its own row. The reload
                ' uses the same id. The object ends up holding the record as the program returned
                ' it, including zone, reservation and shipping.
                _id = cmd.Parameters(0).Value.ToString.Trim
                LagreForsendelse(server)
                Load(cmd.Parameters(0).Value, server)
            End Using
        End Sub

        ''' <summary>
        ''' Calls dtp2041cl with start code 24 and only the padded id filled in; every other slot is
        ''' sent empty. It returns the program's trimmed code and does not throw on a failure code.
        ''' </summary>
        Public Function DeleteOverride(server As Iseries.Server) As String
            Dim returvalue As String = ""

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp2041cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each param In Me.CustomerDbParameters
                    cmd.Parameters.Add(param)
                Next

                ' 24 is the only difference from Delete, which sends 23 to the same program.
                Dim test As String = "24"
                Dim par_returncode As New iDB2Parameter("returncode", test)
                par_returncode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_returncode.Direction = ParameterDirection.InputOutput
                cmd.Parameters.Add(par_returncode)

                Dim str As String = ""
                ' Same six-digit padding as Save; an id that trims to empty or is longer than six
                ' characters is sent empty.
                Select Case Len(_id.ToString.Trim)
                    Case 1
                        str = "00000" & _id.ToString
                    Case 2
                        str = "0000" & _id.ToString
                    Case 3
                        str = "000" & _id.ToString
                    Case 4
                        str = "00" & _id.ToString
                    Case 5
                        str = "0" & _id.ToString
                    Case 6
                        str = _id.ToString

                End Select
                ' Slots 1 to 25 are sent empty, so the program receives nothing but the id and the
                ' start code.
                cmd.Parameters(0).Value = str
                cmd.Parameters(1).Value = ""
                cmd.Parameters(2).Value = ""
                cmd.Parameters(3).Value = ""
                cmd.Parameters(4).Value = ""
                cmd.Parameters(5).Value = ""
                cmd.Parameters(6).Value = ""
                cmd.Parameters(7).Value = ""
                cmd.Parameters(8).Value = ""
                cmd.Parameters(9).Value = ""
                cmd.Parameters(10).Value = ""
                cmd.Parameters(11).Value = ""
                cmd.Parameters(12).Value = ""
                cmd.Parameters(13).Value = ""
                cmd.Parameters(14).Value = ""
                cmd.Parameters(15).Value = ""
                cmd.Parameters(16).Value = ""
                cmd.Parameters(17).Value = ""
                cmd.Parameters(18).Value = ""
                cmd.Parameters(19).Value = ""
                cmd.Parameters(20).Value = ""
                cmd.Parameters(21).Value = ""
                cmd.Parameters(22).Value = ""
                cmd.Parameters(23).Value = ""
                cmd.Parameters(24).Value = ""
                cmd.Parameters(25).Value = ""

                cmd.ExecuteNonQuery()

                returvalue = par_returncode.Value.ToString.Trim

            End Using
            Return returvalue
        End Function

        ''' <summary>
        ''' Calls dtp2041cl with start code 23 and only the padded id; the object keeps all its
        ''' fields after the call, and the caller decides on the returned code.
        ''' </summary>
        Public Function Delete(server As Iseries.Server) As String
            Dim returvalue As String = ""

            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp2041cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each param In Me.CustomerDbParameters
                    cmd.Parameters.Add(param)
                Next

                ' 23 here against 24 in DeleteOverride; otherwise the two methods send the same
                ' thing.
                Dim test As String = "23"
                Dim par_returncode As New iDB2Parameter("returncode", test)
                par_returncode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_returncode.Direction = ParameterDirection.InputOutput
                cmd.Parameters.Add(par_returncode)

                Dim str As String = ""
                ' The id is padded as in Save: "123" goes out as "000123".
                Select Case Len(_id.ToString.Trim)
                    Case 1
                        str = "00000" & _id.ToString
                    Case 2
                        str = "0000" & _id.ToString
                    Case 3
                        str = "000" & _id.ToString
                    Case 4
                        str = "00" & _id.ToString
                    Case 5
                        str = "0" & _id.ToString
                    Case 6
                        str = _id.ToString

                End Select
                cmd.Parameters(0).Value = str
                cmd.Parameters(1).Value = ""
                cmd.Parameters(2).Value = ""
                cmd.Parameters(3).Value = ""
                cmd.Parameters(4).Value = ""
                cmd.Parameters(5).Value = ""
                cmd.Parameters(6).Value = ""
                cmd.Parameters(7).Value = ""
                cmd.Parameters(8).Value = ""
                cmd.Parameters(9).Value = ""
                cmd.Parameters(10).Value = ""
                cmd.Parameters(11).Value = ""
                cmd.Parameters(12).Value = ""
                cmd.Parameters(13).Value = ""
                cmd.Parameters(14).Value = ""
                cmd.Parameters(15).Value = ""
                cmd.Parameters(16).Value = ""
                cmd.Parameters(17).Value = ""
                cmd.Parameters(18).Value = ""
                cmd.Parameters(19).Value = ""
                cmd.Parameters(20).Value = ""
                cmd.Parameters(21).Value = ""
                cmd.Parameters(22).Value = ""
                cmd.Parameters(23).Value = ""
                cmd.Parameters(24).Value = ""
                cmd.Parameters(25).Value = ""

                ' Runs the delete and reads back only the return code; the other slots are not
                ' copied back to the object.
                cmd.ExecuteNonQuery()

                ' The code is trimmed and returned as a string; this method neither throws on it
                ' nor stores it in ErrorCode.
                returvalue = par_returncode.Value.ToString.Trim

            End Using
            Return returvalue
        End Function

        ''' <summary>
        ''' Fills the object from dtp2042cl, then reads the e-mail or EHF choice, zone and
        ''' reservation from dtp313r, and shipping from RESKT. It never throws on a return code; it
        ''' stores the first call's code in ErrorCode and copies the returned fields anyway.
        ''' </summary>
        Public Sub Load(id As String, server As Iseries.Server)
            Dim kid As String = ""
            ' The id sent is the one StringFormats.FormatCustomerId builds with length 6.
            kid = StringFormats.FormatCustomerId(id.ToString, 6)
            Dim zeroid As String = ""
            Select Case Len(id.ToString)
                Case 1
                    zeroid = "00000" & id.ToString
                Case 2
                    zeroid = "0000" & id.ToString
                Case 3
                    zeroid = "000" & id.ToString
                Case 4
                    zeroid = "00" & id.ToString
                Case 5
                    zeroid = "0" & id.ToString
                Case 6
                    zeroid = id.ToString

            End Select
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp2042cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

                For Each param In CustomerDbParameters2
                    cmd.Parameters.Add(param)
                Next
                ' Only the id slot carries data; every other slot starts empty and is filled by
                ' the program.
                cmd.Parameters(0).Value = kid

                ' Start code 01 asks dtp2042cl for a read; Save sends 21 or 22 to the same
                ' program.
                Dim par_returncode As New iDB2Parameter("returncode", "01")
                par_returncode.iDB2DbType = iDB2DbType.iDB2VarChar
                par_returncode.Direction = ParameterDirection.InputOutput
                cmd.Parameters.Add(par_returncode)

                cmd.ExecuteNonQuery()

                ' Stored before the fields are copied, so ErrorCode is set even if a conversion
                ' below throws.
                _errorCode = par_returncode.Value.ToString.Trim
                ' Integer.Parse drops leading zeros: 000042 is stored as "42". A blank or
                ' non-numeric id from the program throws FormatException here.
                _id = Integer.Parse(cmd.Parameters(0).Value.ToString.Trim)
                _searchTerm = cmd.Parameters(1).Value.ToString.Trim
                _name = cmd.Parameters(2).Value.ToString.Trim
                _address1 = cmd.Parameters(3).Value.ToString.Trim
                _address2 = cmd.Parameters(4).Value.ToString.Trim
                _zipcode = cmd.Parameters(5).Value.ToString.Trim
                _city = cmd.Parameters(6).Value.ToString.Trim
                _countrycode = cmd.Parameters(7).Value.ToString.Trim
                ' These assignments go to the fields, not the lazy properties, so they cannot
                ' start another reload.
                _phoneHome = cmd.Parameters(8).Value.ToString.Trim
                _phoneWork = cmd.Parameters(9).Value.ToString.Trim
                _cellPhone = cmd.Parameters(10).Value.ToString.Trim
                _faxHome = cmd.Parameters(11).Value.ToString.Trim
                _faxWork = cmd.Parameters(12).Value.ToString.Trim
                _email = cmd.Parameters(13).Value.ToString.Trim
                _bankaccount = cmd.Parameters(14).Value.ToString.Trim
                ' A date with no slash gives DateTime.MinValue, the value of an unset birth date.
                _birthdate = GetDate(cmd.Parameters(15).Value.ToString.Trim)
                ' A blank value leaves the previous person number in place instead of resetting it
                ' to 0.
                If Not cmd.Parameters(16).Value.ToString.Trim = "" Then
                    _personnumber = cmd.Parameters(16).Value.ToString.Trim
                End If

                ' Same rule for the municipality number: blank keeps the old value, while a
                ' non-numeric value throws from Integer.Parse.
                If cmd.Parameters(17).Value.ToString.Trim <> "" Then
                    Me.MunicipalityNumber = Integer.Parse(cmd.Parameters(17).Value.ToString.Trim)
                End If
                _status = cmd.Parameters(18).Value.ToString.Trim
                _gender = cmd.Parameters(19).Value.ToString.Trim
                _segment = cmd.Parameters(20).Value.ToString.Trim
                ' Only exactly 1 after trimming counts as a business customer; anything else,
                ' blank included, sets False.
                If cmd.Parameters(21).Value.ToString.Trim = "1" Then
                    _isBusiness = True
                Else
                    _isBusiness = False
                End If

                ' A blank org number keeps the earlier value; a non-blank one is stored untrimmed.
                If Not cmd.Parameters(22).Value.ToString.Trim = "" Then
                    _orgnr = cmd.Parameters(22).Value
                End If

                ' Only A after trimming marks tax duty; a blank or any other code clears it.
                If cmd.Parameters(23).Value.ToString.Trim = "A" Then
                    _taxduty = True
                Else
                    _taxduty = False
                End If
                ' Rebuilt from the fields just loaded; with name Smith, address Main St 1, zip
                ' 0150 and city Oslo it holds "Smith, Main St 1 0150 Oslo".
                Me._custcard = Name & ", " & Address1 & " " & ZipCode & " " & City
                ' The three codes are stored without Trim, so they can carry trailing blanks from
                ' the program.
                Me.Catcode = cmd.Parameters(24).Value.ToString
                Me.SamlefakturaKode = cmd.Parameters(25).Value.ToString
                Me.Enkeltfakturakode = cmd.Parameters(26).Value.ToString

                With cmd
                    ' The delivery fields come back trimmed, from slots 27 to 32, which only this
                    ' layout has.
                    Me.Lev_Navn = .Parameters(27).Value.ToString.Trim
                    Me.Lev_Adresse1 = .Parameters(28).Value.ToString.Trim
                    Me.Lev_Adresse2 = .Parameters(29).Value.ToString.Trim
                    Me.Lev_Postnr = .Parameters(30).Value.ToString.Trim
                    Me.Lev_Poststed = .Parameters(31).Value.ToString.Trim
                    Me.Lev_Land = .Parameters(32).Value.ToString.Trim
                End With

                ' A failure here leaves both choice flags as they were and lets the rest of Load
                ' go on.
                Try
                    HentKundeEpostValg(server)

                Catch ex As Exception
                    'Ignorer epost
                End Try

            End Using
            ' Reads zone and reservation from dtp313r with start code 01;
            ' OppdaterSoneOgReservasjon calls the same program with 21 to write them.
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp313r(?,?,?,?)"

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                Dim par_sone As New iDB2Parameter("sone", iDB2DbType.iDB2VarChar)
                par_sone.Direction = ParameterDirection.InputOutput
                par_sone.Value = ""

                Dim par_reserv As New iDB2Parameter("reklamereserv", iDB2DbType.iDB2VarChar)
                par_reserv.Direction = ParameterDirection.InputOutput
                par_reserv.Value = ""

                Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                par_returkode.Direction = ParameterDirection.InputOutput
                par_returkode.Value = "01"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_sone)
                cmd.Parameters.Add(par_reserv)
                cmd.Parameters.Add(par_returkode)
                cmd.ExecuteNonQuery()

                ' Both values are taken only on 00; otherwise Sone and ReservertReklame keep their
                ' previous values.
                If par_returkode.Value.ToString.Trim = "00" Then
                    Me.Sone = par_sone.Value.ToString.Trim
                    Me.ReservertReklame = par_reserv.Value.ToString.Trim
                End If

            End Using

            ' Same library and quoted-prefix naming as LagreForsendelse, with the columns renamed
            ' to kundenr and forsendelse for the reader below.
            Dim sqlstring As String = "select rktofrt kundenr, rforfrt forsendelse from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESKT"" where rktofrt=?"
            Using cmd2 As New iDB2Command
                cmd2.Connection = server.Connection
                cmd2.CommandText = sqlstring
                Dim par_kid As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kid.Direction = ParameterDirection.Input
                par_kid.Value = If(Me.ID, "")
                cmd2.Parameters.Add(par_kid)
                Dim reader As iDB2DataReader
                reader = cmd2.ExecuteReader
                If reader.Read Then
                    ' TrimEnd removes only trailing blanks, so leading spaces of the shipping
                    ' value are kept; with no row, Forsendelse keeps its previous value.
                    Me.Forsendelse = reader("forsendelse").ToString.TrimEnd
                End If
                reader.Close()
                reader = Nothing
            End Using

        End Sub

        ''' <summary>
        ''' Writes Sone and ReservertReklame through dtp313r with start code 21; the program's
        ''' return code is not read, so a failure that does not throw passes silently.
        ''' </summary>
        Public Sub OppdaterSoneOgReservasjon(server As Iseries.Server)
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp313r(?,?,?,?)"

                Dim par_kundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2VarChar)
                par_kundenr.Direction = ParameterDirection.InputOutput
                par_kundenr.Value = Me.ID

                Dim par_sone As New iDB2Parameter("sone", iDB2DbType.iDB2VarChar)
                par_sone.Direction = ParameterDirection.InputOutput
                par_sone.Value = Me.Sone

                Dim par_reserv As New iDB2Parameter("reklamereserv", iDB2DbType.iDB2VarChar)
                par_reserv.Direction = ParameterDirection.InputOutput
                par_reserv.Value = Me.ReservertReklame

                Dim par_returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2VarChar)
                par_returkode.Direction = ParameterDirection.InputOutput
                ' Start code 21 marks a write; Load sends 01 to the same program to read.
                par_returkode.Value = "21"

                cmd.Parameters.Add(par_kundenr)
                cmd.Parameters.Add(par_sone)
                cmd.Parameters.Add(par_reserv)
                cmd.Parameters.Add(par_returkode)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Stores an Integer in the String id, so SetId(1) makes the object look new again to Save,
        ''' which then sends start code 22.
        ''' </summary>
        Protected Friend Sub SetId(id As Integer)
            _id = id
        End Sub

        ''' <summary>
        ''' A customer taken from a search list holds only the list's fields. Before a save the rest of
        ''' the record is loaded, so that it is not sent blank; the name and address that the list
        ''' gave, or that the caller has set since, are kept.
        ''' </summary>
        Private Sub CompletePartial()
            If PartialRendered Then
                ' Load overwrites all five fields, so their values are copied out first and put
                ' back once the rest of the record has arrived.
                Dim n = _name, a1 = _address1, a2 = _address2, z = _zipcode, c = _city
                RenderPartial()
                _name = n : _address1 = a1 : _address2 = a2 : _zipcode = z : _city = c
            End If
        End Sub

        ''' <summary>
        ''' Opens a new connection from the stored credentials and address, runs Load on the current
        ''' id and clears PartialRendered. It is called from the lazy getters and CompletePartial,
        ''' which have no Server to pass.
        ''' </summary>
        Protected Friend Sub RenderPartial()
            Dim server As New Iseries.Server()
            server.Userid = PartialRenderedUsr
            server.Password = PartialRenderedPsw
            server.Serveraddress = PartialRenderedServ
            Try
                server.Connect(True)
                ' Load reads only the id, name and address through non-lazy getters and sets
                ' MunicipalityNumber through its setter, so the flag still being True here does
                ' not start another reload.
                Load(_id, server)
                ' Cleared only after Load has succeeded, so later reads use the loaded fields
                ' without connecting again.
                PartialRendered = False
                server.Close()
            Catch e As Exception
                Throw e
            End Try
            ' Reached only when the load succeeded; the connection was already closed just above.
            server.Dispose()
        End Sub
    End Class
End Namespace
