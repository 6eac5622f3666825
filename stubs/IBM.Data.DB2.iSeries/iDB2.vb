' Stand-in for the IBM i Access ADO.NET provider (namespace IBM.Data.DB2.iSeries), which no registry
' serves. It holds only the types and members that the project calls and hands each call on to Npgsql,
' against the local PostgreSQL stand-in of the IBM i (stubs/ibmi). Settings (environment variables):
'   IBMI_HOST_MAP  "fixed address=this machine,..." maps an address that the code names (DataSource)
'   IBMI_DATABASE  the PostgreSQL database (default ibmi)
' Programs: "call LIB.PGM(...)" runs the routine LIB.PGM of the same argument count. A procedure's
' INOUT reply fills the InputOutput and Output parameters; the rows it answers with are the temporary
' table "reply" that it leaves. A function answers with the rows it returns.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Namespace IBM.Data.DB2.iSeries

    ''' <summary>
    ''' Imitates the provider's connection, parameter, command, reader and adapter types, so what
    ''' they do follows PostgreSQL and Npgsql rather than the IBM i server. Failures from the server
    ''' come up as Npgsql exceptions, not as the IBM provider's iDB2SQLErrorException. This
    ''' enumeration has only eight members, while the IBM provider's iDB2DbType also has separate
    ''' integer, floating, timestamp and large-object types.
    ''' </summary>
    Public Enum iDB2DbType
        iDB2Numeric = 1
        iDB2Decimal = 2
        iDB2Date = 3
        iDB2Time = 4
        iDB2VarBinary = 5
        iDB2NChar = 6
        iDB2Char = 7
        iDB2VarChar = 8
    End Enum

    Public Class iDB2Connection
        Inherits DbConnection

        Private _connectionString As String = ""
        Private _host As String = ""
        Private _newPassword As String = ""
        Friend Pg As NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = value
                Dim b As New NpgsqlConnectionStringBuilder()
                b.Database = If(Environment.GetEnvironmentVariable("IBMI_DATABASE"), "ibmi")
                ' Pooling is switched off, so each Open starts a fresh PostgreSQL session, whereas
                ' the IBM provider pools connections by default.
                b.Pooling = False
                _newPassword = ""
                For Each part In value.Split(";"c)
                    Dim i = part.IndexOf("="c)
                    If i < 0 Then Continue For
                    Dim key = part.Substring(0, i).Trim().ToLowerInvariant()
                    Dim val = part.Substring(i + 1).Trim()
                    Select Case key
                        Case "datasource", "data source"
                            _host = val
                            b.Host = MapHost(val)
                        Case "userid", "user id"
                            b.Username = val.ToLowerInvariant()
                        Case "password"
                            b.Password = val
                        Case "default collection"
                            If val <> "" Then b.SearchPath = val & ",public"
                        Case "newpwd"
                            _newPassword = val
                        Case "connection timeout"
                            ' At least 2: Npgsql 4.1 cuts the time left for loading the server's types to whole seconds.
                            b.Timeout = Math.Min(Math.Max(CInt(val), 2), 1024)
                    End Select
                Next
                If b.Host Is Nothing Then b.Host = "127.0.0.1"
                Pg = New NpgsqlConnection(b.ConnectionString)
            End Set
        End Property

        Private Shared Function MapHost(address As String) As String
            For Each pair In If(Environment.GetEnvironmentVariable("IBMI_HOST_MAP"), "").Split(","c)
                Dim i = pair.IndexOf("="c)
                If i > 0 AndAlso pair.Substring(0, i).Trim() = address Then Return pair.Substring(i + 1).Trim()
            Next
            Return address
        End Function

        Public Overrides Sub Open()
            Pg.Open()
            If _newPassword <> "" Then
                Using c As New NpgsqlCommand("select format('alter role %I password %L', current_user, @p)", Pg)
                    c.Parameters.AddWithValue("p", _newPassword)
                    Dim alter = CStr(c.ExecuteScalar())
                    Using a As New NpgsqlCommand(alter, Pg)
                        a.ExecuteNonQuery()
                    End Using
                End Using
            End If
        End Sub

        Public Overrides Sub Close()
            If Pg IsNot Nothing Then Pg.Close()
        End Sub

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Pg Is Nothing Then Return ConnectionState.Closed
                Return Pg.State
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return If(Pg Is Nothing, "", Pg.Database)
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _host
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Pg.ServerVersion
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Transactions are refused with NotSupportedException, unlike the IBM provider, which
        ''' supports them; each statement therefore commits by itself as PostgreSQL runs it outside
        ''' a transaction.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Public Shadows Function CreateCommand() As iDB2Command
            Return New iDB2Command("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Pg IsNot Nothing Then Pg.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class iDB2Parameter
        Inherits DbParameter

        Private _type As iDB2DbType
        Private _typeSet As Boolean

        Public Sub New()
        End Sub

        Public Sub New(name As String, type As iDB2DbType)
            ParameterName = name
            iDB2DbType = type
        End Sub

        Public Sub New(name As String, type As iDB2DbType, size As Integer)
            Me.New(name, type)
            Me.Size = size
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        ''' <summary>
        ''' When no type was set, it is inferred only among this stub's eight types: Integer, Long
        ''' and Double values all report iDB2Decimal, where the IBM provider has distinct integer
        ''' and floating types.
        ''' </summary>
        Public Property iDB2DbType As iDB2DbType
            Get
                If _typeSet Then Return _type
                If TypeOf Value Is Byte() Then Return iDB2DbType.iDB2VarBinary
                If TypeOf Value Is Date Then Return iDB2DbType.iDB2Date
                If TypeOf Value Is Decimal OrElse TypeOf Value Is Integer OrElse TypeOf Value Is Long OrElse TypeOf Value Is Double Then Return iDB2DbType.iDB2Decimal
                Return iDB2DbType.iDB2Char
            End Get
            Set(value As iDB2DbType)
                _type = value
                _typeSet = True
            End Set
        End Property

        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            _typeSet = False
        End Sub

        ' The value as the server reads it: untyped text, so that it takes the type of its context.
        Friend Function ToPg(name As String, isCall As Boolean) As NpgsqlParameter
            Dim p As New NpgsqlParameter() With {.ParameterName = name}
            Dim v = Value
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                p.NpgsqlDbType = NpgsqlDbType.Unknown
                p.Value = DBNull.Value
            ElseIf TypeOf v Is Byte() Then
                p.NpgsqlDbType = NpgsqlDbType.Bytea
                p.Value = v
            Else
                Dim s As String
                If TypeOf v Is Date Then
                    Dim d = CDate(v)
                    s = If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
                ElseIf TypeOf v Is Boolean Then
                    s = If(CBool(v), "1", "0")
                ElseIf TypeOf v Is IFormattable Then
                    s = DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
                Else
                    s = v.ToString()
                End If
                If Not isCall Then s = Db2Sql.DateTimeText(s)
                p.NpgsqlDbType = NpgsqlDbType.Unknown
                p.Value = s
            End If
            Return p
        End Function

        ' A value that the server hands back, in the type that this parameter declares.
        Friend Sub FromPg(v As Object)
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                Value = DBNull.Value
                Return
            End If
            Select Case iDB2DbType
                Case iDB2DbType.iDB2Numeric, iDB2DbType.iDB2Decimal
                    Dim d As Decimal
                    If Decimal.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture).Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Value = d Else Value = v
                Case iDB2DbType.iDB2Date, iDB2DbType.iDB2Time
                    Value = Db2Sql.FromPg(v)
                Case iDB2DbType.iDB2VarBinary
                    Value = v
                Case Else
                    Dim s = Convert.ToString(Db2Sql.FromPg(v), CultureInfo.InvariantCulture)
                    If (iDB2DbType = iDB2DbType.iDB2Char OrElse iDB2DbType = iDB2DbType.iDB2NChar) AndAlso Size > 0 Then s = s.PadRight(Size)
                    Value = s
            End Select
        End Sub
    End Class

    Public Class iDB2ParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _list As New List(Of iDB2Parameter)

        Public Overloads Function Add(parameter As iDB2Parameter) As iDB2Parameter
            _list.Add(parameter)
            Return parameter
        End Function

        Public Overloads Function Add(name As String, type As iDB2DbType) As iDB2Parameter
            Return Add(New iDB2Parameter(name, type))
        End Function

        Public Overloads Function Add(name As String, type As iDB2DbType, size As Integer) As iDB2Parameter
            Return Add(New iDB2Parameter(name, type, size))
        End Function

        Public Overloads Function Add(name As String, value As Object) As iDB2Parameter
            Return Add(New iDB2Parameter(name, value))
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            _list.Add(DirectCast(value, iDB2Parameter))
            Return _list.Count - 1
        End Function

        Public Function AddWithValue(name As String, value As Object) As iDB2Parameter
            Return Add(New iDB2Parameter(name, value))
        End Function

        Default Public Shadows Property Item(index As Integer) As iDB2Parameter
            Get
                Return _list(index)
            End Get
            Set(value As iDB2Parameter)
                _list(index) = value
            End Set
        End Property

        Default Public Shadows Property Item(name As String) As iDB2Parameter
            Get
                Return _list(IndexOf(name))
            End Get
            Set(value As iDB2Parameter)
                _list(IndexOf(name)) = value
            End Set
        End Property

        Public Overrides Sub AddRange(values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _list.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _list.Contains(TryCast(value, iDB2Parameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(_list, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _list.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _list(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return Item(parameterName)
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _list.IndexOf(TryCast(value, iDB2Parameter))
        End Function

        ' A name is found with or without its leading @, whatever its case.
        Public Overrides Function IndexOf(parameterName As String) As Integer
            Dim n = parameterName.TrimStart("@"c)
            Return _list.FindIndex(Function(p) String.Equals(p.ParameterName.TrimStart("@"c), n, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _list.Insert(index, DirectCast(value, iDB2Parameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _list.Remove(TryCast(value, iDB2Parameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _list.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _list.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _list(index) = DirectCast(value, iDB2Parameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _list(IndexOf(parameterName)) = DirectCast(value, iDB2Parameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _list
            End Get
        End Property
    End Class

    Public Class iDB2Command
        Inherits DbCommand

        Private ReadOnly _parameters As New iDB2ParameterCollection()
        Private _reader As iDB2DataReader

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As iDB2Connection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Public Shadows Property Connection As iDB2Connection

        Public Shadows ReadOnly Property Parameters As iDB2ParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(value As DbConnection)
                Connection = DirectCast(value, iDB2Connection)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>
        ''' Stored but never read when the command runs, since this stub has no transactions.
        ''' </summary>
        Protected Overrides Property DbTransaction As DbTransaction

        ''' <summary>
        ''' Cancel and Prepare below do nothing here, while the IBM provider's Cancel asks the
        ''' server to stop a running statement and Prepare prepares it on the server.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New iDB2Parameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run(False).RecordsAffected
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Dim r = Run(True)
            If r.Read() AndAlso r.FieldCount > 0 Then Return r.GetValue(0)
            Return Nothing
        End Function

        Public Shadows Function ExecuteReader() As iDB2DataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As iDB2DataReader
            _reader = Run(True)
            If (behavior And CommandBehavior.CloseConnection) <> 0 Then _reader.CloseWith = Connection
            Return _reader
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _reader IsNot Nothing Then _reader.Close()
            MyBase.Dispose(disposing)
        End Sub

        Private Shared ReadOnly CallPattern As New Regex("^\s*call\s+([^\s(]+)\s*(?:\((.*)\))?\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Runs the statement and reads what it answers in full, so that several readers may stand open
        ' on one connection.
        Private Function Run(wantRows As Boolean) As iDB2DataReader
            Dim sql = CommandText
            If CommandType = CommandType.StoredProcedure Then sql = "call " & sql & "(" & String.Join(",", _parameters.Cast(Of Object).Select(Function(x) "?")) & ")"
            Dim pg = Connection.Pg
            Dim m = CallPattern.Match(sql)
            If Not m.Success Then
                sql = Db2Sql.Rewrite(sql)
                ' LABEL ON never reaches the server and reports 0 rows affected, whereas the IBM
                ' provider sends it to the IBM i to run.
                If sql Is Nothing Then Return New iDB2DataReader(0)
                Using c = Bind(sql, pg, False, Nothing)
                    Using r = c.ExecuteReader()
                        Return iDB2DataReader.Load(r)
                    End Using
                End Using
            End If

            ' A program: the routine of that name and argument count.
            Dim name = m.Groups(1).Value
            Dim args = If(m.Groups(2).Success, m.Groups(2).Value, "")
            Dim argCount = Db2Sql.SplitArgs(args).Count
            Dim schema = ""
            Dim routine = name
            If name.Contains(".") Then
                schema = name.Substring(0, name.LastIndexOf("."c))
                routine = name.Substring(name.LastIndexOf("."c) + 1)
            End If
            Dim kind As Object
            Using c As New NpgsqlCommand("select p.prokind from pg_proc p join pg_namespace n on n.oid = p.pronamespace " &
                                         "where p.proname = @r and p.pronargs = @n and (n.nspname = @s or (@s = '' and n.nspname = any(current_schemas(false))))", pg)
                c.Parameters.AddWithValue("r", Db2Sql.Fold(routine))
                c.Parameters.AddWithValue("n", CShort(argCount))
                c.Parameters.AddWithValue("s", Db2Sql.Fold(schema))
                kind = c.ExecuteScalar()
            End Using
            ' A missing routine raises InvalidOperationException with SQL0204 in its message, not
            ' the IBM provider's iDB2SQLErrorException.
            If kind Is Nothing Then Throw New InvalidOperationException("SQL0204 " & name & " with " & argCount & " parameters not found.")
            Dim markers As New List(Of iDB2Parameter)
            If CStr(kind) = "f" Then
                Using c = Bind("select * from " & name & "(" & args & ")", pg, True, markers)
                    Using r = c.ExecuteReader()
                        Return iDB2DataReader.Load(r)
                    End Using
                End Using
            End If
            Using c = Bind("call " & name & "(" & args & ")", pg, True, markers)
                Using r = c.ExecuteReader()
                    If r.Read() Then
                        Dim argList = Db2Sql.SplitArgs(args)
                        Dim k = 0
                        For i = 0 To Math.Min(argList.Count, r.FieldCount) - 1
                            If argList(i).Trim() = "?" OrElse argList(i).Trim().StartsWith("@") Then
                                Dim p = markers(k)
                                k += 1
                                If p.Direction <> ParameterDirection.Input Then p.FromPg(r.GetValue(i))
                            End If
                        Next
                    End If
                End Using
            End Using
            If Not wantRows Then Return New iDB2DataReader(-1)
            Using c As New NpgsqlCommand("select to_regclass('pg_temp.reply') is not null", pg)
                If Not CBool(c.ExecuteScalar()) Then Return New iDB2DataReader(-1)
            End Using
            Dim result As iDB2DataReader
            Using c As New NpgsqlCommand("select * from pg_temp.reply", pg)
                Using r = c.ExecuteReader()
                    result = iDB2DataReader.Load(r)
                End Using
            End Using
            Using c As New NpgsqlCommand("drop table pg_temp.reply", pg)
                c.ExecuteNonQuery()
            End Using
            Return result
        End Function

        ' Puts each ? (by position) and each @name (by name) marker into Npgsql's own form.
        Private Function Bind(sql As String, pg As NpgsqlConnection, isCall As Boolean, markers As List(Of iDB2Parameter)) As NpgsqlCommand
            Dim c As New NpgsqlCommand() With {.Connection = pg, .CommandTimeout = CommandTimeout}
            Dim sb As New StringBuilder()
            Dim position = 0
            Dim i = 0
            While i < sql.Length
                Dim ch = sql(i)
                If ch = "'"c OrElse ch = """"c Then
                    Dim j = sql.IndexOf(ch, i + 1)
                    If j < 0 Then j = sql.Length - 1
                    sb.Append(sql, i, j - i + 1)
                    i = j + 1
                    Continue While
                End If
                Dim p As iDB2Parameter = Nothing
                If ch = "?"c Then
                    p = _parameters(position)
                    position += 1
                    i += 1
                ElseIf ch = "@"c AndAlso (i = 0 OrElse Not Db2Sql.IsNameChar(sql(i - 1))) AndAlso i + 1 < sql.Length AndAlso Db2Sql.IsNameChar(sql(i + 1)) Then
                    Dim j = i + 1
                    While j < sql.Length AndAlso Db2Sql.IsNameChar(sql(j))
                        j += 1
                    End While
                    p = _parameters(sql.Substring(i, j - i))
                    i = j
                Else
                    sb.Append(ch)
                    i += 1
                    Continue While
                End If
                Dim pname = "p" & (c.Parameters.Count + 1)
                sb.Append("@"c).Append(pname)
                c.Parameters.Add(p.ToPg(pname, isCall))
                If markers IsNot Nothing Then markers.Add(p)
            End While
            c.CommandText = sb.ToString()
            Return c
        End Function
    End Class

    ' The rows of a statement, read in full when it ran.
    Public Class iDB2DataReader
        Inherits DbDataReader

        Private ReadOnly _sets As New List(Of Tuple(Of String(), Type(), List(Of Object())))
        Private _set As Integer
        Private _row As Integer = -1
        Private _closed As Boolean
        Private _affected As Integer
        Friend CloseWith As iDB2Connection

        Friend Sub New(recordsAffected As Integer)
            _affected = recordsAffected
        End Sub

        Friend Shared Function Load(r As NpgsqlDataReader) As iDB2DataReader
            Dim result As New iDB2DataReader(0)
            Do
                Dim names(r.FieldCount - 1) As String
                Dim types(r.FieldCount - 1) As Type
                For i = 0 To r.FieldCount - 1
                    names(i) = r.GetName(i)
                    types(i) = r.GetFieldType(i)
                    If types(i) Is GetType(TimeSpan) Then types(i) = GetType(Date)
                Next
                Dim rows As New List(Of Object())
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i = 0 To r.FieldCount - 1
                        row(i) = Db2Sql.FromPg(r.GetValue(i))
                    Next
                    rows.Add(row)
                End While
                If r.FieldCount > 0 Then result._sets.Add(Tuple.Create(names, types, rows))
            Loop While r.NextResult()
            result._affected = r.RecordsAffected
            Return result
        End Function

        Private ReadOnly Property Names As String()
            Get
                Return If(_set < _sets.Count, _sets(_set).Item1, New String() {})
            End Get
        End Property

        Private ReadOnly Property Rows As List(Of Object())
            Get
                Return If(_set < _sets.Count, _sets(_set).Item3, New List(Of Object()))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            If _closed Then Throw New InvalidOperationException("The reader is closed.")
            _row += 1
            Return _row < Rows.Count
        End Function

        Public Overrides Function NextResult() As Boolean
            _set += 1
            _row = -1
            Return _set < _sets.Count
        End Function

        Public Overrides Sub Close()
            If _closed Then Return
            _closed = True
            If CloseWith IsNot Nothing Then CloseWith.Close()
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _affected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return Names.Length
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetOrdinal(name As String) As Integer
            Dim i = Array.IndexOf(Names, name)
            If i < 0 Then i = Array.FindIndex(Names, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return Names(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return _sets(_set).Item2(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return GetFieldType(ordinal).Name
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            If _row < 0 OrElse _row >= Rows.Count Then Throw New InvalidOperationException("No row.")
            Return Rows(_row)(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            Array.Copy(Rows(_row), values, n)
            Return n
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Dim b = DirectCast(GetValue(ordinal), Byte())
            If buffer Is Nothing Then Return b.Length
            Dim n = CInt(Math.Min(length, b.Length - dataOffset))
            Array.Copy(b, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return GetString(ordinal)(0)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Dim s = GetString(ordinal)
            If buffer Is Nothing Then Return s.Length
            Dim n = CInt(Math.Min(length, s.Length - dataOffset))
            s.CopyTo(CInt(dataOffset), buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return DirectCast(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        ''' <summary>
        ''' Holds only three columns, while the schema table of the IBM provider and of ADO.NET in
        ''' general also carries size, precision, scale and nullability columns, among others.
        ''' </summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim t As New DataTable("SchemaTable")
            t.Columns.Add("ColumnName", GetType(String))
            t.Columns.Add("ColumnOrdinal", GetType(Integer))
            t.Columns.Add("DataType", GetType(Type))
            For i = 0 To FieldCount - 1
                t.Rows.Add(GetName(i), i, GetFieldType(i))
            Next
            Return t
        End Function
    End Class

    Public Class iDB2DataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As iDB2Command)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(selectCommandText As String, connection As iDB2Connection)
            Me.SelectCommand = New iDB2Command(selectCommandText, connection)
        End Sub

        Public Shadows Property SelectCommand As iDB2Command
            Get
                Return DirectCast(MyBase.SelectCommand, iDB2Command)
            End Get
            Set(value As iDB2Command)
                MyBase.SelectCommand = value
            End Set
        End Property
    End Class

    ' DB2 for i SQL that PostgreSQL does not take as the code writes it, put into PostgreSQL's form.
    Friend Module Db2Sql
        ' The last: FROM A, B JOIN C ON <a column of A>. DB2's ON sees A, PostgreSQL's once the comma is a CROSS JOIN.
        Private ReadOnly Rewrites As Tuple(Of Regex, String)() = {
            Tuple.Create(New Regex("\bTRIM\s*\(\s*([A-Za-z_][\w$#@]*(?:\.[A-Za-z_][\w$#@]*)?)\s*\)", RegexOptions.IgnoreCase), "TRIM(CAST($1 AS TEXT))"),
            Tuple.Create(New Regex("\s+CCSID\s+\d+", RegexOptions.IgnoreCase), ""),
            Tuple.Create(New Regex("\bNO\s+ORDER\b", RegexOptions.IgnoreCase), ""),
            Tuple.Create(New Regex("\bBLOB\s*\(\s*\d+\s*\)", RegexOptions.IgnoreCase), "bytea"),
            Tuple.Create(New Regex("\bCURRENT\s+(DATE|TIME|TIMESTAMP)\b", RegexOptions.IgnoreCase), "CURRENT_$1"),
            Tuple.Create(New Regex("'(\d\d)\.(\d\d)\.(\d{4})'"), "'$3-$2-$1'"),
            Tuple.Create(New Regex("'(\d\d)\.(\d\d)\.(\d\d)'"), "'$1:$2:$3'"),
            Tuple.Create(New Regex("([=<>]\s*-?\d+),(\d)"), "$1.$2"),
            Tuple.Create(New Regex("(\bFROM\s+[\w$#@.""]+(?:\s+(?!(?:LEFT|RIGHT|INNER|FULL|JOIN|WHERE)\b)\w+)?)\s*,\s*([\w$#@.""]+(?:\s+(?!(?:LEFT|RIGHT|INNER|FULL|JOIN|WHERE)\b)\w+)?\s+(?:LEFT|RIGHT|INNER|FULL|JOIN)\b)", RegexOptions.IgnoreCase), "$1 CROSS JOIN $2")
        }

        ' Nothing for a statement that has no PostgreSQL counterpart and changes no data (LABEL ON).
        Function Rewrite(sql As String) As String
            If Regex.IsMatch(sql, "^\s*LABEL\s+ON\b", RegexOptions.IgnoreCase) Then Return Nothing
            For Each r In Rewrites
                sql = r.Item1.Replace(sql, r.Item2)
            Next
            Return sql
        End Function

        ' dd.mm.yyyy and hh.mm.ss, DB2's European forms, in the forms PostgreSQL reads.
        Function DateTimeText(s As String) As String
            Dim m = Regex.Match(s, "^(\d\d)\.(\d\d)\.(\d{4})$")
            If m.Success Then Return m.Groups(3).Value & "-" & m.Groups(2).Value & "-" & m.Groups(1).Value
            m = Regex.Match(s, "^(\d\d)\.(\d\d)\.(\d\d)$")
            If m.Success Then Return m.Groups(1).Value & ":" & m.Groups(2).Value & ":" & m.Groups(3).Value
            Return s
        End Function

        Function FromPg(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is TimeSpan Then Return Date.MinValue.Add(DirectCast(v, TimeSpan))
            Return v
        End Function

        Function IsNameChar(c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c OrElse c = "@"c
        End Function

        ' An unquoted name as the server folds it.
        Function Fold(name As String) As String
            If name.StartsWith("""") Then Return name.Trim(""""c)
            Return name.ToLowerInvariant()
        End Function

        Function SplitArgs(args As String) As List(Of String)
            Dim result As New List(Of String)
            If args.Trim() = "" Then Return result
            Dim depth = 0
            Dim quote As Char = Nothing
            Dim start = 0
            For i = 0 To args.Length - 1
                Dim c = args(i)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "("c Then
                    depth += 1
                ElseIf c = ")"c Then
                    depth -= 1
                ElseIf c = ","c AndAlso depth = 0 Then
                    result.Add(args.Substring(start, i - start))
                    start = i + 1
                End If
            Next
            result.Add(args.Substring(start))
            Return result
        End Function
    End Module
End Namespace
