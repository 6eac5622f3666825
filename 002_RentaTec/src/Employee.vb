' Holds one employee record in memory and writes it to an IBM i host by calling stored procedures
' over the connection of a caller-supplied Iseries.Server. Save, Update and Delete all call the
' same procedure with the same five in-out parameters, built from the properties. They differ only
' in the code value seeded into the last parameter. ChangeSortField calls a second procedure with
' the Id, a sort value and a code. After each call, the code the procedure hands back is trimmed
' and stored in returncode, which holds only the latest result, so callers must read it right
' after the call.
Imports IBM.Data.DB2.iSeries


Public Class Employee

    Private _id As String = ""
    Private _name As String = ""
    Private _dep As String = ""
    Private _status As String = ""
    Private _sort As String = ""

    ''' <summary>
    ''' Overwritten by every procedure call that completes and never reset. If ExecuteNonQuery
    ''' throws, the assignment is skipped and the value from the previous call stays.
    ''' </summary>
    Public returncode As String = ""

    Property Sort() As String
        Get
            Return _sort
        End Get
        Set(ByVal Value As String)
            _sort = Value
        End Set
    End Property

    ''' <summary>
    ''' Sends newSort straight to the procedure for the current Id. The Sort property is not read or
    ''' changed here.
    ''' </summary>
    Public Sub ChangeSortField(ByVal newSort As String, ByVal server As Iseries.Server)
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            With command
                .Connection = server.Connection

                .CommandText = "call ixneRa.dtp242r(?,?,?)"

                Dim ansattnr As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("ansattnr", Id)

                ansattnr.Direction = ParameterDirection.InputOutput
                ansattnr.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char

                Dim sortParam As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("sort", newSort)

                sortParam.Direction = ParameterDirection.InputOutput
                sortParam.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char

                ' Goes in as "21" and is read back after execution as the procedure's return code.
                Dim kode As New IBM.Data.DB2.iSeries.iDB2Parameter("kode", "21")

                kode.Direction = ParameterDirection.InputOutput
                kode.iDB2DbType = IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char


                ' The three ? markers are positional, so the Add order must match the procedure's
                ' parameter order rather than the parameter names.
                .Parameters.Add(ansattnr)
                .Parameters.Add(sortParam)
                .Parameters.Add(kode)

                .ExecuteNonQuery()

                ' Trim strips the blank padding a fixed-length CHAR value can carry, so a returned
                ' code compares cleanly.
                returncode = kode.Value.ToString.Trim
            End With
        End Using
    End Sub

    Public Function Delete( _
          ByVal server As Iseries.Server) As Boolean

        ' Return Nothing in a Boolean function yields False. A blank Id therefore gives False
        ' without contacting the host and leaves returncode unchanged.
        If _id="" Then
            Return Nothing
        End If

        Dim result As Boolean = False

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            With command
                .Connection = server.Connection

                .CommandText = "call ixneRa.dtp240r(?,?,?,?,?)"

                Dim aid As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("ansattnr", iDB2DbType.iDB2Char)
                aid.Direction = ParameterDirection.InputOutput
                aid.Value = Id

                Dim aname As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("navn", iDB2DbType.iDB2Char)
                aname.Direction = ParameterDirection.InputOutput
                aname.Value = Name

                Dim ad As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                ad.Direction = ParameterDirection.InputOutput
                ad.Value = Department

                Dim st As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("status", iDB2DbType.iDB2Char)
                st.Direction = ParameterDirection.InputOutput
                st.Value = Status

                Dim rk As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                rk.Direction = ParameterDirection.InputOutput
                ' Only this seed value differs from Save ("22") and Update ("21"). The record
                ' fields sent are the same in all three.
                rk.Value = "23"

                ' Order here fixes which ? each value binds to: Id, Name, Department, Status, then
                ' the code.
                With .Parameters
                    .Add(aid)
                    .Add(aname)
                    .Add(ad)
                    .Add(st)
                    .Add(rk)
                End With

                .ExecuteNonQuery()

                returncode = rk.Value.ToString.Trim

                ' Success means exactly "00" after trimming. Any other code, blank included,
                ' returns False but is still kept in returncode.
                If rk.Value.ToString.Trim = "00" Then
                    result = True
                End If

            End With
        End Using

        Return result

    End Function

    Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal Value As String)
            _id = Value
        End Set
    End Property

    Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Property Department() As String
        Get
            Return _dep
        End Get
        Set(ByVal Value As String)
            _dep = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so callers can assign non-string values. The setter converts with CStr, so
    ''' assigning 5 stores "5", and the getter always returns that string.
    ''' </summary>
    Property Status() As Object
        Get
            Return _status
        End Get
        Set(ByVal Value As Object)
            _status = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Same call shape as Delete, seeded with "22". A blank Id yields False through Return Nothing,
    ''' and otherwise the result is True only when the code comes back as "00".
    ''' </summary>
    Public Function Save(ByVal server As Iseries.Server) As Boolean

        If _id="" Then
            Return Nothing
        End If

        Dim result As Boolean = False

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            With command
                .Connection = server.Connection

                .CommandText = "call ixneRa.dtp240r(?,?,?,?,?)"

                Dim aid As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("ansattnr", iDB2DbType.iDB2Char)
                aid.Direction = ParameterDirection.InputOutput
                aid.Value = Id

                Dim aname As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("navn", iDB2DbType.iDB2Char)
                aname.Direction = ParameterDirection.InputOutput
                aname.Value = Name

                Dim ad As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                ad.Direction = ParameterDirection.InputOutput
                ad.Value = Department

                Dim st As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("status", iDB2DbType.iDB2Char)
                st.Direction = ParameterDirection.InputOutput
                st.Value = Status

                Dim rk As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                rk.Direction = ParameterDirection.InputOutput
                ' The seed that sets this call apart from Delete and Update on the shared
                ' procedure.
                rk.Value = "22"

                With .Parameters
                    .Add(aid)
                    .Add(aname)
                    .Add(ad)
                    .Add(st)
                    .Add(rk)
                End With

                .ExecuteNonQuery()

                returncode = rk.Value.ToString.Trim

                If rk.Value.ToString.Trim = "00" Then
                    result = True
                End If

            End With
        End Using

        Return result

    End Function

    ''' <summary>
    ''' Gives no Boolean, unlike Save and Delete, so callers compare returncode to "00" themselves.
    ''' A blank Id returns before any host call.
    ''' </summary>
    Public Sub Update(ByVal server As Iseries.Server)

        If _id="" Then
            Return
        End If

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            With command
                .Connection = server.Connection

                .CommandText = "call ixneRa.dtp240r(?,?,?,?,?)"

                Dim aid As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("ansattnr", iDB2DbType.iDB2Char)
                aid.Direction = ParameterDirection.InputOutput
                aid.Value = Id

                Dim aname As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("navn", iDB2DbType.iDB2Char)
                aname.Direction = ParameterDirection.InputOutput
                aname.Value = Name

                Dim ad As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("avdeling", iDB2DbType.iDB2Char)
                ad.Direction = ParameterDirection.InputOutput
                ad.Value = Department

                Dim st As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("status", iDB2DbType.iDB2Char)
                st.Direction = ParameterDirection.InputOutput
                st.Value = Status

                Dim rk As New IBM.Data.DB2.iSeries.
                    iDB2Parameter("returkode", iDB2DbType.iDB2Char)
                rk.Direction = ParameterDirection.InputOutput
                ' "21" is the value that separates this call from Save ("22") and Delete ("23").
                rk.Value = "21"

                With .Parameters
                    .Add(aid)
                    .Add(aname)
                    .Add(ad)
                    .Add(st)
                    .Add(rk)
                End With

                .ExecuteNonQuery()

                ' Stored trimmed as in the other calls, but nothing here checks it.
                returncode = rk.Value.ToString.Trim

            End With
        End Using
    End Sub

End Class
