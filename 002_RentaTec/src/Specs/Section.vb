' Loads sections from the stored procedure ixneRa.dtp014r. The list always starts with a "Ikke
' valgt" section that has an empty code, followed by one section per row. Each section takes its
' code from column 0 and its description from column 1, both trimmed. DisplayMember joins code and
' description for display, and ValueMember exposes the code alone.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports IBM.Data.DB2.iSeries
Namespace Specs
    Public Class Sections
        Inherits List(Of RentaTec.Specs.Section)
        Public Sub New(ByVal server As RentaTec.Iseries.Server)

            Using cm As New iDB2Command
                cm.Connection = server.Connection
                cm.CommandText = "call ixneRa.dtp014r"


                Dim rd As iDB2DataReader = cm.ExecuteReader()

                ' Added after the reader opens but before the first Read, so it still lands at
                ' index 0. If ExecuteReader throws, the list stays empty.
                Add(New Section("", "Ikke valgt"))

                Do While rd.Read = True

                    Dim sect As Section
                    sect = New Section(rd(0).ToString().Trim(), rd(1).ToString().Trim())
                    Me.Add(sect)
                Loop

                rd.Close()
                rd = Nothing
            End Using
        End Sub
    End Class
    Public Class Section
        Private m_Code As String = ""
        Private m_Desc As String = ""

        Public Sub New()

        End Sub

        Public Sub New(ByVal sectioncode As String, ByVal sectiondesc As String)
            m_Code = sectioncode
            m_Desc = sectiondesc
        End Sub
        Public Property Code() As String
            Get
                Return m_Code
            End Get
            Set(ByVal value As String)
                m_Code = value
            End Set
        End Property
        Public Property Desc() As String
            Get
                Return m_Desc
            End Get
            Set(ByVal value As String)
                m_Desc = value
            End Set
        End Property
        ''' <summary>
        ''' Example: code "10" with description "Verksted" gives "10 - Verksted", and the
        ''' placeholder gives " - Ikke valgt". ToString returns the same text.
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return Code + " - " + Desc
            End Get
        End Property
        Public ReadOnly Property ValueMember() As String
            Get
                Return Code
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Me.DisplayMember
        End Function
    End Class
End Namespace
