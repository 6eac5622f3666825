Imports RentaTec.Iseries


Namespace WorkShop
''' <summary>
''' Plain holder for an order row. It has every field of OrderSaveItem plus Delestatus, Anmstatus,
''' AnkommetStatus and AnmstatusUserId. There is no conversion between the two classes here, so
''' copying one into the other means mapping the shared properties by hand.
''' </summary>
Public Class OrderItem
    ''' <summary>
    ''' Holds the values of one workshop order as twenty-three string properties, each backed by its
    ''' own private field with no logic beyond storing and returning the value. Fields start as
    ''' Nothing, and no property touches another. A caller that fills an instance therefore decides
    ''' which values are set and must keep related ones, such as the status fields or the date and
    ''' time pairs, consistent itself.
    ''' </summary>
    Private m_ordernr As String
    Private m_orderstatus As String
    Private m_partstatusA As String
    Private m_partstatusB As String
    ''' <summary>
    ''' TidstatusTID and TidstatusTIDR are two separate status strings, and neither is derived from
    ''' the other.
    ''' </summary>
    Private m_tidstatusTID As String
    Private m_tidstatusTIDR As String
    ''' <summary>
    ''' The field is spelled m_rekvisisjonstatus while its property is Rekvisjonstatus, so a text
    ''' search on one name does not find the other.
    ''' </summary>
    Private m_rekvisisjonstatus As String
    Private m_price As String
    Private m_orderdate As String
    Private m_invoicetype As String
    Private m_invoicedate As String
    ''' <summary>
    ''' Termindate and Termintime are kept apart, so combining them into one moment is left to the
    ''' caller.
    ''' </summary>
    Private m_termindate As String
    Private m_termintime As String

    ''' <summary>
    ''' The values from here on are plain copies: Regnrdesc and Custname are not looked up from
    ''' Regnr or Payerscustid.
    ''' </summary>
    Private m_regnr As String
    Private m_regnrdesc As String
    Private m_payerscustid As String
    ''' <summary>
    ''' SmsWithPrice and SmsWithoutPrice are independent strings, so both, one or neither may be set
    ''' at the same time.
    ''' </summary>
    Private m_smswithprice As String
    Private m_smswithoutprice As String
    Private m_custname As String

    ''' <summary>
    ''' These four values exist only in this class, so they are dropped when data is carried over
    ''' into an OrderSaveItem.
    ''' </summary>
    Private m_delestatus As String
    Private m_anmstatus As String
    ''' <summary>
    ''' The arrival status field is named m_ankstatus, but the property that exposes it is
    ''' AnkommetStatus.
    ''' </summary>
    Private m_ankstatus As String
    Private m_anmstatusUserid As String


    Public Property AnkommetStatus() As String
        Get
            Return m_ankstatus
        End Get
        Set(ByVal value As String)
            m_ankstatus = value
        End Set
    End Property
    ''' <summary>
    ''' AnmstatusUserId is stored apart from Anmstatus; setting the status neither sets nor clears
    ''' the user id.
    ''' </summary>
    Public Property AnmstatusUserId() As String
        Get
            Return m_anmstatusUserid
        End Get
        Set(ByVal value As String)
            m_anmstatusUserid = value
        End Set
    End Property
    Public Property Anmstatus() As String
        Get
            Return m_anmstatus
        End Get
        Set(ByVal value As String)
            m_anmstatus = value
        End Set
    End Property
    Public Property Delestatus() As String
        Get
            Return m_delestatus
        End Get
        Set(ByVal value As String)
            m_delestatus = value
        End Set
    End Property
    ''' <summary>
    ''' Ordernr is not checked for format or uniqueness, and changing it alters no other property.
    ''' </summary>
    Public Property Ordernr() As String
        Get
            Return m_ordernr
        End Get
        Set(ByVal value As String)
            m_ordernr = value
        End Set
    End Property
    Public Property Orderstatus() As String
        Get
            Return m_orderstatus
        End Get
        Set(ByVal value As String)
            m_orderstatus = value
        End Set
    End Property
    Public Property PartstatusA() As String
        Get
            Return m_partstatusA
        End Get
        Set(ByVal value As String)
            m_partstatusA = value
        End Set
    End Property
    Public Property PartstatusB() As String
        Get
            Return m_partstatusB
        End Get
        Set(ByVal value As String)
            m_partstatusB = value
        End Set
    End Property
    Public Property TidstatusTID() As String
        Get
            Return m_tidstatusTID
        End Get
        Set(ByVal value As String)
            m_tidstatusTID = value
        End Set
    End Property
    Public Property TidstatusTIDR() As String
        Get
            Return m_tidstatusTIDR
        End Get
        Set(ByVal value As String)
            m_tidstatusTIDR = value
        End Set
    End Property
    Public Property Rekvisjonstatus() As String
        Get
            Return m_rekvisisjonstatus
        End Get
        Set(ByVal value As String)
            m_rekvisisjonstatus = value
        End Set
    End Property
    ''' <summary>
    ''' Price and all the date and time values are strings stored as given, so format checks and
    ''' parsing are up to the caller.
    ''' </summary>
    Public Property Price() As String
        Get
            Return m_price
        End Get
        Set(ByVal value As String)
            m_price = value
        End Set
    End Property
    Public Property Orderdate() As String
        Get
            Return m_orderdate
        End Get
        Set(ByVal value As String)
            m_orderdate = value
        End Set
    End Property
    ''' <summary>
    ''' Invoicetype is free text, and this class checks no list of valid types.
    ''' </summary>
    Public Property Invoicetype() As String
        Get
            Return m_invoicetype
        End Get
        Set(ByVal value As String)
            m_invoicetype = value
        End Set
    End Property
    Public Property Invoicedate() As String
        Get
            Return m_invoicedate
        End Get
        Set(ByVal value As String)
            m_invoicedate = value
        End Set
    End Property
    Public Property Termindate() As String
        Get
            Return m_termindate
        End Get
        Set(ByVal value As String)
            m_termindate = value
        End Set
    End Property
    Public Property Termintime() As String
        Get
            Return m_termintime
        End Get
        Set(ByVal value As String)
            m_termintime = value
        End Set
    End Property
    Public Property Regnr() As String
        Get
            Return m_regnr
        End Get
        Set(ByVal value As String)
            m_regnr = value
        End Set
    End Property
    Public Property Regnrdesc() As String
        Get
            Return m_regnrdesc
        End Get
        Set(ByVal value As String)
            m_regnrdesc = value
        End Set
    End Property
    Public Property Payerscustid() As String
        Get
            Return m_payerscustid
        End Get
        Set(ByVal value As String)
            m_payerscustid = value
        End Set
    End Property
    Public Property SmsWithPrice() As String
        Get
            Return m_smswithprice
        End Get
        Set(ByVal value As String)
            m_smswithprice = value
        End Set
    End Property
    Public Property SmsWithoutPrice() As String
        Get
            Return m_smswithoutprice
        End Get
        Set(ByVal value As String)
            m_smswithoutprice = value
        End Set
    End Property
    Public Property Custname() As String
        Get
            Return m_custname
        End Get
        Set(ByVal value As String)
            m_custname = value
        End Set
    End Property
End Class
End Namespace
