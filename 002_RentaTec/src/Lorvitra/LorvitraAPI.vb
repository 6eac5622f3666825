' Exchanges OAuth codes and refresh tokens with a remote token endpoint and keeps one token record
' per user in a DB2 table reached through an iSeries connection. Authorize turns an authorization
' code into tokens, which SaveApiAuth then inserts or updates together with the current local
' date, time and token lifetime. GetConnectionPropertis reads that record back into
' ConnectProperties, whose NeedsRefresh decides whether the stored lifetime has passed, and Renew
' posts the stored refresh token to get new tokens. ApiConnected and DisconnectApiAuth test for
' and delete the record, and every query keys on the upper-cased user name.
Imports Newtonsoft.Json

Namespace Lorvitra
Public Class LorvitraAPI

    ''' <summary>
    ''' Field initializers run in declaration order, so settings must stay above the three fields
    ''' that copy values from it; the values are read once, when the instance is created.
    ''' </summary>
    Private settings As New Settings
    Private root_url As String = settings.root_url
    Private client_id As String = settings.client_id
    Private secret As String = settings.secret

    ''' <summary>
    ''' Holds the token endpoint's JSON reply; the "sub" field lands in User and "defaultDomain" in
    ''' Domain.
    ''' </summary>
    Public Class JsonResponse
        <JsonProperty("access_token")> Public Property AccessToken As String
        <JsonProperty("refresh_token")> Public Property RefreshToken As String
        <JsonProperty("sub")> Public Property User As String
        <JsonProperty("defaultDomain")> Public Property Domain As String
        <JsonProperty("expires_in")> Public Property ExpiresIn As Integer
    End Class

    ''' <summary>
    ''' In-memory copy of one stored token record; the creation date and time come from separate
    ''' columns, so they are kept as two Date values.
    ''' </summary>
    Public Class ConnectProperties
        Public Property AccessToken As String
        Public Property User As String
        Public Property Domain As String
        Public Property DealerNr As String
        Public Property Created_at As Date
        Public Property Created_at_time As Date
        Public Property Expires_in_seconds As Long

        Public Sub New(AccessToken As String, User As String, Domain As String, DealerNr As String, CreatedAt As Date,
                       CreatedAtTime As Date, ExpiresInSeconds As Long)
            Me.AccessToken = AccessToken
            Me.User = User
            Me.Domain = Domain
            Me.DealerNr = DealerNr
            Me.Created_at = CreatedAt
            Me.Created_at_time = CreatedAtTime
            Me.Expires_in_seconds = ExpiresInSeconds
        End Sub

        ''' <summary>
        ''' Uses the date part of Created_at and the time part of Created_at_time, then adds the
        ''' lifetime; created at 10:00:00 with 3600 seconds expires at 11:00:00 and returns True
        ''' only after that. The blank record from GetConnectionPropertis (default dates, 0 seconds)
        ''' always counts as expired.
        ''' </summary>
        Public Function NeedsRefresh()
            Dim expiredDate As Date = New Date(Created_at.Year, Created_at.Month, Created_at.Day, Created_at_time.Hour _
                                 , Created_at_time.Minute, Created_at_time.Second)
            expiredDate = expiredDate.AddSeconds(Expires_in_seconds)
            Return Date.Now > expiredDate
        End Function
    End Class

    ''' <summary>
    ''' Sends a POST with an empty body to the token endpoint. The code and redirect URI go in the
    ''' escaped query string, and a null argument is sent as empty. Client id and secret are sent as
    ''' UTF-8 Base64 Basic credentials. The reply is only returned, so the caller must pass it to
    ''' SaveApiAuth to keep it, and HTTP failures surface as exceptions from UploadString.
    ''' </summary>
    Public Function Authorize(access_code As String, redirecturl As String) As JsonResponse
        Dim url As String = root_url & "/oauth/token?grant_type=authorization_code&code={0}&redirect_uri={1}"
        url = String.Format(url, Uri.EscapeDataString(If(access_code, "")), Uri.EscapeDataString(If(redirecturl, "")))
        Dim clientConnector As Net.WebClient = New Net.WebClient
        Dim auth As String = client_id & ":" & secret
        clientConnector.Headers.Add("Authorization", "Basic " &
                                    Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(auth)))
        Dim respString = clientConnector.UploadString(url, "")
        Return JsonConvert.DeserializeObject(Of JsonResponse)(respString)
    End Function

    ''' <summary>
    ''' Returns a record with empty strings, default dates and 0 seconds when the user has no row.
    ''' </summary>
    Public Function GetConnectionPropertis(server As Iseries.Server, user As String) As ConnectProperties
        Dim props As New ConnectProperties("", "", "", "", New Date, New Date, 0)
        Using command As New IBM.Data.DB2.iSeries.iDB2Command()
            command.Connection = server.Connection
            command.CommandText =
                "select ADIPFS token, ADIUFS domain, AFHNFS dealernr, ACRDFS opprettet_dato, ACRTFS opprettet_klokken, AEXAFS utloper_sekunder from DSB_MAZD.DSIA002 where ADUSFS=@bruker"
            command.Parameters.AddWithValue("@bruker", user.ToUpper())
            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
            If reader.Read Then
                ' Every text column is trimmed, and User is the upper-cased argument rather than a
                ' column value.
                props = New ConnectProperties(reader("token").ToString.Trim, user.ToUpper, reader("domain").ToString.Trim,
                                              reader("dealernr").ToString.Trim, CDate(reader("opprettet_dato")),
                                              CDate(reader("opprettet_klokken")), CLng(reader("utloper_sekunder")))
            End If
            reader.Close()
            reader = Nothing

        End Using
        Return props
    End Function

    ''' <summary>
    ''' When the user has no row, the refresh token stays empty and the request is still sent. The
    ''' new tokens are returned, not stored, so SaveApiAuth must follow for later calls to see them.
    ''' </summary>
    Public Function Renew(server As Iseries.Server, user As String) As JsonResponse

        'henter refreshtoken
        '-------------------
        Dim refreshtoken As String = ""
        Using command As New IBM.Data.DB2.iSeries.iDB2Command()
            command.Connection = server.Connection
            Dim sql As String = "select ADIRFS refresh_token from DSB_MAZD.DSIA002 where ADUSFS=@bruker"
            command.CommandText = sql
            command.Parameters.AddWithValue("@bruker", user.ToUpper)
            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
            If reader.Read Then
                refreshtoken = reader("refresh_token").ToString.Trim
            End If
            reader.Close()
            reader = Nothing
        End Using


        'Henter ny token og refresh token
        '--------------------------------
        Dim url As String = root_url & "/oauth/token?grant_type=refresh_token&refresh_token=" & Uri.EscapeDataString(refreshtoken)

        Dim clientConnector As Net.WebClient = New Net.WebClient
        Dim auth = client_id & ":" & secret
        clientConnector.Headers.Add("Authorization", "Basic " &
                                    Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(auth)))
        Dim respString = clientConnector.UploadString(url, "")
        Return JsonConvert.DeserializeObject(Of JsonResponse)(respString)
    End Function

    ''' <summary>
    ''' True only when a row exists whose token column is non-blank after trimming; any exception
    ''' while reading yields False.
    ''' </summary>
    Public Function ApiConnected(server As Iseries.Server, user As String) As Boolean
        Dim r As Boolean = False
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            command.Connection = server.Connection
            Dim sql As String = "select * from DSB_MAZD.DSIA002 where ADUSFS=@bruker and trim(ADIPFS)<>''"
            command.CommandText = sql
            command.Parameters.AddWithValue("@bruker", user.ToUpper)
            Try
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
                r = reader.Read
                reader.Close()
                reader = Nothing
            Catch ex As Exception

            End Try
        End Using

        Return r
    End Function

    ''' <summary>
    ''' Once the row is gone, ApiConnected returns False and Renew sends an empty refresh token.
    ''' </summary>
    Public Sub DisconnectApiAuth(server As Iseries.Server, user As String)
        Using command As New IBM.Data.DB2.iSeries.iDB2Command()
            command.Connection = server.Connection
            command.CommandText = "delete from DSB_MAZD.DSIA002 where ADUSFS=@bruker"
            command.Parameters.AddWithValue("@bruker", user.ToUpper)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts the user's row or updates the existing one, stamping it with the local time of this
    ''' call, which NeedsRefresh later compares against Date.Now.
    ''' </summary>
    Public Sub SaveApiAuth(server As Iseries.Server, user As String, forhnr As String, domain As String, token As String,
                           refreshtoken As String, expires_in As Integer)
        'Verdier for oppretting av recorden
        Dim created As Date = DateTime.Now
        ' Month, day, hour, minute and second are left-padded to two digits, so 9:05:07 is written
        ' as "09.05.07" and a date as year-month-day with dashes.
        Dim year As String = created.Year
        Dim month As String = created.Month
        If month.Length = 1 Then month = "0" & month
        Dim day As String = created.Day
        If day.Length = 1 Then day = "0" & day
        Dim hour As String = created.Hour
        If hour.Length = 1 Then hour = "0" & hour
        Dim minute As String = created.Minute
        If minute.Length = 1 Then minute = "0" & minute
        Dim second As String = created.Second
        If second.Length = 1 Then second = "0" & second
        Dim date_created As String = year & "-" & month & "-" & day
        Dim time_created As String = hour & "." & minute & "." & second

        'Oppdater eller oppretter iSeries record
        Using command As New IBM.Data.DB2.iSeries.iDB2Command()
            command.Connection = server.Connection
            Dim sql As String = "select * from DSB_MAZD.DSIA002 where ADUSFS=@bruker"
            command.CommandText = sql
            command.Parameters.AddWithValue("@bruker", user.ToUpper)
            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
            Dim alredyExist As Boolean = reader.Read
            reader.Close()
            reader = Nothing
            ' Clears the select's @bruker binding so both branches below can add their own
            ' parameters from scratch.
            command.Parameters.Clear()
            If alredyExist Then
                command.CommandText =
                    "update DSB_MAZD.DSIA002 set AFHNFS=@forhnr, ADIUFS=@domain, ADIPFS=@token" &
                    ", ADIRFS=@refreshtoken, ACRDFS='" & date_created & "', ACRTFS='" & time_created &
                    "', AEXAFS=" & expires_in & " where ADUSFS=@bruker"
                command.Parameters.AddWithValue("@forhnr", If(forhnr, ""))
                command.Parameters.AddWithValue("@domain", If(domain, ""))
                command.Parameters.AddWithValue("@token", If(token, ""))
                command.Parameters.AddWithValue("@refreshtoken", If(refreshtoken, ""))
                command.Parameters.AddWithValue("@bruker", user.ToUpper)
            Else
                command.CommandText =
                    "insert into DSB_MAZD.DSIA002 (ADUSFS,AFHNFS,ADIUFS,ADIPFS,ADIRFS,ACRDFS,ACRTFS,AEXAFS) values (" &
                    "@bruker,@forhnr,@domain,@token,@refreshtoken,'" &
                    date_created & "','" & time_created & "'," & expires_in & ")"
                command.Parameters.AddWithValue("@bruker", user.ToUpper)
                command.Parameters.AddWithValue("@forhnr", If(forhnr, ""))
                command.Parameters.AddWithValue("@domain", If(domain, ""))
                command.Parameters.AddWithValue("@token", If(token, ""))
                command.Parameters.AddWithValue("@refreshtoken", If(refreshtoken, ""))
            End If
            command.ExecuteNonQuery()
        End Using
    End Sub


End Class
End Namespace
