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
    ''' ArticleReply is the type GetArticleInfoCompletedEventArgs.Result casts its reply to. Its
    ''' XmlType namespace is the ShoppingService one, not the BasketService one, so the serializer
    ''' reads Status only from an element in this namespace. If the namespace is changed, Status
    ''' stays unset on read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class ArticleReply
        
        ''' <summary>
        ''' Status is a String, so it stays Nothing when the reply leaves it out; test for Nothing
        ''' before calling methods on it.
        ''' </summary>
        Private statusField As String
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' WareHouseReply is what GetWareHousesCompletedEventArgs.Result casts to: a status string held
    ''' next to the list of warehouses.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class WareHouseReply
        
        Private statusField As String
        
        ''' <summary>
        ''' The warehouses come as a plain array. It can be Nothing, for instance when the reply has
        ''' no warehouse elements, so check it before looping or reading Length.
        ''' </summary>
        Private wareHousesField() As WareHouse
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property WareHouses() As WareHouse()
            Get
                Return Me.wareHousesField
            End Get
            Set
                Me.wareHousesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' WareHouse is one entry of WareHouseReply.WareHouses, named by code and name. It uses the
    ''' same ShoppingService namespace so that the nested elements bind.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class WareHouse
        
        Private wareHouseCodeField As String
        
        Private wareHouseNameField As String
        
        ''' <summary>
        ''' Boolean is a value type, so IsDefault reads False both when the reply says false and
        ''' when it leaves the flag out; the two cases cannot be told apart here.
        ''' </summary>
        Private isDefaultField As Boolean
        
        Public Property WareHouseCode() As String
            Get
                Return Me.wareHouseCodeField
            End Get
            Set
                Me.wareHouseCodeField = value
            End Set
        End Property
        
        Public Property WareHouseName() As String
            Get
                Return Me.wareHouseNameField
            End Get
            Set
                Me.wareHouseNameField = value
            End Set
        End Property
        
        Public Property IsDefault() As Boolean
            Get
                Return Me.isDefaultField
            End Get
            Set
                Me.isDefaultField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' SimpleArticleReply is the reply for GetArticlesByPrefix. It has the same single Status field
    ''' as ArticleReply, but it is a separate type, and each Result casts to its own type. An
    ''' instance of one can therefore not be passed where the other is expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/ShoppingService/")>  _
    Public Class SimpleArticleReply
        
        Private statusField As String
        
        Public Property Status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A handler with this signature receives the outcome of an asynchronous GetArticleInfo call
    ''' through the event arguments below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetArticleInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetArticleInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Besides the reply, these arguments carry the error, the cancellation flag and the caller's
    ''' user state, all inherited from AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetArticleInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' results holds the call's return values as untyped objects. Index 0 is the reply, and it
        ''' is cast only when Result is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Only code in this assembly can construct these arguments. The base class keeps
        ''' exception, cancelled and userState, and this class keeps just the results array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ArticleReply
            Get
                ' RaiseExceptionIfNecessary throws InvalidOperationException when the call was
                ' cancelled, and a TargetInvocationException wrapping the error when it failed.
                ' Result therefore never hands back a reply from a failed call; check e.Error and
                ' e.Cancelled first to avoid the throw.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType passes Nothing through as Nothing, and it throws
                ' InvalidCastException only when results(0) holds some other type.
                Return CType(Me.results(0),ArticleReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetWareHousesCompletedEventHandler(ByVal sender As Object, ByVal e As GetWareHousesCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetWareHousesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' After the same error check, results(0) is cast to WareHouseReply. A successful reply can
        ''' still have WareHouses set to Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As WareHouseReply
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),WareHouseReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetArticlesByPrefixCompletedEventHandler(ByVal sender As Object, ByVal e As GetArticlesByPrefixCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetArticlesByPrefixCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' This follows the same pattern for GetArticlesByPrefix, casting to SimpleArticleReply
        ''' rather than ArticleReply.
        ''' </summary>
        Public ReadOnly Property Result() As SimpleArticleReply
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SimpleArticleReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub CreateOrderCompletedEventHandler(ByVal sender As Object, ByVal e As CreateOrderCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateOrderCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Both CreateOrderCompletedEventArgs and CreateOrderWithRegNoCompletedEventArgs expose a
        ''' CreateOrderReply, so one handler body can process the outcome of either order call.
        ''' </summary>
        Public ReadOnly Property Result() As CreateOrderReply
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),CreateOrderReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub CreateOrderWithRegNoCompletedEventHandler(ByVal sender As Object, ByVal e As CreateOrderWithRegNoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateOrderWithRegNoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As CreateOrderReply
            Get
                ' Reading Result here likewise rethrows a failure or a cancellation before
                ' results(0) is cast.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),CreateOrderReply)
            End Get
        End Property
    End Class
    
End Namespace
