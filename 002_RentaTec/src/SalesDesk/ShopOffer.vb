' Creates new sales offers and looks up part prices by calling stored procedures over an IBM i
' connection through the IBM DB2 iSeries provider. Both shared functions follow the same path.
' Each builds a command that calls a procedure with positional parameter markers and adds one
' InputOutput parameter per marker in the procedure's order. It then runs the command with
' ExecuteNonQuery, checks a returned status code, throws on anything but "00", and copies the
' returned parameter values into a plain result object. Create fills a ShopOffer with the offer
' header read back from the procedure, and GetPriceInfo fills the nested PartPriceInfo. Neither
' function opens, closes or keeps the connection, which belongs to the Server passed in.
Imports IBM.Data.DB2.iSeries

Namespace SalesDesk
    ''' <summary>
    ''' Serves both as the factory, through its shared functions, and as the holder of one offer
    ''' header; an instance only carries values once Create has copied them from the procedure's
    ''' output parameters.
    ''' </summary>
    Public Class ShopOffer

        ''' <summary>
        ''' Starts a new offer on the server and reads back the header the procedure fills in.
        ''' server.Connection must already be open, since nothing here opens it. If the call fails,
        ''' or the procedure refuses the offer, the exception reaches the caller and no offer is
        ''' returned.
        ''' </summary>
        Public Shared Function Create(ByVal server As Iseries.Server, Optional customer As Customer.Customer = Nothing) As Object
            ' kaller prosedyre
            Dim offer As New ShopOffer

            ' Trekker data for det nye tilbudet
            Using cmd As New iDB2Command
                ' The markers are bound by position to the parameters in the order they are added
                ' to cmd.Parameters, not by the names given to each iDB2Parameter, so adding,
                ' removing or reordering a field means changing this marker list and the Add
                ' sequence together, in the procedure's own parameter order.
                cmd.CommandText = "call ixneRa.dlp265CL(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Only the connection is borrowed; the Using block disposes the command alone, and
                ' a connection that is not open makes ExecuteNonQuery fail.
                cmd.Connection = server.Connection

                Dim naa As DateTime = DateTime.Now
                ' Assigning the Integer Day to a String gives its plain digits, so day 5 becomes
                ' "5" and is padded to "05", while day 14 stays "14"; this keeps the day part two
                ' characters wide.
                Dim dagen As String = naa.Day
                If dagen.Length = 1 Then dagen = "0" & dagen
                ' Month is padded the same way: month 3 becomes "03", and month 11 is left as
                ' "11".
                Dim mnd As String = naa.Month
                If mnd.Length = 1 Then mnd = "0" & mnd

                'Offerid
                Dim offerid As New iDB2Parameter("tilbudsnr", CType(7, iDB2DbType))
                offerid.Direction = ParameterDirection.InputOutput
                ' Sent empty; the offer number stored in the new offer is whatever this parameter
                ' holds after the call.
                offerid.Value = ""
                'Customerid
                Dim customerid As New iDB2Parameter("kundenr", CType(7, iDB2DbType))
                customerid.Direction = ParameterDirection.InputOutput
                ' With no customer, every customer field is sent as an empty string rather than
                ' Nothing; with one, only ID, Name, Address1, Address2, ZipCode and City are taken
                ' from it.
                customerid.Value = If(customer Is Nothing, "", customer.ID)
                'Offerdate
                Dim offerdate As New iDB2Parameter("ordredato", CType(7, iDB2DbType))
                offerdate.Direction = ParameterDirection.InputOutput
                ' Gives the form dd/mm/yyyy, built from one read of DateTime.Now.
                offerdate.Value = dagen & "/" & mnd & "/" & naa.Year
                'Offeramount
                Dim offeramount As New iDB2Parameter("ordrebelop", CType(7, iDB2DbType))
                offeramount.Direction = ParameterDirection.InputOutput
                ' The amount is sent empty and, like every other field, as a string; no number is
                ' passed or parsed here.
                offeramount.Value = ""
                'Customername
                Dim customername As New iDB2Parameter("kundenavn", CType(7, iDB2DbType))
                customername.Direction = ParameterDirection.InputOutput
                customername.Value = If(customer Is Nothing, "", customer.Name)
                'Customeraddress1
                Dim customeraddress1 As New iDB2Parameter("kundeadresse1", CType(7, iDB2DbType))
                customeraddress1.Direction = ParameterDirection.InputOutput
                customeraddress1.Value = If(customer Is Nothing, "", customer.Address1)
                'Customeraddress2
                Dim customeraddress2 As New iDB2Parameter("kundeadresse2", CType(7, iDB2DbType))
                customeraddress2.Direction = ParameterDirection.InputOutput
                customeraddress2.Value = If(customer Is Nothing, "", customer.Address2)
                'Customerpostalcode
                Dim customerpostalcode As New iDB2Parameter("kundepostnr", CType(7, iDB2DbType))
                customerpostalcode.Direction = ParameterDirection.InputOutput
                customerpostalcode.Value = If(customer Is Nothing, "", customer.ZipCode)
                'Customercity
                Dim customercity As New iDB2Parameter("kundepoststed", CType(7, iDB2DbType))
                customercity.Direction = ParameterDirection.InputOutput
                customercity.Value = If(customer Is Nothing, "", customer.City)
                'Customercountry
                Dim customercountry As New iDB2Parameter("kundeland", CType(7, iDB2DbType))
                customercountry.Direction = ParameterDirection.InputOutput
                ' Country is sent empty even when a customer is given, since no customer property
                ' feeds it.
                customercountry.Value = ""
                'Phoneprivate
                Dim phoneprivate As New iDB2Parameter("tlfpriv", CType(7, iDB2DbType))
                phoneprivate.Direction = ParameterDirection.InputOutput
                ' The phone, fax and delivery fields and regnr are always sent empty; whatever the
                ' procedure returns in them is still copied into the offer.
                phoneprivate.Value = ""
                'Phonework
                Dim phonework As New iDB2Parameter("tlfjobb", CType(7, iDB2DbType))
                phonework.Direction = ParameterDirection.InputOutput
                phonework.Value = ""
                'Phonemobile
                Dim phonemobile As New iDB2Parameter("tlfmobil", CType(7, iDB2DbType))
                phonemobile.Direction = ParameterDirection.InputOutput
                phonemobile.Value = ""
                'Faxprivate
                Dim faxprivate As New iDB2Parameter("faxpriv", CType(7, iDB2DbType))
                faxprivate.Direction = ParameterDirection.InputOutput
                faxprivate.Value = ""
                'Faxwork
                Dim faxwork As New iDB2Parameter("faxjobb", CType(7, iDB2DbType))
                faxwork.Direction = ParameterDirection.InputOutput
                faxwork.Value = ""
                'Deliveryname
                Dim deliveryname As New iDB2Parameter("levnavn", CType(7, iDB2DbType))
                deliveryname.Direction = ParameterDirection.InputOutput
                deliveryname.Value = ""
                'Deliveryaddress1
                Dim deliveryaddress1 As New iDB2Parameter("levadresse1", CType(7, iDB2DbType))
                deliveryaddress1.Direction = ParameterDirection.InputOutput
                deliveryaddress1.Value = ""
                'Deliveryaddress2
                Dim deliveryaddress2 As New iDB2Parameter("levadresse2", CType(7, iDB2DbType))
                deliveryaddress2.Direction = ParameterDirection.InputOutput
                deliveryaddress2.Value = ""
                'Deliverypostalcode
                Dim deliverypostalcode As New iDB2Parameter("levpostnr", CType(7, iDB2DbType))
                deliverypostalcode.Direction = ParameterDirection.InputOutput
                deliverypostalcode.Value = ""
                'Deliverycity
                Dim deliverycity As New iDB2Parameter("levpoststed", CType(7, iDB2DbType))
                deliverycity.Direction = ParameterDirection.InputOutput
                deliverycity.Value = ""
                'Deliverycountry
                Dim deliverycountry As New iDB2Parameter("levland", CType(7, iDB2DbType))
                deliverycountry.Direction = ParameterDirection.InputOutput
                deliverycountry.Value = ""
                'Regnr
                Dim regnr As New iDB2Parameter("regnr", CType(7, iDB2DbType))
                regnr.Direction = ParameterDirection.InputOutput
                regnr.Value = ""
                'Sellerid
                Dim sellerid As New iDB2Parameter("selgernr", CType(7, iDB2DbType))
                sellerid.Direction = ParameterDirection.InputOutput
                ' From here the sale fields carry fixed values that depend on neither the customer
                ' nor the caller ("001", "D", a single space, "DM", "0"), so changing one changes
                ' every offer Create makes.
                sellerid.Value = "001"
                'Salestype
                Dim salestype As New iDB2Parameter("salgstype", CType(7, iDB2DbType))
                salestype.Direction = ParameterDirection.InputOutput
                salestype.Value = "D"
                'Invoicetype
                Dim invoicetype As New iDB2Parameter("fakturatype", CType(7, iDB2DbType))
                invoicetype.Direction = ParameterDirection.InputOutput
                ' A single space, not an empty string; if it comes back unchanged, the Trim when
                ' copying into the offer turns it into an empty Invoicetype.
                invoicetype.Value = " "
                'Saleschannel
                Dim saleschannel As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                saleschannel.Direction = ParameterDirection.InputOutput
                saleschannel.Value = "DM"
                'Shipment
                Dim shipment As New iDB2Parameter("forsendelse", CType(7, iDB2DbType))
                shipment.Direction = ParameterDirection.InputOutput
                shipment.Value = ""
                'Tax
                Dim tax As New iDB2Parameter("momskode", CType(7, iDB2DbType))
                tax.Direction = ParameterDirection.InputOutput
                tax.Value = "0"
                'Usercode
                Dim usercode As New iDB2Parameter("brukerkode", CType(7, iDB2DbType))
                usercode.Direction = ParameterDirection.InputOutput
                ' usercode, rekvid, singleinvoice, regnrinfo, sellername and offerstatus go out
                ' empty and are only meaningful as read back after the call.
                usercode.Value = ""
                'Rekvid
                Dim rekvid As New iDB2Parameter("rekvnr", CType(7, iDB2DbType))
                rekvid.Direction = ParameterDirection.InputOutput
                rekvid.Value = ""
                'Singleinvoice
                Dim singleinvoice As New iDB2Parameter("enkeltfakturakode", CType(7, iDB2DbType))
                singleinvoice.Direction = ParameterDirection.InputOutput
                singleinvoice.Value = ""
                'Regnrinfo
                Dim regnrinfo As New iDB2Parameter("regnrinfo", CType(7, iDB2DbType))
                regnrinfo.Direction = ParameterDirection.InputOutput
                regnrinfo.Value = ""
                'Sellername
                Dim sellername As New iDB2Parameter("selgernavn", CType(7, iDB2DbType))
                sellername.Direction = ParameterDirection.InputOutput
                sellername.Value = ""
                'Offerstatus
                Dim offerstatus As New iDB2Parameter("ordrestatus", CType(7, iDB2DbType))
                offerstatus.Direction = ParameterDirection.InputOutput
                offerstatus.Value = ""
                'Behkode
                Dim behkode As New iDB2Parameter("behkode", CType(7, iDB2DbType))
                behkode.Direction = ParameterDirection.InputOutput
                ' behkode is the status read after the call; it is sent empty, so only a value the
                ' procedure writes into it can pass the "00" check.
                behkode.Value = ""
                'Returkode
                Dim retirkode As New iDB2Parameter("returkode", CType(7, iDB2DbType))
                retirkode.Direction = ParameterDirection.InputOutput
                ' returkode is sent as "22" and is never copied into the offer; its returned value
                ' is used only in the exception text when behkode is not "00".
                retirkode.Value = "22"

                ' This Add order is the binding order for the markers in CommandText; offerid
                ' through retirkode must stay in the procedure's parameter order, one parameter
                ' per marker.
                With cmd.Parameters
                    .Add(offerid)
                    .Add(customerid)
                    .Add(offerdate)
                    .Add(offeramount)
                    .Add(customername)
                    .Add(customeraddress1)
                    .Add(customeraddress2)
                    .Add(customerpostalcode)
                    .Add(customercity)
                    .Add(customercountry)
                    .Add(phoneprivate)
                    .Add(phonework)
                    .Add(phonemobile)
                    .Add(faxprivate)
                    .Add(faxwork)
                    .Add(deliveryname)
                    .Add(deliveryaddress1)
                    .Add(deliveryaddress2)
                    .Add(deliverypostalcode)
                    .Add(deliverycity)
                    .Add(deliverycountry)
                    .Add(regnr)
                    .Add(sellerid)
                    .Add(salestype)
                    .Add(invoicetype)
                    .Add(saleschannel)
                    .Add(shipment)
                    .Add(tax)
                    .Add(usercode)
                    .Add(rekvid)
                    .Add(singleinvoice)
                    .Add(regnrinfo)
                    .Add(sellername)
                    .Add(offerstatus)
                    .Add(behkode)
                    .Add(retirkode)
                End With

                ' Runs the procedure synchronously; any provider exception propagates out of the
                ' Using block, which still disposes the command before the caller sees it.
                cmd.ExecuteNonQuery()
                ' behkode comes back "00" when the offer is made; otherwise the procedure refused it.
                If behkode.Value.ToString.Trim <> "00" Then Throw New Exception("Feilkode " & retirkode.Value.ToString.Trim & " oppstod. Tilbud ble ikke opprettet.")

                ' Every parameter except behkode and returkode is copied back and trimmed, so the
                ' offer holds what the procedure returned rather than what was sent; for example,
                ' "DM" returned as "DM  " is stored as "DM".
                With offer
                    ' Trim strips leading as well as trailing blanks, and a DBNull value gives an
                    ' empty string through ToString, so a null output leaves the property empty
                    ' instead of failing.
                    .OfferId = offerid.Value.ToString.Trim
                    .CustomerId = customerid.Value.ToString.Trim
                    .OfferDate = offerdate.Value.ToString.Trim
                    .OfferAmount = offeramount.Value.ToString.Trim
                    .CustomerName = customername.Value.ToString.Trim
                    .CustomerAddress1 = customeraddress1.Value.ToString.Trim
                    .CustomerAddress2 = customeraddress2.Value.ToString.Trim
                    .CustomerPostalcode = customerpostalcode.Value.ToString.Trim
                    .CustomerCity = customercity.Value.ToString.Trim
                    .CustomerCountry = customercountry.Value.ToString.Trim
                    .PhonePrivate = phoneprivate.Value.ToString.Trim
                    .PhoneWork = phonework.Value.ToString.Trim
                    .PhoneMobile = phonemobile.Value.ToString.Trim
                    .FaxPrivate = faxprivate.Value.ToString.Trim
                    .FaxWork = faxwork.Value.ToString.Trim
                    .DeliveryName = deliveryname.Value.ToString.Trim
                    .DeliveryAddress1 = deliveryaddress1.Value.ToString.Trim
                    .DeliveryAddress2 = deliveryaddress2.Value.ToString.Trim
                    .DeliveryPostalcode = deliverypostalcode.Value.ToString.Trim
                    .DeliveryCity = deliverycity.Value.ToString.Trim
                    .DeliveryCountry = deliverycountry.Value.ToString.Trim
                    .Regnr = regnr.Value.ToString.Trim
                    .SellerId = sellerid.Value.ToString.Trim
                    .Salestype = salestype.Value.ToString.Trim
                    .Invoicetype = invoicetype.Value.ToString.Trim
                    .Saleschannel = saleschannel.Value.ToString.Trim
                    .Shipment = shipment.Value.ToString.Trim
                    .Tax = tax.Value.ToString.Trim
                    .Usercode = usercode.Value.ToString.Trim
                    .RekvId = rekvid.Value.ToString.Trim
                    .SingleInvoice = singleinvoice.Value.ToString.Trim
                    .Regnrinfo = regnrinfo.Value.ToString.Trim
                    .SellerName = sellername.Value.ToString.Trim
                    .OfferStatus = offerstatus.Value.ToString.Trim
                End With

            End Using

            ' Declared As Object, but when the function returns, the value is always the ShopOffer
            ' built above, so callers cast it to reach the header properties.
            Return offer
        End Function

        ''' <summary>
        ''' Carries the output of GetPriceInfo; every field is a string, including Discount and
        ''' Price, and no numeric conversion happens here or in GetPriceInfo.
        ''' </summary>
        Public Class PartPriceInfo
            Public Property CustomerId As String
            Public Property Partnumber As String
            Public Property Discount As String
            Public Property Price As String
            Public Property Text As String
            Public Property Saleschannel As String
            Public Property Unit As String
            Public Property Storenr As String
            Public Property Programinfo As String
            Public Property Programdata As String
        End Class
        ''' <summary>
        ''' Looks up price, discount, part text, unit and store for a customer and a part number
        ''' through a server procedure. server.Connection must already be open. Exceptions from the
        ''' call reach the caller, and a returkode other than "00" throws.
        ''' </summary>
        Public Shared Function GetPriceInfo(customerid As String, partnr As String, server As Iseries.Server) As PartPriceInfo
            ' Returned only after returkode comes back "00"; on any failure the exception leaves
            ' the function before this object is filled.
            Dim result As New PartPriceInfo

            Using cmd As New iDB2Command
                ' Twelve markers, bound by position to the twelve parameters added below, in that
                ' order.
                cmd.CommandText = "call ixneRa.dlp268CL(?,?,?,?,?,?,?,?,?,?,?,?)"
                cmd.Connection = server.Connection

                Dim pcustomerid As New iDB2Parameter("kundenr", CType(7, iDB2DbType))
                pcustomerid.Direction = ParameterDirection.InputOutput
                ' customerid and partnr are sent as given; neither is checked here before the
                ' call.
                pcustomerid.Value = customerid

                Dim ppartnumber As New iDB2Parameter("delenummer", CType(7, iDB2DbType))
                ppartnumber.Direction = ParameterDirection.InputOutput
                ppartnumber.Value = partnr

                Dim pdiscount As New iDB2Parameter("rabatt", CType(7, iDB2DbType))
                pdiscount.Direction = ParameterDirection.InputOutput
                ' The discount, price, text, sales channel, unit, store and program fields are
                ' sent empty and read back after the call.
                pdiscount.Value = ""

                Dim pprice As New iDB2Parameter("pris", CType(7, iDB2DbType))
                pprice.Direction = ParameterDirection.InputOutput
                pprice.Value = ""

                Dim ptext As New iDB2Parameter("deletekst", CType(7, iDB2DbType))
                ptext.Direction = ParameterDirection.InputOutput
                ptext.Value = ""

                Dim psaleschannel As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                psaleschannel.Direction = ParameterDirection.InputOutput
                psaleschannel.Value = ""

                Dim punit As New iDB2Parameter("enhetsbetegnelse", CType(7, iDB2DbType))
                punit.Direction = ParameterDirection.InputOutput
                punit.Value = ""

                Dim pstore As New iDB2Parameter("lagernr", CType(7, iDB2DbType))
                pstore.Direction = ParameterDirection.InputOutput
                pstore.Value = ""

                Dim pprograminfo As New iDB2Parameter("programinfo", CType(7, iDB2DbType))
                pprograminfo.Direction = ParameterDirection.InputOutput
                pprograminfo.Value = ""

                Dim pprogramdata As New iDB2Parameter("programdata", CType(7, iDB2DbType))
                pprogramdata.Direction = ParameterDirection.InputOutput
                pprogramdata.Value = ""

                Dim pbehandling As New iDB2Parameter("behandlingskode", CType(7, iDB2DbType))
                pbehandling.Direction = ParameterDirection.InputOutput
                ' behandlingskode is sent as the fixed value "01" on every lookup and is not
                ' copied into the result.
                pbehandling.Value = "01"

                Dim pretur As New iDB2Parameter("returkode", CType(7, iDB2DbType))
                pretur.Direction = ParameterDirection.InputOutput
                ' Input code sent with a fixed value. Its returned value is checked, not copied
                ' into the result.
                pretur.Value = "00"

                ' The Add order is the marker order, ending with behandlingskode and returkode,
                ' and must follow the procedure's parameter order.
                With cmd.Parameters
                    .Add(pcustomerid)
                    .Add(ppartnumber)
                    .Add(pdiscount)
                    .Add(pprice)
                    .Add(ptext)
                    .Add(psaleschannel)
                    .Add(punit)
                    .Add(pstore)
                    .Add(pprograminfo)
                    .Add(pprogramdata)
                    .Add(pbehandling)
                    .Add(pretur)
                End With


                ' Any provider exception propagates, and the Using block still disposes the
                ' command.
                cmd.ExecuteNonQuery()
                ' The check trims the returned returkode, so "00" with trailing blanks passes, and
                ' the same trimmed code appears in the exception text.
                If pretur.Value.ToString.Trim <> "00" Then Throw New Exception("Feilkode " & pretur.Value.ToString.Trim & " oppstod. Prisen ble ikke funnet.")

                ' Values are assigned without Trim, so any padding returned by the procedure stays
                ' in the strings, unlike the offer fields in Create; each Object value is
                ' converted to String on assignment.
                With result
                    .CustomerId = pcustomerid.Value
                    .Partnumber = ppartnumber.Value
                    .Discount = pdiscount.Value
                    .Price = pprice.Value
                    .Text = ptext.Value
                    .Saleschannel = psaleschannel.Value
                    .Unit = punit.Value
                    .Storenr = pstore.Value
                    .Programinfo = pprograminfo.Value
                    .Programdata = pprogramdata.Value
                End With

            End Using

            ' Holds what the procedure returned for all ten fields, including the customer and
            ' part number as read back.
            Return result
        End Function

        ''' <summary>
        ''' Header fields that Create fills from the procedure's output parameters, each already
        ''' trimmed; they are plain auto-properties, so setting them changes nothing on the server.
        ''' </summary>
        Public Property OfferId As String
        Public Property CustomerId As String
        Public Property OfferDate As String
        Public Property OfferAmount As String
        Public Property CustomerName As String
        Public Property CustomerAddress1 As String
        Public Property CustomerAddress2 As String
        Public Property CustomerPostalcode As String
        Public Property CustomerCity As String
        Public Property CustomerCountry As String
        Public Property PhonePrivate As String
        Public Property PhoneWork As String
        Public Property PhoneMobile As String
        Public Property FaxPrivate As String
        Public Property FaxWork As String
        Public Property DeliveryName As String
        Public Property DeliveryAddress1 As String
        Public Property DeliveryAddress2 As String
        Public Property DeliveryPostalcode As String
        Public Property DeliveryCity As String
        Public Property DeliveryCountry As String
        Public Property Regnr As String
        Public Property SellerId As String
        Public Property Salestype As String
        Public Property Invoicetype As String
        Public Property Saleschannel As String
        Public Property Shipment As String
        Public Property Tax As String
        Public Property Usercode As String
        Public Property RekvId As String
        Public Property SingleInvoice As String
        Public Property Regnrinfo As String
        Public Property SellerName As String
        Public Property OfferStatus As String

    End Class
End Namespace
