' Reads and writes records keyed on a registration number in tables of the library named by
' SystemSettings.Sql_Write_Lib on a DB2 for i server. Dekkhotell checks for a dekklagcx row, loads
' one dekklager row into a DekkhotellData with a Sommerdekk and a Vinterdekk, and lists location
' texts from dekklaglo. DekkhotellData.Update writes the same dekklager columns back, so a typical
' round trip is HentDekkhotellData, edit, Update. Flags are stored as codes: dl_tosettm as blank
' or "X", dl_vd_pigf as "P" or "PF", dl_dekkin2 as "S", "V" or blank. None of the methods opens or
' closes the connection; each uses server.Connection as it is given.
Imports IBM.Data.DB2.iSeries

Namespace DekkHotell
Public Class Dekkhotell

    ''' <summary>
    ''' Holds no state; each method works only on the server passed to it.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns True when at least one dekklagcx row has this dc_regnr; only the first Read is
    ''' checked, so several matches still give True. It queries dekklagcx, not dekklager, so True
    ''' here does not by itself mean HentDekkhotellData finds a row.
    ''' </summary>
    Public Function RegnrHarDekkhotell(regnr As String, ByVal server As RentaTec.Iseries.Server) As Boolean
        Dim ret As Boolean = False
        Using cmd As New iDB2Command
            Dim strSql As String = "select * from " & SystemSettings.Sql_Write_Lib & ".dekklagcx where dc_regnr=@regnr"
            cmd.Connection = server.Connection
            cmd.CommandText = strSql
            ' Concatenating with "" turns a Nothing regnr into an empty string, so the parameter
            ' is never DBNull.
            cmd.Parameters.AddWithValue("@regnr", "" & regnr)
            Dim dr As iDB2DataReader = cmd.ExecuteReader

            If dr.Read Then
                ret = True
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Always returns a new DekkhotellData; when no row matches, HarData stays False and Sommerdekk
    ''' and Vinterdekk stay Nothing, so callers must check HarData before touching them. Only the
    ''' first matching row is read.
    ''' </summary>
    Public Function HentDekkhotellData(ByVal regnr As String, ByVal server As RentaTec.Iseries.Server) As DekkhotellData
        Dim ret As New DekkhotellData

        Using cmd As New iDB2Command
            Dim dr As iDB2DataReader


            ' rtrim strips trailing blanks from every column, so the exact comparisons below
            ' against "P", "PF", "S" and "V" can match.
            Dim strSql As String = "select rtrim(dl_regnr) dl_regnr, rtrim(dl_tosettm) dl_tosettm,rtrim(dl_komment) dl_komment,rtrim(dl_bestedv) dl_bestedv,rtrim(dl_sd_dim) dl_sd_dim,rtrim(dl_sd_dim2) dl_sd_dim2,rtrim(dl_sd_mdy) dl_sd_mdy,rtrim(dl_sd_mdyb) dl_sd_mdyb,rtrim(dl_sd_fel) dl_sd_fel,rtrim(dl_sd_fel2) dl_sd_fel2,rtrim(dl_sd_likc) dl_sd_likc,rtrim(dl_sd_lokr) dl_sd_lokr,rtrim(dl_sd_lokh) dl_sd_lokh,rtrim(dl_vd_dim) dl_vd_dim,rtrim(dl_vd_dim2) dl_vd_dim2,rtrim(dl_vd_mdy) dl_vd_mdy,rtrim(dl_vd_mdyb) dl_vd_mdyb,rtrim(dl_vd_fel) dl_vd_fel,rtrim(dl_vd_fel2) dl_vd_fel2,rtrim(dl_vd_likc) dl_vd_likc,rtrim(dl_vd_lokr) dl_vd_lokr,rtrim(dl_vd_lokh) dl_vd_lokh,rtrim(dl_vd_pigf) dl_vd_pigf,rtrim(dl_dekkin2) dl_dekkin2 from " & _
                SystemSettings.Sql_Write_Lib & ".dekklager where dl_regnr=@regnr"
            cmd.CommandText = strSql
            cmd.Connection = server.Connection
            cmd.Parameters.AddWithValue("@regnr", "" & regnr)
            dr = cmd.ExecuteReader
            If dr.Read Then
                With ret
                    .HarData = True
                    .Regnr = dr("dl_regnr")
                    ' Any non-blank value counts as True; Update writes "X" back, so a stored code
                    ' other than "X" becomes "X" after a load and update.
                    If dr("dl_tosettm").ToString.Trim = "" Then
                        .ToSettMutter = False
                    Else
                        .ToSettMutter = True
                    End If
                    .Kommentar = dr("dl_komment")
                    .BesteDekkvalg = dr("dl_bestedv")
                    .Sommerdekk = New Sommerdekk
                    With .Sommerdekk
                        .Dimensjon1 = dr("dl_sd_dim")
                        .Dimensjon2 = dr("dl_sd_dim2")
                        .MonsterdybdeForan = dr("dl_sd_mdy")
                        .MonsterdybdeBak = dr("dl_sd_mdyb")
                        .Felger1 = dr("dl_sd_fel")
                        .Felger2 = dr("dl_sd_fel2")
                        .LokasjonContainer = dr("dl_sd_likc")
                        .LokasjonReol = dr("dl_sd_lokr")
                        .LokasjonHylle = dr("dl_sd_lokh")
                    End With

                    .Vinterdekk = New Vinterdekk
                    With .Vinterdekk
                        .Dimensjon1 = dr("dl_vd_dim")
                        .Dimensjon2 = dr("dl_vd_dim2")
                        .MonsterdybdeForan = dr("dl_vd_mdy")
                        .MonsterdybdeBak = dr("dl_vd_mdyb")
                        .Felger1 = dr("dl_vd_fel")
                        .Felger2 = dr("dl_vd_fel2")
                        .LokasjonContainer = dr("dl_vd_likc")
                        .LokasjonReol = dr("dl_vd_lokr")
                        .LokasjonHylle = dr("dl_vd_lokh")
                        ' Only "PF" gives True; "P", blank or any other code give False. Update
                        ' maps False back to "P", so a stored blank becomes "P" unless
                        ' Vinterdekk.Dimensjon1 is empty.
                        If dr("dl_vd_pigf") = "P" Then
                            .Piggfri = False
                        ElseIf dr("dl_vd_pigf") = "PF" Then
                            .Piggfri = True
                        Else
                            .Piggfri = False
                        End If
                    End With
                    ' "S" marks only the summer set as Inne, "V" only the winter set, and any
                    ' other code marks neither and is stored as "". Update writes DekkInneKode,
                    ' not the Inne flags, so changing Inne alone is not saved.
                    If dr("dl_dekkin2") = "S" Then
                        .DekkInneKode = "S"
                        .Sommerdekk.Inne = True
                        .Vinterdekk.Inne = False
                    ElseIf dr("dl_dekkin2") = "V" Then
                        .DekkInneKode = "V"
                        .Vinterdekk.Inne = True
                        .Sommerdekk.Inne = False
                    Else
                        .DekkInneKode = ""
                        .Vinterdekk.Inne = False
                        .Sommerdekk.Inne = False
                    End If
                End With
            End If
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Returns do_tekst of every dekklaglo row with do_type 0, sorted ascending by the server; the
    ''' list is empty when no row matches.
    ''' </summary>
    Public Function HentLokasjoner(ByVal server As RentaTec.Iseries.Server) As List(Of String)
        Dim ret As New List(Of String)
        Using cmd As New iDB2Command
            Dim dr As iDB2DataReader


            Dim strSql As String = "select rtrim(do_tekst) do_tekst from " & SystemSettings.Sql_Write_Lib & ".dekklaglo where do_type=0 order by do_tekst asc"
            cmd.Connection = server.Connection
            cmd.CommandText = strSql
            dr = cmd.ExecuteReader
            While dr.Read
                ret.Add(dr("do_tekst"))
            End While
            dr.Close()
            dr = Nothing
        End Using
        Return ret
    End Function
