Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ValretroWs.ShoppingService
    
    ''' <summary>
    ''' SOAP client for the shopping service, where every operation follows one pattern: a blocking
    ''' method calls Invoke and casts the first result, two Async overloads start the same request
    ''' in the background, and a private callback turns the base completion data into a typed event.
    ''' The Url and UseDefaultCredentials shadows work together through the
    ''' useDefaultCredentialsSetExplicitly flag, so that credentials switched on automatically for a
    ''' localhost endpoint can be switched off again when the endpoint moves.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ShoppingServiceSoap", [Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class ShoppingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each OperationCompleted field stays Nothing until the first Async call of its operation,
        ''' which stores a delegate to the matching private On…Completed method and reuses it from
        ''' then on.
        ''' </summary>
        Private GetArticleInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetWareHousesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetArticlesByPrefixOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateOrderOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateOrderWithRegNoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Stays false only while the constructor's automatic localhost choice is in force.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings. The result then sets the credential state
        ''' the two shadowed properties depend on.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This setting key is separate from the one ExternalAccessService reads, so the two
            ' endpoints can point at different hosts.
            Me.Url = My.MySettings.Default.Integrations_se_valretro_catalog1_ShoppingService
            ' Only a host named localhost on a port of 1024 or above counts as local. For a
            ' localhost URL on port 8080 this branch runs, and default credentials are switched
            ' on.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' False records that the credentials came from the localhost rule and not from the
                ' caller. This lets the Url setter undo them later.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote endpoint leaves UseDefaultCredentials at the base default. Marking it
                ' explicit stops the Url setter from ever clearing it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only for code that holds a ShoppingService reference.
        ''' Assigning Url through a SoapHttpClientProtocol-typed variable skips the credential check
        ''' below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Only credentials the constructor switched on for a localhost endpoint are
                ' cleared when Url moves to a non-local host. Caller-set credentials survive every
                ' Url change.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Example: built with a localhost URL on port 8080, then given a remote host.
                    ' The old URL is local, the flag is false and the new URL is not local, so
                    ' credentials are turned off. Moving to another localhost URL on a high port
                    ' keeps them.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The assignment must come after the check, because the check reads the old
                ' MyBase.Url. If these steps were swapped, old and new would be the same value and
                ' the automatic credentials would never be cleared.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Url, this shadow runs only when called through a ShoppingService reference. A
        ''' base-typed reference sets the value without pinning it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment pins the setting, even one that keeps the same value.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only from its private completion callback, never from the blocking
        ''' methods. Handlers receive the results, the error, the cancellation flag and the
        ''' userState that started the call.
        ''' </summary>
        Public Event GetArticleInfoCompleted As GetArticleInfoCompletedEventHandler
        
        Public Event GetWareHousesCompleted As GetWareHousesCompletedEventHandler
        
        Public Event GetArticlesByPrefixCompleted As GetArticlesByPrefixCompletedEventHandler
        
        Public Event CreateOrderCompleted As CreateOrderCompletedEventHandler
        
        Public Event CreateOrderWithRegNoCompleted As CreateOrderWithRegNoCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and namespaces must match the service exactly. With Wrapped parameter
        ''' style, the three arguments become child elements, named after the parameters, inside a
        ''' GetArticleInfo request element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ShoppingService/GetArticleInfo", RequestNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetArticleInfo(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal ArticleInputLines() As ArticleInputLine) As ArticleReply
            ' Invoke finds this method's SOAP attributes by the name passed, serializes the
            ' argument array in order and blocks until the reply arrives. A SOAP fault from the
            ' service is raised as an exception here instead of being returned.
            Dim results() As Object = Me.Invoke("GetArticleInfo", New Object() {Token, WareHouseCode, ArticleInputLines})
            ' Index 0 holds the deserialized return value. With Option Strict Off, the CType is a
            ' runtime cast.
            Return CType(results(0),ArticleReply)
        End Function
        
        ''' <summary>
        ''' Delegates with a Nothing userState. A caller who needs to cancel or tell calls apart
        ''' must use the other overload.
        ''' </summary>
        Public Overloads Sub GetArticleInfoAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal ArticleInputLines() As ArticleInputLine)
            Me.GetArticleInfoAsync(Token, WareHouseCode, ArticleInputLines, Nothing)
        End Sub
        
        Public Overloads Sub GetArticleInfoAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal ArticleInputLines() As ArticleInputLine, ByVal userState As Object)
            ' The callback is created once and shared by every later GetArticleInfoAsync call.
            If (Me.GetArticleInfoOperationCompleted Is Nothing) Then
                Me.GetArticleInfoOperationCompleted = AddressOf Me.OnGetArticleInfoOperationCompleted
            End If
            ' userState must differ from that of any call still pending on this instance, or the
            ' call is rejected. The completion callback runs through the captured synchronization
            ' context, so handlers in a UI run on the UI thread.
            Me.InvokeAsync("GetArticleInfo", New Object() {Token, WareHouseCode, ArticleInputLines}, Me.GetArticleInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs the base class builds. It carries a failed call's
        ''' exception in Error rather than throwing it.
        ''' </summary>
        Private Sub OnGetArticleInfoOperationCompleted(ByVal arg As Object)
            ' If nothing handles GetArticleInfoCompleted, the reply and any error are discarded
            ' without a trace.
            If (Not (Me.GetArticleInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw Results array is passed on unchanged. The event args type is responsible
                ' for reading the reply out of it.
                RaiseEvent GetArticleInfoCompleted(Me, New GetArticleInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes only the token. The warehouse codes in the reply are what GetArticleInfo and the
        ''' CreateOrder calls expect in WareHouseCode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ShoppingService/GetWareHouses", RequestNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWareHouses(ByVal Token As System.Guid) As WareHouseReply
            ' Same Invoke contract as GetArticleInfo: a fault raises an exception, and a normal
            ' reply sits at index 0.
            Dim results() As Object = Me.Invoke("GetWareHouses", New Object() {Token})
            Return CType(results(0),WareHouseReply)
        End Function
        
        Public Overloads Sub GetWareHousesAsync(ByVal Token As System.Guid)
            Me.GetWareHousesAsync(Token, Nothing)
        End Sub
        
        ''' <summary>
        ''' The completion delegate is created once on first use, the same lazy pattern as
        ''' GetArticleInfoAsync.
        ''' </summary>
        Public Overloads Sub GetWareHousesAsync(ByVal Token As System.Guid, ByVal userState As Object)
            If (Me.GetWareHousesOperationCompleted Is Nothing) Then
                Me.GetWareHousesOperationCompleted = AddressOf Me.OnGetWareHousesOperationCompleted
            End If
            Me.InvokeAsync("GetWareHouses", New Object() {Token}, Me.GetWareHousesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' As with every callback here, the reply is dropped when no handler is attached.
        ''' </summary>
        Private Sub OnGetWareHousesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetWareHousesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetWareHousesCompleted(Me, New GetWareHousesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' PrefixGroupID travels as a plain string element. No check is made here on its content.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ShoppingService/GetArticlesByPrefix", RequestNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetArticlesByPrefix(ByVal Token As System.Guid, ByVal PrefixGroupID As String) As SimpleArticleReply
            ' The argument order Token, PrefixGroupID must match the method signature above, since
            ' Invoke sends the array positionally.
            Dim results() As Object = Me.Invoke("GetArticlesByPrefix", New Object() {Token, PrefixGroupID})
            Return CType(results(0),SimpleArticleReply)
        End Function
        
        Public Overloads Sub GetArticlesByPrefixAsync(ByVal Token As System.Guid, ByVal PrefixGroupID As String)
            Me.GetArticlesByPrefixAsync(Token, PrefixGroupID, Nothing)
        End Sub
        
        Public Overloads Sub GetArticlesByPrefixAsync(ByVal Token As System.Guid, ByVal PrefixGroupID As String, ByVal userState As Object)
            If (Me.GetArticlesByPrefixOperationCompleted Is Nothing) Then
                Me.GetArticlesByPrefixOperationCompleted = AddressOf Me.OnGetArticlesByPrefixOperationCompleted
            End If
            ' The argument array here must list the values in the same order as the blocking
            ' GetArticlesByPrefix.
            Me.InvokeAsync("GetArticlesByPrefix", New Object() {Token, PrefixGroupID}, Me.GetArticlesByPrefixOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetArticlesByPrefixOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetArticlesByPrefixCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetArticlesByPrefixCompleted(Me, New GetArticlesByPrefixCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the token, warehouse, the two order texts and the lines in one request. The
        ''' reply's Status and OrderNo tell the caller what the service made of it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ShoppingService/CreateOrder", RequestNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateOrder(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine) As CreateOrderReply
            ' The array order must match the parameter order of the wrapped request.
            ' OrderReference and GoodsMarking are both strings, so swapping them still compiles
            ' but sends each value in the other's element.
            Dim results() As Object = Me.Invoke("CreateOrder", New Object() {Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines})
            ' The reply's Status and OrderNo may be Nothing, so a returned object alone does not
            ' show that an order was created.
            Return CType(results(0),CreateOrderReply)
        End Function
        
        Public Overloads Sub CreateOrderAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine)
            Me.CreateOrderAsync(Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines, Nothing)
        End Sub
        
        ''' <summary>
        ''' Unlike the blocking call, this returns at once. Errors from the service come back only
        ''' through CreateOrderCompleted's Error property.
        ''' </summary>
        Public Overloads Sub CreateOrderAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine, ByVal userState As Object)
            If (Me.CreateOrderOperationCompleted Is Nothing) Then
                Me.CreateOrderOperationCompleted = AddressOf Me.OnCreateOrderOperationCompleted
            End If
            ' The array must list the five values in the same order as the blocking CreateOrder.
            ' Otherwise sync and async calls would send different elements.
            Me.InvokeAsync("CreateOrder", New Object() {Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines}, Me.CreateOrderOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateOrderOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateOrderCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateOrderCompleted(Me, New CreateOrderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The RegNo element is only sent through this operation. CreateOrder has no way to carry
        ''' it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ShoppingService/CreateOrderWithRegNo", RequestNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ShoppingService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateOrderWithRegNo(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine, ByVal RegNo As String) As CreateOrderReply
            ' Same as CreateOrder with RegNo added last. Both calls share CreateOrderReply, so
            ' callers can handle the reply the same way.
            Dim results() As Object = Me.Invoke("CreateOrderWithRegNo", New Object() {Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines, RegNo})
            Return CType(results(0),CreateOrderReply)
        End Function
        
        Public Overloads Sub CreateOrderWithRegNoAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine, ByVal RegNo As String)
            Me.CreateOrderWithRegNoAsync(Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines, RegNo, Nothing)
        End Sub
        
        Public Overloads Sub CreateOrderWithRegNoAsync(ByVal Token As System.Guid, ByVal WareHouseCode As String, ByVal OrderReference As String, ByVal GoodsMarking As String, ByVal ArticleInputLines() As ArticleInputLine, ByVal RegNo As String, ByVal userState As Object)
            ' This delegate is separate from CreateOrder's. Handlers on CreateOrderCompleted do
            ' not hear about these calls, even though both use the same reply type.
            If (Me.CreateOrderWithRegNoOperationCompleted Is Nothing) Then
                Me.CreateOrderWithRegNoOperationCompleted = AddressOf Me.OnCreateOrderWithRegNoOperationCompleted
            End If
            Me.InvokeAsync("CreateOrderWithRegNo", New Object() {Token, WareHouseCode, OrderReference, GoodsMarking, ArticleInputLines, RegNo}, Me.CreateOrderWithRegNoOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateOrderWithRegNoOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateOrderWithRegNoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises CreateOrderWithRegNoCompleted only. A caller handling both order calls
                ' must attach to both events.
                RaiseEvent CreateOrderWithRegNoCompleted(Me, New CreateOrderWithRegNoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels only the pending call whose userState is this same object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passing Nothing does not cancel calls started through the overloads that supply no
            ' userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Used both by the constructor and by the Url setter, on the old and the new address, so
        ''' its rule decides when credentials turn on and off.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing URL counts as not local, so the Url setter can be given Nothing
                ' without reaching the Uri constructor.
                Return false
            End If
            ' System.Uri rejects relative or malformed text with an exception. An invalid URL
            ' therefore fails in the constructor or in the Url setter, before any request is made.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' The XmlType namespace must match the service schema. If it differs, lines are written in the
    ''' wrong namespace and the service does not bind them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class ArticleInputLine
        
        ''' <summary>
        ''' A Nothing ArticleNumber is left out of the XML rather than sent as an empty element.
        ''' </summary>
        Private articleNumberField As String
        
        ''' <summary>
        ''' Integer is a value type, so Quantity is always written to the request. An unset line
        ''' goes out as 0, not as a missing element.
        ''' </summary>
        Private quantityField As Integer
        
        ''' <summary>
        ''' Serialized as a child element of each line, in the service namespace set on the class.
        ''' </summary>
        Public Property ArticleNumber() As String
            Get
                Return Me.articleNumberField
            End Get
            Set
                Me.articleNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The value is sent as written, with no check here for zero or negative quantities.
        ''' </summary>
        Public Property Quantity() As Integer
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Shared by CreateOrder and CreateOrderWithRegNo, so it is returned both from the blocking
    ''' calls and through both completed events.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class CreateOrderReply
        
        ''' <summary>
        ''' Status and OrderNo hold the text exactly as received. Each is Nothing when the reply
        ''' lacks that element, so callers must check before use.
        ''' </summary>
        Private statusField As String
        
        ''' <summary>
        ''' Filled only from the reply's OrderNo element. Nothing means the reply had no such
        ''' element.
        ''' </summary>
        Private orderNoField As String
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' OrderNo is text rather than a number, so any leading zeros or letters the service sends
        ''' are kept.
        ''' </summary>
        Public Property OrderNo() As String
            Get
                Return Me.orderNoField
            End Get
            Set
                Me.orderNoField = value
            End Set
        End Property
    End Class
    
End Namespace
