' JournalList loads workshop journals for a period in its constructor. It calls dtp030r with the
' from and to values and maps the first seven returned columns into JournalListItem objects as
' trimmed strings. The nested JournalListItem is a plain holder. The list is filled once when it
' is created and has no reload method.
Namespace WorkShop
''' <summary>
''' Data henter
''' </summary>
''' <remarks></remarks>
Public Class JournalList
    Inherits List(Of JournalListItem)

    ''' <summary>
    ''' Laster journaler for gitt periode
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal fromDate As String, ByVal toDate As String, ByVal server As Iseries.Server)
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            ' The two ? markers bind in the order the parameters are added: fradato, then tildato.
            cmd.CommandText = "call ixneRa.dtp030r(?,?)"

            Dim fradato As IBM.Data.DB2.iSeries.iDB2Parameter
            fradato = New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            fradato.Direction = ParameterDirection.InputOutput
            ' The dates are passed as the caller's strings, with no conversion, so they must
            ' already be in the procedure's format.
            fradato.Value = fromDate

            Dim tildato As IBM.Data.DB2.iSeries.iDB2Parameter
            tildato = New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            tildato.Direction = ParameterDirection.InputOutput
            tildato.Value = toDate

            cmd.Parameters.Add(fradato)
            cmd.Parameters.Add(tildato)

            Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            While rdr.Read()
                Dim jItem As New JournalListItem

                With jItem
                    ' Columns 0 to 6 hold the journal id, customer id, registration number,
                    ' in-date, in-time, order number and status, in that order.
                    .Journalid = rdr.Item(0).ToString.Trim
                    .Custid = rdr.Item(1).ToString.Trim
                    .Licensenr = rdr.Item(2).ToString.Trim

                    .Indate = rdr.Item(3).ToString.Trim
                    .Intime = rdr.Item(4).ToString.Trim
                    .Ordernr = rdr.Item(5).ToString.Trim
                    .Ostatus = rdr.Item(6).ToString.Trim
                End With

                Me.Add(jItem)

            End While
            ' The reader is closed before Using disposes the command.
            rdr.Close()
            rdr = Nothing

        End Using
    End Sub

    ''' <summary>
    ''' The class is nested inside JournalList, so outside code names it
    ''' JournalList.JournalListItem. Every value is a string, dates and times included.
    ''' </summary>
    Public Class JournalListItem
        Public Sub New()

        End Sub

        Private m_journalid As String
        Private m_ordernr As String
        Private m_custid As String
        Private m_licensenr As String
        Private m_indate As String
        Private m_intime As String
        Private m_ostatus As String

        Public Property Journalid() As String
            Get
                Return m_journalid
            End Get
            Set(ByVal value As String)
                m_journalid = value
            End Set
        End Property

        Public Property Ordernr() As String
            Get
                Return m_ordernr
            End Get
            Set(ByVal value As String)
                m_ordernr = value
            End Set
        End Property

        Public Property Custid() As String
            Get
                Return m_custid
            End Get
            Set(ByVal value As String)
                m_custid = value
            End Set
        End Property

        Public Property Licensenr() As String
            Get
                Return m_licensenr
            End Get
            Set(ByVal value As String)
                m_licensenr = value
            End Set
        End Property

        Public Property Indate() As String
            Get
                Return m_indate
            End Get
            Set(ByVal value As String)
                m_indate = value
            End Set
        End Property

        Public Property Intime() As String
            Get
                Return m_intime
            End Get
            Set(ByVal value As String)
                m_intime = value
            End Set
        End Property

        Public Property Ostatus() As String
            Get
                Return m_ostatus
            End Get
            Set(ByVal value As String)
                m_ostatus = value
            End Set
        End Property

    End Class


End Class
End Namespace
