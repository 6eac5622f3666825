Imports System.Data.SqlClient

Namespace WorkShop.AlertSettings


    ''' <summary>
    ''' Pairs a display text with the code stored for an alert. As a structure it is copied on
    ''' assignment, so changing a copy leaves the list entries untouched.
    ''' </summary>
    Public Structure AlertType
        Private m_AlertDescription As String
        Private m_AlertCode As String

        Sub New(alertDesc As String, alertCodeValue As String)
            AlertCode = alertCodeValue
            AlertDescription = alertDesc
        End Sub

        Public Property AlertDescription() As String
            Get
                Return m_AlertDescription
            End Get
            Set(ByVal value As String)
                m_AlertDescription = value
            End Set
        End Property

        Public Property AlertCode() As String
            Get
                Return m_AlertCode
            End Get
            Set(ByVal value As String)
                m_AlertCode = value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' A list preloaded with three alert choices in a fixed order, and each new instance gets its
    ''' own entries.
    ''' </summary>
    Public Class AlertTypes
        Inherits System.Collections.Generic.List(Of AlertType)


        ''' <summary>
        ''' Filling happens in the constructor, so the list is complete as soon as it exists, and
        ''' index 0 is the entry with the empty code.
        ''' </summary>
        Sub New()
            With Me
                .Add(New AlertType("Ingen varsel", ""))
                .Add(New AlertType("Påminnelse", "P"))
                .Add(New AlertType("Bekreftelse/påminnelse", "X"))
            End With
        End Sub


    End Class

    ''' <summary>
    ''' The same text-and-code pair as AlertType, used for the delivery channel of an alert.
    ''' </summary>
    Public Structure AlertMedia
        Private m_AlertMediaDescription As String
        Private m_AlertMediaCode As String

        Sub New(alertMediaDesc As String, alertMediaCodeValue As String)
            AlertMediaCode = alertMediaCodeValue
            AlertMediaDescription = alertMediaDesc
        End Sub

        Public Property AlertMediaDescription() As String
            Get
                Return m_AlertMediaDescription
            End Get
            Set(ByVal value As String)
                m_AlertMediaDescription = value
            End Set
        End Property

        Public Property AlertMediaCode() As String
            Get
                Return m_AlertMediaCode
            End Get
            Set(ByVal value As String)
                m_AlertMediaCode = value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' Preloaded with two channels, with codes "S" and "E" in that order.
    ''' </summary>
    Public Class AlertMedias
        Inherits System.Collections.Generic.List(Of AlertMedia)


        Sub New()
            With Me
                .Add(New AlertMedia("SMS", "S"))
                .Add(New AlertMedia("Epost", "E"))
            End With
        End Sub


    End Class

End Namespace
