' Reads every row of table PRLVERK, in the library named by SystemSettings.Sql_Write_Lib, into a
' list of Fastpris objects ordered by the prlvtekst column.
Imports RentaTec.Iseries
Namespace Verksted
''' <summary>
''' Holds one PRLVERK row as three strings: Tekst from prlvtekst, Antall from prlvant and Pris from
''' prlvpris. No numeric parsing is done.
''' </summary>
Public Class Fastpris

    Private _tekst As String
    Private _antall As String
    Private _pris As String

    Public Property Tekst As String
        Get
            Return _tekst
        End Get
        Set(value As String)
            _tekst = value
        End Set
    End Property

    Public Property Antall As String
        Get
            Return _antall
        End Get
        Set(value As String)
            _antall = value
        End Set
    End Property

    Public Property Pris As String
        Get
            Return _pris
        End Get
        Set(value As String)
            _pris = value
        End Set
    End Property

End Class

Public Class PrislisteVerksted

    Public Shared Function HentPrisliste(server As iSeries.Server) As List(Of Fastpris)
        Dim retVal As New List(Of Fastpris)

        ' The library prefix is read from settings on each call, so the query reads whichever
        ' library is configured at that moment.
        Dim table As String = SystemSettings.Sql_Write_Lib & ".PRLVERK"



        Using sqlcmd As New IBM.Data.DB2.iSeries.iDB2Command
            sqlcmd.CommandText = "select * from " & table & " order by prlvtekst asc"
            sqlcmd.Connection = server.Connection
            Dim drd = sqlcmd.ExecuteReader
            Try
                While drd.Read
                    Dim fastpris As New Fastpris
                    fastpris.Antall = drd("prlvant")
                    fastpris.Pris = drd("prlvpris")
                    fastpris.Tekst = drd("prlvtekst")

                    retVal.Add(fastpris)
                End While
            Finally
                drd.Close()
            End Try
            drd = Nothing

        End Using

        Return retVal
    End Function


End Class
End Namespace
