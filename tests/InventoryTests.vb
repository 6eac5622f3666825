Imports RentaTec.Iseries
Imports Rest = RentaTec.InventoryManager.RestRegister
Imports Telling = RentaTec.InventoryManager.Varetelling

''' <summary>Stock operations: back orders, sold-out list, adjustment, EDOS receipt, stock count, supplier orders,
''' packing slips and manual receipt.</summary>
Public Class InventoryTests

    ''' <summary>
    ''' Back orders are written with Lagre, listed per customer, read in detail, moved to another
    ''' customer by order number and finally deleted with slett:=True. Both customers are put in
    ''' D.RESK first, because a move to a customer missing there is refused.
    ''' </summary>
    <Fact>
    Public Sub SP_J44_BackOrdersStoredReadMovedAndDeleted()
        Dim server = Connect()
        SetPart(server, "SP16-200", "Bremseklosser", "", 500)
        SetPart(server, "SP16-201", "Bremsevæske", "", 90)
        Exec(server, "delete from qs36f.""D.RESK"" where rktofr in (916010, 916011)")
        Exec(server, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (916010, 'Ola'), (916011, 'Kari')")
        ' Old rows with these order numbers are removed so a rerun starts with no back orders
        ' under 916010.
        Exec(server, "delete from qs36f.""D.REST"" where enrfv in (9162001, 9162002)")
        Dim a As New Rest.RestregisterItem With {.Varenr = "SP16-200", .Kundenr = "916010", .Ordrenr = "9162001", .AntBestilt = "5", .AntLevert = "2", .Antall = "3", .Lagernr = "01"}
        Dim b As New Rest.RestregisterItem With {.Varenr = "SP16-201", .Kundenr = "916010", .Ordrenr = "9162002", .AntBestilt = "1", .AntLevert = "0", .Antall = "1", .Lagernr = "01"}
        a.Lagre(server)
        b.Lagre(server)
        ' The list fills Varenavn from the part register and gives store "01" back as "1", losing
        ' the leading zero on the way through.
        Assert.Equal({"SP16-200 1 Bremseklosser 916010 3 9162001", "SP16-201 1 Bremsevæske 916010 1 9162002"},
                     Rest.HentRestregister("916010", "", server).Select(Function(r) String.Join(" ", r.Varenr, r.Lagernr, r.Varenavn, r.Kundenr, r.Antall, r.Ordrenr)))
        ' Only the key fields are set; LastEkstraDetaljer fills in the quantities from the stored
        ' row for that part, customer and order.
        Dim lest As New Rest.RestregisterItem With {.Varenr = "SP16-200", .Kundenr = "916010", .Ordrenr = "9162001"}
        lest.LastEkstraDetaljer(server)
        Assert.Equal({"5", "2", "3"}, {lest.AntBestilt, lest.AntLevert, lest.Antall})

        ' After the move, the part is listed under 916011 when filtered by part number.
        Assert.Equal(Rest.OppdaterKundenrForOrdreReturkoder.Vellykket00, Rest.OppdaterKundenrForOrdre("9162001", "916011", server))
        Assert.Equal({"SP16-200"}, Rest.HentRestregister("916011", "SP16-200", server).Select(Function(r) r.Varenr))
        ' An order number with no back order gives code 51.
        Assert.Equal(Rest.OppdaterKundenrForOrdreReturkoder.OrdreIkkeFunnet_i_Rest51, Rest.OppdaterKundenrForOrdre("9162999", "916011", server))
        ' A reply the enum has no member for ("52": no such customer) is not success.
        Assert.Equal(Rest.OppdaterKundenrForOrdreReturkoder.UkjentFeil99, Rest.OppdaterKundenrForOrdre("9162002", "916099", server))

        ' After a was moved, only b is still under 916010, so deleting b leaves that customer with
        ' no back orders.
        b.Lagre(server, slett:=True)
        Assert.Empty(Rest.HentRestregister("916010", "", server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Three parts each differ in one thing. SP16-210 has stock 0 and is listed. SP16-211 also has
    ''' stock 0, but lsbdfv is set to 20000101 and it is left out. SP16-212 has stock 3 and is left
    ''' out. The 6 on order comes from the D.BESTR rest and the 1 for back-order customers from the
    ''' D.REST rest.
    ''' </summary>
    <Fact>
    Public Sub SP_J45_SoldOutPartsSinceDate()
        Dim server = Connect()
        SetPart(server, "SP16-210", "Vifterem", "", 300)
        SetStock(server, "SP16-210", 1, 0, "G-01")
        SetFields(server, "SP16-210", 1, 18, "A", 32, "1", 33, "2", 34, "6")
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, obnrfv, oantfv, orstfv) values ('SP16-210', 9162101, 6, 6)")
        Exec(server, "insert into qs36f.""D.REST"" (evnrfv, enrfv, erstfv) values ('SP16-210', 9162102, 1)")
        SetPart(server, "SP16-211", "Vifterem gml", "", 300)
        SetStock(server, "SP16-211", 1, 0, "G-02")
        Exec(server, "update qs36f.""D.LAGER"" set lsbdfv = 20000101 where lvnrfv = 'SP16-211'")
        SetPart(server, "SP16-212", "Tannrem", "", 900)
        SetStock(server, "SP16-212", 1, 3, "G-03")
        ' Filtering on the SP16-21 prefix keeps the check apart from other parts in the shared
        ' database that also appear for the last seven days.
        Dim liste = InventoryManager.VarselListe.UtsolgteDeler.List(Date.Today.AddDays(-7), server).Where(Function(i) i.Varenr.StartsWith("SP16-21")).ToList
        Assert.Equal({"SP16-210 Vifterem G-01 A 0 6 1 2 6 1"},
                     liste.Select(Function(i) String.Join(" ", i.Varenr.Trim, i.Tekst.Trim, i.Lokalisering.Trim, i.Omsetningsgruppe, i.Beholdning,
                                                          i.I_Bestilling, i.RestKunder, i.BestillingsPunkt, i.AntallBestilles, i.Minimumspunkt)))
        server.Close()
    End Sub

    ''' <summary>
    ''' Adjustments are relative: 10 − 2.5 + 1 gives 8.5 in stock and −1.5 adjusted so far this
    ''' year. The second call names store "01" and the later read names it "1", and both reach the
    ''' same store row.
    ''' </summary>
    <Fact>
    Public Sub SP_J46_StockAdjustedAndShown()
        Dim server = Connect()
        SetPart(server, "SP16-220", "Batteri", "", 1500)
        SetStock(server, "SP16-220", 1, 10, "H-01")
        SetFields(server, "SP16-220", 1, 5, "1100")
        Dim info = Telling.LagerJustering.HentJuseringInfo("SP16-220", server)
        Assert.Equal({"01", "Batteri", "H-01", "10", "1100", "1500", "0"},
                     {info.Lagernummer, info.Tekst, info.Lagerplass, info.Beholdning, info.Nettopris, info.Salgspris, info.Justert_Hittil_I_Aar})
        Telling.LagerJustering.JusterDelenummer("SP16-220", -2.5, "Svinn", server)
        Telling.LagerJustering.JusterDelenummer("SP16-220", 1, "Funnet", server, "01")
        info = Telling.LagerJustering.HentJuseringInfo("SP16-220", server, "1")
        ' The quantities come back as text with a comma as decimal separator.
        Assert.Equal({"8,5", "-1,5"}, {info.Beholdning, info.Justert_Hittil_I_Aar})
        Assert.Equal(8.5D, Stock(server, "SP16-220"))
        ' Not in the store: nothing is filled in.
        Assert.Equal("", Telling.LagerJustering.HentJuseringInfo("SP16-220", server, "2").Tekst)
        server.Close()
    End Sub

    ''' <summary>
    ''' The library for a dealer is looked up from its EDOS lines, and the overview counts lines per
    ''' order. A receipt run books each line's delivered quantity into stock once.
    ''' </summary>
    <Fact>
    Public Sub SP_J47_EdosOrdersListedAndReceived()
        Dim server = Connect()
        SetPart(server, "SP16-230", "Dekk", "", 1200)
        SetStock(server, "SP16-230", 1, 1, "I-01")
        SetPart(server, "SP16-231", "Felg", "", 2400)
        SetPart(server, "SP16-232", "Ventil", "", 20)
        ' Rows left by earlier runs for this dealer and user id are removed, so the counts and the
        ' 51 on a second run come from this test's data alone.
        Exec(server, "delete from ixnera.edoslinje where forhandlerid = 'EDOS16'")
        Exec(server, "delete from ixnera.lagerinngang where brukerid = 'LORDEVAN'")
        Exec(server, "insert into ixnera.edoslinje (forhandlerid, bibliotek, bestnr, dato, linjenr, delenr, tekst, antall, levert, pris) values " &
             "('EDOS16', 'EDOSLIB16', 'E16001', 20240110, 1, 'SP16-230', 'Dekk', 4, 4, 900), ('EDOS16', 'EDOSLIB16', 'E16001', 20240110, 2, 'SP16-231', 'Felg', 2, 2, 1800), " &
             "('EDOS16', 'EDOSLIB16', 'E16002', 20240112, 1, 'SP16-232', 'Ventil', 3, 3, 10)")
        ' The second receipt method matches this supplier order by order number; 9163999 has no
        ' such row and gives 51.
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, obnrfv, oantfv, orstfv, olnrfv) values ('SP16-232', 9163001, 3, 3, 1)")
        Dim edos As New Telling.LagerJustering.EDOS
        Assert.Equal("EDOSLIB16", edos.HentEdosBibliotek("EDOS16", server))
        Assert.Equal({"E16001 20240110 2", "E16002 20240112 1"},
                     edos.HentBestillingsoversikt("EDOS16", "EDOSLIB16", server).Select(Function(o) String.Join(" ", o.OrdreNr, o.BestDato, o.Antall_Linjer)))
        Assert.Equal({"1 SP16-230 Dekk 4 4 900", "2 SP16-231 Felg 2 2 1800"},
                     edos.HentBestillingLinjer("EDOSLIB16", "E16001", server).Select(Function(l) String.Join(" ", l.LinjeNr, l.DeleNr, l.Tekst, l.Antall_Best, l.Antall_Levert, l.Enhetspris)))
        Assert.Equal("00", edos.KjorLagerinngangEDOS("E16001", "EDOS16", server))
        ' SP16-230 had 1 and gets 4, giving 5; SP16-231 was set up without SetStock and ends at
        ' the 2 delivered.
        Assert.Equal({5D, 2D}, {Stock(server, "SP16-230"), Stock(server, "SP16-231")})
        ' Running the same order again is refused with 51 instead of booking twice.
        Assert.Equal("51", edos.KjorLagerinngangEDOS("E16001", "EDOS16", server))
        Assert.Equal("51", edos.KjorLagerinngangLordevan("E16002", "9163999", "EDOS16", server))
        Assert.Equal("00", edos.KjorLagerinngangLordevan("E16002", "9163001", "EDOS16", server))
        Assert.Equal(3D, Stock(server, "SP16-232"))
        server.Close()
    End Sub

    ''' <summary>
    ''' A stock count list is made for a range of locations and a minimum stock. Its lines are then
    ''' counted and adjusted, the sums shown, printed and deleted.
    ''' </summary>
    <Fact>
    Public Sub SP_J48_StockCountLaidOutCountedSummedAndDeleted()
        Dim server = Connect()
        SetPart(server, "SP16-240", "Hjullager", "", 700)
        SetStock(server, "SP16-240", 1, 5, "Z16-A1", 10)
        SetPart(server, "SP16-241", "Hjulnav", "", 900)
        SetStock(server, "SP16-241", 1, 2, "Z16-A2", 20)
        Exec(server, "delete from qs36f.""D.LTEL"" where tvnrfv like 'SP16-24%'")
        ' No location lies between Z16-X and Z16-Y, so no list is made and the code is 51.
        Assert.Equal("51", Telling.LagVaretellingsliste(New Telling.VaretelleValg With {.FraLagerplass = "Z16-X", .TilLagerplass = "Z16-Y", .Minimumsbeholdning = "0"}, server))
        ' The lower-case "z16-a" still takes in Z16-A1 and Z16-A2, so the range does not depend on
        ' letter case; minimum stock 1 keeps both parts (5 and 2).
        Assert.Equal("00", Telling.LagVaretellingsliste(New Telling.VaretelleValg With {.FraLagerplass = "z16-a", .TilLagerplass = "Z16-B", .Minimumsbeholdning = "1"}, server))
        ' The new list number is taken as the highest in D.LTEL, which holds only if no other list
        ' is made in between.
        Dim listenr = CInt(Scalar(server, "select max(ttnrfv) from qs36f.""D.LTEL"""))
        Dim vt As New Telling
        Dim beskrivelse = vt.HentVaretellingslistebeskrivelser(server).Single(Function(b) b.Listenr = listenr)
        Assert.Equal({2, Date.Today.Ticks}, {CLng(beskrivelse.AntallLinjer), beskrivelse.Dato.Ticks})
        Dim linjer = vt.HentListeLinjer(listenr, server)
        Assert.Equal({"1 1 SP16-240 Hjullager Z16-A1 5 01", "1 2 SP16-241 Hjulnav Z16-A2 2 01"},
                     linjer.Select(Function(l) String.Join(" ", l.Sidenr, l.linjenr, l.Varenummer, l.Tekst, l.Oppr_lagerplass, l.Oppr_beholdning, l.Lagernr)))
        ' A line not yet counted carries Date.MinValue as its change date.
        Assert.Equal({Date.Today, Date.MinValue}, {linjer(0).Lagt_ut_dato, linjer(0).Endret_dato})

        linjer(0).Endr_beholdning = "4"
        linjer(0).Endr_lagerplass = "Z16-B1"
        ' UtforJustering applies the Endr_ fields and stamps today's date; stock goes from 5 to 4.
        linjer(0).UtforJustering(server)
        Assert.Equal({"4", "Z16-B1", Date.Today.ToString}, {linjer(0).Endr_beholdning, linjer(0).Endr_lagerplass, linjer(0).Endret_dato.ToString})
        Assert.Equal(4D, Stock(server, "SP16-240"))
        Dim utenfor As New Telling.VaretellingLinje With {.Listenr = listenr, .Varenummer = "SP16-249", .Endr_beholdning = "1"}
        ' A part not on the list is not adjusted, and its change date stays Date.MinValue.
        utenfor.UtforJustering(server)
        Assert.Equal(Date.MinValue, utenfor.Endret_dato)
        Assert.Equal({"SP16-241", "SP16-240"}, vt.HentListeLinjer(listenr, server, 2).Select(Function(l) l.Varenummer).Reverse)

        ' The sums match the last SetStock argument (10 and 20) as a per-unit value: the change is
        ' (4 − 5) × 10 = −10 and the total is 4 × 10 + 2 × 20 = 80.
        Assert.Equal({"Sum beholdningsendring -10", "Sum beholdning alle varer 80"}, Telling.VisBeholdningsEndringsSum(listenr, server))
        ' The three print calls are only required not to throw.
        Telling.PrintHeleListen(listenr, 1, server)
        Telling.PrintSide(listenr, 1, 1, server)
        Telling.PrintBeholdningsEndring(listenr, server)
        ' Location suggestions for store 01 include the new Z16-B1 as well as the untouched
        ' Z16-A2.
        Assert.Contains("Z16-B1", Telling.LagerplassForslag("01", server))
        Assert.Contains("Z16-A2", Telling.LagerplassForslag("01", server))
        Telling.SlettTelleliste(listenr, server)
        Assert.Empty(vt.HentListeLinjer(listenr, server))
        server.Close()
    End Sub

    ''' <summary>
    ''' Supplier orders are listed per supplier and one line's ordered quantity is changed. A rest
    ''' is written back, the order is run into stock in two parts, and then it is deleted.
    ''' </summary>
    <Fact>
    Public Sub SP_J49_SupplierOrdersChangedReceivedAndDeleted()
        Dim server = Connect()
        SetPart(server, "SP16-250", "Støtdemper", "", 1100)
        SetStock(server, "SP16-250", 1, 0, "J-01")
        SetPart(server, "SP16-251", "Fjær", "", 800)
        SetStock(server, "SP16-251", 1, 1, "J-02")
        Exec(server, "delete from qs36f.""D.BESTR"" where obnrfv = 9164001 or olevfv = 91601")
        Exec(server, "delete from ixnera.lagerinngang where bestnr = '9164001'")
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, obnrfv, obtpfv, odatfv, oantfv, orstfv, olevfv, olnrfv) values " &
             "('SP16-250', 9164001, 'N', 20240201, 10, 10, 91601, 1), ('SP16-251', 9164001, 'N', 20240201, 4, 4, 91601, 1)")
        ' masterreg_dele is emptied and given one row, so NettoPrisEndringTillat reads only the
        ' flag set here: 'J' allows, 'N' forbids.
        Exec(server, "delete from ixnera.masterreg_dele")
        Exec(server, "insert into ixnera.masterreg_dele (innpris_lagerinngang) values ('J')")
        Assert.True(InventoryManager.AutoInventoryReg.NettoPrisEndringTillat(server))
        Exec(server, "update ixnera.masterreg_dele set innpris_lagerinngang = 'N'")
        Assert.False(InventoryManager.AutoInventoryReg.NettoPrisEndringTillat(server))

        Dim reg As New InventoryManager.AutoInventoryReg
        ' Each entry gives order number, date, type, the count of 2 lines and store 01.
        Assert.Equal({"9164001 20240201 N 2 01"}, reg.HentBestillingsNummerList("91601", server).Select(Function(r) String.Join(" ", r)))
        Assert.Equal({"SP16-250 Støtdemper 10 0 10", "SP16-251 Fjær 4 0 4"},
                     reg.HentBestillingsNummer("9164001", server).Select(Function(r) String.Join(" ", r.Take(5).Select(Function(c) c.Trim))))
        ' EndreAntall takes part, new quantity and order number; SP16-250 goes from 10 to 12
        ' ordered and 12 outstanding.
        Assert.True(reg.EndreAntall({"SP16-250", "12", "9164001"}, server))
        ' Read mode brings the line back into the order object.
        Dim best As New InventoryManager.AutoInventoryReg.Bestilling With {.Delenr = "SP16-251", .BestNr = "9164001"}
        Assert.Equal("00", reg.UpdateBestilling(best, server, True).Trim)
        Assert.Equal({"Fjær", "4", "4", "0"}, {best.Tekst, best.BestAnt, best.RestAnt, best.AntLev})
        best.RestKode = "R"
        best.RestAnt = "1"
        Assert.Equal("00", reg.UpdateBestilling(best, server).Trim)
        ' With 4 ordered and 1 left as rest, 3 count as received.
        Assert.Equal("3", best.Antall)
        Assert.Equal("51", reg.UpdateBestilling(New InventoryManager.AutoInventoryReg.Bestilling With {.Delenr = "SP16-259", .BestNr = "9164001"}, server, True).Trim)

        ' Running the order takes what was received into stock once; the rest stays on order.
        Assert.Equal("00", reg.KjorBestNr("9164001", "F-77", server).Trim)
        ' Only the 3 received of SP16-251 are booked (1 + 3 = 4); SP16-250 has nothing received
        ' and stays at 0.
        Assert.Equal({0D, 4D}, {Stock(server, "SP16-250"), Stock(server, "SP16-251")})
        ' A second run with nothing new received returns 51.
        Assert.Equal("51", reg.KjorBestNr("9164001", "F-77", server).Trim)
        Assert.Equal({"SP16-250 Støtdemper 12 0 12", "SP16-251 Fjær 4 3 1"},
                     reg.HentBestillingsNummer("9164001", server).Select(Function(r) String.Join(" ", r.Take(5).Select(Function(c) c.Trim))))
        ' The rest arrives later: the line, read back and written with nothing outstanding, books the one left once;
        ' written again unchanged, it books nothing.
        Assert.Equal("00", reg.UpdateBestilling(best, server, True).Trim)
        best.RestAnt = "0"
        Assert.Equal("00", reg.UpdateBestilling(best, server).Trim)
        Assert.Equal("00", reg.KjorBestNr("9164001", "F-78", server).Trim)
        Assert.Equal("00", reg.UpdateBestilling(best, server).Trim)
        Assert.Equal("51", reg.KjorBestNr("9164001", "F-78", server).Trim)
        Assert.Equal("SP16-251 Fjær 4 4 0", String.Join(" ", reg.HentBestillingsNummer("9164001", server)(1).Take(5).Select(Function(c) c.Trim)))
        ' Stock ends at 5: 1 at the start, 3 from the first run and 1 from the second.
        Assert.Equal("5", Telling.LagerJustering.HentJuseringInfo("SP16-251", server).Beholdning)
        Assert.Equal("00", reg.DeleteBestilling("9164001", server))
        ' A deleted order cannot be deleted again, which gives 51.
        Assert.Equal("51", reg.DeleteBestilling("9164001", server))
        Assert.Empty(reg.HentBestillingsNummerList("91601", server))
        server.Close()
    End Sub

    ''' <summary>
    ''' A packing slip is listed, its lines read, and one line read into an object with its
    ''' delivered quantity lowered. Its work file is then found or made, printed, and run into stock
    ''' once.
    ''' </summary>
    <Fact>
    Public Sub SP_J49_PackingSlipEditedAndRun()
        Dim server = Connect()
        SetPart(server, "SP16-252", "Pakning", "", 30)
        SetStock(server, "SP16-252", 1, 0, "K-01")
        SetPart(server, "SP16-253", "Pakning stor", "", 40)
        Exec(server, "delete from ixnera.pakkseddel where pakkseddelnr = 'P16001'")
        Exec(server, "delete from qs36f.""D.BESTR"" where obnrfv = 9164002")
        Exec(server, "insert into qs36f.""D.BESTR"" (ovnrfv, obnrfv, oantfv, orstfv, olnrfv) values ('SP16-252', 9164002, 5, 5, 1), ('SP16-253', 9164002, 2, 2, 1)")
        Exec(server, "insert into ixnera.pakkseddel (pakkseddelnr, sekvens, bestnr, bestvarenr, levvarenr, tekst, bestant, levant, nettopris, lagernr, dato) values " &
             "('P16001', 1, '9164002', 'SP16-252', 'SP16-252', 'Pakning', 5, 5, 20, '01', 20240301), ('P16001', 2, '9164002', 'SP16-253', 'SP16-253', 'Pakning stor', 2, 2, 25, '01', 20240301)")
        Dim reg As New InventoryManager.AutoInventoryReg
        ' Each entry is slip number, date and number of lines.
        Assert.Contains("P16001 20240301 2", reg.ListPakksedler(server).Select(Function(r) String.Join(" ", r)))
        Assert.Equal({"SP16-252 5 1", "SP16-253 2 2"}, reg.GetPakkseddelLines("P16001", server).Select(Function(l) String.Join(" ", l.LevertVarenr, l.LevertAntall, l.Sekvens)))
        Dim linje As New InventoryManager.AutoInventoryReg.Pakkseddel With {.Pakkseddelnr = "P16001", .Sekvens = "2"}
        ' Read mode fills the line from the slip number and sequence.
        Assert.Equal("00", reg.UpdatePakkseddel(linje, server, True).Trim)
        Assert.Equal({"SP16-253", "2", "9164002", "25"}, {linje.BestiltVarenr, linje.LevertAntall, linje.Bestillingsnr, linje.Nettopris})
        linje.LevertAntall = "1"
        Assert.Equal("00", reg.UpdatePakkseddel(linje, server).Trim)

        ' An unknown slip gives the error text in place of a work-file name, so callers tell the
        ' two apart by content.
        Assert.Equal("51 - pakkseddelnr ikke funnet.", InventoryManager.AutoInventoryReg.HentPakkseddelArbFil("P16999", server))
        Dim arbfil = InventoryManager.AutoInventoryReg.HentPakkseddelArbFil("P16001", server)
        Dim arbfil2 = ""
        ' arbfil2 is filled by reference and comes back padded, hence the Trim.
        Assert.Equal("00", reg.AddPakkseddelToStore("P16001", server, arbfil2).Trim)
        Assert.Equal({"PS00P16001", "PS00P16001"}, {arbfil, arbfil2.Trim})
        Assert.Equal("00", InventoryManager.AutoInventoryReg.BestillPakkseddelUtskrift(arbfil, server))
        Assert.Equal("51", InventoryManager.AutoInventoryReg.BestillPakkseddelUtskrift("PS99", server))
        Assert.Equal("00", reg.KjorPakkseddel(arbfil, server).Trim)
        ' The slip is run with its edited quantities: 5 of SP16-252, and 1 rather than 2 of
        ' SP16-253.
        Assert.Equal({5D, 1D}, {Stock(server, "SP16-252"), Stock(server, "SP16-253")})
        ' The supplier order line for SP16-253 keeps 2 − 1 = 1 outstanding.
        Assert.Equal(1D, CDec(Scalar(server, "select orstfv from qs36f.""D.BESTR"" where obnrfv = 9164002 and ovnrfv = 'SP16-253'")))
        Assert.Equal("51", reg.KjorPakkseddel(arbfil, server).Trim)
        ' A slip that has been run is no longer listed.
        Assert.DoesNotContain("P16001", reg.ListPakksedler(server).Select(Function(r) r(0)))
        server.Close()
    End Sub

    ''' <summary>
    ''' Receipt lines are filled in from the part register, added one at a time, then posted in one
    ''' run.
    ''' </summary>
    <Fact>
    Public Sub SP_J50_ManualReceiptRegisteredAndPosted()
        Dim server = Connect()
        SetPart(server, "SP16-260", "Lyskaster", "", 2000)
        SetStock(server, "SP16-260", 1, 2, "L-01")
        SetPart(server, "SP16-261", "Lyskaster V", "", 2100)
        ' Lines left under this user id by other tests are removed before new ones are added.
        Exec(server, "delete from ixnera.lagerinngang where brukerid = 'LORDEVAN'")
        Dim reg As New InventoryManager.ManualInventoryReg
        Dim a As New InventoryManager.Inventory With {.Delenr = "SP16-260", .Antall = "3", .Lagernr = "01"}
        reg.GetInventoryLineInfo(a, server)
        Assert.Equal({"Lyskaster", "L-01", "2", "2000", "00"}, {a.Tekst, a.Lagerplass, a.Beholdning, a.Salgspris, a.Returkode})
        reg.AddInventoryLine(a, server)
        Dim b As New InventoryManager.Inventory With {.Delenr = "SP16-261", .Antall = "1"}
        reg.AddInventoryLine(b, server)
        Dim c As New InventoryManager.Inventory With {.Delenr = "SP16-269", .Antall = "1"}
        reg.AddInventoryLine(c, server)
        ' A line given no store gets store 01; a part that does not exist gets 51.
        Assert.Equal({"00", "01", "51"}, {b.Returkode, b.Lagernr, c.Returkode})
        Assert.Equal("00", reg.KjorManuellLagerinngang(server))
        ' 2 + 3 = 5 and 0 + 1 = 1; the unknown part books nothing.
        Assert.Equal({5D, 1D}, {Stock(server, "SP16-260"), Stock(server, "SP16-261")})
        server.Close()
    End Sub
End Class
