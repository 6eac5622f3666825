' Prints a landscape stock list of items and their warehouse rows as a PrintDocument. BeginPrint
' opens a connection from the three server properties, builds a query filtered by the optional
' brand, minimum and maximum stock, and leaves the reader open. Each PrintPage call draws a header
' band and up to 50 item rows while adding to the cost and sale-price totals, then one extra page
' prints those totals. EndPrint disposes the fonts, reader, command and connection. The properties
' must be set before printing, and BeginPrint resets the paging state so the same instance can
' print again.
Imports System.Drawing
Imports System.Drawing.Printing
Imports IBM.Data.DB2.iSeries

Namespace Inventory
Public Class BeholdningslisteVarer
    Inherits PrintDocument


    ''' <summary>
    ''' These three are used only in BeginPrint to build the connection string.
    ''' </summary>
    Public Property ServerBrukernavn As String
    Public Property ServerPassord As String
    Public Property ServerAdresse As String
    ''' <summary>
    ''' Both are text, and an empty string means that limit is not applied.
    ''' </summary>
    Public Property MinBeholdning As String
    Public Property MaksBeholdning As String

    Public Property Merke As String
    Public Property LeverandorNr As String

    ''' <summary>
    ''' The command, reader and connection are created in BeginPrint, kept open while pages print
    ''' and released in EndPrint.
    ''' </summary>
    Private cmd As iDB2Command
    Private rdr As iDB2DataReader
    Private server As iDB2Connection
    Private linjeFont As Font
    Private overskriftFont As Font
    Private kolonneFont As Font

    ''' <summary>
    ''' Rows printed on the current page. It is reset to 0 when a page fills and more rows follow, so a nonzero value
    ''' when a page starts means the previous page ran out of rows, and that page gets the totals
    ''' instead of rows.
    ''' </summary>
    Private teller As Integer = 0

    ''' <summary>
    ''' True when the reader already holds an unprinted row, read to check whether a full page was the last.
    ''' </summary>
    Private harNesteRad As Boolean = False
    ' Value at cost and at sale price of the rows printed so far.
    Private kostVerdi, utsalgVerdi As Decimal

    ''' <summary>
    ''' Returns the x at which the string must start so that it ends at locationEndPoint; for
    ''' example, an end point of 550 and a width of 60 give 490.
    ''' </summary>
    Private Function HentRightAlign(str As String, f As Font, locationEndPoint As Integer, g As Graphics) As Integer
        Dim length As SizeF = g.MeasureString(str, f)
        Return CInt(locationEndPoint - length.Width)
    End Function
    ''' <summary>
    ''' Returns the start plus half the measured width; for example, a start of 850 and a width of
    ''' 80 give 890.
    ''' </summary>
    Private Function HentCenterAlign(str As String, f As Font, locationStartPoint As Integer, g As Graphics) As Integer
        Dim length As SizeF = g.MeasureString(str, f)
        Return locationStartPoint + CInt(length.Width / 2)
    End Function
    Public Sub New()

        ' Set once here, so every page of every run prints in landscape, which leaves room for
        ' columns out to x 1050.
        Me.DefaultPageSettings.Landscape = True

    End Sub

    Private Sub _BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles MyBase.BeginPrint
        ' Cleared on each run so a second Print starts with no pending row and zero totals.
        teller = 0
        harNesteRad = False
        kostVerdi = 0
        utsalgVerdi = 0
        'Sett p' font og brush
        overskriftFont = New Font("Arial", 12, FontStyle.Bold)
        kolonneFont = New Font("Arial", 9, FontStyle.Bold)
        linjeFont = New Font("Arial", 8)


        ' Appends each table name and a closing double quote to LibPath.
        Dim vareLib As String = SystemSettings.LibPath + ".VARE"""
        Dim lagerLib As String = SystemSettings.LibPath + ".LAGER"""

        'Koble til database
        server = New iDB2Connection("DataSource=" & ServerAdresse & ";UserID=" & ServerBrukernavn & ";Password=" & ServerPassord & ";datacompression=True;Connection Timeout=60;EnablePreFetch=true;")
        server.Open()
        Try

            ' The right join keeps item rows, but the WHERE test on lkodfv is unknown for the null
            ' columns of an item with no warehouse row, so such items drop out.
            Dim sql As String = "select lvnrfv varenr,vtxtff tekst,llplfv lokalisering,lbehfv beholdning, vvspff veilpris," _
                           + "lkstfv kostpris,vsprff utsalgspris,lprgfv progkode,lsodfv sisttelledato from " + lagerLib + " right join " + vareLib _
                           + " on vvnrff=lvnrfv and "

            ' The brand filter is part of the join condition, not the WHERE clause. Its ? comes
            ' before the maximum stock's.
            If Me.Merke <> "" Then
                sql += "vmrkff = ? and "
            End If
            ' Items whose vkodff is 'U' fail the join condition.
            sql += "vkodff <> 'U' "
            'Bestem knad f.eks om vi banner behold < 0 / mer enn ett visst antall linjer
            sql += "where "

            ' MinBeholdning is compared as a number and put into the text as a literal. "5" adds
            ' "(lbehfv > 5 or lbehfv = 5)", while "0" or a negative value adds no lower limit.
            If MinBeholdning <> "" AndAlso MinBeholdning > 0 Then
                sql += "(lbehfv > " & CType(MinBeholdning, Decimal) & " or lbehfv = " & CType(MinBeholdning, Decimal) & ") and "
            End If
            ' Keeps rows with stock at or below MaksBeholdning.
            If MaksBeholdning <> "" Then
                sql += "lbehfv <= ? and "
            End If
            sql += "lkodfv <> 'U' "
            ' Rows come out in vsorff order, and pages follow that order because the reader is
            ' consumed sequentially.
            sql += "order by vsorff asc"


            cmd = New iDB2Command
            cmd.Connection = server
            cmd.CommandText = sql
            ' Each must match the condition that added "vmrkff = ?" or "lbehfv <= ?" above, so the
            ' number of parameters equals the number of placeholders.
            If Me.Merke <> "" Then
                cmd.Parameters.AddWithValue("merke", Merke)
            End If
            If MaksBeholdning <> "" Then
                cmd.Parameters.AddWithValue("maksbeholdning", CType(MaksBeholdning, Decimal))
            End If
            ' The reader is still open when BeginPrint returns; PrintPage reads from it page by
            ' page.
            rdr = cmd.ExecuteReader()
        Catch
            ' Releases the command and connection created so far so no connection stays open, then
            ' rethrows to the caller.
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            cmd = Nothing
            server.Close()
            server.Dispose()
            server = Nothing
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Assumes BeginPrint succeeded, since every object it disposes was created there.
    ''' </summary>
    Private Sub _EndPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles MyBase.EndPrint
        'Nullstill font
        overskriftFont.Dispose()
        overskriftFont = Nothing

        kolonneFont.Dispose()
        kolonneFont = Nothing

        linjeFont.Dispose()
        linjeFont = Nothing

        rdr.Close()
        rdr = Nothing
        cmd.Dispose()
        cmd = Nothing

        server.Close()
        server.Dispose()
        server = Nothing
    End Sub
    Private Sub _PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyBase.PrintPage

        Dim graphics As Graphics = e.Graphics
        Dim doc_navn As String

        doc_navn = "Beholdningsliste for lager pr. " & DateTime.Now.ToShortDateString

        graphics.DrawString(doc_navn, overskriftFont, Brushes.Black, New PointF(0, 0))

        ' Totals page, reached only after the last rows were printed.
        If teller > 0 Then
            'Skriv ut selekterte/utskrevet varers verdi
            e.Graphics.DrawString("Selekterte/utskrevede varers verdi etter kostpris:" + vbTab + kostVerdi.ToString("0.00") + vbTab + "Ekskl. mva.", kolonneFont, Brushes.Black, New Point(0, 50))

            ' HasMorePages is left unset on this branch, so the run ends with the totals page.
            e.Graphics.DrawString("Selekterte/utskrevede varers verdi etter utsalgspris:" + vbTab + utsalgVerdi.ToString("0.00") + vbTab + "Ekskl. mva.", kolonneFont, Brushes.Black, New Point(0, 80))

        Else
            ' These are the column x positions. Numeric columns are right-aligned to the x of the
            ' column that follows, so their text ends where that column begins.
            Dim location1 As PointF = New PointF(0, 30)
            Dim location2 As PointF = New PointF(150, 30)
            Dim location3 As PointF = New PointF(350, 30)
            Dim location4 As PointF = New PointF(450, 30)
            Dim location5 As PointF = New PointF(550, 30)
            Dim location6 As PointF = New PointF(650, 30)
            Dim location7 As PointF = New PointF(750, 30)
            Dim location8 As PointF = New PointF(850, 30)
            Dim location9 As PointF = New PointF(950, 30)

            'F0rste kasse
            Dim r As Rectangle = Nothing
            ' Each box's width equals the gap to the next column, so the boxes form one continuous
            ' header band.
            r.Size = New Size(150, 20)
            r.Location = New Point(0, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r)
            e.Graphics.DrawRectangle(Pens.White, r)

            'Andre kasse
            Dim r2 As Rectangle = Nothing
            r2.Size = New Size(200, 20)
            r2.Location = New Point(150, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r2)
            e.Graphics.DrawRectangle(Pens.White, r2)

            'Tredje
            Dim r3 As Rectangle = Nothing
            r3.Size = New Size(100, 20)
            r3.Location = New Point(350, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r3)
            e.Graphics.DrawRectangle(Pens.White, r3)


            'Fjerde
            Dim r4 As Rectangle = Nothing
            r4.Size = New Size(100, 20)
            r4.Location = New Point(450, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r4)
            e.Graphics.DrawRectangle(Pens.White, r4)

            'Femte
            Dim r5 As Rectangle = Nothing
            r5.Size = New Size(100, 20)
            r5.Location = New Point(550, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r5)
            e.Graphics.DrawRectangle(Pens.White, r5)

            'Sjette kasse
            Dim r6 As Rectangle = Nothing
            r6.Size = New Size(100, 20)
            r6.Location = New Point(650, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r6)
            e.Graphics.DrawRectangle(Pens.White, r6)

            'Syvende kasse
            Dim r7 As Rectangle = Nothing
            r7.Size = New Size(100, 20)
            r7.Location = New Point(750, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r7)
            e.Graphics.DrawRectangle(Pens.White, r7)

            'Attende kasse
            Dim r8 As Rectangle = Nothing
            r8.Size = New Size(100, 20)
            r8.Location = New Point(850, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r8)
            e.Graphics.DrawRectangle(Pens.White, r8)

            'Niende kasse
            Dim r9 As Rectangle = Nothing
            r9.Size = New Size(100, 20)
            r9.Location = New Point(950, 30)
            e.Graphics.FillRectangle(Brushes.WhiteSmoke, r9)
            e.Graphics.DrawRectangle(Pens.White, r9)

            'Header tekstene 
            e.Graphics.DrawString("Varenr.", kolonneFont, Brushes.Black, location1)
            e.Graphics.DrawString("Tekst", kolonneFont, Brushes.Black, location2)
            e.Graphics.DrawString("Lokalisering", kolonneFont, Brushes.Black, location3)

            ' Right-aligned so the header ends at x 550, where the next column starts.
            e.Graphics.DrawString("Beholdning", kolonneFont, Brushes.Black, HentRightAlign("Beholdning", kolonneFont, location5.X, e.Graphics), location4.Y)

            e.Graphics.DrawString("Salgspris", kolonneFont, Brushes.Black, HentRightAlign("Salgspris", kolonneFont, location6.X, e.Graphics), location5.Y)

            e.Graphics.DrawString("Kostpris", kolonneFont, Brushes.Black, HentRightAlign("Kostpris", kolonneFont, location7.X, e.Graphics), location6.Y)
            e.Graphics.DrawString("Utsalgspris", kolonneFont, Brushes.Black, HentRightAlign("Utsalgspris", kolonneFont, location8.X, e.Graphics), location7.Y)

            e.Graphics.DrawString("Prognosetype", kolonneFont, Brushes.Black, location8)
            e.Graphics.DrawString("Sist telledato", kolonneFont, Brushes.Black, location9)

            'Inkrementer y-verdi
            location1.Y += 20
            location2.Y += 20
            location3.Y += 20
            location4.Y += 20
            location5.Y += 20
            location6.Y += 20
            location7.Y += 20
            location8.Y += 20
            location9.Y += 20

            ' With no rows at all, teller stays 0, no further page is requested and the totals
            ' never print. harNesteRad is tested first, so a row already read at the end of the
            ' last page is printed before Read is called again. Because OrElse short-circuits,
            ' that pending row is not skipped.
            While (harNesteRad OrElse rdr.Read())
                harNesteRad = False
                teller += 1
                ' Stock times price for each row; for example, a cost price of 12.50 and stock of
                ' 4 add 50.00 to kostVerdi.
                kostVerdi += rdr.Item("kostpris") * rdr.Item("beholdning")
                utsalgVerdi += rdr.Item("utsalgspris") * rdr.Item("beholdning")
                e.Graphics.DrawString(rdr.Item("varenr").ToString.Trim, linjeFont, Brushes.Black, location1)
                e.Graphics.DrawString(rdr.Item("tekst").ToString.Trim, linjeFont, Brushes.Black, location2)
                e.Graphics.DrawString(rdr.Item("lokalisering").ToString.Trim, linjeFont, Brushes.Black, location3)

                e.Graphics.DrawString(rdr.Item("beholdning").ToString.Trim, linjeFont, Brushes.Black, HentRightAlign(rdr.Item("beholdning").ToString.Trim, linjeFont, location5.X, e.Graphics), location4.Y)
                e.Graphics.DrawString(rdr.Item("veilpris").ToString.Trim, linjeFont, Brushes.Black, HentRightAlign(rdr.Item("veilpris").ToString.Trim, linjeFont, location6.X, e.Graphics), location5.Y)
                e.Graphics.DrawString(rdr.Item("kostpris").ToString.Trim, linjeFont, Brushes.Black, HentRightAlign(rdr.Item("kostpris").ToString.Trim, linjeFont, location7.X, e.Graphics), location6.Y)

                e.Graphics.DrawString(rdr.Item("utsalgspris").ToString.Trim, linjeFont, Brushes.Black, HentRightAlign(rdr.Item("utsalgspris").ToString.Trim, linjeFont, location8.X, e.Graphics), location7.Y)

                ' The x comes from the header text "Prognosetype" in the header font, not from the
                ' code being printed, so every code starts at the same spot.
                e.Graphics.DrawString(rdr.Item("progkode").ToString.Trim, linjeFont, Brushes.Black, HentCenterAlign("Prognosetype", kolonneFont, location8.X, e.Graphics), location8.Y)
                Dim sistTelledato As String = rdr.Item("sisttelledato").ToString.Trim
                ' A count date of "0" prints as blank.
                If sistTelledato = "0" Then
                    sistTelledato = ""
                End If

                e.Graphics.DrawString(sistTelledato, linjeFont, Brushes.Black, location9)

                'Inkrementer y
                location1.Y += 15
                location2.Y += 15
                location3.Y += 15
                location4.Y += 15
                location5.Y += 15
                location6.Y += 15
                location7.Y += 15
                location8.Y += 15
                location9.Y += 15
                'Vi kjorer 50 stk. pr. side...men kan endres hvis det f'r den til & 'gse bedre
                If teller = 50 Then
                    harNesteRad = rdr.Read()
                    If harNesteRad Then
                        e.HasMorePages = True
                        ' Resetting to 0 makes the next page print rows rather than the totals.
                        teller = 0
                    End If
                    ' The loop always stops at 50 rows, whether or not a row is pending.
                    Exit While
                End If
            End While

            ' The rows ran out on this page. One more page is requested, and because teller
            ' is still above 0 it prints the totals branch.
            If teller > 0 Then
                '  end ' ved at teller restarter for neste page ved 0 hvis man kort i while l,kka
                e.HasMorePages = True
            End If

        End If


    End Sub

End Class
End Namespace
