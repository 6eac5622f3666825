' Holds the values of one part request line: the part number and text, storage number, requested,
' delivered and ordered amounts, order and deliver codes, price, discount and two program strings.
' Every value, numeric ones included, is kept as an unparsed String, so callers must convert and
' validate it. The constructor sets every property to an empty string, so a fresh instance returns
' "" rather than Nothing until a caller assigns Nothing. Each property is a plain get and set over
' its private field, with no checks or side effects.
Namespace WorkShop
    Public Class PartRequestInfo
        ''' <summary>
        ''' Amounts, price and discount are declared as String rather than numbers, so input such as
        ''' "2,5" or a blank is stored unchanged.
        ''' </summary>
        Private _partnumber, _requestedAmount, _deliveredAmount, _orderedAmount, _orderCode As String
        Private _deliverCode, _discount, _price As String
        Private _partTxt As String
        Private _storageNr As String
        Private _programinfo, _programdata As String

        ''' <summary>
        ''' The constructor assigns through the properties rather than the fields. Because the
        ''' setters only store the value, the result is the same as setting each field to "".
        ''' </summary>
        Public Sub New()
            OrderCode = ""
            OrderedAmount = ""
            PartNumber = ""
            PartText = ""
            Price = ""
            RequestedAmount = ""
            StorageNr = ""
            DeliverCode = ""
            DeliveredAmount = ""
            Discount = ""
            Programinfo = ""
            Programdata = ""
        End Sub

        Public Property PartNumber() As String
            Get
                Return _partnumber
            End Get
            Set(ByVal value As String)
                _partnumber = value
            End Set
        End Property

        ''' <summary>
        ''' The requested, delivered and ordered amounts are independent. Nothing here keeps them
        ''' consistent, so a delivered amount larger than the requested one is stored as given.
        ''' </summary>
        Public Property RequestedAmount() As String
            Get
                Return _requestedAmount
            End Get
            Set(ByVal value As String)
                _requestedAmount = value
            End Set
        End Property
        Public Property DeliveredAmount() As String
            Get
                Return _deliveredAmount
            End Get
            Set(ByVal value As String)
                _deliveredAmount = value
            End Set
        End Property

        Public Property OrderedAmount() As String
            Get
                Return _orderedAmount
            End Get
            Set(ByVal value As String)
                _orderedAmount = value
            End Set
        End Property

        Public Property OrderCode() As String
            Get
                Return _orderCode
            End Get
            Set(ByVal value As String)
                _orderCode = value
            End Set
        End Property

        Public Property DeliverCode() As String
            Get
                Return _deliverCode
            End Get
            Set(ByVal value As String)
                _deliverCode = value
            End Set
        End Property

        ''' <summary>
        ''' Discount and Price are stored separately, and no net price is derived here. Any
        ''' combination of the two is left to callers.
        ''' </summary>
        Public Property Discount() As String
            Get
                Return _discount
            End Get
            Set(ByVal value As String)
                _discount = value
            End Set
        End Property

        Public Property Price() As String
            Get
                Return _price
            End Get
            Set(ByVal value As String)
                _price = value
            End Set
        End Property
        Public Property PartText() As String
            Get
                Return _partTxt
            End Get
            Set(ByVal value As String)
                _partTxt = value
            End Set
        End Property

        Public Property StorageNr() As String
            Get
                Return _storageNr
            End Get
            Set(ByVal value As String)
                _storageNr = value
            End Set
        End Property

        ''' <summary>
        ''' Programinfo and Programdata get no format or length check, like the other properties.
        ''' </summary>
        Public Property Programinfo() As String
            Get
                Return _programinfo
            End Get
            Set(ByVal value As String)
                _programinfo = value
            End Set
        End Property

        Public Property Programdata() As String
            Get
                Return _programdata
            End Get
            Set(ByVal value As String)
                _programdata = value
            End Set
        End Property
    End Class
End Namespace
