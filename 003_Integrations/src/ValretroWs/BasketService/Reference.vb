Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ValretroWs.BasketService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasketServiceSoap", [Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class BasketService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each completion callback is created lazily by the first call to the matching Async
        ''' method, then reused for later calls.
        ''' </summary>
        Private GetBasketOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBasketByRegNrOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUrlOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was set deliberately (by a caller, or by the
        ''' constructor for a non-local address) or was switched on automatically for a localhost
        ''' endpoint. The Url setter reads this flag to decide whether it may switch credentials off
        ''' again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint address comes from application settings. Assigning it through Me.Url
            ' runs the shadowing setter below, which compares the old and new addresses.
            Me.Url = Global.Integrations.My.MySettings.Default.Integrations_se_valretro_catalog_BasketService
            ' A localhost address on port 1024 or higher turns on the process's default
            ' credentials automatically and marks them as not explicit. Any other address marks
            ' the setting explicit, so a later Url change never alters it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the assignment above, because the shadowing
                ' UseDefaultCredentials setter has just set this flag to true.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are switched off only when leaving an automatically credentialed
                ' localhost endpoint for a non-local one. Example: built with localhost on port
                ' 8080 (credentials on, flag false), then Url is set to a remote host; all three
                ' tests pass and UseDefaultCredentials becomes false. A caller who set
                ' UseDefaultCredentials never has it reset here.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the explicit flag stays false and the
                    ' shadowing setter is bypassed.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The old address is tested before this assignment, so the check must stay above
                ' it.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment, true or false, also marks the choice
        ''' as explicit and protects it from the Url setter.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetBasketCompleted As GetBasketCompletedEventHandler
        
        '''<remarks/>
        Public Event GetBasketByRegNrCompleted As GetBasketByRegNrCompletedEventHandler
        
        '''<remarks/>
        Public Event GetUrlCompleted As GetUrlCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/BasketService/GetBasket", RequestNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBasket(ByVal Token As System.Guid, ByVal WareHouseCode As String) As ShoppingBasketReply
            ' Invoke makes a blocking SOAP request using the operation name and the argument
            ' array. The array order must match the method's parameter list. The reply's single
            ' return value is element 0, cast to ShoppingBasketReply.
            Dim results() As Object = Me.Invoke("GetBasket", New Object() {Token, WareHouseCode})
            Return CType(results(0),ShoppingBasketReply)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetBasketAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String)
            Me.GetBasketAsync(Token, WareHouseCode, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetBasketAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal userState As Object)
            ' Creating the delegate once avoids a new allocation on every async call. All
            ' GetBasketAsync calls on this instance share the same callback.
            If (Me.GetBasketOperationCompleted Is Nothing) Then
                Me.GetBasketOperationCompleted = AddressOf Me.OnGetBasketOperationCompleted
            End If
            ' InvokeAsync returns at once. The callback runs when the request ends, and userState
            ' goes through unchanged so the handler can tell overlapping requests apart, and so
            ' CancelAsync can target one of them.
            Me.InvokeAsync("GetBasket", New Object() {Token, WareHouseCode}, Me.GetBasketOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBasketOperationCompleted(ByVal arg As Object)
            ' GetBasketCompletedEvent is the hidden backing field VB creates for the event. With
            ' no subscribers, the finished result is simply discarded.
            If (Not (Me.GetBasketCompletedEvent) Is Nothing) Then
                ' The callback receives the InvokeCompletedEventArgs produced by InvokeAsync. Its
                ' results, error, cancellation flag and user state are copied into the typed event
                ' arguments.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBasketCompleted(Me, New GetBasketCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/BasketService/GetBasketByRegNr", RequestNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBasketByRegNr(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal RegNr As String) As ShoppingBasketReply
            ' This operation is the one ValretroShop.GetBasket calls, with the login token, the
            ' default warehouse code and the registration number, in that order.
            Dim results() As Object = Me.Invoke("GetBasketByRegNr", New Object() {Token, WareHouseCode, RegNr})
            Return CType(results(0),ShoppingBasketReply)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetBasketByRegNrAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal RegNr As String)
            ' Passes Nothing as userState, so completions of overlapping calls made through this
            ' overload cannot be told apart.
            Me.GetBasketByRegNrAsync(Token, WareHouseCode, RegNr, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetBasketByRegNrAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal RegNr As String, ByVal userState As Object)
            ' Lazily creates the shared completion delegate, the same way as for GetBasket.
            If (Me.GetBasketByRegNrOperationCompleted Is Nothing) Then
                Me.GetBasketByRegNrOperationCompleted = AddressOf Me.OnGetBasketByRegNrOperationCompleted
            End If
            ' The argument order here must match the synchronous GetBasketByRegNr call above.
            Me.InvokeAsync("GetBasketByRegNr", New Object() {Token, WareHouseCode, RegNr}, Me.GetBasketByRegNrOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBasketByRegNrOperationCompleted(ByVal arg As Object)
            ' Raises GetBasketByRegNrCompleted only when a handler is attached; otherwise the
            ' result is dropped.
            If (Not (Me.GetBasketByRegNrCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBasketByRegNrCompleted(Me, New GetBasketByRegNrCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/BasketService/GetUrl", RequestNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/BasketService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUrl(ByVal Token As System.Guid, ByVal RegNo As String, ByVal TecDoc As String, ByVal Category_ID As Integer, ByVal CategoryName As String) As String
            ' Returns the single string result. ValretroShop.GetDirectShopUrl calls this with
            ' empty TecDoc and CategoryName values and a Category_ID of -1.
            Dim results() As Object = Me.Invoke("GetUrl", New Object() {Token, RegNo, TecDoc, Category_ID, CategoryName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetUrlAsync(ByVal Token As System.Guid, ByVal RegNo As String, ByVal TecDoc As String, ByVal Category_ID As Integer, ByVal CategoryName As String)
            ' Convenience overload that passes Nothing as userState.
            Me.GetUrlAsync(Token, RegNo, TecDoc, Category_ID, CategoryName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetUrlAsync(ByVal Token As System.Guid, ByVal RegNo As String, ByVal TecDoc As String, ByVal Category_ID As Integer, ByVal CategoryName As String, ByVal userState As Object)
            ' The delegate is created on first use and reused by every later GetUrlAsync call on
            ' this instance.
            If (Me.GetUrlOperationCompleted Is Nothing) Then
                Me.GetUrlOperationCompleted = AddressOf Me.OnGetUrlOperationCompleted
            End If
            ' Category_ID is boxed as an Integer inside the argument array. Its position must
            ' still match the parameter list of GetUrl.
            Me.InvokeAsync("GetUrl", New Object() {Token, RegNo, TecDoc, Category_ID, CategoryName}, Me.GetUrlOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUrlOperationCompleted(ByVal arg As Object)
            ' With no handler attached to GetUrlCompleted, the completed result is ignored.
            If (Not (Me.GetUrlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUrlCompleted(Me, New GetUrlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending async call started with the
            ' same userState object.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance itself, returns False before any parsing is
            ' tried.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws for a relative or malformed address, so the setting must
            ' hold an absolute URL.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/")>  _
    Partial Public Class ShoppingBasketReply
        
        ''' <summary>
        ''' Reply object that XmlSerializer fills from the response body. Status is kept as the raw
        ''' string the service sends. The car array stays Nothing when the response has no such
        ''' element, so callers should test it before looping.
        ''' </summary>
        Private statusField As String
        
        Private shoppingBasketCarsField() As ShoppingBasketCar
        
        '''<remarks/>
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ShoppingBasketCars() As ShoppingBasketCar()
            Get
                Return Me.shoppingBasketCarsField
            End Get
            Set
                Me.shoppingBasketCarsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/")>  _
    Partial Public Class ShoppingBasketCar
        
        ''' <summary>
        ''' One vehicle in the basket: its registration number, TecDoc value and name, plus the
        ''' article lines and repair times attached to it.
        ''' </summary>
        Private regNoField As String
        
        Private tecDocField As String
        
        Private carNameField As String
        
        ''' <summary>
        ''' Arrays deserialized from the response. Either may be Nothing rather than empty when the
        ''' service leaves the element out.
        ''' </summary>
        Private articleLinesField() As ArticleLine
        
        Private repairTimesField() As RepairTime
        
        '''<remarks/>
        Public Property RegNo() As String
            Get
                Return Me.regNoField
            End Get
            Set
                Me.regNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TecDoc() As String
            Get
                Return Me.tecDocField
            End Get
            Set
                Me.tecDocField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CarName() As String
            Get
                Return Me.carNameField
            End Get
            Set
                Me.carNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ArticleLines() As ArticleLine()
            Get
                Return Me.articleLinesField
            End Get
            Set
                Me.articleLinesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RepairTimes() As RepairTime()
            Get
                Return Me.repairTimesField
            End Get
            Set
                Me.repairTimesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/")>  _
    Partial Public Class ArticleLine
        
        ''' <summary>
        ''' One article in a vehicle's basket. The text fields, quantities, stock figure, warehouse
        ''' availability flag and per-unit prices are stored exactly as received.
        ''' </summary>
        Private articleNumberField As String
        
        Private articleNameField As String
        
        Private discountCodeField As String
        
        Private remarkField As String
        
        Private measurementField As String
        
        ''' <summary>
        ''' Quantity and Stock are Doubles, so fractional amounts come through unchanged.
        ''' </summary>
        Private quantityField As Double
        
        Private stockField As Double
        
        Private availableInWareHouseField As Boolean
        
        ''' <summary>
        ''' Gross and net unit prices are separate values from the service; nothing here derives one
        ''' from the other.
        ''' </summary>
        Private grossPricePrUnitField As Double
        
        Private netPricePrUnitField As Double
        
        ''' <summary>
        ''' Taxes come as name and amount pairs, while deposits are a bare list of Double values
        ''' with no names attached.
        ''' </summary>
        Private articleLineTaxesField() As ArticleLineTax
        
        Private articleLineDepositsField() As Double
        
        ''' <summary>
        ''' Repair times can sit both on an article line and on the vehicle itself as two separate
        ''' arrays; no code here merges them.
        ''' </summary>
        Private repairTimesField() As RepairTime
        
        '''<remarks/>
        Public Property ArticleNumber() As String
            Get
                Return Me.articleNumberField
            End Get
            Set
                Me.articleNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ArticleName() As String
            Get
                Return Me.articleNameField
            End Get
            Set
                Me.articleNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DiscountCode() As String
            Get
                Return Me.discountCodeField
            End Get
            Set
                Me.discountCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Remark() As String
            Get
                Return Me.remarkField
            End Get
            Set
                Me.remarkField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Measurement() As String
            Get
                Return Me.measurementField
            End Get
            Set
                Me.measurementField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Quantity() As Double
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Stock() As Double
            Get
                Return Me.stockField
            End Get
            Set
                Me.stockField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AvailableInWareHouse() As Boolean
            Get
                Return Me.availableInWareHouseField
            End Get
            Set
                Me.availableInWareHouseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property GrossPricePrUnit() As Double
            Get
                Return Me.grossPricePrUnitField
            End Get
            Set
                Me.grossPricePrUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property NetPricePrUnit() As Double
            Get
                Return Me.netPricePrUnitField
            End Get
            Set
                Me.netPricePrUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ArticleLineTaxes() As ArticleLineTax()
            Get
                Return Me.articleLineTaxesField
            End Get
            Set
                Me.articleLineTaxesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ArticleLineDeposits() As Double()
            Get
                Return Me.articleLineDepositsField
            End Get
            Set
                Me.articleLineDepositsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RepairTimes() As RepairTime()
            Get
                Return Me.repairTimesField
            End Get
            Set
                Me.repairTimesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/")>  _
    Partial Public Class ArticleLineTax
        
        ''' <summary>
        ''' One tax entry on an article line, pairing a tax name with its amount as a Double.
        ''' </summary>
        Private taxNameField As String
        
        Private taxAmountField As Double
        
        '''<remarks/>
        Public Property TaxName() As String
            Get
                Return Me.taxNameField
            End Get
            Set
                Me.taxNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TaxAmount() As Double
            Get
                Return Me.taxAmountField
            End Get
            Set
                Me.taxAmountField = value
            End Set
        End Property
    End Class
    
End Namespace
