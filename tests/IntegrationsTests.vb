Imports System.Reflection
Imports Integrations.Integrations.Shops.Valretro

''' <summary>The web-shop client against the shop's stand-in (stubs/ValretroShop on port 8104).</summary>
Public Class IntegrationsTests
    Implements IDisposable

    ''' <summary>Mono's SOAP client puts System.Web's configuration system in place of the client one, and
    ''' ConfigurationManager then reads none of the test assembly's appSettings: each test puts it back.</summary>
    Private Shared ReadOnly ConfigSystem As FieldInfo = GetType(Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
    ''' <summary>
    ''' xUnit builds a new instance of this class for every test and disposes it afterwards, so this
    ''' captures the configuration system as it stands before the test makes its first SOAP call.
    ''' </summary>
    Private ReadOnly clientConfigSystem As Object = ConfigSystem.GetValue(Nothing)

    ''' <summary>
    ''' Writes the captured object back into the private static field, so the next test's
    ''' ConfigurationManager reads the test assembly's appSettings again; without it every later
    ''' test would see the replaced system.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ConfigSystem.SetValue(Nothing, clientConfigSystem)
    End Sub

    ''' <summary>Points the part's service settings at the stand-in: under the test runner there is no
    ''' entry assembly, and Mono then reads no applicationSettings for the library.</summary>
    Shared Sub New()
        ' The settings singleton is reached by type name and reflection. Its indexer only changes
        ' the values held in memory for this process. A key with no matching setting throws, which
        ' would fail the static constructor and with it every test in the class.
        Dim settings = GetType(ValretroShop).Assembly.GetType("Integrations.My.MySettings").GetProperty("Default").GetValue(Nothing)
        ' Each key is the setting that one web reference reads for its endpoint; all three point
        ' at the local service on port 8104.
        settings("Integrations_valretro_ExternalAccessService_ExternalAccessService") = "http://127.0.0.1:8104/ExternalAccessService.asmx"
        settings("Integrations_se_valretro_catalog1_ShoppingService") = "http://127.0.0.1:8104/ShoppingService.asmx"
        settings("Integrations_se_valretro_catalog_BasketService") = "http://127.0.0.1:8104/BasketService.asmx"
    End Sub

    ''' <summary>
    ''' Gives each caller its own logged-in client, so no test depends on the token state another
    ''' test leaves behind.
    ''' </summary>
    Private Shared Function LoggedIn() As ValretroShop
        Dim shop As New ValretroShop
        shop.LogIn("lordevan", "valretro1")
        Return shop
    End Function

    ''' <summary>
    ''' Reads a private instance field by name; if the field is renamed, GetField returns Nothing
    ''' and the call fails with a NullReferenceException rather than an assertion message.
    ''' </summary>
    Private Shared Function Field(shop As ValretroShop, name As String) As Object
        Return GetType(ValretroShop).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(shop)
    End Function

    <Fact>
    Public Sub IG_J1_LogInPicksTheDefaultWarehouse()
        Dim shop = LoggedIn()
        ' A successful login leaves a non-empty token and the warehouse code and name; a wrong
        ' password raises CouldNotLogInException instead of returning.
        Assert.NotEqual(Guid.Empty, Field(shop, "SecurityToken"))
        Assert.Equal({"DRM", "Drammen"}, {Field(shop, "WarehouseCode"), Field(shop, "WarehouseName")})
        Assert.Throws(Of CouldNotLogInException)(Sub() Call New ValretroShop().LogIn("lordevan", "feil"))
    End Sub

    <Fact>
    Public Sub IG_J2_LogOutEndsTheToken()
        Dim shop = LoggedIn()
        shop.LogOut()
        ' After LogOut the service refuses the token, and its fault text "Invalid token" reaches
        ' the caller as the exception message.
        Assert.Equal("Invalid token", Assert.ThrowsAny(Of Exception)(Function() shop.GetDirectShopUrl("AB12345")).Message)
    End Sub

    <Fact>
    Public Sub IG_J3_DirectShopUrlForARegnr()
        Dim shop = LoggedIn()
        Dim token = Field(shop, "SecurityToken").ToString()
        ' Spaces around the regnr are trimmed, so " AB12345 " yields the same URL as "AB12345".
        Assert.Equal("http://127.0.0.1:8104/shop?token=" & token & "&regno=AB12345", shop.GetDirectShopUrl(" AB12345 "))
        Assert.Equal("http://127.0.0.1:8104/shop?token=" & token & "&regno=EL98765", shop.GetDirectShopUrl("EL98765"))
    End Sub

    <Fact>
    Public Sub IG_J4_BasketForARegnr()
        Dim basket = LoggedIn().GetBasket("AB12345")
        Assert.Equal("OK", basket.Status)
        Dim car = basket.ShoppingBasketCars.Single()
        Assert.Equal({"AB12345", "17342", "Volvo V70 2.4"}, {car.RegNo, car.TecDoc, car.CarName})
        Dim filter = car.ArticleLines(0), oil = car.ArticleLines(1)
        Assert.Equal({"OF-1182", "Oljefilter", "A1", "Original", "STK"}, {filter.ArticleNumber, filter.ArticleName, filter.DiscountCode, filter.Remark, filter.Measurement})
        ' The asserted net prices are three quarters of the gross ones, to two decimals: 189.5 ×
        ' 0.75 = 142.125, shown as 142.13, and 129 × 0.75 = 96.75.
        Assert.Equal({1, 14, 189.5, 142.13}, {filter.Quantity, filter.Stock, filter.GrossPricePrUnit, filter.NetPricePrUnit})
        Assert.True(filter.AvailableInWareHouse)
        Assert.Equal(("Miljøavgift", 2.5), (filter.ArticleLineTaxes.Single().TaxName, filter.ArticleLineTaxes.Single().TaxAmount))
        Assert.Equal({10.0}, filter.ArticleLineDeposits)
        Assert.Equal(0.3, filter.RepairTimes.Single().Quantity)
        Assert.Equal({5.5, 0, 129, 96.75}, {oil.Quantity, oil.Stock, oil.GrossPricePrUnit, oil.NetPricePrUnit})
        Assert.False(oil.AvailableInWareHouse)
        ' A line without taxes carries Nothing here, not an empty list, so readers of
        ' ArticleLineTaxes must check for Nothing.
        Assert.Null(oil.ArticleLineTaxes)
        Dim work = car.RepairTimes.Single()
        Assert.Equal({"RT-1", "Oljeskift", "Inkl. filter"}, {work.ArticleNumber, work.ArticleName, work.Remark})
        Assert.True(work.Header)
        Assert.Equal(0.8, work.Quantity)
        Assert.Equal({"Tapp ut olje", "Fyll ny olje"}, work.Descriptions)
        ' A regnr the service does not know gives a basket with an empty car list rather than an
        ' exception.
        Assert.Empty(LoggedIn().GetBasket("ZZ00000").ShoppingBasketCars)
    End Sub
End Class
