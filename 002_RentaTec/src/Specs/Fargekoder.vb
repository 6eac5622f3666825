Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class FargerkoderBil
        Public Shared Sub LagreFargekodeBil(kode As String, tekst As String, fargekodeType As String, server As RentaTec.Iseries.Server)
            ' The table path here comes from SystemSettings.LibPath, and the closing double quote
            ' at its end pairs with an opening one that LibPath must supply.
            Dim strBKOD As String = SystemSettings.LibPath & ".BKOD"""
            Dim xTypeFb As String = ""
            ' A type other than "I" or "U" leaves xTypeFb empty, and the row is then written with
            ' that empty type.
            If fargekodeType = "I" Then
                xTypeFb = "M"
            ElseIf fargekodeType = "U" Then
                xTypeFb = "B"
            End If

            Using cmdInsertFargekode As New IDB2Command
                cmdInsertFargekode.Connection = server.Connection
                ' Values go in as positional parameters, and a Nothing key or text is stored as an
                ' empty string.
                cmdInsertFargekode.CommandText = "insert into " & strBKOD & " (XTYPFB,XKEYFB,XTXTFB) values (?,?,?)"
                cmdInsertFargekode.Parameters.AddWithValue("@XTYPFB", xTypeFb)
                cmdInsertFargekode.Parameters.AddWithValue("@XKEYFB", If(kode, ""))
                cmdInsertFargekode.Parameters.AddWithValue("@XTXTFB", If(tekst, ""))
                cmdInsertFargekode.ExecuteNonQuery()
            End Using

        End Sub
        ''' <summary>
        ''' For example, fargekodeType "U" selects the rows with XTYPFB 'B' and returns them sorted
        ''' by their text.
        ''' </summary>
        Public Shared Function HentFargekoderBil(fargekodeType As String, server As RentaTec.Iseries.Server) As List(Of FargekodeBil)
            Dim strBKOD As String = SystemSettings.LibPath & ".BKOD"""
            Dim xTypeFb As String = ""
            If fargekodeType = "I" Then
                xTypeFb = "M"
            ElseIf fargekodeType = "U" Then
                xTypeFb = "B"
            End If

            Dim fargekoder As New List(Of FargekodeBil)

            Using cmdFargekoder As New IDB2Command
                cmdFargekoder.Connection = server.Connection
                ' The select aliases XTXTFB and XKEYFB as Tekst and Kode, and both the ORDER BY
                ' and the reader lookups rely on these aliases.
                cmdFargekoder.CommandText = "select XTXTFB Tekst,XKEYFB Kode from " & strBKOD & " where XTYPFB='" & xTypeFb & "' order by Tekst"

                Dim dtrFargekoder As IDB2DataReader
                dtrFargekoder = cmdFargekoder.ExecuteReader
                Dim fargekode As FargekodeBil
                Do While dtrFargekoder.Read
                    fargekode = New FargekodeBil
                    fargekode.Tekst = dtrFargekoder("Tekst").ToString.Trim
                    fargekode.Kode = dtrFargekoder("Kode").ToString.Trim

                    fargekoder.Add(fargekode)
                Loop
                dtrFargekoder.Close()
                dtrFargekoder = Nothing
            End Using
            Return fargekoder
        End Function
        ''' <summary>
        ''' When no row matches, the result is a FargekodeBil with empty Kode and Tekst. When
        ''' several rows match, the last one read wins, because the loop overwrites the same object.
        ''' </summary>
        Public Shared Function HentFargekode(kode As String, fargekodetype As String, server As RentaTec.Iseries.Server) As FargekodeBil
            Dim fargekode As New FargekodeBil
            Dim strBKOD As String = SystemSettings.LibPath & ".BKOD"""
            Dim xTypeFb As String = ""
            If fargekodetype = "I" Then
                xTypeFb = "M"
            ElseIf fargekodetype = "U" Then
                xTypeFb = "B"
            End If

            ' Single quotes are stripped before the key is placed between quotes in the SQL text,
            ' so a key such as O'B is searched as OB.
            kode = kode.Replace("'", "")
            xTypeFb = xTypeFb.Replace("'", "")

            Using cmdFargekoder As New IDB2Command
                cmdFargekoder.Connection = server.Connection
                cmdFargekoder.CommandText = "select XTXTFB Tekst,XKEYFB Kode from " & strBKOD & " where XTYPFB='" & xTypeFb & "' and XKEYFB='" & kode & "'"

                Dim dtrFargekoder As IDB2DataReader
                dtrFargekoder = cmdFargekoder.ExecuteReader
                Do While dtrFargekoder.Read
                    fargekode.Kode = dtrFargekoder("Kode").ToString.Trim
                    fargekode.Tekst = dtrFargekoder("Tekst").ToString.Trim
                Loop
                dtrFargekoder.Close()
                dtrFargekoder = Nothing
            End Using
            Return fargekode
        End Function
    End Class

    ''' <summary>
    ''' Both properties start as empty strings, which is exactly what HentFargekode returns when
    ''' nothing matches.
    ''' </summary>
    Public Class FargekodeBil
        Private m_tekst As String = ""
        Public Property Tekst As String
            Get
                Return m_tekst
            End Get
            Set(value As String)
                m_tekst = value
            End Set
        End Property
        Private m_kode As String = ""
        Public Property Kode As String
            Get
                Return m_kode
            End Get
            Set(value As String)
                m_kode = value
            End Set
        End Property
    End Class

End Namespace
