Imports RentaTec.Iseries

''' <summary>Employees, salespeople and operation codes.</summary>
Public Class RegisterStaffTests

    ''' <summary>
    ''' Walks one employee record through save, duplicate save, update, re-sort and delete, checking
    ''' returncode after each step.
    ''' </summary>
    <Fact>
    Public Sub SP_J15_EmployeesSaveUpdateSortAndDelete()
        Dim server = Connect()
        ' The test ids are cleared from both the sort table and the time-registration table so
        ' that both saves start from new employees.
        Exec(server, "delete from ixnera.ansattsort where aansft in (801, 802)")
        Exec(server, "delete from tidrdta.dtia001 where aansft in (801, 802)")
        Dim ola As New Employee With {.Id = "801", .Name = "Ola Test", .Department = "10", .Status = "A"}
        Dim kari As New Employee With {.Id = "802", .Name = "Kari Test", .Department = "20", .Status = ""}
        Assert.True(ola.Save(server))
        Assert.True(kari.Save(server))
        ' Saving an id that already exists returns False and leaves return code "52".
        Assert.False(ola.Save(server))
        Assert.Equal("52", ola.returncode)
        ola.Name = "Ola Endret"
        ola.Update(server)
        Assert.Equal("00", ola.returncode)
        ' Setting the second employee's sort field to 1 puts it ahead of the first once ReSequence
        ' runs.
        kari.ChangeSortField("1", server)
        Assert.Equal("00", kari.returncode)
        ' ReSequence renumbers the sort field. The check below expects the first value to be a
        ' multiple of 10 and lower than the second, for example 10 and 20.
        Employees.ReSequence(server)
        ' Employees enumerates every row. Filtering to the two test ids keeps the order ReSequence
        ' produced.
        Dim list = New Employees(server).Where(Function(e) e.Id = "801" OrElse e.Id = "802").ToList
        Assert.Equal({"802/Kari Test/20/", "801/Ola Endret/10/A"}, list.Select(Function(e) e.Id & "/" & e.Name & "/" & e.Department & "/" & e.Status))
        Assert.True(CInt(list(0).Sort) < CInt(list(1).Sort) AndAlso CInt(list(0).Sort) Mod 10 = 0)
        Assert.True(ola.Delete(server))
        ' Deleting an employee that is already gone returns False with return code "51".
        Assert.False(ola.Delete(server))
        Assert.Equal("51", ola.returncode)
        ' An employee without an Id fails to save and sets no return code, so returncode stays an
        ' empty string.
        Dim blank As New Employee With {.Name = "Uten nummer"}
        Assert.False(blank.Save(server))
        Assert.Equal("", blank.returncode)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J16_TimeRegistrationStaffAndDepartments()
        Dim server = Connect()
        Exec(server, "delete from tidrdta.dtia001 where aansft in (811, 812, 813)")
        ' The rows cover three cases: 811 in department 10, 812 in department 901, and 813 with
        ' code U. Each filter below is checked against them.
        Exec(server, "insert into tidrdta.dtia001 (aansft, anvnft, aavdft, akodft) values (811, 'Kari Tidreg', 10, ''), (812, 'Per Tidreg', 901, ''), (813, 'Ola Tidreg', 20, 'U')")
        PutRow(server, "tidrdta.dtix001", "xkeyft,xtypft,xtxtft", "011", "02", "Verksted Øst")
        PutRow(server, "tidrdta.dtix001", "xkeyft,xtypft,xtxtft", "012", "02", "Delelager")
        ' The row in department 901 is expected to be left out of the lookup list.
        Dim ids = Ansatte.AnsattOppslagListe(server).Select(Function(a) a.ID).ToList
        Assert.Contains("811", ids)
        Assert.DoesNotContain("812", ids)
        ' Searching "81" matches all three by number, including the 901 and U rows. DisplayMember
        ' is the number, a space, then the name.
        Assert.Equal({"811 Kari Tidreg", "812 Per Tidreg", "813 Ola Tidreg"}, Ansatte.AnsattOppslag("81", server).Select(Function(a) a.DisplayMember).Where(Function(d) d.StartsWith("81")).OrderBy(Function(d) d))
        ' A search text that is not a number matches on the name instead.
        Assert.Equal({"812"}, Ansatte.AnsattOppslag("Per Tid", server).Select(Function(a) a.ID))
        Assert.Equal("Ola Tidreg", Ansatte.AnsattOppslagNr("813", server).Navn)
        ' This reader formats DisplayMember with the number in square brackets.
        Assert.Equal("[811] Kari Tidreg", Ansatte.HentTidregAnsatt("811", server).DisplayMember)
        ' The staff list is expected to drop both the department 901 row and the U-coded row.
        Dim staff = Ansatte.HentTidregAnsattListe(server).Select(Function(a) a.ID).ToList
        Assert.Contains("811", staff)
        Assert.DoesNotContain("812", staff)
        Assert.DoesNotContain("813", staff)
        ' Department "11" finds key "011", so the id is zero-padded to three digits. "13" has no
        ' row and gives an empty name.
        Assert.Equal("Verksted Øst", Ansatte.HentTidregAvdeling("11", server).Navn)
        Assert.Equal("", Ansatte.HentTidregAvdeling("13", server).Navn)
        Dim deps = Ansatte.HentTidregAvdelingListe(server).Select(Function(a) a.DisplayMember).ToList
        ' Departments are expected in key order, with bracketed keys.
        Assert.True(deps.IndexOf("[011] Verksted Øst") < deps.IndexOf("[012] Delelager"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J17_StaffAndSalespeopleFromCodeRegister()
        Dim server = Connect()
        ' Salespeople are BKOD type AA rows. A separate HV row reuses key 051 with a different
        ' name.
        SetBkod(server, "AA", "051", "Siri Selger", "052", "Tom Selger")
        SetBkod(server, "HV", "051", "Hanne Verksted")
        ' "51" is matched to key "051", and the returned ID is padded to 15 characters.
        Dim ansatt = Ansatte.HentAnsatt("51", server)
        Assert.Equal({"051".PadRight(15), "Siri Selger"}, {ansatt.ID, ansatt.Navn})
        Assert.Contains("052".PadRight(15) & "Tom Selger", Ansatte.AnsattListe(server).Select(Function(a) a.ID & a.Navn))
        Dim selger = Ansatte.HentSelgerInfo("52", server)
        ' HentSelgerInfo returns the number unpadded, unlike HentAnsatt.
        Assert.Equal({"052", "Tom Selger"}, {selger.Nr, selger.Navn})
        ' A salesperson number with no row gives an empty name.
        Assert.Equal("", Ansatte.HentSelgerInfo("59", server).Navn)
        ' HentSlinjeAnsatt reads the HV row, so the same key yields a different name than
        ' HentAnsatt does.
        Assert.Equal("Hanne Verksted", Ansatte.HentSlinjeAnsatt("51", server).Navn)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J18_ListOperationCodesOfBrandAndModel()
        Dim server = Connect()
        SeedOperationCodes(server, "ZT18")
        Dim codes = Operasjonskoder.HentKoder(server, "ZT18", "M1")
        ' The order follows the seed's osnwfg values, ZOP2 = 1 and ZOP1 = 2. ZOP3, which carries
        ' code U, is left out.
        Assert.Equal({"ZOP2", "ZOP1"}, codes.Select(Function(c) c.Operasjonskode))
        ' Because of that order, codes(1) is ZOP1.
        Dim c1 = codes(1)
        Assert.Equal({"ZT18", "M1", "S1", "1,5", "Skift olje", "0,00", "650,00", "H", "K1"},
                     {c1.Merkekode, c1.Modellkode, c1.Salgskanal, c1.Tid, c1.Tekst, c1.Fastpris, c1.Timepris, c1.MVA, c1.Kategori})
        ' Model M2 has no rows, so an empty list is expected.
        Assert.Empty(Operasjonskoder.HentKoder(server, "ZT18", "M2"))
        ' With visAlle:=True the stopped ZOP3 is listed as well.
        Assert.Contains("ZOP3", Operasjonskoder.HentKoder(server, visAlle:=True).Select(Function(c) c.Operasjonskode))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J19_SaveBrandNeutralOperationCode()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.GOPR"" where oopkfg in ('ZNY1', 'ZNY2')")
        ' ZNY2 already exists with code U, so saving over a stopped code can be tested.
        Exec(server, "insert into qs36f.""D.GOPR"" (okodfg, oopkfg, otxtfg) values ('U', 'ZNY2', 'Sperret')")
        Dim kode As New Operasjonskode With {.Operasjonskode = "ZNY1", .Tekst = "Bremser", .Tid = "", .Timepris = "", .Fastpris = "1200,00", .Salgskanal = "S1", .MVA = "H"}
        ' The first save inserts the row and returns "1". The second save below updates the same
        ' row and also returns "1".
        Assert.Equal("1", kode.Lagre(server))
        kode.Tekst = "Bremser for"
        kode.Tid = "2"
        Assert.Equal("1", kode.Lagre(server))
        ' The blank Timepris is stored as 0,00, and the changed Tid of 2 replaces the earlier
        ' empty value.
        Assert.Equal("Bremser for/2/0,00/1200,00", Scalar(server, "select trim(otxtfg) || '/' || trim(otidfg) || '/' || trim(otprfg) || '/' || trim(ofprfg) from qs36f.""D.GOPR"" where oopkfg = 'ZNY1'"))
        Dim sperret As New Operasjonskode With {.Operasjonskode = "ZNY2", .Tekst = "Ny", .Salgskanal = "S1", .MVA = "H"}
        ' Saving over a row with code U returns "2" and adds no second row.
        Assert.Equal("2", sperret.Lagre(server))
        Assert.Equal(1L, Scalar(server, "select count(*) from qs36f.""D.GOPR"" where oopkfg = 'ZNY2'"))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J20_OperationCodesThroughProgram()
        Dim server = Connect()
        SeedOperationCodes(server, "ZT20")
        ' OperationCodes takes its MVA text from mvakode by code, so code H is given a known text.
        PutRow(server, "ixnera.mvakode", "kode,tekst", "H", "Høy sats")
        Dim codes As New OperationCodes(server, "ZT20", "M1")
        ' OperationCodes lists in the same order as HentKoder. Codes are trimmed before comparing.
        Assert.Equal({"ZOP2", "ZOP1"}, codes.Select(Function(c) c.Code.Trim))
        Assert.Equal({"ZT20", "M1", "Skift olje", "H", "Høy sats"}, {codes(1).Brand.Trim, codes(1).MCode.Trim, codes(1).Text.Trim, codes(1).MvaKode, codes(1).MvaTekst.Trim})
        ' With only a brand and no model, no codes are returned.
        Assert.Empty(New OperationCodes(server, "ZT20"))
        server.Close()
    End Sub

    ' Codes ZOP1 and ZOP2 (listed second and first) and a stopped ZOP3 for one brand's model M1.
    Private Sub SeedOperationCodes(server As Server, brand As String)
        ' All of the brand's rows are removed first, so each test seeds the brand afresh.
        Exec(server, "delete from qs36f.""D.GOPR"" where omrkfg = ?", brand)
        Exec(server, "insert into qs36f.""D.GOPR"" (omrkfg, omkdfg, oopkfg, okodfg, osknfg, otidfg, otxtfg, ofprfg, otprfg, oid1fg, okatfg, osnwfg) values " &
             "(?, 'M1', 'ZOP1', '', 'S1', '1,5', 'Skift olje', '0,00', '650,00', 'H', 'K1', 2), (?, 'M1', 'ZOP2', '', 'S1', '1', 'Hjulskift', '0,00', '650,00', 'H', 'K1', 1), " &
             "(?, 'M1', 'ZOP3', 'U', 'S1', '1', 'Stoppet', '0,00', '650,00', 'H', 'K1', 3)", brand, brand, brand)
    End Sub
End Class
