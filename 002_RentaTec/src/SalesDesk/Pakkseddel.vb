' Fetches, lays out and prints one order's packing slip on an IBM i server through DB2 stored
' procedure calls, with the eight properties as the state carried between calls. GetProperties
' calls dlp221CL with every value blank and fills the properties from the reply. GetPrintLayout
' and Print both send the properties to dlp221R: the first reads the returned rows as layout
' lines, and the second drops any rows and returns the return code. _Print sends the same values
' to dlp221CL. Each call rewrites the properties, so the values one call returns are what the next
' call sends.
Namespace SalesDesk
''' <summary>
''' Packing slip settings and the calls that use them, for one order. Every method calls a ixneRa
''' procedure with the same nine InputOutput arguments. Each then overwrites all eight properties
''' with the values returned.
''' </summary>
Public Class Pakkseddel
    ''' <summary>
    ''' None of these fields has an initializer, so until GetProperties or a setter fills them, the
    ''' other methods pass their Nothing values to the procedure as they are.
    ''' </summary>
    Private _utskriftstype As String
    Private _ordrenr As String
    Private _kundenr As String
    Private _formularoriginal As String
    Private _antallkopier As String
    Private _formularkopi As String
    Private _skriverid As String
    Private _kundenavn As String

    ''' <summary>
    ''' Sent as argument 1 and replaced after every call.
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
    ''' Sent as argument 2; GetProperties sends it blank, so after that call the order number is the
    ''' one the procedure returned, not one set beforehand.
    ''' </summary>
    Public Property Ordrenr() As String
        Get
            Return _ordrenr
        End Get
        Set(ByVal value As String)
            _ordrenr = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _formularoriginal and sent as argument 4.
    ''' </summary>
    Public Property FormularkodeOriginal() As String
        Get
            Return _formularoriginal
        End Get
        Set(ByVal value As String)
            _formularoriginal = value
        End Set
    End Property

    ''' <summary>
    ''' A count kept as text; nothing here parses or range-checks it, so any string is passed on.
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
    ''' Backed by _formularkopi and sent as argument 6.
    ''' </summary>
    Public Property FormularkodeKopi() As String
        Get
            Return _formularkopi
        End Get
        Set(ByVal value As String)
            _formularkopi = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as argument 7.
    ''' </summary>
    Public Property SkriverId() As String
        Get
            Return _skriverid
        End Get
        Set(ByVal value As String)
            _skriverid = value
        End Set
    End Property

    ''' <summary>
    ''' Argument 8 and the last setting; the ninth argument is the return code, which has no
    ''' property.
    ''' </summary>
    Public Property Kundenavn() As String
        Get
            Return _kundenavn
        End Get
        Set(ByVal value As String)
            _kundenavn = value
        End Set
    End Property

    ''' <summary>
    ''' Declared last but sent as argument 3; the order of properties here does not matter, because
    ''' only the Add sequence decides each position.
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
    ''' Loads the slip settings: calls dlp221CL with all eight settings blank and the return code
    ''' "01", then copies every returned value into the properties. Values set earlier, Ordrenr
    ''' included, are not sent and are overwritten. The returned code is not read.
    ''' </summary>
    Public Sub GetProperties(ByVal server As Iseries.Server)
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            ' Nine ? markers bound by position, so the Add sequence below must follow the
            ' procedure's argument order.
            command.CommandText = "call ixneRa.dlp221CL(?,?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            ' Each parameter uses type code 7 and InputOutput, so it carries a value in and brings
            ' the procedure's value back.
            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            pUtskriftstype.Value = ""

            Dim pOrdrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pOrdrenr.Direction = ParameterDirection.InputOutput
            pOrdrenr.Value = ""

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = ""

            Dim pFormularkodeoriginal As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodeoriginal.Direction = ParameterDirection.InputOutput
            pFormularkodeoriginal.Value = ""

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = ""

            Dim pFormularkodekopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularodekopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodekopi.Direction = ParameterDirection.InputOutput
            pFormularkodekopi.Value = ""

            Dim pSkriverID As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverID.Direction = ParameterDirection.InputOutput
            pSkriverID.Value = ""

            Dim pKundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenavn.Direction = ParameterDirection.InputOutput
            pKundenavn.Value = ""

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' Only the return code goes in with a value in this call.
            pReturkode.Value = "01"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pOrdrenr)
                .Add(pKundenr)
                .Add(pFormularkodeoriginal)
                .Add(pAntallkopier)
                .Add(pFormularkodekopi)
                .Add(pSkriverID)
                .Add(pKundenavn)
                .Add(pReturkode)
            End With

            ' ExecuteNonQuery drops any rows; only the parameters' returned values matter.
            command.ExecuteNonQuery()

            ' Copied in argument order; if a returned Value were Nothing, ToString would throw
            ' midway and leave the earlier properties already replaced.
            Utskriftstype = pUtskriftstype.Value.ToString
            Ordrenr = pOrdrenr.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularkodeOriginal = pFormularkodeoriginal.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularkodeKopi = pFormularkodekopi.Value.ToString
            SkriverId = pSkriverID.Value.ToString
            Kundenavn = pKundenavn.Value.ToString
        End Using
    End Sub

    ''' <summary>
    ''' Asks dlp221R for the slip layout: sends the current properties with return code "07" and
    ''' returns column 0 of every row, in row order. Unlike CreateInvoices in BuntInvoice, lines are
    ''' not trimmed, so spacing is kept exactly as sent. No rows gives an empty list.
    ''' </summary>
    Public Function GetPrintLayout(ByVal server As Iseries.Server) As List(Of String)
        Dim layout As List(Of String) = New List(Of String)

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            command.CommandText = "call ixneRa.dlp221R(?,?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            ' The current properties go in as they stand, which after GetProperties are the values
            ' it loaded.
            pUtskriftstype.Value = Utskriftstype

            Dim pOrdrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pOrdrenr.Direction = ParameterDirection.InputOutput
            ' The layout is built for whichever order number this property holds at call time.
            pOrdrenr.Value = Ordrenr

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = Kundenr

            Dim pFormularkodeoriginal As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodeoriginal.Direction = ParameterDirection.InputOutput
            pFormularkodeoriginal.Value = FormularkodeOriginal

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = AntallKopier

            Dim pFormularkodekopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularodekopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodekopi.Direction = ParameterDirection.InputOutput
            pFormularkodekopi.Value = FormularkodeKopi

            Dim pSkriverID As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverID.Direction = ParameterDirection.InputOutput
            pSkriverID.Value = SkriverId

            Dim pKundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenavn.Direction = ParameterDirection.InputOutput
            pKundenavn.Value = Kundenavn

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' This value and the use of ExecuteReader are what set this call apart from Print,
            ' which calls the same procedure with "06".
            pReturkode.Value = "07"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pOrdrenr)
                .Add(pKundenr)
                .Add(pFormularkodeoriginal)
                .Add(pAntallkopier)
                .Add(pFormularkodekopi)
                .Add(pSkriverID)
                .Add(pKundenavn)
                .Add(pReturkode)
            End With

            ' ExecuteReader returns the procedure's rows; the parameter values are read only after
            ' the reader has been closed.
            Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = command.ExecuteReader
            While reader.Read
                ' No Trim here: a row such as "  Qty  12" keeps its two leading blanks.
                Dim line As String = reader(0).ToString
                layout.Add(line)
            End While
            ' Closed before the parameters are copied, since ADO.NET only guarantees output values
            ' once the reader is closed.
            reader.Close()
            reader = Nothing

            ' The settings returned with the layout replace the properties, so a Print right after
            ' sends these values.
            Utskriftstype = pUtskriftstype.Value.ToString
            Ordrenr = pOrdrenr.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularkodeOriginal = pFormularkodeoriginal.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularkodeKopi = pFormularkodekopi.Value.ToString
            SkriverId = pSkriverID.Value.ToString
            Kundenavn = pKundenavn.Value.ToString

        End Using

        Return layout
    End Function

    ''' <summary>
    ''' Calls dlp221R, the procedure GetPrintLayout uses, with the same eight settings but return
    ''' code "06" and ExecuteNonQuery, so any rows are discarded. Returns the code as text and does
    ''' not act on it.
    ''' </summary>
    Public Function Print(ByVal server As Iseries.Server) As String
        ' Starts empty and is replaced only after a call that completes; if the call throws, the
        ' exception escapes instead of a value being returned.
        Dim returkode As String = ""

        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            command.CommandText = "call ixneRa.dlp221R(?,?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            ' The current properties are sent unchanged, so values loaded by GetProperties or
            ' returned by GetPrintLayout carry into the print.
            pUtskriftstype.Value = Utskriftstype

            Dim pOrdrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pOrdrenr.Direction = ParameterDirection.InputOutput
            pOrdrenr.Value = Ordrenr

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = Kundenr

            Dim pFormularkodeoriginal As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodeoriginal.Direction = ParameterDirection.InputOutput
            pFormularkodeoriginal.Value = FormularkodeOriginal

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = AntallKopier

            Dim pFormularkodekopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularodekopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodekopi.Direction = ParameterDirection.InputOutput
            pFormularkodekopi.Value = FormularkodeKopi

            Dim pSkriverID As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverID.Direction = ParameterDirection.InputOutput
            pSkriverID.Value = SkriverId

            Dim pKundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenavn.Direction = ParameterDirection.InputOutput
            pKundenavn.Value = Kundenavn

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            ' The value sent in; the returned string is whatever this parameter holds after the
            ' call.
            pReturkode.Value = "06"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pOrdrenr)
                .Add(pKundenr)
                .Add(pFormularkodeoriginal)
                .Add(pAntallkopier)
                .Add(pFormularkodekopi)
                .Add(pSkriverID)
                .Add(pKundenavn)
                .Add(pReturkode)
            End With

            ' Rows from dlp221R, if there are any, are dropped here; only parameter values are
            ' used.
            command.ExecuteNonQuery()

            ' The properties are refreshed before the return code is read, so they hold the values
            ' the procedure returned when the method ends.
            Utskriftstype = pUtskriftstype.Value.ToString
            Ordrenr = pOrdrenr.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularkodeOriginal = pFormularkodeoriginal.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularkodeKopi = pFormularkodekopi.Value.ToString
            SkriverId = pSkriverID.Value.ToString
            Kundenavn = pKundenavn.Value.ToString

            ' Captured inside the Using block so it is still available after the command is
            ' disposed.
            returkode = pReturkode.Value.ToString
        End Using

        Return returkode
    End Function

    ''' <summary>
    ''' Takes the same inputs in the same order, with the same return-code value, as Print, but
    ''' calls dlp221CL, the procedure GetProperties uses, instead of dlp221R. Rewrites all eight
    ''' properties and then returns the resulting code as text.
    ''' </summary>
    Public Function _Print(ByVal server As Iseries.Server) As String
        Dim returnCode As String = ""
        Using command As New IBM.Data.DB2.iSeries.iDB2Command
            ' Only this procedure name distinguishes the call from Print.
            command.CommandText = "call ixneRa.dlp221CL(?,?,?,?,?,?,?,?,?)"
            command.Connection = server.Connection

            Dim pUtskriftstype As New IBM.Data.DB2.iSeries.iDB2Parameter("utskriftstype", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pUtskriftstype.Direction = ParameterDirection.InputOutput
            ' Unlike GetProperties, which calls the same procedure, this sends the current
            ' property values rather than blanks, and "06" rather than "01" as the return code.
            pUtskriftstype.Value = Utskriftstype

            Dim pOrdrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pOrdrenr.Direction = ParameterDirection.InputOutput
            pOrdrenr.Value = Ordrenr

            Dim pKundenr As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenr", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenr.Direction = ParameterDirection.InputOutput
            pKundenr.Value = Kundenr

            Dim pFormularkodeoriginal As New IBM.Data.DB2.iSeries.iDB2Parameter("formularkodeoriginal", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodeoriginal.Direction = ParameterDirection.InputOutput
            pFormularkodeoriginal.Value = FormularkodeOriginal

            Dim pAntallkopier As New IBM.Data.DB2.iSeries.iDB2Parameter("antallkopier", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pAntallkopier.Direction = ParameterDirection.InputOutput
            pAntallkopier.Value = AntallKopier

            Dim pFormularkodekopi As New IBM.Data.DB2.iSeries.iDB2Parameter("formularodekopi", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pFormularkodekopi.Direction = ParameterDirection.InputOutput
            pFormularkodekopi.Value = FormularkodeKopi

            Dim pSkriverID As New IBM.Data.DB2.iSeries.iDB2Parameter("skriverid", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pSkriverID.Direction = ParameterDirection.InputOutput
            pSkriverID.Value = SkriverId

            Dim pKundenavn As New IBM.Data.DB2.iSeries.iDB2Parameter("kundenavn", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pKundenavn.Direction = ParameterDirection.InputOutput
            pKundenavn.Value = Kundenavn

            Dim pReturkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", CType(7, IBM.Data.DB2.iSeries.iDB2DbType))
            pReturkode.Direction = ParameterDirection.InputOutput
            pReturkode.Value = "06"

            With command.Parameters
                .Add(pUtskriftstype)
                .Add(pOrdrenr)
                .Add(pKundenr)
                .Add(pFormularkodeoriginal)
                .Add(pAntallkopier)
                .Add(pFormularkodekopi)
                .Add(pSkriverID)
                .Add(pKundenavn)
                .Add(pReturkode)
            End With

            ' If this throws, the properties and returnCode stay as they were and the exception
            ' leaves the method.
            command.ExecuteNonQuery()

            ' Overwrites all eight settings with dlp221CL's reply.
            Utskriftstype = pUtskriftstype.Value.ToString
            Ordrenr = pOrdrenr.Value.ToString
            Kundenr = pKundenr.Value.ToString
            FormularkodeOriginal = pFormularkodeoriginal.Value.ToString
            AntallKopier = pAntallkopier.Value.ToString
            FormularkodeKopi = pFormularkodekopi.Value.ToString
            SkriverId = pSkriverID.Value.ToString
            Kundenavn = pKundenavn.Value.ToString

            ' Handed to the caller unchecked.
            returnCode = pReturkode.Value.ToString
        End Using

        Return returnCode
    End Function
End Class
End Namespace
