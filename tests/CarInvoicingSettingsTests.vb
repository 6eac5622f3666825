Imports RentaTec.CyvetraInfo
Imports RentaTec.Fakturering
Imports RentaTec.Fakturering.BilfakturaSettings

''' <summary>
''' Car-invoice settings in the program's own tables, made by its own code, and the
''' invoice listing.
''' </summary>
Public Class CarInvoicingSettingsTests

    <Fact>
    Public Sub IN_J20_InvoiceTypesGeneralAndPerBrand()
        Dim server = Connect()
        SystemInfo.LagBfaktyperTabell(server)
        ' Removing Q9 rows from earlier runs leaves only the two rows made here under that code.
        Exec(server, "delete from lvsqldta.bfaktyper where bfaktkod = 'Q9'")
        Dim felles As New Bilfakturatype With {.Typekode = "Q9", .Salgskanal = "10", .Momskode = "1", .Bilpristekst = "Bilpris", .Engangsavgiftsalgskanal = "20"}
        felles.Ny(server)
        ' This second row has the same type code, but Bilpristekst MAZDA. HentBilfakturaTypeMerke
        ' finds it by code and that text, with channels 11 and 21.
        Dim mazda As New Bilfakturatype With {.Typekode = "Q9", .Salgskanal = "11", .Momskode = "1", .Bilpristekst = "MAZDA", .Engangsavgiftsalgskanal = "21"}
        mazda.Ny(server)
        Dim merke = HentBilfakturaTypeMerke("Q9", "MAZDA", server)
        Assert.Equal("11 21", merke.Salgskanal & " " & merke.Engangsavgiftsalgskanal)
        merke.Salgskanal = "12"
        ' Updates and deletes address the brand row by its Identitet.
        merke.OppdaterMerkespesifikk(merke.Identitet, server)
        ' Both rows list under Q9, and they are sorted here so the comparison does not depend on
        ' their order.
        Assert.Equal({"10 Bilpris", "12 MAZDA"}, HentBilfakturatypeListe("Q9", server).Select(Function(t) t.Salgskanal & " " & t.Bilpristekst).OrderBy(Function(x) x))
        merke.SletteMerkespesifikk(merke.Identitet, server)
        felles.Momskode = "0"
        felles.Oppdater(server)
        ' With the brand row gone, reading Q9 gives the general row, now with Momskode 0.
        Dim t9 = HentBilfakturaType("Q9", server)
        Assert.Equal("Q9 10 0 Bilpris 20", String.Join(" ", t9.Typekode, t9.Salgskanal, t9.Momskode, t9.Bilpristekst, t9.Engangsavgiftsalgskanal))
        Assert.Single(HentBilfakturatypeListe("Q9", server))
        ' An unknown type code gives an object with Identitet 0 rather than Nothing.
        Assert.Equal(0, HentBilfakturaType("Q8", server).Identitet)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J21_InvoiceAndOrderTexts()
        Dim server = Connect()
        SystemInfo.LagBfaktxtTabell(server)
        Exec(server, "delete from lvsqldta.bfakttxt where bftxtkod = 'Q9' or bftxttxt like 'INJ21%'")
        Dim type As New Bilfakturatype With {.Typekode = "Q9"}
        ' NyTekst returns the new text's id as a string, and the second id is larger than the
        ' first.
        Dim en = type.NyTekst("INJ21 en", server)
        Dim andre = type.NyTekst("INJ21 to", server)
        Assert.True(CLng(andre) > CLng(en))
        type.OppdaterTekst(en, "INJ21 en endret", server)
        type.SlettTekst(andre, server)
        Assert.Equal({"INJ21 en endret"}, type.HentTekster(server).Select(Function(t) t.Tekst))
        ' The shared lookup by type code returns the same single text, tagged with Q9.
        Assert.Equal(en & " Q9", Bilfakturatype.HentFakturatypeTekster("Q9", server).Select(Function(t) t.Id & " " & t.TypeKode).Single)
        Bilfakturatype.RegistrerNyOrdretekst("INJ21 ordre", server)
        Dim ordretekst = Bilfakturatype.HentOrdretekster(server).Single(Function(t) t.Tekst = "INJ21 ordre")
        ordretekst.Tekst = "INJ21 ordre endret"
        Bilfakturatype.EndreOrdretekst(ordretekst, server)
        ' Passing the id of a type text to EndreOrdretekst leaves that text unchanged, as the last
        ' assertion shows. Only the order text appears among the INJ21 order texts.
        Bilfakturatype.EndreOrdretekst(New Bilfakturatype.FakturaTypeTekst With {.Id = en, .Tekst = "INJ21 ikke BO"}, server)
        Assert.Equal({"INJ21 ordre endret"}, Bilfakturatype.HentOrdretekster(server).Select(Function(t) t.Tekst).Where(Function(t) t.StartsWith("INJ21")))
        Assert.Equal("INJ21 en endret", type.HentTekster(server).Single.Tekst)
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J22_FixedOrderLines()
        Dim server = Connect()
        SystemInfo.LagFolinjerTabell(server)
        Exec(server, "delete from lvsqldta.folinjer where oltxt like 'INJ22%'")
        ' Amounts use a decimal comma, and an empty Antall is accepted; it reads back as 0,00.
        Dim belop As New Bilfakturatype.BilfakturaFastLinje With {.Linjetype = "BB", .Ordretype = "B", .Tekst = "INJ22 Levering", .Belop = "1234,50", .Antall = ""}
        Bilfakturatype.RegistrerNyFastOrdrelinje(belop, server)
        Dim tekst As New Bilfakturatype.BilfakturaFastLinje With {.Linjetype = "T", .Ordretype = "B", .Tekst = "INJ22 Tekst", .Belop = "5", .Antall = "1"}
        Bilfakturatype.RegistrerNyFastOrdrelinje(tekst, server)
        ' Registering fills in Id, and the later line gets the larger one.
        Assert.True(tekst.Id > belop.Id AndAlso belop.Id > 0)
        belop.Tekst = "INJ22 Levering ny" : belop.Belop = "1500"
        Bilfakturatype.EndreFastOrdrelinje(belop, server)
        tekst.Tekst = "INJ22 Tekst ny" : tekst.Belop = "9"
        Bilfakturatype.EndreFastOrdrelinje(tekst, server)
        Dim vis = Function(linjetype As String) Bilfakturatype.HentFasteOrdrelinjer(linjetype, server).Where(Function(l) l.Tekst.StartsWith("INJ22")).
            Select(Function(l) String.Join(" ", l.Id, l.Linjetype, l.Ordretype, l.Tekst, l.Belop, l.Antall))
        ' The BB line takes both its new text and 1500,00. The T line takes its new text but keeps
        ' 5,00, although Belop was set to 9.
        Assert.Equal({belop.Id & " BB B INJ22 Levering ny 1500,00 0,00"}, vis("BB"))
        Assert.Equal({tekst.Id & " T B INJ22 Tekst ny 5,00 1,00"}, vis("T"))
        Bilfakturatype.SlettFastOrdrelinje(belop, server)
        ' Deleting the amount line leaves no INJ22 line of type BB.
        Assert.Empty(vis("BB"))
        server.Close()
    End Sub

    <Fact>
    Public Sub IN_J23_InvoiceListingForDateRange()
        Dim server = CarInvoicingTests.Start()
        CarInvoicingTests.Rydd(server, "INJ23A1")
        CarInvoicingTests.Rydd(server, "INJ23B1")
        Dim faktura = CarInvoicingTests.Fakturer(server, CarInvoicingTests.Ordre(server, "INJ23A1"), "02.01.1999")
        ' The second order, with quantity -1,00 and order type C, becomes a credit note. The
        ' third, dated 4 January, falls outside the 2–3 January range.
        Dim nota = CarInvoicingTests.Fakturer(server, CarInvoicingTests.Ordre(server, "INJ23B1", kategori:="BB", ordretype:="C", antall:="-1,00"), "03.01.1999")
        CarInvoicingTests.Fakturer(server, CarInvoicingTests.Ordre(server, "INJ23A1", kategori:="EB"), "04.01.1999")
        Dim liste = New FakturaRapporter().HentFakturarapport(New Date(1999, 1, 2), New Date(1999, 1, 3), server).
            Where(Function(f) f.Regnr.Trim.StartsWith("INJ23")).ToList()
        ' FakturaDato comes as yyyyMMdd text and FakturaDatoType as a Date, and the credit note's
        ' price is negative.
        Assert.Equal({faktura & " 19990102 02.01.1999 NYBIL Faktura Kari Kjøper 255000,00", nota & " 19990103 03.01.1999 BRUKTBIL Kreditnota Kari Kjøper -245000,00"},
                     liste.Select(Function(f) String.Join(" ", f.Fakturanr, f.FakturaDato, f.FakturaDatoType.ToString("dd.MM.yyyy"), f.Salgstype, f.Fakturatype, f.Kundenavn.Trim, f.Salgspris)))
        ' The first invoice's detail lines add up to its price: 200000 + 50000 + 5000 = 255000.
        Assert.Equal("Bil 200000,00|MVA 50000|Engangsavgift 5000,00", String.Join("|", liste(0).DetaljeLinjer.Select(Function(d) d.Tekst.Trim & " " & d.Belop)))
        server.Close()
    End Sub
End Class
