Imports RentaTec.Biladministrasjon
Imports RentaTec.CarSettings

''' <summary>Vehicles part 2: master data in both models, other services, pick lists.</summary>
Public Class VehicleMasterTests

    ''' <summary>A registered vehicle with owner 928001 (Kari Eier), colour R01 (Rød), model code, gear AUT, stock period 1
    ''' (location, arrival, reservation) and, when sold, sale 1 registered on 5 March 2024.</summary>
    Private Shared Sub Register(server As Iseries.Server, regnr As String, Optional sold As Boolean = True)
        ' Each entry packs a table name and its registration-number column as "table|column". The
        ' loop clears every row of this regnr from the four tables before new rows are inserted,
        ' so repeated runs start from the same state.
        For Each t In {"BREG|bregfb", "BLAG|lregfb", "BSLG|sregfb", "BMRK|mregfb"}
            Exec(server, "delete from qs36f.""D." & t.Split("|"c)(0) & """ where " & t.Split("|"c)(1) & " = ?", regnr)
        Next
        ' The owner customer is deleted and then inserted again, so the insert cannot collide with
        ' a row from an earlier run. The BREG row's benrfb points at this customer number, which
        ' lets the loaders resolve an owner name.
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr = 928001")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr, radrfr) values (928001, 'Kari Eier', 'Veien 1')")
        ' Code-table rows are keyed by type and key. The test that loads through Bil expects type
        ' 'B' to give the colour text and type 'A' to give the model-code text.
        Exec(server, "delete from qs36f.""D.BKOD"" where (xtypfb, xkeyfb) in (('B', 'R01'), ('A', 'VHJ28MK'))")
        Exec(server, "insert into qs36f.""D.BKOD"" values ('B', 'R01', 'Rød'), ('A', 'VHJ28MK', 'V70 2.4')")
        ' The placeholders are filled in order: the regnr, a chassis number of "YV1" plus the
        ' regnr, an internal number of "I" plus the regnr, and bsssfb as 1 or 0 depending on sold.
        Exec(server, "insert into qs36f.""D.BREG"" (bregfb, bmrkfb, bmkdfb, bmbtfb, bmarfb, bfrgfb, bchnfb, benrfb, bfkufb, bgarfb, bathfb, bbkdfb, bbtpfb, " &
             "bkmsfb, bnnrfb, binrfb, bavufb, bslsfb, bsssfb) values (?, 'VOLVO', 'VHJ28MK', 'V70 D5', 2019, 20190615, ?, 928001, 'R01', 'AUT', 'FO', 'B', 'P', 32000, 'N7', ?, 10101, 1, ?)",
             regnr, "YV1" & regnr, "I" & regnr, If(sold, 1, 0))
        ' This creates stock period 1 with location L1, an arrival date, a reservation-to date and
        ' an expected price of 250000. The load tests read these values back.
        Exec(server, "insert into qs36f.""D.BLAG"" (lregfb, lseqfb, llstfb, lidtfb, lrasfb, lrtdfb, lfprfb) values (?, 1, 'L1', 20240105, '004', 20240120, 250000)", regnr)
        ' The sale row is added only for a sold vehicle. With sold:=False the vehicle has no sale
        ' sequence, and Siste_regdato loads empty.
        If sold Then Exec(server, "insert into qs36f.""D.BSLG"" (sregfb, sseqfb, srgdfb) values (?, 1, 20240305)", regnr)
    End Sub

    ''' <summary>
    ''' Returns one BREG column as trimmed text. Because of the ::text cast, a numeric column comes
    ''' back in plain form, for example "45000". The column name is pasted into the SQL, so callers
    ''' pass fixed column names.
    ''' </summary>
    Private Shared Function Field(server As Iseries.Server, regnr As String, column As String) As String
        Return Scalar(server, "select trim(" & column & "::text) from qs36f.""D.BREG"" where bregfb = ?", regnr).ToString
    End Function

    <Fact>
    Public Sub VH_J28_LoadVehicleBiladministrasjon()
        Dim server = Connect()
        Register(server, "VHJ28A1", sold:=False)
        Register(server, "VHJ28B1")
        Dim kj As New Bil
        ' VHJ28A1 was registered without a sale row. Siste_regdato and Serviceavtale_til_dato
        ' therefore come back as empty strings, which gives the two trailing empty fields in the
        ' expected string.
        kj.HentOpplysninger("VHJ28A1", server) ' no sale row
        Dim o = kj.Opplysninger
        ' The colour and model texts come from the code table rows inserted in Register, not from
        ' the raw codes R01 and VHJ28MK.
        Assert.Equal("True|VOLVO|V70 2.4|928001 Kari Eier|Rød|AUT|2019|20190615||", String.Join("|", o.Finnes, o.Bilmerke.Trim, o.Modellkodetekst.Trim,
            o.Kundenr_eier & " " & o.Kundenavn_eier.Trim, o.Utv_farge_tekstFraKode.Trim, o.Geartype.Trim, o.Aarsmodell, o.Forste_regdato, o.Siste_regdato, o.Serviceavtale_til_dato))
        ' LagerSekvens is filled from stock period 1. The arrival date is shown as dd/MM/yyyy and
        ' the price with a comma and two decimals.
        Assert.Equal("05/01/2024 L1 250000,00", kj.LagerSekvens.AnkommetLagerDato & " " & kj.LagerSekvens.Lagersted.Trim & " " & kj.LagerSekvens.ForventetSalgspris)
        Dim solgt As New Bil
        solgt.HentOpplysninger("VHJ28B1", server)
        ' For a sold vehicle, Siste_regdato is taken from the sale row's srgdfb, and the current
        ' sale sequence is 1.
        Assert.Equal("20240305 1", solgt.Opplysninger.Siste_regdato & " " & solgt.SolgtSekvens.Sekvens)
        Dim ingen As New Bil
        ' An unknown regnr does not throw; it only leaves Finnes False.
        ingen.HentOpplysninger("VHJ28X9", server)
        Assert.False(ingen.Opplysninger.Finnes)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J29_SaveVehicleBiladministrasjonBothPrograms()
        Dim server = Connect()
        Register(server, "VHJ29A1")
        Dim kj As New Bil
        kj.HentOpplysninger("VHJ29A1", server)
        kj.Opplysninger.Siste_kmstand = "45000"
        kj.Opplysninger.Leasing_utlopsdato = "20270101"
        kj.Opplysninger.LeasingVerdikode = "L2"
        ' The save reports no errors. The next assertion checks that only the edited columns
        ' changed: bavufb keeps its registered value 10101 and the gear stays AUT.
        Assert.False(kj.LagreBilOpplysninger(server).FeilFinnes)
        Assert.Equal("45000 20270101 10101 L2 AUT", String.Join(" ", Field(server, "VHJ29A1", "bkmsfb"), Field(server, "VHJ29A1", "bldufb"),
            Field(server, "VHJ29A1", "bavufb"), Field(server, "VHJ29A1", "bvkdfb"), Field(server, "VHJ29A1", "bgarfb")))
        ' The Car model reads the same BREG row, so it sees the kilometre reading just saved
        ' through Bil.
        Dim car As New Car
        car.load("VHJ29A1", server, True)
        Assert.Equal(45000, car.Km)
        kj.Opplysninger.Geartype = "MANUELL"
        kj.Opplysninger.LeasingVerdikode = "XX"
        ' The older save writes the gear (MANUELL) but leaves bvkdfb at L2, so the leasing value
        ' code XX set above is not stored by this path.
        Assert.False(kj.LagreBilOpplysninger_old(server).FeilFinnes)
        Assert.Equal("MANUELL L2", Field(server, "VHJ29A1", "bgarfb") & " " & Field(server, "VHJ29A1", "bvkdfb"))

        ' Month 13 is not a valid date and "12a" is not a number. The error object marks each bad
        ' field with "X" and leaves valid fields such as Siste_kmstand empty.
        kj.Opplysninger.Forste_regdato = "20191345"
        kj.Opplysninger.Vekt = "12a"
        kj.Opplysninger.Siste_kmstand = "50000"
        Dim feil = kj.LagreBilOpplysninger(server)
        Assert.True(feil.FeilFinnes)
        Assert.Equal("X|X||", feil.Forste_regdato & "|" & feil.Vekt & "|" & feil.Siste_kmstand & "|" & feil.Innkallingskode)
        ' Because of the errors, nothing is written: the kilometre reading is still the 45000 from
        ' the first save, not 50000.
        Assert.Equal("45000", Field(server, "VHJ29A1", "bkmsfb"))
        Dim ukjent As New Bil
        ukjent.Opplysninger.Regnr = "VHJ29X9"
        ' Saving a regnr that has no BREG row is reported as an error rather than inserting a new
        ' vehicle.
        Assert.True(ukjent.LagreBilOpplysninger(server).FeilFinnes)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J30_LoadVehicleCarModelBothLayoutsAndBySql()
        Dim server = Connect()
        Register(server, "VHJ30A1")
        Dim car As New Car
        ' The regnr is passed with an apostrophe in it, and the assertion expects RegNr without
        ' it.
        car.load("VHJ'30A1", server)
        ' ColorExt holds the colour text, not the code. Dates come back as Date values, and
        ' Transmission.AppCode carries the gear code AUT.
        Assert.Equal("VHJ30A1|VOLVO|Rød|2019|15.06.2019|05.03.2024|L1|05.01.2024|20.01.2024|250000|AUT|B|P|928001|N7|32000",
            String.Join("|", car.RegNr, car.Brand, car.ColorExt, car.ModelYear, car.FirstRegDate.ToShortDateString, car.LastRegDate.ToShortDateString, car.Location,
                        car.ArrivedDate.ToShortDateString, car.ReservedAgentDate.ToShortDateString, car.ExpectedPrice, car.Transmission.AppCode, car.CarCode, car.CarType,
                        car.CustomerId, car.NokkelNr, car.Km))
        ' A found vehicle leaves Status empty; compare the "51" for an unknown regnr further down.
        Assert.Equal("", car.Status)
        ' The reservation date is read as dd/mm/yyyy like the other dates, whatever the culture.
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            car.load("VHJ30A1", server)
            Assert.Equal(New Date(2024, 1, 20), car.ReservedAgentDate)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
        ' i5_wg_version is a shared setting, so it is restored in Finally. With "01600", load
        ' takes the older layout, in which NokkelNr is not filled.
        Dim eldre = SystemSettings.i5_wg_version
        Try
            SystemSettings.i5_wg_version = "01600"
            Dim gammel As New Car
            gammel.load("VHJ30A1", server, True)
            Assert.Equal("VOLVO|", gammel.Brand & "|" & gammel.NokkelNr)
        Finally
            SystemSettings.i5_wg_version = eldre
        End Try
        Dim ukjent As New Car
        ' An unknown regnr keeps the requested RegNr and sets Status to "51".
        ukjent.load("VHJ30X9", server)
        Assert.Equal("VHJ30X9 51", ukjent.RegNr & " " & ukjent.Status)
        ' bavufb is given a yyyymmdd value, and loadx shows it as ServiceAppointementDate
        ' (01.09.2025).
        Exec(server, "update qs36f.""D.BREG"" set bavufb = 20250901 where bregfb = 'VHJ30A1'")
        Dim x As New Car
        x.loadx("VHJ30A1", server)
        ' Unlike load, loadx leaves the colour as the code R01 and exposes the owner through
        ' Customer.Name.
        Assert.Equal("VOLVO 2019 R01 Kari Eier 15.06.2019 05.03.2024 01.09.2025", String.Join(" ", x.Brand, x.ModelYear, x.ColorExt, x.Customer.Name, x.FirstRegDate.ToShortDateString, x.LastRegDate.ToShortDateString, x.ServiceAppointementDate.ToShortDateString)) ' model year by BMARFB
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J31_SaveVehicleCarModel()
        Dim server = Connect()
        Register(server, "VHJ31A1")
        Dim car As New Car
        car.load("VHJ31A1", server, True)
        car.Km = 61000
        car.ModelYear = 2020
        car.Transmission = New Transmission("Manuell", 1, "MANUELL")
        car.Location = "L2"
        car.LastRegDate = New Date(2024, 4, 2)
        car.Kmdate = New Date(2024, 3, 28)
        car.CarCode = "D"
        ' The values are changed on the Car model and saved once. They are then checked through
        ' the Bil model, which reads the same tables.
        car.Save(server)
        Dim kj As New Bil
        kj.HentOpplysninger("VHJ31A1", server)
        ' The location L2 lands in the stock period, while the owner and key number set in
        ' Register survive the save unchanged.
        Assert.Equal("61000 2020 MANUELL 20240402 L2 928001 N7", String.Join(" ", kj.Opplysninger.Siste_kmstand, kj.Opplysninger.Aarsmodell, kj.Opplysninger.Geartype.Trim,
            kj.Opplysninger.Siste_regdato, kj.LagerSekvens.Lagersted.Trim, kj.Opplysninger.Kundenr_eier, kj.Opplysninger.Nokkelnr.Trim))
        Dim again As New Car
        again.load("VHJ31A1", server, True)
        ' Kmdate has no column in the Bil assertions, so it is checked by reloading through Car.
        Assert.Equal(New Date(2024, 3, 28), again.Kmdate)
        ' CarCode is stored in bbkdfb. CarType was not changed and stays P.
        Assert.Equal("D P", Field(server, "VHJ31A1", "bbkdfb") & " " & Field(server, "VHJ31A1", "bbtpfb"))
        ' The save leaves the first registration date and the stock reservation date as they were.
        Assert.Equal("20190615 20240120", Field(server, "VHJ31A1", "bfrgfb") & " " & Scalar(server, "select lrtdfb::text from qs36f.""D.BLAG"" where lregfb = 'VHJ31A1'").ToString)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J32_FindRegnrBySearchTermVinOrInternalNumber()
        Dim server = Connect()
        Register(server, "VHJ32A1")
        ' The VIN and internal number are set to values that differ from the regnr, so each lookup
        ' below really goes through its own column.
        Exec(server, "update qs36f.""D.BREG"" set bchnfb = 'YV1VHJ32AB', binrfb = 'in-32' where bregfb = 'VHJ32A1'")
        ' The search term is trimmed and matched without regard to case. The same call also finds
        ' the vehicle by its internal number written in upper case.
        Assert.Equal("VHJ32A1", Bil.FinnRegnrFraSokebegrep(" vhj32a1", server).Regnr)
        Assert.Equal("VHJ32A1", Bil.FinnRegnrFraSokebegrep("IN-32", server).Regnr)
        Assert.Equal("", Bil.FinnRegnrFraSokebegrep("VHJ32X9", server).Regnr)
        ' FinnRegnr matches the VIN exactly and leaves Status empty on a hit. The lower-case VIN
        ' on the next line finds nothing.
        Assert.Equal("|VHJ32A1", Bil.FinnRegnr("YV1VHJ32AB", server).Status & "|" & Bil.FinnRegnr("YV1VHJ32AB", server).Regnr)
        Assert.Equal("", Bil.FinnRegnr("yv1vhj32ab", server).Regnr)
        ' Formats a lookup result as "Kode|Regnr" so each case fits in one assertion.
        Dim s = Function(o As Bil.RegnrOppslagStatus) o.Kode & "|" & o.Regnr
        ' The VIN and internal-number lookups trim their input and ignore case; a hit has an empty
        ' Kode.
        Assert.Equal("|VHJ32A1", s(Bil.FinnRegnrFraVin(" yv1vhj32ab ", server)))
        Assert.Equal("|VHJ32A1", s(Bil.FinnRegnrFraInternnr(" In-32", server)))
        Assert.Equal("|VHJ32A1", s(Bil.FinnRegnrFraVinEllerInternnr("in-32", server)))
        ' A VIN that matches nothing returns Kode "IF" with an empty Regnr. A Nothing internal
        ' number on the next line returns "X".
        Assert.Equal("IF|", s(Bil.FinnRegnrFraVin("NOPE", server)))
        Assert.Equal("X|", s(Bil.FinnRegnrFraInternnr(Nothing, server)))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J33_DeregisterAndReinstate()
        Dim server = Connect()
        Register(server, "VHJ33A1")
        ' Deregistering sets bkodfb to "U". The VIN lookup then reports "U" as its Kode, and the
        ' loaded vehicle shows Utmeldt.
        Assert.True(Bil.UtmeldRegnr("VHJ33A1", server))
        Assert.Equal("U", Bil.FinnRegnrFraVin("YV1VHJ33A1", server).Kode)
        Dim kj As New Bil
        kj.HentOpplysninger("VHJ33A1", server)
        Assert.True(kj.Opplysninger.Utmeldt)
        Assert.True(Bil.GjeninntaRegnr("VHJ33A1", server))
        ' Reinstating empties bkodfb again.
        Assert.Equal("", Field(server, "VHJ33A1", "bkodfb"))
        ' Deregistering a regnr that does not exist still returns True.
        Assert.True(Bil.UtmeldRegnr("VHJ33X9", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J34_ViewOrChangeInternalNumber()
        Dim server = Connect()
        Register(server, "VHJ34A1")
        Dim nr = "?"
        ' In "vis" mode, nr is an output and receives the stored internal number; the "?" passed
        ' in is overwritten.
        Car.EndreInternNr("vis", "VHJ34A1", nr, server)
        Assert.Equal("IVHJ34A1", nr)
        nr = "NY-34"
        Car.EndreInternNr("endre", "VHJ34A1", nr, server)
        Assert.Equal("NY-34", Field(server, "VHJ34A1", "binrfb"))
        nr = ""
        ' An empty nr in "endre" mode leaves the stored internal number unchanged.
        Car.EndreInternNr("endre", "VHJ34A1", nr, server)
        Assert.Equal("NY-34", Field(server, "VHJ34A1", "binrfb"))
        nr = "keep"
        ' The mode is compared exactly. "Vis" with a capital is not treated as "vis", and nr comes
        ' back empty instead of holding the stored value.
        Car.EndreInternNr("Vis", "VHJ34A1", nr, server)
        Assert.Equal("", nr)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J35_VehicleNotes()
        Dim server = Connect()
        Register(server, "VHJ35A1")
        Dim kj As New Bil
        kj.Opplysninger.Regnr = "VHJ35A1"
        ' Each note is stored under the ID passed in, not numbered by insertion order.
        kj.NyMerknad("Ripe i lakken", 2, server)
        kj.NyMerknad("Ny eier", 1, server)
        kj.EndreMerknad("Ripe i lakk, venstre dør", 2, server)
        ' Changing a note ID that does not exist adds nothing; the list below still has exactly
        ' two notes.
        kj.EndreMerknad("Finnes ikke", 9, server)
        ' Merknader returns the notes ordered by ID, and the text of note 2 is the edited one.
        Assert.Equal({"1 Ny eier", "2 Ripe i lakk, venstre dør"}, kj.Merknader(server).Select(Function(m) m.ID & " " & m.Tekst.Trim))
        kj.SlettMerknad(1, server)
        Assert.Equal({2}, kj.Merknader(server).Select(Function(m) m.ID))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J36_RemarksThroughPrograms()
        Dim server = Connect()
        ' The remarks table is cleared first, because AddRemark continues numbering from the
        ' existing rows; otherwise the first remark would not get 001.
        Exec(server, "delete from ixnera.merknad where regnr = 'VHJ36A1'")
        Dim car As New Car With {.RegNr = "VHJ36A1"}
        Dim r = car.AddRemark("Ring kunden", "J", server)
        ' The sequence is three digits with leading zeros. CustomerID stays empty and the display
        ' code is kept as given.
        Assert.Equal("VHJ36A1||001|Ring kunden|J", String.Join("|", r.Regnr, r.CustomerID, r.Sequence, r.Text, r.Displaycode))
        Assert.Equal("002", car.AddRemark("Henter selv", "", server).Sequence)
        Assert.Equal({"001 Ring kunden", "002 Henter selv"}, car.GetRemarks(server).Select(Function(x) x.Sequence & " " & x.Text))
        ' A regnr with no remarks yields an empty list, not Nothing.
        Assert.Empty(New Car With {.RegNr = "VHJ36X9"}.GetRemarks(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J37_ComputeKidFromChassis()
        Dim server = Connect()
        Dim kj As New Bil
        kj.Opplysninger.Chassisnr = " WVWZZZ1KZAW123456 "
        ' The 14-digit result starts with "00", then the prefix 4711, then six digits ending in
        ' the chassis's trailing digits, then one final digit. The spaces around the chassis
        ' number do not change it.
        Assert.Equal("00471101234568", kj.BeregneKIDChassis("4711", server))
        kj.Opplysninger.Chassisnr = "ABCDEFGH12345"
        ' A shorter chassis still gives six digits in the middle, padded with a leading zero here.
        Assert.Equal("00471100123457", kj.BeregneKIDChassis("4711", server))
        kj.Opplysninger.Chassisnr = "AB1"
        ' A chassis of only three characters is too short to take the digits from and throws
        ' ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() kj.BeregneKIDChassis("4711", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J38_PkkStatusOnWorkshopOrder()
        Dim server = Connect()
        Register(server, "VHJ38A1")
        Register(server, "VHJ38B1")
        Exec(server, "delete from ixnera.pkkordre where regnr in ('VHJ38A1', 'VHJ38B1')")
        Exec(server, "delete from ixnera.pkkdato where chassisnr in ('YV1VHJ38A1', 'YV1VHJ38B1')")
        ' The two vehicles share the same last inspection date, but their next inspection is 30
        ' days and 400 days away. This makes InPeriod True for the first and False for the second.
        Exec(server, "insert into ixnera.pkkdato values ('YV1VHJ38A1', '2023-03-05', current_date + 30), ('YV1VHJ38B1', '2023-03-05', current_date + 400)")
        Dim car As New Car With {.RegNr = "VHJ38A1"}
        Dim p = car.GetPkkStatus(server)
        ' The dates come back as dd/MM/yyyy text.
        Assert.Equal("05/03/2023|" & Date.Today.AddDays(30).ToString("dd\/MM\/yyyy") & "|True", p.LastPkk & "|" & p.NextPkk & "|" & p.InPeriod)
        Assert.False(New Car With {.RegNr = "VHJ38B1"}.GetPkkStatus(server).InPeriod)
        ' The PKK mark is tied to one workshop order. Order 38002 for the same vehicle stays
        ' unchecked, and FjernPkkStatus clears only 38001.
        car.SetPkkStatus("38001", server)
        Assert.True(WorkShop.WorkshopOrder.GetPkkStatus("38001", "VHJ38A1", server).Checked)
        Assert.False(WorkShop.WorkshopOrder.GetPkkStatus("38002", "VHJ38A1", server).Checked)
        car.FjernPkkStatus("38001", server)
        Assert.False(WorkShop.WorkshopOrder.GetPkkStatus("38001", "VHJ38A1", server).Checked)
        ' With no PKK row, LastPkk is blank and InPeriod is False.
        Assert.Equal("|False", New Car With {.RegNr = "VHJ38X9"}.GetPkkStatus(server).LastPkk.Trim & "|" & New Car With {.RegNr = "VHJ38X9"}.GetPkkStatus(server).InPeriod)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J39_CustomerLinks()
        Dim server = Connect()
        Register(server, "VHJ39A1")
        Dim car As New Car With {.RegNr = "VHJ39A1"}
        Dim eier = "", bruker = "", betaler = "", leaser = ""
        car.GetCustomerRefs(eier, bruker, betaler, leaser, server)
        ' Only the owner is set by Register; user, payer and leaser come back as "0".
        Assert.Equal("928001 0 0 0", String.Join(" ", eier, bruker, betaler, leaser))
        car.UpdateCustomerRefs("928001", "939002", "939003", "939004", server)
        ' The optional last argument names the regnr to read, here the same vehicle.
        car.GetCustomerRefs(eier, bruker, betaler, leaser, server, "VHJ39A1")
        Assert.Equal("928001 939002 939003 939004", String.Join(" ", eier, bruker, betaler, leaser))
        ' The leaser number is stored in bdnrfb.
        Assert.Equal("939004", Field(server, "VHJ39A1", "bdnrfb"))
        ' A Car with no RegNr throws a plain Exception. Assert.Throws requires exactly that type,
        ' not a subclass.
        Assert.Throws(Of Exception)(Sub() Call New Car().GetCustomerRefs(eier, bruker, betaler, leaser, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J40_BrandAndModelTexts()
        Dim server = Connect()
        Register(server, "VHK40A1")
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'J' and xkeyfb = 'VOLVO'")
        ' Code type 'J' holds the brand text. Together with the type 'A' row from Register, it
        ' gives both the brand text and the model text.
        Exec(server, "insert into qs36f.""D.BKOD"" values ('J', 'VOLVO', 'Volvo')")
        Dim mk = "", mt = "", modk = "", modt = "", ot = ""
        Dim car As New Car
        car.HentTekster("VHK40A1", mk, mt, modk, modt, ot, server)
        ' The fifth output, "V70 D5", is the bmbtfb value written by Register, not a code-table
        ' text.
        Assert.Equal("VOLVO|Volvo|VHJ28MK|V70 2.4|V70 D5", String.Join("|", mk, mt, modk, modt, ot))
        ' The outputs are ByRef and still hold the previous vehicle's values; an unknown regnr
        ' must clear all five.
        car.HentTekster("VHK40X9", mk, mt, modk, modt, ot, server)
        Assert.Equal("||||", String.Join("|", mk, mt, modk, modt, ot))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J41_HyundaiCampaignCodes()
        Dim server = Connect()
        Exec(server, "delete from ixnera.kampanjekode where regnr in ('VHK41A1', 'VHK41X9')")
        Exec(server, "insert into ixnera.kampanjekode values ('VHK41A1', 'K2'), ('VHK41A1', 'K1')")
        ' The status code "00" comes first. The codes follow sorted, K1 before K2, although K2 was
        ' inserted first.
        Assert.Equal({"00", "K1", "K2"}, New Car With {.RegNr = "VHK41A1"}.KampanjekoderHyundai(server))
        ' For an unknown regnr, the shared overload returns status "51" and one empty code.
        Assert.Equal({"51", ""}, Car.KampanjekoderHyundai("VHK41X9", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J42_NextServiceInfoReadAndUpdate()
        Dim server = Connect()
        Register(server, "VHK42A1")
        Exec(server, "delete from ixnera.tilleggsinfo where regnr = 'VHK42A1'")
        ' A registered vehicle with no extra-info row gives "51". An unregistered regnr, two lines
        ' below the update calls, gives "01" instead.
        Assert.Equal("51", KjoretoyTilleggsinfo.BehandleTilleggsinfo("VHK42A1", server).Sys_Feilkode)
        ' The first update, in lower-case "oppdater" mode, stores 062025 and returns "00".
        Assert.Equal("00", KjoretoyTilleggsinfo.BehandleTilleggsinfo("VHK42A1", server, "oppdater", "062025").Sys_Feilkode)
        Dim info = KjoretoyTilleggsinfo.BehandleTilleggsinfo("VHK42A1", server, "Oppdater", "072026")
        ' The call with "Oppdater" and 072026 still returns 062025 as the stored month and year,
        ' with Ledig20 empty.
        Assert.Equal("062025|00|", info.NesteServiceMndAar & "|" & info.Sys_Feilkode & "|" & info.Ledig20)
        Assert.Equal("01", KjoretoyTilleggsinfo.BehandleTilleggsinfo("VHK42X9", server).Sys_Feilkode)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J43_RegistrationNumberTransfer()
        Dim server = Connect()
        ' The work table is dropped, so LeggTilOvergang has to create it and return its name in
        ' fil.
        Exec(server, "drop table if exists qs36f.""NROVLORDEV""")
        Register(server, "VHK43A1")
        Register(server, "VHK43C1")
        ' The target numbers are removed beforehand, so the transfer renames onto free
        ' registration numbers.
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb in ('VHK43B1', 'VHK43D')")
        Exec(server, "delete from qs36f.""D.BLAG"" where lregfb = 'VHK43B1'")
        Dim fil = "", kode = ""
        BilAdmin.Nummerovergang.LeggTilOvergang(fil, "VHK43X9", "VHK43Y9", kode, server)
        ' An unknown from-number gives "51", and fil stays empty.
        Assert.Equal("51", kode)
        BilAdmin.Nummerovergang.LeggTilOvergang(fil, "VHK43A1", "VHK43B1", kode, server)
        Assert.Equal("NROVLORDEV 00", fil & " " & kode)
        BilAdmin.Nummerovergang.LeggTilOvergang(fil, "VHK43C1", "VHK43D", kode, server)
        ' A to-number shorter than 7 characters is left out of the list.
        Assert.Equal({"VHK43A1>VHK43B1"}, BilAdmin.Nummerovergang.HentFraArbeidsFil(fil, server).Select(Function(i) i.fraNr & ">" & i.tilNr))
        ' Removing the C1 entry means the run below leaves VHK43C1 untouched.
        Assert.True(BilAdmin.Nummerovergang.SlettFraArbeidsFil(fil, New BilAdmin.Nummerovergang.ArbeidsFileItem With {.fraNr = "VHK43C1", .tilNr = "VHK43D"}, server))
        Assert.True(BilAdmin.Nummerovergang.KjorOvergang(fil, server))
        ' After the run, BREG holds B1 (renamed from A1) and the untouched C1. The stock period
        ' has moved to B1.
        Assert.Equal("VHK43B1 VHK43C1|1", Scalar(server, "select string_agg(trim(bregfb), ' ' order by bregfb) from qs36f.""D.BREG"" where bregfb like 'VHK43%'").ToString &
                     "|" & Scalar(server, "select count(*) from qs36f.""D.BLAG"" where lregfb = 'VHK43B1'").ToString)
        ' A completed run empties the work file.
        Assert.Empty(BilAdmin.Nummerovergang.HentFraArbeidsFil(fil, server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J44_BrandLists()
        Dim server = Connect()
        Exec(server, "delete from dagvdta.autsysmrk where mrkkod in (9441, 9442)")
        ' The second brand's name starts with "*". The brand list below leaves it out.
        Exec(server, "insert into dagvdta.autsysmrk values (9441, 'Vhj44 Merke', 'VHK44MRK'), (9442, '*Vhj44 Gammel', '')")
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'J' and xkeyfb = 'VHK44MRK'")
        Exec(server, "insert into qs36f.""D.BKOD"" values ('J', 'VHK44MRK', 'Vhj44 Merke')")
        Dim liste = Cars.HentBilmerkeliste(server)
        Assert.Equal({"9441 Vhj44 Merke VHK44MRK"}, liste.Where(Function(m) m.Merke.StartsWith("Vhj44") OrElse m.Merke.StartsWith("*Vhj44")).Select(Function(m) m.MerkeID & " " & m.Merke & " " & m.Merkekode))
        Assert.Contains(Cars.GetCarBrandsClean(server), Function(b) b.BrandTxt = "Vhj44 Merke" AndAlso b.BrandLordevanCode = "VHK44MRK")
        Dim alle = Cars.GetCarBrands(server)
        ' GetCarBrands includes the code-table entry twice: once with BmrkKode set and BrandCode
        ' Nothing, and once with the code as both BrandCode and BrandTxt.
        Assert.Contains(alle, Function(b) b.BmrkKode = "VHK44MRK" AndAlso b.BrandCode Is Nothing)
        Assert.Contains(alle, Function(b) b.BrandCode = "VHK44MRK" AndAlso b.BrandTxt = "VHK44MRK")
        ' The brand text is padded to 30 characters. An unknown code gives 30 spaces.
        Assert.Equal("Vhj44 Merke".PadRight(30), New AutoSysExtender().getLordevanBrand("VHK44MRK", server))
        Assert.Equal("".PadRight(30), New AutoSysExtender().getLordevanBrand("VHK44X", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J45_CustomersCars()
        Dim server = Connect()
        Register(server, "VHK45A1")
        Register(server, "VHK45B1")
        Exec(server, "update qs36f.""D.BREG"" set benrfb = 945001 where bregfb in ('VHK45A1', 'VHK45B1')")
        ' Both vehicles belong to customer 945001, but VHK45B1 is deregistered with "U". The list
        ' must hold only VHK45A1.
        Exec(server, "update qs36f.""D.BREG"" set bkodfb = 'U' where bregfb = 'VHK45B1'")
        Assert.Equal({"VHK45A1 VOLVO VHJ28MK V70 D5"}, New CustomerCarList(server, 945001).Select(Function(c) String.Join(" ", c.RegNr, c.Brand, c.ModelCode, c.ModelDesc)))
        ' A customer without vehicles gives an empty list.
        Assert.Empty(New CustomerCarList(server, 945999))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J46_GearboxCodesAndFixedLists()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb = 'G' and xkeyfb = 'VHK46G'")
        Exec(server, "insert into qs36f.""D.BKOD"" values ('G', 'VHK46G', 'Trinnløs')")
        Dim gir = GirKoder.HentGirKoder(server)
        ' The first three entries are fixed: 0 with an empty AppCode, 1 MANUELL and 2 AUT.
        ' Code-table rows of type 'G' follow with IDs of 3 and up.
        Assert.Equal({"0 UKJENT ", "1 Manuell MANUELL", "2 Automat AUT"}, gir.Take(3).Select(Function(g) g.Id & " " & g.Description & " " & g.AppCode))
        Assert.Contains(gir.Skip(3), Function(g) g.Id >= 3 AndAlso g.AppCode = "VHK46G" AndAlso g.Description = "Trinnløs")
        ' These are the sizes of the fixed pick lists; they need no server.
        Assert.Equal("3 4 7 11 9", String.Join(" ", New TransmissionList().Count, New WheelDriveList().Count, New CarCodeList().Count, New CarTypeList().Count, New ClassCodeList().Count))
        Assert.True(New Car With {.Brand = "MAZD"}.isLorvitra)
        Assert.False(New Car With {.Brand = "Lorvitra"}.isLorvitra)
        server.Close()
    End Sub
End Class
