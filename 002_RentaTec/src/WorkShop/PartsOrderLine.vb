' Holds the values of one parts line on a service order as get/set properties over private fields,
' with no logic or validation. Identifiers and values such as Price, Discount and Mva are strings,
' not numbers, so parsing and formatting fall to whatever fills or reads the object. Strings start
' empty except SalesChannel, which starts as one space. Amount starts at 0, OnlyOnInvoice at False
' and PartStockStatus at NoStatus.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
    Public Class PartsOrderLine

        ''' <summary>
        ''' ServiceOrderId, DataLineNum and SequenceNum are strings that start as "", so an unset id
        ''' reads as empty, not Nothing.
        ''' </summary>
        Private m_serviceorderid As String = ""
        Property ServiceOrderId As String
            Get
                Return m_serviceorderid
            End Get
            Set(value As String)
                m_serviceorderid = value
            End Set
        End Property

        Private m_datalinenum As String = ""
        Property DataLineNum As String
            Get
                Return m_datalinenum
            End Get
            Set(value As String)
                m_datalinenum = value
            End Set
        End Property

        Private m_sequencenum As String = ""
        Property SequenceNum As String
            Get
                Return m_sequencenum
            End Get
            Set(value As String)
                m_sequencenum = value
            End Set
        End Property


        ''' <summary>
        ''' Typed by the PartLineType enum nested in ServiceOrderDataLine; an unset line holds that
        ''' enum's zero value.
        ''' </summary>
        Private m_linetype As ServiceOrderDataLine.PartLineType
        Property LineType As ServiceOrderDataLine.PartLineType
            Get
                Return m_linetype
            End Get
            Set(value As ServiceOrderDataLine.PartLineType)
                m_linetype = value
            End Set
        End Property

        ''' <summary>
        ''' False by default, as for any Boolean field.
        ''' </summary>
        Private m_onlyOnInvoice As Boolean
        Property OnlyOnInvoice As Boolean
            Get
                Return m_onlyOnInvoice
            End Get
            Set(value As Boolean)
                m_onlyOnInvoice = value
            End Set
        End Property

        ''' <summary>
        ''' Explicit values 0 to 3, so a stored integer maps straight to a member. Since NoStatus is
        ''' 0, an unset PartStockStatus also reads as NoStatus.
        ''' </summary>
        Enum StockStatus
            NoStatus = 0
            S_PartMustBeOrdered = 1
            A_Reserve = 2
            B_MayBeNeeded = 3
        End Enum

        Private m_stockstatus As StockStatus
        Property PartStockStatus As StockStatus
            Get
                Return m_stockstatus
            End Get
            Set(value As StockStatus)
                m_stockstatus = value
            End Set
        End Property

        Private m_partnumber As String = ""
        Property PartNumber As String
            Get
                Return m_partnumber
            End Get
            Set(value As String)
                m_partnumber = value
            End Set
        End Property

        ''' <summary>
        ''' An Integer, so only whole quantities fit; it starts at 0.
        ''' </summary>
        Private m_amount As Integer
        Property Amount As Integer
            Get
                Return m_amount
            End Get
            Set(value As Integer)
                m_amount = value
            End Set
        End Property


        ''' <summary>
        ''' Backed by m_rabatt and stored as text, with no check that it parses as a number.
        ''' </summary>
        Private m_rabatt As String = ""
        Property Discount As String
            Get
                Return m_rabatt
            End Get
            Set(value As String)
                m_rabatt = value
            End Set
        End Property

        Private m_pris As String = ""
        Property Price As String
            Get
                Return m_pris
            End Get
            Set(value As String)
                m_pris = value
            End Set
        End Property

        Private m_partDescription As String = ""
        Property PartDescription As String
            Get
                Return m_partDescription
            End Get
            Set(value As String)
                m_partDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as a single space, not "", so String.IsNullOrEmpty is False for an unset channel
        ''' while String.IsNullOrWhiteSpace is True.
        ''' </summary>
        Private m_saleschannel As String = " "
        Property SalesChannel As String
            Get
                Return m_saleschannel
            End Get
            Set(value As String)
                m_saleschannel = value
            End Set
        End Property

        Private m_mva As String = ""
        Property Mva As String
            Get
                Return m_mva
            End Get
            Set(value As String)
                m_mva = value
            End Set
        End Property

        Private m_unitDescription As String = ""
        Property UnitDescription As String
            Get
                Return m_unitDescription
            End Get
            Set(value As String)
                m_unitDescription = value
            End Set
        End Property

        Private m_stocknumber As String = ""
        Property StockNumber As String
            Get
                Return m_stocknumber
            End Get
            Set(value As String)
                m_stocknumber = value
            End Set
        End Property

    End Class
End Namespace
