Imports RentaTec.Iseries
Imports RentaTec.CyvetraInfo

Public Class ConnectionTests

    <Fact>
    Public Sub CT_J1_SignOnWithBothOverloadsAndCheck()
        Dim server As New Server With {.Userid = UserId, .Password = Password, .Serveraddress = Address}
        Assert.True(server.Connect(True))
        Assert.True(Server.IsLoggedIn)
        Assert.Equal(ConnectionState.Open, server.Connection.State)
        server.Close()
        Assert.Equal(ConnectionState.Closed, server.Connection.State)
        Assert.True(server.Connect(False))
        server.Close()
        Assert.True(server.Check())
        Assert.True(New Server().Connect(UserId, Password, Address))
        Connect().Close()
        Assert.True(server.SqlConnect())
        ' After SqlConnect the default schema is expected in lower case, and the current thread
        ' must use a comma as its decimal separator.
        Assert.Equal("qs36f", Scalar(server, "select current_schema()"))
        Assert.Equal(",", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J1_WrongPasswordFailsAndRaisesConnectionFailure()
        ' Each failing call below (Connect, Check and the three-argument Connect) must raise
        ' ConnectionFailure exactly once, so the expected count is 1 + 1 + 1 = 3. Reading
        ' IsLoggedIn does not count.
        Dim raised As Integer = 0
        Dim handler As Server.ConnectionFailureEventHandler = Sub() raised += 1
        AddHandler Server.ConnectionFailure, handler
        Try
            Dim server As New Server With {.Userid = UserId, .Password = "feil", .Serveraddress = Address}
            Assert.False(server.Connect(True))
            Assert.False(Server.IsLoggedIn)
            Assert.False(server.Check())
            Assert.False(New Server().Connect(UserId, "feil", Address))
            Assert.Equal(3, raised)
        Finally
            ' The handler is attached through the class rather than an instance, so it is removed
            ' in Finally to stop it counting failures from later tests.
            RemoveHandler Server.ConnectionFailure, handler
        End Try
    End Sub

    <Fact>
    Public Sub CT_J2_ChangePasswordThenOldFailsAndNewConnects()
        Dim admin = Connect()
        ' Dropping the role first lets the test run again after an earlier run has already changed
        ' its password.
        Exec(admin, "drop role if exists pwtest")
        Exec(admin, "create role pwtest login password 'gammelt1'")
        admin.Close()
        Dim server As New Server With {.Userid = "PWTEST", .Password = "gammelt1", .Serveraddress = Address, .NewPSW = "nytt2"}
        ' ChangePSWConnect takes the old password from Password and the new one from NewPSW.
        ' Afterwards the old value must be rejected until Password is set to the new one.
        Assert.True(server.ChangePSWConnect())
        Assert.False(server.Connect(True))
        server.Password = "nytt2"
        Assert.True(server.Connect(True))
        server.Close()
    End Sub

    <Fact>
    Public Sub CT_J35_SystemRecordNamesTheLibraries()
        Dim server = Connect()
        Dim info As New SystemInfo
        info.GetInfo(server)
        server.Close()
        ' The first two values are compared padded to 30 and 10 characters, so GetInfo must keep
        ' their trailing blanks. The library names are compared unpadded.
        Assert.Equal("LordeVan Bil AS".PadRight(30), info.Firmanavn)
        Assert.Equal("LORDEVAN".PadRight(10), info.SessionUserId)
        Assert.Equal("LVSQLDTA", info.SqlLib)
        Assert.Equal("QS36F", info.Lib_Qs36f)
        Assert.Equal("01", info.Lagernr)
        Assert.Equal("EDOS01", info.EdosId)
        Assert.Equal(info.WsId, info.SessionSkjermId)
        ' GetInfo is expected to fill the shared SystemSettings values as well.
        Assert.Equal("LVSQLDTA", SystemSettings.Sql_Write_Lib)
        Assert.Equal("DAGVDTA", SystemSettings.Sql_Dagv_Lib)
        Assert.Equal("01950", SystemSettings.i5_wg_version)
    End Sub

    <Fact>
    Public Sub CT_J35_CompanyAddressesAndWorkshopInfo()
        Dim server = Connect()
        Dim epost = "post@lordevan.no", web = "www.lordevan.no", adr1 = "Verkstedveien 1", adr2 = "Postboks 12"
        SystemInfo.LagreFirmaAdresser(epost, web, adr1, adr2, server)
        ' The variables start empty, so the assertion proves HentFirmaAdresser filled them through
        ' its ByRef arguments.
        Dim e = "", w = "", a1 = "", a2 = ""
        SystemInfo.HentFirmaAdresser(e, w, a1, a2, server)
        Assert.Equal({"post@lordevan.no", "www.lordevan.no", "Verkstedveien 1", "Postboks 12"}, {e, w, a1, a2})
        ' Emptying the table first leaves the inserted row as the only one HentVerkstedInfo can
        ' read.
        Exec(server, "delete from ixnera.masterreg_verksted")
        Exec(server, "insert into ixnera.masterreg_verksted (firmakode, standard_layoutkode, tidregistrering, kid_kreditfaktura) values ('01', 'L2', 'J', 'N')")
        Dim v = MasterRegister.HentVerkstedInfo(server)
        ' SkjermId and Lagernr are not among the inserted columns, so they are filled from
        ' somewhere other than this row. Fastprissystemkode was never set and must come back as an
        ' empty string.
        Assert.Equal({"W1", "01", "01", "L2", "J", "N", ""},
                     {v.SkjermId, v.Lagernr, v.Firmakode, v.StandardLayoutkode, v.Tidregistrering, v.KID_PaKreditfaktura, v.Fastprissystemkode})
        server.Close()
    End Sub
End Class
