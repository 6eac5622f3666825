Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Verkstedordre
''' <summary>
''' Declared in the Verkstedordre namespace, not WorkShop, so callers need that import even though
''' the file sits with the WorkShop classes.
''' </summary>
Public Class VerkstedordreHeading

    ''' <summary>
    ''' Reads workshop order journals and offer history for one registration number from two DB2 for
    ''' i tables in the library named by SystemSettings.Sql_Dagv_Lib. Each shared Hent method runs
    ''' one parameterised select on the connection of the Server it is given. It reads every row
    ''' into a new object of its own class and returns the list, so the classes keep no state
    ''' between calls. Nothing here opens, closes or disposes that connection, so the caller must
    ''' pass a Server whose connection is ready to use.
    ''' </summary>
    Private m_dagboknr As String
    Private m_kundenr As String
    Private m_regnr As String
    Private m_selgernr As String
    Private m_opprettetdato As String
    Private m_inndato As String
    Private m_ordrenr As String

    Public Property Dagboknr() As String
        Get
            Return m_dagboknr
        End Get
        Set(ByVal value As String)
            m_dagboknr = value
        End Set
    End Property
    Public Property Kundenr() As String
        Get
            Return m_kundenr
        End Get
        Set(ByVal value As String)
            m_kundenr = value
        End Set
    End Property
    Public Property Regnr() As String
        Get
            Return m_regnr
        End Get
        Set(ByVal value As String)
            m_regnr = value
        End Set
    End Property
    Public Property Selgernr() As String
        Get
            Return m_selgernr
        End Get
        Set(ByVal value As String)
            m_selgernr = value
        End Set
    End Property
    Public Property Opprettetdato() As String
        Get
            Return m_opprettetdato
        End Get
        Set(ByVal value As String)
            m_opprettetdato = value
        End Set
    End Property
    Public Property Inndato() As String
        Get
            Return m_inndato
        End Get
        Set(ByVal value As String)
            m_inndato = value
        End Set
    End Property
    Public Property Ordrenr() As String
        Get
            Return m_ordrenr
        End Get
        Set(ByVal value As String)
            m_ordrenr = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the DSIT001 journals of regnr that have an order, newest TSD1FS first, as
    ''' HentTilbudHistorikkRegnr does for the offers in DSIT002. No match gives an empty list.
    ''' </summary>
    Public Shared Function HentOrdreliste(regnr As String, server As Server) As List(Of VerkstedordreHeading)
        Dim orderL As New List(Of VerkstedordreHeading)
        Using objCmd As New iDB2Command
            objCmd.Connection = server.Connection
            ' Only the library name is concatenated into the SQL, while regnr is bound through the
            ' ? marker. The TON2FS <> 0 filter keeps only journals with a non-zero order number;
            ' HentTilbudHistorikkRegnr has no such filter. Rows that share a TSD1FS value come
            ' back in no defined order.
            objCmd.CommandText = "select TDNRFS,TKNRFS,TREGFS,TSN1FS,TSD1FS,TSD3FS,TON2FS from " & SystemSettings.Sql_Dagv_Lib & _
                ".DSIT001 where TREGFS=? and TON2FS <> 0 order by TSD1FS desc"
            ' No DB type is set on this parameter, unlike the explicit VarChar parameter in
            ' HentTilbudHistorikkRegnr.
            objCmd.Parameters.Add(New iDB2Parameter("regnr", regnr))
            Dim ds As iDB2DataReader = objCmd.ExecuteReader
            While ds.Read
                ' The initializer fills all seven properties from the seven selected columns by
                ' column name, so a column added to the select also needs a property and an
                ' assignment here.
                orderL.Add(New VerkstedordreHeading With {.Dagboknr = ds("TDNRFS").ToString.Trim, .Kundenr = ds("TKNRFS").ToString.Trim,
                    .Regnr = ds("TREGFS").ToString.Trim, .Selgernr = ds("TSN1FS").ToString.Trim, .Opprettetdato = ds("TSD1FS").ToString.Trim,
                    .Inndato = ds("TSD3FS").ToString.Trim, .Ordrenr = ds("TON2FS").ToString.Trim})
            End While
            ' Closing the reader releases the result set before the Using block disposes the
            ' command; the connection itself is not closed here.
            ds.Close()
        End Using
        Return orderL

    End Function
