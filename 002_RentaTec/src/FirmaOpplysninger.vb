' Reads and writes company-wide settings on an IBM i system through the DB2 for i .NET provider,
' using the connection held by the passed iseries.Server. Most methods call a stored procedure in
' the ixnera library. Each of these methods builds InputOutput CHAR parameters seeded with empty
' strings and a return-code value, adds them in the procedure's positional order, executes the
' call, and copies the trimmed outputs into this object's properties (LastInn, LastInn_B) or into
' a new MasterregisterDelelager or MasterregisterBiladmin. The image and internal-customer methods
' instead run SQL directly against IMG, INTERNKNR and RESK tables in libraries named by
' SystemSettings. No method opens or closes the connection, and some methods catch their own
' failures while others let them reach the caller.
Imports System.Drawing
Imports System.IO
Imports IBM.Data.DB2.iSeries
''' <summary>
''' An instance carries the company fields filled by LastInn or LastInn_B. The Shared functions need
''' no instance and return their own results, so calling them never changes a loaded instance.
''' </summary>
Public Class FirmaOpplysninger
    ''' <summary>
    ''' Looks up one value for a customer number through procedure dtp329r and returns it trimmed.
    ''' The customer number is sent as InputOutput, but only the vatkode output is read back. The
    ''' return-code parameter goes in as "01" and its value after the call is not examined, so the
    ''' result is whatever the procedure left in vatkode.
    ''' </summary>
    Public Shared Function VelvivikHentVatNo(ByVal kundenr As String, server As iseries.Server) As String
        VelvivikHentVatNo = ""

        Using komm As New iDB2Command
            komm.Connection = server.Connection
            ' The three ? markers bind to the parameters by position, so the Add order below must
            ' stay kundenr, vatkode, returkode.
            komm.CommandText = "call ixneRa.dtp329r(?,?,?)"
            ' CHAR parameters come back blank-padded to the procedure's field length, which is why
            ' every value read after a call in this class is trimmed.
            Dim kundenummer As iDB2Parameter = New iDB2Parameter("kundenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kundenummer.Direction = ParameterDirection.InputOutput
            kundenummer.Value = kundenr
            Dim vatkode As iDB2Parameter = New iDB2Parameter("vatkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            vatkode.Direction = ParameterDirection.InputOutput
            vatkode.Value = ""
            Dim returkode As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            returkode.Value = "01"

            With komm.Parameters
                .Add(kundenummer)
                .Add(vatkode)
                .Add(returkode)
            End With
            ' ExecuteNonQuery needs the server's connection to be open already; this method
            ' neither opens nor closes it.
            komm.ExecuteNonQuery()

            ' A Return inside Using still disposes the command before the caller gets the value.
            ' Value.ToString on a DBNull gives an empty string, so a null output returns "".
            Return vatkode.Value.ToString.Trim
        End Using
    End Function


    ''' <summary>
    ''' The public string properties from here down to Underavvikling are plain holders. Within this
    ''' class only LastInn and LastInn_B assign them, each with a trimmed procedure output, and they
    ''' stay Nothing until one of those methods runs.
    ''' </summary>
    Public Property Firmanavn() As String
        Get
            Return _firmanavn
        End Get
        Set(value As String)
            _firmanavn = value
        End Set
    End Property
    Dim _firmanavn As String

    Public Property Firmaadresse1() As String
        Get
            Return _firmaadresse1
        End Get
        Set(value As String)
            _firmaadresse1 = value
        End Set
    End Property
    Dim _firmaadresse1 As String
    Public Property Firmaadresse2() As String
        Get
            Return _firmaadresse2
        End Get
        Set(value As String)
            _firmaadresse2 = value
        End Set
    End Property
    Dim _firmaadresse2 As String
    Public Property Firmapostadresse() As String
        Get
            Return _firmapostadresse
        End Get
        Set(value As String)
            _firmapostadresse = value
        End Set
    End Property
    Dim _firmapostadresse As String
    Public Property Firmatelefon() As String
        Get
            Return _firmatelefon
        End Get
        Set(value As String)
            _firmatelefon = value
        End Set
    End Property
    Dim _firmatelefon As String
    Public Property Firmafax() As String
        Get
            Return _firmafax
        End Get
        Set(value As String)
            _firmafax = value
        End Set
    End Property
    Dim _firmafax As String
    Public Property Firmabankgiro() As String
        Get
            Return _firmabankgiro
        End Get
        Set(value As String)
            _firmabankgiro = value
        End Set
    End Property
    Dim _firmabankgiro As String
    Public Property Aksjekapitaltekst() As String
        Get
            Return _aksjekapitaltekst
        End Get
        Set(value As String)
            _aksjekapitaltekst = value
        End Set
    End Property
    Dim _aksjekapitaltekst As String
    Public Property Aksjekapitalbelop() As String
        Get
            Return _aksjekapitalbelop
        End Get
        Set(value As String)
            _aksjekapitalbelop = value
        End Set
    End Property
    Dim _aksjekapitalbelop As String
    Public Property Heravinnbetalttekst() As String
        Get
            Return _heravinnbetalttekst
        End Get
        Set(value As String)
            _heravinnbetalttekst = value
        End Set
    End Property
    Dim _heravinnbetalttekst As String
    Public Property Heravinnbetaltbelop() As String
        Get
            Return _heravinnbetaltbelop
        End Get
        Set(value As String)
            _heravinnbetaltbelop = value
        End Set
    End Property
    Dim _heravinnbetaltbelop As String
    Public Property Selskapsformledetekst() As String
        Get
            Return _selskapsformledetekst
        End Get
        Set(value As String)
            _selskapsformledetekst = value
        End Set
    End Property
    Dim _selskapsformledetekst As String
    ''' <summary>
    ''' Selskapsform is stored in _selskapsformtekst and is filled from the procedure parameter
    ''' named selskapsformtekst, so the property name is the only one without the suffix.
    ''' </summary>
    Public Property Selskapsform() As String
        Get
            Return _selskapsformtekst
        End Get
        Set(value As String)
            _selskapsformtekst = value
        End Set
    End Property
    Dim _selskapsformtekst As String
    Public Property Foretaksnummerledetekst() As String
        Get
            Return _foretaksnummerledetekst
        End Get
        Set(value As String)
            _foretaksnummerledetekst = value
        End Set
    End Property
    Dim _foretaksnummerledetekst As String
    Public Property Foretaksnummer() As String
        Get
            Return _foretaksnummer
        End Get
        Set(value As String)
            _foretaksnummer = value
        End Set
    End Property
    Dim _foretaksnummer As String
    Public Property Hovedkontorledetekst() As String
        Get
            Return _hovedkontorledetekst
        End Get
        Set(value As String)
            _hovedkontorledetekst = value
        End Set
    End Property
    Dim _hovedkontorledetekst As String
    Public Property Hovedkontornavn() As String
        Get
            Return _hovedkontornavn
        End Get
        Set(value As String)
            _hovedkontornavn = value
        End Set
    End Property
    Dim _hovedkontornavn As String
    Public Property Hovedkontoradresse1() As String
        Get
            Return _hovedkontoradresse1
        End Get
        Set(value As String)
            _hovedkontoradresse1 = value
        End Set
    End Property
    Dim _hovedkontoradresse1 As String
    Public Property Hovedkontoradresse2() As String
        Get
            Return _hovedkontoradresse2
        End Get
        Set(value As String)
            _hovedkontoradresse2 = value
        End Set
    End Property
    Dim _hovedkontoradresse2 As String
    Public Property Hovedkontorpostadresse() As String
        Get
            Return _hovedkontorpostadresse
        End Get
        Set(value As String)
            _hovedkontorpostadresse = value
        End Set
    End Property
    Dim _hovedkontorpostadresse As String
    Public Property Underavvikling() As String
        Get
            Return _underavvikling
        End Get
        Set(value As String)
            _underavvikling = value
        End Set
    End Property
    Dim _underavvikling As String
    ''' <summary>
    ''' Loads all the company fields through DAP2021r. It differs from LastInn only in the procedure
    ''' it calls and in a 23rd parameter, prefix, which it sends as "B". The 21 output fields and
    ''' their order are the same, and both methods overwrite every property on each call.
    ''' </summary>
    Public Sub LastInn_B(ByVal server As iseries.Server)
        Using cmd As New iDB2Command
            With cmd
                ' The 23 markers are the 21 field parameters, then returkode, then prefix,
                ' matching the Add order below. Adding or removing a field means changing the
                ' marker count, the Add list and the copy-back block together.
                .CommandText = "Call ixnera.DAP2021r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection


                ' Every field parameter follows the same pattern: an InputOutput CHAR seeded with
                ' "", so the procedure receives blanks and returns its value in the same slot.
                Dim firmanvn As iDB2Parameter = New iDB2Parameter("firmanavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmanvn.Direction = ParameterDirection.InputOutput
                firmanvn.Value = ""
                Dim faresad1 As iDB2Parameter = New iDB2Parameter("firmaadresse1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faresad1.Direction = ParameterDirection.InputOutput
                faresad1.Value = ""
                Dim faresad2 As iDB2Parameter = New iDB2Parameter("firmaadresse2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faresad2.Direction = ParameterDirection.InputOutput
                faresad2.Value = ""
                Dim firmapostadr As iDB2Parameter = New iDB2Parameter("firmapostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmapostadr.Direction = ParameterDirection.InputOutput
                firmapostadr.Value = ""
                Dim firmatelefon As iDB2Parameter = New iDB2Parameter("firmatelefon", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmatelefon.Direction = ParameterDirection.InputOutput
                firmatelefon.Value = ""
                Dim firmafax As iDB2Parameter = New iDB2Parameter("firmafax", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmafax.Direction = ParameterDirection.InputOutput
                firmafax.Value = ""
                Dim bankgiro As iDB2Parameter = New iDB2Parameter("firmabankgiro", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                bankgiro.Direction = ParameterDirection.InputOutput
                bankgiro.Value = ""
                Dim aksjekapitaltekst As iDB2Parameter = New iDB2Parameter("aksjekapitaltekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                aksjekapitaltekst.Direction = ParameterDirection.InputOutput
                aksjekapitaltekst.Value = ""
                Dim aksjekapitalbelop As iDB2Parameter = New iDB2Parameter("aksjekapitalbelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                aksjekapitalbelop.Direction = ParameterDirection.InputOutput
                aksjekapitalbelop.Value = ""
                Dim heravinnbetalttekst As iDB2Parameter = New iDB2Parameter("heravinnbetalttekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                heravinnbetalttekst.Direction = ParameterDirection.InputOutput
                heravinnbetalttekst.Value = ""
                Dim heravinnbetaltbelop As iDB2Parameter = New iDB2Parameter("heravinnbetaltbelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                heravinnbetaltbelop.Direction = ParameterDirection.InputOutput
                heravinnbetaltbelop.Value = ""
                Dim selskapsformledetekst As iDB2Parameter = New iDB2Parameter("selskapsformledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                selskapsformledetekst.Direction = ParameterDirection.InputOutput
                selskapsformledetekst.Value = ""
                Dim selskapsform As iDB2Parameter = New iDB2Parameter("selskapsformtekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                selskapsform.Direction = ParameterDirection.InputOutput
                selskapsform.Value = ""
                Dim foretaksnummerledetekst As iDB2Parameter = New iDB2Parameter("foretaksnummerledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                foretaksnummerledetekst.Direction = ParameterDirection.InputOutput
                foretaksnummerledetekst.Value = ""
                Dim foretaksnummer As iDB2Parameter = New iDB2Parameter("foretaksnummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                foretaksnummer.Direction = ParameterDirection.InputOutput
                foretaksnummer.Value = ""
                Dim hovedkontorledetekst As iDB2Parameter = New iDB2Parameter("hovedkontorledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontorledetekst.Direction = ParameterDirection.InputOutput
                hovedkontorledetekst.Value = ""
                Dim hovedkontornavn As iDB2Parameter = New iDB2Parameter("hovedkontornavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontornavn.Direction = ParameterDirection.InputOutput
                hovedkontornavn.Value = ""
                Dim hovedkontoradr1 As iDB2Parameter = New iDB2Parameter("hovedkontoradresse1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontoradr1.Direction = ParameterDirection.InputOutput
                hovedkontoradr1.Value = ""
                Dim hovedkontoradr2 As iDB2Parameter = New iDB2Parameter("hovedkontoradresse2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontoradr2.Direction = ParameterDirection.InputOutput
                hovedkontoradr2.Value = ""
                Dim hovedkontorpostadr As iDB2Parameter = New iDB2Parameter("hovedkontorpostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontorpostadr.Direction = ParameterDirection.InputOutput
                hovedkontorpostadr.Value = ""
                Dim underavvikling As iDB2Parameter = New iDB2Parameter("underavvikling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                underavvikling.Direction = ParameterDirection.InputOutput
                underavvikling.Value = ""
                ' returkode goes in as "01" in the 22nd position, after all the field parameters.
                ' It is not copied into any property.
                Dim retur As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "01"

                ' prefix is the only input this method sets to a non-empty value. It is added last
                ' because it fills the 23rd marker.
                Dim prefix As iDB2Parameter = New iDB2Parameter("prefix", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prefix.Direction = ParameterDirection.InputOutput
                prefix.Value = "B"

                With .Parameters
                    .Add(firmanvn)
                    .Add(faresad1)
                    .Add(faresad2)
                    .Add(firmapostadr)
                    .Add(firmatelefon)
                    .Add(firmafax)
                    .Add(bankgiro)
                    .Add(aksjekapitaltekst)
                    .Add(aksjekapitalbelop)
                    .Add(heravinnbetalttekst)
                    .Add(heravinnbetaltbelop)
                    .Add(selskapsformledetekst)
                    .Add(selskapsform)
                    .Add(foretaksnummerledetekst)
                    .Add(foretaksnummer)
                    .Add(hovedkontorledetekst)
                    .Add(hovedkontornavn)
                    .Add(hovedkontoradr1)
                    .Add(hovedkontoradr2)
                    .Add(hovedkontorpostadr)
                    .Add(underavvikling)
                    .Add(retur)
                    .Add(prefix)
                End With
                ' Copy-back happens only after ExecuteNonQuery returns normally. If the call
                ' throws, no property is touched and the instance keeps whatever an earlier load
                ' left.
                .ExecuteNonQuery()

                ' Values are copied by variable, not by position. Reordering these assignments is
                ' harmless, but reordering the Add list above would move data into the wrong
                ' procedure fields.
                With Me
                    .Firmanavn = firmanvn.Value.ToString.Trim
                    .Firmaadresse1 = faresad1.Value.ToString.Trim
                    .Firmaadresse2 = faresad2.Value.ToString.Trim
                    .Firmapostadresse = firmapostadr.Value.ToString.Trim
                    .Firmatelefon = firmatelefon.Value.ToString.Trim
                    .Firmafax = firmafax.Value.ToString.Trim
                    .Firmabankgiro = bankgiro.Value.ToString.Trim
                    .Aksjekapitaltekst = aksjekapitaltekst.Value.ToString.Trim
                    .Aksjekapitalbelop = aksjekapitalbelop.Value.ToString.Trim
                    .Heravinnbetalttekst = heravinnbetalttekst.Value.ToString.Trim
                    .Heravinnbetaltbelop = heravinnbetaltbelop.Value.ToString.Trim
                    .Selskapsformledetekst = selskapsformledetekst.Value.ToString.Trim
                    .Selskapsform = selskapsform.Value.ToString.Trim
                    .Foretaksnummerledetekst = foretaksnummerledetekst.Value.ToString.Trim
                    .Foretaksnummer = foretaksnummer.Value.ToString.Trim
                    .Hovedkontorledetekst = hovedkontorledetekst.Value.ToString.Trim
                    .Hovedkontornavn = hovedkontornavn.Value.ToString.Trim
                    .Hovedkontoradresse1 = hovedkontoradr1.Value.ToString.Trim
                    .Hovedkontoradresse2 = hovedkontoradr2.Value.ToString.Trim
                    .Hovedkontorpostadresse = hovedkontorpostadr.Value.ToString.Trim
                    .Underavvikling = underavvikling.Value.ToString.Trim
                End With
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Loads the same 21 company fields as LastInn_B, but through DAP202r with 22 markers and no
    ''' prefix parameter. The two parameter lists are identical up to returkode, so a field added to
    ''' one method is not picked up by the other.
    ''' </summary>
    Public Sub LastInn(ByVal server As iseries.Server)
        Using cmd As New iDB2Command
            With cmd
                ' The 22 markers are the 21 fields followed by returkode, in the Add order below.
                .CommandText = "Call ixnera.DAP202r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                .Connection = server.Connection


                Dim firmanvn As iDB2Parameter = New iDB2Parameter("firmanavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmanvn.Direction = ParameterDirection.InputOutput
                firmanvn.Value = ""
                Dim faresad1 As iDB2Parameter = New iDB2Parameter("firmaadresse1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faresad1.Direction = ParameterDirection.InputOutput
                faresad1.Value = ""
                Dim faresad2 As iDB2Parameter = New iDB2Parameter("firmaadresse2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faresad2.Direction = ParameterDirection.InputOutput
                faresad2.Value = ""
                Dim firmapostadr As iDB2Parameter = New iDB2Parameter("firmapostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmapostadr.Direction = ParameterDirection.InputOutput
                firmapostadr.Value = ""
                Dim firmatelefon As iDB2Parameter = New iDB2Parameter("firmatelefon", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmatelefon.Direction = ParameterDirection.InputOutput
                firmatelefon.Value = ""
                Dim firmafax As iDB2Parameter = New iDB2Parameter("firmafax", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                firmafax.Direction = ParameterDirection.InputOutput
                firmafax.Value = ""
                Dim bankgiro As iDB2Parameter = New iDB2Parameter("firmabankgiro", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                bankgiro.Direction = ParameterDirection.InputOutput
                bankgiro.Value = ""
                Dim aksjekapitaltekst As iDB2Parameter = New iDB2Parameter("aksjekapitaltekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                aksjekapitaltekst.Direction = ParameterDirection.InputOutput
                aksjekapitaltekst.Value = ""
                Dim aksjekapitalbelop As iDB2Parameter = New iDB2Parameter("aksjekapitalbelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                aksjekapitalbelop.Direction = ParameterDirection.InputOutput
                aksjekapitalbelop.Value = ""
                Dim heravinnbetalttekst As iDB2Parameter = New iDB2Parameter("heravinnbetalttekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                heravinnbetalttekst.Direction = ParameterDirection.InputOutput
                heravinnbetalttekst.Value = ""
                Dim heravinnbetaltbelop As iDB2Parameter = New iDB2Parameter("heravinnbetaltbelop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                heravinnbetaltbelop.Direction = ParameterDirection.InputOutput
                heravinnbetaltbelop.Value = ""
                Dim selskapsformledetekst As iDB2Parameter = New iDB2Parameter("selskapsformledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                selskapsformledetekst.Direction = ParameterDirection.InputOutput
                selskapsformledetekst.Value = ""
                Dim selskapsform As iDB2Parameter = New iDB2Parameter("selskapsformtekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                selskapsform.Direction = ParameterDirection.InputOutput
                selskapsform.Value = ""
                Dim foretaksnummerledetekst As iDB2Parameter = New iDB2Parameter("foretaksnummerledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                foretaksnummerledetekst.Direction = ParameterDirection.InputOutput
                foretaksnummerledetekst.Value = ""
                Dim foretaksnummer As iDB2Parameter = New iDB2Parameter("foretaksnummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                foretaksnummer.Direction = ParameterDirection.InputOutput
                foretaksnummer.Value = ""
                Dim hovedkontorledetekst As iDB2Parameter = New iDB2Parameter("hovedkontorledetekst", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontorledetekst.Direction = ParameterDirection.InputOutput
                hovedkontorledetekst.Value = ""
                Dim hovedkontornavn As iDB2Parameter = New iDB2Parameter("hovedkontornavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontornavn.Direction = ParameterDirection.InputOutput
                hovedkontornavn.Value = ""
                Dim hovedkontoradr1 As iDB2Parameter = New iDB2Parameter("hovedkontoradresse1", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontoradr1.Direction = ParameterDirection.InputOutput
                hovedkontoradr1.Value = ""
                Dim hovedkontoradr2 As iDB2Parameter = New iDB2Parameter("hovedkontoradresse2", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontoradr2.Direction = ParameterDirection.InputOutput
                hovedkontoradr2.Value = ""
                Dim hovedkontorpostadr As iDB2Parameter = New iDB2Parameter("hovedkontorpostadresse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                hovedkontorpostadr.Direction = ParameterDirection.InputOutput
                hovedkontorpostadr.Value = ""
                Dim underavvikling As iDB2Parameter = New iDB2Parameter("underavvikling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                underavvikling.Direction = ParameterDirection.InputOutput
                underavvikling.Value = ""
                Dim retur As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retur.Direction = ParameterDirection.InputOutput
                retur.Value = "01"

                With .Parameters
                    .Add(firmanvn)
                    .Add(faresad1)
                    .Add(faresad2)
                    .Add(firmapostadr)
                    .Add(firmatelefon)
                    .Add(firmafax)
                    .Add(bankgiro)
                    .Add(aksjekapitaltekst)
                    .Add(aksjekapitalbelop)
                    .Add(heravinnbetalttekst)
                    .Add(heravinnbetaltbelop)
                    .Add(selskapsformledetekst)
                    .Add(selskapsform)
                    .Add(foretaksnummerledetekst)
                    .Add(foretaksnummer)
                    .Add(hovedkontorledetekst)
                    .Add(hovedkontornavn)
                    .Add(hovedkontoradr1)
                    .Add(hovedkontoradr2)
                    .Add(hovedkontorpostadr)
                    .Add(underavvikling)
                    .Add(retur)
                End With
                ' As in LastInn_B, an exception here leaves every property at its previous value,
                ' because the copy-back block is never reached.
                .ExecuteNonQuery()

                With Me
                    .Firmanavn = firmanvn.Value.ToString.Trim
                    .Firmaadresse1 = faresad1.Value.ToString.Trim
                    .Firmaadresse2 = faresad2.Value.ToString.Trim
                    .Firmapostadresse = firmapostadr.Value.ToString.Trim
                    .Firmatelefon = firmatelefon.Value.ToString.Trim
                    .Firmafax = firmafax.Value.ToString.Trim
                    .Firmabankgiro = bankgiro.Value.ToString.Trim
                    .Aksjekapitaltekst = aksjekapitaltekst.Value.ToString.Trim
                    .Aksjekapitalbelop = aksjekapitalbelop.Value.ToString.Trim
                    .Heravinnbetalttekst = heravinnbetalttekst.Value.ToString.Trim
                    .Heravinnbetaltbelop = heravinnbetaltbelop.Value.ToString.Trim
                    .Selskapsformledetekst = selskapsformledetekst.Value.ToString.Trim
                    .Selskapsform = selskapsform.Value.ToString.Trim
                    .Foretaksnummerledetekst = foretaksnummerledetekst.Value.ToString.Trim
                    .Foretaksnummer = foretaksnummer.Value.ToString.Trim
                    .Hovedkontorledetekst = hovedkontorledetekst.Value.ToString.Trim
                    .Hovedkontornavn = hovedkontornavn.Value.ToString.Trim
                    .Hovedkontoradresse1 = hovedkontoradr1.Value.ToString.Trim
                    .Hovedkontoradresse2 = hovedkontoradr2.Value.ToString.Trim
                    .Hovedkontorpostadresse = hovedkontorpostadr.Value.ToString.Trim
                    .Underavvikling = underavvikling.Value.ToString.Trim
                End With
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Builds a new MasterregisterDelelager from procedure dap204r. All 14 data parameters are sent
    ''' empty and read back trimmed as strings. None is parsed or checked, so flag-like values reach
    ''' the caller exactly as the procedure returns them, minus padding.
    ''' </summary>
    Public Shared Function HentMasterregisterDelelager(ByVal server As iseries.Server) As MasterregisterDelelager

        Dim myMasterregisterDelelager As MasterregisterDelelager
        myMasterregisterDelelager = New MasterregisterDelelager
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' The 15 markers are the 14 data fields followed by returkode, matching the Add order
            ' below.
            cmd.CommandText = "Call ixnera.dap204r(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Dim skjermid As iDB2Parameter = New iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skjermid.Direction = ParameterDirection.InputOutput
            skjermid.Value = ""
            Dim lagernummer As iDB2Parameter = New iDB2Parameter("lagernummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            lagernummer.Direction = ParameterDirection.InputOutput
            lagernummer.Value = ""
            Dim firmakode As iDB2Parameter = New iDB2Parameter("firmakode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            firmakode.Direction = ParameterDirection.InputOutput
            firmakode.Value = ""
            Dim okonomisystemkode As iDB2Parameter = New iDB2Parameter("okonomisystemkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            okonomisystemkode.Direction = ParameterDirection.InputOutput
            okonomisystemkode.Value = ""
            Dim selekteringSalgskanal As iDB2Parameter = New iDB2Parameter("selektering_salgskanal", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            selekteringSalgskanal.Direction = ParameterDirection.InputOutput
            selekteringSalgskanal.Value = ""
            Dim salgskanalkode As iDB2Parameter = New iDB2Parameter("salgskanalkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            salgskanalkode.Direction = ParameterDirection.InputOutput
            salgskanalkode.Value = ""
            Dim lagerjusteringskode As iDB2Parameter = New iDB2Parameter("lagerjusteringskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            lagerjusteringskode.Direction = ParameterDirection.InputOutput
            lagerjusteringskode.Value = ""
            ' The parameter variable is named skrivPakkseddelVedlSletting while the target
            ' property is SkrivPakkseddelVedSletting. The link between them comes only from the
            ' assignment further down, not from the names.
            Dim skrivPakkseddelVedlSletting As iDB2Parameter = New iDB2Parameter("skrivPakkseddelVedlSletting", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skrivPakkseddelVedlSletting.Direction = ParameterDirection.InputOutput
            skrivPakkseddelVedlSletting.Value = ""
            Dim familiegrupper As iDB2Parameter = New iDB2Parameter("familiegrupper", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            familiegrupper.Direction = ParameterDirection.InputOutput
            familiegrupper.Value = ""
            Dim oppdaterInnprisManuellLagerinngang As iDB2Parameter = New iDB2Parameter("oppdaterInnprisManuellLagerinngang", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            oppdaterInnprisManuellLagerinngang.Direction = ParameterDirection.InputOutput
            oppdaterInnprisManuellLagerinngang.Value = ""
            Dim prefixMiljoavgift As iDB2Parameter = New iDB2Parameter("prefixMiljoavgift", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            prefixMiljoavgift.Direction = ParameterDirection.InputOutput
            prefixMiljoavgift.Value = ""
            Dim kundeposteringVedKontantsalg As iDB2Parameter = New iDB2Parameter("kundeposteringVedKontantsalg", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kundeposteringVedKontantsalg.Direction = ParameterDirection.InputOutput
            kundeposteringVedKontantsalg.Value = ""
            Dim automatiskPakkseddelLagerinngang As iDB2Parameter = New iDB2Parameter("automatiskPakkseddelLagerinngang", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            automatiskPakkseddelLagerinngang.Direction = ParameterDirection.InputOutput
            automatiskPakkseddelLagerinngang.Value = ""
            Dim ekstraDelerabatt As iDB2Parameter = New iDB2Parameter("ekstraDelerabatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ekstraDelerabatt.Direction = ParameterDirection.InputOutput
            ekstraDelerabatt.Value = ""

            Dim retur As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "01"

            With cmd.Parameters
                .Add(skjermid)
                .Add(lagernummer)
                .Add(firmakode)
                .Add(okonomisystemkode)
                .Add(selekteringSalgskanal)
                .Add(salgskanalkode)
                .Add(lagerjusteringskode)
                .Add(skrivPakkseddelVedlSletting)
                .Add(familiegrupper)
                .Add(oppdaterInnprisManuellLagerinngang)
                .Add(prefixMiljoavgift)
                .Add(kundeposteringVedKontantsalg)
                .Add(automatiskPakkseddelLagerinngang)
                .Add(ekstraDelerabatt)
                .Add(retur)
            End With
            ' An exception here escapes before any property is set, and the partly built object is
            ' never returned.
            cmd.ExecuteNonQuery()

            myMasterregisterDelelager.SkjermId = skjermid.Value.ToString.Trim
            myMasterregisterDelelager.Lagernummer = lagernummer.Value.ToString.Trim
            myMasterregisterDelelager.Firmakode = firmakode.Value.ToString.Trim
            myMasterregisterDelelager.Okonomisystemkode = okonomisystemkode.Value.ToString.Trim
            myMasterregisterDelelager.SelekteringSalgskanal = selekteringSalgskanal.Value.ToString.Trim
            myMasterregisterDelelager.Salgskanalkode = salgskanalkode.Value.ToString.Trim
            myMasterregisterDelelager.Lagerjusteringskode = lagerjusteringskode.Value.ToString.Trim
            myMasterregisterDelelager.SkrivPakkseddelVedSletting = skrivPakkseddelVedlSletting.Value.ToString.Trim
            myMasterregisterDelelager.Familiegrupper = familiegrupper.Value.ToString.Trim
            myMasterregisterDelelager.OppdaterInnprisManuellLagerinngang = oppdaterInnprisManuellLagerinngang.Value.ToString.Trim
            myMasterregisterDelelager.PrefixMiljoavgift = prefixMiljoavgift.Value.ToString.Trim
            myMasterregisterDelelager.KundeposteringVedKontantsalg = kundeposteringVedKontantsalg.Value.ToString.Trim
            myMasterregisterDelelager.AutomatiskPakkseddelLagerinngang = automatiskPakkseddelLagerinngang.Value.ToString.Trim
            myMasterregisterDelelager.EkstraDelerabatt = ekstraDelerabatt.Value.ToString.Trim

        End Using
        ' The object is returned after Using has disposed the command. It holds only strings, so
        ' it does not depend on the command.
        Return myMasterregisterDelelager
    End Function
    
    ''' <summary>
    ''' Builds a MasterregisterBiladmin with two procedure calls on one command: dap203r for six
    ''' fields, then dap2031r for the KID code. Both calls must succeed, because an exception in
    ''' either escapes and nothing is returned.
    ''' </summary>
    Public Shared Function HentMasterregisterBiladmin(ByVal server As iseries.Server) As MasterregisterBiladmin

        Dim myMasterregisterBiladmin As MasterregisterBiladmin
        myMasterregisterBiladmin = New MasterregisterBiladmin
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' The 7 markers are the six data fields followed by returkode.
            cmd.CommandText = "Call ixnera.dap203r(?,?,?,?,?,?,?)"
            Dim skjermid As iDB2Parameter = New iDB2Parameter("skjermid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skjermid.Direction = ParameterDirection.InputOutput
            skjermid.Value = ""
            Dim lagernummer As iDB2Parameter = New iDB2Parameter("lagernummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            lagernummer.Direction = ParameterDirection.InputOutput
            lagernummer.Value = ""
            Dim firmakode As iDB2Parameter = New iDB2Parameter("firmakode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            firmakode.Direction = ParameterDirection.InputOutput
            firmakode.Value = ""
            Dim okonomisyskode As iDB2Parameter = New iDB2Parameter("okonomisyskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            okonomisyskode.Direction = ParameterDirection.InputOutput
            okonomisyskode.Value = ""
            Dim antkopierfaktura As iDB2Parameter = New iDB2Parameter("antkopierfaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            antkopierfaktura.Direction = ParameterDirection.InputOutput
            antkopierfaktura.Value = ""
            Dim antkopierinnbytte As iDB2Parameter = New iDB2Parameter("antkopierinnbytte", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            antkopierinnbytte.Direction = ParameterDirection.InputOutput
            antkopierinnbytte.Value = ""
            Dim retur As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            retur.Direction = ParameterDirection.InputOutput
            retur.Value = "01"

            With cmd.Parameters
                .Add(skjermid)
                .Add(lagernummer)
                .Add(firmakode)
                .Add(okonomisyskode)
                .Add(antkopierfaktura)
                .Add(antkopierinnbytte)
                .Add(retur)
            End With
            cmd.ExecuteNonQuery()

            ' The four code fields are copied as trimmed text with no checks. Only the two copy
            ' counts are converted.
            With myMasterregisterBiladmin
                .SkjermId = skjermid.Value.ToString.Trim
                .Lagernummer = lagernummer.Value.ToString.Trim
                .Firmakode = firmakode.Value.ToString.Trim
                .Okonomisystemkode = okonomisyskode.Value.ToString.Trim
                ' AntallKopierFaktura is an Integer, so the trimmed text is converted implicitly,
                ' and a blank string would make that conversion throw. Blank therefore maps to 0.
                ' For example, " 2 " becomes 2 and "   " becomes 0, while non-numeric text such as
                ' "x" still throws InvalidCastException.
                If antkopierfaktura.Value.ToString.Trim = "" Then
                    .AntallKopierFaktura = 0
                Else
                    .AntallKopierFaktura = antkopierfaktura.Value.ToString.Trim
                End If
                ' AntallKopierInnbytte uses the same rule: blank becomes 0, and anything else goes
                ' through implicit Integer conversion.
                If antkopierinnbytte.Value.ToString.Trim = "" Then
                    .AntallKopierInnbytte = 0
                Else
                    .AntallKopierInnbytte = antkopierinnbytte.Value.ToString.Trim
                End If
            End With
            ' The command is reused for the second call. Its text is replaced, and its parameters
            ' are cleared before the new pair is added, because the seven dap203r parameters would
            ' otherwise still be bound to a two-marker call.
            cmd.CommandText = "Call ixnera.dap2031r(?,?)"
            Dim kidkode As iDB2Parameter = New iDB2Parameter("KID_kode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kidkode.Direction = ParameterDirection.InputOutput
            kidkode.Value = ""
            Dim ret As iDB2Parameter = New iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ret.Direction = ParameterDirection.InputOutput
            ret.Value = "01"
            cmd.Parameters.Clear()
            cmd.Parameters.Add(kidkode)
            cmd.Parameters.Add(ret)
            cmd.ExecuteNonQuery()
            ' KIDKode comes only from this second call; it is the one field that dap203r does not
            ' set.
            myMasterregisterBiladmin.KIDKode = kidkode.Value.ToString.Trim


        End Using
        Return myMasterregisterBiladmin
    End Function

    ''' <summary>
    ''' Runs the full HentMasterregisterBiladmin, including both procedure calls, to obtain one
    ''' Integer, then converts it implicitly to String. A stored count of 3 returns "3", and a blank
    ''' one returns "0" because of the blank-to-0 rule.
    ''' </summary>
    Public Shared Function HentFakturakopierInnbytte(ByVal server As iseries.Server) As String
        Return HentMasterregisterBiladmin(server).AntallKopierInnbytte
    End Function
    
    Public Shared Function HentXImage(ByVal bildenavn As String, ByVal server As iseries.Server) As System.Drawing.Image

    End Function
    ''' <summary>
    ''' Henter bilde fra tabellen
    ''' </summary>
    ''' <param name="server"></param>
    ''' <returns></returns>
    Public Shared Function HentBilde(ByVal bildenavn As String, ByVal server As iseries.Server) As System.Drawing.Image
        ' The result is Nothing when no row matches and also when anything fails, because the
        ' Catch below resets it. A missing image and a failure therefore look the same to the
        ' caller.
        HentBilde = Nothing
        ' The table name is built from SystemSettings.Sql_Write_Lib and concatenated into the SQL
        ' text. The image name is bound as a parameter.
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".IMG"
        Try
            Using cmd As New iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "select imgbin from " & sql_file & " where imgnavn=?"
                Dim img_navn As iDB2Parameter = New iDB2Parameter("imgnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                img_navn.Direction = ParameterDirection.Input
                ' A Nothing name is replaced by "" before binding, so the parameter value is never
                ' null.
                img_navn.Value = If(bildenavn, "")
                cmd.Parameters.Add(img_navn)
                Dim rd As iDB2DataReader
                rd = cmd.ExecuteReader
                ' Only the first matching row is used. If several rows share the name, the others
                ' are ignored.
                If rd.Read Then
                    ' The MemoryStream is not disposed, as Image.FromStream requires: the decoded
                    ' image keeps reading from its stream for as long as the image lives.
                    Dim ms As New MemoryStream
                    ' DirectCast requires the column to come back as Byte(). A DBNull imgbin
                    ' throws here, and the Catch turns that into Nothing.
                    Dim bin = DirectCast(rd("imgbin"), Byte())
                    ms.Write(bin, 0, bin.Length)
                    ' Position must go back to 0 after Write. Otherwise FromStream would start
                    ' reading at the end of the stream and fail.
                    ms.Position = 0
                    HentBilde = Image.FromStream(ms)

                End If
                ' This line is reached only on success; an earlier exception goes straight to the
                ' Catch.
                rd.Close()
                rd = Nothing
            End Using
        Catch ex As Exception
            HentBilde = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes every IMG row with the given name and returns "ok", or the full exception text on
    ''' any failure. A name with no matching row deletes nothing and still returns "ok", because
    ''' deleting zero rows is not an error.
    ''' </summary>
    Public Shared Function SlettBilde(ByVal bildenavn As String, ByVal server As iseries.Server) As String
        Dim SlettOK As String = "ok"
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".IMG"
        Using cmd As New iDB2Command
            Try
                cmd.Connection = server.Connection
                cmd.CommandText = "delete from " & sql_file & " where imgnavn=?"
                Dim img_navn As iDB2Parameter = New iDB2Parameter("imgnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                img_navn.Direction = ParameterDirection.Input
                img_navn.Value = If(bildenavn, "")
                cmd.Parameters.Add(img_navn)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                ' ex.ToString includes the type, message and stack trace, so callers comparing the
                ' result with "ok" treat any other value as a failure.
                SlettOK = ex.ToString.Trim
            End Try
        End Using
        Return SlettOK
    End Function


    ''' <summary>
    ''' Stores a file's bytes under an image name. It reads the whole file into memory, checks
    ''' whether the name already exists, then either inserts a new row or updates the existing one.
    ''' It returns "ok" whenever it returns at all, because file and database failures are not
    ''' caught and reach the caller.
    ''' </summary>
    Public Shared Function SettInnBildeFil(ByVal bildenavn As String, ByVal bildepath As String, ByVal server As iseries.Server) As String
        Dim ok As String = "ok"
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".IMG"
        ' The file is opened before any database work, so a missing or locked file throws before
        ' any query runs.
        Dim img As New FileStream(bildepath, FileMode.Open, FileAccess.Read)
        ' VB array bounds are upper indices, so Length - 1 gives exactly Length bytes. A 10-byte
        ' file gives bin(9), which has ten elements, and an empty file gives bin(-1), an empty
        ' array. CInt throws OverflowException for a file larger than Integer.MaxValue bytes.
        Dim bin(CInt(img.Length) - 1) As Byte
        img.Read(bin, 0, Convert.ToInt32(img.Length))
        img.Close()
        Using cmd As New iDB2Command
            cmd.Connection = server.Connection
            ' This existence check runs first: the select returns a row only if the name is
            ' already stored, and the result decides between insert and update.
            cmd.CommandText = "select imgnavn from " & sql_file & " where imgnavn=?"
            Dim sok_navn As iDB2Parameter = New iDB2Parameter("imgnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
            sok_navn.Direction = ParameterDirection.Input
            sok_navn.Value = If(bildenavn, "")
            cmd.Parameters.Add(sok_navn)
            Dim rd As iDB2DataReader = cmd.ExecuteReader
            Dim insert As Boolean = True
            If rd.Read Then
                insert = False
            End If
            rd.Close()
            rd = Nothing
            ' The parameters are cleared so that the insert or update below starts with only the
            ' parameters it binds itself.
            cmd.Parameters.Clear()
            If insert Then
                ' The insert lists its columns as (imgnavn, imgbin), so the name parameter is
                ' added first.
                cmd.CommandText = "insert into " & sql_file & " (imgnavn,imgbin) values (?,?)"
                Dim img_navn As iDB2Parameter = New iDB2Parameter("imgnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                img_navn.Direction = ParameterDirection.Input
                img_navn.Value = bildenavn
                Dim imgbin As iDB2Parameter = New iDB2Parameter("imgbin", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarBinary)
                imgbin.Direction = ParameterDirection.Input
                imgbin.Value = bin
                cmd.Parameters.Add(img_navn)
                cmd.Parameters.Add(imgbin)
            Else
                ' In the update the image bytes come before the name in the SQL text, so imgbin is
                ' added first and imgnavn second. Positional binding would otherwise put the name
                ' into imgbin.
                cmd.CommandText = "update " & sql_file & " set imgbin=? where imgnavn = ?"
                Dim imgbin As iDB2Parameter = New iDB2Parameter("imgbin", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarBinary)
                imgbin.Direction = ParameterDirection.Input
                imgbin.Value = bin
                cmd.Parameters.Add(imgbin)
                Dim img_navn As iDB2Parameter = New iDB2Parameter("imgnavn", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                img_navn.Direction = ParameterDirection.Input
                img_navn.Value = If(bildenavn, "")
                cmd.Parameters.Add(img_navn)
            End If
            cmd.ExecuteNonQuery()
        End Using
        Return ok
    End Function

    ''' <summary>
    ''' Sends a new rate through dbp215R and writes the procedure's returned value back into
    ''' nyrentesats, which is why that parameter is ByRef. Afterwards the caller's variable holds
    ''' the trimmed rate as the procedure left it, which need not be the text that was passed in.
    ''' </summary>
    Public Shared Sub SettRentesatsLager(ByRef nyrentesats As String, ByVal server As iseries.Server)

        Using cmd As New iDB2Command
            With cmd
                .CommandText = "call ixneRa.dbp215R(?,?)"
                .Connection = server.Connection
                Dim rentesats As iDB2Parameter = New iDB2Parameter("sats", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)

                rentesats.Direction = ParameterDirection.InputOutput
                rentesats.Value = nyrentesats

                Dim returkode As iDB2Parameter = New iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                returkode.Direction = ParameterDirection.InputOutput
                ' HentRentesatsLager calls the same procedure with sats blank and this parameter
                ' set to "01". Here it is "21", and that value plus the non-empty sats are the
                ' only differences between the two calls.
                returkode.Value = "21"

                .Parameters.Add(rentesats)
                .Parameters.Add(returkode)

                .ExecuteNonQuery()
                ' If the call throws, this assignment is never reached and nyrentesats keeps the
                ' caller's original text.
                nyrentesats = rentesats.Value.ToString.Trim
            End With
        End Using

    End Sub


    ''' <summary>
    ''' Reads the rate from dbp215R by sending a blank sats with returkode "01" and returning the
    ''' trimmed output.
    ''' </summary>
    Public Shared Function HentRentesatsLager(ByVal server As iseries.Server) As String
        HentRentesatsLager = ""
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dbp215R(?,?)"
            cmd.Connection = server.Connection

            Dim rentesats As iDB2Parameter = New iDB2Parameter("sats", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            rentesats.Direction = ParameterDirection.InputOutput
            rentesats.Value = ""

            Dim returkode As iDB2Parameter = New iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            returkode.Direction = ParameterDirection.InputOutput
            returkode.Value = "01"

            cmd.Parameters.Add(rentesats)
            cmd.Parameters.Add(returkode)

            cmd.ExecuteNonQuery()

            HentRentesatsLager = rentesats.Value.ToString.Trim
            ' A blank output becomes the literal "0,00", so a normal return never gives empty
            ' text. For example, a returned " 5,25 " comes back as "5,25", and all blanks come
            ' back as "0,00".
            If HentRentesatsLager.Trim = "" Then
                HentRentesatsLager = "0,00"
            End If
        End Using
    End Function
    ''' <summary>
    ''' Hefter en liste over interne kundenumre som brukes til ulike formål
    ''' </summary>
    ''' <param name="server"></param>
    ''' <returns></returns>
    Public Shared Function HentInterneKundenummer(ByVal server As iseries.Server) As List(Of String)
        ' Returns the internal customer numbers from INTERNKNR. Any failure is passed on to the
        ' caller.
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".INTERNKNR"
        ' The list is created before the query runs, so an empty table returns an empty list
        ' rather than Nothing.
        HentInterneKundenummer = New List(Of String)
        Using cmd As New iDB2Command
            ' There is no ORDER BY, so rows come back in whatever order the database chooses. A
            ' number stored in several rows appears once per row.
            cmd.CommandText = "select intkndid id,intkndnr kundenr from " & sql_file
            cmd.Connection = server.Connection
            ' ExecuteReader runs before the Try, so a failing query throws while there is no
            ' reader to close. From here on, Finally closes the reader even when converting a row
            ' throws.
            Dim rd As iDB2DataReader = cmd.ExecuteReader
            Try
                While rd.Read
                    ' rd("kundenr") is converted implicitly to String. A null column throws,
                    ' and the exception reaches the caller.
                    HentInterneKundenummer.Add(rd("kundenr"))
                End While
            Finally
                rd.Close()
            End Try
            rd = Nothing
        End Using

    End Function
    ''' <summary>
    ''' Plain holder for the result of HentMasterregisterDelelager. Every property is a trimmed
    ''' string taken straight from dap204r, and nothing in this class interprets the values.
    ''' </summary>
    Public Class MasterregisterDelelager

        Public Property SkjermId() As String
            Get
                Return _SkjermId
            End Get
            Set(ByVal value As String)
                _SkjermId = value
            End Set
        End Property
        Private _SkjermId As String

        Public Property Lagernummer() As String
            Get
                Return _Lagernummer
            End Get
            Set(ByVal value As String)
                _Lagernummer = value
            End Set
        End Property
        Private _Lagernummer As String

        Public Property Firmakode() As String
            Get
                Return _Firmakode
            End Get
            Set(ByVal value As String)
                _Firmakode = value
            End Set
        End Property
        Private _Firmakode As String

        Public Property Okonomisystemkode() As String
            Get
                Return _Okonomisystemkode
            End Get
            Set(ByVal value As String)
                _Okonomisystemkode = value
            End Set
        End Property
        Private _Okonomisystemkode As String

        Public Property SelekteringSalgskanal() As String
            Get
                Return _SelekteringSalgskanal
            End Get
            Set(ByVal value As String)
                _SelekteringSalgskanal = value
            End Set
        End Property
        Private _SelekteringSalgskanal As String

        Public Property Salgskanalkode() As String
            Get
                Return _Salgskanalkode
            End Get
            Set(ByVal value As String)
                _Salgskanalkode = value
            End Set
        End Property
        Private _Salgskanalkode As String

        Public Property Lagerjusteringskode() As String
            Get
                Return _Lagerjusteringskode
            End Get
            Set(ByVal value As String)
                _Lagerjusteringskode = value
            End Set
        End Property
        Private _Lagerjusteringskode As String

        Public Property SkrivPakkseddelVedSletting() As String
            Get
                Return _SkrivPakkseddelVedSletting
            End Get
            Set(ByVal value As String)
                _SkrivPakkseddelVedSletting = value
            End Set
        End Property
        Private _SkrivPakkseddelVedSletting As String

        Public Property Familiegrupper() As String
            Get
                Return _Familiegrupper
            End Get
            Set(ByVal value As String)
                _Familiegrupper = value
            End Set
        End Property
        Private _Familiegrupper As String

        Public Property OppdaterInnprisManuellLagerinngang() As String
            Get
                Return _OppdaterInnprisManuellLagerinngang
            End Get
            Set(ByVal value As String)
                _OppdaterInnprisManuellLagerinngang = value
            End Set
        End Property
        Private _OppdaterInnprisManuellLagerinngang As String

        Public Property PrefixMiljoavgift() As String
            Get
                Return _PrefixMiljoavgift
            End Get
            Set(ByVal value As String)
                _PrefixMiljoavgift = value
            End Set
        End Property
        Private _PrefixMiljoavgift As String

        Public Property KundeposteringVedKontantsalg() As String
            Get
                Return _KundeposteringVedKontantsalg
            End Get
            Set(ByVal value As String)
                _KundeposteringVedKontantsalg = value
            End Set
        End Property
        Private _KundeposteringVedKontantsalg As String

        Public Property AutomatiskPakkseddelLagerinngang() As String
            Get
                Return _AutomatiskPakkseddelLagerinngang
            End Get
            Set(ByVal value As String)
                _AutomatiskPakkseddelLagerinngang = value
            End Set
        End Property
        Private _AutomatiskPakkseddelLagerinngang As String

        Public Property EkstraDelerabatt() As String
            Get
                Return _EkstraDelerabatt
            End Get
            Set(ByVal value As String)
                _EkstraDelerabatt = value
            End Set
        End Property
        Private _EkstraDelerabatt As String

    End Class
    
    ''' <summary>
    ''' Holder for the result of HentMasterregisterBiladmin. The two copy counts are Integers
    ''' converted from the procedure's text, with blank as 0. KIDKode comes from the second
    ''' procedure call and the other fields from the first.
    ''' </summary>
    Public Class MasterregisterBiladmin

        Public Property SkjermId() As String
            Get
                Return _skjermid
            End Get
            Set(ByVal value As String)
                _skjermid = value
            End Set
        End Property
        Private _skjermid As String

        Public Property Lagernummer() As String
            Get
                Return _lagernummer
            End Get
            Set(ByVal value As String)
                _lagernummer = value
            End Set
        End Property
        Private _lagernummer As String
        Public Property Firmakode() As String
            Get
                Return _firmakode
            End Get
            Set(ByVal value As String)
                _firmakode = value
            End Set
        End Property
        Private _firmakode As String
        Public Property Okonomisystemkode() As String
            Get
                Return _okonomisystemkode
            End Get
            Set(ByVal value As String)
                _okonomisystemkode = value
            End Set
        End Property
        Private _okonomisystemkode As String
        Public Property AntallKopierFaktura() As Integer
            Get
                Return _antallKopierFaktura
            End Get
            Set(ByVal value As Integer)
                _antallKopierFaktura = value
            End Set
        End Property
        Private _antallKopierFaktura As Integer
        Public Property AntallKopierInnbytte() As Integer
            Get
                Return _antallKopierInnbytte
            End Get
            Set(ByVal value As Integer)
                _antallKopierInnbytte = value
            End Set
        End Property
        Private _antallKopierInnbytte As Integer

        Public Property KIDKode() As String
            Get
                Return _kidkode
            End Get
            Set(ByVal value As String)
                _kidkode = value
            End Set
        End Property
        Private _kidkode As String
    End Class

    ''' <summary>
    ''' Pairs a customer number with a name; HentInternkunder creates one for each joined row.
    ''' </summary>
    Public Class InternKunde
        Public Property Kundenr() As String
            Get
                Return _kundenr
            End Get
            Set(ByVal value As String)
                _kundenr = value
            End Set
        End Property
        Private _kundenr As String

        Public Property Navn() As String
            Get
                Return _navn
            End Get
            Set(ByVal value As String)
                _navn = value
            End Set
        End Property
        Private _navn As String
    End Class

    ''' <summary>
    ''' Returns internal customers with their names. Failures reach the caller.
    ''' </summary>
    Public Shared Function HentInternkunder(ByVal server As iseries.Server) As List(Of InternKunde)
        ' INTERNKNR comes from Sql_Write_Lib while RESK comes from SystemSettings.LibPath, so the
        ' join below spans two libraries chosen by settings.
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".INTERNKNR"
        ' Chr(34) appends a double-quote character after the RESK table name, so the quoting of
        ' the final SQL depends on how LibPath begins.
        Dim lib_path As String = SystemSettings.LibPath & ".RESK" & Chr(34)
        ' The list is created before the query runs, so no matching rows gives an empty list, not
        ' Nothing.
        HentInternkunder = New List(Of InternKunde)
        Dim myInternKunde As InternKunde
        Using cmd As New iDB2Command
            ' This is an inner join. An INTERNKNR number with no RESK row whose rktofr equals it
            ' is left out, and a number matching several RESK rows yields one InternKunde per
            ' match. Without ORDER BY, the list order is up to the database.
            cmd.CommandText = "select intkndid id,intkndnr kundenr,rnvnfr navn from " & sql_file & " inner join " & lib_path & " on rktofr=intkndnr"
            cmd.Connection = server.Connection
            Dim rd As iDB2DataReader
            ' As in HentInterneKundenummer, a failing query throws before the Try, and once the
            ' reader exists Finally closes it.
            rd = cmd.ExecuteReader
            Try
                While rd.Read
                    ' A new object is created for each row; reusing one instance would make every
                    ' list entry point to the data of the last row.
                    myInternKunde = New InternKunde
                    ' Both columns are read as Object and converted implicitly to String. A
                    ' null column makes the conversion throw, the reader is closed and the
                    ' exception reaches the caller.
                    myInternKunde.Kundenr = rd("kundenr")
                    myInternKunde.Navn = rd("navn")
                    HentInternkunder.Add(myInternKunde)
                End While
            Finally
                rd.Close()
            End Try
            rd = Nothing
        End Using
    End Function
    ''' <summary>
    ''' Inserts one INTERNKNR row holding the given number. Only intkndnr is supplied, so the other
    ''' columns get whatever the table provides. No existence check is made, and every exception is
    ''' caught and dropped, so the caller learns nothing about success or failure.
    ''' </summary>
    Public Shared Sub LeggTilInternkunde(ByVal kundenr As String, ByVal server As iseries.Server)
        Try
            Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".internknr"
            Using cmd As New iDB2Command
                cmd.CommandText = "insert into " & sql_file & " (intkndnr) values (?)"
                Dim knr As iDB2Parameter = New iDB2Parameter("intkndnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                knr.Direction = ParameterDirection.Input
                ' A Nothing number is sent as an empty string instead of null.
                knr.Value = If(kundenr, "")
                cmd.Parameters.Add(knr)
                ' The connection is assigned after the parameters. The order does not matter as
                ' long as both are set before ExecuteNonQuery.
                cmd.Connection = server.Connection
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes every INTERNKNR row with this number. A number that is not present deletes nothing,
    ''' and any failure reaches the caller.
    ''' </summary>
    Public Shared Sub SlettInternkunde(ByVal kundenr As String, ByVal server As iseries.Server)
        Dim sql_file As String = SystemSettings.Sql_Write_Lib & ".internknr"
        Using cmd As New iDB2Command
            cmd.CommandText = "delete from " & sql_file & " where intkndnr=?"
            Dim knr As iDB2Parameter = New iDB2Parameter("intkndnr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
            knr.Direction = ParameterDirection.Input
            ' As in LeggTilInternkunde, a Nothing number is bound as "" instead of null.
            knr.Value = If(kundenr, "")
            cmd.Parameters.Add(knr)
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
