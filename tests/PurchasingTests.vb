Imports RentaTec.Iseries
Imports RentaTec.Bestilling

''' <summary>Purchasing (order batches, order suggestions, items on order) and part invoices.</summary>
Public Class PurchasingTests

    Private Shared Sub SetSuggestion(server As Server, merke As String, type As String, nr As String, antall As Integer)
        ' Each suggestion is placed in store 1 with supplier 91602, and carries the order type,
        ' such as N or H, passed in.
        Exec(server, "insert into ixnera.bestforslag (besttype, varenr, lagernr, merke, levnr, antall) values (?, ?, 1, ?, '91602', ?)", type, nr, merke, antall)
    End Sub

    <Fact>
    Public Sub SP_J51_OrderBatchesListedRetypedAndPlaced()
        Dim server = Connect()
        For Each nr In {"SP16-300", "SP16-301", "SP16-302"}
            SetPart(server, nr, "Del " & nr, "Z16", 100)
        Next
        ' Clears suggestions by brand and by part, so the counts below include only this test's
        ' rows.
        Exec(server, "delete from ixnera.bestforslag where merke = 'Z16' or varenr like 'SP16-30%'")
        SetSuggestion(server, "Z16", "N", "SP16-300", 3)
        SetSuggestion(server, "Z16", "N", "SP16-301", 2)
        SetSuggestion(server, "Z16", "H", "SP16-302", 1)
        ' Re-reads the batches each time it is called and keeps only brand Z16.
        Dim liste = Function() New Bestilling().BestillingsList(server).Where(Function(b) b.Merke = "Z16").ToList
        ' There is one batch per order type, counting its lines. Batches are listed H before N.
        Assert.Equal({"H 1", "N 2"}, liste().Select(Function(b) b.Bestillingstype & " " & b.Antall_Linjer))
        ' Moves SP16-301 from type N to type H in store "01". An unknown part returns "51".
        Assert.Equal("00", Bestilling.EndreBestillingstype("N", "SP16-301", "H", "01", server))
        Assert.Equal("51", Bestilling.EndreBestillingstype("N", "SP16-309", "H", "01", server))
        Assert.Equal({"H 2", "N 1"}, liste().Select(Function(b) b.Bestillingstype & " " & b.Antall_Linjer))

        ' Both steps (check "01", then place "06") run with the same parameter objects.
        Dim result = ""
        ' First is the H batch, which now holds SP16-301 and SP16-302.
        liste().First.Effektuer("E", "N", server, result)
        Assert.Equal("00", result)
        Assert.Equal({"SP16-301 2 H", "SP16-302 1 H"}, Enumerable.Range(1, 2).Select(
            Function(i) CStr(Scalar(server, "select trim(ovnrfv) || ' ' || trim_scale(orstfv) || ' ' || obtpfv from qs36f.""D.BESTR"" where ovnrfv = ?", "SP16-30" & i))))
        ' A placed batch leaves the list.
        Assert.Equal({"N 1"}, liste().Select(Function(b) b.Bestillingstype & " " & b.Antall_Linjer))
        Dim tom As New Bestilling.BestillingsListItem With {.Merke = "Z16", .Bestillingstype = "H"}
        tom.Effektuer("E", "N", server, result)
        ' A batch with no lines behind it returns "51".
        Assert.Equal("51", result)
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J52_OrderSuggestionsGeneratedEditedAndAssessed()
        Dim server = Connect()
        SetPart(server, "SP16-310", "Kjølevæske", "Z17", 150)
        SetStock(server, "SP16-310", 1, 1, "M-01", 12)
        ' The fields are set as (position, value) pairs. The assessment below reads position 11
        ' back as the product group, 26 as the supplier, 28 as the order code and 33 as the order
        ' point.
        SetFields(server, "SP16-310", 1, 11, "PG1", 26, "91603", 28, "N", 33, "5")
        SetPart(server, "SP16-311", "Spylevæske", "Z17", 60)
        SetStock(server, "SP16-311", 1, 0, "M-02", 20)
        SetFields(server, "SP16-311", 1, 26, "91604", 28, "H", 33, "2", 34, "6")
        SetPart(server, "SP16-312", "Frostvæske", "Z17", 90)
        SetStock(server, "SP16-312", 1, 9, "M-03")
        SetFields(server, "SP16-312", 1, 33, "3")
        Exec(server, "delete from ixnera.bestforslag where varenr like 'SP16-31%'")
        Bestillingsforslag.SettSortering(Bestillingsforslag.SorteringsModus.Nummerering, server)
        Dim result = ""
        ' The supplier filter limits the run to SP16-310. Its quantity of 4 equals order point 5
        ' less stock 1. SP16-312, with 9 in stock over an order point of 3, gets no line.
        Bestillingsforslag.GenererBestillingsForslag(server, New Bestillingsforslag.GenererBestillingsForslagParameter With {.Leverandor1 = "91603"}, result)
        Assert.Equal("00", result)
        Dim forslag = Function() Bestillingsforslag.VisBestillingsForslag("", "Z17", "", "", server).Where(Function(f) f.Varenr.StartsWith("SP16-31")).ToList
        Assert.Equal({"SP16-310 Kjølevæske N 4 91603 01 0"}, forslag().Select(Function(f) String.Join(" ", f.Varenr, f.Tekst, f.BestillingsType, f.Antall_Bestilles, f.LeverandorNr, f.Lagernr, f.AntIBest)))
        ' The run without parameters adds SP16-311 with 6 and leaves SP16-310 as it was.
        Bestillingsforslag.GenererBestillingsForslag(server, result)
        Assert.Equal({"SP16-310 4", "SP16-311 6"}, forslag().Select(Function(f) f.Varenr & " " & f.Antall_Bestilles))
        Assert.True(Bestillingsforslag.GenererBestillingsForslagKjorer(server))
        Dim status = Bestillingsforslag.HentGenererBestillingsForslagStatus(server)
        ' The status records today's date, the user who started the run and the message
        ' "Fullført".
        Assert.Equal({Date.Today.ToString, "LORDEVAN", "Fullført"}, {status.datostartet.ToString, status.startetav, status.melding})

        ' The part number is typed with an en dash. NyLinje rewrites it to the hyphenated number
        ' it matches.
        Dim ny As New BestillingsforslagItem With {.BestillingsType = "N", .Varenr = "SP16–312", .Antall_Bestilles = "2", .Lagernr = "01"}
        Bestillingsforslag.NyLinje(ny, server, result)
        Assert.Equal({"00", "SP16-312"}, {result, ny.Varenr})
        Bestillingsforslag.NyLinje(ny, server, result)
        ' Adding the same line a second time returns "51".
        Assert.Equal("51", result)
        Dim f310 = forslag().First
        f310.Endre("7", server, result)
        ' Endre updates both the stored row and the item's Antall_Bestilles.
        Assert.Equal({"00", "7"}, {result, f310.Antall_Bestilles})
        Assert.Equal({"SP16-310 7", "SP16-311 6", "SP16-312 2"}, forslag().Select(Function(f) f.Varenr & " " & f.Antall_Bestilles))

        Assert.Contains("Bestillingspunkt: 5", f310.VurderingsParameter(server))
        ' The store is given as "1", and the assessment returns it as "01".
        f310.Lagernr = "1"
        Dim vurdering = f310.BestillingsVurdering(server)
        Assert.Equal({"SP16-310", "01", "Kjølevæske", "N", "12", "91603", "Z17", "PG1"},
                     {vurdering.Delenummer.Trim, vurdering.Lagernummer, vurdering.Deletekst.Trim, vurdering.Bestillingskode, vurdering.Kostpris.Trim,
                      vurdering.Leverandør.Trim, vurdering.Merke.Trim, vurdering.Produktgruppe.Trim})
        Assert.StartsWith("Bestillingsvurdering", f310.VurderingsData(server))

        f310.Slett(server, result)
        Assert.Equal("00", result)
        f310.Endre("9", server, result)
        ' Once the line is deleted, Endre returns "51" and leaves the item's quantity at 7.
        Assert.Equal({"51", "7"}, {result, f310.Antall_Bestilles})
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J53_ItemsOnOrder()
        Dim server = Connect()
        SetPart(server, "SP16-320", "Hjulkapsel", "", 100)
        SetPart(server, "SP16-321", "Navkapsel", "", 100)
        ' The second row has code 'U' and is left out of the items on order.
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, okodfv, odatfv, oantfv, olntfv, orstfv, olukfv, olevfv, olnrfv) values " &
             "('SP16-320', '', 20240401, 4, 1, 3, 16, 91605, 1), ('SP16-321', 'U', 20240402, 2, 0, 2, 17, 91605, 1)")
        Dim varer = Bestilt.HentBestilteVarer(server).Where(Function(v) v.Varenummer.StartsWith("SP16-32")).ToList
        ' Quantities come back formatted with two decimals and a comma separator.
        Assert.Equal({"SP16-320 20240401 4,00 1,00 3,00 16 91605 1"},
                     varer.Select(Function(v) String.Join(" ", v.Varenummer.Trim, v.BestiltDato, v.BestiltAntall, v.AntallLevert,
                                                          v.AntallIRest, v.ForventetLevUke, v.LevNr, v.Lagernr)))
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J54_InvoiceNumberOfPartOrder()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.DHHD"" where ponrfv in (9165001, 9165002)")
        Exec(server, "insert into qs36f.""D.DHHD"" (ponrfv, pknrfv, pfnrfv, pfdtfv) values (9165001, 916001, 9166001, 20240501), (9165002, 916001, 9166002, 20240502)")
        ' Returns the invoice number of an order, or "" for an order with no head row.
        Assert.Equal({"9166001", "9166002", ""}, {DeleOrdreFunksjoner.FinnFakturanr("9165001", server), DeleOrdreFunksjoner.FinnFakturanr("9165002", server),
                                                 DeleOrdreFunksjoner.FinnFakturanr("9165003", server)})
        server.Close()
    End Sub

    <Fact>
    Public Sub SP_J55_CreditNotesAndInvoiceCopy()
        Dim server = Connect()
        Exec(server, "delete from qs36f.""D.DHHD"" where ponrfv = 9165011")
        Exec(server, "insert into qs36f.""D.DHHD"" (ponrfv, pknrfv, pfnrfv, pfdtfv) values (9165011, 916001, 9166011, 20240501)")
        Exec(server, "delete from ixnera.kreditnota where fakturanr = 9166011")
        Assert.Equal("00", DeleOrdreFunksjoner.LagKreditnota("9166011", server))
        ' Two credit notes on the same invoice both succeed. The second call passes False as its
        ' third argument.
        Assert.Equal("00", DeleOrdreFunksjoner.LagKreditnota("9166011", server, False))
        Assert.Equal("51", DeleOrdreFunksjoner.LagKreditnota("9166099", server))
        Dim ordrer = DeleOrdreFunksjoner.HentKreditnotaOrdrer("9166011", server)
        Assert.Equal(2, ordrer.Distinct.Count)
        ' The two credit notes get different order numbers, coded E and C in the order returned.
        Assert.Equal({"E", "C"}, ordrer.Select(Function(o) CStr(Scalar(server, "select kode from ixnera.kreditnota where ordrenr = ?", o))))
        ' An unknown invoice has no credit note orders.
        Assert.Empty(DeleOrdreFunksjoner.HentKreditnotaOrdrer("9166099", server))
        ' An invoice copy can be ordered for a known invoice, and "51" is returned for an unknown
        ' one.
        Assert.Equal({"00", "51"}, {DeleOrdreFunksjoner.BestillFakturakopi("9166011", server), DeleOrdreFunksjoner.BestillFakturakopi("9166099", server)})
        server.Close()
    End Sub
End Class
