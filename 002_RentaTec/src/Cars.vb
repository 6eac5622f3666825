' Brand lists are read from the IBM i server here. HentBilmerkeliste queries AUTSYSMRK directly
' and returns Bilmerke items. GetCarBrandsClean and GetCarBrands call the dtp017r procedure and
' map each row into CarBrand. GetCarBrands then reuses the same command for dtp027R and appends
' those rows after the 017 rows. Each call builds a new list.
Imports RentaTec.Iseries

Public Class Cars

    ''' <summary>
    ''' Brands whose text begins with '*' are left out. Rows come back sorted by text.
    ''' </summary>
    Public Shared Function HentBilmerkeliste(ByVal server As RentaTec.Iseries.Server) As List(Of Bilmerke)
        Dim customerdb2 As String
        Dim bilmerkeRes As Bilmerke
        Dim resultset As New List(Of Bilmerke)
        Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader
        customerdb2 = SystemSettings.Sql_Dagv_Lib
        Using com As New IBM.Data.DB2.iSeries.iDB2Command

            com.Connection = server.Connection

            ' select * returns the table's own column order. The loop reads positions 0, 1 and 2,
            ' so it depends on that order.
            com.CommandText = "select * from " + customerdb2 + ".AUTSYSMRK where substring(mrktxt,1,1) <> '*' order by mrktxt asc "
            reader = com.ExecuteReader
            Do While (reader.Read())
                bilmerkeRes = New Bilmerke
                bilmerkeRes.MerkeID = reader.Item(0).ToString.Trim
                bilmerkeRes.Merke = reader.Item(1).ToString.Trim
                bilmerkeRes.Merkekode = reader.Item(2).ToString.Trim
                resultset.Add(bilmerkeRes)
            Loop
            reader.Close()
            reader = Nothing
        End Using
        Return resultset
    End Function



    ''' <summary>
    ''' Returnerer brandkode fra tabell 017 (Tekst)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCarBrandsClean(ByVal server As Server) As List(Of CarBrand)
        Dim result As New List(Of CarBrand)
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            ' In the rows from dtp017r, column 1 holds the brand text and column 2 the code.
            ' Column 0 is not read.
            cmd.CommandText = "call ixneRa.dtp017r"
            Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            While rdr.Read()
                Dim cb As New CarBrand
                Dim cartypTxt As String = rdr.Item(1).ToString.Trim
                Dim cartyp As String = rdr.Item(2).ToString.Trim
                ' With no code, the text stands in, so BrandLordevanCode is empty only when both
                ' columns are empty.
                If (cartyp = "") Then
                    cartyp = cartypTxt
                End If
                cb.BrandTxt = cartypTxt
                cb.BrandLordevanCode = cartyp
                result.Add(cb)
            End While
            rdr.Close()
            rdr = Nothing
        End Using
        Return result
    End Function


    ''' <summary>
    ''' Henter bilmerker fra tabell 017 og brandkoder fra tabell 027
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCarBrands(ByVal server As Server) As List(Of CarBrand)
        ' This takes the same 017 rows as GetCarBrandsClean and also keeps the raw code in
        ' BmrkKode. It then adds the 027 rows, so the result can hold the same brand twice.
        Dim result As New List(Of CarBrand)
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp017r"
            Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            While rdr.Read()
                Dim cb As New CarBrand
                Dim cartypTxt As String = rdr.Item(1).ToString.Trim
                Dim cartyp As String = rdr.Item(2).ToString.Trim
                ' BmrkKode is taken before the fallback below, so it stays empty where
                ' BrandLordevanCode gets the text.
                cb.BmrkKode = cartyp.Trim
                If (cartyp = "") Then
                    cartyp = cartypTxt
                End If
                cb.BrandTxt = cartypTxt
                cb.BrandLordevanCode = cartyp

                result.Add(cb)
            End While
            ' The same command runs again below, so this reader is closed first.
            rdr.Close()
            rdr = Nothing
            ' Brandkoder hentes fra tabell 027 uansett Merker
            cmd.CommandText = "call ixneRa.dtp027R"
            Dim rdr2 = cmd.ExecuteReader
            While rdr2.Read
                Dim cb As New CarBrand
                Dim cartypTxt As String = rdr2.Item(1).ToString.Trim
                ' In the rows from dtp027R, column 0 holds the code and column 1 the text, the
                ' reverse of 017.
                Dim cartyp As String = rdr2.Item(0).ToString.Trim
                If cartyp = "" Then
                    cartyp = cartypTxt
                End If
                cb.BrandTxt = cartypTxt
                cb.BrandCode = cartyp
                cb.BrandLordevanCode = cartyp
                ' For 027 rows, BrandTxt ends up equal to BrandCode whenever either column has a
                ' value. Code "VO" with text "Volvo" gives "VO" in all three fields. An empty code
                ' with text "Volvo" gives "Volvo" in all three. Only when both columns are empty
                ' do the fields stay "".
                If cartyp.Trim <> "" Then
                    cb.BrandTxt = cb.BrandCode
                End If

                result.Add(cb)
            End While
            rdr2.Close()
            rdr2 = Nothing
        End Using
        Return result
    End Function




End Class
