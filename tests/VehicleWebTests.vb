Imports RentaTec.Biladministrasjon

''' <summary>
''' Vehicles part 1: outside registry and inspection look-ups, against the stand-ins stubs/Vegvesen (8113), stubs/Difi
''' (8114) and stubs/RegnrInfo (8115), which .ci/run starts; the settings VEGVESEN_URL, DIFI_URL and REGNRINFO_URL point
''' the code at them.
''' </summary>
Public Class VehicleWebTests

    ''' <summary>
    ''' xUnit creates a new instance for each test, so these process-wide variables are set before
    ''' every test's look-ups read them.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("VEGVESEN_URL", "http://127.0.0.1:8113")
        Environment.SetEnvironmentVariable("DIFI_URL", "http://127.0.0.1:8114")
        Environment.SetEnvironmentVariable("REGNRINFO_URL", "http://127.0.0.1:8115")
    End Sub

    Private Shared Function Pkk(info As Bil.BilWebInfo) As String
        ' Joins the last-approved date, the inspection deadline and the found flag with spaces, so
        ' one string comparison checks all three.
        Return info.sistEuKontrollert & " " & info.eukontrollFrist & " " & info.funnet
    End Function

    <Fact>
    Public Sub VH_J8_GetPkkDatesFromWebPages()
        Dim info = Bil.HentFraVegvesenside("EK12345")
        Assert.Equal("12.04.2023 30.04.2025 True", Pkk(info))
        Assert.Contains("<dt>Sist EU-godkjent</dt>", info.source)
        ' For a deregistered vehicle the deadline slot holds "Avregistrert" instead of a date.
        Assert.Equal("01.03.2019 Avregistrert True", Pkk(Bil.HentFraVegvesenside("DN98765")))
        ' A date the page lacks comes back as "-", while funnet stays True. With neither date the
        ' result is "- - True".
        Assert.Equal("- 01.06.2027 True", Pkk(Bil.HentFraVegvesenside("EL10001")))
        Assert.Equal("- - True", Pkk(Bil.HentFraVegvesenside("XX00000")))
        ' The combined web look-up and the RegnrInfo page give the same triple for EK12345 as the
        ' Vegvesen page.
        Assert.Equal("12.04.2023 30.04.2025 True", Pkk(Bil.HentInfoFraWeb("EK12345")))
        Assert.Equal("12.04.2023 30.04.2025 True", Pkk(Bil.HentFraRegnrInfoWebside("EK12345")))
        Assert.Equal("01.03.2019 Avregistrert True", Pkk(Bil.HentFraRegnrInfoWebside("DN98765")))
    End Sub

    <Fact>
    Public Sub VH_J9_GetPkkDataByChassisNumberAndStoreIt()
        Dim server = Connect()
        Dim api = Bil.HentPKKDataNy("WVWZZZ1KZ9W000001", server)
        ' The same dates come back twice: yyyy-MM-dd in Sist_pkk_godkjent and Neste_pkk, and
        ' dd/MM/yyyy in PkkGodkjentDato and NestePkkDato. Avreg_dato is "0" for a vehicle in use.
        Assert.Equal("True 2023-04-12 2025-04-30 12/04/2023 30/04/2025 0", String.Join(" ", api.HarData, api.Sist_pkk_godkjent, api.Neste_pkk, api.PkkGodkjentDato, api.NestePkkDato, api.Avreg_dato))
        api = Bil.HentPkkData("YV1SW61R021000002")
        ' The older call takes no server. For this vehicle Avreg_dato is "1".
        Assert.Equal("True 31/03/2021 1", String.Join(" ", api.HarData, api.NestePkkDato, api.Avreg_dato))
        Assert.False(Bil.HentPKKDataNy("5YJ3E7EB0KF000003", server).HarData) ' no inspection yet
        Assert.False(Bil.HentPKKDataNy("UKJENT", server).HarData) ' the API answers {}
        ' An empty chassis number gives no data, through the overload without a server.
        Assert.False(Bil.HentPKKDataNy("").HarData)
        server.Close()
    End Sub

    <Fact>
    Public Sub VH_J10_GetTypeApprovalDataByChassisNumber()
        Dim api = Bil.VvTypegodkjentUnderstellAPI("WVWZZZ1KZ9W000001")
        Assert.Equal("True GOLF e1*2001/116*0211*12 2009 Grå 30/04/2025 12/04/2023 N", String.Join(" ", api.HarData, api.Modellbetegnelse, api.Typegodkjenningsnr, api.Reg_aar, api.Farge, api.NestePkkDato, api.PkkGodkjentDato, api.Bruktimportert))
        api = Bil.VvTypegodkjentUnderstellAPI("YV1SW61R021000002")
        ' Here Avreg_dato holds a full date, not the 0/1 flag of the PKK calls.
        Assert.Equal("V70 2021-06-01 J", api.Modellbetegnelse & " " & api.Avreg_dato & " " & api.Vrakpant_utbetalt)
        api = Bil.VvTypegodkjentUnderstellAPI("UKJENT")
        Assert.False(api.HarData)
        ' Without data, NestePkkDato is an empty string rather than Nothing.
        Assert.Equal("", api.NestePkkDato)
        Assert.False(Bil.VvTypegodkjentUnderstellAPI("").HarData)
    End Sub
End Class
