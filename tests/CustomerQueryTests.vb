Imports RentaTec.Iseries
Imports RentaTec.SQL.QUERIES

''' <summary>Customer search, vehicle lookup and the marketing extract.</summary>
Public Class CustomerQueryTests

    ' Ola (916020, private, e-mail, consent asked) owns SP16A1, which Kari (916021, company) uses, and SP16A2; Per (916022)
    ' has no car.
    Private Shared Sub SetCustomersAndCars(server As Server)
        ' Deletes come before inserts so that each test can run again on the same keys.
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr in (916020, 916021, 916022)")
        ' Post code 150 is stored without its leading zero and the mobile number with spaces. The
        ' tests expect "0150" back, and expect a search without spaces to match the mobile.
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr, radrfr, rpnrfr, rpadfr, rtlffr, rtl3fr) values " &
             "(916020, 'Ola Nordmann', 'Gate 1', '150', 'OSLO', '22 33 44 55', '479 16 209'), (916021, 'Kari Nordmann AS', 'Vei 2', '5003', 'BERGEN', '', '911 22 333'), " &
             "(916022, 'Per Uten Bil', '', '', '', '', '')")
        ' The extra text row is keyed in k00001 with a leading space, and the delete matches that
        ' exact form.
        Exec(server, "delete from qs36f.""R01.Z"" where zktofr in (916020, 916021) or k00001 = ' 916020'")
        Exec(server, "insert into qs36f.""R01.Z"" (zktofr, zseqfr, ztxtfr, k00001, f00001) values (916020, 1, 'ola@example.no', ' 916020', 'ola@example.no')")
        Exec(server, "delete from qs36f.""R01.R"" where trim(k00001) = '916021'")
        ' This row is what the extract tests expect to make 916021 a company, read back as "Firma"
        ' and as firmakode F.
        Exec(server, "insert into qs36f.""R01.R"" (k00001, f00002) values ('       916021', repeat(' ', 788) || 'F')")
        Exec(server, "delete from qs36f.""D.RESKG"" where rktofrg in (916020, 916021)")
        ' J and N come back as True and False from HentSamtykkeForespurt and as the consent column
        ' of the extract.
        Exec(server, "insert into qs36f.""D.RESKG"" (rktofrg, rsnffrg) values (916020, 'J'), (916021, 'N')")
        Exec(server, "delete from qs36f.""D.BREG"" where bregfb like 'SP16A%'")
        ' SP16A1 has owner 916020 (benrfb) and user 916021 (bbnrfb). SP16A2 has owner 916020 and
        ' user 0, that is, no user.
        Exec(server, "insert into qs36f.""D.BREG"" (bregfb, bchnfb, bmrkfb, bmkdfb, bmbtfb, bmarfb, bfrgfb, bsvbfb, bkmsfb, benrfb, bbnrfb) values " &
             "('SP16A1', 'YV1SP16000000001', 'VOLVO', 'XC60', 'XC60 D4 AWD', 2020, 20200115, 20240301, 45000, 916020, 916021), " &
             "('SP16A2', 'WVWSP16000000002', 'VW', 'GOLF', 'Golf 1.4', 2019, 20190101, 20230601, 80000, 916020, 0)")
        Exec(server, "delete from dagvdta.autmodreg where modmkod = 'XC60'")
        ' This text is what the extract reports as the model of SP16A1.
        Exec(server, "insert into dagvdta.autmodreg (modmkod, modtekst) values ('XC60', 'XC60 D4')")
    End Sub

    <Fact>
    Public Sub SP_J56_CustomerSearchByNameNumberPhoneCarAndKid()
        Dim server = Connect()
        SetCustomersAndCars(server)
        ' Other customers may share the name, so only this test's numbers are kept.
        Dim navn = CustomerQry.KundeSokResk("Nordmann", server).Where(Function(k) k.Kundenr.StartsWith("91602"))
        ' 916021 has neither a home phone nor an e-mail row, which leaves the two trailing blanks.
        ' The phone shown for 916020 is its home phone, not its mobile.
        Assert.Equal({"916020 Ola Nordmann OSLO 22 33 44 55 ola@example.no", "916021 Kari Nordmann AS BERGEN  "},
                     navn.OrderBy(Function(k) k.Kundenr).Select(Function(k) String.Join(" ", k.Kundenr, k.Navn, k.Postadresse, k.Telefon, k.Epost)))
        Assert.Equal({"916020"}, CustomerQry.KundeSokResk("47916209", server).Select(Function(k) k.Kundenr))
        ' The apostrophe must neither break the query nor stop the number from matching 916022.
        Assert.Equal({"916022"}, CustomerQry.KundeSokResk("91602'2", server).Select(Function(k) k.Kundenr))

        ' A car with a user gives the user; without one, the owner.
        Dim bruker = CustomerQry.KundeSokBreg("sp16a1", server)
        ' The lower-case regnr still matches. SP16A1 has user 916021, so that customer is
        ' returned.
        Assert.Equal({"916021", "SP16A1", "XC60 D4 AWD"}, {bruker.Kundenr, bruker.DefaultRegnr, bruker.DefaultBilkort.Beskrivelse})
        ' A chassis number works as a search key too. SP16A2 has user 0, so its owner comes back.
        Dim eier = CustomerQry.KundeSokBreg("WVWSP16000000002", server)
        Assert.Equal({"916020", "ola@example.no", "GOLF"}, {eier.Kundenr, eier.Epost, eier.DefaultBilkort.Modell})
        ' Regnr is trimmed because the returned value may be padded.
        Assert.Equal({"SP16A1 45000", "SP16A2 80000"},
                     CustomerQry.KundeSokRegnrListe("916020", server).Select(Function(b) b.Regnr.Trim & " " & b.SistRegKm))

        Dim kunde = New CustomerQry().GetCustomerByKID("916020", server)
        Assert.Equal({"Ola Nordmann", "0150", "OSLO", "ola@example.no", "479 16 209"}, {kunde.Name, kunde.ZipCode, kunde.City, kunde.Email, kunde.CellPhone})
        ' An empty KID gives Nothing rather than a customer.
        Assert.Null(New CustomerQry().GetCustomerByKID("", server))
        server.Close()
    End Sub

    ' The name lists leave the shared connection open for the next job.
    <Fact>
    Public Sub SP_J56_NameListsLeaveTheConnectionOpen()
        Dim server = Connect()
        SetCustomersAndCars(server)
        ' Lower-case partial words still find the full name.
        Assert.Contains("Ola Nordmann", CustomerQry.HentKundeAutocompleteListe("ola nord", server).Cast(Of String))
        ' This query runs on the same server object right after the list call, so it depends on
        ' the connection being left open.
        Assert.Equal({"916020"}, CustomerQry.KundeSokResk("47916209", server).Select(Function(k) k.Kundenr))
        Dim alle = CustomerQry.HentKundeKomlpettListe(server).Cast(Of String).ToList
        Assert.Contains("Kari Nordmann AS", alle)
        Assert.Equal("Per Uten Bil", New CustomerQry().GetCustomerByKID("916022", server).Name)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J57_VehicleByVinRegnrOrPrefix()
        Dim server = Connect()
        SetCustomersAndCars(server)
        Dim q As New VehicleQry
        Dim funnet = q.GetRegFromVin("YV1SP16000000001", server)
        ' Doubled spaces are removed before comparing, which leaves brand and model text joined by
        ' single spaces.
        Assert.Equal({"SP16A1", "VOLVO XC60 D4 AWD"}, {funnet.regnr.Trim, funnet.desc.Trim.Replace("  ", "")})
        ' An unknown chassis number gives an empty regnr, not Nothing.
        Assert.Equal("", q.GetRegFromVin("UKJENT", server).regnr)
        Assert.Equal({"WVWSP16000000002", ""}, {VehicleQry.GetVinFromReg("SP16A2", server), VehicleQry.GetVinFromReg("SP16A9", server)})
        ' The prefix matches both vehicles. The display text is regnr, brand, model code and model
        ' year, and it is sorted because the query order is not asserted.
        Assert.Equal({"SP16A1 VOLVO XC60 2020", "SP16A2 VW GOLF 2019"}, q.KjoretoySok("SP16A", server).Select(Function(k) k.DisplayMember).OrderBy(Function(s) s))
        ' A chassis-number prefix matches as well.
        Assert.Equal({"SP16A2"}, q.KjoretoySok("WVWSP16", server).Select(Function(k) k.regnr))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J58_MarketingExtractOfOwnersUsersAndCustomersWithoutCars()
        Dim server = Connect()
        SetCustomersAndCars(server)
        ' Only a VOLVO first registered in 2020 qualifies, so SP16A2 (VW, 2019) is excluded.
        ' SP16A1 gives one row for its user and one for its owner.
        Dim uttrekk As New Kundeuttrekk With {.Merkeliste = New List(Of String) From {"VOLVO"}, .RegDatoFra = New Date(2020, 1, 1), .RegDatoTil = New Date(2020, 12, 31)}
        Dim rader = uttrekk.HentUttrekk(server).Where(Function(u) u.Kundenr.StartsWith("91602")).ToList
        ' The company row has no e-mail, hence the trailing blank.
        Assert.Equal({"916021 Kari Nordmann AS Firma SP16A1 XC60 D4 ", "916020 Ola Nordmann Privat SP16A1 XC60 D4 ola@example.no"},
                     rader.Select(Function(u) String.Join(" ", u.Kundenr, u.Navn, u.Kundetype, u.Regnr, u.Modell, u.Epost)))

        ' Owner only, with an empty brand list. SP16A2 still falls outside the registration range,
        ' so 916020 appears once, with SP16A1.
        uttrekk.KundeBiltilknytning = Kundeuttrekk.Biltilknytning.Eier
        uttrekk.Merkeliste = New List(Of String)
        Assert.Equal({"916020 SP16A1 J ola@example.no"}, Les(uttrekk.HentUttrekkEnumerator(server, New iDB2Command)))
        uttrekk.KundeBiltilknytning = Kundeuttrekk.Biltilknytning.Bruker
        ' User only. 916021 has no e-mail, so Les shows its company code F instead.
        Assert.Equal({"916021 SP16A1 N F"}, Les(uttrekk.HentUttrekkEnumerator(server, New iDB2Command)))

        Dim uten As New List(Of String)
        ' Customers without cars: 916022 has none, while 916020 owns two and must be absent.
        Using r = uttrekk.HentUttrekkEnumeratorBareKunder(server, New iDB2Command)
            While r.Read
                uten.Add(r("rktofr").ToString)
            End While
        End Using
        Assert.Contains("916022", uten)
        Assert.DoesNotContain("916020", uten)
        Assert.Equal({True, False}, {Kundeuttrekk.HentSamtykkeForespurt("916020", server), Kundeuttrekk.HentSamtykkeForespurt("916021", server)})
        server.Close()
    End Sub

    ' The extract's rows of this test's customers: number, regnr, consent asked, then e-mail or company code.
    Private Shared Function Les(r As iDB2DataReader) As List(Of String)
        Dim rader As New List(Of String)
        While r.Read
            If r("kundenr").ToString.StartsWith("91602") Then
                ' Falls back to firmakode when the e-mail is blank after trimming.
                rader.Add(String.Join(" ", r("kundenr"), r("regnr").ToString.Trim, r("samtykke_forespurt"), If(r("epost").ToString.Trim = "", r("firmakode"), r("epost").ToString.Trim)))
            End If
        End While
        ' The reader is not opened in a Using block, so it is closed here once every row has been
        ' read.
        r.Close()
        Return rader
    End Function
End Class
