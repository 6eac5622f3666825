' Holds one entry of a message history as plain text values with no behaviour. Each property
' simply reads or writes its backing field, and nothing parses, validates or converts them.
Namespace Customer
Public Class MessageHistoryItem

    ''' <summary>
    ''' The fields have no initializers, so every property returns Nothing until set, unlike
    ''' KundeEpost, which starts with empty strings.
    ''' </summary>
    Private _number As String
    Private _description As String
    ''' <summary>
    ''' Planned and actual send moments are each kept as separate date and time strings, so any
    ''' ordering or comparison must be done by the caller after parsing them.
    ''' </summary>
    Private _planned_send_date As String
    Private _planned_send_time As String
    Private _send_date As String
    Private _send_time As String
    Private _message As String
    Private _LinjeNr As String
    Private _Status As String


    ''' <summary>
    ''' LinjeNr and Status are strings as well; no format or set of allowed values is enforced here.
    ''' </summary>
    Public Property LinjeNr As String
        Get
            Return _LinjeNr
        End Get
        Set(ByVal value As String)
            _LinjeNr = value
        End Set
    End Property

    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property

    Public Property Message As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property

    Public Property Send_Time As String
        Get
            Return _send_time
        End Get
        Set(ByVal value As String)
            _send_time = value
        End Set
    End Property

    Public Property Send_Date As String
        Get
            Return _send_date
        End Get
        Set(ByVal value As String)
            _send_date = value
        End Set
    End Property

    Public Property Planned_Send_Time As String
        Get
            Return _planned_send_time
        End Get
        Set(ByVal value As String)
            _planned_send_time = value
        End Set
    End Property

    Public Property Planned_Send_Date As String
        Get
            Return _planned_send_date
        End Get
        Set(ByVal value As String)
            _planned_send_date = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property Number As String
        Get
            Return _number
        End Get
        Set(ByVal value As String)
            _number = value
        End Set
    End Property


End Class
End Namespace
