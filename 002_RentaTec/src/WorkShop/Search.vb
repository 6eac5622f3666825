' Looks up and lists workshop journals by calling stored procedures on an IBM i server through the
' connection held by the passed Server, which these methods use as is and never open or close.
' FindJournalId maps an order to a journal id through output parameters and a return code.
' JournalCreatedList and JournalCreatedSearch read result sets with the same six-column layout
' into JournalCreatedListItem rows. Each call builds and disposes its own command.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
Public Class Search

    ''' <summary>
    ''' Returns an empty string unless the procedure sets the return code to "00"; otherwise it
    ''' returns the trimmed journal parameter the procedure wrote back.
    ''' </summary>
    Public Shared Function FindJournalId(orderid As String, server As Server) As String
        Dim journalId As String = ""
        Using cmdIFS As New iDB2Command
            cmdIFS.CommandText = "call ixneRa.dtp234r(?,?,?)"
            cmdIFS.Connection = server.Connection
            Dim pOrdrenr As New iDB2Parameter("ordrenr", iDB2DbType.iDB2Char)
            pOrdrenr.Direction = ParameterDirection.InputOutput
            pOrdrenr.Value = orderid

            Dim pDagboknr As New iDB2Parameter("dagboknr", iDB2DbType.iDB2Char)
            pDagboknr.Direction = ParameterDirection.InputOutput
            pDagboknr.Value = ""

            Dim pReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            pReturkode.Direction = ParameterDirection.InputOutput
            ' Seeding with "01" means a procedure that leaves the code untouched counts as a
            ' failure, so "" is returned.
            pReturkode.Value = "01"

            cmdIFS.Parameters.Add(pOrdrenr)
            cmdIFS.Parameters.Add(pDagboknr)
            cmdIFS.Parameters.Add(pReturkode)

            Dim answer = cmdIFS.ExecuteNonQuery()

            ' Char parameters come back padded, so trimming lets "00  " still match.
            If pReturkode.Value.ToString.Trim = "00" Then
                journalId = pDagboknr.Value.ToString.Trim
            End If

        End Using
        Return journalId
    End Function

    ''' <summary>
    ''' One journal row; result columns 0 to 5 fill these properties in declaration order.
    ''' </summary>
    Public Class JournalCreatedListItem
        Public Property JournalId As String = ""
        Public Property CustomerId As String = ""
        Public Property RegNr As String = ""
        Public Property CreateDate As Date
        ''' <summary>
        ''' CDate on a time-only text gives a Date whose date part is the default, with only the
        ''' time set.
        ''' </summary>
        Public Property CreateTime As Date
        Public Property Status As String = ""
    End Class

    Public Shared Function JournalCreatedList(server As Server) As List(Of JournalCreatedListItem)
        Dim data As New List(Of JournalCreatedListItem)

        Using cmdIFS As New iDB2Command
            cmdIFS.CommandText = "call ixneRa.dtp042r"
            cmdIFS.Connection = server.Connection

            Dim rsIFS1 = cmdIFS.ExecuteReader
            Try
                Do While rsIFS1.Read
                    Dim item As New JournalCreatedListItem
                    item.JournalId = rsIFS1.Item(0).ToString.Trim
                    item.CustomerId = rsIFS1.Item(1).ToString.Trim
                    item.RegNr = rsIFS1.Item(2).ToString.Trim
                    ' CDate parses with the current culture; text it cannot parse throws
                    ' InvalidCastException and discards the rows read so far.
                    item.CreateDate = CDate(rsIFS1.Item(3).ToString.Trim)
                    item.CreateTime = CDate(rsIFS1.Item(4).ToString.Trim)
                    item.Status = rsIFS1.Item(5).ToString.Trim
                    data.Add(item)
                Loop
            Finally
                ' Closing in Finally frees the reader even when a conversion throws, before the
                ' command is disposed.
                rsIFS1.Close()
            End Try
            rsIFS1 = Nothing
        End Using
        Return data
    End Function

    Public Shared Function JournalCreatedSearch(regnr As String, kundenr As String, server As Server) As List(Of JournalCreatedListItem)
        Dim data As New List(Of JournalCreatedListItem)

        Using cmdIFS As New iDB2Command
            ' Both values are sent as char parameters in this order.
            cmdIFS.CommandText = "call ixneRa.dtp0421r(?,?)"
            cmdIFS.Connection = server.Connection

            Dim pRegnr As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
            pRegnr.Direction = ParameterDirection.InputOutput
            pRegnr.Value = regnr

            Dim pKundenr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = kundenr

            cmdIFS.Parameters.Add(pRegnr)
            cmdIFS.Parameters.Add(pKundenr)

            Dim rsIFS1 = cmdIFS.ExecuteReader
            Dim counter = 0
            Try
                Do While rsIFS1.Read
                    counter += 1
                    Dim item As New JournalCreatedListItem
                    item.JournalId = rsIFS1.Item(0).ToString.Trim
                    item.CustomerId = rsIFS1.Item(1).ToString.Trim
                    item.RegNr = rsIFS1.Item(2).ToString.Trim
                    item.CreateDate = CDate(rsIFS1.Item(3).ToString.Trim)
                    item.CreateTime = CDate(rsIFS1.Item(4).ToString.Trim)
                    item.Status = rsIFS1.Item(5).ToString.Trim
                    data.Add(item)
                Loop
                ' Unlike JournalCreatedList, no rows gives Nothing rather than an empty list, so
                ' callers must test for Nothing.
                If counter = 0 Then data = Nothing
            Finally
                rsIFS1.Close()
            End Try
            rsIFS1 = Nothing
        End Using
        Return data
    End Function


End Class
End Namespace
