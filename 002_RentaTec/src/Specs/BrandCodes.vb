' Fills a BrandCodes list by calling the stored procedure ixneRa.dlp011r on the given server's
' connection. One BrandCode is added per returned row, in the order the rows arrive. BrandCode
' holds a code and a text, and DisplayMember returns the text.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class BrandCodes : Inherits List(Of BrandCode)

        Public Sub New(server As Server)
            ' Henter opp merker IXNERA.dlp011r
            Using c As New iDB2Command
                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp011r"
                Dim r As iDB2DataReader
                r = c.ExecuteReader
                While r.Read
                    Dim m As New BrandCode
                    m.Code = r(0).ToString.Trim
                    m.Text = r(0).ToString.Trim
                    Me.Add(m)
                End While
                r.Close()
                r = Nothing
            End Using

        End Sub

    End Class

    ''' <summary>
    ''' Both values stay Nothing until set; DisplayMember then returns Nothing.
    ''' </summary>
    Public Class BrandCode
        Private _code, _txt As String

        Public Property Code() As String
            Get
                Return _code
            End Get
            Set(ByVal value As String)
                _code = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return _txt
            End Get
            Set(ByVal value As String)
                _txt = value
            End Set
        End Property

        Public ReadOnly Property DisplayMember() As String
            Get
                Return Text
            End Get
        End Property


    End Class

End Namespace
