' Represents one stamping record and clocks mechanics out by calling the IBM i program
' ixneRa.dtp212cl through a CALL statement with twelve positional character parameters. Stempling
' keeps its record values read-only after the Friend constructor. Its shared StempleUtMekaniker
' builds fresh parameters for a given employee number, while the instance StempleUt fills the
' cached StempleParams list with this record's mechanic id. Both paths send the same fixed values
' and differ only in where the employee number comes from. StemplingData is a separate mutable
' holder whose eleven properties follow, in order, the first eleven procedure parameters.
Imports System.Data
Imports System.Data.OleDb
Imports IBM.Data.DB2.iSeries

Namespace Tidreg
Public Class Stempling
    ''' <summary>
    ''' Builds the twelve procedure parameters on first access and caches them in _stempleParams, so
    ''' every later access on this instance returns the same list and the same parameter objects. A
    ''' value assigned by one caller stays on an object until the next caller overwrites it.
    ''' </summary>
    Public ReadOnly Property StempleParams As List(Of iDB2Parameter)
        Get
            If _stempleParams Is Nothing Then
                _stempleParams = New List(Of IBM.Data.DB2.iSeries.iDB2Parameter)
                ' Every parameter is char-typed, InputOutput and starts as an empty string. The
                ' program can write back into them, and StempleUt overwrites all twelve values
                ' before each call, so nothing returned by an earlier call is sent again.
                Dim ordrenr As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ordrenr.Value = ""
                Dim ansattnr As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ansattnummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ansattnr.Direction = ParameterDirection.InputOutput
                ansattnr.Value = ""
                Dim jobbtype As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("jobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                jobbtype.Direction = ParameterDirection.InputOutput
                jobbtype.Value = ""
                Dim faktureringskode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("faktureringskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faktureringskode.Direction = ParameterDirection.InputOutput
                faktureringskode.Value = ""
                Dim avdeling As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("avdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                avdeling.Direction = ParameterDirection.InputOutput
                avdeling.Value = ""
                Dim skiftkode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("skiftkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                skiftkode.Direction = ParameterDirection.InputOutput
                skiftkode.Value = ""
                Dim fradato As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fradato.Direction = ParameterDirection.InputOutput
                fradato.Value = ""
                Dim frakl As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("frakl", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                frakl.Direction = ParameterDirection.InputOutput
                frakl.Value = ""
                Dim tildato As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tildato.Direction = ParameterDirection.InputOutput
                tildato.Value = ""
                Dim tilkl As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("tilkl", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilkl.Direction = ParameterDirection.InputOutput
                tilkl.Value = ""
                Dim lopenummer As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("lopenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                lopenummer.Direction = ParameterDirection.InputOutput
                lopenummer.Value = ""
                Dim kode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("kode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kode.Direction = ParameterDirection.InputOutput
                kode.Value = ""
                ' List order fixes the indexes StempleUt relies on: 0 is ordrenummer, 1 is
                ' ansattnummer, and so on up to 11 for kode.
                With _stempleParams
                    .Add(ordrenr)
                    .Add(ansattnr)
                    .Add(jobbtype)
                    .Add(faktureringskode)
                    .Add(avdeling)
                    .Add(skiftkode)
                    .Add(fradato)
                    .Add(frakl)
                    .Add(tildato)
                    .Add(tilkl)
                    .Add(lopenummer)
                    .Add(kode)
                End With
            End If
            Return _stempleParams
        End Get
    End Property
    ''' <summary>
    ''' Backing field for StempleParams; it stays Nothing until the property is first read.
    ''' </summary>
    Private _stempleParams As List(Of iDB2Parameter)
    ''' <summary>
    ''' Record values kept exactly as passed to the constructor, with no parsing or validation.
    ''' Nothing in the class changes them afterwards, and of these only m_MekId is sent to the
    ''' database.
    ''' </summary>
    Private m_OrderId As String
    Private m_OrderNr As String
    Private m_MekId As String
    Private m_Arbtype As String
    Private m_StemplingDato As String
    Private m_StemplingInnKl As String
    Private m_StemplingUtKl As String
    Private m_StemplingTid As String
    Private m_lopenr As String

    ''' <summary>
    ''' Protected Friend limits creation to this assembly and derived classes. The arguments are
    ''' stored unchanged, and null or empty strings are accepted.
    ''' </summary>
    Protected Friend Sub New(orderid As String, ordernr As String, mekid As String, arbtype As String, stemplingdato As String, stemplinginnkl As String, stemplingutkl As String, stemplingtid As String, lopenr As String)
        m_OrderId = orderid
        m_OrderNr = ordernr
        m_MekId = mekid
        m_Arbtype = arbtype
        m_StemplingDato = stemplingdato
        m_StemplingInnKl = stemplinginnkl
        m_StemplingUtKl = stemplingutkl
        m_StemplingTid = stemplingtid
        m_lopenr = lopenr

    End Sub
    ''' <summary>
    ''' Clocks out the given employee number without needing a Stempling instance. Using disposes
    ''' only the command, and any database error from the call propagates to the caller.
    ''' </summary>
    Public Shared Sub StempleUtMekaniker(ByVal ansattnr As String, ByVal server As Iseries.Server)
        Using cmd As New iDB2Command
            ' The question-mark markers are matched by position, so the Add order below must
            ' follow the program's parameter order.
            cmd.CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"
            ' The connection from server is attached as is and the command neither opens nor
            ' closes it, so it must be usable before this call.
            cmd.Connection = server.Connection
            ''PC400paramerter
            Dim ordrenr As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ordrenr.Direction = ParameterDirection.InputOutput
            ordrenr.Value = ""
            Dim ansattnr_param As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("ansattnummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            ansattnr_param.Direction = ParameterDirection.InputOutput
            ansattnr_param.Value = ansattnr
            Dim jobbtype As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("jobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            jobbtype.Direction = ParameterDirection.InputOutput
            jobbtype.Value = ""
            Dim faktureringskode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("faktureringskode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            faktureringskode.Direction = ParameterDirection.InputOutput
            faktureringskode.Value = ""
            Dim avdeling As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("avdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            avdeling.Direction = ParameterDirection.InputOutput
            avdeling.Value = ""
            Dim skiftkode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("skiftkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            skiftkode.Direction = ParameterDirection.InputOutput
            skiftkode.Value = ""
            Dim fradato As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            fradato.Direction = ParameterDirection.InputOutput
            ' The date and time parameters get fixed strings, identical to those StempleUt sends,
            ' rather than empty text.
            fradato.Value = "01/01/0001"
            Dim frakl As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("frakl", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            frakl.Direction = ParameterDirection.InputOutput
            frakl.Value = "00:00:00"
            Dim tildato As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            tildato.Direction = ParameterDirection.InputOutput
            tildato.Value = "01/01/0001"
            Dim tilkl As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("tilkl", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            tilkl.Direction = ParameterDirection.InputOutput
            tilkl.Value = "00:00:00"
            Dim lopenummer As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("lopenummer", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            lopenummer.Direction = ParameterDirection.InputOutput
            ' lopenummer is a single space here and in StempleUt, not the empty string used when
            ' StempleParams is first built.
            lopenummer.Value = " "
            Dim kode As IBM.Data.DB2.iSeries.iDB2Parameter = New IBM.Data.DB2.iSeries.iDB2Parameter("kode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            ' Both clock-out paths send this same kode value.
            kode.Value = "6"
            With cmd.Parameters
                .Add(ordrenr)
                .Add(ansattnr_param)
                .Add(jobbtype)
                .Add(faktureringskode)
                .Add(avdeling)
                .Add(skiftkode)
                .Add(fradato)
                .Add(frakl)
                .Add(tildato)
                .Add(tilkl)
                .Add(lopenummer)
                .Add(kode)
            End With
            ' No cleanup follows because these parameter objects belong only to this command and
            ' go out of scope with it. Values the program writes back are never read.
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Clocks out this record's mechanic (m_MekId) with the same values StempleUtMekaniker sends.
    ''' Unlike the shared method it reuses the cached StempleParams objects, so calls on one
    ''' instance share parameters.
    ''' </summary>
    Public Sub StempleUt(ByVal server As Iseries.Server)
        Using cmd As New iDB2Command
            cmd.CommandText = "call ixneRa.dtp212cl(?,?,?,?,?,?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection
            With cmd.Parameters
                ' Add returns the added parameter, so each line both attaches a cached object and
                ' sets its Value. Index n here is the nth parameter built in StempleParams.
                .Add(StempleParams.Item(0)).Value = ""
                .Add(StempleParams.Item(1)).Value = Me.m_MekId
                .Add(StempleParams.Item(2)).Value = ""
                .Add(StempleParams.Item(3)).Value = ""
                .Add(StempleParams.Item(4)).Value = ""
                .Add(StempleParams.Item(5)).Value = ""
                .Add(StempleParams.Item(6)).Value = "01/01/0001"
                .Add(StempleParams.Item(7)).Value = "00:00:00"
                .Add(StempleParams.Item(8)).Value = "01/01/0001"
                .Add(StempleParams.Item(9)).Value = "00:00:00"
                .Add(StempleParams.Item(10)).Value = " "
                .Add(StempleParams.Item(11)).Value = "6"
            End With
            ' Clearing in Finally detaches the cached parameters from this command even when
            ' ExecuteNonQuery throws, so the next StempleUt call on this instance attaches the
            ' same objects to a new command.
            Try
                cmd.ExecuteNonQuery()
            Finally
                cmd.Parameters.Clear()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' The read-only accessors return the constructor values unchanged.
    ''' </summary>
    Public ReadOnly Property OrderId As String
        Get
            Return m_OrderId
        End Get
    End Property
    Public ReadOnly Property OrderNr As String
        Get
            Return m_OrderNr
        End Get
    End Property
    Public ReadOnly Property MekId As String
        Get
            Return m_MekId
        End Get
    End Property
    Public ReadOnly Property Arbtype As String
        Get
            Return m_Arbtype
        End Get
    End Property
    Public ReadOnly Property StemplingDato As String
        Get
            Return m_StemplingDato
        End Get
    End Property
    Public ReadOnly Property StemplingInnKl As String
        Get
            Return m_StemplingInnKl
        End Get
    End Property
    Public ReadOnly Property StemplingUtKl As String
        Get
            Return m_StemplingUtKl
        End Get
    End Property
    Public ReadOnly Property StemplingTid As String
        Get
            Return m_StemplingTid
        End Get
    End Property
    Public ReadOnly Property LopeNummer As String
        Get
            Return m_lopenr
        End Get
    End Property
End Class


''' <summary>
''' All fields start as Nothing because the parameterless constructor sets nothing, and the setters
''' store any value without checks.
''' </summary>
Public Class StemplingData
    Private m_ordernr As String
    Private m_ansattnr As String
    Private m_jobbtype As String
    Private m_faktkode As String
    Private m_avdeling As String
    Private m_skiftkode As String
    Private m_fradato As String
    Private m_frakl As String
    Private m_tildato As String
    Private m_tilkl As String
    Private m_lopenummer As String
    Sub New()

    End Sub
    Public Property Ordrenummer As String
        Get
            Return m_ordernr
        End Get
        Set(value As String)
            m_ordernr = value
        End Set
    End Property
    Public Property Ansattnr As String
        Get
            Return m_ansattnr
        End Get
        Set(value As String)
            m_ansattnr = value
        End Set
    End Property
    Public Property Jobbtype As String
        Get
            Return m_jobbtype
        End Get
        Set(value As String)
            m_jobbtype = value
        End Set
    End Property
    Public Property Fakturakode As String
        Get
            Return m_faktkode
        End Get
        Set(value As String)
            m_faktkode = value
        End Set
    End Property
    Public Property Avdeling As String
        Get
            Return m_avdeling
        End Get
        Set(value As String)
            m_avdeling = value
        End Set
    End Property
    Public Property Skiftkode As String
        Get
            Return m_skiftkode
        End Get
        Set(value As String)
            m_skiftkode = value
        End Set
    End Property
    Public Property Fradato As String
        Get
            Return m_fradato
        End Get
        Set(value As String)
            m_fradato = value
        End Set
    End Property
    Public Property Frakl As String
        Get
            Return m_frakl
        End Get
        Set(value As String)
            m_frakl = value
        End Set
    End Property
    Public Property Tildato As String
        Get
            Return m_tildato
        End Get
        Set(value As String)
            m_tildato = value
        End Set
    End Property
    Public Property Tilkl As String
        Get
            Return m_tilkl
        End Get
        Set(value As String)
            m_tilkl = value
        End Set
    End Property
    Public Property Lopenummer As String
        Get
            Return m_lopenummer
        End Get
        Set(value As String)
            m_lopenummer = value
        End Set
    End Property
End Class
End Namespace
