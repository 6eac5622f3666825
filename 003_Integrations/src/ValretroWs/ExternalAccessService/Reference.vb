' Client proxy for the external access SOAP service, offering Login, which returns a Guid token,
' and Logout, which takes that token back. Each operation can be called blocking through Invoke or
' asynchronously through InvokeAsync. The asynchronous path uses a callback created on first use,
' which wraps the InvokeCompletedEventArgs into typed event arguments and raises the matching
' event only when a handler is attached. The shadowed Url and UseDefaultCredentials properties
' share a flag. It lets a localhost endpoint get default credentials automatically and drops them
' again when the URL moves elsewhere, unless the caller chose a credentials setting.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ValretroWs.ExternalAccessService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ExternalAccessServiceSoap", [Namespace]:="http://catalog.valretro.se/soap/erp/ExternalAccessService/")>  _
    Public Class ExternalAccessService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first LoginAsync call and reused after that, so the instance keeps a
        ''' single callback delegate.
        ''' </summary>
        Private LoginOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LogoutOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials, or when the constructor found a
        ''' non-local URL; the Url setter only turns default credentials off while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Endpoint comes from application settings and is assigned through the shadowed Url
            ' setter below.
            Me.Url = My.MySettings.Default.Integrations_valretro_ExternalAccessService_ExternalAccessService
            ' For example, a localhost URL on port 8080 passes the check, so default credentials
            ' are switched on, and the flag stays False so a later Url change may undo it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other endpoint marks the choice as made, so later Url changes never touch
                ' credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: moving from localhost on port 8080 to a remote
                ' host clears default credentials, while moving from a remote host to localhost
                ' changes nothing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Recording the explicit choice stops the Url setter from overriding it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event LoginCompleted As LoginCompletedEventHandler
        
        Public Event LogoutCompleted As LogoutCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ExternalAccessService/Login", RequestNamespace:="http://catalog.valretro.se/soap/erp/ExternalAccessService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ExternalAccessService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Login(ByVal UserName As String, ByVal Password As String, ByVal applicationUserName As String, ByVal applicationPassword As String) As System.Guid
            ' Arguments go in the declared parameter order; the reply holds a single value.
            Dim results() As Object = Me.Invoke("Login", New Object() {UserName, Password, applicationUserName, applicationPassword})
            ' This Guid is the token that Logout later expects.
            Return CType(results(0),System.Guid)
        End Function
        
        Public Overloads Sub LoginAsync(ByVal UserName As String, ByVal Password As String, ByVal applicationUserName As String, ByVal applicationPassword As String)
            Me.LoginAsync(UserName, Password, applicationUserName, applicationPassword, Nothing)
        End Sub
        
        Public Overloads Sub LoginAsync(ByVal UserName As String, ByVal Password As String, ByVal applicationUserName As String, ByVal applicationPassword As String, ByVal userState As Object)
            ' Creating the delegate lazily gives one callback per proxy instance.
            If (Me.LoginOperationCompleted Is Nothing) Then
                Me.LoginOperationCompleted = AddressOf Me.OnLoginOperationCompleted
            End If
            ' userState travels back in the event arguments and identifies this call to
            ' CancelAsync.
            Me.InvokeAsync("Login", New Object() {UserName, Password, applicationUserName, applicationPassword}, Me.LoginOperationCompleted, userState)
        End Sub
        
        Private Sub OnLoginOperationCompleted(ByVal arg As Object)
            ' Checks the event's backing delegate, so no arguments are built when nobody listens.
            If (Not (Me.LoginCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes its completion data as InvokeCompletedEventArgs, which
                ' carries the results, error, cancellation flag and user state.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LoginCompleted(Me, New LoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://catalog.valretro.se/soap/erp/ExternalAccessService/Logout", RequestNamespace:="http://catalog.valretro.se/soap/erp/ExternalAccessService/", ResponseNamespace:="http://catalog.valretro.se/soap/erp/ExternalAccessService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Logout(ByVal Token As System.Guid)
            Me.Invoke("Logout", New Object() {Token})
        End Sub
        
        Public Overloads Sub LogoutAsync(ByVal Token As System.Guid)
            Me.LogoutAsync(Token, Nothing)
        End Sub
        
        Public Overloads Sub LogoutAsync(ByVal Token As System.Guid, ByVal userState As Object)
            If (Me.LogoutOperationCompleted Is Nothing) Then
                Me.LogoutOperationCompleted = AddressOf Me.OnLogoutOperationCompleted
            End If
            Me.InvokeAsync("Logout", New Object() {Token}, Me.LogoutOperationCompleted, userState)
        End Sub
        
        Private Sub OnLogoutOperationCompleted(ByVal arg As Object)
            If (Not (Me.LogoutCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Logout returns nothing, so the base AsyncCompletedEventArgs carries only the
                ' error, cancellation and state.
                RaiseEvent LogoutCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending call started with the same
        ''' userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing or empty URL counts as not local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Uri construction throws for a relative or malformed string, and this also runs
            ' inside the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Only localhost on port 1024 or above counts, compared ignoring case; localhost on
            ' port 80 returns False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub LoginCompletedEventHandler(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Results of the Login call; element 0 holds the token.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Guid
            Get
                ' Throws on error or cancellation before the cast, so the token is only read after
                ' a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Guid)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Logout completion needs no typed result, so handlers receive the base
    ''' AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub LogoutCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
End Namespace
