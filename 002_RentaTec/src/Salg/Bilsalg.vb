' Builds pick lists and a customer data set for sold cars from the bilsalg library. Every query
' joins biler2 to bilfakt on pregfb = bregfs, so only cars that appear on an invoice row are
' counted. The three list methods narrow each other: brands first, then model names, optionally
' for one brand, then model designations filtered by brand and/or model, each returning distinct
' values in ascending order. BilsalgKunder adds the customer table and the type F filter and
' returns rows in a DataSet instead of a list. Instances hold no state, and each call creates its
' own command on the caller's connection.
Namespace Salg
Public Class Bilsalg

    ''' <summary>
    ''' Returns each distinct brand once. reader(0) is the only selected column, and a null brand
    ''' becomes "" through ToString.
    ''' </summary>
    Public Function SolgteMerker(ByVal server As RentaTec.Iseries.Server) As List(Of String)
        Dim myList As New List(Of String)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            Command.CommandText = "select distinct(merke) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by merke asc"
            Command.Connection = server.Connection

            Dim reader = Command.ExecuteReader
            While (reader.Read())
                myList.Add(reader(0).ToString())
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return myList
    End Function

    ''' <summary>
    ''' An empty merke means no brand filter. Otherwise only models of that brand with an invoice
    ''' row are returned.
    ''' </summary>
    Public Function SolgteModellkoder(ByVal server As RentaTec.Iseries.Server, Optional ByVal merke As String = "") As List(Of String)
        Dim myList As New List(Of String)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            If Not merke = "" Then
                Command.CommandText = "select distinct(modellnavn) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.biler2.merke=@merke and bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by modellnavn asc"
                Command.Parameters.AddWithValue("@merke", merke)
            Else
                Command.CommandText = "select distinct(modellnavn) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by modellnavn asc"
            End If

            Command.Connection = server.Connection

            Dim reader = Command.ExecuteReader
            While (reader.Read())
                myList.Add(reader(0).ToString())
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return myList
    End Function

    ''' <summary>
    ''' The two optional filters give four queries, one for each combination of empty and non-empty
    ''' merke and modellkode. modellkode is compared with the modellnavn column, so it takes a value
    ''' like those returned by SolgteModellkoder.
    ''' </summary>
    Public Function SolgteModellbetegnelser(ByVal server As RentaTec.Iseries.Server, Optional ByVal merke As String = "", Optional ByVal modellkode As String = "") As List(Of String)
        Dim myList As New List(Of String)

        Using Command = New IBM.Data.DB2.iSeries.iDB2Command
            If Not merke = "" Then
                If Not modellkode = "" Then
                    Command.CommandText = "select distinct(bmdtfs) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.biler2.merke=@merke and bilsalg.biler2.modellnavn=@modellkode and bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by bmdtfs asc"
                    Command.Parameters.AddWithValue("@merke", merke)
                    Command.Parameters.AddWithValue("@modellkode", modellkode)
                Else
                    Command.CommandText = "select distinct(bmdtfs) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.biler2.merke=@merke and bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by bmdtfs asc"
                    Command.Parameters.AddWithValue("@merke", merke)
                End If
            Else
                If Not modellkode = "" Then
                    Command.CommandText = "select distinct(bmdtfs) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.biler2.modellnavn=@modellkode and bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by bmdtfs asc"
                    Command.Parameters.AddWithValue("@modellkode", modellkode)
                Else
                    Command.CommandText = "select distinct(bmdtfs) from bilsalg.biler2, bilsalg.bilfakt where bilsalg.bilfakt.pregfb = bilsalg.biler2.bregfs order by bmdtfs asc"
                End If
            End If

            Command.Connection = server.Connection

            Dim reader = Command.ExecuteReader
            While (reader.Read())
                myList.Add(reader(0).ToString())
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return myList
    End Function

    ''' <summary>
    ''' Returns the buyers of invoiced cars (ptypfb 'F') in a DataSet filled by the adapter.
    ''' Any combination of merke, modellkode and modellbet is supported.
    ''' </summary>
    Public Function BilsalgKunder(ByVal server As RentaTec.Iseries.Server, Optional ByVal merke As String = "", Optional ByVal modellkode As String = "", Optional ByVal modellbet As String = "") As DataSet
        Dim RetDs As New DataSet
        ' The query ends in "where" with nothing after it, so a branch below has to append the
        ' conditions. The eight branches cover every combination of the three filters, so exactly
        ' one of them always does.
        Dim sql As String = "select rktofr, rnvnfr, rad1fr, rpnrfr, rpstfr, rtl3fr, ztxtfr, bregfs, bmrkfs, bmdkfs, bmdtfs, merke, modellnavn from bilsalg.kunder,bilsalg.bilfakt, bilsalg.biler2 where"

        ' The conditions exclude each other, so at most one where clause is appended.
        If merke = "" And modellkode = "" And modellbet = "" Then
            sql = sql & " bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        ' In VB, = binds tighter than Not and Not binds tighter than And, so this reads (merke <>
        ' "") And (modellkode = "") And (modellbet = ""). And evaluates every operand, which makes
        ' no difference for plain comparisons.
        If Not merke = "" And modellkode = "" And modellbet = "" Then
            sql = sql & " bilsalg.biler2.merke = @merke and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If Not merke = "" And Not modellkode = "" And modellbet = "" Then
            sql = sql & " bilsalg.biler2.merke = @merke and bilsalg.biler2.modellnavn=@modellkode and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If Not merke = "" And Not modellkode = "" And Not modellbet = "" Then
            sql = sql & " bilsalg.biler2.merke = @merke and bilsalg.biler2.modellnavn=@modellkode and bilsalg.biler2.bmdtfs=@modellbet and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If merke = "" And Not modellkode = "" And modellbet = "" Then
            sql = sql & " bilsalg.biler2.modellnavn=@modellkode and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If merke = "" And modellkode = "" And Not modellbet = "" Then
            sql = sql & " bilsalg.biler2.bmdtfs=@modellbet and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If merke = "" And Not modellkode = "" And Not modellbet = "" Then
            sql = sql & " bilsalg.biler2.modellnavn=@modellkode and bilsalg.biler2.bmdtfs=@modellbet and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        If Not merke = "" And modellkode = "" And Not modellbet = "" Then
            sql = sql & " bilsalg.biler2.merke = @merke and bilsalg.biler2.bmdtfs=@modellbet and bilsalg.bilfakt.pregfb=bilsalg.biler2.bregfs and bilsalg.kunder.rktofr=bilsalg.bilfakt.pknrfb and bilsalg.bilfakt.ptypfb='F'"
        End If
        ' There is no distinct, so a customer appears once for each matching invoice row and car
        ' row pair, sorted by rnvnfr.
        sql = sql & " order by rnvnfr asc"

        ' If the connection is closed, the adapter opens it for Fill and closes it again. Fill
        ' adds one table of results to RetDs.
        Dim da As New IBM.Data.DB2.iSeries.iDB2DataAdapter(sql, server.Connection)
        ' Parameters are added only for the placeholders that the chosen branch put into the SQL,
        ' so every added parameter has a marker to bind to.
        If sql.Contains("@merke") Then da.SelectCommand.Parameters.AddWithValue("@merke", merke)
        If sql.Contains("@modellkode") Then da.SelectCommand.Parameters.AddWithValue("@modellkode", modellkode)
        If sql.Contains("@modellbet") Then da.SelectCommand.Parameters.AddWithValue("@modellbet", modellbet)
        da.Fill(RetDs)
        Return RetDs
    End Function

End Class
End Namespace