End Class
''' <summary>
''' Offer history row read from DSIT002 by HentTilbudHistorikkRegnr; every value is a trimmed
''' string.
''' </summary>
Public Class Tilbud
    Private m_tilbudnr As String
    Private m_regnr As String
    Private m_kundenr As String
    Private m_lagetDato As String
    Private m_selgernr As String
    Private m_ordrenr As String

    Public Property TilbudNr() As String
        Get
            Return m_tilbudnr
        End Get
        Set(ByVal value As String)
            m_tilbudnr = value
        End Set
    End Property
    Public Property Regnr() As String
        Get
            Return m_regnr
        End Get
        Set(ByVal value As String)
            m_regnr = value
        End Set
    End Property
    Public Property Kundenr() As String
        Get
            Return m_kundenr
        End Get
        Set(ByVal value As String)
            m_kundenr = value
        End Set
    End Property
    Public Property LagetDato() As String
        Get
            Return m_lagetDato
        End Get
        Set(ByVal value As String)
            m_lagetDato = value
        End Set
    End Property
    Public Property Selgernr() As String
        Get
            Return m_selgernr
        End Get
        Set(ByVal value As String)
            m_selgernr = value
        End Set
    End Property
    Public Property Ordrenr() As String
        Get
            Return m_ordrenr
        End Get
        Set(ByVal value As String)
            m_ordrenr = value
        End Set
    End Property
    ''' <summary>
    ''' Returns every DSIT002 row whose TREGFS equals regnr, newest TSD1FS first. No match gives an
    ''' empty list, never Nothing.
    ''' </summary>
    Public Shared Function HentTilbudHistorikkRegnr(ByVal regnr As String, ByVal server As Server) As List(Of Tilbud)
        Dim tilbudL As New List(Of Tilbud)
        ' Only the library comes from settings and the table name DSIT002 is fixed, while
        ' HentOrdreliste reads DSIT001 from the same library.
        Dim libpath As String = SystemSettings.Sql_Dagv_Lib & ".DSIT002"

        Using objCmd As New iDB2Command
            objCmd.Connection = server.Connection
            ' The reader below looks columns up by these aliases, so renaming an alias means
            ' changing the matching ds(...) call. TSD3FS is not selected, so Tilbud has no in-date
            ' value. Rows whose TON2FS is zero are included.
            objCmd.CommandText = "select TDNRFS dagboknr,TKNRFS kundenr,TREGFS regnr,TSN1FS selgernr," & _
                "TSD1FS lagetdato, TON2FS tilbudnr from " & libpath & " where " & _
                " TREGFS=? order by TSD1FS desc"
            ' The parameter is typed VarChar and marked Input before its value is set, and it
            ' binds to the single ? marker.
            Dim regnr_p As New iDB2Parameter("regnr", iDB2DbType.iDB2VarChar)
            regnr_p.Direction = ParameterDirection.Input
            regnr_p.Value = regnr
            objCmd.Parameters.Add(regnr_p)
            Dim ds As iDB2DataReader = objCmd.ExecuteReader
            While ds.Read
                Dim tilbud As New Tilbud
                With tilbud
                    ' DBNull.ToString returns an empty string, so a null column becomes "" instead
                    ' of throwing. Trim strips the padding of fixed-length columns.
                    .Ordrenr = ds("tilbudnr").ToString.Trim
                    ' The mapping crosses names: TilbudNr receives the dagboknr alias (TDNRFS),
                    ' and Ordrenr, set just above, receives tilbudnr (TON2FS). A row with TDNRFS 5
                    ' and TON2FS 0 gives TilbudNr "5" and Ordrenr "0".
                    .TilbudNr = ds("dagboknr").ToString.Trim
                    .Kundenr = ds("kundenr").ToString.Trim
                    .Regnr = ds("regnr").ToString.Trim
                    .Selgernr = ds("selgernr").ToString.Trim
                    .LagetDato = ds("lagetdato").ToString.Trim
                End With
                tilbudL.Add(tilbud)
            End While
            ds.Close()
            ' Setting the local to Nothing after Close only drops this reference, because the
            ' reader is not used again.
            ds = Nothing
        End Using

        Return tilbudL
    End Function
End Class
End Namespace
