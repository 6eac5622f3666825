' Loads suppliers from ixneRa.dlp017r into a list of Leverandor objects, each holding a number and
' a name.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Bestilling
    Public Class Leverandor
        Public Navn As String
        Public Nr As String
        ''' <summary>
        ''' Joins number and name for display; for example, Nr "100" and Navn "Nord" give "100 -
        ''' Nord".
        ''' </summary>
        Public ReadOnly Property DisplayMember As Object
            Get
                Return Nr & " - " & Navn
            End Get
        End Property
    End Class
    Public Class Leverandorer : Inherits List(Of Leverandor)
        Sub HentListe(server As Server)
            ' Clearing first makes repeated calls replace the list rather than append to it.
            Clear()
            Using c As New iDB2Command
                c.Connection = server.Connection
                c.CommandText = "call ixneRa.dlp017r"
                Dim d As iDB2DataReader = c.ExecuteReader
                While d.Read
                    Dim a As New Leverandor
                    a.Nr = d(0).ToString.Trim
                    a.Navn = d(1).ToString.Trim
                    Me.Add(a)
                End While
                d.Close()
                d = Nothing
            End Using
        End Sub
    End Class
End Namespace
