' Holds one text line for an order together with the code to apply to it and the result reported
' back. Every field starts as Nothing and is stored as given, with no validation. The object links
' to its order only through the OrderNr and LinjeNr strings.
Namespace SalesDesk
    Public Class OrderTextLine
        Private _ordernr As String
        ''' <summary>
        ''' Ordrenummeret linjen hører til
        ''' </summary>
        Public Property OrderNr() As String
            Get
                Return _ordernr
            End Get
            Set(ByVal value As String)
                _ordernr = value
            End Set
        End Property


        Private _linjenr As String
        ''' <summary>
        ''' Linjenummeret på ordren
        ''' </summary>
        Public Property LinjeNr() As String
            Get
                Return _linjenr
            End Get
            Set(ByVal value As String)
                _linjenr = value
            End Set
        End Property


        Private _tekst As String
        ''' <summary>
        ''' Teksten som legges inn
        ''' </summary>
        Public Property Tekst() As String
            Get
                Return _tekst
            End Get
            Set(ByVal value As String)
                _tekst = value
            End Set
        End Property


        ''' <summary>
        ''' Behandlingskode is passed through unchanged; the class does not restrict it to known
        ''' codes.
        ''' </summary>
        Private _behkode As String
        ''' <summary>
        ''' Behandlingskoden som skal legges inn
        ''' </summary>
        Public Property Behandlingskode() As String
            Get
                Return _behkode
            End Get
            Set(ByVal value As String)
                _behkode = value
            End Set
        End Property


        ''' <summary>
        ''' Starts as Nothing, so a line whose result was never assigned can be told apart from one
        ''' that received an empty code.
        ''' </summary>
        Private _returkode As String
        ''' <summary>
        ''' Retur av kassen (Ok, Error osv)
        ''' </summary>
        Public Property Returkode() As String
            Get
                Return _returkode
            End Get
            Set(ByVal value As String)
                _returkode = value
            End Set
        End Property

    End Class
End Namespace
