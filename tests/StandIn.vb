Imports RentaTec.Iseries

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Signs on to the stand-in IBM i as the program does and sets the libraries from the system record.
''' </summary>
Public Module StandIn
    ''' <summary>
    ''' The same id is cleared as brukerid in SettingsTests, so that test's user settings are this
    ''' sign-on's own.
    ''' </summary>
    Public Const UserId As String = "LORDEVAN"
    Public Const Password As String = "lordevan1"
    Public Const Address As String = "127.0.0.1"

    ''' <summary>
    ''' Assert.True stops the test at once if sign-on fails. The system record's library names are
    ''' then copied, trimmed, into shared SystemSettings. Because that state is shared, parallel
    ''' test runs are turned off for the assembly.
    ''' </summary>
    Public Function Connect() As Server
        Dim server As New Server With {.Userid = UserId, .Password = Password, .Serveraddress = Address}
        Assert.True(server.Connect(True))
        Dim info As New RentaTec.CyvetraInfo.SystemInfo
        info.GetInfo(server)
        SystemSettings.Sql_Read_Lib = info.Lib_Qs36f.Trim
        SystemSettings.Sql_Read_Lib_Prefix = info.Prefix_Qs36f.Trim
        SystemSettings.Sql_Write_Lib = info.SqlLib.Trim
        SystemSettings.Sql_Dagv_Lib = info.Lib_Dagv.Trim
        SystemSettings.Sql_Tidr_Lib = info.Lib_Tid.Trim
        SystemSettings.i5_wg_version = info.WgVersion.Trim
        SystemSettings.User_Lagernr = info.Lagernr.Trim
        SystemSettings.Okonomi_Lib = info.Kli_Okonomi.Trim
        Return server
    End Function

    ''' <summary>Runs SQL that sets up a test's rows.</summary>
    Public Sub Exec(server As Server, sql As String, ParamArray values() As Object)
        ' Parameters get empty names and are added in the order given, so they must match the '?'
        ' markers from left to right.
        Using c As New iDB2Command(sql, server.Connection)
            For Each v In values
                c.Parameters.AddWithValue("", v)
            Next
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The raw value is returned as is, so callers convert it (CLng, CStr, ToString) or compare
    ''' count(*) against a Long.
    ''' </summary>
    Public Function Scalar(server As Server, sql As String, ParamArray values() As Object) As Object
        Using c As New iDB2Command(sql, server.Connection)
            For Each v In values
                c.Parameters.AddWithValue("", v)
            Next
            Return c.ExecuteScalar()
        End Using
    End Function
End Module
