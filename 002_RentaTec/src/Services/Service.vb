' Holds code and text pairs and fills a ServiceList from the stored procedure ixneRa.dtp015r. The
' list constructor runs the call on the given server's connection. It then adds one Service per
' row, taking the first two columns, trimmed, in the order returned.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Services
    Public Class Service

        Private _code As String

        Public Property Code() As String
            Get
                Return _code
            End Get
            Set(ByVal value As String)
                _code = value
            End Set
        End Property

        Private _text As String

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ServiceCode As String, ServiceText As String)
            _code = ServiceCode
            _text = ServiceText
        End Sub


        ''' <summary>
        ''' Code and text separated by a tab, e.g. "10" and "ABC" give "10", a tab, then "ABC";
        ''' unset fields concatenate as empty.
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return _code & vbTab & _text
            End Get
        End Property


    End Class

    Public Class ServiceList : Inherits List(Of Service)

        Public Sub New(server As RentaTec.Iseries.Server)
            Using c As New iDB2Command
                c.CommandText = "call ixneRa.dtp015r"
                c.Connection = server.Connection
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                While r.Read
                    Me.Add(New Service(r(0).ToString.Trim, r(1).ToString.Trim))
                End While
                r.Close()
            End Using
        End Sub

    End Class


End Namespace