End Class

''' <summary>
''' In-memory copy of one dekklager row, filled by HentDekkhotellData and written back by Update;
''' HarData tells whether the load found a row.
''' </summary>
Public Class DekkhotellData
    Public Property Regnr As String
    Public Property ToSettMutter As Boolean
    Public Property Kommentar As String
    Public Property BesteDekkvalg As String
    Public Property HarData As Boolean = False
    Public Property Sommerdekk As Sommerdekk
    Public Property Vinterdekk As Vinterdekk

    ''' <summary>
    ''' Holds "S", "V" or "" after a load; Update stores this value, not the Inne flags, in
    ''' dl_dekkin2.
    ''' </summary>
    Public Property DekkInneKode As String

    ''' <summary>
    ''' Overwrites every listed column of the dekklager rows whose dl_regnr equals Regnr. It returns
    ''' False only when the command throws, and True even if no row matched, because the affected
    ''' count is ignored. Sommerdekk and Vinterdekk must be set, so an object loaded with HarData
    ''' False cannot be updated.
    ''' </summary>
    Public Function Update(ByVal server As RentaTec.Iseries.Server) As Boolean
        Dim ret As Boolean = False
        Dim vd As String

        If Vinterdekk.Piggfri = True Then
            vd = "PF"
        Else
            vd = "P"
        End If
        ' An empty or Nothing winter dimension blanks the stud code whatever Piggfri says:
        ' Dimensjon1 "" with Piggfri True writes "" rather than "PF".
        If Vinterdekk.Dimensjon1 = "" Then vd = ""
        Dim messsage As String = ""


        Using cmd As New iDB2Command
            Dim strSql As String = "update " & SystemSettings.Sql_Write_Lib & ".dekklager set dl_sd_dim=@sd_dim" & _
            ",dl_sd_mdy=@sd_mdy,dl_sd_fel=@sd_fel,dl_sd_likc=@sd_likc,dl_sd_lokr=@sd_lokr,dl_sd_lokh=@sd_lokh" & _
            ",dl_vd_dim=@vd_dim,dl_vd_mdy=@vd_mdy,dl_vd_fel=@vd_fel,dl_vd_likc=@vd_likc,dl_vd_lokr=@vd_lokr,dl_vd_lokh=@vd_lokh" & _
            ",dl_vd_pigf=@vd_pigf,dl_tosettm=@tosettm,dl_komment=@komment,dl_vd_mdyb=@vd_mdyb,dl_sd_mdyb=@sd_mdyb,dl_bestedv=@bestedv,dl_sd_dim2=@sd_dim2,dl_vd_dim2=@vd_dim2,dl_sd_fel2=@sd_fel2,dl_vd_fel2=@vd_fel2,dl_dekkin2=@dekkin2 where dl_regnr=@regnr"
            cmd.CommandText = strSql
            cmd.Connection = server.Connection
            ' Each value is concatenated with "" so a Nothing property is sent as an empty string,
            ' not as null.
            cmd.Parameters.AddWithValue("@sd_dim", "" & Sommerdekk.Dimensjon1)
            cmd.Parameters.AddWithValue("@sd_mdy", "" & Sommerdekk.MonsterdybdeForan)
            cmd.Parameters.AddWithValue("@sd_fel", "" & Sommerdekk.Felger1)
            cmd.Parameters.AddWithValue("@sd_likc", "" & Sommerdekk.LokasjonContainer)
            cmd.Parameters.AddWithValue("@sd_lokr", "" & Sommerdekk.LokasjonReol)
            cmd.Parameters.AddWithValue("@sd_lokh", "" & Sommerdekk.LokasjonHylle)
            cmd.Parameters.AddWithValue("@vd_dim", "" & Vinterdekk.Dimensjon1)
            cmd.Parameters.AddWithValue("@vd_mdy", "" & Vinterdekk.MonsterdybdeForan)
            cmd.Parameters.AddWithValue("@vd_fel", "" & Vinterdekk.Felger1)
            cmd.Parameters.AddWithValue("@vd_likc", "" & Vinterdekk.LokasjonContainer)
            cmd.Parameters.AddWithValue("@vd_lokr", "" & Vinterdekk.LokasjonReol)
            cmd.Parameters.AddWithValue("@vd_lokh", "" & Vinterdekk.LokasjonHylle)
            cmd.Parameters.AddWithValue("@vd_pigf", vd)
            ' Written as "X" or blank, the two values that HentDekkhotellData reads back as True and False.
            cmd.Parameters.AddWithValue("@tosettm", If(ToSettMutter, "X", ""))
            cmd.Parameters.AddWithValue("@komment", "" & Kommentar)
            cmd.Parameters.AddWithValue("@vd_mdyb", "" & Vinterdekk.MonsterdybdeBak)
            cmd.Parameters.AddWithValue("@sd_mdyb", "" & Sommerdekk.MonsterdybdeBak)
            cmd.Parameters.AddWithValue("@bestedv", "" & BesteDekkvalg)
            cmd.Parameters.AddWithValue("@sd_dim2", "" & Sommerdekk.Dimensjon2)
            cmd.Parameters.AddWithValue("@vd_dim2", "" & Vinterdekk.Dimensjon2)
            cmd.Parameters.AddWithValue("@sd_fel2", "" & Sommerdekk.Felger2)
            cmd.Parameters.AddWithValue("@vd_fel2", "" & Vinterdekk.Felger2)
            cmd.Parameters.AddWithValue("@dekkin2", "" & DekkInneKode)
            cmd.Parameters.AddWithValue("@regnr", "" & Regnr)
            ' The exception is swallowed; the caller only sees False, with no reason.
            Try
                cmd.ExecuteNonQuery()
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End Using

        Return ret
    End Function

