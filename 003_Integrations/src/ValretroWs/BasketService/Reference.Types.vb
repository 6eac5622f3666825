' Holds the repair-time data type used by the basket service, plus the delegates and
' event-argument classes that report the end of the asynchronous GetBasket, GetBasketByRegNr and
' GetUrl calls. Each event-argument class keeps the raw results array of its call together with
' its error, cancellation flag and user state. Its Result property throws first if the call failed
' or was cancelled, and only then casts the first element to the operation's return type.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ValretroWs.BasketService
    
    ''' <summary>
    ''' Plain XML-serializable holder with no validation; each property reads and writes its backing
    ''' field as it stands, and the XmlType namespace must match the service's schema for the
    ''' properties to map to elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://catalog.valretro.se/soap/erp/BasketService/")>  _
    Public Class RepairTime
        
        Private articleNumberField As String
        
        Private articleNameField As String
        
        Private headerField As Boolean
        
        Private remarkField As String
        
        ''' <summary>
        ''' Stored as a Double, so fractional quantities come through unchanged.
        ''' </summary>
        Private quantityField As Double
        
        ''' <summary>
        ''' Stays Nothing until assigned, so readers must handle a missing array.
        ''' </summary>
        Private descriptionsField() As String
        
        Public Property ArticleNumber() As String
            Get
                Return Me.articleNumberField
            End Get
            Set
                Me.articleNumberField = value
            End Set
        End Property
        
        Public Property ArticleName() As String
            Get
                Return Me.articleNameField
            End Get
            Set
                Me.articleNameField = value
            End Set
        End Property
        
        Public Property Header() As Boolean
            Get
                Return Me.headerField
            End Get
            Set
                Me.headerField = value
            End Set
        End Property
        
        Public Property Remark() As String
            Get
                Return Me.remarkField
            End Get
            Set
                Me.remarkField = value
            End Set
        End Property
        
        Public Property Quantity() As Double
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hands out the stored array reference itself, so a caller that edits the returned array
        ''' changes this instance.
        ''' </summary>
        Public Property Descriptions() As String()
            Get
                Return Me.descriptionsField
            End Get
            Set
                Me.descriptionsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Handlers get the completed GetBasket call through GetBasketCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetBasketCompletedEventHandler(ByVal sender As Object, ByVal e As GetBasketCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBasketCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values as the asynchronous call returned them; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly builds these arguments; error, cancellation and
        ''' state go to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ShoppingBasketReply
            Get
                ' Throws if the call ended with an error or was cancelled, so reading Result
                ' without checking Error or Cancelled can raise an exception.
                Me.RaiseExceptionIfNecessary
                ' The reply is the first and only result value.
                Return CType(Me.results(0),ShoppingBasketReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetBasketByRegNrCompletedEventHandler(ByVal sender As Object, ByVal e As GetBasketByRegNrCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBasketByRegNrCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same guard-then-cast pattern as GetBasketCompletedEventArgs, for the lookup by
        ''' registration number.
        ''' </summary>
        Public ReadOnly Property Result() As ShoppingBasketReply
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ShoppingBasketReply)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetUrlCompletedEventHandler(ByVal sender As Object, ByVal e As GetUrlCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetUrlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' GetUrl answers with a plain string, so the cast is to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
