' Runs a part search through one of two stored procedures and collects the hits into the search
' object itself, which is a List of PartSearchResultItem. The constructor picks ixneRa.dlp0041r
' for number searches or ixneRa.dlp0031r for text searches and passes the search string and brand
' code. It then maps eight result columns by position into each item. A row that fails to map is
' dropped instead of ending the search.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace WorkShop.Parts
Public Class PartSearch
    Inherits List(Of PartSearchResultItem)
    Public Sub New(searchtype As PartSearchType, searchparam As String, brandcode As String, server As Server)
        Me.Clear()
        Dim dtst As iDB2DataReader
        Using sqlcmd As New iDB2Command
            With sqlcmd
                .Connection = server.Connection
                ' CommandTimeout is given in seconds, so a search may run for up to 500 seconds
                ' before the provider stops waiting.
                .CommandTimeout = 500

                Select Case searchtype
                    Case PartSearchType.Number
                        .CommandText = "call ixneRa.dlp0041r(?,?)"
                        Dim psearchstring As New iDB2Parameter("searchstr", iDB2DbType.iDB2NChar)
                        psearchstring.Direction = ParameterDirection.InputOutput
                        psearchstring.Value = searchparam
                        Dim pbrandcode As New iDB2Parameter("brandcode", iDB2DbType.iDB2NChar)
                        pbrandcode.Direction = ParameterDirection.InputOutput
                        pbrandcode.Value = brandcode

                        .Parameters.Add(psearchstring)
                        .Parameters.Add(pbrandcode)

                    Case PartSearchType.Text
                        .CommandText = "call ixneRa.dlp0031r(?,?)"
                        Dim psearchstring As New iDB2Parameter("searchstr", iDB2DbType.iDB2NChar)
                        psearchstring.Direction = ParameterDirection.InputOutput
                        ' Text searches get a leading "%" added to the search string, while number
                        ' searches pass it unchanged. Example: "filter" is sent as "%filter".
                        psearchstring.Value = "%" & searchparam
                        Dim pbrandcode As New iDB2Parameter("brandcode", iDB2DbType.iDB2NChar)
                        pbrandcode.Direction = ParameterDirection.InputOutput
                        pbrandcode.Value = brandcode

                        .Parameters.Add(psearchstring)
                        .Parameters.Add(pbrandcode)
                End Select
            End With

            dtst = sqlcmd.ExecuteReader
            Try
                Dim partid As String = ""
                Dim lastgoodpart As String = ""

                While dtst.Read
                    Dim item As New PartSearchResultItem

                    With item
                        Try
                            ' Columns are read by index 0 to 7. The procedures' result order must
                            ' therefore stay PartNr, PartText, PartPrice, PartBrandCode,
                            ' PartAmount, PartLagernr, PartGroup, Lokalisering.
                            .PartNr = dtst(0).ToString.Trim
                            partid = .PartNr
                            .PartText = dtst(1).ToString.Trim
                            .PartPrice = dtst(2).ToString.Trim
                            .PartBrandCode = dtst(3).ToString.Trim
                            .PartAmount = dtst(4).ToString.Trim
                            .PartLagernr = dtst(5).ToString.Trim
                            ' Pads a one-character PartLagernr to two characters, so "5" becomes
                            ' "05". Empty and longer values stay as they are.
                            If .PartLagernr.Length = 1 Then
                                .PartLagernr = "0" & .PartLagernr
                            End If
                            .PartGroup = dtst(6).ToString.Trim
                            .Lokalisering = dtst(7).ToString.Trim
                            lastgoodpart = .PartNr
                        Catch ex As Exception
                            item = Nothing
                        End Try
                    End With

                    If Not item Is Nothing Then Me.Add(item)
                End While

            Finally
                ' The reader is closed even if Read itself throws, and that exception still
                ' propagates out of the constructor.
                dtst.Close()
                dtst = Nothing
            End Try
        End Using
    End Sub

End Class

''' <summary>
''' One search hit, with every value kept as a trimmed string exactly as the procedure returned it.
''' </summary>
Public Class PartSearchResultItem
    Private _partnr As String
    Private _parttext As String
    Private _partprice As String
    Private _partbrandcode As String
    Private _partamount As String
    Private _partlagernr As String
    Private _partgroup As String
    ''' <summary>
    ''' PartSearch never assigns PartLagerPlass, so it stays Nothing on search results.
    ''' </summary>
    Public PartLagerPlass As String
    ''' <summary>
    ''' Lokalisering starts as an empty string, and PartSearch overwrites it with column 7.
    ''' </summary>
    Public Lokalisering As String = ""


    Public Property PartNr As String
        Get
            Return _partnr
        End Get
        Set(value As String)
            _partnr = value
        End Set
    End Property

    Public Property PartText As String
        Get
            Return _parttext
        End Get
        Set(value As String)
            _parttext = value
        End Set
    End Property

    Public Property PartPrice As String
        Get
            Return _partprice
        End Get
        Set(value As String)
            _partprice = value
        End Set
    End Property

    Public Property PartBrandCode As String
        Get
            Return _partbrandcode
        End Get
        Set(value As String)
            _partbrandcode = value
        End Set
    End Property

    Public Property PartAmount As String
        Get
            Return _partamount
        End Get
        Set(value As String)
            _partamount = value
        End Set
    End Property

    Public Property PartLagernr As String
        Get
            Return _partlagernr
        End Get
        Set(value As String)
            _partlagernr = value
        End Set
    End Property

    Public Property PartGroup As String
        Get
            Return _partgroup
        End Get
        Set(value As String)
            _partgroup = value
        End Set
    End Property

End Class

End Namespace