End Class

''' <summary>
''' Adds nothing to Dekk; the separate type lets DekkhotellData give its two sets distinct types.
''' </summary>
Public Class Sommerdekk
    Inherits Dekk

End Class

Public Class Vinterdekk
    Inherits Dekk
    ''' <summary>
    ''' Persisted as "PF" for True and "P" for False by DekkhotellData.Update.
    ''' </summary>
    Public Property Piggfri As Boolean
End Class

''' <summary>
''' Fields shared by both sets; the read-only properties split Dimensjon1 and Dimensjon2 on single
''' spaces into up to three parts.
''' </summary>
Public Class Dekk
    Public Property Inne As Boolean
    Public Property MonsterdybdeForan As String
    Public Property MonsterdybdeBak As String
    Public Property LokasjonContainer As String
    Public Property LokasjonReol As String
    Public Property LokasjonHylle As String
    Public Property Dimensjon1 As String
    Public Property Dimensjon2 As String
    Public Property Felger1 As String
    Public Property Felger2 As String

    ''' <summary>
    ''' Takes the first space-separated part of the trimmed Dimensjon1. For "205/55 R16 91V",
    ''' Dimensjon1A, B and C give "205/55", "R16" and "91V". A Nothing Dimensjon1 makes Trim throw,
    ''' which is caught and gives "".
    ''' </summary>
    Public ReadOnly Property Dimensjon1A As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon1.Trim.Split(" ")(0)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Two spaces in a row yield an empty part, so "205/55  R16" gives "" here. A value with only
    ''' one part throws IndexOutOfRangeException, which is caught and gives "".
    ''' </summary>
    Public ReadOnly Property Dimensjon1B As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon1.Trim.Split(" ")(1)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Third part; values with fewer than three parts, or Nothing, return "".
    ''' </summary>
    Public ReadOnly Property Dimensjon1C As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon1.Trim.Split(" ")(2)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Dimensjon2A, B and C repeat the Dimensjon1 split on Dimensjon2, with the same empty-string
    ''' results for missing parts or Nothing.
    ''' </summary>
    Public ReadOnly Property Dimensjon2A As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon2.Trim.Split(" ")(0)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property

    Public ReadOnly Property Dimensjon2B As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon2.Trim.Split(" ")(1)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property

    Public ReadOnly Property Dimensjon2C As String
        Get
            Dim ret As String = ""
            Try
                ret = Dimensjon2.Trim.Split(" ")(2)
            Catch ex As Exception
                ret = ""
            End Try
            Return ret
        End Get
    End Property
End Class
End Namespace
