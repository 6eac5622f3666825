Imports iDB2 = IBM.Data.DB2.iSeries

''' <summary>
''' Process-wide settings kept in shared fields, plus the sales access rules stored in BKOD. Every
''' query method here builds its table name from LibPath, so Sql_Read_Lib and Sql_Read_Lib_Prefix
''' must be set before any of them runs.
''' </summary>
Public Class SystemSettings

    ''' <summary>
    ''' Each field starts as "", so settings that were never assigned give empty library names in
    ''' LibPath rather than Nothing.
    ''' </summary>
    Private Shared m_i5_wg_version As String = ""
    Private Shared m_Sql_Read_Lib As String = ""
    Private Shared m_Sql_Read_Lib_Prefix As String = ""
    Private Shared m_Sql_Write_Lib As String = ""
    Private Shared m_Sql_Dagv_Lib As String = ""
    Private Shared m_Sql_Tidr_Lib As String = ""
    Private Shared m_User_Lagernr As String = ""
    Private Shared m_Okonomi_Lib As String = ""

    Public Shared Property Okonomi_Lib() As String
        Get
            Return m_Okonomi_Lib
        End Get
        Set(ByVal value As String)
            m_Okonomi_Lib = value
        End Set
    End Property


    Public Shared Property User_Lagernr() As String
        Get
            Return m_User_Lagernr
        End Get
        Set(ByVal value As String)
            m_User_Lagernr = value
        End Set
    End Property

    Public Shared Property Sql_Tidr_Lib() As String
        Get
            Return m_Sql_Tidr_Lib
        End Get
        Set(ByVal value As String)
            m_Sql_Tidr_Lib = value
        End Set
    End Property

    Public Shared Property i5_wg_version() As String
        Get
            Return m_i5_wg_version
        End Get
        Set(ByVal value As String)
            ' Strips every R and M, so "V7R3M0" is stored as "V730". A Nothing value throws here.
            m_i5_wg_version = value.Replace("R", "")
            m_i5_wg_version = m_i5_wg_version.Replace("M", "")
        End Set
    End Property

    Public Shared Property Sql_Dagv_Lib() As String
        Get
            Return m_Sql_Dagv_Lib
        End Get
        Set(ByVal value As String)
            m_Sql_Dagv_Lib = value
        End Set
    End Property


    Public Shared Property Sql_Read_Lib() As String
        Get
            Return m_Sql_Read_Lib
        End Get
        Set(ByVal value As String)
            m_Sql_Read_Lib = value
        End Set
    End Property
    Public Shared Property Sql_Read_Lib_Prefix() As String
        Get
            Return m_Sql_Read_Lib_Prefix
        End Get
        Set(ByVal value As String)
            m_Sql_Read_Lib_Prefix = value
        End Set
    End Property


    Public Shared Property Sql_Write_Lib() As String
        Get
            Return m_Sql_Write_Lib
        End Get
        Set(ByVal value As String)
            m_Sql_Write_Lib = value
        End Set
    End Property


    ''' <summary>
    ''' Short alias for Sql_Read_Lib, used by LibPath.
    ''' </summary>
    Public Shared ReadOnly Property rl() As String
        Get
            Return SystemSettings.Sql_Read_Lib
        End Get
    End Property


    Public Shared ReadOnly Property rlp() As String
        Get
            Return SystemSettings.Sql_Read_Lib_Prefix
        End Get
    End Property


    Public Shared ReadOnly Property LibPath() As String
        Get
            ' Opens a quoted identifier that callers must close: "LIB" and "PFX" give LIB."PFX,
            ' and appending .BKOD" then yields LIB."PFX.BKOD".
            Return rl & ".""" & rlp
        End Get
    End Property

    ''' <summary>
    ''' A user has access when a type '99' row exists whose key is "SU_" plus the id and whose text
    ''' is the id itself. A Nothing id looks for key "SU_" with empty text.
    ''' </summary>
    Public Shared Function SalgSjekkBrukerTilgang(brukerid As String, server As Iseries.Server) As Boolean
        Dim ret As Boolean = False
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""
        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection
            icomm.CommandText = "select * from " & sql_Bkod & " where xtypfb='99' and xkeyfb=@key and xtxtfb=@txt"
            icomm.Parameters.AddWithValue("@key", "SU_" & brukerid)
            icomm.Parameters.AddWithValue("@txt", If(brukerid, ""))
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            If ird.Read Then ret = True
            ird.Close()
            ird = Nothing
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Adds the same SU_ row that SalgSjekkBrukerTilgang looks for, and only when it is absent, so
    ''' repeated calls leave a single row.
    ''' </summary>
    Public Shared Sub LeggInnBrukerTilgang(brukerid As String, server As Iseries.Server)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""
        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection
            icomm.CommandText = "select * from " & sql_Bkod & " where xtypfb='99' and xkeyfb=@key and xtxtfb=@txt"
            icomm.Parameters.AddWithValue("@key", "SU_" & brukerid)
            icomm.Parameters.AddWithValue("@txt", If(brukerid, ""))
            Dim funnet As Boolean = False
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            Do While ird.Read
                funnet = True
            Loop
            ird.Close()
            ird = Nothing

            If funnet = False Then
                ' The insert reuses the @key and @txt parameters already bound for the select on
                ' the same command.
                icomm.CommandText = "insert into " & sql_Bkod & " (xkodfb,xtypfb,xkeyfb,xtxtfb) values ('','99',@key,@txt)"
                icomm.ExecuteNonQuery()
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Deletes every matching SU_ row. Nothing happens if the user had none.
    ''' </summary>
    Public Shared Sub FjernBrukerTilgang(brukerid As String, server As Iseries.Server)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""
        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection
            icomm.CommandText = "delete from " & sql_Bkod & " where xtypfb='99' and xkeyfb=@key and xtxtfb=@txt"
            icomm.Parameters.AddWithValue("@key", "SU_" & brukerid)
            icomm.Parameters.AddWithValue("@txt", If(brukerid, ""))
            icomm.ExecuteNonQuery()
        End Using

    End Sub


    Public Shared Function SalgBrukereMedTilgang(server As Iseries.Server) As List(Of String)
        Dim ret As New List(Of String)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""

        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection
            ' Returns the text column, which holds the user id, for every row whose key starts
            ' with SU_. The order is whatever the database returns.
            icomm.CommandText = "select * from " & sql_Bkod & " where xtypfb='99' and SUBSTR(xkeyfb,1,3)='SU_'"
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            Do While ird.Read
                Dim brukerid As String = ird("xtxtfb").ToString.Trim
                ret.Add(brukerid)
            Loop
            ird.Close()
            ird = Nothing
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Access control is the type '99' row with key 'SA', where '1' means on and '0' off. If that
    ''' row is missing this update changes nothing, and control still reads as off.
    ''' </summary>
    Public Shared Sub SalgFjernTilgangskontroll(server As Iseries.Server)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""
        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection

            icomm.CommandText = "update " & sql_Bkod & " set xtxtfb='0' where xtypfb='99' and xkeyfb='SA'"
            icomm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Insert-or-update that creates the SA row with '1' when missing and otherwise sets it to '1',
    ''' so afterwards SalgTilgangskontrollAktivert returns True.
    ''' </summary>
    Public Shared Sub SalgAktiverTilgangskontroll(server As Iseries.Server)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""

        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection

            icomm.CommandText = "select xtxtfb pass from " & sql_Bkod & " where xtypfb='99' and xkeyfb='SA'"
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            Dim skalinsert As Boolean = True
            If ird.Read Then skalinsert = False
            ird.Close()
            ird = Nothing

            If skalinsert Then
                icomm.CommandText = "insert into " & sql_Bkod & " (xkodfb,xtypfb,xkeyfb,xtxtfb) values ('','99','SA','1')"
                icomm.ExecuteNonQuery()
            Else
                icomm.CommandText = "update " & sql_Bkod & " set xtxtfb='1' where xtypfb='99' and xkeyfb='SA'"
                icomm.ExecuteNonQuery()
            End If
        End Using


    End Sub

    ''' <summary>
    ''' Reads the SA flag written by SalgFjernTilgangskontroll and SalgAktiverTilgangskontroll.
    ''' </summary>
    Public Shared Function SalgTilgangskontrollAktivert(server As Iseries.Server) As Boolean
        Dim ret As Boolean = False
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""

        Using icomm As New iDB2.iDB2Command
            icomm.Connection = server.Connection
            icomm.CommandText = "select * from " & sql_Bkod & " where xtypfb='99' and xkeyfb='SA'"
            Dim verdi As String = ""
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            Do While ird.Read
                verdi = ird("xtxtfb").ToString.Trim
            Loop
            ird.Close()
            ird = Nothing
            ' Only the exact value "1" turns control on. A missing row, "0" or any other value
            ' gives False. If several SA rows exist, the last one read decides.
            If verdi = "" Then
                ret = False
            ElseIf verdi = "0" Then
                ret = False
            ElseIf verdi = "1" Then
                ret = True
            End If


        End Using
        Return ret

    End Function

    'SP: System password

    Public Shared Function SalgPassordKorrekt(angittpassord As String, server As Iseries.Server) As Boolean
        ' Checks the given password against the system password kept in the '99'/'SP' row of BKOD.
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""

        Dim ret As Boolean = False


        ' ret is still False at this point, so this block always runs.
        If Not ret Then
            Dim erdetpassordsatt As Boolean = False
            Using icomm As New iDB2.iDB2Command
                icomm.CommandText = "select xtxtfb pass from " & sql_Bkod & " where xtypfb='99' and xkeyfb='SP'"
                icomm.Connection = server.Connection
                Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
                If ird.Read Then
                    erdetpassordsatt = True
                Else
                    erdetpassordsatt = False
                End If
                ird.Close()
                ird = Nothing
            End Using
            ' While no SP row exists, a fixed literal is accepted as the password. Once an SP row
            ' is set, that literal passes only if it is the stored value.
            If erdetpassordsatt = False And angittpassord = "DEFAULT_PASSWORD_PLACEHOLDER" Then ret = True
        End If

        If Not ret Then
            Using icomm As New iDB2.iDB2Command
                ' The given password must equal the stored text exactly, and Nothing is compared
                ' as "".
                icomm.CommandText = "select xtxtfb pass from " & sql_Bkod & " where xtypfb='99' and xkeyfb='SP' and xtxtfb=@pass"
                icomm.Parameters.AddWithValue("@pass", If(angittpassord, ""))
                icomm.Connection = server.Connection
                Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
                If ird.Read Then
                    ret = True
                Else
                    ret = False
                End If
                ird.Close()
                ird = Nothing
            End Using

        End If

        Return ret

    End Function

    ''' <summary>
    ''' Insert-or-update of the SP row. Afterwards only the new password passes SalgPassordKorrekt,
    ''' and the fixed literal no longer works unless it was chosen as the new password.
    ''' </summary>
    Public Shared Sub SalgLagNyttPassord(nyttpassord As String, server As Iseries.Server)
        Dim sql_Bkod As String = SystemSettings.LibPath & ".BKOD"""

        Using icomm As New iDB2.iDB2Command
            icomm.CommandText = "select xtxtfb pass from " & sql_Bkod & " where xtypfb='99' and xkeyfb='SP'"
            icomm.Connection = server.Connection
            Dim ird As iDB2.iDB2DataReader = icomm.ExecuteReader()
            Dim erdetpassordsatt As Boolean = False
            If ird.Read Then
                erdetpassordsatt = True
            Else
                erdetpassordsatt = False
            End If
            ird.Close()
            ird = Nothing

            If erdetpassordsatt = True Then
                icomm.CommandText = "update " & sql_Bkod & " set xtxtfb=@pass where xtypfb='99' and xkeyfb='SP'"
            Else
                icomm.CommandText = "insert into " & sql_Bkod & " (xkodfb,xtypfb,xkeyfb,xtxtfb) values ('','99','SP',@pass)"

            End If
            ' @pass is added once, after the statement is chosen, so whichever of the update or
            ' insert runs binds it. The earlier select used no parameters.
            icomm.Parameters.AddWithValue("@pass", If(nyttpassord, ""))

            icomm.ExecuteNonQuery()

        End Using

    End Sub

End Class
''' <summary>
''' Module members are reachable without qualification, so any code can raise or handle
''' DataConnectionError.
''' </summary>
Module SysValues
    Public Event DataConnectionError()

    ''' <summary>
    ''' Raises DataConnectionError to every handler attached to the module's event. With no handler
    ''' attached the call does nothing.
    ''' </summary>
    Public Sub DataConnectionOccured()
        RaiseEvent DataConnectionError()
    End Sub

    ''' <summary>
    ''' Independent of SystemSettings.i5_wg_version: setting one does not change the other, and this
    ''' field is not stripped of R and M.
    ''' </summary>
    Public i5_wg_version As String = ""

End Module
