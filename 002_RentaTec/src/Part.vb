Imports IBM.Data.DB2.iSeries

''' <summary>
''' Holds one part record with every field as a String, the form in which the dlp206R CHAR
''' parameters send and return them. The field order below follows procedure slots 0 to 33 as
''' GetPart, Save and NewPart read and write them.
''' </summary>
Public Class Part
    ''' <summary>
    ''' Part number read by FetchInfo, UpdateInfo, the instance EAN and OppdaterEAN, Delete, Save
    ''' and NewPart as the key they send to the database.
    ''' </summary>
    Private _partnr As String
    Property Partnr As String
        Get
            Return _partnr
        End Get
        Set(ByVal value As String)
            _partnr = value
        End Set
    End Property

    Private _text As String
    Property Text As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Private _unit As String
    Property Unit As String
        Get
            Return _unit
        End Get
        Set(ByVal value As String)
            _unit = value
        End Set
    End Property

    Private _brandcode As String
    Property Brandcode As String
        Get
            Return _brandcode
        End Get
        Set(ByVal value As String)
            _brandcode = value
        End Set
    End Property

    Private _netprice As String
    Property NettoPrice As String
        Get
            Return _netprice
        End Get
        Set(ByVal value As String)
            _netprice = value
        End Set
    End Property

    Private _suggestprice As String
    Property SuggestedPrice As String
        Get
            Return _suggestprice
        End Get
        Set(ByVal value As String)
            _suggestprice = value
        End Set
    End Property

    Private _salesprice As String
    Property SalesPrice As String
        Get
            Return _salesprice
        End Get
        Set(ByVal value As String)
            _salesprice = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from slot 7 by GetPart, GetPartLagersporring, Save and NewPart. Save and NewPart send
    ''' an empty string in that slot rather than this value, so setting it on the object does not by
    ''' itself reach the database.
    ''' </summary>
    Private _priceupdatedate As String
    Property PriceUpdateDate As String
        Get
            Return _priceupdatedate
        End Get
        Set(ByVal value As String)
            _priceupdatedate = value
        End Set
    End Property

    Private _envtaxcode As String
    Property EnvironementTaxCode As String
        Get
            Return _envtaxcode
        End Get
        Set(ByVal value As String)
            _envtaxcode = value
        End Set
    End Property

    Private _envtaxsystem As String
    Property EnvironementTaxSystem As String
        Get
            Return _envtaxsystem
        End Get
        Set(ByVal value As String)
            _envtaxsystem = value
        End Set
    End Property

    Private _productgroup As String
    Property Productgroup As String
        Get
            Return _productgroup
        End Get
        Set(ByVal value As String)
            _productgroup = value
        End Set
    End Property

    Private _reserv_equip_group As String
    Property ReservEquipGroup As String
        Get
            Return _reserv_equip_group
        End Get
        Set(ByVal value As String)
            _reserv_equip_group = value
        End Set
    End Property

    Private _campaignecode As String
    Property Campaignecode As String
        Get
            Return _campaignecode
        End Get
        Set(ByVal value As String)
            _campaignecode = value
        End Set
    End Property

    Private _maxdiscount As String
    Property MaxDiscount As String
        Get
            Return _maxdiscount
        End Get
        Set(ByVal value As String)
            _maxdiscount = value
        End Set
    End Property

    Private _groupnr As String
    Property Groupnr As String
        Get
            Return _groupnr
        End Get
        Set(ByVal value As String)
            _groupnr = value
        End Set
    End Property

    Private _discountcode As String
    Property Discountcode As String
        Get
            Return _discountcode
        End Get
        Set(ByVal value As String)
            _discountcode = value
        End Set
    End Property

    Private _minamount As String
    Property MinAmount As String
        Get
            Return _minamount
        End Get
        Set(ByVal value As String)
            _minamount = value
        End Set
    End Property

    Private _turnovergroup As String
    Property TurnoverGroup As String
        Get
            Return _turnovergroup
        End Get
        Set(ByVal value As String)
            _turnovergroup = value
        End Set
    End Property

    Private _replacetype As String
    Property Replacetype As String
        Get
            Return _replacetype
        End Get
        Set(ByVal value As String)
            _replacetype = value
        End Set
    End Property

    Private _saleschannel_partorder_ext As String
    Property SaleschannelPartorderExternal As String
        Get
            Return _saleschannel_partorder_ext
        End Get
        Set(ByVal value As String)
            _saleschannel_partorder_ext = value
        End Set
    End Property

    Private _saleschannel_partorder_int As String
    Property SaleschannelPartorderInternal As String
        Get
            Return _saleschannel_partorder_int
        End Get
        Set(ByVal value As String)
            _saleschannel_partorder_int = value
        End Set
    End Property

    Private _saleschannel_serviceorder_ext As String
    Property SaleschannelServiceorderExternal As String
        Get
            Return _saleschannel_serviceorder_ext
        End Get
        Set(ByVal value As String)
            _saleschannel_serviceorder_ext = value
        End Set
    End Property

    Private _saleschannel_serviceorder_int As String
    Property SaleschannelServiceorderInternal As String
        Get
            Return _saleschannel_serviceorder_int
        End Get
        Set(ByVal value As String)
            _saleschannel_serviceorder_int = value
        End Set
    End Property

    ''' <summary>
    ''' Store number in slot 23. Delete sends it together with Partnr, while GetPart fills that slot
    ''' from its optional storenr argument and then sets this property from what the procedure
    ''' returns.
    ''' </summary>
    Private _storenr As String
    Property Storenr As String
        Get
            Return _storenr
        End Get
        Set(ByVal value As String)
            _storenr = value
        End Set
    End Property

    Private _storeroom As String
    Property Storeroom As String
        Get
            Return _storeroom
        End Get
        Set(ByVal value As String)
            _storeroom = value
        End Set
    End Property

    Private _distrcustid As String
    Property DistributorCustomerId As String
        Get
            Return _distrcustid
        End Get
        Set(ByVal value As String)
            _distrcustid = value
        End Set
    End Property

    Private _lastinvoice As String
    Property LastInvoice As String
        Get
            Return _lastinvoice
        End Get
        Set(ByVal value As String)
            _lastinvoice = value
        End Set
    End Property

    Private _ordercode As String
    Property Ordercode As String
        Get
            Return _ordercode
        End Get
        Set(ByVal value As String)
            _ordercode = value
        End Set
    End Property

    Private _prognosetype As String
    Property Prognosetype As String
        Get
            Return _prognosetype
        End Get
        Set(ByVal value As String)
            _prognosetype = value
        End Set
    End Property

    Private _servicepartcode As String
    Property ServicePartcode As String
        Get
            Return _servicepartcode
        End Get
        Set(ByVal value As String)
            _servicepartcode = value
        End Set
    End Property

    Private _costprice As String
    Property Costprice As String
        Get
            Return _costprice
        End Get
        Set(ByVal value As String)
            _costprice = value
        End Set
    End Property

    Private _hastepunkt As String
    Property Hastepunkt As String
        Get
            Return _hastepunkt
        End Get
        Set(ByVal value As String)
            _hastepunkt = value
        End Set
    End Property

    Private _bestpunkt As String
    Property Bestpunkt As String
        Get
            Return _bestpunkt
        End Get
        Set(ByVal value As String)
            _bestpunkt = value
        End Set
    End Property

    Private _bestant As String
    Property Bestant As String
        Get
            Return _bestant
        End Get
        Set(ByVal value As String)
            _bestant = value
        End Set
    End Property


    ''' <summary>
    ''' Sends the part number and an info text to dlp269R with the code slot seeded as "21". All
    ''' three parameters are InputOutput, but nothing is read back, so any code the procedure
    ''' returns is dropped and only an exception from ExecuteNonQuery signals a failed call.
    ''' </summary>
    Public Sub UpdateInfo(info As String, server As Iseries.Server)
        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dlp269R(?,?,?)"
                .Connection = server.Connection
                ' The three markers are positional, so the Add order below (part, info, code)
                ' decides what the procedure receives; the names given to the parameters do not
                ' choose the slot.
                Dim parpartnr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                parpartnr.Direction = Data.ParameterDirection.InputOutput
                parpartnr.Value = Me.Partnr
                Dim parinfo As New iDB2Parameter("info", iDB2DbType.iDB2Char)
                parinfo.Direction = Data.ParameterDirection.InputOutput
                parinfo.Value = info
                Dim parret As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                parret.Direction = Data.ParameterDirection.InputOutput
                parret.Value = "21"
                .Parameters.Add(parpartnr)
                .Parameters.Add(parinfo)
                .Parameters.Add(parret)
                .ExecuteNonQuery()
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Reads the info text for Partnr through the same dlp269R procedure as UpdateInfo; the two
    ''' calls differ only in the code "01" and the empty info slot sent here. The procedure writes
    ''' the text into the InputOutput info parameter, which is returned trimmed.
    ''' </summary>
    Public Function FetchInfo(ByVal server As Iseries.Server) As String
        Dim infoRetur As String = ""
        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dlp269R(?,?,?)"
                .Connection = server.Connection
                Dim parpartnr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
                parpartnr.Direction = Data.ParameterDirection.InputOutput
                parpartnr.Value = Me.Partnr
                Dim parinfo As New iDB2Parameter("info", iDB2DbType.iDB2Char)
                parinfo.Direction = Data.ParameterDirection.InputOutput
                parinfo.Value = ""
                Dim parret As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                parret.Direction = Data.ParameterDirection.InputOutput
                parret.Value = "01"
                .Parameters.Add(parpartnr)
                .Parameters.Add(parinfo)
                .Parameters.Add(parret)
                .ExecuteNonQuery()
                ' Reading the parameter after ExecuteNonQuery is what picks up the procedure's
                ' output; a DBNull value turns into an empty string through ToString.
                infoRetur = parinfo.Value.ToString.Trim
            End With
        End Using
        Return infoRetur
    End Function

    ''' <summary>
    ''' Filter set for HentBeholdningsliste, which builds its WHERE clause from the store range,
    ''' location range, brand, minimum stock and KjopSolgtFor; a string filter left empty adds no
    ''' condition.
    ''' </summary>
    Public Class BeholdningslisteValg
        ''' <summary>
        ''' Both store bounds start empty, so an untouched filter adds no store condition. A
        ''' non-empty value must convert with CInt, or HentBeholdningsliste throws before any query
        ''' runs.
        ''' </summary>
        Private _Lagernr As String = ""
        Property Lagernr As String
            Get
                Return _Lagernr
            End Get
            Set(ByVal value As String)
                _Lagernr = value
            End Set
        End Property

        Private _LagernrTil As String = ""
        Property LagernrTil As String
            Get
                Return _LagernrTil
            End Get
            Set(ByVal value As String)
                _LagernrTil = value
            End Set
        End Property

        ''' <summary>
        ''' Location bounds start empty and are trimmed by HentBeholdningsliste, so a value of only
        ''' spaces also counts as unset. A LokaliseringTil without LokaliseringFra adds no location
        ''' condition at all.
        ''' </summary>
        Private _LokaliseringFra As String = ""
        Property LokaliseringFra As String
            Get
                Return _LokaliseringFra
            End Get
            Set(ByVal value As String)
                _LokaliseringFra = value
            End Set
        End Property

        Private _LokaliseringTil As String = ""
        Property LokaliseringTil As String
            Get
                Return _LokaliseringTil
            End Get
            Set(ByVal value As String)
                _LokaliseringTil = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing. VB string comparison treats Nothing as equal to an empty string, so
        ''' both leave the brand out of the query.
        ''' </summary>
        Private _Merke As String
        Property Merke As String
            Get
                Return _Merke
            End Get
            Set(ByVal value As String)
                _Merke = value
            End Set
        End Property

        Private _LeverandorNr As Integer
        Property LeverandorNr As Integer
            Get
                Return _LeverandorNr
            End Get
            Set(ByVal value As Integer)
                _LeverandorNr = value
            End Set
        End Property

        Private _GruppeNrFra As Integer
        Property GruppeNrFra As Integer
            Get
                Return _GruppeNrFra
            End Get
            Set(ByVal value As Integer)
                _GruppeNrFra = value
            End Set
        End Property

        Private _GruppeNrTil As Integer
        Property GruppeNrTil As Integer
            Get
                Return _GruppeNrTil
            End Get
            Set(ByVal value As Integer)
                _GruppeNrTil = value
            End Set
        End Property

        ''' <summary>
        ''' Inclusive lower bound on stock. The default 0 keeps every row whose stock is zero or
        ''' more.
        ''' </summary>
        Private _MinBeh As Decimal
        Property MinBeh As Decimal
            Get
                Return _MinBeh
            End Get
            Set(ByVal value As Decimal)
                _MinBeh = value
            End Set
        End Property

        Private _MaksBeh As Decimal
        Property MaksBeh As Decimal
            Get
                Return _MaksBeh
            End Get
            Set(ByVal value As Decimal)
                _MaksBeh = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to Date.MinValue, which HentBeholdningsliste takes as no date filter; only the
        ''' year, month and day are used, as a yyyyMMdd string.
        ''' </summary>
        Private _KjopSolgtFor As Date
        Property KjopSolgtFor As Date
            Get
                Return _KjopSolgtFor
            End Get
            Set(ByVal value As Date)
                _KjopSolgtFor = value
            End Set
        End Property

        Private _SortFelt1 As String
        Property SortFelt1 As String
            Get
                Return _SortFelt1
            End Get
            Set(ByVal value As String)
                _SortFelt1 = value
            End Set
        End Property

        Private _SortFelt2 As String
        Property SortFelt2 As String
            Get
                Return _SortFelt2
            End Get
            Set(ByVal value As String)
                _SortFelt2 = value
            End Set
        End Property

        Private _SortFelt3 As String
        Property SortFelt3 As String
            Get
                Return _SortFelt3
            End Get
            Set(ByVal value As String)
                _SortFelt3 = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' One row of the stock list. Beholdning, Salgspris and Kostpris are Doubles converted from
    ''' reader values, while the date and code columns stay strings as the query returns them.
    ''' </summary>
    Public Class BeholdningslisteLinje
        Private _Varenr As String
        Property Varenr As String
            Get
                Return _Varenr
            End Get
            Set(ByVal value As String)
                _Varenr = value
            End Set
        End Property

        Private _Tekst As String
        Property Tekst As String
            Get
                Return _Tekst
            End Get
            Set(ByVal value As String)
                _Tekst = value
            End Set
        End Property

        Private _Beholdning As Double
        Property Beholdning As Double
            Get
                Return _Beholdning
            End Get
            Set(ByVal value As Double)
                _Beholdning = value
            End Set
        End Property

        Private _Merke As String
        Property Merke As String
            Get
                Return _Merke
            End Get
            Set(ByVal value As String)
                _Merke = value
            End Set
        End Property

        Private _Lagernr As String
        Property Lagernr As String
            Get
                Return _Lagernr
            End Get
            Set(ByVal value As String)
                _Lagernr = value
            End Set
        End Property

        Private _Lagerplass As String
        Property Lagerplass As String
            Get
                Return _Lagerplass
            End Get
            Set(ByVal value As String)
                _Lagerplass = value
            End Set
        End Property

        Private _Salgspris As Double
        Property Salgspris As Double
            Get
                Return _Salgspris
            End Get
            Set(ByVal value As Double)
                _Salgspris = value
            End Set
        End Property

        Private _Kostpris As Double
        Property Kostpris As Double
            Get
                Return _Kostpris
            End Get
            Set(ByVal value As Double)
                _Kostpris = value
            End Set
        End Property

        Private _Telledato As String
        Property Telledato As String
            Get
                Return _Telledato
            End Get
            Set(ByVal value As String)
                _Telledato = value
            End Set
        End Property

        Private _Prognosekode As String
        Property Prognosekode As String
            Get
                Return _Prognosekode
            End Get
            Set(ByVal value As String)
                _Prognosekode = value
            End Set
        End Property

        Private _Bevegelsedato As String
        Property Bevegelsedato As String
            Get
                Return _Bevegelsedato
            End Get
            Set(ByVal value As String)
                _Bevegelsedato = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' One row of the dlp024R sales history, filled by column position; only Timestamp is numeric.
    ''' </summary>
    Public Class SalgshistorikkLinje
        Private _Varenr As String
        Property Varenr As String
            Get
                Return _Varenr
            End Get
            Set(ByVal value As String)
                _Varenr = value
            End Set
        End Property

        Private _Dato As String
        Property Dato As String
            Get
                Return _Dato
            End Get
            Set(ByVal value As String)
                _Dato = value
            End Set
        End Property

        Private _Kundenr As String
        Property Kundenr As String
            Get
                Return _Kundenr
            End Get
            Set(ByVal value As String)
                _Kundenr = value
            End Set
        End Property

        Private _Kundenavn As String
        Property Kundenavn As String
            Get
                Return _Kundenavn
            End Get
            Set(ByVal value As String)
                _Kundenavn = value
            End Set
        End Property

        Private _Antall As String
        Property Antall As String
            Get
                Return _Antall
            End Get
            Set(ByVal value As String)
                _Antall = value
            End Set
        End Property

        Private _Ordrenr As String
        Property Ordrenr As String
            Get
                Return _Ordrenr
            End Get
            Set(ByVal value As String)
                _Ordrenr = value
            End Set
        End Property

        Private _Fakturanr As String
        Property Fakturanr As String
            Get
                Return _Fakturanr
            End Get
            Set(ByVal value As String)
                _Fakturanr = value
            End Set
        End Property

        Private _Delsystem As String
        Property Delsystem As String
            Get
                Return _Delsystem
            End Get
            Set(ByVal value As String)
                _Delsystem = value
            End Set
        End Property

        Private _Utmeldtkode As String
        Property Utmeldtkode As String
            Get
                Return _Utmeldtkode
            End Get
            Set(ByVal value As String)
                _Utmeldtkode = value
            End Set
        End Property

        ''' <summary>
        ''' Converted with CInt from the trimmed tenth column. A value that is not a whole number,
        ''' or that lies outside the Integer range, makes HentSalgshistorikk throw for the whole
        ''' call rather than skip the row.
        ''' </summary>
        Private _Timestamp As Integer
        Property Timestamp As Integer
            Get
                Return _Timestamp
            End Get
            Set(ByVal value As Integer)
                _Timestamp = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Returns stock rows joined with part data. Without a filter it runs a fixed query for stock
    ''' above zero in store 1. With a filter it builds the WHERE clause piece by piece, placing
    ''' store numbers and minimum stock into the text and passing brand, locations and date as
    ''' positional markers. Both paths leave out rows whose lkodfv is 'U' and order by brand code,
    ''' and the result is an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Shared Function HentBeholdningsliste(ByVal server As Iseries.Server, Optional ByVal valg As BeholdningslisteValg = Nothing) As List(Of BeholdningslisteLinje)
        Dim Retur As New List(Of BeholdningslisteLinje)()
        Dim DR As iDB2DataReader
        Dim VarelagerTable, varerTable As String
        ' Each table name is the library path, the table name and a trailing double-quote
        ' character. VEAN and VARM are built the same way further down, so every query here
        ' depends on the form of SystemSettings.LibPath.
        VarelagerTable = SystemSettings.LibPath + ".LAGER" + """"
        varerTable = SystemSettings.LibPath + ".VARE" + """"

        Using CMD = New iDB2Command
            ' Gives the query 90 seconds before the provider raises a timeout; the unfiltered path
            ' and wide filters read across the whole join.
            CMD.CommandTimeout = 90
            Dim cmdText As String = ""
            If valg Is Nothing Then
                ' The right join keeps VARE rows that have no LAGER row, but the conditions on
                ' lbehfv and llnrfv then drop them, because comparisons with null are never true.
                cmdText = "select lvnrfv delenr, llnrfv lagernr, lbehfv beholdning, lkstfv kostpris, llplfv lokalisering, lsodfv telledato, lprgfv prognosekode,  " & _
                        " lsbdfv bevdato, vtxtff deletekst, vsprff salgspris, vmrkff merkekode from " & VarelagerTable & " right join " & _
                        varerTable & " on vvnrff=lvnrfv  where lbehfv > 0 and llnrfv = 1 and lkodfv <> 'U' order by vmrkff"
            Else
                Dim lagernr, lagernrTil, lokaliseringFra, lokaliseringTil As String
                Dim minbeholdning As String
                ' kjopdato is built as the year followed by a two-digit month and a two-digit day.
                ' It is built even for an unset date: Date.MinValue gives "1" + "01" + "01" =
                ' "10101", but in that case the date condition further down is skipped.
                Dim kjopdato As String = valg.KjopSolgtFor.Year
                ' Pads the month to two digits, so month 4 becomes "04" while month 11 stays "11";
                ' the day is padded the same way below.
                If valg.KjopSolgtFor.Month.ToString.Length = 1 Then
                    kjopdato += "0" & valg.KjopSolgtFor.Month.ToString
                Else
                    kjopdato += valg.KjopSolgtFor.Month.ToString
                End If
                If valg.KjopSolgtFor.Day.ToString.Length = 1 Then
                    kjopdato += "0" & valg.KjopSolgtFor.Day.ToString
                Else
                    kjopdato += valg.KjopSolgtFor.Day.ToString
                End If
                ' The Decimal becomes a string in the current culture, so under a comma-decimal
                ' culture 2.5 reads "2,5" and the Replace turns it into "2.5" for the SQL text.
                ' The value is placed inside quotes in the WHERE clause, so the database compares
                ' lbehfv with a character literal.
                minbeholdning = valg.MinBeh
                minbeholdning = minbeholdning.Replace(",", ".")
                If minbeholdning = "" Then
                    minbeholdning = "0"
                End If
                ' Trimming here means location bounds made only of spaces count as empty and add
                ' no condition.
                lokaliseringFra = valg.LokaliseringFra.Trim
                lokaliseringTil = valg.LokaliseringTil.Trim
                lagernr = valg.Lagernr
                lagernrTil = valg.LagernrTil
                cmdText = "select lvnrfv delenr, llnrfv lagernr, lbehfv beholdning, lkstfv kostpris, llplfv lokalisering, lsodfv telledato, lprgfv prognosekode,   "
                cmdText &= "lsbdfv bevdato, vtxtff deletekst, vsprff salgspris, vmrkff merkekode from " & VarelagerTable
                cmdText &= " right join " & varerTable & " on vvnrff=lvnrfv "
                ' The brand test goes into the ON clause rather than the WHERE clause. VARE rows
                ' of other brands then find no LAGER match, and their null stock columns fail the
                ' lbehfv condition, so in effect only the chosen brand remains.
                If valg.Merke <> "" Then
                    cmdText &= " and vmrkff=? "
                    CMD.Parameters.AddWithValue("merke", valg.Merke)
                End If
                cmdText &= " where "
                ' The filtered query always carries this stock condition, which lets every later
                ' condition begin with "and". With MinBeh left at 0, rows with zero stock are
                ' kept, whereas the unfiltered query needs stock above zero.
                cmdText &= "lbehfv >= '" & minbeholdning & "' "
                ' When only one store bound is set, the query tests equality with that bound. CInt
                ' throws on text that is not a whole number before anything is sent.
                If lagernr <> "" And lagernrTil = "" Then
                    cmdText &= "and llnrfv = " & CInt(lagernr) & " "
                ElseIf lagernr = "" And lagernrTil <> "" Then
                    cmdText &= "and llnrfv = " & CInt(lagernrTil) & " "
                ElseIf lagernr <> "" And lagernrTil <> "" Then
                    ' Both orderings are tested so the range works whichever bound is larger. From
                    ' 5 and to 2 fail the first BETWEEN, since 5 to 2 is empty, but pass the
                    ' second, covering stores 2 through 5.
                    cmdText &= "and ((llnrfv between " & CInt(lagernr) & " and " & CInt(lagernrTil) & ") or (llnrfv between " & CInt(lagernrTil) & " and " & CInt(lagernr) & ")) "
                End If
                If lokaliseringFra <> "" And lokaliseringTil <> "" Then
                    ' The markers are positional, so the values below are added in the order the
                    ' markers appear in the text: from and to for the first BETWEEN, then to and
                    ' from for the reversed one, then the LIKE that takes in every location that
                    ' begins with the to value. Reordering either the SQL or the AddWithValue
                    ' calls pairs the wrong bounds without any error. The Merke parameter, when
                    ' present, is added earlier because its marker comes earlier in the text.
                    cmdText &= "and ((UPPER(llplfv) between ? and ?) or (UPPER(llplfv) between ? and ?) or UPPER(llplfv) like ?) "
                    CMD.Parameters.AddWithValue("lokfra1", lokaliseringFra.ToUpper)
                    CMD.Parameters.AddWithValue("loktil1", lokaliseringTil.ToUpper)
                    CMD.Parameters.AddWithValue("loktil2", lokaliseringTil.ToUpper)
                    CMD.Parameters.AddWithValue("lokfra2", lokaliseringFra.ToUpper)
                    CMD.Parameters.AddWithValue("loktil3", lokaliseringTil.ToUpper & "%")
                ElseIf lokaliseringFra <> "" And lokaliseringTil = "" Then
                    cmdText &= "and UPPER(llplfv) = ? "
                    CMD.Parameters.AddWithValue("lokfra", lokaliseringFra.ToUpper)
                End If
                ' A set KjopSolgtFor keeps the rows last bought or sold before that day.
                If valg.KjopSolgtFor > Date.MinValue Then
                    ' The marker receives the eight-character yyyyMMdd string built above, which
                    ' holds for years 1000 to 9999.
                    cmdText &= "and lsbdfv < ? "
                    CMD.Parameters.AddWithValue("kjopdato", kjopdato)
                End If
                ' The 'U' exclusion and the brand ordering close the text for every combination of
                ' filters set above.
                cmdText &= "and lkodfv <> 'U' order by vmrkff"
            End If

            With CMD
                .CommandText = cmdText
                .Connection = server.Connection
            End With
            ' The reader opens only after the full text and all markers are in place. The number
            ' of added parameters must equal the number of ? markers, and both depend on which
            ' filters were set.
            DR = CMD.ExecuteReader
            While DR.Read
                Dim bl As New BeholdningslisteLinje
                With bl
                    .Varenr = DR.Item("delenr").ToString.Trim
                    .Tekst = DR.Item("deletekst").ToString.Trim
                    .Merke = DR.Item("merkekode").ToString.Trim
                    ' Direct assignment converts the column value to Double implicitly; a null in
                    ' one of these columns raises an InvalidCastException.
                    .Beholdning = DR.Item("beholdning")
                    .Lagernr = DR.Item("lagernr").ToString.Trim
                    .Lagerplass = DR.Item("lokalisering").ToString.Trim
                    .Salgspris = DR.Item("salgspris")
                    .Kostpris = DR.Item("kostpris")
                    ' These three are kept untrimmed, unlike the text columns above, so any
                    ' padding the driver returns stays in the value.
                    .Telledato = DR.Item("telledato").ToString
                    .Prognosekode = DR.Item("prognosekode").ToString
                    .Bevegelsedato = DR.Item("bevdato").ToString
                End With
                Retur.Add(bl)
            End While
            ' The reader is closed before the Using disposes the command; the filled list is
            ' returned after the block.
            DR.Close()
            DR = Nothing
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Calls dlp024R with part number, customer number, a slettedemed flag of "1" and code "01",
    ''' then reads its result set. Columns are taken by position 0 to 9, so the procedure's column
    ''' order must match the assignments below; all but the last are stored as trimmed strings.
    ''' </summary>
    Public Shared Function HentSalgshistorikk(ByVal delenr As String, ByVal kundenr As String, ByVal server As Iseries.Server) As List(Of SalgshistorikkLinje)
        Dim Retur As New List(Of SalgshistorikkLinje)()
        Dim DR As iDB2DataReader
        Dim Pvarenr, Pkundenr As iDB2Parameter
        Dim Pslettedemed, Pkode As iDB2Parameter

        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp024R(?,?,?,?)"
                Pvarenr = New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                Pvarenr.Direction = ParameterDirection.InputOutput
                Pvarenr.Value = delenr
                Pkundenr = New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
                Pkundenr.Direction = ParameterDirection.InputOutput
                Pkundenr.Value = kundenr
                Pslettedemed = New iDB2Parameter("slettedemed", iDB2DbType.iDB2Char)
                Pslettedemed.Direction = ParameterDirection.InputOutput
                Pslettedemed.Value = "1"
                Pkode = New iDB2Parameter("kode", iDB2DbType.iDB2Char)
                Pkode.Direction = ParameterDirection.InputOutput
                Pkode.Value = "01"
                .Parameters.Add(Pvarenr)
                .Parameters.Add(Pkundenr)
                .Parameters.Add(Pslettedemed)
                .Parameters.Add(Pkode)
                ' The connection is attached after the parameters; it only has to be present
                ' before ExecuteReader.
                .Connection = server.Connection
            End With

            DR = CMD.ExecuteReader()
            While DR.Read
                Dim shl As New SalgshistorikkLinje
                With shl
                    .Varenr = DR.Item(0).ToString.Trim
                    .Dato = DR.Item(1).ToString.Trim
                    .Kundenr = DR.Item(2).ToString.Trim
                    .Kundenavn = DR.Item(3).ToString.Trim
                    .Antall = DR.Item(4).ToString.Trim
                    .Ordrenr = DR.Item(5).ToString.Trim
                    .Fakturanr = DR.Item(6).ToString.Trim
                    .Delsystem = DR.Item(7).ToString.Trim
                    .Utmeldtkode = DR.Item(8).ToString.Trim
                    .Timestamp = CInt(DR.Item(9).ToString.Trim)
                End With
                Retur.Add(shl)
            End While
            DR.Close()
            DR = Nothing
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Looks up the part number registered for an EAN in VEAN and returns it, or an empty string
    ''' when no row matches. A Nothing EAN is sent as an empty string. When several rows share the
    ''' EAN, the first row the database returns wins, because there is no ORDER BY.
    ''' </summary>
    Public Shared Function SjekEAN(ean As String, server As Iseries.Server) As String
        Dim Retur As String = ""
        Dim veanTable As String
        veanTable = SystemSettings.LibPath + ".VEAN" + """"
        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            With CMD
                .CommandText = "select cvnrff from " & veanTable & " where ceanff=?"
                .Parameters.AddWithValue("ceanff", If(ean, ""))
                Dim DR As iDB2DataReader = CMD.ExecuteReader
                If DR.Read Then
                    ' The column is assigned to a String through implicit conversion and is not
                    ' trimmed, unlike most reads in this class.
                    Retur = DR.Item("cvnrff")
                End If
                DR.Close()
                DR = Nothing
            End With
        End Using
        Return Retur
    End Function

    ''' <summary>
    ''' Reverse of SjekEAN: returns the first EAN found for a part number, or an empty string when
    ''' there is none.
    ''' </summary>
    Public Shared Function EAN(varenr As String, server As Iseries.Server) As String
        Dim Retur As String = ""
        Dim veanTable As String
        veanTable = SystemSettings.LibPath + ".VEAN" + """"
        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            With CMD
                .CommandText = "select ceanff from " & veanTable & " where cvnrff=?"
                .Parameters.AddWithValue("cvnrff", If(varenr, ""))
                Dim DR As iDB2DataReader = CMD.ExecuteReader
                If DR.Read Then
                    Retur = DR.Item("ceanff")
                End If
                DR.Close()
                DR = Nothing
            End With
        End Using
        Return Retur
    End Function

    ''' <summary>
    ''' Same lookup as the shared EAN, keyed on this part's Partnr, with Nothing sent as an empty
    ''' string.
    ''' </summary>
    Public Function EAN(server As Iseries.Server) As String
        Dim Retur As String = ""
        Dim veanTable As String
        veanTable = SystemSettings.LibPath + ".VEAN" + """"
        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            With CMD
                .CommandText = "select ceanff from " & veanTable & " where cvnrff=?"
                .Parameters.AddWithValue("cvnrff", If(Me.Partnr, ""))
                Dim DR As iDB2DataReader = CMD.ExecuteReader
                If DR.Read Then
                    Retur = DR.Item("ceanff")
                End If
                DR.Close()
                DR = Nothing
            End With
        End Using
        Return Retur
    End Function

    ''' <summary>
    ''' Sets the EAN for this part. It reads the part's current EAN, then either updates that row or
    ''' inserts a new one. The update matches both the part number and the old EAN, so when VEAN
    ''' holds several EANs for the part, only the one read first is replaced; the shared overload
    ''' below instead updates every row for the part.
    ''' </summary>
    Public Sub OppdaterEAN(ean As String, server As Iseries.Server)
        Dim veanTable As String
        veanTable = SystemSettings.LibPath + ".VEAN" + """"
        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            Dim sql, sqlUpdate As String
            Dim exists As Boolean
            Dim oldEan As String = ""
            sqlUpdate = ""
            ' Both write statements take the new EAN first and the part number second, so the
            ' parameters added after the lookup serve either statement.
            sql = "insert into " & veanTable & " (ceanff,cvnrff) values (?,?)"
            With CMD
                .CommandText = "select ceanff from " & veanTable & " where cvnrff=?"
                .Parameters.AddWithValue("cvnrff", If(Me.Partnr, ""))
                Dim DR As iDB2DataReader = .ExecuteReader
                exists = False
                If DR.Read Then
                    exists = True
                    oldEan = DR.Item("ceanff").ToString
                    sqlUpdate = "update " & veanTable & " set ceanff=? where cvnrff=? and ceanff=?"
                End If
                DR.Close()
                DR = Nothing
            End With
            ' Clearing drops the lookup's part-number parameter. Without it, the statements below
            ' would see an extra leading value and every marker would be paired with the wrong
            ' value.
            CMD.Parameters.Clear()
            CMD.Parameters.AddWithValue("ceanff", If(ean, ""))
            CMD.Parameters.AddWithValue("cvnrff", If(Me.Partnr, ""))
            If exists Then
                CMD.CommandText = sqlUpdate
                ' The third value fills the ceanff=? marker in the update's WHERE clause, so the
                ' row found by the lookup is the one changed; the insert path never adds it.
                CMD.Parameters.AddWithValue("oldceanff", oldEan)
                CMD.ExecuteNonQuery()
            Else
                CMD.CommandText = sql
                CMD.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Sets the EAN for any part number. The update matches on part number alone, so every VEAN row
    ''' for the part gets the new EAN, and a row is inserted when none exists. The existence check
    ''' and the write run as separate statements on the same command.
    ''' </summary>
    Public Shared Sub OppdaterEAN(varenr As String, ean As String, server As Iseries.Server)
        Dim veanTable As String
        veanTable = SystemSettings.LibPath + ".VEAN" + """"
        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            Dim sql, sqlUpdate As String
            Dim exists As Boolean
            sqlUpdate = "update " & veanTable & " set ceanff=? where cvnrff=?"
            sql = "insert into " & veanTable & " (ceanff,cvnrff) values (?,?)"
            With CMD
                .CommandText = "select ceanff from " & veanTable & " where cvnrff=?"
                .Parameters.AddWithValue("cvnrff", If(varenr, ""))
                Dim DR As iDB2DataReader = .ExecuteReader
                exists = False
                If DR.Read Then
                    exists = True
                End If
                DR.Close()
                DR = Nothing
            End With
            ' Clearing and then adding the EAN before the part number matches the marker order of
            ' both the update and the insert text.
            CMD.Parameters.Clear()
            CMD.Parameters.AddWithValue("ceanff", If(ean, ""))
            CMD.Parameters.AddWithValue("cvnrff", If(varenr, ""))
            If exists Then
                CMD.CommandText = sqlUpdate
                CMD.ExecuteNonQuery()
            Else
                CMD.CommandText = sql
                CMD.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Calls dlp206R with only the part number, the store number and the code "23" set; the other
    ''' 32 slots go out as the empty strings GetPartProps gives them. The method returns the trimmed
    ''' content of the code slot after the call and leaves this object's fields unchanged.
    ''' </summary>
    Public Function Delete(server As Iseries.Server) As String
        Dim returnCode As String = ""

        Using CMD = New iDB2Command
            With CMD
                .Connection = server.Connection
                .CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim partProp As iDB2Parameter
                ' The slots are addressed by zero-based index below. Index 23 is field 24
                ' (lagernr) and index 34 is field 35 (returkode) in the table listed in
                ' GetPartProps.
                For Each partProp In GetPartProps()
                    .Parameters.Add(partProp)
                Next
                .Parameters(0).Value = Me.Partnr 'delenr
                .Parameters(23).Value = Me.Storenr 'lagernr
                .Parameters(34).Value = "23" 'returkode
                .ExecuteNonQuery()
                returnCode = .Parameters(34).Value.ToString.Trim
            End With
        End Using

        Return returnCode
    End Function

    ''' <summary>
    ''' A package part and the parts it contains. DelepakkeListe fills Delepakkenr and Deler, while
    ''' HentDelepakke fills only Deler and leaves Delepakkenr at its empty default.
    ''' </summary>
    Public Class Delepakke
        ''' <summary>
        ''' One component line with every value as a string. DelepakkeListe fills only Varenr,
        ''' Varetekst, Sekvens and Antall and leaves the stock fields Nothing.
        ''' </summary>
        Public Class Del
            Private _Varenr As String
            Property Varenr As String
                Get
                    Return _Varenr
                End Get
                Set(ByVal value As String)
                    _Varenr = value
                End Set
            End Property

            Private _Lagerplass As String
            Property Lagerplass As String
                Get
                    Return _Lagerplass
                End Get
                Set(ByVal value As String)
                    _Lagerplass = value
                End Set
            End Property

            Private _Beholdning As String
            Property Beholdning As String
                Get
                    Return _Beholdning
                End Get
                Set(ByVal value As String)
                    _Beholdning = value
                End Set
            End Property

            Private _Lager As String
            Property Lager As String
                Get
                    Return _Lager
                End Get
                Set(ByVal value As String)
                    _Lager = value
                End Set
            End Property

            Private _Varetekst As String
            Property Varetekst As String
                Get
                    Return _Varetekst
                End Get
                Set(ByVal value As String)
                    _Varetekst = value
                End Set
            End Property

            Private _Antall As String
            Property Antall As String
                Get
                    Return _Antall
                End Get
                Set(ByVal value As String)
                    _Antall = value
                End Set
            End Property

            Private _Sekvens As String
            Property Sekvens As String
                Get
                    Return _Sekvens
                End Get
                Set(ByVal value As String)
                    _Sekvens = value
                End Set
            End Property


        End Class

        Private _Delepakkenr As String = ""
        Property Delepakkenr As String
            Get
                Return _Delepakkenr
            End Get
            Set(ByVal value As String)
                _Delepakkenr = value
            End Set
        End Property

        ''' <summary>
        ''' The list is created with the object, so the readers and callers can Add to it at once;
        ''' the setter replaces the list rather than copying into it.
        ''' </summary>
        Private _Deler As New List(Of Del)
        Property Deler As List(Of Del)
            Get
                Return _Deler
            End Get
            Set(ByVal value As List(Of Del))
                _Deler = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Reads all package lines from VARM except those with mkodfv 'U' and groups them into one
    ''' Delepakke per package number. Each row is compared with the one before it, so grouping
    ''' relies on the ORDER BY mfvnfv: rows A/1, A/2, B/1 give package A with two lines and package
    ''' B with one. Without that order, one package number could appear as several separate
    ''' packages. Within a package, lines keep their mseqfv order.
    ''' </summary>
    Public Shared Function DelepakkeListe(server As Iseries.Server) As List(Of Delepakke)
        Dim Retur As New List(Of Delepakke)
        Dim P As Delepakke
        Dim DR As iDB2DataReader
        Dim lastDelepakkeNr As String

        Using CMD = New iDB2Command
            With CMD
                .Connection = server.Connection
                .CommandText = "select mkodfv kode, mfvnfv delepakkenr, mseqfv sekvens, mtvnfv varenr, mantfv antall from " & SystemSettings.LibPath & ".VARM" & """" & " where mkodfv <> 'U' order by mfvnfv,mseqfv "
                DR = CMD.ExecuteReader
                lastDelepakkeNr = ""
                ' This first holder is not added to the result; each new package number creates
                ' and adds its own instance.
                P = New Delepakke
                While DR.Read
                    ' Trimmed numbers are compared, so numbers that differ only in padding fall
                    ' into the same package.
                    If lastDelepakkeNr <> DR.Item("delepakkenr").ToString.Trim Then
                        lastDelepakkeNr = DR.Item("delepakkenr").ToString.Trim
                        P = New Delepakke
                        P.Delepakkenr = lastDelepakkeNr
                        Retur.Add(P)
                    End If
                    Dim d As New Delepakke.Del
                    With d
                        .Varenr = DR.Item("varenr").ToString.Trim
                        .Varetekst = ""
                        ' Sekvens and Antall take the column values through implicit conversion to
                        ' String and are not trimmed, unlike Varenr.
                        .Sekvens = DR.Item("sekvens")
                        .Antall = DR.Item("antall")
                    End With
                    P.Deler.Add(d)
                End While
                DR.Close()
                DR = Nothing
            End With

        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Adds a part with a quantity to a package through dlp264R and returns the trimmed code the
    ''' procedure leaves in the last slot, which is seeded with "21". Sekvens defaults to an empty
    ''' string, and every value, including the quantity, is sent as CHAR text.
    ''' </summary>
    Public Shared Function LeggTilDelepakke(pakkedelenr As String, delenr As String, antall As String, server As Iseries.Server, Optional sekvens As String = "") As String
        Dim Retur As String = ""

        Using CMD = New iDB2Command
            CMD.Connection = server.Connection
            CMD.CommandText = "call ixneRa.dlp264R(?,?,?,?,?)"
            Dim parPakkeNr As New iDB2Parameter("delenummer_fra", iDB2DbType.iDB2Char)
            parPakkeNr.Direction = Data.ParameterDirection.InputOutput
            parPakkeNr.Value = pakkedelenr
            Dim parSeq As New iDB2Parameter("sekvens_fra", iDB2DbType.iDB2Char)
            parSeq.Direction = Data.ParameterDirection.InputOutput
            parSeq.Value = sekvens
            Dim parDelenr As New iDB2Parameter("delenummer_til", iDB2DbType.iDB2Char)
            parDelenr.Direction = Data.ParameterDirection.InputOutput
            parDelenr.Value = delenr
            Dim parAntall As New iDB2Parameter("antall_delenummer_til", iDB2DbType.iDB2Char)
            parAntall.Direction = Data.ParameterDirection.InputOutput
            parAntall.Value = antall
            Dim parRetur As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            parRetur.Direction = Data.ParameterDirection.InputOutput
            parRetur.Value = "21"
            With CMD.Parameters
                .Add(parPakkeNr)
                .Add(parSeq)
                .Add(parDelenr)
                .Add(parAntall)
                .Add(parRetur)
            End With
            CMD.ExecuteNonQuery()
            Retur = parRetur.Value.ToString.Trim
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Lists the components of one part number through dlp028R and reads its result set by column
    ''' name into Del lines, trimming every value. When the procedure returns no rows, the Deler
    ''' list stays empty.
    ''' </summary>
    Public Shared Function HentDelepakke(partnr As String, server As Iseries.Server) As Delepakke
        Dim Retur As New Delepakke

        Using cmd = New iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp028R(?)"
            Dim delenr As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
            delenr.Direction = Data.ParameterDirection.InputOutput
            delenr.Value = partnr
            cmd.Parameters.Add(delenr)
            Dim DR As iDB2DataReader = cmd.ExecuteReader
            While DR.Read
                Dim d As New Delepakke.Del
                With d
                    .Varenr = DR.Item("VARENR").ToString.Trim
                    .Lagerplass = DR.Item("LAGERPLASS").ToString.Trim
                    .Beholdning = DR.Item("BEHOLDNING").ToString.Trim
                    .Lager = DR.Item("LAGER").ToString.Trim
                    .Varetekst = DR.Item("VARETEKST").ToString.Trim
                    .Antall = DR.Item("ANTALL").ToString.Trim
                    .Sekvens = DR.Item("SEKVENS").ToString.Trim
                End With
                Retur.Deler.Add(d)
            End While
            DR.Close()
            DR = Nothing
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Referral line with public fields rather than properties, filled by HentHenvisningsliste from
    ''' column positions 0 to 4 in the order declared here.
    ''' </summary>
    Public Class Henvisningsdel
        Public Varenr As String
        Public Lagerplass As String
        Public Beholdning As String
        Public Lager As String
        Public Text As String
    End Class

    ''' <summary>
    ''' Calls dlp020R with one part number and turns each result row into a Henvisningsdel, reading
    ''' the columns by position and trimming each value; an empty list means the procedure returned
    ''' no rows.
    ''' </summary>
    Public Shared Function HentHenvisningsliste(delenr As String, server As Iseries.Server) As List(Of Henvisningsdel)
        Dim Retur As New List(Of Henvisningsdel)()
        Dim DR As iDB2DataReader

        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp020R(?)"
                .Connection = server.Connection
                Dim Psok As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
                Psok.Direction = ParameterDirection.InputOutput
                Psok.Value = delenr
                .Parameters.Add(Psok)
                DR = CMD.ExecuteReader
                While DR.Read
                    Dim dh As New Henvisningsdel
                    With dh
                        .Varenr = DR.Item(0).ToString.Trim
                        .Lagerplass = DR.Item(1).ToString.Trim
                        .Beholdning = DR.Item(2).ToString.Trim
                        .Lager = DR.Item(3).ToString.Trim
                        .Text = DR.Item(4).ToString.Trim
                    End With
                    Retur.Add(dh)
                End While
                DR.Close()
                DR = Nothing
            End With
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Calls dlp222R with a part number and a quantity and copies all twelve InputOutput slots into
    ''' a HenvisningsInfo: the part's own slots first, then the henv1 and henv2 slots, then the
    ''' return code. Values are copied untrimmed, as the procedure leaves them, and that includes
    ''' the part number and quantity it was given, so callers see any change the procedure makes to
    ''' those.
    ''' </summary>
    Public Shared Function HentHenvisningsInfo(partnr As String, amount As String, server As Iseries.Server) As HenvisningsInfo
        Dim Retur As New HenvisningsInfo
        Dim P_varenr, P_tekst, P_lagernr, P_antall, P_dispant As iDB2Parameter
        Dim P_henv1, P_henv1tekst, P_henv1lagernr, P_henv1dispant As iDB2Parameter
        Dim P_henv2, P_henv2tekst As iDB2Parameter
        Dim P_retur As iDB2Parameter

        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp222R(?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
            End With
            P_varenr = New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
            P_varenr.Direction = ParameterDirection.InputOutput
            P_varenr.Value = partnr
            P_tekst = New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
            P_tekst.Direction = ParameterDirection.InputOutput
            P_tekst.Value = ""
            P_lagernr = New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            P_lagernr.Direction = ParameterDirection.InputOutput
            P_lagernr.Value = ""
            P_antall = New iDB2Parameter("antall", iDB2DbType.iDB2Char)
            P_antall.Direction = ParameterDirection.InputOutput
            P_antall.Value = amount
            P_dispant = New iDB2Parameter("dispant", iDB2DbType.iDB2Char)
            P_dispant.Direction = ParameterDirection.InputOutput
            P_dispant.Value = ""
            P_henv1 = New iDB2Parameter("henv1", iDB2DbType.iDB2Char)
            P_henv1.Direction = ParameterDirection.InputOutput
            P_henv1.Value = ""
            P_henv1tekst = New iDB2Parameter("henv1tekst", iDB2DbType.iDB2Char)
            P_henv1tekst.Direction = ParameterDirection.InputOutput
            P_henv1tekst.Value = ""
            P_henv1lagernr = New iDB2Parameter("henv1lagernr", iDB2DbType.iDB2Char)
            P_henv1lagernr.Direction = ParameterDirection.InputOutput
            P_henv1lagernr.Value = ""
            P_henv1dispant = New iDB2Parameter("henv1dispant", iDB2DbType.iDB2Char)
            P_henv1dispant.Direction = ParameterDirection.InputOutput
            P_henv1dispant.Value = ""
            P_henv2 = New iDB2Parameter("henv2", iDB2DbType.iDB2Char)
            P_henv2.Direction = ParameterDirection.InputOutput
            P_henv2.Value = ""
            P_henv2tekst = New iDB2Parameter("henv2tekst", iDB2DbType.iDB2Char)
            P_henv2tekst.Direction = ParameterDirection.InputOutput
            P_henv2tekst.Value = ""
            P_retur = New iDB2Parameter("retur", iDB2DbType.iDB2Char)
            P_retur.Direction = ParameterDirection.InputOutput
            P_retur.Value = "01"
            ' The Add order sets the marker positions. The procedure receives values by position,
            ' so a parameter inserted in the middle shifts every later slot.
            With CMD.Parameters
                .Add(P_varenr)
                .Add(P_tekst)
                .Add(P_lagernr)
                .Add(P_antall)
                .Add(P_dispant)
                .Add(P_henv1)
                .Add(P_henv1tekst)
                .Add(P_henv1lagernr)
                .Add(P_henv1dispant)
                .Add(P_henv2)
                .Add(P_henv2tekst)
                .Add(P_retur)
            End With
            CMD.ExecuteNonQuery()
            With Retur
                .Varenr = P_varenr.Value.ToString
                .Tekst = P_tekst.Value.ToString
                .Antall = P_antall.Value.ToString
                .Lagernr = P_lagernr.Value.ToString
                .DispAntall = P_dispant.Value.ToString
                .Henvisning1 = P_henv1.Value.ToString
                .Henvisning1Tekst = P_henv1tekst.Value.ToString
                .Henvisning1Lagernr = P_henv1lagernr.Value.ToString
                .Henvisning1DispAntall = P_henv1dispant.Value.ToString
                .Henvisning2 = P_henv2.Value.ToString
                .Henvisning2Tekst = P_henv2tekst.Value.ToString
                ' P_retur started as "01"; whatever the procedure leaves there is passed on for
                ' the caller to test.
                .Retur = P_retur.Value.ToString
            End With
        End Using

        Return Retur
    End Function


    ''' <summary>
    ''' Builds the 35 InputOutput CHAR parameters of dlp206R, each starting as an empty string, in
    ''' the order of the field table above. Every call makes a new list with new parameter objects,
    ''' so one command's output values never reach another command. Callers set values by zero-based
    ''' index, which is one less than the field number in the table.
    ''' </summary>
    Private Shared Function GetPartProps() As List(Of iDB2Parameter)
        Dim Retur As New List(Of iDB2Parameter)
        'Felt Tekstnavn Type Felttype Intern len. Ekstern len.
        '1 delenr         CHAR      I/UPDATE      7           7 Dokgr. 254.5.99
        'dlp206R
        '1 	delenr 			CHAR 	I/UPDATE 		7 		7 
        '2 	tekst 			CHAR 	I/UPDATE 		36 		40 
        '3 	enhet 			CHAR 	I/UPDATE 		5 		6 
        '4 	merkekode 		CHAR 	I/UPDATE 		5 		4 
        '5 	nettopris 		CHAR 	I/UPDATE 		9 		10 
        '6 	veilpris 		CHAR 	I/UPDATE 		9 		10 
        '7 	salgspris 		CHAR 	I/UPDATE 		9 		10 
        '8 	prisendringsdato 	CHAR 	I/UPDATE 		6 		6 yymmdd
        '9 	miljoavgkode 		CHAR 	I/UPDATE 		1 		1 
        '10 	miljoavgsystem 		CHAR 	I/UPDATE 		6 		8 
        '11 	produktgruppe 		CHAR 	I/UPDATE 		4 		4 
        '12 	reserveutstyrskode 	CHAR 	I/UPDATE 		1 		1 
        '13 	kampanjekode 		CHAR 	I/UPDATE 		5 		5 
        '14 	maksrabatt 		CHAR 	I/UPDATE 		2 		2 
        '15 	gruppenr 		CHAR 	I/UPDATE 		4 		4 
        '16 	rabattkode 		CHAR 	I/UPDATE 		1 		1 
        '17 	minstemengde 		CHAR 	I/UPDATE 		3 		3 0-999
        '18 	omsetningsgruppe 	CHAR 	I/UPDATE 		2 		2 
        '19 	erstatningstype 	CHAR 	I/UPDATE 		1 		1 1-3
        '20 	salgskanaldeleordreeks 	CHAR 	I/UPDATE 		1 		1 0-1
        '21 	salgskanaldeleordreint 	CHAR 	I/UPDATE 		1 		1 0-1
        '22 	salgskanalverkstedordreeks 	CHAR 	I/UPDATE 	1 	1 0-1
        '23 	salgskanalverkstedordreint 	CHAR 	I/UPDATE 	1 	1 0-1
        '24 	lagernr 		CHAR 	I/UPDATE 		2 	2 
        '25 	lagerplass 		CHAR 	I/UPDATE 		2 	10 
        '26 	levkundenr 		CHAR 	I/UPDATE 		7 	8 Dokgr.204.3.00
        '27 	sistefakturanr 		CHAR 	I/UPDATE 		7 	8 Dok.gr.254.5-99
        '28 	bestillingskode 	CHAR 	I/UPDATE 		1 	1 Doks. 301.59.01
        '29 	prognosetype 		CHAR 	I/UPDATE 		2 	2 Dokgr.208.01
        '30 	servicedelkode 		CHAR 	I/UPDATE 		1 	1 Dokgr. 209.1.01
        '31 	kostpris 		CHAR 	I/UPDATE 		9 	11 Dokgr. 260.60.01
        '32 	hastepunkt 		CHAR 	I/UPDATE 		3 	3 dokgr. 208.10.97
        '33 	bestllingspunkt 	CHAR 	I/UPDATE 		3 	3 dok.gr. 208.10.97
        '34 	bestillingsantall 	CHAR 	I/UPDATE 		3 	3 dok.gr. 208.10.97
        '35 	returkode 		CHAR 	I/UPDATE 		2 	2 
        'dlp206R
        Dim delnr As New iDB2Parameter("delenr", iDB2DbType.iDB2Char)
        delnr.Direction = Data.ParameterDirection.InputOutput
        delnr.Value = ""
        Dim tekst As New iDB2Parameter("tekst", iDB2DbType.iDB2Char)
        tekst.Direction = Data.ParameterDirection.InputOutput
        tekst.Value = ""
        Dim enhet As New iDB2Parameter("enhet", iDB2DbType.iDB2Char)
        enhet.Direction = Data.ParameterDirection.InputOutput
        enhet.Value = ""
        Dim merkekode As New iDB2Parameter("merkekode", iDB2DbType.iDB2Char)
        merkekode.Direction = Data.ParameterDirection.InputOutput
        merkekode.Value = ""
        Dim nettopris As New iDB2Parameter("nettopris", iDB2DbType.iDB2Char)
        nettopris.Direction = Data.ParameterDirection.InputOutput
        nettopris.Value = ""
        Dim veilpris As New iDB2Parameter("veilpris", iDB2DbType.iDB2Char)
        veilpris.Direction = Data.ParameterDirection.InputOutput
        veilpris.Value = ""
        Dim salgspris As New iDB2Parameter("salgspris", iDB2DbType.iDB2Char)
        salgspris.Direction = Data.ParameterDirection.InputOutput
        salgspris.Value = ""
        Dim prisendringsdato As New iDB2Parameter("prisendringsdato", iDB2DbType.iDB2Char)
        prisendringsdato.Direction = Data.ParameterDirection.InputOutput
        prisendringsdato.Value = ""
        Dim miljoavgkode As New iDB2Parameter("miljoavgkode", iDB2DbType.iDB2Char)
        miljoavgkode.Direction = Data.ParameterDirection.InputOutput
        miljoavgkode.Value = ""
        Dim miljoavgsystem As New iDB2Parameter("miljoavgsystem", iDB2DbType.iDB2Char)
        miljoavgsystem.Direction = Data.ParameterDirection.InputOutput
        miljoavgsystem.Value = ""
        Dim produktgruppe As New iDB2Parameter("produktgruppe", iDB2DbType.iDB2Char)
        produktgruppe.Direction = Data.ParameterDirection.InputOutput
        produktgruppe.Value = ""
        Dim reserveutstyrskode As New iDB2Parameter("reserveutstyrskode", iDB2DbType.iDB2Char)
        reserveutstyrskode.Direction = Data.ParameterDirection.InputOutput
        reserveutstyrskode.Value = ""
        Dim kampanjekode As New iDB2Parameter("kampanjekode", iDB2DbType.iDB2Char)
        kampanjekode.Direction = Data.ParameterDirection.InputOutput
        kampanjekode.Value = ""
        Dim maksrabatt As New iDB2Parameter("maksrabatt", iDB2DbType.iDB2Char)
        maksrabatt.Direction = Data.ParameterDirection.InputOutput
        maksrabatt.Value = ""
        Dim gruppenr As New iDB2Parameter("gruppenr", iDB2DbType.iDB2Char)
        gruppenr.Direction = Data.ParameterDirection.InputOutput
        gruppenr.Value = ""
        Dim rabattkode As New iDB2Parameter("rabattkode", iDB2DbType.iDB2Char)
        rabattkode.Direction = Data.ParameterDirection.InputOutput
        rabattkode.Value = ""
        Dim minstemengde As New iDB2Parameter("minstemengde", iDB2DbType.iDB2Char)
        minstemengde.Direction = Data.ParameterDirection.InputOutput
        minstemengde.Value = ""
        Dim omsetningsgruppe As New iDB2Parameter("omsetningsgruppe", iDB2DbType.iDB2Char)
        omsetningsgruppe.Direction = Data.ParameterDirection.InputOutput
        omsetningsgruppe.Value = ""
        Dim erstatningstype As New iDB2Parameter("erstatningstype", iDB2DbType.iDB2Char)
        erstatningstype.Direction = Data.ParameterDirection.InputOutput
        erstatningstype.Value = ""
        Dim salgskanaldeleordreeks As New iDB2Parameter("salgskanaldeleordreeks", iDB2DbType.iDB2Char)
        salgskanaldeleordreeks.Direction = Data.ParameterDirection.InputOutput
        salgskanaldeleordreeks.Value = ""
        Dim salgskanaldeleordreint As New iDB2Parameter("salgskanaldeleordreint", iDB2DbType.iDB2Char)
        salgskanaldeleordreint.Direction = Data.ParameterDirection.InputOutput
        salgskanaldeleordreint.Value = ""
        Dim salgskanalverkstedordreeks As New iDB2Parameter("salgskanalverkstedordreeks", iDB2DbType.iDB2Char)
        salgskanalverkstedordreeks.Direction = Data.ParameterDirection.InputOutput
        salgskanalverkstedordreeks.Value = ""
        Dim salgskanalverkstedordreint As New iDB2Parameter("salgskanalverkstedordreint", iDB2DbType.iDB2Char)
        salgskanalverkstedordreint.Direction = Data.ParameterDirection.InputOutput
        salgskanalverkstedordreint.Value = ""
        Dim lagernr As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
        lagernr.Direction = Data.ParameterDirection.InputOutput
        lagernr.Value = ""
        Dim lagerplass As New iDB2Parameter("lagerplass", iDB2DbType.iDB2Char)
        lagerplass.Direction = Data.ParameterDirection.InputOutput
        lagerplass.Value = ""
        Dim levkundenr As New iDB2Parameter("levkundenr", iDB2DbType.iDB2Char)
        levkundenr.Direction = Data.ParameterDirection.InputOutput
        levkundenr.Value = ""
        Dim sistefakturanr As New iDB2Parameter("sistefakturanr", iDB2DbType.iDB2Char)
        sistefakturanr.Direction = Data.ParameterDirection.InputOutput
        sistefakturanr.Value = ""
        Dim bestillingskode As New iDB2Parameter("bestillingskode", iDB2DbType.iDB2Char)
        bestillingskode.Direction = Data.ParameterDirection.InputOutput
        bestillingskode.Value = ""
        Dim prognosetype As New iDB2Parameter("prognosetype", iDB2DbType.iDB2Char)
        prognosetype.Direction = Data.ParameterDirection.InputOutput
        prognosetype.Value = ""
        Dim servicedelkode As New iDB2Parameter("servicedelkode", iDB2DbType.iDB2Char)
        servicedelkode.Direction = Data.ParameterDirection.InputOutput
        servicedelkode.Value = ""
        Dim kostpris As New iDB2Parameter("kostpris", iDB2DbType.iDB2Char)
        kostpris.Direction = Data.ParameterDirection.InputOutput
        kostpris.Value = ""
        Dim hastepunkt As New iDB2Parameter("hastepunkt", iDB2DbType.iDB2Char)
        hastepunkt.Direction = Data.ParameterDirection.InputOutput
        hastepunkt.Value = ""
        Dim bestllingspunkt As New iDB2Parameter("bestllingspunkt", iDB2DbType.iDB2Char)
        bestllingspunkt.Direction = Data.ParameterDirection.InputOutput
        bestllingspunkt.Value = ""
        Dim bestillingsantall As New iDB2Parameter("bestillingsantall", iDB2DbType.iDB2Char)
        bestillingsantall.Direction = Data.ParameterDirection.InputOutput
        bestillingsantall.Value = ""
        Dim returkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
        returkode.Direction = Data.ParameterDirection.InputOutput
        returkode.Value = ""

        ' The Add order is the slot order of the call; GetPart, GetPartLagersporring, Save,
        ' NewPart and Delete all rely on index 0 being delenr, 23 being lagernr and 34 being
        ' returkode.
        Retur.Add(delnr)
        Retur.Add(tekst)
        Retur.Add(enhet)
        Retur.Add(merkekode)
        Retur.Add(nettopris)
        Retur.Add(veilpris)
        Retur.Add(salgspris)
        Retur.Add(prisendringsdato)
        Retur.Add(miljoavgkode)
        Retur.Add(miljoavgsystem)
        Retur.Add(produktgruppe)
        Retur.Add(reserveutstyrskode)
        Retur.Add(kampanjekode)
        Retur.Add(maksrabatt)
        Retur.Add(gruppenr)
        Retur.Add(rabattkode)
        Retur.Add(minstemengde)
        Retur.Add(omsetningsgruppe)
        Retur.Add(erstatningstype)
        Retur.Add(salgskanaldeleordreeks)
        Retur.Add(salgskanaldeleordreint)
        Retur.Add(salgskanalverkstedordreeks)
        Retur.Add(salgskanalverkstedordreint)
        Retur.Add(lagernr)
        Retur.Add(lagerplass)
        Retur.Add(levkundenr)
        Retur.Add(sistefakturanr)
        Retur.Add(bestillingskode)
        Retur.Add(prognosetype)
        Retur.Add(servicedelkode)
        Retur.Add(kostpris)
        Retur.Add(hastepunkt)
        Retur.Add(bestllingspunkt)
        Retur.Add(bestillingsantall)
        Retur.Add(returkode)

        Return Retur
    End Function

    ''' <summary>
    ''' Does the same call and read-back as GetPart, but sends "02" in the code slot instead of
    ''' "01". Only the part number and the optional store number are sent; every field of the
    ''' returned Part comes from the output slots, trimmed, and the procedure's code goes back
    ''' through returncode.
    ''' </summary>
    Public Shared Function GetPartLagersporring(ByVal partnr As String, ByVal server As Iseries.Server, ByRef returncode As String, Optional storenr As String = "") As Part
        Dim Retur As New Part
        'Felt Tekstnavn Type Felttype Intern len. Ekstern len.
        '1 delenr         CHAR      I/UPDATE      7           7 Dokgr. 254.5.99

        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim partProp As iDB2Parameter
                For Each partProp In GetPartProps()
                    .Parameters.Add(partProp)
                Next
                .Parameters(0).Value = partnr
                .Parameters(23).Value = storenr
                .Parameters(34).Value = "02" 'returkode
                .ExecuteNonQuery()
                With Retur
                    ' Partnr is taken from the output rather than the argument, so the returned
                    ' part carries whatever number the procedure wrote back.
                    .Partnr = CMD.Parameters(0).Value.ToString.Trim
                    .Text = CMD.Parameters(1).Value.ToString.Trim
                    .Unit = CMD.Parameters(2).Value.ToString.Trim
                    .Brandcode = CMD.Parameters(3).Value.ToString.Trim
                    .NettoPrice = CMD.Parameters(4).Value.ToString.Trim
                    .SuggestedPrice = CMD.Parameters(5).Value.ToString.Trim
                    .SalesPrice = CMD.Parameters(6).Value.ToString.Trim
                    .PriceUpdateDate = CMD.Parameters(7).Value.ToString.Trim
                    .EnvironementTaxCode = CMD.Parameters(8).Value.ToString.Trim
                    .EnvironementTaxSystem = CMD.Parameters(9).Value.ToString.Trim
                    .Productgroup = CMD.Parameters(10).Value.ToString.Trim
                    .ReservEquipGroup = CMD.Parameters(11).Value.ToString.Trim
                    .Campaignecode = CMD.Parameters(12).Value.ToString.Trim
                    .MaxDiscount = CMD.Parameters(13).Value.ToString.Trim
                    .Groupnr = CMD.Parameters(14).Value.ToString.Trim
                    .Discountcode = CMD.Parameters(15).Value.ToString.Trim
                    .MinAmount = CMD.Parameters(16).Value.ToString.Trim
                    .TurnoverGroup = CMD.Parameters(17).Value.ToString.Trim
                    .Replacetype = CMD.Parameters(18).Value.ToString.Trim
                    .SaleschannelPartorderExternal = CMD.Parameters(19).Value.ToString.Trim
                    .SaleschannelPartorderInternal = CMD.Parameters(20).Value.ToString.Trim
                    .SaleschannelServiceorderExternal = CMD.Parameters(21).Value.ToString.Trim
                    .SaleschannelServiceorderInternal = CMD.Parameters(22).Value.ToString.Trim
                    .Storenr = CMD.Parameters(23).Value.ToString.Trim
                    .Storeroom = CMD.Parameters(24).Value.ToString.Trim
                    .DistributorCustomerId = CMD.Parameters(25).Value.ToString.Trim
                    .LastInvoice = CMD.Parameters(26).Value.ToString.Trim
                    .Ordercode = CMD.Parameters(27).Value.ToString.Trim
                    .Prognosetype = CMD.Parameters(28).Value.ToString.Trim
                    .ServicePartcode = CMD.Parameters(29).Value.ToString.Trim
                    .Costprice = CMD.Parameters(30).Value.ToString.Trim
                    .Hastepunkt = CMD.Parameters(31).Value.ToString.Trim
                    .Bestpunkt = CMD.Parameters(32).Value.ToString.Trim
                    .Bestant = CMD.Parameters(33).Value.ToString.Trim
                    returncode = CMD.Parameters(34).Value.ToString.Trim
                End With
            End With
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Loads one part through dlp206R. Slot 0 carries the part number, slot 23 the optional store
    ''' number and slot 34 the code "01", and all other slots start empty. After the call, output
    ''' slots 0 to 33 are trimmed into the matching properties and slot 34 goes to returncode. A new
    ''' Part is returned in every case, so returncode is the only outcome of the procedure that this
    ''' method passes on.
    ''' </summary>
    Public Shared Function GetPart(ByVal partnr As String, ByVal server As Iseries.Server, ByRef returncode As String, Optional storenr As String = "") As Part
        Dim Retur As New Part
        'Felt Tekstnavn Type Felttype Intern len. Ekstern len.
        '1 delenr         CHAR      I/UPDATE      7           7 Dokgr. 254.5.99

        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim partProp As iDB2Parameter
                For Each partProp In GetPartProps()
                    .Parameters.Add(partProp)
                Next
                .Parameters(0).Value = partnr
                .Parameters(23).Value = storenr
                .Parameters(34).Value = "01" 'returkode
                .ExecuteNonQuery()
                With Retur
                    .Partnr = CMD.Parameters(0).Value.ToString.Trim
                    .Text = CMD.Parameters(1).Value.ToString.Trim
                    .Unit = CMD.Parameters(2).Value.ToString.Trim
                    .Brandcode = CMD.Parameters(3).Value.ToString.Trim
                    .NettoPrice = CMD.Parameters(4).Value.ToString.Trim
                    .SuggestedPrice = CMD.Parameters(5).Value.ToString.Trim
                    .SalesPrice = CMD.Parameters(6).Value.ToString.Trim
                    .PriceUpdateDate = CMD.Parameters(7).Value.ToString.Trim
                    .EnvironementTaxCode = CMD.Parameters(8).Value.ToString.Trim
                    .EnvironementTaxSystem = CMD.Parameters(9).Value.ToString.Trim
                    .Productgroup = CMD.Parameters(10).Value.ToString.Trim
                    .ReservEquipGroup = CMD.Parameters(11).Value.ToString.Trim
                    .Campaignecode = CMD.Parameters(12).Value.ToString.Trim
                    .MaxDiscount = CMD.Parameters(13).Value.ToString.Trim
                    .Groupnr = CMD.Parameters(14).Value.ToString.Trim
                    .Discountcode = CMD.Parameters(15).Value.ToString.Trim
                    .MinAmount = CMD.Parameters(16).Value.ToString.Trim
                    .TurnoverGroup = CMD.Parameters(17).Value.ToString.Trim
                    .Replacetype = CMD.Parameters(18).Value.ToString.Trim
                    .SaleschannelPartorderExternal = CMD.Parameters(19).Value.ToString.Trim
                    .SaleschannelPartorderInternal = CMD.Parameters(20).Value.ToString.Trim
                    .SaleschannelServiceorderExternal = CMD.Parameters(21).Value.ToString.Trim
                    .SaleschannelServiceorderInternal = CMD.Parameters(22).Value.ToString.Trim
                    .Storenr = CMD.Parameters(23).Value.ToString.Trim
                    .Storeroom = CMD.Parameters(24).Value.ToString.Trim
                    .DistributorCustomerId = CMD.Parameters(25).Value.ToString.Trim
                    .LastInvoice = CMD.Parameters(26).Value.ToString.Trim
                    .Ordercode = CMD.Parameters(27).Value.ToString.Trim
                    .Prognosetype = CMD.Parameters(28).Value.ToString.Trim
                    .ServicePartcode = CMD.Parameters(29).Value.ToString.Trim
                    .Costprice = CMD.Parameters(30).Value.ToString.Trim
                    .Hastepunkt = CMD.Parameters(31).Value.ToString.Trim
                    .Bestpunkt = CMD.Parameters(32).Value.ToString.Trim
                    .Bestant = CMD.Parameters(33).Value.ToString.Trim
                    returncode = CMD.Parameters(34).Value.ToString.Trim
                End With
            End With
        End Using

        Return Retur
    End Function

    ''' <summary>
    ''' Writes every field of this part to dlp206R with the code "21", except slot 7, which is sent
    ''' empty whatever PriceUpdateDate holds. After the call, slots 0 to 33 are copied back into the
    ''' properties with CStr and no trimming, and slot 34 goes to returncode. The properties
    ''' therefore keep any padding the procedure returns, unlike the trimmed values from GetPart.
    ''' </summary>
    Public Sub Save(server As Iseries.Server, ByRef returncode As String)
        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim partProp As iDB2Parameter
                For Each partProp In GetPartProps()
                    .Parameters.Add(partProp)
                Next
                .Parameters(0).Value = Me.Partnr
                .Parameters(1).Value = Me.Text
                .Parameters(2).Value = Me.Unit
                .Parameters(3).Value = Me.Brandcode
                .Parameters(4).Value = Me.NettoPrice
                .Parameters(5).Value = Me.SuggestedPrice
                .Parameters(6).Value = Me.SalesPrice
                ' Slot 7 is prisendringsdato, in yymmdd form per the table in GetPartProps. An
                ' empty value is sent here, and the value returned in this slot then replaces
                ' PriceUpdateDate below.
                .Parameters(7).Value = ""
                .Parameters(8).Value = Me.EnvironementTaxCode
                .Parameters(9).Value = Me.EnvironementTaxSystem
                .Parameters(10).Value = Me.Productgroup
                .Parameters(11).Value = Me.ReservEquipGroup
                .Parameters(12).Value = Me.Campaignecode
                .Parameters(13).Value = Me.MaxDiscount
                .Parameters(14).Value = Me.Groupnr
                .Parameters(15).Value = Me.Discountcode
                .Parameters(16).Value = Me.MinAmount
                .Parameters(17).Value = Me.TurnoverGroup
                .Parameters(18).Value = Me.Replacetype
                .Parameters(19).Value = Me.SaleschannelPartorderExternal
                .Parameters(20).Value = Me.SaleschannelPartorderInternal
                .Parameters(21).Value = Me.SaleschannelServiceorderExternal
                .Parameters(22).Value = Me.SaleschannelServiceorderInternal
                .Parameters(23).Value = Me.Storenr
                .Parameters(24).Value = Me.Storeroom
                .Parameters(25).Value = Me.DistributorCustomerId
                .Parameters(26).Value = Me.LastInvoice
                .Parameters(27).Value = Me.Ordercode
                .Parameters(28).Value = Me.Prognosetype
                .Parameters(29).Value = Me.ServicePartcode
                .Parameters(30).Value = Me.Costprice
                .Parameters(31).Value = Me.Hastepunkt
                .Parameters(32).Value = Me.Bestpunkt
                .Parameters(33).Value = Me.Bestant
                .Parameters(34).Value = "21" 'returkode modify
                .ExecuteNonQuery()
                ' Copying back overwrites the values just sent, so a later Save sends again what
                ' the procedure returned.
                Partnr = CStr(.Parameters(0).Value)
                Text = CStr(.Parameters(1).Value)
                Unit = CStr(.Parameters(2).Value)
                Brandcode = CStr(.Parameters(3).Value)
                NettoPrice = CStr(.Parameters(4).Value)
                SuggestedPrice = CStr(.Parameters(5).Value)
                SalesPrice = CStr(.Parameters(6).Value)
                PriceUpdateDate = CStr(.Parameters(7).Value)
                EnvironementTaxCode = CStr(.Parameters(8).Value)
                EnvironementTaxSystem = CStr(.Parameters(9).Value)
                Productgroup = CStr(.Parameters(10).Value)
                ReservEquipGroup = CStr(.Parameters(11).Value)
                Campaignecode = CStr(.Parameters(12).Value)
                MaxDiscount = CStr(.Parameters(13).Value)
                Groupnr = CStr(.Parameters(14).Value)
                Discountcode = CStr(.Parameters(15).Value)
                MinAmount = CStr(.Parameters(16).Value)
                TurnoverGroup = CStr(.Parameters(17).Value)
                Replacetype = CStr(.Parameters(18).Value)
                SaleschannelPartorderExternal = CStr(.Parameters(19).Value)
                SaleschannelPartorderInternal = CStr(.Parameters(20).Value)
                SaleschannelServiceorderExternal = CStr(.Parameters(21).Value)
                SaleschannelServiceorderInternal = CStr(.Parameters(22).Value)
                Storenr = CStr(.Parameters(23).Value)
                Storeroom = CStr(.Parameters(24).Value)
                DistributorCustomerId = CStr(.Parameters(25).Value)
                LastInvoice = CStr(.Parameters(26).Value)
                Ordercode = CStr(.Parameters(27).Value)
                Prognosetype = CStr(.Parameters(28).Value)
                ServicePartcode = CStr(.Parameters(29).Value)
                Costprice = CStr(.Parameters(30).Value)
                Hastepunkt = CStr(.Parameters(31).Value)
                Bestpunkt = CStr(.Parameters(32).Value)
                Bestant = CStr(.Parameters(33).Value)
                returncode = CStr(.Parameters(34).Value)
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Creates a part with the same parameter set as Save; the only difference in what is sent is
    ''' the code "22" in slot 34. Slot 7 is again sent empty, and the object is refreshed from the
    ''' untrimmed outputs after the call, including any part number the procedure returns in slot 0.
    ''' </summary>
    Public Sub NewPart(server As Iseries.Server, ByRef returncode As String)
        Using CMD = New iDB2Command
            With CMD
                .CommandText = "call ixneRa.dlp206R(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection
                Dim partProp As iDB2Parameter
                For Each partProp In GetPartProps()
                    .Parameters.Add(partProp)
                Next
                .Parameters(0).Value = Me.Partnr
                .Parameters(1).Value = Me.Text
                .Parameters(2).Value = Me.Unit
                .Parameters(3).Value = Me.Brandcode
                .Parameters(4).Value = Me.NettoPrice
                .Parameters(5).Value = Me.SuggestedPrice
                .Parameters(6).Value = Me.SalesPrice
                .Parameters(7).Value = ""
                .Parameters(8).Value = Me.EnvironementTaxCode
                .Parameters(9).Value = Me.EnvironementTaxSystem
                .Parameters(10).Value = Me.Productgroup
                .Parameters(11).Value = Me.ReservEquipGroup
                .Parameters(12).Value = Me.Campaignecode
                .Parameters(13).Value = Me.MaxDiscount
                .Parameters(14).Value = Me.Groupnr
                .Parameters(15).Value = Me.Discountcode
                .Parameters(16).Value = Me.MinAmount
                .Parameters(17).Value = Me.TurnoverGroup
                .Parameters(18).Value = Me.Replacetype
                .Parameters(19).Value = Me.SaleschannelPartorderExternal
                .Parameters(20).Value = Me.SaleschannelPartorderInternal
                .Parameters(21).Value = Me.SaleschannelServiceorderExternal
                .Parameters(22).Value = Me.SaleschannelServiceorderInternal
                .Parameters(23).Value = Me.Storenr
                .Parameters(24).Value = Me.Storeroom
                .Parameters(25).Value = Me.DistributorCustomerId
                .Parameters(26).Value = Me.LastInvoice
                .Parameters(27).Value = Me.Ordercode
                .Parameters(28).Value = Me.Prognosetype
                .Parameters(29).Value = Me.ServicePartcode
                .Parameters(30).Value = Me.Costprice
                .Parameters(31).Value = Me.Hastepunkt
                .Parameters(32).Value = Me.Bestpunkt
                .Parameters(33).Value = Me.Bestant
                .Parameters(34).Value = "22" 'returkode new
                .ExecuteNonQuery()
                Partnr = CStr(.Parameters(0).Value)
                Text = CStr(.Parameters(1).Value)
                Unit = CStr(.Parameters(2).Value)
                Brandcode = CStr(.Parameters(3).Value)
                NettoPrice = CStr(.Parameters(4).Value)
                SuggestedPrice = CStr(.Parameters(5).Value)
                SalesPrice = CStr(.Parameters(6).Value)
                PriceUpdateDate = CStr(.Parameters(7).Value)
                EnvironementTaxCode = CStr(.Parameters(8).Value)
                EnvironementTaxSystem = CStr(.Parameters(9).Value)
                Productgroup = CStr(.Parameters(10).Value)
                ReservEquipGroup = CStr(.Parameters(11).Value)
                Campaignecode = CStr(.Parameters(12).Value)
                MaxDiscount = CStr(.Parameters(13).Value)
                Groupnr = CStr(.Parameters(14).Value)
                Discountcode = CStr(.Parameters(15).Value)
                MinAmount = CStr(.Parameters(16).Value)
                TurnoverGroup = CStr(.Parameters(17).Value)
                Replacetype = CStr(.Parameters(18).Value)
                SaleschannelPartorderExternal = CStr(.Parameters(19).Value)
                SaleschannelPartorderInternal = CStr(.Parameters(20).Value)
                SaleschannelServiceorderExternal = CStr(.Parameters(21).Value)
                SaleschannelServiceorderInternal = CStr(.Parameters(22).Value)
                Storenr = CStr(.Parameters(23).Value)
                Storeroom = CStr(.Parameters(24).Value)
                DistributorCustomerId = CStr(.Parameters(25).Value)
                LastInvoice = CStr(.Parameters(26).Value)
                Ordercode = CStr(.Parameters(27).Value)
                Prognosetype = CStr(.Parameters(28).Value)
                ServicePartcode = CStr(.Parameters(29).Value)
                Costprice = CStr(.Parameters(30).Value)
                Hastepunkt = CStr(.Parameters(31).Value)
                Bestpunkt = CStr(.Parameters(32).Value)
                Bestant = CStr(.Parameters(33).Value)
                ' Nothing here tests the code, so it is up to the caller to decide from returncode
                ' whether the object now reflects a stored part.
                returncode = CStr(.Parameters(34).Value)
            End With
        End Using
    End Sub

End Class
