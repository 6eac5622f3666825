' Keeps several string-to-string settings tables in memory and stores each one as a single
' delimited text string, passed through a four-parameter stored procedure call on an iSeries
' connection. Each class inherits Dictionary(Of String, String), and all six use the same command
' text and parameter layout; they differ only in the user id and code they send. Assigning the
' Server property loads that table into the dictionary. Add, and where present AddRange and
' Delete, change the dictionary and then rewrite the whole table. The wire format is "key|value"
' pairs joined by ";", and Value is the key/value holder those methods take and return.
Imports RentaTec.Iseries
Imports IBM.Data.db2.iSeries

Namespace settings
''' <summary>
''' Per-user settings: the stored table is selected by the logged-in user's id together with the
''' code "DefVal".
''' </summary>
Public Class UserDefaultSettings
    Inherits Dictionary(Of String, String)

    ''' <summary>
    ''' Set only through the Server property, so every assignment also triggers a load.
    ''' </summary>
    Dim m_server As Server
    ''' <summary>
    ''' Every load and save in this class runs this same call; the direction of the transfer is told
    ''' apart only by the values placed in the parameters.
    ''' </summary>
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    ''' <summary>
    ''' The four parameter objects are fields, so each load and save reuses the same instances and
    ''' only changes their values.
    ''' </summary>
    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    ''' <summary>
    ''' InputOutput lets the call both receive the values set below and hand back data; LoadList
    ''' reads dataPar.Value after execution to get the stored string.
    ''' </summary>
    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    ''' <summary>
    ''' Assign this before calling any other member, because LoadList and SaveValues both
    ''' dereference it; if it is Nothing, Server.Connection throws NullReferenceException.
    ''' </summary>
    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            ' Loading happens as a side effect of assignment, so the connection must already be
            ' open when the property is set.
            LoadList()
        End Set
    End Property


    ''' <summary>
    ''' Fills the dictionary from the stored string. Existing entries are not cleared, so loaded
    ''' pairs overwrite matching keys and any other keys stay in memory.
    ''' </summary>
    Private Sub LoadList()
        ' If the connection is not open, nothing is loaded and no error is raised; the dictionary
        ' keeps whatever it held.
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' Using the current user's id is what separates these settings from DefaultValues,
                ' which sends the same code under "*FIRMA".
                uidPar.Value = Server.Userid
                codePar.Value = "DefVal"
                dataPar.Value = ""
                ' The load sends "01" in this slot and SaveValues sends "21"; apart from the data
                ' value, this is the only parameter that differs between the two calls.
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()
                ' Detaches the shared parameter objects from this command before it is disposed,
                ' so the same instances can be added to the next command.
                Cmd.Parameters.Clear()

                ' Trim removes surrounding blanks, so an empty or all-blank result loads nothing
                ' and leaves the dictionary unchanged.
                If dataPar.Value.ToString().Trim() <> "" Then
                    ' Example: "Lager|01;Vis|J" splits into "Lager|01" and "Vis|J", giving entries
                    ' Lager=01 and Vis=J. Every entry must contain "|"; an entry without one,
                    ' including the empty piece left by a trailing ";", makes parts(1) throw
                    ' IndexOutOfRangeException.
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        ' The indexer overwrites, so if a key appears twice the later pair wins.
                        ' Text after a second "|" in an entry is dropped, e.g. "a|b|c" stores a=b.
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Unlike Dictionary.Add, this overwrites an existing key instead of throwing. Every call saves
    ''' the entire dictionary, not only the changed pair. The returned Value is a new object holding
    ''' the same key and value.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function
    ''' <summary>
    ''' Applies all pairs first and then saves once, so a batch costs one call instead of one per
    ''' pair. It returns the same array that was passed in.
    ''' </summary>
    Public Function AddRange(ByVal keypar As Value()) As Value()
        For Each k As Value In keypar
            Me(k.Key) = k.Value
        Next
        SaveValues()
        Return keypar
    End Function
    ''' <summary>
    ''' Remove does nothing for an unknown key, but the table is still rewritten.
    ''' </summary>
    Public Sub Delete(ByVal key As String)
        Remove(key)
        SaveValues()
    End Sub

    ''' <summary>
    ''' Serializes the whole dictionary and sends it in one call. If the connection is not open, the
    ''' change stays only in memory and is lost on the next fresh load. Entries set directly through
    ''' the inherited indexer reach storage only when a later save runs.
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = Server.Userid

                ' Example: entries A=1 and B=2 become "A|1;B|2". An empty dictionary sends "",
                ' which stores an empty table. The ";" and "|" delimiters inside keys or values
                ' are not escaped here.
                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "DefVal"
                dataPar.Value = mydata
                ' This value is the save counterpart of the "01" sent in LoadList.
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
                Cmd.Parameters.Clear()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Company-wide texts stored under user id "*FIRMA" and code "Tekst", loaded and saved in the same
