Imports RentaTec.Iseries
Imports RentaTec.Customer.KundeGDPR

''' <summary>
''' Each test makes its own customers through Forget and NewCustomer, so the tests can share one
''' database without rows left over from earlier runs.
''' </summary>
Public Class CustomerTests

    ' Removes the customers of that name and what is kept for them, so that a test can run twice.
    Private Shared Sub Forget(server As Server, ParamArray names() As String)
        ' Handles one name at a time, and each name removes every customer with exactly that name.
        For Each n In names
            ' One statement with data-changing CTEs. Every sub-delete reads its numbers from k,
            ' which sees D.RESK as it was before the statement, so dependent rows are removed even
            ' though the customer rows go in the same statement. merknad holds its customer number
            ' as text, hence n::text.
            Exec(server, "with k as (select rktofr n from qs36f.""D.RESK"" where rnvnfr = ?), " &
                 "a as (delete from qs36f.""D.RESKT"" where rktofrt in (select n from k)), " &
                 "b as (delete from ixnera.kundeepost where kundenr in (select n from k)), " &
                 "c as (delete from ixnera.kontaktvalg where kundenr in (select n from k)), " &
                 "d as (delete from ixnera.forhandsvalg where kundenr in (select n from k)), " &
                 "e as (delete from ixnera.merknad where kundenr in (select n::text from k)), " &
                 "f as (delete from dagvdta.dsit001 where tknrfs in (select n from k)), " &
                 "g as (delete from ixnera.kunde where kundenr in (select n from k)) " &
                 "delete from qs36f.""D.RESK"" where rktofr in (select n from k)", n)
        Next
    End Sub

    ' A new customer, made by the program's own Save.
    Private Shared Function NewCustomer(server As Server, name As String, Optional city As String = "OSLO", Optional cell As String = "") As Customer.Customer
        ' Forgetting first keeps one customer per name, so assertions that expect exact name lists
        ' are not thrown off by earlier runs.
        Forget(server, name)
        Dim c As New Customer.Customer(name, "Storgata 1", "0150", city) With {.CellPhone = cell}
        ' Save assigns the ID that the tests later pass to Load, Delete and the other calls.
        c.Save(server)
        Return c
    End Function

    <Fact>
    Public Sub CT_J5_FindCustomersByNameAddressPlaceAndPhone()
        Dim server = Connect()
        Dim a = NewCustomer(server, "Kvist Bil AS", "OSLO", "41234567")
        NewCustomer(server, "Kvist Hus", "NEDRE EIKER")
        NewCustomer(server, "Lunde Kvist")
        ' The word matches anywhere in the name and ignores case, so a name ending in it is
        ' included. The hits are expected in name order.
        Dim byName = New Customer.CustomerList3("kvist", "", "", server)
        Assert.Equal({"Kvist Bil AS", "Kvist Hus", "Lunde Kvist"}, byName.Select(Function(c) c.Name))
        ' Adding address and place text narrows the hits to the one customer whose place contains
        ' the place text.
        Assert.Equal({"Kvist Hus"}, New Customer.CustomerList3("kvist", "storgata", "eiker", server).Select(Function(c) c.Name))
        ' Index 1 is the second name in that order.
        Assert.Equal({"0150", "NEDRE EIKER"}, {byName(1).ZipCode, byName(1).City})
        ' A partial mobile number finds the customer saved with that mobile.
        Assert.Equal({"Kvist Bil AS"}, New Customer.CustomerList2("4123456", server).Select(Function(c) c.Name))
        ' With "L", the same word gives no hit.
        Assert.Empty(New Customer.CustomerList2("kvist", server, "L"))
        ' The lazy getters load the rest of a hit.
        Assert.Equal("41234567", byName(0).CellPhone)
        ' dtp0041R: the name starts with the search; a place of two words gives no city there.
        Dim viaProgram = New Customer.CustomerList("KVIST", server)
        ' This search matches names that start with the text, so the name with the word last is
        ' excluded.
        Assert.Equal({"Kvist Bil AS", "Kvist Hus"}, viaProgram.Select(Function(c) c.Name))
        Assert.Equal({"OSLO", ""}, viaProgram.Select(Function(c) c.City))
        ' The hit carries the same ID that Save assigned.
        Assert.Equal(a.ID, viaProgram(0).ID)
        Assert.Empty(New Customer.CustomerList("Finnesikke", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J5_G9_EveryCustomerListConstructorExtendsTheList()
        Dim server = Connect()
        NewCustomer(server, "Kvist Bil AS", "OSLO")
        ' Only one customer is saved under this prefix. Each overload, with address, place and
        ' post code filters added in turn, is expected to give a count of two with the "D" and
        ' True arguments.
        Assert.Equal(2, New Customer.CustomerList("KVIST BIL", server, "D", True).Count)
        Assert.Equal(2, New Customer.CustomerList("KVIST BIL", "STORG", server, "D", True).Count)
        Assert.Equal(2, New Customer.CustomerList("KVIST BIL", "STORG", "", server, "D", True).Count)
        Assert.Equal(2, New Customer.CustomerList("KVIST BIL", "", "", "0150", server, "D", True).Count)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J6_LoadCustomerByNumber()
        Dim server = Connect()
        Forget(server, "Berg Transport AS")
        ' The fifth constructor argument True makes a business customer, as IsBusiness confirms
        ' below.
        Dim s As New Customer.Customer("Berg Transport AS", "Havnegata 2", "5003", "BERGEN", True) With {
            .SearchTerm = "bergtr", .Countrycode = "NO", .PhoneWork = "55112233", .CellPhone = "90011223",
            .Email = "post@berg.no", .BankAccount = "12345678903", .BirthDate = New Date(1971, 5, 17),
            .PersonNumber = 12345, .MunicipalityNumber = 4601, .OrganizationNumber = "987654321", .taxDuty = True,
            .Catcode = "A1", .Lev_Navn = "Berg Lager", .Lev_Poststed = "ARNA", .Forsendelse = "E"}
        s.Save(server)
        Dim c As New Customer.Customer
        ' Load fills a fresh object by ID, and ErrorCode "00" means the customer was found.
        c.Load(s.ID, server)
        Assert.Equal("00", c.ErrorCode)
        Assert.Equal({"Berg Transport AS", "Havnegata 2", "5003", "BERGEN", "bergtr", "NO", "55112233", "90011223", "post@berg.no", "12345678903", "987654321", "A1", "Berg Lager", "ARNA", "E"},
                     {c.Name, c.Address1, c.ZipCode, c.City, c.SearchTerm, c.Countrycode, c.PhoneWork, c.CellPhone, c.Email, c.BankAccount, c.OrganizationNumber, c.Catcode, c.Lev_Navn, c.Lev_Poststed, c.Forsendelse})
        Assert.Equal(New Date(1971, 5, 17), c.BirthDate)
        ' The L suffix and CLng make both values Long so that they fit one array.
        Assert.Equal({12345L, 4601L}, {c.PersonNumber, CLng(c.MunicipalityNumber)})
        Assert.True(c.IsBusiness AndAlso c.taxDuty)
        ' CustCard is the name, a comma, the address, then post code and place.
        Assert.Equal("Berg Transport AS, Havnegata 2 5003 BERGEN", c.CustCard)
        ' A number that is not there: the code comes back in ErrorCode.
        Dim none As New Customer.Customer
        ' Load does not throw for an unknown number: it sets "99" and leaves the name empty.
        none.Load("999998", server)
        Assert.Equal({"99", ""}, {none.ErrorCode, none.Name})
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J6_CustomerOnlyInTheHostRegister()
        Dim server = Connect()
        Forget(server, "Sand Register")
        ' The customer exists only in D.RESK, not in ixnera.kunde.
        Exec(server, "delete from ixnera.kunde where kundenr = 923001")
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr = 923001")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, ralffr, rnvnfr, radrfr, rpnrfr, rpadfr, rtlffr, rtl3fr) values " &
             "(923001, 'SANDREG', 'Sand Register', 'Fjordgata 4', '4010', 'STAVANGER', '51223344', '92233445')")
        Dim c As New Customer.Customer
        c.Load("923001", server)
        ' From the register, ralffr becomes SearchTerm, rtlffr becomes PhoneHome and rtl3fr
        ' becomes CellPhone.
        Assert.Equal({"00", "923001", "Sand Register", "Fjordgata 4", "4010", "STAVANGER", "SANDREG", "51223344", "92233445"},
                     {c.ErrorCode, c.ID, c.Name, c.Address1, c.ZipCode, c.City, c.SearchTerm, c.PhoneHome, c.CellPhone})
        ' A program that stores something for it takes it in.
        Assert.Equal("00", c.OppdaterKredittBetingelser("K4", "20", server))
        ' Once the credit terms are stored, loading still gives the register's name and mobile.
        c.Load("923001", server)
        Assert.Equal({"Sand Register", "92233445"}, {c.Name, c.CellPhone})
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J7_CreateUpdateAndSaveSpecialHegre()
        Dim server = Connect()
        ' Removes the shipping rows of customer 1. The new customer below must get an ID other
        ' than "1".
        Exec(server, "delete from qs36f.""D.RESKT"" where rktofrt = 1")
        Dim c = NewCustomer(server, "Dahl Verksted", "OSLO", "93344556")
        Assert.NotEqual("1", c.ID)
        c.Address1 = "Industriveien 9"
        c.Lev_Navn = "Dahl Lager"
        ' A second Save on the same object updates the existing customer. The reload sees the new
        ' address and delivery name, and the mobile is kept.
        c.Save(server)
        Dim again As New Customer.Customer
        again.Load(c.ID, server)
        Assert.Equal({"Industriveien 9", "Dahl Lager", "93344556"}, {again.Address1, again.Lev_Navn, again.CellPhone})
        ' The 27-field layout: no land and no delivery fields, which stay as stored.
        again.CellPhone = "93344000"
        again.Lev_Navn = "Ikke sendt"
        ' The delivery name set just before is not written by this layout. Afterwards the object
        ' holds the stored delivery name again, next to the new mobile.
        again.SaveSpecialHegre(server)
        Assert.Equal({"93344000", "Dahl Lager"}, {again.CellPhone, again.Lev_Navn})
        Dim hegre As New Customer.Customer("Dahl Hegre", "Vei 2", "0150", "OSLO")
        Forget(server, "Dahl Hegre")
        ' SaveSpecialHegre also creates a customer when no ID is set. Forget runs after the
        ' constructor but before the save.
        hegre.SaveSpecialHegre(server)
        Assert.Equal("Dahl Hegre", Customer.Customer.HentKundenavn(hegre.ID, server))
        ' A blank name is refused; a number the program does not know gives its code.
        Assert.Throws(Of Exception)(Sub() Call New Customer.Customer("").Save(server))
        ' An ID the program does not know makes Save throw, with code 99 in the message.
        Dim unknown As New Customer.Customer("Ukjent") With {.ID = "999997"}
        Assert.Equal("Feilkode 99 oppstod. Kunde ble ikke lagret.", Assert.Throws(Of Exception)(Sub() unknown.Save(server)).Message)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J7_G6_NewCustomersShippingIsStoredUnderItsOwnNumber()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.RESKT"" where rktofrt = 1")
        Forget(server, "Eik Frakt")
        ' The new customer's shipping code must be stored under its own number, with no row under
        ' customer 1. count(*) comes back as Long, hence 0L.
        Dim c As New Customer.Customer("Eik Frakt", "Vei 3", "0150", "OSLO") With {.Forsendelse = "P"}
        c.Save(server)
        Assert.Equal("P", Scalar(server, "select rforfrt from qs36f.""D.RESKT"" where rktofrt = ?", c.ID))
        Assert.Equal(0L, Scalar(server, "select count(*) from qs36f.""D.RESKT"" where rktofrt = 1"))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J7_G7_SavingAListHitKeepsTheRestOfTheRecord()
        Dim server = Connect()
        Dim s = NewCustomer(server, "Foss Marina", "OSLO", "47788990")
        ' A list hit is only partly loaded. Saving it after one change must keep the mobile number
        ' that the list did not read.
        Dim hit = New Customer.CustomerList3("foss marina", "", "", server).Single
        hit.Address1 = "Bryggen 5"
        hit.Save(server)
        Dim c As New Customer.Customer
        c.Load(s.ID, server)
        Assert.Equal({"Bryggen 5", "47788990"}, {c.Address1, c.CellPhone})
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J8_DeleteCustomer()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Gran Slett")
        Dim d = NewCustomer(server, "Gran Overstyr")
        ' Both delete routes return "00", after which no name with the word is found. Deleting the
        ' same customer again returns "99".
        Assert.Equal("00", c.Delete(server))
        Assert.Equal("00", d.DeleteOverride(server))
        Assert.Empty(New Customer.CustomerList3("gran", "", "", server))
        Assert.Equal("99", c.Delete(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J9_CustomerNameByNumber()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Holm Dekk")
        Dim d = NewCustomer(server, "Holm Lakk")
        Assert.Equal({"Holm Dekk", "Holm Lakk"}, {Customer.Customer.HentKundenavn(c.ID, server), Customer.Customer.HentKundenavn(d.ID, server)})
        ' An unknown number gives an empty name rather than an exception.
        Assert.Equal("", Customer.Customer.HentKundenavn("999996", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J10_EmailOrEhfInvoiceChoice()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Iversen Regnskap")
        c.VelgKundeEpostValg(True, server)
        ' A second object holding only the ID reads the choice back: e-mail on, EHF off.
        Dim r As New Customer.Customer With {.ID = c.ID}
        r.HentKundeEpostValg(server)
        Assert.True(r.KundeEpostValgt And Not r.KundeEHFValgt)
        ' Choosing EHF turns e-mail off, and Load fills both flags as well.
        c.VelgKundeEHFValg(True, server)
        Dim loaded As New Customer.Customer
        loaded.Load(c.ID, server)
        Assert.True(loaded.KundeEHFValgt And Not loaded.KundeEpostValgt)
        ' A blank choice leaves the flags as they were.
        c.VelgKundeEHFValg(False, server)
        loaded.HentKundeEpostValg(server)
        Assert.True(loaded.KundeEHFValgt)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J11_StoreZoneAndAdvertisingReservation()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Jensen Sone")
        c.Sone = "3"
        c.ReservertReklame = "J"
        ' Zone and reservation are stored by their own call, not by Save. Both Load and a list hit
        ' read them back.
        c.OppdaterSoneOgReservasjon(server)
        Dim r As New Customer.Customer
        r.Load(c.ID, server)
        Assert.Equal({"3", "J"}, {r.Sone, r.ReservertReklame})
        Assert.Equal("J", New Customer.CustomerList3("jensen sone", "", "", server).Single.ReservertReklame)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J12_CreditAndPaymentInformation()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Kroken Kreditt")
        c.GetCreditStatus(server)
        ' A new customer has status "0" before any credit terms exist.
        Assert.Equal("0", c.CustomerCreditStatus)
        Assert.Equal("00", c.OppdaterKredittBetingelser("K2", "30", server))
        Dim kode = "", dager = "", retur = ""
        ' The three strings are filled through ByRef parameters, with the return code in the last
        ' one.
        c.HentKredittBetingelser(kode, dager, retur, server)
        Assert.Equal({"K2", "30", "00"}, {kode, dager, retur})
        c.GetCreditStatus(server)
        ' Once terms are stored, the status reads as the credit code.
        Assert.Equal("K2", c.CustomerCreditStatus)
        Exec(server, "update ixnera.kunde set betbetkode = '14', betbettekst = '14 dager netto', kredittgrense = 50000, saldo = 1250.5 where kundenr = ?", c.ID)
        ' Amounts come back with two decimals (50000 gives "50000.00", 1250.5 gives "1250.50"),
        ' and the terms text is padded to 30 characters.
        c.getExtraInfo(server)
        Assert.Equal({"14", "14 dager netto".PadRight(30), "50000.00", "1250.50"},
                     {c.Extrainfo.BetalingsbetingelseKode, c.Extrainfo.BetalingsbetingelseText, c.Extrainfo.Kredittgrense, c.Extrainfo.Saldo})
        Dim paid = NewCustomer(server, "Kroken Betalt")
        Dim unknown As New Customer.Customer With {.ID = "999995"}
        ' Unpaid items: an open balance, none, no such customer.
        Assert.Equal({"10", "00", "99"}, {c, paid, unknown}.Select(Function(k) Customer.Customer.UbetaltePosterStatus(k.ID, server)))
        ' Credit terms for an unknown customer return "99".
        Assert.Equal("99", unknown.OppdaterKredittBetingelser("K1", "10", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J13_CustomersJournals()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Lie Ordre")
        Exec(server, "delete from dagvdta.dsit001 where tdnrfs in (9100501, 9100502)")
        Exec(server, "delete from dagvdta.dsio001 where odnrfs in (9100501, 9100502)")
        ' Two journals for the customer. Only the second gets a dsio001 row, with status F.
        Exec(server, "insert into dagvdta.dsit001 (tdnrfs, tknrfs, tregfs, tsd3fs) values (9100501, ?, 'AB12345', '2024-03-05'), (9100502, ?, 'CD67890', '2024-04-01')", c.ID, c.ID)
        Exec(server, "insert into dagvdta.dsio001 (odnrfs, ostsfs) values (9100502, 'F')")
        Dim orders = c.GetOrders(server)
        Assert.Equal({"9100501", "9100502"}, orders.Select(Function(o) o.JournalId))
        ' Stored dates come back as day.month.year with dots. F reads as "Fakturert", and a
        ' journal without a dsio001 row has an empty status.
        Assert.Equal({"05.03.2024", "01.04.2024"}, orders.Select(Function(o) o.CreatedDate))
        Assert.Equal({"", "Fakturert"}, orders.Select(Function(o) o.Status))
        ' An unknown customer gives an empty list, not Nothing or an error.
        Assert.Empty(New Customer.Customer With {.ID = "999994"}.GetOrders(server))
        ' Open orders: the order on a sold vehicle is left out.
        Dim n = CInt(c.ID)
        ' Also removes every other order of the customer, so Single below sees only these two.
        Exec(server, "delete from ixnera.ordre where ordrenr in (7700503, 7700504) or kundenr = ?", n)
        ' Order 7700503 is on a vehicle with eiendom S, the one expected to be left out.
        Exec(server, "insert into ixnera.ordre (ordrenr, kundenr, regnr, eiendom) values (7700503, ?, 'CT5SOLGT', 'S'), (7700504, ?, 'CD67890', '')", n, n)
        Dim open = Customer.Customer.GetOpenOrders(c, server)
        ' Each value is trimmed: order number, customer number, name, then two empty fields.
        Assert.Equal({"7700504", c.ID, "Lie Ordre", "", ""}, open.Single.Select(Function(v) v.Trim))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J14_CustomerRemarks()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Moe Merknad")
        Dim first = c.AddRemark("Ring før levering", "J", server)
        Dim second = c.AddRemark("Betaler kontant", "N", server)
        ' Sequence numbers have three digits, zero-padded, counting from 001 for each customer.
        Assert.Equal({"001", "002", c.ID}, {first.Sequence, second.Sequence, second.CustomerID})
        Dim remarks = c.GetRemarks(server)
        Assert.Equal({"Ring før levering", "Betaler kontant"}, remarks.Select(Function(r) r.Text))
        Assert.Equal({"J", "N"}, remarks.Select(Function(r) r.Displaycode))
        ' An unknown customer gives no remarks.
        Assert.Empty(New Customer.Customer With {.ID = "999993"}.GetRemarks(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J15_PredefinedOrderSettings()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Nes Forhand")
        Dim d = NewCustomer(server, "Nes Uten")
        ' Columns by position: customer, regnr (empty for the default row) and an array of eleven
        ' codes. The second row belongs to one vehicle.
        Exec(server, "insert into ixnera.forhandsvalg values (?, '', '{F1,M1,S1,SK1,P1,F2,M2,S2,SK2,P2,L2}'), (?, 'AB12345', '{F9,M9,S9,SK9,P9,F8,M8,S8,SK8,P8,L8}')", c.ID, c.ID)
        ' Nothing as regnr reads the default row.
        c.GetPredefined(c.ID, Nothing, server)
        Assert.True(c.Predefined.PredefinedExists)
        ' In the array, element 1 is the part-order invoice type F1, element 5 the part-order
        ' project P1, element 6 the service-order invoice type F2 and element 11 the service-order
        ' layout L2.
        Assert.Equal({"F1", "P1", "F2", "L2"}, {c.Predefined.InvoicetypePartorder, c.Predefined.ProjectnrPartorder, c.Predefined.InvoicetypeServiceorder, c.Predefined.LayoutServiceorder})
        c.GetPredefined(c.ID, "AB12345", server)
        ' With the regnr given, that vehicle's row is read: element 1 gives F9 and element 9 gives
        ' SK8.
        Assert.Equal({"F9", "SK8"}, {c.Predefined.InvoicetypePartorder, c.Predefined.SaleschannelcodeServiceorder})
        ' 51 (none kept) and 99 (no such customer) both give False.
        d.GetPredefined(d.ID, "", server)
        Assert.False(d.Predefined.PredefinedExists)
        d.GetPredefined("999992", "", server)
        Assert.False(d.Predefined.PredefinedExists)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J16_CustomerEmailAddresses()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Olsen Epost")
        c.Email = "hoved@olsen.no"
        c.Save(server)
        ' Lagre returns the saved entry with its key. The extra addresses are numbered from 2
        ' here.
        Dim a = New Customer.KundeEpost With {.KundeID = c.ID, .Epost = "faktura@olsen.no", .KontaktType = "F"}.Lagre(server)
        Dim b = New Customer.KundeEpost With {.KundeID = c.ID, .Epost = "verksted@olsen.no"}.Lagre(server)
        Assert.Equal({2, 3}, {a.DBKey, b.DBKey})
        Dim list = Customer.KundeEpost.HentEpostListe(c.ID, server)
        Assert.Equal({"faktura@olsen.no", "verksted@olsen.no"}, list.Select(Function(e) e.Epost))
        ' An entry saved without a KontaktType reads back as "P".
        Assert.Equal({"F", "P"}, list.Select(Function(e) e.KontaktType))
        ' With True, the customer's main e-mail is listed first.
        Assert.Equal("hoved@olsen.no", Customer.KundeEpost.HentEpostListe(c.ID, server, True)(0).Epost)
        b.Epost = "service@olsen.no"
        ' Saving an existing entry keeps its key, so it updates rather than adds.
        Assert.Equal(3, b.Lagre(server).DBKey)
        Assert.True(a.Slett(server))
        ' A second delete of the same entry reports False.
        Assert.False(a.Slett(server))
        Assert.Equal({"service@olsen.no"}, Customer.KundeEpost.HentEpostListe(c.ID, server).Select(Function(e) e.Epost))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J17_GdprConsent()
        Dim server = Connect()
        Dim c = NewCustomer(server, "Pettersen Samtykke")
        Dim kv = HentKontaktValg(c.ID, server)
        ' Before any consent exists, the return code is "99" and the fields are blank.
        Assert.Equal({"99", ""}, {kv.Returkode, kv.ReklameTillatt})
        kv.Mediatype = "S"
        kv.PKKInnkallingTillatt = "J"
        OppdaterKontaktValg(kv, server)
        ' Writing sets return code "00" and records the user who created the choices.
        Assert.Equal({"00", "LORDEVAN"}, {kv.Returkode, kv.OpprettetAvBruker})
        OppdaterSendtForesporsel(c.ID, server)
        kv = HentKontaktValg(c.ID, server)
        ' ForesporSendt is J once the request is marked as sent, and the earlier choices stay.
        Assert.Equal({"J", "S", "J", "LORDEVAN"}, {kv.ForesporSendt, kv.Mediatype, kv.PKKInnkallingTillatt, kv.ForrigeEndretAvBruker})
        ' A web answer: both channels, marketing and service; the rest declined.
        Dim web As New RentaTec.RestAPI.Consent.ConsentOptions With {.CustomerID = c.ID, .SMS = "1", .Email = "1",
            .Marketing = "1", .DigitalMarketing = "0", .PKK_Notification = "0", .Service_Notification = "1", .Tier_Notification = "0"}
        kv = OppdaterFraWeb(web, server)
        ' SMS and e-mail together give media type B. A declined notice reads blank, not N, even
        ' where J was stored before.
        Assert.Equal({"B", "J", "", "J", "J"}, {kv.Mediatype, kv.ReklameTillatt, kv.PKKInnkallingTillatt, kv.ServiceInnkallingTillatt, kv.ForesporSvart})
        ' The web fetch date is today's date as a short date string.
        Assert.Equal(Date.Now.ToShortDateString, kv.HentetFraWebDato)
        ' The web fetch stamp survives a later update.
        OppdaterSendtForesporsel(c.ID, server)
        Assert.Equal(Date.Now.ToShortDateString, HentKontaktValg(c.ID, server).HentetFraWebDato)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J18_CustomerFollowUpAfterAnOrder()
        Dim server = Connect()
        Exec(server, "delete from dagvdta.dsie001 where emkdfs = 'O1'")
        Assert.False(Customer.Kundeoppfolging.HarKundeoppfolgingsTekst(server))
        Exec(server, "insert into dagvdta.dsie001 (emkdfs, eseqfs, etxtfs) values ('O1', 2, 'Takk for besøket')")
        Assert.False(Customer.Kundeoppfolging.HarKundeoppfolgingsTekst(server))
        Exec(server, "insert into dagvdta.dsie001 (emkdfs, eseqfs, etxtfs) values ('O1', 1, 'Hvordan gikk det?')")
        Assert.True(Customer.Kundeoppfolging.HarKundeoppfolgingsTekst(server))
        ' The follow-up text goes to the order customer's mobile, in the message queue.
        Dim c = NewCustomer(server, "Rud Oppfølging", "OSLO", "41800018")
        Exec(server, "delete from dagvdta.dsif001 where ftnrfs = '41800018'")
        Exec(server, "delete from ixnera.ordre where ordrenr = 7700518")
        ' The order ties the customer to the message, so the SMS goes to that customer's mobile.
        Exec(server, "insert into ixnera.ordre (ordrenr, kundenr, regnr) values (7700518, ?, 'CT18SMS')", CInt(c.ID))
        Customer.Kundeoppfolging.LeggInnKundeoppfolgingSMS("7700518", server)
        Dim queued = New Customer.MessageCenter().GetMessageLog("41800018", server).Single
        ' The text lines are joined in sequence order with a space, and the queued message has
        ' status 97.
        Assert.Equal({"Hvordan gikk det? Takk for besøket", "97"}, {queued.Message.Trim, queued.Status})
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J21_MessageHistoryAndQueue()
        Dim server = Connect()
        Exec(server, "delete from dagvdta.dsif001 where fmnrfs between 9100001 and 9100003")
        ' Two SMS to one number and one e-mail, all with status 97.
        Exec(server, "insert into dagvdta.dsif001 (fmnrfs, ftnrfs, feadfs, ftxtfs, fsd2fs, fsk2fs, fstsfs) values " &
             "(9100001, '91100001', '', 'Bilen er klar', '20240305', '080000', '97'), " &
             "(9100002, '91100001', '', 'Husk PKK', '20240320', '090000', '97'), " &
             "(9100003, '', 'kunde@ct5.no', 'Faktura', '20240310', '100000', '97')")
        Dim mc As New Customer.MessageCenter
        Dim h = mc.MsgHistorikk("91100001", "20240301", "20240331", server)
        ' Newest first: the later SMS is listed before the earlier one.
        Assert.Equal({"Husk PKK", "Bilen er klar"}, h.Select(Function(i) i.tekst.Trim))
        Assert.True(h(0).erSms)
        Dim mail = mc.MsgHistorikk("kunde@ct5.no", "20240301", "20240331", server).Single
        Assert.Equal({"kunde@ct5.no", "9100003"}, {mail.mottaker.Trim, mail.linjenr})
        Assert.False(mail.erSms)
        ' An empty recipient gives messages for all recipients within the dates.
        Assert.Equal(1, mc.MsgHistorikk("", "20240319", "20240321", server).Where(Function(i) i.linjenr = "9100002").Count)
        Dim log = mc.GetMessageLog("91100001", server)
        ' GetMessageLog also lists the newest message first.
        Assert.Equal({"Husk PKK", "20240320", "9100002", "97"}, {log(0).Message.Trim, log(0).Planned_Send_Date, log(0).LinjeNr, log(0).Status})
        ' The first delete reports True and a repeat reports False, leaving only the other SMS.
        Assert.True(mc.DeleteMessage("9100002", server))
        Assert.False(mc.DeleteMessage("9100002", server))
        Assert.Equal({"9100001"}, mc.GetMessageLog("91100001", server).Select(Function(m) m.LinjeNr))
        Exec(server, "delete from dagvdta.dsie001 where emkdfs = 'T1'")
        ' The lines are inserted out of order. The expected text starts with a space, and ":/N"
        ' turns into a blank, which leaves two spaces between the lines.
        Exec(server, "insert into dagvdta.dsie001 (emkdfs, eseqfs, etxtfs) values ('T1', 2, 'Hilsen verkstedet'), ('T1', 1, 'Takk for meldingen:/N')")
        Assert.Equal(" Takk for meldingen  Hilsen verkstedet", RentaTec.SMS.StoredMessages.ConfirmMessage(server))
        server.Close()
    End Sub
End Class
