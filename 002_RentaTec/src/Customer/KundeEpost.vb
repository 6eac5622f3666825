' Stores one customer e-mail address and moves it to and from the IBM i database through stored
' procedure calls on the connection of a passed-in Server. Lagre and Slett both call
' ixneRa.dtp2043r with the same nine positional parameters. They differ only in the preset return
' code and sequence. HentEpostListe calls ixneRa.dtp077r and builds one KundeEpost per returned
' row. DBKey carries the row's sequence number, so an object read by HentEpostListe can go
' straight to Lagre for an update or to Slett for removal, while an object with DBKey 0 is saved
' as a new address.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Customer
Public Class KundeEpost
    ''' <summary>
    ''' Empty-string and zero defaults mean a freshly created object sends blank text and a DBKey of
    ''' 0, which Lagre treats as a new address.
    ''' </summary>
    Private _Epost As String = ""
    Private _KontaktType As String = ""
    ''' <summary>
    ''' Sequence number of the address within the customer; 0 marks an address not yet stored, and
    ''' HentEpostListe fills it from the sequence column.
    ''' </summary>
    Private _DBKey As Integer = 0
    Private _KundeID As Integer = 0

    Public Property Epost() As String
        Get
            Return _Epost
        End Get
        Set(ByVal value As String)
            _Epost = value
        End Set
    End Property

    Public Property KontaktType() As String
        Get
            Return _KontaktType
        End Get
        Set(ByVal value As String)
            _KontaktType = value
        End Set
    End Property

    Public Property DBKey() As Integer
        Get
            Return _DBKey
        End Get
        Set(ByVal value As Integer)
            _DBKey = value
        End Set
    End Property

    Public Property KundeID() As Integer
        Get
            Return _KundeID
        End Get
        Set(ByVal value As Integer)
            _KundeID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns only the address, so the object shows as its e-mail text wherever it is converted to
    ''' a string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Epost
    End Function

    ''' <summary>
    ''' Inserts or updates this address and returns a new KundeEpost built from the values the
    ''' procedure wrote back into its InputOutput parameters. The current instance is not changed,
    ''' so callers must use the returned object to see the assigned sequence. The return code left
    ''' by the procedure is not checked here, and driver errors propagate out of ExecuteNonQuery.
    ''' </summary>
    Public Function Lagre(ByVal server As Server) As KundeEpost
        Dim myEpost As New KundeEpost
        Using myCommand As New iDB2Command
            'kaller rutinen som legger til en adresse

            myCommand.Connection = server.Connection
            ' The nine placeholders are bound by position, so the Add calls below must keep this
            ' exact order, which Slett repeats.
            myCommand.CommandText = "call ixneRa.dtp2043r(?,?,?,?,?,?,?,?,?)"

            'Kundenr
            Dim myKundeNr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            myKundeNr.Direction = ParameterDirection.InputOutput
            myKundeNr.Value = KundeID
            '
            'Sekvens
            Dim mySekven As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            mySekven.Direction = ParameterDirection.InputOutput
            mySekven.Value = ""
            '
            'epost
            Dim myEpost1 As New iDB2Parameter("epostadresse", iDB2DbType.iDB2Char)
            myEpost1.Direction = ParameterDirection.InputOutput
            myEpost1.Value = Epost
            '
            'eposttype
            Dim myEposttype1 As New iDB2Parameter("eposttype", iDB2DbType.iDB2Char)
            myEposttype1.Direction = ParameterDirection.InputOutput
            ' The type is fixed to E on every call; the KontaktType property travels in the
            ' seventh parameter instead.
            myEposttype1.Value = "E"
            '
            'delsystemkode
            Dim mydelsystemkode1 As New iDB2Parameter("delsystemkode", iDB2DbType.iDB2Char)
            mydelsystemkode1.Direction = ParameterDirection.InputOutput
            mydelsystemkode1.Value = ""
            '
            'adressetype
            Dim myadressetype1 As New iDB2Parameter("adressetype", iDB2DbType.iDB2Char)
            myadressetype1.Direction = ParameterDirection.InputOutput
            myadressetype1.Value = ""
            '
            'Kontakttype
            Dim myIkkeDefinert As New iDB2Parameter("ikkedefinert", iDB2DbType.iDB2Char)
            myIkkeDefinert.Direction = ParameterDirection.InputOutput
            myIkkeDefinert.Value = KontaktType
            '
            'antall eposter
            Dim myAntallePosterNr1 As New iDB2Parameter("antall_eposter", iDB2DbType.iDB2Char)
            myAntallePosterNr1.Direction = ParameterDirection.InputOutput
            myAntallePosterNr1.Value = ""
            '
            'Returkode
            Dim myReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            myReturkode.Direction = ParameterDirection.InputOutput
            myReturkode.Value = ""
            '
            With myCommand.Parameters
                .Add(myKundeNr)
                .Add(mySekven)
                .Add(myEpost1)
                .Add(myEposttype1)
                .Add(mydelsystemkode1)
                .Add(myadressetype1)
                .Add(myIkkeDefinert)
                .Add(myAntallePosterNr1)
                .Add(myReturkode)
            End With
            '
            'sjekker om det er en ny epost : --- eller en postering
            If DBKey = 0 Then
                'gjør dette ved lagring av ny adresse
                myReturkode.Value = "22"
            Else
                ' An existing address is addressed by its stored sequence with return code 21;
                ' DBKey 0 leaves the sequence blank and sends 22. For example DBKey 3 sends
                ' sequence 3 and code 21.
                mySekven.Value = DBKey
                myReturkode.Value = "21"
            End If

            ' Every parameter is InputOutput, so after this call each Value holds what the
            ' procedure returned rather than what was sent.
            myCommand.ExecuteNonQuery()
            '
            With myEpost1
                myEpost.Epost = (.Value).ToString.Trim
            End With
            With myKundeNr
                ' KundeID and DBKey are Integer properties fed from trimmed strings through
                ' implicit conversion; a blank or non-numeric returned value would throw at this
                ' point.
                myEpost.KundeID = (.Value).ToString.Trim
            End With
            With myIkkeDefinert
                myEpost.KontaktType = (.Value).ToString.Trim
            End With
            With mySekven
                ' For a new address this is where the sequence assigned by the procedure reaches
                ' the caller.
                myEpost.DBKey = (.Value).ToString.Trim
            End With
        End Using

        Return myEpost
    End Function

    ''' <summary>
    ''' Deletes the address identified by KundeID and DBKey through the same procedure as Lagre,
    ''' with return code 23 preset. Returns True only when the procedure sets the return code to 00;
    ''' any other code, including one left unchanged, gives False.
    ''' </summary>
    Public Function Slett(ByVal server As Server) As Boolean
        Slett = False

        Using myCommand As New iDB2Command

            myCommand.Connection = server.Connection
            myCommand.CommandText = "call ixneRa.dtp2043r(?,?,?,?,?,?,?,?,?)"

            'Kundenr
            Dim myKundeNr As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            myKundeNr.Direction = ParameterDirection.InputOutput
            myKundeNr.Value = KundeID
            '
            'Sekvens
            Dim mySekven As New iDB2Parameter("sekvens", iDB2DbType.iDB2Char)
            mySekven.Direction = ParameterDirection.InputOutput
            mySekven.Value = DBKey
            '
            'epost
            Dim myEpost1 As New iDB2Parameter("epostadresse", iDB2DbType.iDB2Char)
            myEpost1.Direction = ParameterDirection.InputOutput
            myEpost1.Value = Epost
            '
            'eposttype
            Dim myEposttype1 As New iDB2Parameter("eposttype", iDB2DbType.iDB2Char)
            myEposttype1.Direction = ParameterDirection.InputOutput
            myEposttype1.Value = "E"
            '
            'delsystemkode
            Dim mydelsystemkode1 As New iDB2Parameter("delsystemkode", iDB2DbType.iDB2Char)
            mydelsystemkode1.Direction = ParameterDirection.InputOutput
            mydelsystemkode1.Value = ""
            '
            'adressetype
            Dim myadressetype1 As New iDB2Parameter("adressetype", iDB2DbType.iDB2Char)
            myadressetype1.Direction = ParameterDirection.InputOutput
            myadressetype1.Value = ""
            '
            'Kontakttype
            Dim myIkkeDefinert As New iDB2Parameter("ikkedefinert", iDB2DbType.iDB2Char)
            myIkkeDefinert.Direction = ParameterDirection.InputOutput
            myIkkeDefinert.Value = KontaktType
            '
            'antall eposter
            Dim myAntallePosterNr1 As New iDB2Parameter("antall_eposter", iDB2DbType.iDB2Char)
            myAntallePosterNr1.Direction = ParameterDirection.InputOutput
            myAntallePosterNr1.Value = ""
            '
            'Returkode
            Dim myReturkode As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            myReturkode.Direction = ParameterDirection.InputOutput
            myReturkode.Value = "23"
            '
            With myCommand.Parameters
                .Add(myKundeNr)
                .Add(mySekven)
                .Add(myEpost1)
                .Add(myEposttype1)
                .Add(mydelsystemkode1)
                .Add(myadressetype1)
                .Add(myIkkeDefinert)
                .Add(myAntallePosterNr1)
                .Add(myReturkode)
            End With
            '
            myCommand.ExecuteNonQuery()
            ' Trim removes any padding on the Char value before the comparison with 00.
            If myReturkode.Value.ToString.Trim = "00" Then
                Return True
            Else
                Return False
            End If
        End Using

    End Function

    ''' <summary>
    ''' Reads the customer's addresses from ixneRa.dtp077r and returns them as new KundeEpost
    ''' objects in reader order. An empty result gives an empty list, not Nothing. Rows with
    ''' sequence 1 are left out unless visAlle is True.
    ''' </summary>
    Public Shared Function HentEpostListe(ByVal kundeID As String, ByVal server As Server, Optional visAlle As Boolean = False) As List(Of KundeEpost)
        Dim myListe As New List(Of KundeEpost)

        Using myCommand As New iDB2Command
            Dim myReader As iDB2DataReader

            myCommand.CommandText = "call ixneRa.dtp077r(?)"
            myCommand.Connection = server.Connection

            Dim mykunde As New iDB2Parameter("kundenr", iDB2DbType.iDB2Char)
            mykunde.Direction = ParameterDirection.InputOutput
            mykunde.Value = kundeID

            myCommand.Parameters.Add(mykunde)
            myReader = myCommand.ExecuteReader

            While myReader.Read
                '
                'Hopper over epostadressen som ligger i RefMed som er hoved epost (sekvensnr 1)
                'Disse epostadressene kan hentes fra informasjonen i kundeinfo-feltene og visingen på skjermbildet
                If myReader("SEKVENS") = "1" And visAlle = False Then
                    Continue While
                End If
                '
                Dim myEpost As New KundeEpost
                myEpost.Epost = (myReader("epostadresse")).ToString.Trim
                ' A blank KODE3, such as one made only of spaces, is stored as contact type P, so
                ' this list never yields an empty KontaktType.
                If (myReader("KODE3")).ToString.Trim = "" Then
                    myEpost.KontaktType = "P"
                Else
                    myEpost.KontaktType = (myReader("KODE3")).ToString.Trim
                End If
                ' The string customer number passed in is converted to the Integer KundeID for
                ' every row; it is not read from the result set.
                myEpost.KundeID = kundeID
                myEpost.DBKey = (myReader("sekvens")).ToString.Trim
                myListe.Add(myEpost)
            End While

            ' The reader is closed before the Using block disposes the command.
            myReader.Close()
            myReader = Nothing

        End Using

        Return myListe

    End Function

End Class
End Namespace
