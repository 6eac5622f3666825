Imports RentaTec.WorkShop

''' <summary>Sub-orders, linked orders and VAT moved between orders.</summary>
Public Class SubOrderTests

    <Fact>
    Public Sub WO_J42_ReadCreateAndEditSubOrders()
        Dim s = Connect()
        ' Two customers: the order's own customer and a second one that becomes the sub-order's
        ' payer.
        Kunde(s, 909042, "Under Kunde")
        Kunde(s, 909142, "Forsikring AS")
        ' The last argument is extra column assignments, written as "col = value" text, for the
        ' order row.
        Ordre(s, 9042100, 909042, "ZZ42001", "fakturatype = 'K', salgskanal = 'V', layout = '01'")
        Dim so As New SubOrders
        ' "00" means the order was found and its fields were loaded into so.
        Assert.Equal("00", so.GetSubOrderInfo("9042100", s))
        Assert.Equal({"9042100", "ZZ42001", "909042", "K", "V", "01"}, {so.OrderId, so.Regnr, so.Payercustid, so.Invoicetype, so.Saleschannel, so.Layout})
        so.Payercustid = "909142"
        so.IndividualShare = "2000"
        so.Invoicetype = "F"
        ' Sub-order numbers count up from the main order: 9042100 gives 9042101, then 9042102.
        Assert.Equal("9042101", so.CreateSubOrder(s))
        Assert.Equal("9042102", so.CreateSubOrder(s))
        Dim part As New SubOrders
        Assert.Equal("00", part.GetSubOrderInfo("9042101", s))
        ' Payer, share and invoice type come from the values set before the create, while Regnr
        ' and Layout are carried over from the main order.
        Assert.Equal({"909142", "2000", "F", "ZZ42001", "01"}, {part.Payercustid, part.IndividualShare, part.Invoicetype, part.Regnr, part.Layout})
        part.Jobtype = "RE"
        Assert.Equal("9042101", part.EditSubOrder(s))
        ' The edit is checked directly against ixnera.ordre, so it proves the job type was written
        ' and not just kept in the object.
        Assert.Equal("RE", Scalar(s, "select jobbtype from ixnera.ordre where ordrenr = 9042101"))
        ' No such order: the code says so, and create hands the number back as sent; an empty object is refused.
        Assert.Equal("51", New SubOrders().GetSubOrderInfo("9042999", s))
        Assert.Equal("9042999", New SubOrders With {.OrderId = "9042999"}.CreateSubOrder(s))
        ' xUnit's Assert.Throws(Of Exception) passes only if exactly Exception is thrown, not a
        ' subclass.
        Assert.Throws(Of Exception)(Function() New SubOrders().EditSubOrder(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J43_LinkedOrders()
        Dim s = Connect()
        Kunde(s, 909043, "Kobling Kunde")
        Ordre(s, 9043100, 909043, "ZZ43001", "")
        Ordre(s, 9043101, 909043, "ZZ43001", "status = 'F'")
        Ordre(s, 9043102, 909043, "ZZ43001", "")
        Ordre(s, 9043200, 909043, "ZZ43001", "")
        Dim so As New SubOrders
        Assert.Equal({"9043101", "9043102"}, so.GetSubOrders(New OrderJournal With {.OrderId = "9043100"}, s))
        ' 9043101 shows F from its status clause, while 9043102, made without a status, shows A.
        Assert.Equal({"9043101 F", "9043102 A"}, so.VisKobledeOrdrer("9043100", s).Select(Function(o) o.ordrenr & " " & o.fakturastatus))
        ' Seen from a sub-order, the related orders are the main order and its sibling, without
        ' the order asked about.
        Assert.Equal({"9043100", "9043102"}, so.GetRelatedOrders("9043101", s))
        ' An unknown order gives an empty list, not an exception.
        Assert.Empty(so.GetRelatedOrders("9043999", s))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J44_MoveVatBetweenOrders()
        Dim s = Connect()
        Kunde(s, 909044, "Moms Kunde")
        Ordre(s, 9044100, 909044, "ZZ44001", "")
        Ordre(s, 9044101, 909044, "ZZ44001", "")
        Linje(s, 9044100, 1, "BLD", "Olje", "OL1", 2, 100)
        ' The last argument "0" marks this line apart from the first one.
        Linje(s, 9044100, 2, "BLD", "Uten mva", "UM1", 1, 100, "0")
        ' Earlier moves are cleared so MvaFlyttetFraInfo starts out empty.
        Exec(s, "delete from ixnera.mvaflytting where fraordre in (9044100, 9044101)")
        ' "50,00" comes from the first line's 2 × 100 = 200 alone; the line marked "0" adds
        ' nothing.
        Assert.Equal("50,00", SubOrders.GetTransferInfo("9044100", s))
        Assert.Equal("", SubOrders.MvaFlyttetFraInfo("9044100", s))
        Assert.Equal("00", SubOrders.TranserTaxes("9044100", "9044101", "", s))
        ' After the move, the from-order records the to-order's number.
        Assert.Equal("9044101", SubOrders.MvaFlyttetFraInfo("9044100", s))
        ' A second move from the same order is refused with its own code, "53".
        Assert.Equal("53", SubOrders.TranserTaxes("9044100", "9044101", "10", s))
        ' The to-order 9044999 does not exist, and the result is "51", the same code
        ' GetSubOrderInfo gives for an unknown order.
        Assert.Equal("51", SubOrders.TranserTaxes("9044101", "9044999", "10", s))
        ' The to-order comes first: the other way round there is nothing to undo.
        Assert.Equal("51", SubOrders.AngreMvaFlytting("9044100", "9044101", s))
        ' Undo takes the to-order first; afterwards the from-order no longer records a move.
        Assert.Equal("00", SubOrders.AngreMvaFlytting("9044101", "9044100", s))
        Assert.Equal("", SubOrders.MvaFlyttetFraInfo("9044100", s))
        s.Close()
    End Sub
End Class

''' <summary>Waiting orders in DSIO001.</summary>
Public Class WaitingOrderTests

    ''' <summary>
    ''' The customer's name row and its waiting orders are reset. The same server is returned so the
    ''' call can wrap Connect() in one expression.
    ''' </summary>
    Private Shared Function Ventende(s As Iseries.Server, kundenr As Integer, navn As String) As Iseries.Server
        Exec(s, "delete from qs36f.""D.RESK"" where rktofr = ?", kundenr)
        Exec(s, "insert into qs36f.""D.RESK"" (rktofr, rnvnfr) values (?, ?)", kundenr, navn)
        Exec(s, "delete from dagvdta.dsio001 where oknrfs = ?", kundenr)
        Return s
    End Function

    Private Shared Function Liste(s As Iseries.Server, kundenr As String) As String()
        ' The shared list is narrowed to one customer and shown as "sequence note", with the note
        ' trimmed before comparing.
        Return VenteOrdre.Venteordrelist(s).Where(Function(v) v.Kundenr = kundenr).Select(Function(v) v.SekvensKundenr & " " & v.Notat.Trim).ToArray
    End Function

    <Fact>
    Public Sub WO_J45_ListWaitingOrders()
        Dim s = Ventende(Connect(), 909045, "Vente Forsikring")
        Exec(s, "insert into dagvdta.dsio001 (oknrfs, oseqfs, otxtfs, ostsfs, ood1fs, ook1fs) values " &
             "(909045, 1, 'Booket for lenge siden', 'B', current_date - 60, '08:00'), (909045, 2, 'Booket nylig', 'B', current_date - 5, '08:00'), " &
             "(909045, 3, 'Slettet', 'U', current_date, '08:00'), (909045, 4, 'Venter', '', current_date - 1, '09:00'), (909045, 5, 'Venter mer', '', current_date - 1, '08:30')")
        ' Booked 60 days ago and deleted ('U') are dropped, while booked 5 days ago stays. The
        ' rest come in date then time order: seq 2 (−5 days), then seq 5 (−1 day, 08:30) before
        ' seq 4 (−1 day, 09:00).
        Assert.Equal({"2 Booket nylig", "5 Venter mer", "4 Venter"}, Liste(s, "909045"))
        ' The customer's name is taken from D.RESK by customer number.
        Assert.Equal("Vente Forsikring", VenteOrdre.Venteordrelist(s).First(Function(v) v.Kundenr = "909045").Kundenavn.Trim)
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J46_CreateWaitingOrder()
        Dim s = Ventende(Connect(), 909046, "Vente Ny")
        Exec(s, "insert into dagvdta.dsio001 (oknrfs, oseqfs, otxtfs) values (909046, 9, 'Eldre')")
        Dim a = VenteOrdre.Opprett("909046", "Ring kunden", s, "ZZ46001")
        ' The sequence is the customer's highest plus one: the existing 9 gives 10. Journal and
        ' order default to "0", and status stays blank.
        Assert.Equal({"909046", "10", "Ring kunden", "ZZ46001", "0", "0", ""}, {a.Kundenr, a.SekvensKundenr, a.Notat.Trim, a.Regnr.Trim, a.Dagboknr, a.Ordrenr, a.Status.Trim})
        Assert.Equal(Date.Today, CDate(a.OpprettetDato))
        Assert.Equal("11", VenteOrdre.Opprett("909046", "Bestill deler", s, dagboknr:="904601", ordrenr:="9046100").SekvensKundenr)
        ' The named journal and order numbers are stored in odnrfs and oon2fs.
        Assert.Equal("904601 9046100", Scalar(s, "select odnrfs || ' ' || oon2fs from dagvdta.dsio001 where oknrfs = 909046 and oseqfs = 11"))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J47_UpdateOrDeleteWaitingOrder()
        Dim s = Ventende(Connect(), 909047, "Vente Endre")
        ' With no earlier rows, the sequence starts at 1, so a gets 1 and b gets 2.
        Dim a = VenteOrdre.Opprett("909047", "Ring kunden", s)
        Dim b = VenteOrdre.Opprett("909047", "Bestill deler", s)
        b.Notat = "Deler bestilt"
        b.Regnr = "ZZ47001"
        b.Oppdater(s)
        Assert.Equal("ZZ47001", CStr(Scalar(s, "select oregfs from dagvdta.dsio001 where oknrfs = 909047 and oseqfs = 2")).Trim)
        ' Slett marks the row 'U' rather than removing it, and Liste leaves out 'U' rows.
        a.Slett(s)
        Assert.Equal({"2 Deler bestilt"}, Liste(s, "909047"))
        Assert.Equal("U", Scalar(s, "select ostsfs from dagvdta.dsio001 where oknrfs = 909047 and oseqfs = 1"))
        s.Close()
    End Sub

    <Fact>
    Public Sub WO_J48_MarkWaitingOrdersBooked()
        Dim s = Ventende(Connect(), 909048, "Vente Booket")
        VenteOrdre.Opprett("909048", "Første", s, dagboknr:="904801")
        VenteOrdre.Opprett("909048", "Andre", s, dagboknr:="904801")
        VenteOrdre.Opprett("909048", "Tredje", s, dagboknr:="904802")
        ' Only rows with journal 904801 become 'B' (two of three); the unknown 904899 changes
        ' nothing and raises no error.
        VenteOrdre.SettStatusBooket("904801", s)
        VenteOrdre.SettStatusBooket("904899", s)
        Assert.Equal(2L, CLng(Scalar(s, "select count(*) from dagvdta.dsio001 where oknrfs = 909048 and ostsfs = 'B'")))
        ' Booked today, they are still listed.
        Assert.Equal(3, Liste(s, "909048").Length)
        s.Close()
    End Sub
End Class
