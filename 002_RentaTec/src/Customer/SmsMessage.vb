' Carries one outgoing SMS for SendSmsMessage: recipient numbers, message text and send time, each
' behind a read-write property.
Namespace Customer
Public Class SmsMessage
    Private m_numbers As New List(Of String)
    Private m_msg As String = ""
    ''' <summary>
    ''' Defaults to construction time; SendSmsMessage uses it only to the minute.
    ''' </summary>
    Private m_senddate As DateTime = DateTime.Now

    Public Property Numbers() As List(Of String)
        Get
            Return m_numbers
        End Get
        Set(value As List(Of String))
            m_numbers = value
        End Set
    End Property

    Public Property Msg() As String
        Get
            Return m_msg
        End Get
        Set(value As String)
            m_msg = value
        End Set
    End Property

    Public Property SendDate() As DateTime
        Get
            Return m_senddate
        End Get
        Set(value As DateTime)
            m_senddate = value
        End Set
    End Property
End Class
End Namespace
