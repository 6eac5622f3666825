Imports RentaTec.CyvetraInfo
Imports Admin = RentaTec.Biladministrasjon.Admin

''' <summary>Company data and car-admin settings.</summary>
Public Class RegisterCompanyTests

    ''' <summary>
    ''' Two letterhead rows are loaded one after the other into the same FirmaOpplysninger object.
    ''' The test expects LastInn to read the row with prefix D and LastInn_B the row with prefix B,
    ''' each load replacing the fields the previous one set.
    ''' </summary>
    <Fact>
    Public Sub SP_J21_LetterheadOfOwnAndPrefixedCompany()
        Dim server = Connect()
        ' Both prefixes are cleared before the insert, so a rerun does not leave earlier copies of
        ' these rows beside the new ones.
        Exec(server, "delete from ixnera.firmaopplysning where prefiks in ('D', 'B')")
        Exec(server, "insert into ixnera.firmaopplysning (prefiks, firmanavn, firmapostadresse, foretaksnummer, hovedkontornavn, underavvikling) values " &
             "('D', 'LordeVan Bil AS', '0150 OSLO', '987654321', 'LordeVan Holding', 'N'), ('B', 'LordeVan Bilsalg AS', '0151 OSLO', '912345678', '', 'J')")
        Dim firma As New FirmaOpplysninger
        firma.LastInn(server)
        ' Firmafax is not part of the insert, so the test expects an empty string for it rather
        ' than Nothing.
        Assert.Equal({"LordeVan Bil AS", "0150 OSLO", "987654321", "LordeVan Holding", "N", ""},
                     {firma.Firmanavn, firma.Firmapostadresse, firma.Foretaksnummer, firma.Hovedkontornavn, firma.Underavvikling, firma.Firmafax})
        ' The B row has an empty head-office name and flag J. Any field this second load failed to
        ' overwrite would still hold the D row's value and fail this assertion.
        firma.LastInn_B(server)
        Assert.Equal({"LordeVan Bilsalg AS", "0151 OSLO", "912345678", "", "J"},
                     {firma.Firmanavn, firma.Firmapostadresse, firma.Foretaksnummer, firma.Hovedkontornavn, firma.Underavvikling})
        server.Close()
    End Sub

    ''' <summary>
    ''' VelvivikHentVatNo takes the customer number as a string and returns the stored VAT code,
    ''' whatever country format that code has.
    ''' </summary>
    <Fact>
    Public Sub SP_J22_CustomerVatCode()
        Dim server = Connect()
        PutRow(server, "ixnera.kundemva", "kundenr,vatkode", 10001, "NO987654321MVA")
        PutRow(server, "ixnera.kundemva", "kundenr,vatkode", 10002, "SE556677889901")
        ' Customer 10003 is removed so there is a known missing case. For that case an empty
        ' string, not Nothing, is expected.
        Exec(server, "delete from ixnera.kundemva where kundenr = 10003")
        Assert.Equal("NO987654321MVA", FirmaOpplysninger.VelvivikHentVatNo("10001", server))
        Assert.Equal("SE556677889901", FirmaOpplysninger.VelvivikHentVatNo("10002", server))
        Assert.Equal("", FirmaOpplysninger.VelvivikHentVatNo("10003", server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Reads the parts master register and the car-admin master register. Each table is reduced to
    ''' one known row first.
    ''' </summary>
    <Fact>
    Public Sub SP_J23_MasterRegistersOfPartsAndCarAdmin()
        Dim server = Connect()
        ' The table is emptied so the single inserted row is the only one the reader can pick.
        Exec(server, "delete from ixnera.masterreg_dele")
        Exec(server, "insert into ixnera.masterreg_dele (firmakode, okonomisystemkode, salgskanalkode, prefix_miljoavgift, ekstra_delerabatt) values ('01', 'R1', 'S1', 'MIL', 'J')")
        Dim dele = FirmaOpplysninger.HentMasterregisterDelelager(server)
        ' SkjermId W1 and Lagernummer 01 are not in the inserted row, so the test expects them to
        ' come from elsewhere. Familiegrupper is also missing from the insert and reads back as
        ' empty.
        Assert.Equal({"W1", "01", "01", "R1", "S1", "MIL", "J", ""},
                     {dele.SkjermId, dele.Lagernummer, dele.Firmakode, dele.Okonomisystemkode, dele.Salgskanalkode, dele.PrefixMiljoavgift, dele.EkstraDelerabatt, dele.Familiegrupper})
        ' Sets invoice copies to 2 and trade-in copies to blank. SetCarAdmin shows the column
        ' order.
        SetCarAdmin(server, "2", "")
        Dim bil = FirmaOpplysninger.HentMasterregisterBiladmin(server)
        Assert.Equal({"W1", "01", "02", "R2", "K7"}, {bil.SkjermId, bil.Lagernummer, bil.Firmakode, bil.Okonomisystemkode, bil.KIDKode})
        ' The blank trade-in count is expected as the integer 0, so the reader turns an empty
        ' field into zero rather than failing.
        Assert.Equal({2, 0}, {bil.AntallKopierFaktura, bil.AntallKopierInnbytte})
        server.Close()
    End Sub

    ''' <summary>
    ''' Reads and writes the single stock interest rate, which is held as text with a comma decimal.
    ''' </summary>
    <Fact>
    Public Sub SP_J24_StockInterestRate()
        Dim server = Connect()
        ' With the table empty, the reader is expected to answer "0,00" instead of an empty
        ' string.
        Exec(server, "delete from ixnera.lagerrente")
        Assert.Equal("0,00", FirmaOpplysninger.HentRentesatsLager(server))
        ' The leading blank shows that SettRentesatsLager trims its argument and writes the
        ' trimmed text back into the caller's variable. The next assertion checks this.
        Dim sats = " 4,75"
        FirmaOpplysninger.SettRentesatsLager(sats, server)
        Assert.Equal("4,75", sats)
        Assert.Equal("4,75", FirmaOpplysninger.HentRentesatsLager(server))
        ' A second set while a rate already exists must replace that rate; the read afterwards
        ' expects only the new value.
        FirmaOpplysninger.SettRentesatsLager("5,10", server)
        Assert.Equal("5,10", FirmaOpplysninger.HentRentesatsLager(server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Stores an image under a name from a file, replaces it, and deletes it. The name is checked
    ''' by decoding the stored image and by counting rows.
    ''' </summary>
    <Fact>
    Public Sub SP_J25_StoredImagesInsertReplaceDelete()
        Dim server = Connect()
        ' LagImgTabell makes sure the image table exists before the first delete or insert touches
        ' it.
        SystemInfo.LagImgTabell(server)
        ' SettInnBildeFil reads from a path, so a temp file is used. The Finally block removes
        ' that file even when an assertion fails.
        Dim path = IO.Path.GetTempFileName()
        Try
            ' Deleting a name that may not exist must still answer "ok", which gives the test a
            ' known empty starting point.
            Assert.Equal("ok", FirmaOpplysninger.SlettBilde("ZLOGO", server))
            Using b As New System.Drawing.Bitmap(3, 2)
                b.Save(path, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            Assert.Equal("ok", FirmaOpplysninger.SettInnBildeFil("ZLOGO", path, server))
            ' A width of 3 shows that the stored bytes decode back into the 3-by-2 bitmap written
            ' above.
            Assert.Equal(3, FirmaOpplysninger.HentBilde("ZLOGO", server).Width)
            Using b As New System.Drawing.Bitmap(5, 4)
                b.Save(path, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            ' Inserting again under the same name replaces the image. The width moves from 3 to 5,
            ' and the count below stays at 1 row.
            Assert.Equal("ok", FirmaOpplysninger.SettInnBildeFil("ZLOGO", path, server))
            Assert.Equal(5, FirmaOpplysninger.HentBilde("ZLOGO", server).Width)
            Assert.Equal(1L, Scalar(server, "select count(*) from lvsqldta.img where imgnavn = 'ZLOGO'"))
            Assert.Equal("ok", FirmaOpplysninger.SlettBilde("ZLOGO", server))
            ' Once the image is deleted, the reader returns Nothing instead of an empty bitmap.
            Assert.Null(FirmaOpplysninger.HentBilde("ZLOGO", server))
        Finally
            IO.File.Delete(path)
        End Try
        server.Close()
    End Sub

    ''' <summary>
    ''' Internal customer numbers are kept in their own table. Their names are looked up in D.RESK
    ''' by the same number.
    ''' </summary>
    <Fact>
    Public Sub SP_J26_InternalCustomerNumbers()
        Dim server = Connect()
        SystemInfo.LagInternknrTabell(server)
        Exec(server, "delete from lvsqldta.internknr where intkndnr in ('990001', '990002')")
        PutRow(server, "qs36f.""D.RESK""", "rktofr,rnvnfr", 990001, "Intern Verksted")
        ' Customer 990002 is given no D.RESK row, so it has a number but no name.
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr = 990002")
        FirmaOpplysninger.LeggTilInternkunde("990001", server)
        FirmaOpplysninger.LeggTilInternkunde("990002", server)
        ' The number list is expected to hold both ids, including the one that has no name row.
        Dim numbers = FirmaOpplysninger.HentInterneKundenummer(server)
        Assert.Contains("990001", numbers)
        Assert.Contains("990002", numbers)
        ' Among the 99000 ids, HentInternkunder is expected to list only 990001. Numbers without a
        ' D.RESK row are therefore left out. The name is trimmed before it is compared.
        Assert.Equal({"990001=Intern Verksted"}, FirmaOpplysninger.HentInternkunder(server).
                     Where(Function(k) k.Kundenr.StartsWith("99000")).Select(Function(k) k.Kundenr & "=" & k.Navn.Trim))
        ' After SlettInternkunde, the number must be gone from the plain number list as well.
        FirmaOpplysninger.SlettInternkunde("990001", server)
        Assert.DoesNotContain("990001", FirmaOpplysninger.HentInterneKundenummer(server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Trade-in invoice copies are returned as a string: "3" when the field is set, and "0" when
    ''' the stored field is blank.
    ''' </summary>
    <Fact>
    Public Sub SP_J27_InvoiceCopiesForTradeIn()
        Dim server = Connect()
        SetCarAdmin(server, "2", "3")
        Assert.Equal("3", FirmaOpplysninger.HentFakturakopierInnbytte(server))
        SetCarAdmin(server, "2", "")
        Assert.Equal("0", FirmaOpplysninger.HentFakturakopierInnbytte(server))
        server.Close()
    End Sub

    ''' <summary>
    ''' HentOmregAvg picks a year group from omreggrp and a weight band of type b from omregsats,
    ''' then returns the amount column that matches the group.
    ''' </summary>
    <Fact>
    Public Sub SP_J28_ReRegistrationFeeByYearGroupAndWeight()
        Dim server = Connect()
        Exec(server, "delete from dagvdta.omreggrp")
        Exec(server, "delete from dagvdta.omregsats")
        ' Years 2000–2009 form group 2, 2010–2019 group 3, and 2020 alone group 6.
        Exec(server, "insert into dagvdta.omreggrp (aarfra, aartil, grp) values (2000, 2009, '2'), (2010, 2019, '3'), (2020, 2020, '6')")
        ' Only the type b rows carry the amounts expected below. The m row, with 9 in every
        ' column, must not be picked for these calls.
        Exec(server, "insert into dagvdta.omregsats (omregtype, betfra, bettil, avg, avg2, avg3) values " &
             "('b', 0, 1200, 1000, 2000, 3000), ('b', 1201, 9999, 1500, 2500, 3500), ('m', 0, 9999, 9, 9, 9)")
        ' Year 2005 is in group 2 and weight 1000 is in the 0–1200 band, so avg2 = 2000 is
        ' expected.
        Assert.Equal(2000, Admin.HentOmregAvg(2005, 1000, server))
        ' Year 2019 is in group 3 and weight 1500 is in the 1201–9999 band, so avg3 = 3500 is
        ' expected.
        Assert.Equal(3500, Admin.HentOmregAvg(2019, 1500, server))
        ' 1990 belongs to no year group, and the fee is 0.
        Assert.Equal(0, Admin.HentOmregAvg(1990, 1000, server))
        ' 2020 maps to group 6. None of avg, avg2 or avg3 answers to that group, and the expected
        ' fee is 0.
        Assert.Equal(0, Admin.HentOmregAvg(2020, 1000, server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Names for transaction codes are stored per code in bilhknavn and read singly or as a list.
    ''' </summary>
    <Fact>
    Public Sub SP_J29_TransactionCodeNames()
        Dim server = Connect()
        SystemInfo.LagHkTabell(server)
        Exec(server, "delete from lvsqldta.bilhknavn where hkkode in ('Z1', 'Z2')")
        Admin.OppdaterTrKodeNavn("Z1", "Første navn", server)
        ' Naming Z1 a second time must update the existing row; the count at the end checks that
        ' exactly one row remains.
        Admin.OppdaterTrKodeNavn("Z1", "Innbytte", server)
        ' Z2 is given only a blank name, and the list read below must not show it.
        Admin.OppdaterTrKodeNavn("Z2", " ", server)
        Assert.Equal("Innbytte", Admin.HentTrKodeNavn("Z1", server))
        ' A code with no row gives an empty string.
        Assert.Equal("", Admin.HentTrKodeNavn("Z9", server))
        Dim codes = Admin.HentTrKodeNavnList(server).Select(Function(t) t.Kode & "=" & t.Navn).ToList
        Assert.Contains("Z1=Innbytte", codes)
        Assert.DoesNotContain(codes, Function(c) c.StartsWith("Z2"))
        Assert.Equal(1L, Scalar(server, "select count(*) from lvsqldta.bilhknavn where hkkode = 'Z1'"))
        server.Close()
    End Sub

    ''' <summary>
    ''' Cost add-on settings are added, changed and deleted per code in bilhkpk.
    ''' </summary>
    <Fact>
    Public Sub SP_J30_CostAddOnCodesInTable()
        Dim server = Connect()
        SystemInfo.LagHkPkTabell(server)
        Exec(server, "delete from lvsqldta.bilhkpk where pkhkkode in ('Z1', 'Z2')")
        Admin.LeggTilPaakostSetting("Z1", "J", server)
        Admin.LeggTilPaakostSetting("Z2", "J", server)
        ' Z2 is changed to N, and that is expected to read back as an empty Belopbehandling, while
        ' J reads back as J.
        Admin.EndrePaakostSetting("Z2", "N", server)
        ' OrderBy makes the check independent of the order in which the table returns its rows.
        Assert.Equal({"Z1=J", "Z2="}, Admin.HentPaakostSetting(server).Where(Function(p) p.Kode.StartsWith("Z")).Select(Function(p) p.Kode & "=" & p.Belopbehandling).OrderBy(Function(s) s))
        Admin.SlettPaakostSetting("Z1", server)
        Assert.Equal({"Z2="}, Admin.HentPaakostSetting(server).Where(Function(p) p.Kode.StartsWith("Z")).Select(Function(p) p.Kode & "=" & p.Belopbehandling))
        server.Close()
    End Sub

    ''' <summary>
    ''' Column settings for the DBP650 and BILINF report codes are held in rapportkolonne.
    ''' </summary>
    <Fact>
    Public Sub SP_J31_ColumnSettingsPerReport()
        Dim server = Connect()
        ' Rows for both report codes are removed so the first read starts from empty.
        Exec(server, "delete from ixnera.rapportkolonne where rapportkode in ('DBP650', 'BILINF')")
        Assert.Empty(Admin.HentPaakostSettingRapport(server))
        ' Codes are read two characters at a time and flags one at a time. A1 pairs with J and B2
        ' with N. The blank third code slot meets the blank third flag and is left out. C3 then
        ' pairs with the fourth flag, J. The return value "00" is expected.
        Assert.Equal("00", Admin.OppdaterPaakostSetting("A1B2  C3", "JN J", server))
        Assert.Equal({"A1=J", "B2=N", "C3=J"}, Admin.HentPaakostSettingRapport(server).Select(Function(p) p.Kode & "=" & p.Belopbehandling))
        ' Both the update call and the matching reader return the setting padded to 40 characters.
        Assert.Equal("X1".PadRight(40), Admin.OppdaterBilinnprisSettingRapport("X1", server))
        Assert.Equal("Y2".PadRight(40), Admin.OppdaterEngangsavgiftSettingRapport("Y2", server))
        Assert.Equal("X1".PadRight(40), Admin.HentBilinnprisSettingRapport(server))
        Assert.Equal("Y2".PadRight(40), Admin.HentEngangsavgiftSettingRapport(server))
        server.Close()
    End Sub

    ''' <summary>
    ''' The register refresh is called with and without its optional second argument; the test only
    ''' checks that neither call throws.
    ''' </summary>
    <Fact>
    Public Sub SP_J32_CarStockRegisterRefreshRuns()
        Dim server = Connect()
        Admin.OppdaterBillagerregisterRutine(server)
        Admin.OppdaterBillagerregisterRutine(server, "ZT12345")
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J33_CarModelsOfOneMakeOrAll()
        Dim server = Connect()
        ' Test model ids 9901–9903 are cleared, then two models of make 77 and one of make 78 are
        ' inserted.
        Exec(server, "delete from dagvdta.autmodreg where modid in (9901, 9902, 9903)")
        Exec(server, "insert into dagvdta.autmodreg (modid, modmkod, modnybil, modbtp, modkode, modtekst, modmrk) values " &
             "(9901, 'zx2', 'N', 'PB', 'K1', 'ztest b', 77), (9902, 'ZX1', 'B', 'VB', 'K2', 'Ztest a', 77), (9903, 'ZY1', 'N', 'PB', 'K3', 'Ztest c', 78)")
        ' The make is asked for as "077" and matches make 77. The expected list keeps only those
        ' two models, upper-cases code and text, and sorts by text, so 9902 (Ztest a) comes before
        ' 9901 (ztest b).
        Assert.Equal({"9902/ZX1/ZTEST A/B/VB/K2/77", "9901/ZX2/ZTEST B/N/PB/K1/77"}, Admin.HentModellListe("077", server).
                     Select(Function(m) m.ModId & "/" & m.Modellkode & "/" & m.ModTekst & "/" & m.Bilkode & "/" & m.Biltype & "/" & m.Internkode & "/" & m.MrkId))
        ' An empty make returns the models of every make, including 9903 of make 78.
        Assert.Contains(9903, Admin.HentModellListe("", server).Select(Function(m) m.ModId))
        server.Close()
    End Sub

    ''' <summary>
    ''' The insert has no column list, so the values go in table column order. The assertions read
    ''' them back as company code, accounting code, invoice copies, trade-in copies and KID code.
    ''' </summary>
    Private Sub SetCarAdmin(server As RentaTec.Iseries.Server, copiesInvoice As String, copiesTradeIn As String)
        ' All rows are deleted so the inserted row is the only car-admin row.
        Exec(server, "delete from ixnera.masterreg_bil")
        Exec(server, "insert into ixnera.masterreg_bil values ('02', 'R2', ?, ?, 'K7')", copiesInvoice, copiesTradeIn)
    End Sub
End Class
