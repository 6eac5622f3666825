' Builds a fixed list of five payment methods in memory, with no database access. The first entry
' has an empty code and stands for the default choice.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class PayMethods
        Inherits List(Of RentaTec.Specs.PayMethod)


        Public Sub New()

            Me.Add(New RentaTec.Specs.PayMethod("", "Ingen(standard)"))
            Me.Add(New RentaTec.Specs.PayMethod("A", "Kreditt"))
            Me.Add(New RentaTec.Specs.PayMethod("C", "Kort"))
            Me.Add(New RentaTec.Specs.PayMethod("K", "Kontant"))
            Me.Add(New RentaTec.Specs.PayMethod("I", "Internt"))

        End Sub

    End Class

    Public Class PayMethod
        Private m_code As String = ""
        Private m_desc As String = ""

        Public Sub New()

        End Sub

        Public Sub New(ByVal payMethodCode As String, ByVal payMethodDesc As String)
            Me.Code = payMethodCode
            Me.Desc = payMethodDesc
        End Sub
        Public Property Code() As String
            Get
                Return m_code
            End Get
            Set(ByVal value As String)
                m_code = value
            End Set
        End Property
        Public Property Desc() As String
            Get
                Return m_desc
            End Get
            Set(ByVal value As String)
                m_desc = value
            End Set
        End Property
        ''' <summary>
        ''' Joins code and description with a space, e.g. "K Kontant". The empty-code entry gives "
        ''' Ingen(standard)", with a leading space.
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return Code + " " + Desc
            End Get
        End Property
        ''' <summary>
        ''' Returns DisplayMember, so anything that shows an entry through ToString gets the same
        ''' code-and-description text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.DisplayMember
        End Function
    End Class

End Namespace
