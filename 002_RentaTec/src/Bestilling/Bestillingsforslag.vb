' Wraps stored procedures on an IBM i database that deal with order proposals: reading proposal
' lines, adding a line, choosing a sort mode, starting proposal generation and checking whether
' generation has run. Each method borrows the open Connection of the given Server and builds one
' iDB2Command that calls a single procedure with positional parameters. Each method disposes its
' command before it returns. Procedures answer either with rows, read through a data reader, or by
' overwriting a return-code parameter, whose value after the call is copied into a ByRef string.
' The class keeps no fields, so calls share nothing except the database itself.
Imports IBM.Data.DB2.iSeries
Imports RentaTec.Iseries

Namespace Bestilling
''' <summary>
''' Holds only Shared members and nested types, so callers use it without creating an instance.
''' </summary>
Public Class Bestillingsforslag

    ''' <summary>
    ''' SettSortering maps Nummerering to code "12" and any other value to "11".
    ''' </summary>
    Public Enum SorteringsModus
        Nummerering
        NyeNummerSist
    End Enum


    ''' <summary>
    ''' Sends the sort code with a blank warehouse number and discards anything the procedure writes
    ''' back.
    ''' </summary>
    Public Shared Sub SettSortering(sortering As SorteringsModus, server As Server)
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp229R(?,?)"
            Dim p1 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            ' Direction 3 is ParameterDirection.InputOutput; every parameter in this file uses it,
            ' so the procedure can read the value and also replace it.
            p1.Direction = 3
            p1.Value = ""
            Dim p2 As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
            p2.Direction = 3
            If sortering = SorteringsModus.Nummerering Then
                p2.Value = "12"
            Else
                p2.Value = "11"
            End If

            cmd.Parameters.Add(p1)
            cmd.Parameters.Add(p2)

            cmd.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>
    ''' Returns one item per row the procedure yields for the given order type, brand, supplier and
    ''' warehouse; an empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Shared Function VisBestillingsForslag(besttype As String, merke As String, levnr As String, lagernr As String, server As Server) As List(Of BestillingsforslagItem)

        Dim bfiList As New List(Of BestillingsforslagItem)

        Using cmd As New iDB2Command

            cmd.CommandText = "call ixneRa.dlp015R(?,?,?,?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("bk", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = besttype

            Dim p2 As New iDB2Parameter("merke", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = merke

            Dim p3 As New iDB2Parameter("levnr", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = levnr

            Dim p4 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            p4.Direction = 3
            p4.Value = lagernr

            cmd.Parameters.Add(p1)
            cmd.Parameters.Add(p2)
            cmd.Parameters.Add(p3)
            cmd.Parameters.Add(p4)

            ' Runs the procedure and reads its result set forward-only; each row is turned into a
            ' new item so list entries never share an instance.
            Dim dr As iDB2DataReader = cmd.ExecuteReader()
            Dim bfi As BestillingsforslagItem

            While dr.Read
                bfi = New BestillingsforslagItem
                ' Columns are read by position, converted with ToString and trimmed, so
                ' fixed-width padding is removed and a DBNull column becomes an empty string.
                bfi.Merke = dr(0).ToString.Trim
                bfi.Varenr = dr(1).ToString.Trim
                bfi.Tekst = dr(2).ToString.Trim
                bfi.BestillingsKode = dr(3).ToString.Trim
                bfi.OmsetningsGruppe = dr(4).ToString.Trim
                bfi.Restnotert = dr(5).ToString.Trim
                bfi.Reservert = dr(6).ToString.Trim
                bfi.Beholdning = dr(7).ToString.Trim
                bfi.Antall_Bestilles = dr(8).ToString.Trim
                bfi.BestillingsType = dr(9).ToString.Trim
                ' Column 11 goes to Lagernr and column 10 to LeverandorNr, out of numeric order;
                ' any change here must follow the procedure's column order, not the field order.
                bfi.Lagernr = dr(11).ToString.Trim
                bfi.LeverandorNr = dr(10).ToString.Trim
                bfi.SalgSiste12 = dr(12).ToString.Trim
                bfi.AntIBest = dr(13).ToString.Trim
                bfi.ManuellBestKode = dr(14).ToString.Trim

                bfiList.Add(bfi)
            End While

            ' The reader is closed before the Using block disposes the command that owns it.
            dr.Close()
            dr = Nothing

        End Using

        Return bfiList
    End Function


    ''' <summary>
    ''' Filled by HentGenererBestillingsForslagStatus from one result row; start and last-run date
    ''' and clock time are kept in separate Date fields, as the procedure returns them in separate
    ''' columns.
    ''' </summary>
    Public Class GenererBestillingsForslagStatus
        Public datostartet As Date
        Public klokkenstartet As Date
        Public startetav As String
        Public datosistlaget As Date
        Public klokkensistlaget As Date
        Public returkode As String
        Public melding As String
    End Class

    ''' <summary>
    ''' Ten supplier slots passed one-to-one as lev1 to lev10; each defaults to an empty string, so
    ''' unused slots are sent blank rather than as Nothing.
    ''' </summary>
    Public Class GenererBestillingsForslagParameter
        Public Leverandor1 As String = ""
        Public Leverandor2 As String = ""
        Public Leverandor3 As String = ""
        Public Leverandor4 As String = ""
        Public Leverandor5 As String = ""
        Public Leverandor6 As String = ""
        Public Leverandor7 As String = ""
        Public Leverandor8 As String = ""
        Public Leverandor9 As String = ""
        Public Leverandor10 As String = ""
    End Class

    ''' <summary>
    ''' Queries the routine status for routine code "DLP503" with status code "1" and returns True
    ''' when the procedure yields at least one row, otherwise False.
    ''' </summary>
    Public Shared Function GenererBestillingsForslagKjorer(server As Server) As Boolean

        Dim erIkkeIGang As Boolean = False

        Using cmd As New iDB2Command

            cmd.CommandText = "Call ixnera.dap002r(?,?,?,?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("rutinekode", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = "DLP503"

            Dim p2 As New iDB2Parameter("filbibliotek", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = ""

            Dim p3 As New iDB2Parameter("prefixdatafiler", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = ""

            Dim p4 As New iDB2Parameter("rutinestatuskode", iDB2DbType.iDB2Char)
            p4.Direction = 3
            ' The status code "1" is the only input that differs from
            ' HentGenererBestillingsForslagStatus, which sends it blank.
            p4.Value = "1"

            With cmd.Parameters
                .Add(p1)
                .Add(p2)
                .Add(p3)
                .Add(p4)
            End With

            Dim dr As iDB2DataReader = cmd.ExecuteReader()

            ' Only the existence of a row matters; its columns are never read.
            If dr.Read Then
                erIkkeIGang = True
            End If

            dr.Close()
            dr = Nothing

        End Using

        Return erIkkeIGang

    End Function

    ''' <summary>
    ''' Returns the status row for routine "DLP503", or Nothing when the procedure yields no row, so
    ''' callers must check for Nothing before reading fields.
    ''' </summary>
    Public Shared Function HentGenererBestillingsForslagStatus(server As Server) As GenererBestillingsForslagStatus

        Dim obj As New GenererBestillingsForslagStatus

        Using cmd As New iDB2Command

            cmd.CommandText = "Call ixnera.dap002r(?,?,?,?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("rutinekode", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = "DLP503"

            Dim p2 As New iDB2Parameter("filbibliotek", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = ""

            Dim p3 As New iDB2Parameter("prefixdatafiler", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = ""

            Dim p4 As New iDB2Parameter("rutinestatuskode", iDB2DbType.iDB2Char)
            p4.Direction = 3
            p4.Value = ""

            With cmd.Parameters
                .Add(p1)
                .Add(p2)
                .Add(p3)
                .Add(p4)
            End With

            Dim dr As iDB2DataReader = cmd.ExecuteReader()

            ' Try/Finally closes the reader even if a conversion throws, for example when a Date
            ' column holds a DBNull and cannot be assigned to a Date field.
            Try
                If dr.Read Then
                    ' Columns 0 and 1 are skipped; columns 2 to 7 fill the dates, clock times,
                    ' starter and message in that order.
                    obj = New GenererBestillingsForslagStatus
                    obj.datostartet = dr(2)
                    obj.klokkenstartet = dr(3)
                    obj.datosistlaget = dr(4)
                    obj.klokkensistlaget = dr(5)
                    obj.startetav = dr(6).ToString.Trim
                    obj.melding = dr(7).ToString.Trim
                Else
                    obj = Nothing
                End If

            Finally
                dr.Close()
                dr = Nothing
            End Try

        End Using

        Return obj
    End Function

    ''' <summary>
    ''' Starts proposal generation for up to ten suppliers. It runs the same command twice, first
    ''' with return code "01" and then with "06", and hands back whatever the procedure leaves in
    ''' the return-code parameter after the second run.
    ''' </summary>
    Public Shared Sub GenererBestillingsForslag(server As Server, gbfp As GenererBestillingsForslagParameter, ByRef result As String, Optional utskrift As Boolean = False)
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp225R(?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim p1 As New iDB2Parameter("lev1", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = gbfp.Leverandor1

            Dim p2 As New iDB2Parameter("lev2", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = gbfp.Leverandor2

            Dim p3 As New iDB2Parameter("lev3", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = gbfp.Leverandor3

            Dim p4 As New iDB2Parameter("lev4", iDB2DbType.iDB2Char)
            p4.Direction = 3
            p4.Value = gbfp.Leverandor4

            Dim p5 As New iDB2Parameter("lev5", iDB2DbType.iDB2Char)
            p5.Direction = 3
            p5.Value = gbfp.Leverandor5

            Dim p6 As New iDB2Parameter("lev6", iDB2DbType.iDB2Char)
            p6.Direction = 3
            p6.Value = gbfp.Leverandor6

            Dim p7 As New iDB2Parameter("lev7", iDB2DbType.iDB2Char)
            p7.Direction = 3
            p7.Value = gbfp.Leverandor7

            Dim p8 As New iDB2Parameter("lev8", iDB2DbType.iDB2Char)
            p8.Direction = 3
            p8.Value = gbfp.Leverandor8

            Dim p9 As New iDB2Parameter("lev9", iDB2DbType.iDB2Char)
            p9.Direction = 3
            p9.Value = gbfp.Leverandor9

            Dim p10 As New iDB2Parameter("lev10", iDB2DbType.iDB2Char)
            p10.Direction = 3
            p10.Value = gbfp.Leverandor10

            Dim p11 As New iDB2Parameter("skjermid", iDB2DbType.iDB2Char)
            p11.Direction = 3
            p11.Value = ""

            Dim p12 As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2Char)
            p12.Direction = 3
            ' utskrift True sends "J" and False sends "N"; the parameterless overload sends this
            ' code blank instead.
            If utskrift = True Then
                p12.Value = "J"
            Else
                p12.Value = "N"
            End If

            Dim p13 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            p13.Direction = 3
            p13.Value = ""

            With cmd.Parameters
                .Add(p1)
                .Add(p2)
                .Add(p3)
                .Add(p4)
                .Add(p5)
                .Add(p6)
                .Add(p7)
                .Add(p8)
                .Add(p9)
                .Add(p10)
                .Add(p11)
                .Add(p12)
                .Add(p13)
            End With

            ' The return code is set only after all parameters are added, so both runs reuse one
            ' command and one parameter list.
            p13.Value = "01"
            cmd.ExecuteNonQuery()

            ' The supplier values are written again because, as InputOutput parameters, they may
            ' have been overwritten by the first run; the screen id and print code are not reset.
            p1.Value = gbfp.Leverandor1
            p2.Value = gbfp.Leverandor2
            p3.Value = gbfp.Leverandor3
            p4.Value = gbfp.Leverandor4
            p5.Value = gbfp.Leverandor5
            p6.Value = gbfp.Leverandor6
            p7.Value = gbfp.Leverandor7
            p8.Value = gbfp.Leverandor8
            p9.Value = gbfp.Leverandor9
            p10.Value = gbfp.Leverandor10
            p13.Value = "06"
            cmd.ExecuteNonQuery()
            ' Only the second run's return code reaches the caller; the first run's is discarded
            ' when p13 is set to "06".
            result = p13.Value.ToString.Trim

        End Using
    End Sub


    ''' <summary>
    ''' Same two-step "01" then "06" sequence as the overload above, but with every supplier, the
    ''' screen id and the print code sent blank.
    ''' </summary>
    Public Shared Sub GenererBestillingsForslag(server As Server, ByRef result As String)
        Using cmd As New iDB2Command

            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dlp225R(?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim p1 As New iDB2Parameter("lev1", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = ""

            Dim p2 As New iDB2Parameter("lev2", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = ""

            Dim p3 As New iDB2Parameter("lev3", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = ""

            Dim p4 As New iDB2Parameter("lev4", iDB2DbType.iDB2Char)
            p4.Direction = 3
            p4.Value = ""

            Dim p5 As New iDB2Parameter("lev5", iDB2DbType.iDB2Char)
            p5.Direction = 3
            p5.Value = ""

            Dim p6 As New iDB2Parameter("lev6", iDB2DbType.iDB2Char)
            p6.Direction = 3
            p6.Value = ""

            Dim p7 As New iDB2Parameter("lev7", iDB2DbType.iDB2Char)
            p7.Direction = 3
            p7.Value = ""

            Dim p8 As New iDB2Parameter("lev8", iDB2DbType.iDB2Char)
            p8.Direction = 3
            p8.Value = ""

            Dim p9 As New iDB2Parameter("lev9", iDB2DbType.iDB2Char)
            p9.Direction = 3
            p9.Value = ""

            Dim p10 As New iDB2Parameter("lev10", iDB2DbType.iDB2Char)
            p10.Direction = 3
            p10.Value = ""

            Dim p11 As New iDB2Parameter("skjermid", iDB2DbType.iDB2Char)
            p11.Direction = 3
            p11.Value = ""

            Dim p12 As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2Char)
            p12.Direction = 3
            p12.Value = ""

            Dim p13 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            p13.Direction = 3
            p13.Value = ""

            With cmd.Parameters
                .Add(p1)
                .Add(p2)
                .Add(p3)
                .Add(p4)
                .Add(p5)
                .Add(p6)
                .Add(p7)
                .Add(p8)
                .Add(p9)
                .Add(p10)
                .Add(p11)
                .Add(p12)
                .Add(p13)
            End With

            ' The result reflects the second run only, as in the other overload.
            p13.Value = "01"
            cmd.ExecuteNonQuery()

            p13.Value = "06"
            cmd.ExecuteNonQuery()
            result = p13.Value.ToString.Trim

        End Using
    End Sub

    ''' <summary>
    ''' Adds one proposal line built from the item's order type, item number, quantity and
    ''' warehouse, and returns the procedure's return code through result.
    ''' </summary>
    Public Shared Sub NyLinje(bfi As BestillingsforslagItem, server As Server, ByRef result As String)

        ' En dashes in the item number are turned into plain hyphens before sending. This changes
        ' the caller's item too, and throws if Varenr is Nothing.
        bfi.Varenr = bfi.Varenr.Replace("–", "-")

        Using cmd As New iDB2Command

            cmd.CommandText = "call ixneRa.dlp223R(?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim p1 As New iDB2Parameter("besttype", iDB2DbType.iDB2Char)
            p1.Direction = 3
            p1.Value = bfi.BestillingsType

            Dim p2 As New iDB2Parameter("varenr", iDB2DbType.iDB2Char)
            p2.Direction = 3
            p2.Value = bfi.Varenr

            Dim p3 As New iDB2Parameter("bestant", iDB2DbType.iDB2Char)
            p3.Direction = 3
            p3.Value = bfi.Antall_Bestilles

            Dim p4 As New iDB2Parameter("lagernr", iDB2DbType.iDB2Char)
            p4.Direction = 3
            p4.Value = bfi.Lagernr

            Dim p5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            p5.Direction = 3
            ' The return code starts as "22"; the caller sees whatever the procedure leaves in the
            ' parameter, which stays "22" if the procedure does not change it.
            p5.Value = "22"

            cmd.Parameters.Add(p1)
            cmd.Parameters.Add(p2)
            cmd.Parameters.Add(p3)
            cmd.Parameters.Add(p4)
            cmd.Parameters.Add(p5)

            cmd.ExecuteNonQuery()

            ' Trimmed because the Char parameter comes back padded to its declared width.
            result = p5.Value.ToString.Trim
        End Using
    End Sub

End Class
End Namespace
