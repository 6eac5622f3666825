' Loads sales people from the stored procedure ixneRa.dtp009r, trimming each value. On request it
' adds a leading "Uendret" entry that has an empty number.
Imports System.Collections.Generic
Imports IBM.Data.DB2.iSeries


Namespace Specs
    Public Class SalesRep
        Inherits List(Of RentaTec.Specs.SalesPerson)
        Public Sub New(ByVal server As RentaTec.Iseries.Server, Optional addNoOption As Boolean = False)

            Using cm As New iDB2Command
                cm.Connection = server.Connection
                cm.CommandText = "call ixneRa.dtp009r"

                ' The placeholder is added before any row is read, so when requested it is always
                ' the first item.
                If addNoOption = True Then
                    Me.Add(New RentaTec.Specs.SalesPerson("Uendret", ""))
                End If

                Dim rd As iDB2DataReader = cm.ExecuteReader()


                Do While rd.Read = True
                    ' The constructor takes the name before the number, so column 1 becomes Name
                    ' and column 0 becomes Nr.
                    Dim sp As New RentaTec.Specs.SalesPerson(rd(1).ToString().Trim(), rd(0).ToString().Trim())
                    Me.Add(sp)
                Loop

                rd.Close()
                rd = Nothing
            End Using
        End Sub
    End Class
    Public Class SalesPerson
        Private m_name As String
        Private m_nr As String

        ''' <summary>
        ''' There is no parameterless constructor, so every instance is created with a name and a
        ''' number.
        ''' </summary>
        Sub New(ByVal name As String, ByVal nr As String)
            Me.Name = name
            Me.Nr = nr
        End Sub

        Public Property Name() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property Nr() As String
            Get
                Return m_nr
            End Get
            Set(ByVal value As String)
                m_nr = value
            End Set
        End Property

    End Class
End Namespace