''' format as UserDefaultSettings.
''' </summary>
Public Class Tekster
    Inherits Dictionary(Of String, String)

    Dim m_server As Server
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            LoadList()
        End Set
    End Property


    Private Sub LoadList()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' A fixed id is sent in place of a user id, so every user shares this table.
                uidPar.Value = "*FIRMA"
                codePar.Value = "Tekst"
                dataPar.Value = ""
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()

                ' A blank result loads nothing; entries follow the same "key|value" split rules
                ' and throw on an entry without "|".
                If dataPar.Value.ToString().Trim() <> "" Then
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' This overload adjusts the value before storing it, and the returned Value carries the
    ''' adjusted text.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        ' Removing both delimiters keeps the saved string splittable back into the same pairs. For
        ' example, "a;b|c" is stored as "abc" rather than breaking into extra entries on the next
        ' load.
        Value = Value.Replace(";", "")
        Value = Value.Replace("|", "")
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function
    ''' <summary>
    ''' Stores values exactly as given and saves once after the loop.
    ''' </summary>
    Public Function AddRange(ByVal keypar As Value()) As Value()
        For Each k As Value In keypar
            Me(k.Key) = k.Value
        Next
        SaveValues()
        Return keypar
    End Function
    ''' <summary>
    ''' The table is rewritten even when the key was not present.
    ''' </summary>
    Public Sub Delete(ByVal key As String)
        Remove(key)
        SaveValues()
    End Sub

    ''' <summary>
    ''' Same serialization as UserDefaultSettings.SaveValues, under "*FIRMA"/"Tekst".
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = "*FIRMA"

                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "Tekst"
                dataPar.Value = mydata
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Company-wide defaults: it uses the same "DefVal" code as UserDefaultSettings but with user id
''' "*FIRMA", so the two keep separate tables.
''' </summary>
Public Class DefaultValues
    Inherits Dictionary(Of String, String)

    Dim m_server As Server
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            LoadList()
        End Set
    End Property


    Private Sub LoadList()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' The fixed id is what separates this table from the per-user one loaded with
                ' Server.Userid.
                uidPar.Value = "*FIRMA"
                codePar.Value = "DefVal"
                dataPar.Value = ""
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()

                If dataPar.Value.ToString().Trim() <> "" Then
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overwrites existing keys and then rewrites the entire "*FIRMA"/"DefVal" table.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function
    ''' <summary>
    ''' Saves once after all pairs are applied and returns the input array.
    ''' </summary>
    Public Function AddRange(ByVal keypar As Value()) As Value()
        For Each k As Value In keypar
            Me(k.Key) = k.Value
        Next
        SaveValues()
        Return keypar
    End Function
    ''' <summary>
    ''' Removes the key, if present, and then rewrites the table.
    ''' </summary>
    Public Sub Delete(ByVal key As String)
        Remove(key)
        SaveValues()
    End Sub

    ''' <summary>
    ''' Same "key|value;key|value" serialization; an empty dictionary stores an empty string.
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = "*FIRMA"

                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "DefVal"
                dataPar.Value = mydata
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Company-wide form values under "*FIRMA"/"FrmVals". Changes are persisted only through Add;
''' entries set or removed through the inherited dictionary members reach storage only on a later
''' Add.
''' </summary>
Public Class FormSettings
    Inherits Dictionary(Of String, String)

    Dim m_server As Server
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            LoadList()
        End Set
    End Property


    Private Sub LoadList()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' All users share this table.
                uidPar.Value = "*FIRMA"
                codePar.Value = "FrmVals"
                dataPar.Value = ""
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()

                If dataPar.Value.ToString().Trim() <> "" Then
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overwrites any existing key, then saves the whole dictionary.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function

    ''' <summary>
    ''' Serializes every entry as "key|value" joined by ";" and sends it under "FrmVals" if the
    ''' connection is open.
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = "*FIRMA"

                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "FrmVals"
                dataPar.Value = mydata
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Company-wide values under "*FIRMA"/"BrandVals". As in FormSettings, Add is the only member here
''' that saves.
''' </summary>
Public Class BrandSettings
    Inherits Dictionary(Of String, String)

    Dim m_server As Server
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            LoadList()
        End Set
    End Property


    Private Sub LoadList()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' All users share this table.
                uidPar.Value = "*FIRMA"
                codePar.Value = "BrandVals"
                dataPar.Value = ""
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()

                If dataPar.Value.ToString().Trim() <> "" Then
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overwrites any existing key, then rewrites the whole "BrandVals" table.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function

    ''' <summary>
    ''' Same serialization as the other classes; nothing is sent while the connection is closed.
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = "*FIRMA"

                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "BrandVals"
                dataPar.Value = mydata
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Company-wide values under "*FIRMA"/"ConfVals", with Add and AddRange to persist changes.
''' </summary>
Public Class OrdrebekreftelseValues
    Inherits Dictionary(Of String, String)

    Dim m_server As Server
    Dim cmdstr As String = "call ixneRa.dtp215R(?,?,?,?)"

    Dim uidPar As New iDB2Parameter("brukerid", iDB2DbType.iDB2Char)
    Dim codePar As New iDB2Parameter("kode", iDB2DbType.iDB2Char)
    Dim dataPar As New iDB2Parameter("data", iDB2DbType.iDB2Char)
    Dim returnPar As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)

    Public Sub New()
        uidPar.Direction = ParameterDirection.InputOutput
        codePar.Direction = ParameterDirection.InputOutput
        dataPar.Direction = ParameterDirection.InputOutput
        returnPar.Direction = ParameterDirection.InputOutput
    End Sub

    Public Property Server() As Server
        Get
            Return m_server
        End Get
        Set(ByVal value As Server)
            m_server = value
            LoadList()
        End Set
    End Property


    Private Sub LoadList()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                ' All users share this table.
                uidPar.Value = "*FIRMA"
                codePar.Value = "ConfVals"
                dataPar.Value = ""
                returnPar.Value = "01"
                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)
                Cmd.ExecuteNonQuery()

                If dataPar.Value.ToString().Trim() <> "" Then
                    Dim vars() As String = dataPar.Value.ToString().Trim().Split(";"c)
                    For i As Integer = 0 To vars.Length - 1
                        Dim parts() As String = vars(i).Split("|"c)
                        Me(parts(0)) = parts(1)
                    Next
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overwrites any existing key, then rewrites the whole "ConfVals" table.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal Value As String) As Value
        Dim myValue As New Value
        myValue.Key = Key
        myValue.Value = Value
        Me(Key) = Value
        SaveValues()
        Return myValue
    End Function
    ''' <summary>
    ''' Applies every pair and then saves once; a duplicate key in the array keeps its last value.
    ''' </summary>
    Public Function AddRange(ByVal keypar As Value()) As Value()
        For Each k As Value In keypar
            Me(k.Key) = k.Value
        Next
        SaveValues()
        Return keypar
    End Function

    ''' <summary>
    ''' Serializes the dictionary as "key|value;key|value" and sends it under "ConfVals" if the
    ''' connection is open.
    ''' </summary>
    Private Sub SaveValues()
        If Server.Connection.State = ConnectionState.Open Then
            Using Cmd As New iDB2Command()
                Cmd.Connection = Server.Connection
                Cmd.CommandText = cmdstr
                uidPar.Value = "*FIRMA"

                Dim mydata As String = ""
                For Each s As String In Keys
                    If mydata = "" Then
                        mydata = s.ToString() & "|" & Me(s)
                    Else
                        mydata = mydata & ";" & s.ToString() & "|" & Me(s)
                    End If
                Next

                codePar.Value = "ConfVals"
                dataPar.Value = mydata
                returnPar.Value = "21"

                Cmd.Parameters.Add(uidPar)
                Cmd.Parameters.Add(codePar)
                Cmd.Parameters.Add(dataPar)
                Cmd.Parameters.Add(returnPar)

                Cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' Plain key/value pair returned by each Add and taken as input by AddRange; its fields are public
''' and can be changed after return.
''' </summary>
Public Class Value
    Public Key As String
    Public Value As String

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Lets callers build the pairs for AddRange inline, e.g. New Value("A", "1").
    ''' </summary>
    Public Sub New(ByVal k As String, ByVal v As String)
        Key = k
        Value = v
    End Sub
End Class
End Namespace
