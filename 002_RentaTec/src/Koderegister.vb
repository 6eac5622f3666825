' Reads rows from the BKOD code table whose XTYPFB column is 'K' and turns each row into a nested
' Kode object. Both shared functions run the same query on the caller's open server connection.
' Hentkoder copies only the type and key columns, while HentBetalingsmetoder also copies the text
' column. All values are trimmed, and the reader is closed before the Using block disposes the
' command.
Imports IBM.Data.DB2.iSeries

Public Class Koderegister
    ''' <summary>
    ''' No return type is declared, so callers receive an Object holding a List(Of Kode), and Tekst
    ''' stays Nothing on every item.
    ''' </summary>
    Public Shared Function Hentkoder(server As RentaTec.Iseries.Server)
        Dim liste As New List(Of Kode)
        Dim k As Kode

        Using cmd As New IDB2Command
            ' The table name is built from two SystemSettings values. The prefixed part is wrapped
            ' in double quotes, so the dot inside it belongs to a single delimited identifier.
            cmd.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='K'"
            cmd.Connection = server.Connection


            Dim dtr As IDB2DataReader = cmd.ExecuteReader

            Do While dtr.Read
                k = New Kode
                k.Kodetype = dtr("XTYPFB").ToString.Trim
                k.Kode = dtr("XKEYFB").ToString.Trim
                liste.Add(k)
            Loop

            dtr.Close()
            dtr = Nothing

        End Using
        Return liste
    End Function
    ''' <summary>
    ''' Runs the same query as Hentkoder, but the list is typed and each item also carries the
    ''' trimmed XTXTFB text.
    ''' </summary>
    Public Shared Function HentBetalingsmetoder(server As RentaTec.Iseries.Server) As List(Of Kode)
        Dim liste As New List(Of Kode)
        Dim k As Kode

        Using cmd As New IDB2Command
            cmd.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='K'"
            cmd.Connection = server.Connection


            Dim dtr As IDB2DataReader = cmd.ExecuteReader

            Do While dtr.Read
                k = New Kode
                k.Kodetype = dtr("XTYPFB").ToString.Trim
                k.Kode = dtr("XKEYFB").ToString.Trim
                k.Tekst = dtr("XTXTFB").ToString.Trim
                liste.Add(k)
            Loop

            dtr.Close()
            dtr = Nothing

        End Using
        Return liste
    End Function
    ''' <summary>
    ''' Holds one code row; all three properties start as Nothing until the reader sets them.
    ''' </summary>
    Public Class Kode
        Private _kodetype As String
        Private _kode As String
        Private _tekst As String

        Public Property Kodetype() As String
            Get
                Return _kodetype
            End Get
            Set(ByVal value As String)
                _kodetype = value
            End Set
        End Property
        Public Property Kode() As String
            Get
                Return _kode
            End Get
            Set(ByVal value As String)
                _kode = value
            End Set
        End Property
        Public Property Tekst() As String
            Get
                Return _tekst
            End Get
            Set(ByVal value As String)
                _tekst = value
            End Set
        End Property
    End Class

End Class
