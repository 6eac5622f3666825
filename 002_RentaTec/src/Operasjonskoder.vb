Imports IBM.Data.DB2.iSeries

Public Class Operasjonskoder
    Public Shared Function HentKoder(server As RentaTec.Iseries.Server, Optional merkekode As String = "", Optional modellkode As String = "", Optional visAlle As Boolean = False) As List(Of Operasjonskode)
        Dim Op As New List(Of Operasjonskode)

        Using cmd As New IDB2Command
            Dim dtr As IDB2DataReader
            Dim select_stmt As String
            Dim sqlht As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".GOPR"""

            ' The default query drops rows whose OKODFG is 'U' and requires exact matches on both
            ' OMRKFG and OMKDFG.
            select_stmt = "select * from " & sqlht & " where okodfg <> 'U' and omrkfg = ? and omkdfg = ? order by osnwfg asc"
            ' When visAlle is True, the query is replaced by one with no WHERE clause, so the 'U'
            ' filter and both codes are ignored.
            If visAlle = True Then
                select_stmt = "select * from " & sqlht & " order by osnwfg asc"
            End If
            cmd.CommandText = select_stmt
            ' Parameters are added only for the filtered query, since the full listing has no
            ' markers. They bind to the ? markers in the order added, so this order must follow
            ' the WHERE clause. A Nothing code is sent as an empty string.
            If visAlle = False Then
                cmd.Parameters.AddWithValue("@omrkfg", If(merkekode, ""))
                cmd.Parameters.AddWithValue("@omkdfg", If(modellkode, ""))
            End If
            cmd.Connection = server.Connection

            dtr = cmd.ExecuteReader
            Do While dtr.Read
                Dim nyOperasjonskode As New Operasjonskode
                With nyOperasjonskode
                    .Merkekode = dtr(1).ToString.Trim
                    .Operasjonskode = dtr(2).ToString.Trim
                    .Modellkode = dtr(3).ToString.Trim
                    .Konkurransefaktor = dtr(4).ToString.Trim
                    .Salgskanal = dtr(5).ToString.Trim
                    .Tid = dtr(6).ToString.Trim
                    .Tekst = dtr(7).ToString.Trim
                    .Varenrkode = dtr(8).ToString.Trim
                    .SisteSekvens = dtr(9).ToString.Trim
                    .Splittetkode = dtr(10).ToString.Trim
                    ' Columns 11, 17 and 18 are skipped, and MVA is read by column name rather
                    ' than position.
                    .Sort = dtr(12).ToString.Trim
                    .Reklamasjonstid = dtr(13).ToString.Trim
                    .Fastpris = dtr(14).ToString.Trim
                    .Timepris = dtr(15).ToString.Trim
                    .TeknModelkode = dtr(16).ToString.Trim
                    .Kategori = dtr(19).ToString.Trim
                    .MVA = dtr("oid1fg").ToString.Trim
                End With
                Op.Add(nyOperasjonskode)
            Loop

            dtr.Close()
            dtr = Nothing

        End Using

        Return Op


    End Function

End Class
