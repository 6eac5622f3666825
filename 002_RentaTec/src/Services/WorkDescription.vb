' Holds code and text pairs and fills a WorkDescriptionList through one of two constructors. The
' server-only constructor calls ixneRa.dtp015r, the same procedure ServiceList uses, then appends
' three fixed entries. The other constructor calls ixneRa.dtp016r with a journal number and an
' optional offer value. Each constructor adds one WorkDescription per row from the first two
' columns.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Services
    Public Class WorkDescription

        Private m_code As String

        Public Property Code() As String
            Get
                Return m_code
            End Get
            Set(ByVal value As String)
                m_code = value
            End Set
        End Property

        Private m_text As String

        Public Property Text() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                m_text = value
            End Set
        End Property

        Public Sub New()

        End Sub

        Public Sub New(WorkCode As String, WorkText As String)
            m_code = WorkCode
            m_text = WorkText
        End Sub


        Public ReadOnly Property DisplayMember() As String
            Get
                Return m_text
            End Get
        End Property


    End Class
    Public Class WorkDescriptionList : Inherits List(Of WorkDescription)
        Public Sub New(server As Server)
            Using c As New iDB2Command
                c.CommandText = "call ixneRa.dtp015r"
                c.Connection = server.Connection
                Dim r As iDB2DataReader
                r = c.ExecuteReader

                While r.Read
                    Me.Add(New WorkDescription(r(0).ToString.Trim, r(1).ToString.Trim))
                End While
                r.Close()
                With Me
                    ' The fixed entries follow the procedure rows and all use code "0", so codes
                    ' in this list are not unique.
                    .Add(New WorkDescription("0", "Oljeskift motor"))
                    .Add(New WorkDescription("0", "Skift oljefilter"))
                    .Add(New WorkDescription("0", "Skift luftfilter"))
                End With

            End Using

        End Sub

        Public Sub New(journalId As String, server As RentaTec.Iseries.Server, Optional offerPar As String = "")

            Try
                Using c As New iDB2Command
                    ' The two ? markers are positional, so the parameters must be added in this
                    ' order: journal number first, then offer.
                    c.CommandText = "call ixneRa.dtp016r(?,?)"
                    c.Connection = server.Connection
                    Dim p As iDB2Parameter
                    p = New iDB2Parameter("dagboknr", iDB2DbType.iDB2Decimal)
                    ' A non-numeric journalId makes CLng throw, and the Catch below rethrows it.
                    p.Value = CLng(journalId)
                    p.Direction = ParameterDirection.InputOutput
                    c.Parameters.Add(p)

                    Dim o As iDB2Parameter
                    o = New iDB2Parameter("tilbud", iDB2DbType.iDB2Decimal)
                    o.Direction = ParameterDirection.InputOutput
                    ' An empty or Nothing offerPar is sent as DBNull.
                    o.Value = If(String.IsNullOrEmpty(offerPar), CObj(DBNull.Value), offerPar)
                    c.Parameters.Add(o)

                    Dim r As iDB2DataReader
                    r = c.ExecuteReader
                    While r.Read
                        ' Unlike the other constructor, values are not trimmed here.
                        Me.Add(New WorkDescription(r(0).ToString, r(1).ToString))
                    End While
                    r.Close()
                    r = Nothing
                End Using
            Catch ex As Exception
                ' Rethrows as a plain Exception whose message is the original's full text,
                ' including its stack trace. The original type is not kept and is not set as
                ' InnerException.
                Throw New Exception(ex.ToString)
            End Try

        End Sub

    End Class
End Namespace
