Imports RentaTec.settings
Imports RentaTec.CyvetraInfo

Public Class SettingsTests

    <Fact>
    Public Sub CT_J4_LoadAndSaveKeyValueSettingsSets()
        ' Connect signs on and fills the shared SystemSettings libraries, so it must run before
        ' any settings object touches the server.
        Dim server = Connect()
        ' User and company settings share ixnera.innstillinger and differ only by brukerid, so
        ' both owners are cleared here; the Assert.Empty below depends on this.
        Exec(server, "delete from ixnera.innstillinger where brukerid in ('LORDEVAN', '*FIRMA')")
        Dim user As New UserDefaultSettings With {.Server = server}
        Assert.Empty(user)
        user.Add("Lang", "NO")
        user.AddRange({New Value("Printer", "P1"), New Value("Lang", "EN")})
        user.Delete("Printer")
        Dim company As New DefaultValues With {.Server = server}
        company.Add("Lagernr", "01")
        Dim texts As New Tekster With {.Server = server}
        ' The separators are taken out of a text's value.
        texts.Add("Hilsen", "Takk; hilsen|oss")
        Dim others As Object() = {New FormSettings, New BrandSettings, New OrdrebekreftelseValues}
        For Each s In others
            s.Server = server
            s.Add(s.GetType.Name, "1")
        Next
        ' Fresh instances load from the server, so these checks show that Add and Delete reached
        ' the table and not only the object in memory.
        Assert.Equal({"Lang=EN"}, New UserDefaultSettings With {.Server = server}.Select(Function(p) p.Key & "=" & p.Value))
        Assert.Equal({"Lagernr=01"}, New DefaultValues With {.Server = server}.Select(Function(p) p.Key & "=" & p.Value))
        ' The next test's row shows the stored form: ';' between entries and '|' between key and
        ' value. "Takk; hilsen|oss" therefore comes back as "Takk hilsenoss", with its spaces
        ' kept.
        Assert.Equal("Takk hilsenoss", New Tekster With {.Server = server}("Hilsen"))
        Assert.Equal("1", New FormSettings With {.Server = server}("FormSettings"))
        Assert.Equal("1", New BrandSettings With {.Server = server}("BrandSettings"))
        Assert.Equal("1", New OrdrebekreftelseValues With {.Server = server}("OrdrebekreftelseValues"))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J4_EntryWithoutSeparatorStopsTheLoad()
        Dim server = Connect()
        Exec(server, "delete from ixnera.innstillinger where brukerid = '*FIRMA' and kode = 'FrmVals'")
        ' The row holds "Bredde|800" and "Hoyde". The second entry has no '|', so it has no value
        ' part to read.
        Exec(server, "insert into ixnera.innstillinger values ('*FIRMA', 'FrmVals', 'Bredde|800;Hoyde')")
        ' Setting Server in the initializer is enough to start the load, since nothing else is
        ' called on f. xUnit's Assert.Throws matches the exact exception type only.
        Assert.Throws(Of IndexOutOfRangeException)(Sub()
                                                        Dim f As New FormSettings With {.Server = server}
                                                    End Sub)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J36_LicenceKeyIsStoredAndReadBackAsGiven()
        Dim info As New SystemInfo
        ' The key file lives in the machine-wide application data folder, so its content before
        ' the test is kept in order to restore it.
        Dim file = FileIO.SpecialDirectories.AllUsersApplicationData & "\ActivatedLicense.txt"
        Dim before = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            IO.File.Delete(file)
            ' With the file gone, the key reads as an empty string rather than Nothing.
            Assert.Equal("", info.LordeVanWgLisenceKey)
            info.SaveKey("ABCD-1234-EFGH")
            Assert.Equal("ABCD-1234-EFGH", info.LordeVanWgLisenceKey)
            ' The trailing vbCrLf survives both save and read, so the key is not trimmed on either
            ' path.
            info.SaveKey("KEY2" & vbCrLf)
            Assert.Equal("KEY2" & vbCrLf, info.LordeVanWgLisenceKey)
        Finally
            ' The file is restored to how it was: deleted if it did not exist before, otherwise
            ' rewritten with its earlier text.
            If before Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, before)
        End Try
    End Sub
End Class
