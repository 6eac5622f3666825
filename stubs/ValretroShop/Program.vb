' Stands in for the web shop's SOAP 1.1 services (ExternalAccessService, ShoppingService and
' BasketService .asmx): Login/Logout with tokens, GetWareHouses, GetUrl and GetBasketByRegNr, on the
' stub's own users, warehouses and baskets. Usage: ValretroShop.exe PORT (listens on 127.0.0.1).
Imports System.Net
Imports <xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">
Imports <xmlns:ea="http://catalog.valretro.se/soap/erp/ExternalAccessService/">
Imports <xmlns:sh="http://catalog.valretro.se/soap/erp/ShoppingService/">
Imports <xmlns:b="http://catalog.valretro.se/soap/erp/BasketService/">

Module Program
    ReadOnly Users As New Dictionary(Of String, String) From {{"lordevan", "valretro1"}}
    ReadOnly Tokens As New HashSet(Of Guid)

    ReadOnly WareHouses As XElement() = {
        <sh:WareHouse><sh:WareHouseCode>OSL</sh:WareHouseCode><sh:WareHouseName>Oslo</sh:WareHouseName><sh:IsDefault>false</sh:IsDefault></sh:WareHouse>,
        <sh:WareHouse><sh:WareHouseCode>DRM</sh:WareHouseCode><sh:WareHouseName>Drammen</sh:WareHouseName><sh:IsDefault>true</sh:IsDefault></sh:WareHouse>}

    ' Baskets by warehouse code and regnr.
    ReadOnly Baskets As New Dictionary(Of String, XElement) From {
        {"DRM/AB12345",
            <b:ShoppingBasketCar>
                <b:RegNo>AB12345</b:RegNo><b:TecDoc>17342</b:TecDoc><b:CarName>Volvo V70 2.4</b:CarName>
                <b:ArticleLines>
                    <b:ArticleLine>
                        <b:ArticleNumber>OF-1182</b:ArticleNumber><b:ArticleName>Oljefilter</b:ArticleName>
                        <b:DiscountCode>A1</b:DiscountCode><b:Remark>Original</b:Remark><b:Measurement>STK</b:Measurement>
                        <b:Quantity>1</b:Quantity><b:Stock>14</b:Stock><b:AvailableInWareHouse>true</b:AvailableInWareHouse>
                        <b:GrossPricePrUnit>189.5</b:GrossPricePrUnit><b:NetPricePrUnit>142.13</b:NetPricePrUnit>
                        <b:ArticleLineTaxes><b:ArticleLineTax><b:TaxName>Miljøavgift</b:TaxName><b:TaxAmount>2.5</b:TaxAmount></b:ArticleLineTax></b:ArticleLineTaxes>
                        <b:ArticleLineDeposits><b:double>10</b:double></b:ArticleLineDeposits>
                        <b:RepairTimes>
                            <b:RepairTime><b:ArticleNumber>RT-10</b:ArticleNumber><b:ArticleName>Skift oljefilter</b:ArticleName><b:Header>false</b:Header><b:Remark/><b:Quantity>0.3</b:Quantity></b:RepairTime>
                        </b:RepairTimes>
                    </b:ArticleLine>
                    <b:ArticleLine>
                        <b:ArticleNumber>MO-530</b:ArticleNumber><b:ArticleName>Motorolje 5W-30</b:ArticleName>
                        <b:DiscountCode>B2</b:DiscountCode><b:Remark/><b:Measurement>L</b:Measurement>
                        <b:Quantity>5.5</b:Quantity><b:Stock>0</b:Stock><b:AvailableInWareHouse>false</b:AvailableInWareHouse>
                        <b:GrossPricePrUnit>129</b:GrossPricePrUnit><b:NetPricePrUnit>96.75</b:NetPricePrUnit>
                    </b:ArticleLine>
                </b:ArticleLines>
                <b:RepairTimes>
                    <b:RepairTime>
                        <b:ArticleNumber>RT-1</b:ArticleNumber><b:ArticleName>Oljeskift</b:ArticleName><b:Header>true</b:Header>
                        <b:Remark>Inkl. filter</b:Remark><b:Quantity>0.8</b:Quantity>
                        <b:Descriptions><b:string>Tapp ut olje</b:string><b:string>Fyll ny olje</b:string></b:Descriptions>
                    </b:RepairTime>
                </b:RepairTimes>
            </b:ShoppingBasketCar>}}

    Sub Main(args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Web shop stand-in on port " & args(0))
        Do
            Dim ctx = listener.GetContext()
            Dim reply As XElement, status = 200
            Try
                Dim call_ = XDocument.Load(ctx.Request.InputStream).Root.<soap:Body>.Elements().First()
                reply = Answer(call_, ctx.Request.Url.Authority)
            Catch ex As Exception
                status = 500
                reply = <soap:Fault><faultcode>soap:Client</faultcode><faultstring><%= ex.Message %></faultstring></soap:Fault>
            End Try
            Dim body = New XDocument(<soap:Envelope><soap:Body><%= reply %></soap:Body></soap:Envelope>).ToString()
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            Dim bytes = Text.Encoding.UTF8.GetBytes(body)
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Arg(call_ As XElement, name As String) As String
        Return call_.Elements().Single(Function(e) e.Name.LocalName = name).Value
    End Function

    ''' <summary>The token a call carries, if it is logged in.</summary>
    Private Function Token(call_ As XElement) As Guid
        Dim t = Guid.Parse(Arg(call_, "Token"))
        If Not Tokens.Contains(t) Then Throw New Exception("Invalid token")
        Return t
    End Function

    Private Function Answer(call_ As XElement, authority As String) As XElement
        Select Case call_.Name
            Case GetXmlNamespace(ea) + "Login"
                Dim pass As String = Nothing
                If Not Users.TryGetValue(Arg(call_, "UserName"), pass) OrElse pass <> Arg(call_, "Password") Then
                    Throw New Exception("Login failed")
                End If
                Dim t = Guid.NewGuid()
                Tokens.Add(t)
                Return <ea:LoginResponse><ea:LoginResult><%= t %></ea:LoginResult></ea:LoginResponse>
            Case GetXmlNamespace(ea) + "Logout"
                Tokens.Remove(Token(call_))
                Return <ea:LogoutResponse/>
            Case GetXmlNamespace(sh) + "GetWareHouses"
                Token(call_)
                Return <sh:GetWareHousesResponse><sh:GetWareHousesResult>
                           <sh:Status>OK</sh:Status><sh:WareHouses><%= WareHouses %></sh:WareHouses>
                       </sh:GetWareHousesResult></sh:GetWareHousesResponse>
            Case GetXmlNamespace(b) + "GetUrl"
                Return <b:GetUrlResponse><b:GetUrlResult><%=
                           "http://" & authority & "/shop?token=" & Token(call_).ToString() & "&regno=" & Uri.EscapeDataString(Arg(call_, "RegNo"))
                       %></b:GetUrlResult></b:GetUrlResponse>
            Case GetXmlNamespace(b) + "GetBasketByRegNr"
                Token(call_)
                Dim car As XElement = Nothing
                Dim found = Baskets.TryGetValue(Arg(call_, "WareHouseCode") & "/" & Arg(call_, "RegNr"), car)
                Return <b:GetBasketByRegNrResponse><b:GetBasketByRegNrResult>
                           <b:Status><%= If(found, "OK", "NOTFOUND") %></b:Status>
                           <b:ShoppingBasketCars><%= car %></b:ShoppingBasketCars>
                       </b:GetBasketByRegNrResult></b:GetBasketByRegNrResponse>
        End Select
        Throw New Exception("Unknown operation " & call_.Name.ToString())
    End Function
End Module
