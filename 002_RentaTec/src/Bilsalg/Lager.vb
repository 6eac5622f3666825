' Reads and updates vehicle stock data in two DB2 for i tables: a registration table (BREG) keyed
' by registration number, and a stock table (BLAG) keyed by registration number plus a sequence
' number. Both update methods first read that registration's sequence from BSLSFB and use it to
' target one BLAG row. They can also copy the new values onto a passed-in list entry, so a screen
' shows them without reloading. HentLagerListe joins the two tables to list vehicles whose BREG
' status is L or F. Every method runs on the caller's already open server connection.
Namespace Bilsalg
Public Class Lager
    Public Shared Sub OppdaterKlargjoringsStatus(ByVal status As String, ByVal regnr As String, ByVal server As Iseries.Server, Optional ByRef lagerenhet As RentaTec.Salg.BilLager.LagerListeEnhet = Nothing)
        ' The name is built as library."prefix.BREG", and the quotes keep the dotted prefix as a
        ' single identifier.
        Dim brefil As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"""
        Dim lagfil As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BLAG"""

        Using comm As New IBM.Data.DB2.iSeries.iDB2Command
            comm.Connection = server.Connection

            Dim sql As String = "select BSLSFB from " & brefil & " where BREGFB=@regnr"
            comm.CommandText = sql
            comm.Parameters.AddWithValue("@regnr", If(regnr, ""))
            Dim seq As String = ""

            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = comm.ExecuteReader
            ' Only the first matching row is read. If none matches, seq stays empty and CLng(seq)
            ' below throws before any update runs.
            If reader.Read Then
                seq = reader("BSLSFB").ToString.Trim
            End If
            reader.Close()
            reader = Nothing

            Dim taadd, tomad, taayy As String
            taadd = ""
            taayy = Date.Now.Year.ToString
            tomad = Date.Now.Month.ToString
            taadd = Date.Now.Day.ToString

            If tomad.Length = 1 Then
                tomad = "0" & tomad
            End If
            If taadd.Length = 1 Then
                taadd = "0" & taadd
            End If

            taadd = taayy & tomad & taadd


            ' The status must be numeric text, because CLng throws on anything else. The @regnr
            ' parameter added for the select is still on the command and is reused here.
            sql = "update " & lagfil & " set LKKDFB=" & CLng(status) & " where LREGFB=@regnr and LSEQFB=" & CLng(seq)
            comm.CommandText = sql
            comm.ExecuteNonQuery()

            ' The ByRef entry changes only after the database update has succeeded.
            If lagerenhet IsNot Nothing Then
                'Adding new status code
                lagerenhet.LagerStatus = status
            End If
        End Using
    End Sub

    Public Shared Sub OppdaterLagerstatus(ByVal regnr As String, ByVal status As String, ByVal dato As Date, ByVal server As Iseries.Server, Optional ByRef lagerenhet As RentaTec.Salg.BilLager.LagerListeEnhet = Nothing)
        Dim brefil As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"""
        Dim lagfil As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BLAG"""

        Using comm As New IBM.Data.DB2.iSeries.iDB2Command
            comm.Connection = server.Connection

            ' BREG is updated first, so its status stays changed even if the lookup or the BLAG
            ' update below throws.
            Dim sql As String = "update " & brefil & " set BSKDFB=@status where BREGFB=@regnr"
            comm.CommandText = sql
            comm.Parameters.AddWithValue("@status", If(status, ""))
            comm.Parameters.AddWithValue("@regnr", If(regnr, ""))
            comm.ExecuteNonQuery()

            sql = "select BSLSFB from " & brefil & " where BREGFB=@regnr"
            comm.CommandText = sql
            ' Clearing removes @status, which the select does not use, and @regnr is then added
            ' again.
            comm.Parameters.Clear()
            comm.Parameters.AddWithValue("@regnr", If(regnr, ""))
            Dim seq As String = ""

            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = comm.ExecuteReader
            If reader.Read Then
                seq = reader("BSLSFB").ToString.Trim
            End If
            reader.Close()
            reader = Nothing

            Dim taadd, tomad, taayy As String
            taadd = ""
            taayy = dato.Year.ToString
            tomad = dato.Month.ToString
            taadd = dato.Day.ToString

            If tomad.Length = 1 Then
                tomad = "0" & tomad
            End If
            If taadd.Length = 1 Then
                taadd = "0" & taadd
            End If

            ' This gives a yyyyMMdd string; for example, dato of 5 March 2024 gives "2024" & "03"
            ' & "05" = "20240305", which CLng stores as 20240305.
            taadd = taayy & tomad & taadd

            ' L writes the arrival date and F writes the expected delivery date. Any other status
            ' changes only BREG, and the comparison is case-sensitive.
            If status = "L" Then
                sql = "update " & lagfil & " set LIDTFB=" & CLng(taadd) & " where LREGFB=@regnr and LSEQFB=" & CLng(seq)
                comm.CommandText = sql
                comm.ExecuteNonQuery()
            ElseIf status = "F" Then
                sql = "update " & lagfil & " set LFLIFB=" & CLng(taadd) & " where LREGFB=@regnr and LSEQFB=" & CLng(seq)
                comm.CommandText = sql
                comm.ExecuteNonQuery()
            End If

            If lagerenhet IsNot Nothing Then
                'Adjusting new status code into lager screen
                lagerenhet.Lstatuskode = status

                If status = "L" Then
                    'Adding arrival date into lager screen
                    lagerenhet.Ankommet = CStr(CLng(taadd))
                ElseIf status = "F" Then
                    lagerenhet.Forventet = CStr(CLng(taadd))
                End If
            End If

        End Using
    End Sub

    Public Shared Function HentLagerListe(ByVal server As Iseries.Server) As List(Of LagerListeBil)
        Dim ls As New List(Of LagerListeBil)

        Dim brefil As String = ""
        Dim lagfil As String = ""

        ' The join matches on registration only, so a vehicle with several BLAG rows appears once
        ' per row. The result is capped at 1000 rows, with no ordering.
        Dim sql As String = "select BREGFB,BMRKFB,BMBTFB,BMARFB,BSKDFB,LFLIFB,LIDTFB from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"", " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BLAG"" where (BSKDFB='L' or BSKDFB='F') and LREGFB=BREGFB FETCH FIRST 1000 ROWS ONLY"
        Using comm As New IBM.Data.DB2.iSeries.iDB2Command
            comm.CommandText = sql
            comm.Connection = server.Connection

            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = comm.ExecuteReader
            Dim lbt As LagerListeBil
            While reader.Read
                lbt = New LagerListeBil
                With lbt
                    .regnr = reader("BREGFB").ToString
                    .merke = reader("BMRKFB").ToString
                    .modell = reader("BMBTFB").ToString
                    .aarsmodell = reader("BMARFB").ToString
                    ' The registration date is not selected, so it is always left empty.
                    .regdato = ""
                    .status = reader("BSKDFB").ToString
                    ' Dates come back as the columns' raw text, such as 20240305, without
                    ' formatting.
                    .ankommetlagerdato = reader("LIDTFB").ToString()
                    .forventetlevert = reader("LFLIFB").ToString()
                End With
                ls.Add(lbt)
            End While
            reader.Close()
            reader = Nothing
        End Using

        Return ls
    End Function
End Class
End Namespace
