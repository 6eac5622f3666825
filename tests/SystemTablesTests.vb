Imports RentaTec.CyvetraInfo

Public Class SystemTablesTests

    <Fact>
    Public Sub CT_J34_CreateTheProgramsOwnTables()
        Dim server = Connect()
        ' Eleven tables, the last built through the general CreateSqlTable rather than a dedicated
        ' method.
        Dim tables = {"BFAKTYPER", "OMREGAVG", "BILFAKTINF", "FOLINJER", "SMSTEKSTER", "BILHKPK", "BILHKNAVN", "IMG", "INTERNKNR", "BFAKTTXT", "EGENTABELL"}
        For Each t In tables
            ' Dropping first makes every Lag call below create its table from nothing.
            Exec(server, "drop table if exists lvsqldta." & t)
        Next
        ' False right after the drop shows that the check reads the current catalog.
        Assert.False(SystemInfo.SjekkTabellFinnes(server, "BFAKTYPER"))
        SystemInfo.LagBfaktyperTabell(server)
        SystemInfo.LagOmregAvgTabell(server)
        SystemInfo.LagOmregAvgTabell(server) ' on the existing table: no second set of rows
        SystemInfo.LagBilfaktEkstraTabell(server)
        SystemInfo.OppgraderBilfaktEkstraTabell(server)
        SystemInfo.LagFolinjerTabell(server)
        SystemInfo.LagSMSTeksterTabell(server)
        SystemInfo.LagHkPkTabell(server)
        SystemInfo.LagHkTabell(server)
        SystemInfo.LagImgTabell(server)
        SystemInfo.LagInternknrTabell(server)
        SystemInfo.LagBfaktxtTabell(server)
        ' Column types are passed as written, including the CCSID.
        SystemInfo.CreateSqlTable(server, "EGENTABELL", {New SystemInfo.SqlColumn With {.Name = "A", .DataType = "INTEGER"},
                                                          New SystemInfo.SqlColumn With {.Name = "B", .DataType = "VARCHAR(20) CCSID 277"}})
        For Each t In tables
            Assert.True(SystemInfo.SjekkTabellFinnes(server, t), t)
        Next
        ' Twenty rows after two calls means the second call added none.
        Assert.Equal(20L, Scalar(server, "select count(*) from lvsqldta.omregavg"))
        Assert.Equal(0L, Scalar(server, "select count(bffakdat) + count(bfavdtxt) from lvsqldta.bilfaktinf"))
        Assert.False(SystemInfo.SjekkTabellFinnes(server, "FINNESIKKE"))
        ' A schema-qualified name finds nothing, so the check takes a bare table name.
        Assert.False(SystemInfo.SjekkTabellFinnes(server, "LVSQLDTA.SMSTEKSTER"))
        server.Close()
    End Sub
End Class
