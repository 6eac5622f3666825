' Manages one DB2 for i connection that other code reuses through the Connection property to run
' commands. It is built from the stored Userid, Password and Serveraddress, or from arguments in
' one Connect overload. Every connect method first checks that the network is up, prompting the
' user with a retry/cancel box up to three times and returning False if it was down. Otherwise it
' builds a connection string and opens it, recording the outcome in a login flag shared by all
' instances. Open failures do not throw; they raise the shared ConnectionFailure event and the
' instance DataConnectionError event and return False. Close and Dispose release the connection
' afterwards.
Option Explicit On
Imports IBM.Data.DB2.iSeries
Imports System.Threading
Imports System.Globalization

Namespace Iseries
    ''' <summary>
    ''' Håndterer kontakten med iSeries (databaseserveren)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Server
        Implements IDisposable

        ''' <summary>
        ''' The explicit values 0 and 1 keep each choice's numeric form fixed even if the members
        ''' are reordered.
        ''' </summary>
        Public Enum OppdateringsValg
            Fetch = 0           ' Lese inn data
            Update = 1          ' Oppdater data
        End Enum

        ''' <summary>
        ''' Brukerid
        ''' </summary>
        ''' <remarks></remarks>
        Private _userid As String

        ''' <summary>
        ''' Passordet
        ''' </summary>
        ''' <remarks></remarks>
        Private _password As String

        ''' <summary>
        ''' Servernavn eller IP-addresse
        ''' </summary>
        ''' <remarks></remarks>
        Private _serveraddress As String

        ''' <summary>
        ''' Selve connectionobjektet
        ''' </summary>
        ''' <remarks></remarks>
        Private _connection As iDB2Connection

        ''' <summary>
        ''' Shared events are subscribed on the class itself, so a handler hears them no matter
        ''' which Server instance raised them.
        ''' </summary>
        Public Shared Event CloseDownBecauseOfNetworkFailure()
        Public Shared Event ConnectionFailure()
        ''' <summary>
        ''' Unlike the two shared events, this one is per instance; it is raised together with
        ''' ConnectionFailure on every failed open in Connect and SqlConnect.
        ''' </summary>
        Public Event DataConnectionError()

        ''' <summary>
        ''' Only ChangePSWConnect reads this value, sending it as the NewPWD keyword; the stored
        ''' password is not replaced by it.
        ''' </summary>
        Dim _NewPSW As String

        ''' <summary>
        ''' Set by the first Dispose call; it does not stop the connection cleanup in Dispose from
        ''' running again.
        ''' </summary>
        Private disposedValue As Boolean

        ''' <summary>
        ''' Hindrer en bruker i å logge inn mer enn en gang.
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared _isLoggedIn As Boolean = False

        ''' <summary>
        ''' Constructoren holder style.
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
        End Sub

        ''' <summary>
        ''' Must be set before ChangePSWConnect is called; otherwise an empty NewPWD value goes into
        ''' the connection string.
        ''' </summary>
        Property NewPSW As String
            Get
                Return _NewPSW
            End Get
            Set(value As String)
                _NewPSW = value
            End Set
        End Property

        ''' <summary>
        ''' Hindrer en bruker i å logge inn mer enn en gang.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property IsLoggedIn() As Boolean
            Get
                ' Because the backing field is shared, this reflects the last connect attempt made
                ' by any instance: success sets it and failure clears it.
                Return _isLoggedIn
            End Get
        End Property

        ''' <summary>
        ''' Lager parameterobjekt som skal brukes til en DB2Command under.
        ''' </summary>
        ''' <param name="navn">Navnet på spørringsvariabelen (feks: @repno)</param>
        ''' <param name="direction">Hva skal variabelen brukes til? (Bare les, bare skriv eller begge? mhp optimalisering av spørring)</param>
        ''' <param name="type"></param>
        ''' <param name="value">Selve verdien.</param>
        ''' <remarks>
        ''' Objektet er strengt tatt ikke statisk, men man kan likevel ikke bruke "sier"-haldgrepet (megetsigende)
        ''' </remarks>
        Public Shared Function LagParameter( _
           ByVal navn As String, _
           ByVal direction As ParameterDirection, _
           ByVal type As iDB2DbType, _
           ByVal value As String) As iDB2Parameter

            ' Needs no instance state, so callers can build parameters before any connection
            ' exists.
            Dim tmp As New iDB2Parameter(navn, type)
            tmp.Direction = direction
            ' The value is always passed as a string, whatever iDB2DbType was given for the
            ' parameter.
            tmp.Value = value
            Return tmp
        End Function

        Function ChangePSWConnect() As Boolean

            ' The same network guard opens every connect method, so they all behave alike when the
            ' network is down.
            If My.Computer.Network.IsAvailable = False Then
                Dim i As Integer = 0
                ' The loop ends when the network returns or after the third prompt, so the user
                ' sees at most three boxes.
                While My.Computer.Network.IsAvailable = False
                    i = i + 1

                    Dim resultat As MsgBoxResult = _
                        MsgBox("LordeVan WG kan ikke finne en aktiv nettverksforbindelse. Rett opp feilen og prøv igjen, eller avslutt programmet.", MsgBoxStyle.RetryCancel, "Netverkstilkobling mistet")
                    ' Cancel only raises the event and does not leave the loop; whether the
                    ' program closes is up to the event's handlers.
                    If resultat = MsgBoxResult.Cancel Then
                        RaiseEvent CloseDownBecauseOfNetworkFailure()
                    End If
                    If i = 3 Then
                        Exit While
                    End If
                End While
                ' Returns False even if the network came back after a retry, so the caller has to
                ' call again to connect.
                Return (False)
            Else
                Dim NewPSWConnection As Boolean = False
                Try
                    ' The Using block disposes this throwaway connection; _connection and the
                    ' login flag are not touched here.
                    Using Connection As New iDB2Connection(
                "DataSource=" & _serveraddress &
                ";UserID=" & _userid &
                ";Password=" & _password &
                ";NewPWD=" & NewPSW &
                ";datacompression=True;Connection Timeout=60;EnablePreFetch=true;")

                        With Connection
                            ' Opening is what sends the sign-on with NewPWD; the connection is
                            ' closed at once because only the sign-on is needed.
                            .Open()
                            .Close()
                        End With
                        ' Reached only if Open did not throw, so True means the server accepted
                        ' the sign-on.
                        NewPSWConnection = True
                    End Using
                Catch ex As Exception

                End Try
                ' Any exception is swallowed and shows up only as False; after a success, Password
                ' still holds the old value until the caller updates it.
                Return (NewPSWConnection)
            End If

        End Function

        ''' <summary>
        ''' Åpner kontakten med iSeries
        ''' </summary>
        ''' <param name="DoCheckOnOpen"> </param>
        ''' <returns>DB2Connection-objektet</returns>
        ''' <remarks></remarks>
        Function Connect(Optional ByVal DoCheckOnOpen As Boolean = True) As Boolean

            If My.Computer.Network.IsAvailable = False Then
                Dim i As Integer = 0
                While My.Computer.Network.IsAvailable = False
                    i = i + 1

                    Dim resultat As MsgBoxResult = _
                        MsgBox("LordeVan WG kan ikke finne en aktiv nettverksforbindelse. Rett opp feilen og prøv igjen, eller avslutt programmet.", MsgBoxStyle.RetryCancel, "Netverkstilkobling mistet")
                    If resultat = MsgBoxResult.Cancel Then
                        RaiseEvent CloseDownBecauseOfNetworkFailure()
                    End If
                    If i = 3 Then
                        Exit While
                    End If
                End While

                Return (False)
            Else
                Dim Connected As Boolean = False
                Try
                    ' DoCheckOnOpen only decides whether CheckConnectionOnOpen=true is added to
                    ' the connection string; both strings are otherwise identical.
                    If DoCheckOnOpen = True Then
                        _connection = New iDB2Connection(
                    "DataSource=" & _serveraddress &
                    ";UserID=" & _userid &
                    ";Password=" & _password &
                    ";datacompression=True;Connection Timeout=60;EnablePreFetch=true;CheckConnectionOnOpen=true;")
                    Else
                        _connection = New iDB2Connection(
                    "DataSource=" & _serveraddress &
                    ";UserID=" & _userid &
                    ";Password=" & _password &
                    ";datacompression=True;Connection Timeout=60;EnablePreFetch=true;")
                    End If

                    ' A failure here replaces the connection already stored in _connection, so
                    ' Connection keeps pointing at the unopened object.
                    _connection.Open()
                    _isLoggedIn = True
                    Connected = True
                    Return (Connected)
                Catch ex As Exception
                    ' The shared ConnectionFailure event fires before the instance
                    ' DataConnectionError event, and both fire before the login flag is cleared.
                    RaiseEvent ConnectionFailure()
                    RaiseEvent DataConnectionError()
                    _isLoggedIn = False
                    ' There is no Return on this path, so the function runs off its end and yields
                    ' the default False.
                    Connected = False
                    ' Closes the connection if the failure came after it had opened, so no open
                    ' connection is left behind.
                    If _connection IsNot Nothing Then
                        If _connection.State = ConnectionState.Open Then _connection.Close()
                    End If
                Finally

                End Try
            End If
        End Function


        ''' <summary>
        ''' Specifically built connect command for the SQL database
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SqlConnect() As Boolean

            If My.Computer.Network.IsAvailable = False Then
                Dim i As Integer = 0
                While My.Computer.Network.IsAvailable = False
                    i = i + 1

                    Dim resultat As MsgBoxResult = _
                        MsgBox("LordeVan WG kan ikke finne en aktiv nettverksforbindelse. Rett opp feilen og prøv igjen, eller avslutt programmet.", MsgBoxStyle.RetryCancel, "Netverkstilkobling mistet")
                    If resultat = MsgBoxResult.Cancel Then
                        RaiseEvent CloseDownBecauseOfNetworkFailure()
                    End If
                    If i = 3 Then
                        Exit While
                    End If
                End While

                Return (False)
            Else
                Dim Connected As Boolean = False
                Try
                    ' CurrentCulture can be read-only, so it is cloned before the separator is
                    ' changed; e.g. 12.5 then formats as "12,5".
                    Dim ci As CultureInfo = DirectCast(CultureInfo.CurrentCulture.Clone(), CultureInfo)
                    ci.NumberFormat.NumberDecimalSeparator = ","
                    ' The culture change stays on the calling thread after this method returns,
                    ' even when the open below fails.
                    Thread.CurrentThread.CurrentCulture = ci

                    ' Default Collection makes the server resolve unqualified table names in SQL
                    ' against that collection.
                    _connection = New iDB2Connection(
                "DataSource=" & _serveraddress &
                ";UserID=" & _userid &
                ";Password=" & _password &
                ";DataCompression=True" &
                ";Default Collection=" & SystemSettings.rl &
                ";Connection Timeout=60;EnablePreFetch=true;CheckConnectionOnOpen=true;")
                    _connection.Open()
                    _isLoggedIn = True
                    Connected = True
                    Return (Connected)
                Catch ex As Exception
                    RaiseEvent ConnectionFailure()
                    RaiseEvent DataConnectionError()
                    _isLoggedIn = False
                    Connected = False
                End Try
            End If

        End Function

        ''' <summary>
        ''' Kobler til et Database, slik at tensing av andre users kan ta test.
        ''' </summary>
        ''' <param name="userid"></param>
        ''' <param name="password"></param>
        ''' <param name="serveraddress"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Connect(ByVal userid As String, ByVal password As String, ByVal serveraddress As String) As Boolean
            If My.Computer.Network.IsAvailable = False Then
                Dim i As Integer = 0
                While My.Computer.Network.IsAvailable = False
                    i = i + 1

                    Dim resultat As MsgBoxResult = _
                        MsgBox("LordeVan WG kan ikke finne en aktiv nettverksforbindelse. Rett opp feilen og prøv igjen, eller avslutt programmet.", MsgBoxStyle.RetryCancel, "Netverkstilkobling mistet")
                    If resultat = MsgBoxResult.Cancel Then
                        RaiseEvent CloseDownBecauseOfNetworkFailure()
                    End If
                    If i = 3 Then
                        Exit While
                    End If
                End While

                Return (False)
            Else
                Dim Connected As Boolean = False
                Try
                    ' Uses the arguments instead of the stored fields; Userid, Password and
                    ' Serveraddress keep their old values for later calls.
                    _connection = New iDB2Connection(
                "DataSource=" & serveraddress &
                ";UserID=" & userid &
                ";Password=" & password &
                ";DataCompression=True" &
                ";Connection Timeout=60;EnablePreFetch=true;CheckConnectionOnOpen=true;")
                    _connection.Open()
                    _isLoggedIn = True
                    Connected = True
                    Return (Connected)
                Catch ex As Exception
                    RaiseEvent ConnectionFailure()
                    RaiseEvent DataConnectionError()
                    _isLoggedIn = False
                    Connected = False
                End Try
            End If
        End Function

        ''' <summary>
        ''' Sjekker om en forbindelse kan opprettes
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Returnerer FALSE hvis forbindelsen ikke kan etableres.</remarks>
        Function Check() As Boolean
            If My.Computer.Network.IsAvailable = False Then
                Dim i As Integer = 0
                While My.Computer.Network.IsAvailable = False
                    i = i + 1

                    Dim resultat As MsgBoxResult = _
                        MsgBox("LordeVan WG kan ikke finne en aktiv nettverksforbindelse. Rett opp feilen og prøv igjen, eller avslutt programmet.", MsgBoxStyle.RetryCancel, "Netverkstilkobling mistet")
                    If resultat = MsgBoxResult.Cancel Then
                        RaiseEvent CloseDownBecauseOfNetworkFailure()
                    End If
                    If i = 3 Then
                        Exit While
                    End If
                End While

                Return (False)

            Else
                Try
                    _connection = New iDB2Connection(
                "DataSource=" & _serveraddress &
                ";UserID=" & _userid &
                ";Password=" & _password &
                ";DataCompression=True;")
                    ' Connect(True) replaces _connection with a fresh one built from the stored
                    ' credentials, and its result is the answer.
                    Dim ok As Boolean = Connect(True)
                    ' The test connection is closed right away, but IsLoggedIn keeps whatever
                    ' value Connect set.
                    Close()
                    Return (ok)
                Catch ex As Exception
                    Return (False)
                End Try
            End If
        End Function

        ''' <summary>
        ''' Avslutter forbindelsen
        ''' </summary>
        ''' <remarks></remarks>
        Sub Close()
            Try
                ' Any exception is caught, so calling Close when no connection exists, or when it
                ' is already closed, does nothing.
                _connection.Close()
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' These three values are read at connect time, so changing them affects only later connect
        ''' calls, not an open connection.
        ''' </summary>
        Property Userid() As String
            Get
                Return _userid
            End Get
            Set(ByVal value As String)
                _userid = value
            End Set
        End Property

        Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Property Serveraddress() As String
            Get
                Return _serveraddress
            End Get
            Set(ByVal value As String)
                _serveraddress = value
            End Set
        End Property

        ''' <summary>
        ''' Selve Connection-objektet
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Connection As iDB2Connection
            Get
                ' Other code runs commands on this object, so a connect method must have succeeded
                ' before it is used.
                Return _connection
            End Get
            Set(ByVal value As iDB2Connection)
                _connection = value
            End Set
        End Property

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The disposing branch is empty; the real cleanup below runs whether or not this is
            ' the first call.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Dispose other state (managed) objects.
                End If
            End If
            Me.disposedValue = True
            ' Credentials are cleared only when a connection exists, and a second call finds
            ' Nothing and skips the block.
            If _connection IsNot Nothing Then
                _connection.Dispose()
                _connection = Nothing
                _userid = Nothing
                _password = Nothing
                _serveraddress = Nothing
            End If
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Suppresses finalization because the cleanup has already run.
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
