Imports RentaTec.Customer
Imports RentaTec.CyvetraInfo

Public Class MessageCenterTests

    <Fact>
    Public Sub CT_J20_KeepFixedSmsTexts()
        Dim server = Connect()
        Exec(server, "drop table if exists lvsqldta.smstekster")
        SystemInfo.LagSMSTeksterTabell(server)
        Dim mc As New MessageCenter
        mc.LagreFastMeldingstekst("Bilen din er klar", server)
        mc.LagreFastMeldingstekst("Husk PKK 'snart'", server)
        mc.LagreFastMeldingstekst("Ring oss", server)
        Dim texts = mc.HentFasteMeldingstekster(server)
        ' Texts come back newest first, and the single quotes in "Husk PKK 'snart'" are gone from
        ' the stored text.
        Assert.Equal({"Ring oss", "Husk PKK snart", "Bilen din er klar"}, texts.Select(Function(t) t.Tekst))
        ' Because the list is newest first, index 2 holds the first text saved and index 1 the
        ' second.
        Dim first = texts(2).ID, second = texts(1).ID
        mc.OppdaterFastMeldingstekstBrukt(second, server)
        mc.OppdaterFastMeldingstekstBrukt(second, server)
        mc.OppdaterFastMeldingstekstBrukt(first, server)
        ' Under "oftestbrukt", the text used twice comes before the text used once.
        Assert.Equal({second, first}, mc.HentFasteMeldingstekster(server, "oftestbrukt").Take(2).Select(Function(t) t.ID))
        ' Under "sistbrukt", the text never marked as used sorts last.
        Assert.Equal("Ring oss", mc.HentFasteMeldingstekster(server, "sistbrukt").Last.Tekst)
        mc.EndreFastMeldingstekst(first, "Bilen er klar til henting", server)
        mc.SlettFastMeldingstekst(second, server)
        texts = mc.HentFasteMeldingstekster(server)
        Assert.Equal({"Ring oss", "Bilen er klar til henting"}, texts.Select(Function(t) t.Tekst))
        server.Close()
    End Sub
End Class
