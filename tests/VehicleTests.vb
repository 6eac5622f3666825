Imports RentaTec.Biladministrasjon
Imports Sync = RentaTec.Biladministrasjon.Admin.AutosysSynkronisering

''' <summary>Vehicles part 1: code tables, AutoSys administration, service data and extra AutoSys data.</summary>
Public Class VehicleTests

    ''' <summary>A register row (BREG) or national-register row (BREGAU) for a test's regnr.</summary>
    Friend Shared Sub Car(server As Iseries.Server, regnr As String, Optional table As String = "BREG", Optional merke As String = "", Optional modell As String = "",
                          Optional beskrivelse As String = "", Optional aar As Integer = 0, Optional kode As String = "", Optional bevar As String = "")
        ' The table name is spliced into the quoted identifier, so "BREG" addresses qs36f."D.BREG"
        ' and "BREGAU" addresses qs36f."D.BREGAU". Only the regnr is a parameter. Deleting the
        ' regnr's row first lets a test rerun and lets one test redefine the same vehicle in each
        ' table.
        Exec(server, "delete from qs36f.""D." & table & """ where bregfb = ?", regnr)
        ' The chassis column is always "CH" plus the regnr, so VHJ6A01 gets CHVHJ6A01, which VH_J6
        ' reads back as Chassisnr. Optional arguments left out are stored as empty strings, or 0
        ' for the year.
        Exec(server, "insert into qs36f.""D." & table & """ (bregfb, bmrkfb, bmkdfb, bmbtfb, bmarfb, bkodfb, bbevfb, bchnfb) values (?, ?, ?, ?, ?, ?, ?, ?)",
             regnr, merke, modell, beskrivelse, aar, kode, bevar, "CH" & regnr)
    End Sub

    <Fact>
    Public Sub VH_J1_TranslateAndRegisterBrandAndModelCodes()
        Dim server = Connect()
        ' Removes the model (A) and brand (J) code rows this test creates, matched by text as well
        ' as by key, so both Registrer calls start with no existing entry to reuse.
        Exec(server, "delete from qs36f.""D.BKOD"" where xtypfb in ('A', 'J') and (xtxtfb in ('Passat GTE', 'Passat GTE Sport', 'Mercedes Benz Trucks', 'VOLVO') or xkeyfb in ('MERCEDESBENZ', 'VOLVO'))")
        Dim modell = Admin.RegistrerModellkoden("Passat GTE", server)
        ' The generated model key has a fixed shape: four letters from A to J, four digits, then
        ' four more letters from A to J. The key "AFAD2024AJAH" used in VH_J2 has this shape.
        Assert.Matches("^[A-J]{4}\d{4}[A-J]{4}$", modell)
        Assert.Equal("Passat GTE", Admin.HentModellteksten(modell, server))
        ' A second model in the same second gets a key of its own.
        Assert.Equal("Passat GTE Sport", Admin.HentModellteksten(Admin.RegistrerModellkoden("Passat GTE Sport", server), server))
        Assert.Equal("", Admin.HentModellkoden("Passat GTE", server)) ' matched upper-cased, stored as given
        ' An unknown model key gives an empty string rather than an error.
        Assert.Equal("", Admin.HentModellteksten("UKJENT", server))

        ' The key returned for the text "Mercedes Benz Trucks" is MERCEDESBENZ.
        Assert.Equal("MERCEDESBENZ", Admin.RegistrerMerkekoden("Mercedes Benz Trucks", server))
        ' Registering the same brand text again returns the same key. The count that follows shows
        ' that no second J row is inserted.
        Assert.Equal("MERCEDESBENZ", Admin.RegistrerMerkekoden("Mercedes Benz Trucks", server))
        Assert.Equal(1, CInt(Scalar(server, "select count(*) from qs36f.""D.BKOD"" where xtypfb = 'J' and xkeyfb = 'MERCEDESBENZ'")))
        Assert.Equal("Mercedes Benz Trucks", Admin.HentMerketeksten("MERCEDESBENZ", server))
        Assert.Equal("VOLVO", Admin.RegistrerMerkekoden("VOLVO", server))
        ' The lookup ignores the surrounding spaces and the lower case of " volvo " and finds
        ' VOLVO, whose key and text are the same.
        Assert.Equal("VOLVO", Admin.HentMerkekoden(" volvo ", server))
        ' The registered text "Mercedes Benz Trucks" does not lead back to its key MERCEDESBENZ.
        ' Text and key differ here, unlike VOLVO.
        Assert.Equal("", Admin.HentMerkekoden("Mercedes Benz Trucks", server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J2_LinkAutoSysModelAndBrandToLocalCodes()
        Dim server = Connect()
        ' Two AutoSys model rows and two brand rows are recreated with only their ids set, so
        ' their link columns start empty.
        Exec(server, "delete from dagvdta.autmodreg where modid in (9001, 9002)")
        Exec(server, "insert into dagvdta.autmodreg (modid) values (9001), (9002)")
        Exec(server, "delete from dagvdta.autsysmrk where mrkkod in (901, 902)")
        Exec(server, "insert into dagvdta.autsysmrk (mrkkod) values (901), (902)")
        Admin.KobleModellOgModellkode(9001, "AFAD2024AJAH", server)
        ' Model id 9003 has no row. The call must still complete, and the assertions show it
        ' leaves 9001 and 9002 as they are.
        Admin.KobleModellOgModellkode(9003, "BBBB2024BBBB", server)
        Admin.KobleMerkeOgId("902", "VOLVO", server)
        ' string_agg joins the trimmed codes in id order. "AFAD2024AJAH|" means 9001 got the code
        ' and 9002 stayed blank.
        Assert.Equal("AFAD2024AJAH|", Scalar(server, "select string_agg(trim(modmkod), '|' order by modid) from dagvdta.autmodreg where modid in (9001, 9002)"))
        ' "|VOLVO" means brand 901 stayed blank and 902 got VOLVO, although the brand id was
        ' passed as the string "902".
        Assert.Equal("|VOLVO", Scalar(server, "select string_agg(trim(mrkmrk), '|' order by mrkkod) from dagvdta.autsysmrk where mrkkod in (901, 902)"))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J3_ListServiceTables()
        Dim server = Connect()
        Exec(server, "delete from ixnera.servicetabell where kode in ('T1', 'T2')")
        ' T2 is inserted before T1, so the ordered assertion below checks that the list is sorted
        ' by code rather than by insertion.
        Exec(server, "insert into ixnera.servicetabell values ('T2', 'Toyota lang'), ('T1', 'Toyota kort')")
        Dim liste = Admin.ServiceTabellListe(server)
        ' The list opens with an entry whose code is empty and whose text is "Ingen", ahead of the
        ' table's rows.
        Assert.Equal("|Ingen", liste(0).Kode & "|" & liste(0).Text)
        Assert.Equal({"T1 Toyota kort", "T2 Toyota lang"}, liste.Where(Function(r) r.Kode.StartsWith("T")).Select(Function(r) r.Kode & " " & r.Text))
        ' The second listing names its text property Tekst, where ServiceTabellListe uses Text.
        Assert.Contains(New ServicetabellKoder().HentServicetabellList(server), Function(k) k.Kode = "T2" AndAlso k.Tekst = "Toyota lang")
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J4_SynchroniseRegisterFromAutoSys()
        Dim server = Connect()
        Car(server, "VHJ4A01", merke:="OPEL", beskrivelse:="Astra", aar:=2018)
        Car(server, "VHJ4B01", merke:="OPEL", beskrivelse:="Corsa", aar:=2017)
        ' VHJ4A01's national row is marked bevar 1. VHJ4B01's national row leaves bevar empty.
        Car(server, "VHJ4A01", "BREGAU", "VOLVO", "V70", "V70 2.4 D5", 2019, bevar:="1")
        Car(server, "VHJ4B01", "BREGAU", "FORD", "FOCUS", "Focus 1.6", 2016)
        ' Synchronisation runs over the register and national rows set up above. The listing is
        ' then filtered to this test's regnr prefix.
        Sync.KjorSynkronisering(server)
        Dim reg = Sync.HentFraBilregister(server).Where(Function(b) b.Regnr.StartsWith("VHJ4")).ToList
        ' VHJ4A01 takes the national brand, model, description and year. VHJ4B01 keeps its own
        ' register data. The double space after OPEL is its empty model.
        Assert.Equal({"VHJ4A01 VOLVO V70 V70 2.4 D5 2019", "VHJ4B01 OPEL  Corsa 2017"}, reg.Select(Function(b) b.Regnr & " " & b.Merke & " " & b.Modell & " " & b.Modellbeskrivelse & " " & b.Aarsmodell))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J5_GenerateAutoSysDataAndPollForTheEnd()
        Dim server = Connect()
        ' With no DBP505R status row, GenererAutoSysdataErFerdig reports not finished.
        Exec(server, "delete from ixnera.rutinestatus where rutine = 'DBP505R'")
        Assert.False(Sync.GenererAutoSysdataErFerdig(server))
        Sync.GenererAutosysdata(server)
        ' After generation the routine reads as finished. Setting its status back to 'Startet'
        ' makes it read as not finished again, so the poll follows the status column.
        Assert.True(Sync.GenererAutoSysdataErFerdig(server))
        Exec(server, "update ixnera.rutinestatus set status = 'Startet' where rutine = 'DBP505R'")
        Assert.False(Sync.GenererAutoSysdataErFerdig(server))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J6_ListRegisterAndNationalRegisterCopy()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.BKOD"" where (xtypfb, xkeyfb) in (('J', 'VHJ6M'), ('A', 'VHJ6MOD'))")
        ' Brand code VHJ6M (J) and model code VHJ6MOD (A) give HentFraBilregister texts to
        ' translate into.
        Exec(server, "insert into qs36f.""D.BKOD"" values ('J', 'VHJ6M', 'Peugeot'), ('A', 'VHJ6MOD', '308 SW')")
        Car(server, "VHJ6A01", merke:="VHJ6M", modell:="VHJ6MOD")
        ' SKODA and OCTAVIA have no code rows and come back exactly as stored.
        Car(server, "VHJ6B01", merke:="SKODA", modell:="OCTAVIA")
        ' A register row with kode U is left out of the register listing, as the two-element
        ' expectation shows.
        Car(server, "VHJ6C01", kode:="U")
        Car(server, "VHJ6A01", "BREGAU", "VHJ6M", bevar:="1")
        Car(server, "VHJ6B01", "BREGAU", bevar:="0")
        Car(server, "VHJ6C01", "BREGAU", kode:="U", bevar:="1")
        Dim reg = Sync.HentFraBilregister(server).Where(Function(b) b.Regnr.StartsWith("VHJ6"))
        ' VHJ6A01's coded brand and model come back as the texts "Peugeot" and "308 SW".
        Assert.Equal({"VHJ6A01 Peugeot 308 SW CHVHJ6A01", "VHJ6B01 SKODA OCTAVIA CHVHJ6B01"}, reg.Select(Function(b) b.Regnr & " " & b.Merke & " " & b.Modell & " " & b.Chassisnr))
        Dim au = Sync.HentFraAutosysregister(server).Where(Function(b) b.Regnr.StartsWith("VHJ6"))
        ' Only VHJ6A01 is listed from the national copy. VHJ6B01 (bevar 0) and VHJ6C01 (kode U)
        ' are left out, and its brand stays as the raw code VHJ6M.
        Assert.Equal({"VHJ6A01 VHJ6M"}, au.Select(Function(b) b.Regnr & " " & b.Merke))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J7_EditDescriptionOnNationalRegisterCopy()
        Dim server = Connect()
        Car(server, "VHJ7A01", "BREGAU", beskrivelse:="Golf", bevar:="1")
        Car(server, "VHJ7B01", "BREGAU", beskrivelse:="Polo", bevar:="1")
        ' The single and double quotes in the new description are removed on storage, giving "Golf
        ' GTI R".
        Sync.OppdaterBeskrivelsefelt("VHJ7A01", "Golf 'GTI' ""R""", server)
        ' A regnr with no national row changes nothing and raises no error.
        Sync.OppdaterBeskrivelsefelt("VHJ7X99", "Ingen bil", server)
        Dim au = Sync.HentFraAutosysregister(server).Where(Function(b) b.Regnr.StartsWith("VHJ7"))
        ' VHJ7B01 keeps "Polo", so only the named regnr's description is rewritten.
        Assert.Equal({"Golf GTI R", "Polo"}, au.Select(Function(b) b.Modellbeskrivelse))
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J11_GetServiceHistoryAndNextService()
        Dim server = Connect()
        Exec(server, "delete from ixnera.servicedata where regnr = 'VHJ11A1'")
        Exec(server, "insert into ixnera.servicedata (regnr, siste_kode_gj, siste_tekst_gj, siste_dato_gj, siste_dato, neste_kode, neste_tekst, neste_dato, beregnet_kmstand) " &
                     "values ('VHJ11A1', '20', '20 000 km', '20240115', '20240115', '30', '30 000 km', '20250115', '31500')")
        Dim data = Bil.HentServicedata("VHJ11A1", server)
        ' Each field comes back exactly as stored. Aarservice_tekst, which is not inserted, comes
        ' back as an empty string.
        Assert.Equal({"VHJ11A1", "20", "20 000 km", "20240115", "20240115", "30", "30 000 km", "20250115", "31500", ""},
                     {data.Regnr, data.Siste_servicekode_gjeldende_servicetabell, data.Tekst_servicekode_gjeldende_servicetabell, data.Dato_siste_service_gjeldende_servicetabell,
                      data.Dato_siste_service_alle_servicetabeller, data.Beregnet_neste_servicekode, data.Beregnet_neste_servicetekst, data.Beregnet_neste_service_dato,
                      data.Beregnet_kmstand, data.Aarservice_tekst})
        ' An unknown regnr still returns an object carrying the requested regnr, with its other
        ' fields empty rather than Nothing.
        data = Bil.HentServicedata("VHJ11X9", server)
        Assert.Equal("VHJ11X9||", data.Regnr & "|" & data.Beregnet_neste_servicekode & "|" & data.Dato_siste_service_alle_servicetabeller)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J12_GetExtraAutoSysDataBothWays()
        Dim server = Connect()
        Exec(server, "delete from ixnera_f.autsystot where totreg in ('VHJ12A1', 'VHJ12B1')")
        ' Row B1 leaves the brukt-importert flag and the date empty.
        Exec(server, "insert into ixnera_f.autsystot (totreg, totuni, totmyt, totsvo, totdst, totevk, totbit, totspt, totrfn) values " &
                     "('VHJ12A1', 'WVWZZZ1KZ', '110', '1968', 'Diesel', '1395', 'J', '5', '20190301'), ('VHJ12B1', 'YV1ZZZ', '140', '1969', 'Bensin', '1600', '', '7', '')")
        Dim data = RentaTec.AutoSys.IxneRays.HentAutoSysData("VHJ12A1", server)
        Assert.True(data.Funnet)
        ' The record found reports Funnet and names AutoSys as its source system.
        Assert.Equal("WVWZZZ1KZ AutoSys", data.Understellsnr & " " & data.FraSystem)
        Dim ekstra = Bil.HentEkstraAutosysData("VHJ12B1", server)
        ' Power, displacement, fuel, kerb weight and seats come from totmyt, totsvo, totdst,
        ' totevk and totspt, as strings.
        Assert.Equal("140 1969 Bensin 1600 7", String.Join(" ", ekstra.Motorytelse, ekstra.Slagvolum, ekstra.Drivstoff, ekstra.Egenvekt, ekstra.Sitteplasser))
        Assert.False(RentaTec.AutoSys.IxneRays.HentAutoSysData("VHJ12X9", server).Funnet)
        ' For an unknown regnr the Bil form returns an object with empty strings, not Nothing.
        Assert.Equal("", Bil.HentEkstraAutosysData("VHJ12X9", server).Motorytelse)

        ' The second form signs on as AUTOSYS with the connection string of its appSetting.
        ekstra = Bil.HentEkstraInfo("VHJ12A1")
        ' This form also fills Bruktimportert, from totbit ("J" for A1).
        Assert.Equal("110 1968 Diesel 1395 J 5", String.Join(" ", ekstra.Motorytelse, ekstra.Slagvolum, ekstra.Drivstoff, ekstra.Egenvekt, ekstra.Bruktimportert, ekstra.Sitteplasser))
        Assert.Equal("", Bil.HentEkstraInfo("VHJ12X9").Motorytelse)
        server.Close()
    End Sub
End Class
