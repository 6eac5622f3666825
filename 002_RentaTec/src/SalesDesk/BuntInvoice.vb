' Runs an invoice batch on an IBM i server through DB2 stored procedure calls, and keeps the batch
' settings in seven string properties between calls. GetProperties calls dlp220CL with blank
' inputs and fills the properties from the reply. CreateInvoices sends those properties to dlp220R
' and collects one string per returned row. Print sends them to dlp220CL again and hands back the
' return code. Because every call rewrites the properties, what one call returns is what the next
' call sends, so a caller that wants server-supplied settings runs GetProperties before the other
' two.
Namespace SalesDesk
''' <summary>
''' Invoice batch settings and the calls that use them. Each method calls a ixneRa procedure with
''' the same eight InputOutput arguments. Afterwards it copies the seven settings back into the
''' properties, so any call can change them.
''' </summary>
Public Class BuntInvoice
    ''' <summary>
    ''' None of these fields has an initializer, so each is Nothing until a setter or one of the
    ''' three procedure calls assigns it.
    ''' </summary>
    Private _utskriftstype As String
    Private _kundenr As String
    Private _formularkodefaktura As String
    Private _antallkopier As String
    Private _formularkodekopi As String
    Private _skriverid As String
    Private _betalersnavn As String

    ''' <summary>
    ''' Sent as the first procedure argument, and replaced after each call by whatever comes back in
    ''' that position.
    ''' </summary>
    Public Property Utskriftstype() As String
        Get
            Return _utskriftstype
        End Get
        Set(ByVal value As String)
            _utskriftstype = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as argument 2; GetProperties sends it blank, so after that call it holds the
    ''' procedure's value rather than one set beforehand.
    ''' </summary>
    Public Property Kundenr() As String
        Get
            Return _kundenr
        End Get
        Set(ByVal value As String)
            _kundenr = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _formularkodefaktura; the property and field names differ, so search for
    ''' both when tracing uses.
    ''' </summary>
    Public Property FormularFaktura() As String
        Get
            Return _formularkodefaktura
        End Get
        Set(ByVal value As String)
            _formularkodefaktura = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text even though it names a count; nothing here parses or range-checks it, so any
    ''' string reaches the procedure unchanged.
    ''' </summary>
    Public Property AntallKopier() As String
        Get
            Return _antallkopier
        End Get
        Set(ByVal value As String)
            _antallkopier = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as argument 5 and refreshed after every call.
    ''' </summary>
    Public Property FormularKopi() As String
        Get
            Return _formularkodekopi
        End Get
        Set(ByVal value As String)
            _formularkodekopi = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as argument 6 and refreshed after every call.
    ''' </summary>
    Public Property Skriverid() As String
        Get
            Return _skriverid
        End Get
        Set(ByVal value As String)
            _skriverid = value
        End Set
    End Property

    ''' <summary>
    ''' The last of the seven settings (argument 7); the eighth argument, the return code, has no
    ''' property and is only seen as Print's result.
    ''' </summary>
    Public Property Betalersnavn() As String
        Get
            Return _betalersnavn
        End Get
        Set(ByVal value As String)
            _betalersnavn = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the settings from the server: each setting goes in blank with the return code "01",
    ''' and the values dlp220CL writes back become the new property values. The return code that
    ''' comes back is not read. If ExecuteNonQuery throws, the copy-back lines are skipped and the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Sub GetProperties(ByVal server As Iseries.Server)
        ' Using disposes the command even when the call throws; the connection comes from server
        ' and is neither opened nor closed here.
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            ' The ? markers are bound by position, so the Add order below must match the
            ' procedure's argument order whatever the parameter names say.
            command.CommandText = "call ixneRa.dlp220CL(?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            ' Every parameter is built with the same type code 7 and as InputOutput, so each one
            ' carries a value in and receives the procedure's value back.
            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            pUtskriftstype.Value = ""

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = ""

            Dim pFormularfaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("formularfaktura", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularfaktura.Direction = ParameterDirection.InputOutput
            pFormularfaktura.Value = ""

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = ""

            Dim pFormularkopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkopi.Direction = ParameterDirection.InputOutput
            pFormularkopi.Value = ""

            Dim pSkriverid As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverid.Direction = ParameterDirection.InputOutput
            pSkriverid.Value = ""

            Dim pBetalersnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("betalersnavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pBetalersnavn.Direction = ParameterDirection.InputOutput
            pBetalersnavn.Value = ""

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' Only the return code goes in with a value in this call; the other seven are blank.
            pReturkode.Value = "01"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pKundenr)
                .Add(pFormularfaktura)
                .Add(pAntallkopier)
                .Add(pFormularkopi)
                .Add(pSkriverid)
                .Add(pBetalersnavn)
                .Add(pReturkode)
            End With

            ' ExecuteNonQuery ignores any result set; only the parameters' returned values are
            ' used.
            command.ExecuteNonQuery()

            ' Copied in argument order; if a returned Value were Nothing, ToString would throw
            ' partway through and leave the earlier properties already overwritten.
            Utskriftstype = pUtskriftstype.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularFaktura = pFormularfaktura.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularKopi = pFormularkopi.Value.ToString
            Skriverid = pSkriverid.Value.ToString
            Betalersnavn = pBetalersnavn.Value.ToString
        End Using
    End Sub

    ''' <summary>
    ''' Runs the batch: sends the current properties to dlp220R with return code "06", reads every
    ''' returned row and keeps the trimmed first column of each, in row order. With no rows the
    ''' result is an empty list, not Nothing.
    ''' </summary>
    Public Function CreateInvoices(ByVal server As Iseries.Server) As List(Of String)
        Dim invoices As New List(Of String)

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            command.CommandText = "call ixneRa.dlp220R(?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            ' Unlike GetProperties, this sends the current property values, so whatever
            ' GetProperties or the caller stored steers this call.
            pUtskriftstype.Value = Utskriftstype

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = Kundenr

            Dim pFormularfaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("formularfaktura", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularfaktura.Direction = ParameterDirection.InputOutput
            pFormularfaktura.Value = FormularFaktura

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = AntallKopier

            Dim pFormularkopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkopi.Direction = ParameterDirection.InputOutput
            pFormularkopi.Value = FormularKopi

            Dim pSkriverid As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverid.Direction = ParameterDirection.InputOutput
            pSkriverid.Value = Skriverid

            Dim pBetalersnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("betalersnavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pBetalersnavn.Direction = ParameterDirection.InputOutput
            pBetalersnavn.Value = Betalersnavn

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' The same return-code value that Print sends.
            pReturkode.Value = "06"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pKundenr)
                .Add(pFormularfaktura)
                .Add(pAntallkopier)
                .Add(pFormularkopi)
                .Add(pSkriverid)
                .Add(pBetalersnavn)
                .Add(pReturkode)
            End With

            ' ExecuteReader is used because the procedure's rows are the result; the parameters
            ' still carry values back and are read once the reader is closed.
            Dim dataReader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
            While dataReader.Read
                ' Only column 0 is used, and Trim strips leading and trailing blanks, so a row
                ' holding " 1042 " is stored as "1042".
                invoices.Add(dataReader(0).ToString.Trim)
            End While
            ' Closed before the parameters are copied, since ADO.NET only guarantees output
            ' parameter values once the reader is closed; moving the copy-back above this line
            ' could pick up values not yet returned.
            dataReader.Close()

            ' The settings are overwritten with what dlp220R returned, so a Print that follows
            ' sends the post-batch values.
            Utskriftstype = pUtskriftstype.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularFaktura = pFormularfaktura.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularKopi = pFormularkopi.Value.ToString
            Skriverid = pSkriverid.Value.ToString
            Betalersnavn = pBetalersnavn.Value.ToString

        End Using

        Return invoices
    End Function

    ''' <summary>
    ''' Sends the current settings to dlp220CL, the procedure GetProperties calls, but with the
    ''' settings filled in and "06" instead of "01" as the return code. Returns the code as text
    ''' after the call without checking it, so the caller decides what a given code means.
    ''' </summary>
    Public Function Print(ByVal server As Iseries.Server) As String
        ' Starts empty and is replaced only after a call that completes; if the call throws, the
        ' exception leaves the method and nothing is returned.
        Dim returnCode As String = ""
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            command.CommandText = "call ixneRa.dlp220CL(?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            ' The current properties go in as they stand; if they were never set, their Nothing
            ' values are passed along.
            pUtskriftstype.Value = Utskriftstype

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = Kundenr

            Dim pFormularfaktura As New IBM.Data.DB2.iSeries.iDB2Parameter("formularfaktura", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularfaktura.Direction = ParameterDirection.InputOutput
            pFormularfaktura.Value = FormularFaktura

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = AntallKopier

            Dim pFormularkopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkopi.Direction = ParameterDirection.InputOutput
            pFormularkopi.Value = FormularKopi

            Dim pSkriverid As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverid.Direction = ParameterDirection.InputOutput
            pSkriverid.Value = Skriverid

            Dim pBetalersnavn As New IBM.Data.DB2.iSeries.iDB2Parameter("betalersnavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pBetalersnavn.Direction = ParameterDirection.InputOutput
            pBetalersnavn.Value = Betalersnavn

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' The value sent in; the string this method returns is whatever this parameter holds
            ' after the call.
            pReturkode.Value = "06"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pKundenr)
                .Add(pFormularfaktura)
                .Add(pAntallkopier)
                .Add(pFormularkopi)
                .Add(pSkriverid)
                .Add(pBetalersnavn)
                .Add(pReturkode)
            End With

            ' Any rows the procedure produces are discarded; only parameter values are used.
            command.ExecuteNonQuery()

            Utskriftstype = pUtskriftstype.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularFaktura = pFormularfaktura.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularKopi = pFormularkopi.Value.ToString
            Skriverid = pSkriverid.Value.ToString
            Betalersnavn = pBetalersnavn.Value.ToString

            ' Read after the settings are refreshed, and kept in returnCode so it is still
            ' available after the command is disposed.
            returnCode = pReturkode.Value.ToString
        End Using

        Return returnCode
    End Function
End Class
End Namespace
