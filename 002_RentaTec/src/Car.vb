' Car models a vehicle record stored in an iSeries database reached through the iDB2 provider.
' Most methods call a program in the ixneRa library, passing positional InputOutput Char
' parameters, while loadx and EndreInternNr run SQL directly against the BREG, RESK and BSLG
' files. load and Save both call dtp207cl: load copies the output parameters into the properties
' when the return code is "00", and Save sends the properties back. In both, the parameter count
' depends on SystemSettings.i5_wg_version. Dates travel as strings and are held as Date, with
' DateTime.MinValue meaning "no date" in both directions. Instance methods that take no
' registration number read RegNr, so load, loadx or a RegNr assignment must come first.
Option Explicit On

Imports iDB2 = IBM.Data.DB2

Public Class Car

    ''' <summary>
    ''' Holds the result of GetPkkStatus. The two dates are kept exactly as the program returned
    ''' them, untrimmed text, and are not parsed into Date values.
    ''' </summary>
    Public Class PkkStatus
        Private _next As String
        Public Property NextPkk() As String
            Get
                Return _next
            End Get
            Set(ByVal value As String)
                _next = value
            End Set
        End Property

        Private _last As String
        Public Property LastPkk() As String
            Get
                Return _last
            End Get
            Set(ByVal value As String)
                _last = value
            End Set
        End Property

        ''' <summary>
        ''' Set by GetPkkStatus to True only when the behkode output trims to "00". Any other code,
        ''' including the seeded "01" left unchanged, gives False.
        ''' </summary>
        Private _inPeriod As Boolean
        Public Property InPeriod() As Boolean
            Get
                Return _inPeriod
            End Get
            Set(ByVal value As Boolean)
                _inPeriod = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One row of the vehicle history read by ShowHistory from dtp048r. Every field is the trimmed
    ''' text of a result column, so amounts and dates are not parsed and callers must convert them
    ''' themselves.
    ''' </summary>
    Public Class VehicleHistoryLine
        Private _textcode As String
        Public Property Textcode() As String
            Get
                Return _textcode
            End Get
            Set(ByVal value As String)
                _textcode = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as text, unlike Bilhistorikk, which runs the same column through CDate. A value
        ''' that does not parse as a date still loads here instead of throwing.
        ''' </summary>
        Private _histdate As String
        Public Property DateHistory() As String
            Get
                Return _histdate
            End Get
            Set(ByVal value As String)
                _histdate = value
            End Set
        End Property

        Private _referanse As String
        Public Property Referanse() As String
            Get
                Return _referanse
            End Get
            Set(ByVal value As String)
                _referanse = value
            End Set
        End Property

        Private _sum As String
        Public Property Sum() As String
            Get
                Return _sum
            End Get
            Set(ByVal value As String)
                _sum = value
            End Set
        End Property

        Private _taxcode As String
        Public Property Taxcode() As String
            Get
                Return _taxcode
            End Get
            Set(ByVal value As String)
                _taxcode = value
            End Set
        End Property

        Private _sellernr As String
        Public Property Sellernr() As String
            Get
                Return _sellernr
            End Get
            Set(ByVal value As String)
                _sellernr = value
            End Set
        End Property

        Private _sellername As String
        Public Property Sellername() As String
            Get
                Return _sellername
            End Get
            Set(ByVal value As String)
                _sellername = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One invoice built by GetInvoices from a "P" row. The continuation rows that follow it add
    ''' their text column to BLBList, so an invoice can carry several lines of text.
    ''' </summary>
    Public Class CarInvoice
        Private _invoicedate As String
        Public Property Invoicedate() As String
            Get
                Return _invoicedate
            End Get
            Set(ByVal value As String)
                _invoicedate = value
            End Set
        End Property

        Private _invoicenr As String
        Public Property Invoicenr() As String
            Get
                Return _invoicenr
            End Get
            Set(ByVal value As String)
                _invoicenr = value
            End Set
        End Property

        Private _km As String
        Public Property Km() As String
            Get
                Return _km
            End Get
            Set(ByVal value As String)
                _km = value
            End Set
        End Property

        Private _invoicetype As String
        Public Property Invoicetype() As String
            Get
                Return _invoicetype
            End Get
            Set(ByVal value As String)
                _invoicetype = value
            End Set
        End Property

        Private _invoicesum As String
        Public Property Invoicesum() As String
            Get
                Return _invoicesum
            End Get
            Set(ByVal value As String)
                _invoicesum = value
            End Set
        End Property

        Private _invoicelayout As String
        Public Property Invoicelayout() As String
            Get
                Return _invoicelayout
            End Get
            Set(ByVal value As String)
                _invoicelayout = value
            End Set
        End Property

        Private _ordernr As String
        Public Property Ordernr() As String
            Get
                Return _ordernr
            End Get
            Set(ByVal value As String)
                _ordernr = value
            End Set
        End Property

        Private _text As String
        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property

        ''' <summary>
        ''' Created in the constructor so that GetInvoices can call BLBList.Add on a fresh invoice
        ''' without a null check.
        ''' </summary>
        Private _blblist As List(Of String)

        Public Sub New()
            _blblist = New List(Of String)
        End Sub

        ''' <summary>
        ''' The setter replaces the whole list. Assigning Nothing would make a later Add in
        ''' GetInvoices throw, so callers that replace it should pass a list.
        ''' </summary>
        Public Property BLBList() As List(Of String)
            Get
                Return _blblist
            End Get
            Set(ByVal value As List(Of String))
                _blblist = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Sends one history line to dtp216cl with beh_kode "21" and returns the program's return code.
    ''' On "00" it overwrites every sent field of linje with the trimmed values the program hands
    ''' back, so the caller's object is changed in place. On any other code linje is left untouched
    ''' and the code is returned.
    ''' </summary>
    Public Shared Function OppdaterHistorikklinje(ByVal linje As BilhistorikkVedlikeholdLinje, ByVal server As Iseries.Server) As String
        Dim returncode As String = ""
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            ' The question marks are positional, so the parameters must be added in exactly the
            ' order the program declares them. Their names do not bind them.
            cmd.CommandText = "call ixneRa.dbp216cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = linje.Regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("transkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = linje.Transaksjonskode

            Dim param3 As New iDB2.iSeries.iDB2Parameter("transdato", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = linje.Transaksjonsdato

            Dim param4 As New iDB2.iSeries.iDB2Parameter("refnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = linje.Referansenr

            Dim param5 As New iDB2.iSeries.iDB2Parameter("belop", iDB2.iSeries.iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = linje.Belop

            Dim param6 As New iDB2.iSeries.iDB2Parameter("mvakode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = linje.Mvakode

            Dim param7 As New iDB2.iSeries.iDB2Parameter("selgernr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            param7.Value = linje.SelgerNr

            Dim param8 As New iDB2.iSeries.iDB2Parameter("lagersekvens", iDB2.iSeries.iDB2DbType.iDB2Char)
            param8.Direction = ParameterDirection.InputOutput
            param8.Value = linje.Lagersekvens

            Dim param9 As New iDB2.iSeries.iDB2Parameter("solgtsekvens", iDB2.iSeries.iDB2DbType.iDB2Char)
            param9.Direction = ParameterDirection.InputOutput
            param9.Value = linje.Solgtsekvens

            ' Every value is sent as Char text. A Nothing property on linje is passed as Nothing,
            ' because the code does not substitute an empty string here.
            Dim param10 As New iDB2.iSeries.iDB2Parameter("historikk_budsjett", iDB2.iSeries.iDB2DbType.iDB2Char)
            param10.Direction = ParameterDirection.InputOutput
            param10.Value = linje.Historikk_budsjett

            Dim param11 As New iDB2.iSeries.iDB2Parameter("recordnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param11.Direction = ParameterDirection.InputOutput
            param11.Value = linje.Recordnr

            Dim param12 As New iDB2.iSeries.iDB2Parameter("bilmerke_modell", iDB2.iSeries.iDB2DbType.iDB2Char)
            param12.Direction = ParameterDirection.InputOutput
            param12.Value = linje.Bilmerke_modell

            Dim param13 As New iDB2.iSeries.iDB2Parameter("selger_navn", iDB2.iSeries.iDB2DbType.iDB2Char)
            param13.Direction = ParameterDirection.InputOutput
            param13.Value = linje.Selger_navn

            Dim param14 As New iDB2.iSeries.iDB2Parameter("beh_kode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param14.Direction = ParameterDirection.InputOutput
            ' This fixed code is the only difference between this method and
            ' LeggtilHistorikklinje, which sends "22" to the same program.
            param14.Value = "21"

            Dim param15 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param15.Direction = ParameterDirection.InputOutput
            ' Seeded with "00", so the check below sees "00" if the program leaves the field
            ' unchanged.
            param15.Value = "00"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
                .Add(param8)
                .Add(param9)
                .Add(param10)
                .Add(param11)
                .Add(param12)
                .Add(param13)
                .Add(param14)
                .Add(param15)
            End With

            ' Any database error surfaces as an exception from here. The Using block still
            ' disposes the command, and returncode is never returned in that case.
            cmd.ExecuteNonQuery()
            ' Trim removes the Char padding the output may carry before the exact comparison with
            ' "00".
            If param15.Value.ToString.Trim = "00" Then
                returncode = "00"
                ' BetalerNr, which BilhistorikkVedlikehold fills, is not among the parameters, so
                ' it is neither sent nor refreshed here.
                With linje
                    .Regnr = param1.Value.ToString.Trim
                    .Transaksjonskode = param2.Value.ToString.Trim
                    .Transaksjonsdato = param3.Value.ToString.Trim
                    .Referansenr = param4.Value.ToString.Trim
                    .Belop = param5.Value.ToString.Trim
                    .Mvakode = param6.Value.ToString.Trim
                    .SelgerNr = param7.Value.ToString.Trim
                    .Lagersekvens = param8.Value.ToString.Trim
                    .Solgtsekvens = param9.Value.ToString.Trim
                    .Historikk_budsjett = param10.Value.ToString.Trim
                    .Recordnr = param11.Value.ToString.Trim
                    .Bilmerke_modell = param12.Value.ToString.Trim
                    .Selger_navn = param13.Value.ToString.Trim
                End With
            Else
                ' The non-"00" code is returned trimmed, with no translation to text. The caller
                ' decides what each code means.
                returncode = param15.Value.ToString.Trim
            End If

        End Using
        Return returncode
    End Function

    ''' <summary>
    ''' Same call and parameter list as OppdaterHistorikklinje, but beh_kode is "22". On "00" it
    ''' likewise writes the returned values back into linje, which lets values produced by the
    ''' program reach the caller.
    ''' </summary>
    Public Shared Function LeggtilHistorikklinje(ByVal linje As BilhistorikkVedlikeholdLinje, ByVal server As Iseries.Server) As String
        Dim returncode As String = ""
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dbp216cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = linje.Regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("transkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = linje.Transaksjonskode

            Dim param3 As New iDB2.iSeries.iDB2Parameter("transdato", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = linje.Transaksjonsdato

            Dim param4 As New iDB2.iSeries.iDB2Parameter("refnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = linje.Referansenr

            Dim param5 As New iDB2.iSeries.iDB2Parameter("belop", iDB2.iSeries.iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = linje.Belop

            Dim param6 As New iDB2.iSeries.iDB2Parameter("mvakode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = linje.Mvakode

            Dim param7 As New iDB2.iSeries.iDB2Parameter("selgernr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            param7.Value = linje.SelgerNr

            Dim param8 As New iDB2.iSeries.iDB2Parameter("lagersekvens", iDB2.iSeries.iDB2DbType.iDB2Char)
            param8.Direction = ParameterDirection.InputOutput
            param8.Value = linje.Lagersekvens

            Dim param9 As New iDB2.iSeries.iDB2Parameter("solgtsekvens", iDB2.iSeries.iDB2DbType.iDB2Char)
            param9.Direction = ParameterDirection.InputOutput
            param9.Value = linje.Solgtsekvens

            Dim param10 As New iDB2.iSeries.iDB2Parameter("historikk_budsjett", iDB2.iSeries.iDB2DbType.iDB2Char)
            param10.Direction = ParameterDirection.InputOutput
            param10.Value = linje.Historikk_budsjett

            Dim param11 As New iDB2.iSeries.iDB2Parameter("recordnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param11.Direction = ParameterDirection.InputOutput
            param11.Value = linje.Recordnr

            Dim param12 As New iDB2.iSeries.iDB2Parameter("bilmerke_modell", iDB2.iSeries.iDB2DbType.iDB2Char)
            param12.Direction = ParameterDirection.InputOutput
            param12.Value = linje.Bilmerke_modell

            Dim param13 As New iDB2.iSeries.iDB2Parameter("selger_navn", iDB2.iSeries.iDB2DbType.iDB2Char)
            param13.Direction = ParameterDirection.InputOutput
            param13.Value = linje.Selger_navn

            Dim param14 As New iDB2.iSeries.iDB2Parameter("beh_kode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param14.Direction = ParameterDirection.InputOutput
            ' The value that separates this call from the one in OppdaterHistorikklinje.
            ' Everything else in the parameter list is the same.
            param14.Value = "22"

            Dim param15 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param15.Direction = ParameterDirection.InputOutput
            param15.Value = "00"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
                .Add(param8)
                .Add(param9)
                .Add(param10)
                .Add(param11)
                .Add(param12)
                .Add(param13)
                .Add(param14)
                .Add(param15)
            End With

            cmd.ExecuteNonQuery()
            ' Only a trimmed "00" counts as success. Any other code leaves linje as the caller
            ' passed it.
            If param15.Value.ToString.Trim = "00" Then
                returncode = "00"
                With linje
                    .Regnr = param1.Value.ToString.Trim
                    .Transaksjonskode = param2.Value.ToString.Trim
                    .Transaksjonsdato = param3.Value.ToString.Trim
                    .Referansenr = param4.Value.ToString.Trim
                    .Belop = param5.Value.ToString.Trim
                    .Mvakode = param6.Value.ToString.Trim
                    .SelgerNr = param7.Value.ToString.Trim
                    .Lagersekvens = param8.Value.ToString.Trim
                    .Solgtsekvens = param9.Value.ToString.Trim
                    .Historikk_budsjett = param10.Value.ToString.Trim
                    .Recordnr = param11.Value.ToString.Trim
                    .Bilmerke_modell = param12.Value.ToString.Trim
                    .Selger_navn = param13.Value.ToString.Trim
                End With
            Else
                returncode = param15.Value.ToString.Trim
            End If
        End Using
        Return returncode
    End Function

    ''' <summary>
    ''' Reads the history rows for one registration number from dtp048r. It shares that program and
    ''' the "01" code with Bilhistorikk and ShowHistory, but maps eleven columns into maintenance
    ''' lines that can be sent back through OppdaterHistorikklinje.
    ''' </summary>
    Public Shared Function BilhistorikkVedlikehold(ByVal regnr As String, ByVal server As Iseries.Server) As List(Of BilhistorikkVedlikeholdLinje)
        Dim result As New List(Of BilhistorikkVedlikeholdLinje)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp048r(?,?)"
            cmd.Connection = server.Connection

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("kode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            ' The same "01" is sent by Bilhistorikk and ShowHistory, so all three methods see the
            ' same result set and differ only in how they map the columns.
            param2.Value = "01"

            cmd.Parameters.Add(param1)
            cmd.Parameters.Add(param2)

            ' Each row becomes a new line. No rows gives an empty list, not Nothing.
            Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
            While reader.Read
                Dim historyline As New BilhistorikkVedlikeholdLinje
                With historyline
                    ' Regnr is copied from the argument, untrimmed, because the result set has no
                    ' registration column at this position.
                    .Regnr = regnr
                    .Transaksjonskode = reader(0).ToString.Trim
                    .Transaksjonsdato = reader(1).ToString.Trim
                    .Referansenr = reader(2).ToString.Trim
                    .Belop = reader(3).ToString.Trim
                    .Mvakode = reader(4).ToString.Trim
                    .SelgerNr = reader(5).ToString.Trim
                    .Selger_navn = reader(6).ToString.Trim
                    .Lagersekvens = reader(7).ToString.Trim
                    .Solgtsekvens = reader(8).ToString.Trim
                    ' Column 9 goes to BetalerNr and column 10 to Recordnr. Bilhistorikk and
                    ' ShowHistory stop at column 6.
                    .BetalerNr = reader(9).ToString.Trim
                    .Recordnr = reader(10).ToString.Trim
                End With
                result.Add(historyline)
            End While
            ' The reader is closed before the Using block disposes the command. If an exception
            ' occurs inside the loop, this line is skipped.
            reader.Close()
            reader = Nothing
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Reads the same dtp048r result set as BilhistorikkVedlikehold but keeps only the first seven
    ''' columns, turning column 1 into a Date.
    ''' </summary>
    Public Shared Function Bilhistorikk(ByVal regnr As String, ByVal server As Iseries.Server) As List(Of Bilhistorikk)
        Dim result As New List(Of Bilhistorikk)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp048r(?,?)"
            cmd.Connection = server.Connection

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("kode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = "01"

            cmd.Parameters.Add(param1)
            cmd.Parameters.Add(param2)

            Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
            While reader.Read
                Dim historyline As New Bilhistorikk
                With historyline
                    .Type = reader(0).ToString.Trim
                    ' CDate parses with the current culture. Text it cannot read raises
                    ' InvalidCastException, and that aborts the whole list, not just the row.
                    .Dato = CDate(reader(1).ToString.Trim)
                    .Referanse = reader(2).ToString.Trim
                    .Belop = reader(3).ToString.Trim
                    .Mvakode = reader(4).ToString.Trim
                    .Selgernr = reader(5).ToString.Trim
                    .Selger = reader(6).ToString.Trim
                End With
                result.Add(historyline)
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return result
    End Function

    ''' <summary>
    ''' String fields start as "" so the description getters and DisplayMember work on a freshly
    ''' constructed Car.
    ''' </summary>
    Private _modelDesc As String = ""
    Private _equipment As String = ""
    Private _modelYear As Integer = 0
    Private _weight As Integer = 0
    Private _location As String = ""
    Private _reservedAgent As String = ""
    Private _km As Integer = 0
    Private _expectedPrice As Integer = 0
    Private _techModelCode As String = ""
    Private _VIN As String = ""
    Private _internalNumber As String = ""
    Private _carCode As String = ""
    Private _carType As String = ""
    Private _classCode As String = ""
    Private _serviceAppointementCode As String = ""
    Private _typeApproval As String = ""
    Private _wheelDimension As String = ""
    ''' <summary>
    ''' Has no initializer, so RegNr is Nothing until load, loadx or a caller sets it. ShowHistory
    ''' and GetInvoices call Trim on it and need it set.
    ''' </summary>
    Private _regnr As String
    Private _brand As String = ""
    Private _modelCode As String = ""
    Private _colorCodeExt As String = ""
    Private _colorExt As String = ""
    Private _colorCodeInt As String = ""
    Private _colorInt As String = ""
    ''' <summary>
    ''' Date fields default to Date.MinValue, which Save sends as a single space. An unset date
    ''' therefore goes out as "no date", not as year 1.
    ''' </summary>
    Private _firstRegDate As Date
    Private _lastRegDate As Date
    Private _arrivedDate As Date
    Private _reservedAgentDate As Date
    Private _kmDate As Date
    Private _productionDate As Date
    Private _calculatedKm As Integer = 0
    Private _serviceAppointementDate As Date
    Private _motorvolum As Integer
    ''' <summary>
    ''' Stays Nothing until a load method sets it. Save checks for Nothing and sends a single space.
    ''' </summary>
    Private _transmission As CarSettings.Transmission
    Private _wheelDrive As String = ""
    ''' <summary>
    ''' Declared as Object but exposed as String through CStr. load and loadx always assign trimmed
    ''' strings to it.
    ''' </summary>
    Private _nokkelNr As Object = ""
    Private _customerId As String = ""
    Private _customer As RentaTec.Customer.Customer
    Private _status As String
    Public Property NokkelNr() As String
        Get
            Return CStr(_nokkelNr)
        End Get
        Set(ByVal value As String)
            _nokkelNr = value
        End Set
    End Property
    Public Property RegNr() As String
        Get
            Return _regnr
        End Get
        Set(ByVal Value As String)
            _regnr = Value
        End Set
    End Property
    Public Property Brand() As String
        Get
            Return _brand
        End Get
        Set(ByVal Value As String)
            _brand = Value
        End Set
    End Property
    Public Property ModelCode() As String
        Get
            Return _modelCode
        End Get
        Set(ByVal Value As String)
            _modelCode = Value
        End Set
    End Property
    Public Property ModelDesc() As String
        Get
            Return _modelDesc
        End Get
        Set(ByVal Value As String)
            _modelDesc = Value
        End Set
    End Property
    Public Property ColorCodeExt() As String
        Get
            Return _colorCodeExt
        End Get
        Set(ByVal Value As String)
            _colorCodeExt = Value
        End Set
    End Property
    Public Property ColorExt() As String
        Get
            Return _colorExt
        End Get
        Set(ByVal Value As String)
            _colorExt = Value
        End Set
    End Property
    Public Property ColorCodeInt() As String
        Get
            Return _colorCodeInt
        End Get
        Set(ByVal Value As String)
            _colorCodeInt = Value
        End Set
    End Property
    Public Property ColorInt() As String
        Get
            Return _colorInt
        End Get
        Set(ByVal Value As String)
            _colorInt = Value
        End Set
    End Property
    Public Property Equipment() As String
        Get
            Return _equipment
        End Get
        Set(ByVal Value As String)
            _equipment = Value
        End Set
    End Property
    Public Property ModelYear() As Integer
        Get
            Return _modelYear
        End Get
        Set(ByVal Value As Integer)
            _modelYear = Value
        End Set
    End Property
    Public Property Weight() As Integer
        Get
            Return _weight
        End Get
        Set(ByVal Value As Integer)
            _weight = Value
        End Set
    End Property
    Public Property FirstRegDate() As Date
        Get
            Return _firstRegDate
        End Get
        Set(ByVal Value As Date)
            _firstRegDate = Value
        End Set
    End Property
    Public Property LastRegDate() As Date
        Get
            Return _lastRegDate
        End Get
        Set(ByVal Value As Date)
            _lastRegDate = Value
        End Set
    End Property
    Public Property Location() As String
        Get
            Return _location
        End Get
        Set(ByVal Value As String)
            _location = Value
        End Set
    End Property
    Public Property ArrivedDate() As Date
        Get
            Return _arrivedDate
        End Get
        Set(ByVal Value As Date)
            _arrivedDate = Value
        End Set
    End Property
    Public Property ReservedAgent() As String
        Get
            Return _reservedAgent
        End Get
        Set(ByVal Value As String)
            _reservedAgent = Value
        End Set
    End Property
    Public Property ReservedAgentDate() As Date
        Get
            Return _reservedAgentDate
        End Get
        Set(ByVal Value As Date)
            _reservedAgentDate = Value
        End Set
    End Property
    Public Property Km() As Integer
        Get
            Return _km
        End Get
        Set(ByVal Value As Integer)
            _km = Value
        End Set
    End Property
    Public Property Kmdate() As Date
        Get
            Return _kmDate
        End Get
        Set(ByVal Value As Date)
            _kmDate = Value
        End Set
    End Property
    Public Property ExpectedPrice() As Integer
        Get
            Return _expectedPrice
        End Get
        Set(ByVal Value As Integer)
            _expectedPrice = Value
        End Set
    End Property
    Public Property TechModelCode() As String
        Get
            Return _techModelCode
        End Get
        Set(ByVal Value As String)
            _techModelCode = Value
        End Set
    End Property
    Public Property VIN() As String
        Get
            Return _VIN
        End Get
        Set(ByVal Value As String)
            _VIN = Value
        End Set
    End Property
    Public Property InternalNumber() As String
        Get
            Return _internalNumber
        End Get
        Set(ByVal Value As String)
            _internalNumber = Value
        End Set
    End Property
    Public Property ProductionDate() As Date
        Get
            Return _productionDate
        End Get
        Set(ByVal Value As Date)
            _productionDate = Value
        End Set
    End Property
    Public Property CarCode() As String
        Get
            Return _carCode
        End Get
        Set(ByVal Value As String)
            _carCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Derived on every read from CarCode, so it needs no update after CarCode changes.
    ''' </summary>
    Public ReadOnly Property CarCodeDesc() As String
        Get
            Return GetCarCode(CarCode)
        End Get
    End Property
    Public FraSystem As String = ""
    ''' <summary>
    ''' Maps the one-letter vehicle code to Norwegian text after upper-casing. For example, "b"
    ''' becomes "B" and gives "Brukt", and any unlisted code gives "Ugyldig kode". cc must not be
    ''' Nothing, because ToUpper is called on it. _carCode starts as "", which gives the fallback
    ''' text.
    ''' </summary>
    Private Function GetCarCode(ByVal cc As String) As String
        Dim result As String = ""
        Select Case cc.ToUpper
            Case "N"
                result = "NY"
            Case "B"
                result = "Brukt"
            Case "D"
                result = "Demo"
            Case "E"
                result = "Eget eie"
            Case "L"
                result = "Leasing"
            Case "U"
                result = "Utleie"
            Case "V"
                result = "Vrak"
            Case Else
                result = "Ugyldig kode"
        End Select
        Return result
    End Function
    Public Property CarType() As String
        Get
            Return _carType
        End Get
        Set(ByVal Value As String)
            _carType = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed from CarType on each read through GetCarType.
    ''' </summary>
    Public ReadOnly Property CarTypeDesc() As String
        Get
            Return GetCarType(CarType)
        End Get
    End Property
    ''' <summary>
    ''' Upper-cases the code and maps it to text. For example, "p" gives "Personbil" and "R" gives
    ''' "Truck". An empty or unknown code gives "Ukjent type", and a Nothing code makes ToUpper
    ''' throw.
    ''' </summary>
    Private Function GetCarType(ByVal ct As String) As String
        Dim result As String = ""
        Select Case ct.ToUpper
            Case "B"
                result = "Buss"
            Case "C"
                result = "Campingvogn"
            Case "K"
                result = "Kombibil"
            Case "L"
                result = "Lastebil"
            Case "M"
                result = "Motorsykkel"
            Case "P"
                result = "Personbil"
            Case "R"
                result = "Truck"
            Case "S"
                result = "Scooter"
            Case "T"
                result = "Traktor"
            Case "V"
                result = "Varebil"
            Case "A"
                result = "Andre"
            Case Else
                result = "Ukjent type"
        End Select
        Return result
    End Function
    Public Property ClassCode() As String
        Get
            Return _classCode
        End Get
        Set(ByVal Value As String)
            _classCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed from ClassCode on each read through GetClassCode.
    ''' </summary>
    Public ReadOnly Property ClassCodeDesc() As String
        Get
            Return GetClassCode(ClassCode)
        End Get
    End Property
    ''' <summary>
    ''' Matches the two-character code exactly, so "08" gives "Personbiler" but "8" or " 8" fall
    ''' through to "Ukjent klassifisering". ToUpper has no effect on these digit codes, and a
    ''' Nothing code makes it throw.
    ''' </summary>
    Private Function GetClassCode(ByVal cc As String) As String
        Dim result As String = ""
        Select Case cc.ToUpper
            Case "01"
                result = "Biler med totalvekt over 3.500 kg"
            Case "02"
                result = "Biler registrert for 10 personer eller mer"
            Case "03"
                result = "Taxi/ ambulanse/ leilighetsambulanse"
            Case "04"
                result = "Varebil med totalvekt 3.500 kg eller mindre"
            Case "05"
                result = "Kombinertbil med totalvekt 3.500 kg eller mindre"
            Case "06"
                result = "Pick-up med totalvekt 3.500 kg eller mindre"
            Case "07"
                result = "Totaltvekt 3.500 kg eller mindre unntatt personbiler og taxi"
            Case "08"
                result = "Personbiler"
            Case "99"
                result = "Ingen klassifisering"
            Case Else
                result = "Ukjent klassifisering"
        End Select
        Return result
    End Function
    Public Property CalculatedKm() As Integer
        Get
            Return _calculatedKm
        End Get
        Set(ByVal Value As Integer)
            _calculatedKm = Value
        End Set
    End Property
    Public Property ServiceAppointementCode() As String
        Get
            Return _serviceAppointementCode
        End Get
        Set(ByVal Value As String)
            _serviceAppointementCode = Value
        End Set
    End Property
    Public Property ServiceAppointementDate() As Date
        Get
            Return _serviceAppointementDate
        End Get
        Set(ByVal Value As Date)
            _serviceAppointementDate = Value
        End Set
    End Property
    Public Property TypeApproval() As String
        Get
            Return _typeApproval
        End Get
        Set(ByVal Value As String)
            _typeApproval = Value
        End Set
    End Property
    Public Property MotorVolum() As Integer
        Get
            Return _motorvolum
        End Get
        Set(ByVal Value As Integer)
            _motorvolum = Value
        End Set
    End Property
    Public Property WheelDimension() As String
        Get
            Return _wheelDimension
        End Get
        Set(ByVal Value As String)
            _wheelDimension = Value
        End Set
    End Property
    Public Property Transmission() As CarSettings.Transmission
        Get
            Return _transmission
        End Get
        Set(ByVal Value As CarSettings.Transmission)
            _transmission = Value
        End Set
    End Property
    Public Property WheelDrive() As String
        Get
            Return _wheelDrive
        End Get
        Set(ByVal Value As String)
            _wheelDrive = Value
        End Set
    End Property
    Public Property CustomerId() As String
        Get
            Return _customerId
        End Get
        Set(ByVal Value As String)
            _customerId = Value
        End Set
    End Property
    Public Property Customer() As RentaTec.Customer.Customer
        Get
            Return _customer
        End Get
        Set(ByVal Value As RentaTec.Customer.Customer)
            _customer = Value
        End Set
    End Property
    ''' <summary>
    ''' Joins the three values with single spaces. With RegNr "AB12345", Brand "X" and ModelDesc "Y"
    ''' it gives "AB12345 X Y". The &amp; operator treats a Nothing RegNr as empty, so an unloaded
    ''' car gives " " followed by the brand and model.
    ''' </summary>
    Public ReadOnly Property DisplayMember() As Object
        Get
            Return RegNr & " " & Brand & " " & ModelDesc
        End Get
    End Property
    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal Value As String)
            _status = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up the brand text for a brand code through dtp206r. Only the second parameter,
    ''' merketekst, is read back. The third output and any return code are ignored.
    ''' </summary>
    Private Function GetBrand(ByVal brandCode As String, ByVal server As Iseries.Server) As String
        Dim result As String = ""
        Try
            Using cmd As New iDB2.iSeries.iDB2Command
                cmd.CommandText = "call ixneRa.dtp206r(?,?,?)"
                cmd.Connection = server.Connection

                ' Here the value is passed to the constructor and the Char type is set afterwards,
                ' unlike most methods in the class, which set the type first and the value later.
                Dim param1 As New iDB2.iSeries.iDB2Parameter("merkekode", brandCode)
                param1.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param1.Direction = ParameterDirection.InputOutput

                Dim param2 As New iDB2.iSeries.iDB2Parameter("merketekst", "")
                param2.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param2.Direction = ParameterDirection.InputOutput

                Dim param3 As New iDB2.iSeries.iDB2Parameter("merkekodeflexi", "")
                param3.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param3.Direction = ParameterDirection.InputOutput

                With cmd.Parameters
                    .Add(param1)
                    .Add(param2)
                    .Add(param3)
                End With

                cmd.ExecuteNonQuery()

                ' Trimmed so that the padding of the fixed-length output does not reach the
                ' caller.
                result = param2.Value.ToString.Trim
            End Using

        Catch ex As Exception
            Throw ex
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The comparison is exact and case-sensitive against four spellings, so "Lorvitra" or "
    ''' LORVITRA" give False. A Brand of Nothing compares equal to "" in Visual Basic, so it also
    ''' gives False.
    ''' </summary>
    Public Function isLorvitra() As Boolean
        Return Brand = "LORVITRA" Or Brand = "MAZD" Or Brand = "MAZ" Or Brand = "M"
    End Function

    ''' <summary>
    ''' Instance shortcut that passes this car's RegNr to the shared overload.
    ''' </summary>
    Public Function KampanjekoderHyundai(ByVal server As Iseries.Server) As String()
        Return KampanjekoderHyundai(RegNr, server)
    End Function

    ''' <summary>
    ''' Returns the campaign codes for a registration number from dtp330r. Element 0 is always the
    ''' program's return code. For example, returkode "00" with koder "A1;B2" gives "00;A1;B2" and
    ''' then {"00", "A1", "B2"}. An empty koder still gives two elements, the code and "".
    ''' </summary>
    Public Shared Function KampanjekoderHyundai(ByVal regnr As String, ByVal server As Iseries.Server) As String()
        Dim koder As String = ""
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp330r(?,?,?)"
            cmd.Connection = server.Connection

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("koder", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ""

            Dim param3 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            ' Seeded with "01". If the program leaves the field unchanged, element 0 of the result
            ' is "01".
            param3.Value = "01"

            cmd.Parameters.Add(param1)
            cmd.Parameters.Add(param2)
            cmd.Parameters.Add(param3)

            cmd.ExecuteNonQuery()

            koder = param3.Value.ToString.Trim & ";" & param2.Value.ToString.Trim
        End Using
        ' Split on ';' only. A code that itself contains ';' would be split apart, and an empty
        ' code between two separators yields an empty element.
        Return koder.Split(";"c)
    End Function

    ''' <summary>
    ''' Reads or writes the internal number (BINRFB) for one registration number with direct SQL on
    ''' BREG. "vis" reads into internNr, and "endre" with a non-empty internNr updates it. Any other
    ''' handling, or "endre" with an empty number, clears internNr to "" without touching the
    ''' database. The handling text is compared case-sensitively.
    ''' </summary>
    Public Shared Sub EndreInternNr(ByVal handling As String, ByVal regnr As String, ByRef internNr As String, ByVal server As Iseries.Server)
        ' The table name is wrapped in double quotes, so the prefix, its dot and "BREG" form one
        ' delimited identifier inside the library. With library "L" and prefix "P" the result is
        ' L."P.BREG".
        Dim bregLibrary As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"""
        If handling = "vis" Then
            ' The registration number goes in as a parameter, not as concatenated text, so no
            ' quote stripping is needed here.
            Dim sqlcmd As String = "select binrfb from " & bregLibrary & " where bregfb=?"
            Using cmd = New iDB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = sqlcmd
                Dim paramRegnr As New iDB2.iSeries.iDB2Parameter("bregfb", iDB2.iSeries.iDB2DbType.iDB2Char)
                ' If() substitutes "" for a Nothing regnr so the parameter always carries a
                ' string.
                paramRegnr.Value = If(regnr, "")
                cmd.Parameters.Add(paramRegnr)
                Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
                ' Only the first matching row is used. If there is no row, internNr keeps whatever
                ' value the caller passed in.
                If reader.Read Then
                    ' TrimEnd removes only the trailing Char padding, so a number stored with
                    ' leading spaces keeps them.
                    internNr = reader("binrfb").ToString.TrimEnd
                End If
                reader.Close()
                reader = Nothing
            End Using
        ElseIf handling = "endre" AndAlso internNr <> "" Then
            ' The update is sent without checking how many rows changed. An unknown registration
            ' number updates nothing and raises no error.
            Dim sqlcmd As String = "update " & bregLibrary & " set binrfb=? where bregfb=?"
            Using cmd = New iDB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = sqlcmd
                Dim paramInternNr As New iDB2.iSeries.iDB2Parameter("binrfb", iDB2.iSeries.iDB2DbType.iDB2Char)
                paramInternNr.Value = internNr
                Dim paramRegnr As New iDB2.iSeries.iDB2Parameter("bregfb", iDB2.iSeries.iDB2DbType.iDB2Char)
                paramRegnr.Value = If(regnr, "")
                cmd.Parameters.Add(paramInternNr)
                cmd.Parameters.Add(paramRegnr)
                cmd.ExecuteNonQuery()
            End Using
        Else
            ' Reached for any handling other than "vis" and "endre", and for "endre" with an empty
            ' internNr.
            internNr = ""
        End If
    End Sub

    ''' <summary>
    ''' Fetches the brand and model texts for a registration number from dtp298r and returns them
    ''' through the ByRef arguments, trimmed. The model text the program returns as overridden comes
    ''' back separately in overstyrtmodelltekst. The Car's own properties are not changed.
    ''' </summary>
    Public Sub HentTekster(ByVal regnr As String,
                           ByRef merkekode As String,
                           ByRef merketekst As String,
                           ByRef modellkode As String,
                           ByRef modelltekst As String,
                           ByRef overstyrtmodelltekst As String,
                           ByVal server As Iseries.Server)

        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp298r(?,?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = regnr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("merkekode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ""

            Dim param3 As New iDB2.iSeries.iDB2Parameter("merkekodetekst", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = ""

            Dim param4 As New iDB2.iSeries.iDB2Parameter("modellkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = ""

            Dim param5 As New iDB2.iSeries.iDB2Parameter("modellkodetekst", iDB2.iSeries.iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = ""

            Dim param6 As New iDB2.iSeries.iDB2Parameter("omodellkodetekst", iDB2.iSeries.iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = ""

            Dim param7 As New iDB2.iSeries.iDB2Parameter("retkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param7.Direction = ParameterDirection.InputOutput
            ' The return code is seeded but never read back, so the ByRef outputs are assigned
            ' whatever the program left, even on failure.
            param7.Value = "01"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
                .Add(param7)
            End With

            cmd.ExecuteNonQuery()

            merkekode = param2.Value.ToString.Trim
            merketekst = param3.Value.ToString.Trim
            modellkode = param4.Value.ToString.Trim
            modelltekst = param5.Value.ToString.Trim
            overstyrtmodelltekst = param6.Value.ToString.Trim
        End Using


    End Sub

    ''' <summary>
    ''' Fills this Car from one SQL query on BREG, joined to RESK for the owner and to BSLG for the
    ''' current sale, instead of the dtp207cl program used by load. Fields that query does not
    ''' supply are reset to fixed defaults, so calling loadx overwrites earlier values on the
    ''' instance.
    ''' </summary>
    Public Sub loadx(ByVal regnr As String, ByVal server As Iseries.Server)
        ' Single and double quotes are removed before the lookup, so a registration number
        ' containing them is searched without them. A Nothing regnr makes Replace throw.
        regnr = regnr.Replace("'", "")
        regnr = regnr.Replace("""", "")

        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection

            ' These use the same quoted library form as EndreInternNr, with one delimited
            ' identifier per file.
            Dim bregLibrary As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BREG"""
            Dim reskLibrary As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".RESK"""
            Dim bslgLibrary As String = SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BSLG"""
            ' These are LEFT JOINs, so a vehicle with no matching RESK row, or no current sale
            ' row in BSLG, still loads. In that case those columns come back as DBNull, and
            ' ToString turns them into empty strings.
            cmd.CommandText _
                    = "select * from " & bregLibrary & "  " _
                    & "LEFT JOIN " & reskLibrary & " " _
                    & "on " & bregLibrary & ".BENRFB=" & reskLibrary & ".RKTOFR " _
                    & "LEFT JOIN " & bslgLibrary & " " _
                    & "on " & bslgLibrary & ".SREGFB=" & bregLibrary & ".BREGFB and " & bslgLibrary & ".SSEQFB=" & bregLibrary & ".BSSSFB " _
                    & "WHERE " & bregLibrary & ".BREGFB=?"

            Dim paramRegnr As New iDB2.iSeries.iDB2Parameter("bregfb", iDB2.iSeries.iDB2DbType.iDB2Char)
            paramRegnr.Value = regnr
            cmd.Parameters.Add(paramRegnr)

            Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader

            ' Only the first row is used. If no BREG row matches, the object is left completely
            ' unchanged.
            If reader.Read Then

                Me.RegNr = reader("BREGFB").ToString.Trim
                Me.Brand = reader("BMRKFB").ToString.Trim
                Me.ModelCode = reader("BMKDFB").ToString.Trim
                Me.ModelDesc = reader("BMBTFB").ToString.Trim
                Me.ColorCodeExt = reader("BFKUFB").ToString.Trim
                ' The code and text properties both take BFKUFB, so after loadx ColorExt equals
                ' ColorCodeExt. The same holds for ColorInt and ColorCodeInt with BFKIFB.
                Me.ColorExt = reader("BFKUFB").ToString.Trim
                Me.ColorCodeInt = reader("BFKIFB").ToString.Trim
                Me.ColorInt = reader("BFKIFB").ToString.Trim
                Me.Equipment = reader("BEFIFB").ToString.Trim
                Dim intParse As Integer = 0
                ' Integer.TryParse sets intParse to 0 whenever parsing fails, so non-numeric text
                ' such as "" or "ABC" becomes 0 even though intParse is not reset between these
                ' two calls.
                Integer.TryParse(reader("BMARFB").ToString.Trim, intParse)
                Me.ModelYear = intParse
                Integer.TryParse(reader("BVKTFB").ToString.Trim, intParse)
                Me.Weight = intParse
                ' The dates are yyyymmdd numbers; 0, like a missing sale row, gives MinValue.
                If reader("BFRGFB").ToString.Trim = "" Then
                    Me.FirstRegDate = DateTime.MinValue
                Else
                    Date.TryParseExact(reader("BFRGFB").ToString.Trim, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Me.FirstRegDate)
                End If
                If reader("SRGDFB").ToString.Trim = "" Then
                    Me.LastRegDate = DateTime.MinValue
                Else
                    Date.TryParseExact(reader("SRGDFB").ToString.Trim, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Me.LastRegDate)
                End If
                ' This query does not read location, arrival, reservation, km date or production
                ' date, so those properties are reset to "" or DateTime.MinValue.
                Me.Location = ""
                Me.ArrivedDate = DateTime.MinValue
                Me.ReservedAgent = ""
                Me.ReservedAgentDate = DateTime.MinValue
                intParse = 0
                Integer.TryParse(reader("BKMSFB").ToString.Trim, intParse)
                Me.Km = intParse
                Me.Kmdate = DateTime.MinValue
                intParse = 0
                ' ExpectedPrice is always set to 0 here, because intParse was just reset and
                ' nothing is parsed into it.
                Me.ExpectedPrice = intParse
                Me.TechModelCode = reader("BMK2FB").ToString.Trim
                Me.VIN = reader("BCHNFB").ToString.Trim
                Me.InternalNumber = reader("BINRFB").ToString.Trim
                Me.ProductionDate = DateTime.MinValue
                ' These codes drive CarCodeDesc, CarTypeDesc and ClassCodeDesc. Empty columns give
                ' the fallback texts.
                Me.CarCode = reader("BBKDFB").ToString.Trim
                Me.CarType = reader("BBTPFB").ToString.Trim
                Me.ClassCode = reader("BKLKFB").ToString.Trim
                intParse = 0
                Integer.TryParse(reader("BBKMFB").ToString.Trim, intParse)
                Me.CalculatedKm = intParse
                Me.ServiceAppointementCode = reader("BSAKFB").ToString.Trim
                If reader("BAVUFB").ToString.Trim = "" Then
                    Me.ServiceAppointementDate = DateTime.MinValue
                Else
                    Date.TryParseExact(reader("BAVUFB").ToString.Trim, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Me.ServiceAppointementDate)
                End If
                Me.TypeApproval = reader("BTGKFB").ToString.Trim
                intParse = 0
                ' MotorVolum is always set to 0 by loadx, because no column is parsed into it.
                Me.MotorVolum = intParse
                Me.WheelDimension = reader("BGUMFB").ToString.Trim
                ' Only the exact trimmed texts "MANUELL" and "AUT" are recognised. Anything else,
                ' including lower case or an empty column, becomes the "Ukjent" transmission, so
                ' Transmission is never Nothing after loadx.
                If reader("BGARFB").ToString.Trim = "MANUELL" Then
                    Me.Transmission = New CarSettings.Transmission("Manuell", 1, "MANUELL")
                ElseIf reader("BGARFB").ToString.Trim = "AUT" Then
                    Me.Transmission = New CarSettings.Transmission("Automatisk", 2, "AUT")
                Else
                    Me.Transmission = New CarSettings.Transmission("Ukjent", 0, " ")
                End If
                Me.WheelDrive = reader("BATHFB").ToString.Trim
                intParse = 0
                ' The owner number is parsed to an integer and converted back to text. For
                ' example, "000123" becomes "123", and a non-numeric or empty value becomes "0".
                Integer.TryParse(reader("BENRFB").ToString.Trim, intParse)
                Me.CustomerId = CStr(intParse)
                Me.NokkelNr = reader("BNNRFB").ToString.Trim
                ' The customer is built from the joined RESK columns and not through
                ' Customer.Load, so no customer error code is checked here and Email is always "".
                Dim newCustomer As New RentaTec.Customer.Customer
                With newCustomer
                    .Address1 = reader("RADRFR").ToString.Trim
                    .Address2 = reader("RAD2FR").ToString.Trim
                    .BankAccount = reader("RBENFR").ToString.Trim
                    .Catcode = reader("RKKTFR").ToString.Trim
                    .CellPhone = reader("RTL3FR").ToString.Trim
                    .City = reader("RPADFR").ToString.Trim
                    .Email = ""
                    .Enkeltfakturakode = reader("REFDFR").ToString.Trim
                    .ID = reader("RKTOFR").ToString.Trim
                    .Name = reader("RNVNFR").ToString.Trim
                    ' ZipCode is filled from RPADFR, the same column as City, so both properties
                    ' hold the same text after loadx.
                    .ZipCode = reader("RPADFR").ToString.Trim
                End With
                Me.Customer = newCustomer

            End If

            ' The reader is closed before the Using block disposes the command.
            reader.Close()
            reader = Nothing
        End Using


    End Sub

    ''' <summary>
    ''' Loads this Car through dtp207cl and, unless skipCustLoad is True, loads the owner through
    ''' Customer.Load. On return code "00" every property is overwritten and Status becomes "". On
    ''' "51" only RegNr and Status change. On any other code nothing on the object changes, not even
    ''' Status.
    ''' </summary>
    Public Sub load(ByVal CarRegnr As String, ByVal server As Iseries.Server, Optional ByVal skipCustLoad As Boolean = False)


        ' Quotes are stripped from the registration number, and the stripped value is also what
        ' the "51" branch stores in RegNr. A Nothing argument makes Replace throw.
        CarRegnr = CarRegnr.Replace("'", "")
        CarRegnr = CarRegnr.Replace("""", "")

        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            Dim commandString As String = ""
            ' The version must be numeric text, or CLng throws. Below 1611 there are 37
            ' placeholders; from 1611 there is a 38th for nokkelnr. The same test decides below
            ' whether that parameter is added, so the two must stay in step.
            If CLng(SystemSettings.i5_wg_version) < 1611 Then
                commandString = "call ixneRa.dtp207cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Else
                commandString = "call ixneRa.dtp207cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            End If
            cmd.CommandText = commandString

            ' Sent as input and read back as output, so RegNr ends up as whatever form the program
            ' returns, trimmed.
            Dim param1RegNr As New iDB2.iSeries.iDB2Parameter("regnr", CarRegnr)
            param1RegNr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param1RegNr.Direction = ParameterDirection.InputOutput

            ' All other parameters start as "" and serve only as outputs in this call.
            Dim param2merke As New iDB2.iSeries.iDB2Parameter("merke", "")
            param2merke.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param2merke.Direction = ParameterDirection.InputOutput

            Dim param3modellkode As New iDB2.iSeries.iDB2Parameter("modellkode", "")
            param3modellkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param3modellkode.Direction = ParameterDirection.InputOutput

            Dim param4modelltekst As New iDB2.iSeries.iDB2Parameter("modelltekst", "")
            param4modelltekst.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param4modelltekst.Direction = ParameterDirection.InputOutput

            Dim param5fargekodeutv As New iDB2.iSeries.iDB2Parameter("fargekodeutv", "")
            param5fargekodeutv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param5fargekodeutv.Direction = ParameterDirection.InputOutput

            Dim param6fargeutv As New iDB2.iSeries.iDB2Parameter("fargeutv", "")
            param6fargeutv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param6fargeutv.Direction = ParameterDirection.InputOutput

            Dim param7fargekodeinv As New iDB2.iSeries.iDB2Parameter("fargekodeinv", "")
            param7fargekodeinv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param7fargekodeinv.Direction = ParameterDirection.InputOutput

            Dim param8fargeinnv As New iDB2.iSeries.iDB2Parameter("fargeinnv", "")
            param8fargeinnv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param8fargeinnv.Direction = ParameterDirection.InputOutput

            Dim param9utstyr As New iDB2.iSeries.iDB2Parameter("utstyr", "")
            param9utstyr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param9utstyr.Direction = ParameterDirection.InputOutput

            Dim param10aarsmodell As New iDB2.iSeries.iDB2Parameter("aarsmodell", "")
            param10aarsmodell.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param10aarsmodell.Direction = ParameterDirection.InputOutput

            Dim param11vekt As New iDB2.iSeries.iDB2Parameter("vekt", "")
            param11vekt.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param11vekt.Direction = ParameterDirection.InputOutput

            Dim param12fregdato As New iDB2.iSeries.iDB2Parameter("fregdato", "")
            param12fregdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param12fregdato.Direction = ParameterDirection.InputOutput

            Dim param13sregdato As New iDB2.iSeries.iDB2Parameter("sregdato", "")
            param13sregdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param13sregdato.Direction = ParameterDirection.InputOutput

            Dim param14lagersted As New iDB2.iSeries.iDB2Parameter("lagersted", "")
            param14lagersted.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param14lagersted.Direction = ParameterDirection.InputOutput

            Dim param15ankommetdato As New iDB2.iSeries.iDB2Parameter("ankommetdato", "")
            param15ankommetdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param15ankommetdato.Direction = ParameterDirection.InputOutput

            Dim param16reservertselger As New iDB2.iSeries.iDB2Parameter("reservertselger", "")
            param16reservertselger.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param16reservertselger.Direction = ParameterDirection.InputOutput

            Dim param17reservertdato As New iDB2.iSeries.iDB2Parameter("reservertdato", "")
            param17reservertdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param17reservertdato.Direction = ParameterDirection.InputOutput

            Dim param18kmstand As New iDB2.iSeries.iDB2Parameter("kmstand", "")
            param18kmstand.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param18kmstand.Direction = ParameterDirection.InputOutput

            Dim param19kmdato As New iDB2.iSeries.iDB2Parameter("kmdato", "")
            param19kmdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param19kmdato.Direction = ParameterDirection.InputOutput

            Dim param20forventetpris As New iDB2.iSeries.iDB2Parameter("forventetpris", "")
            param20forventetpris.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param20forventetpris.Direction = ParameterDirection.InputOutput

            Dim param21teknmodellkode As New iDB2.iSeries.iDB2Parameter("teknmodellkode", "")
            param21teknmodellkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param21teknmodellkode.Direction = ParameterDirection.InputOutput

            Dim param22chassisnr As New iDB2.iSeries.iDB2Parameter("chassisnr", "")
            param22chassisnr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param22chassisnr.Direction = ParameterDirection.InputOutput

            Dim param23interntnr As New iDB2.iSeries.iDB2Parameter("interntnr", "")
            param23interntnr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param23interntnr.Direction = ParameterDirection.InputOutput

            Dim param24produksjonsdato As New iDB2.iSeries.iDB2Parameter("produksjonsdato", "")
            param24produksjonsdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param24produksjonsdato.Direction = ParameterDirection.InputOutput

            Dim param25bilkode As New iDB2.iSeries.iDB2Parameter("bilkode", "")
            param25bilkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param25bilkode.Direction = ParameterDirection.InputOutput

            Dim param26biltype As New iDB2.iSeries.iDB2Parameter("biltype", "")
            param26biltype.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param26biltype.Direction = ParameterDirection.InputOutput

            Dim param27klasskode As New iDB2.iSeries.iDB2Parameter("klasskode", "")
            param27klasskode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param27klasskode.Direction = ParameterDirection.InputOutput

            Dim param28beregnetkm As New iDB2.iSeries.iDB2Parameter("beregnetkm", "")
            param28beregnetkm.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param28beregnetkm.Direction = ParameterDirection.InputOutput

            Dim param29servavtalekode As New iDB2.iSeries.iDB2Parameter("servavtalekode", "")
            param29servavtalekode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param29servavtalekode.Direction = ParameterDirection.InputOutput

            Dim param30servavtaledato As New iDB2.iSeries.iDB2Parameter("servavtaledato", "")
            param30servavtaledato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param30servavtaledato.Direction = ParameterDirection.InputOutput

            Dim param31typegodkjennelse As New iDB2.iSeries.iDB2Parameter("typegodkjennelse", "")
            param31typegodkjennelse.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param31typegodkjennelse.Direction = ParameterDirection.InputOutput

            Dim param32motorvolum As New iDB2.iSeries.iDB2Parameter("motorvolum", "")
            param32motorvolum.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param32motorvolum.Direction = ParameterDirection.InputOutput

            Dim param33dekkdimensjon As New iDB2.iSeries.iDB2Parameter("dekkdimensjon", "")
            param33dekkdimensjon.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param33dekkdimensjon.Direction = ParameterDirection.InputOutput

            Dim param34girkasse As New iDB2.iSeries.iDB2Parameter("girkasse", "")
            param34girkasse.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param34girkasse.Direction = ParameterDirection.InputOutput

            Dim param35drivhjul As New iDB2.iSeries.iDB2Parameter("drivhjul", "")
            param35drivhjul.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param35drivhjul.Direction = ParameterDirection.InputOutput

            Dim param36eierskundenr As New iDB2.iSeries.iDB2Parameter("eierskundenr", "")
            param36eierskundenr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param36eierskundenr.Direction = ParameterDirection.InputOutput

            ' Always created, but only added to the command from version 1611.
            Dim param36nokkelnr As New iDB2.iSeries.iDB2Parameter("nokkelnr", "")
            param36nokkelnr.Direction = ParameterDirection.InputOutput
            param36nokkelnr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char

            ' Seeded with "01". The code below acts only when the program changes it to "00" or
            ' "51".
            Dim param37returkode As New iDB2.iSeries.iDB2Parameter("returkode", "01")
            param37returkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
            param37returkode.Direction = ParameterDirection.InputOutput

            ' The add order must match the placeholders and the program's parameter list exactly,
            ' because binding is positional.
            With cmd.Parameters
                .Add(param1RegNr)
                .Add(param2merke)
                .Add(param3modellkode)
                .Add(param4modelltekst)
                .Add(param5fargekodeutv)
                .Add(param6fargeutv)
                .Add(param7fargekodeinv)
                .Add(param8fargeinnv)
                .Add(param9utstyr)
                .Add(param10aarsmodell)
                .Add(param11vekt)
                .Add(param12fregdato)
                .Add(param13sregdato)
                .Add(param14lagersted)
                .Add(param15ankommetdato)
                .Add(param16reservertselger)
                .Add(param17reservertdato)
                .Add(param18kmstand)
                .Add(param19kmdato)
                .Add(param20forventetpris)
                .Add(param21teknmodellkode)
                .Add(param22chassisnr)
                .Add(param23interntnr)
                .Add(param24produksjonsdato)
                .Add(param25bilkode)
                .Add(param26biltype)
                .Add(param27klasskode)
                .Add(param28beregnetkm)
                .Add(param29servavtalekode)
                .Add(param30servavtaledato)
                .Add(param31typegodkjennelse)
                .Add(param32motorvolum)
                .Add(param33dekkdimensjon)
                .Add(param34girkasse)
                .Add(param35drivhjul)
                .Add(param36eierskundenr)
                ' Added just before returkode, so returkode stays last in both layouts.
                If CLng(SystemSettings.i5_wg_version) >= 1611 Then
                    .Add(param36nokkelnr)
                End If
                .Add(param37returkode)
            End With

            cmd.ExecuteNonQuery()

            ' Success path. Every property is replaced from the outputs, and unparsable numbers
            ' become 0 through TryParse.
            If param37returkode.Value = "00" Then

                Me.RegNr = param1RegNr.Value.ToString.Trim
                Me.Brand = param2merke.Value.ToString.Trim
                Me.ModelCode = param3modellkode.Value.ToString.Trim
                Me.ModelDesc = param4modelltekst.Value.ToString.Trim
                Me.ColorCodeExt = param5fargekodeutv.Value.ToString.Trim
                Me.ColorExt = param6fargeutv.Value.ToString.Trim
                Me.ColorCodeInt = param7fargekodeinv.Value.ToString.Trim
                Me.ColorInt = param8fargeinnv.Value.ToString.Trim
                Me.Equipment = param9utstyr.Value.ToString.Trim
                Dim intParse As Integer = 0
                Integer.TryParse(param10aarsmodell.Value.ToString.Trim, intParse)
                Me.ModelYear = intParse
                Integer.TryParse(param11vekt.Value.ToString.Trim, intParse)
                Me.Weight = intParse
                ' Empty date outputs become DateTime.MinValue, which Save turns back into a single
                ' space. Non-empty text is parsed by Formats.DateFormats.GetDate, and Save uses
                ' GetDateStr for the reverse direction.
                If param12fregdato.Value.ToString.Trim = "" Then
                    Me.FirstRegDate = DateTime.MinValue
                Else
                    Me.FirstRegDate = Formats.DateFormats.GetDate(param12fregdato.Value.ToString.Trim)
                End If
                If param13sregdato.Value.ToString.Trim = "" Then
                    Me.LastRegDate = DateTime.MinValue
                Else
                    Me.LastRegDate = Formats.DateFormats.GetDate(param13sregdato.Value.ToString.Trim)
                End If
                Me.Location = param14lagersted.Value.ToString.Trim
                If param15ankommetdato.Value.ToString.Trim = "" Then
                    Me.ArrivedDate = DateTime.MinValue
                Else
                    Me.ArrivedDate = Formats.DateFormats.GetDate(param15ankommetdato.Value.ToString.Trim)
                End If
                Me.ReservedAgent = param16reservertselger.Value.ToString.Trim
                If param17reservertdato.Value.ToString.Trim = "" Then
                    Me.ReservedAgentDate = DateTime.MinValue
                Else
                    Me.ReservedAgentDate = Formats.DateFormats.GetDate(param17reservertdato.Value.ToString.Trim)
                End If
                intParse = 0
                Integer.TryParse(param18kmstand.Value.ToString.Trim, intParse)
                Me.Km = intParse
                If param19kmdato.Value.ToString.Trim = "" Then
                    Me.Kmdate = DateTime.MinValue
                Else
                    Me.Kmdate = Formats.DateFormats.GetDate(param19kmdato.Value.ToString.Trim)
                End If
                intParse = 0
                Integer.TryParse(param20forventetpris.Value.ToString.Trim, intParse)
                Me.ExpectedPrice = intParse
                Me.TechModelCode = param21teknmodellkode.Value.ToString.Trim
                Me.VIN = param22chassisnr.Value.ToString.Trim
                Me.InternalNumber = param23interntnr.Value.ToString.Trim
                If param24produksjonsdato.Value.ToString.Trim = "" Then
                    Me.ProductionDate = DateTime.MinValue
                Else
                    Me.ProductionDate = Formats.DateFormats.GetDate(param24produksjonsdato.Value.ToString.Trim)
                End If
                Me.CarCode = param25bilkode.Value.ToString.Trim
                Me.CarType = param26biltype.Value.ToString.Trim
                Me.ClassCode = param27klasskode.Value.ToString.Trim
                intParse = 0
                Integer.TryParse(param28beregnetkm.Value.ToString.Trim, intParse)
                Me.CalculatedKm = intParse
                Me.ServiceAppointementCode = param29servavtalekode.Value.ToString.Trim
                If param30servavtaledato.Value.ToString.Trim = "" Then
                    Me.ServiceAppointementDate = DateTime.MinValue
                Else
                    Me.ServiceAppointementDate = Formats.DateFormats.GetDate(param30servavtaledato.Value.ToString.Trim)
                End If
                Me.TypeApproval = param31typegodkjennelse.Value.ToString.Trim
                intParse = 0
                Integer.TryParse(param32motorvolum.Value.ToString.Trim, intParse)
                Me.MotorVolum = intParse
                Me.WheelDimension = param33dekkdimensjon.Value.ToString.Trim
                ' Same mapping as in loadx. Only exact "MANUELL" and "AUT" are recognised, and
                ' anything else becomes the "Ukjent" transmission.
                If param34girkasse.Value.ToString.Trim = "MANUELL" Then
                    Me.Transmission = New CarSettings.Transmission("Manuell", 1, "MANUELL")
                ElseIf param34girkasse.Value.ToString.Trim = "AUT" Then
                    Me.Transmission = New CarSettings.Transmission("Automatisk", 2, "AUT")
                Else
                    Me.Transmission = New CarSettings.Transmission("Ukjent", 0, " ")
                End If
                Me.WheelDrive = param35drivhjul.Value.ToString.Trim
                intParse = 0
                ' Same normalisation as in loadx. For example, "000123" becomes "123" and an empty
                ' owner number becomes "0", which is then passed to Customer.Load.
                Integer.TryParse(param36eierskundenr.Value.ToString.Trim, intParse)
                Me.CustomerId = CStr(intParse)
                ' Below version 1611 this parameter is never sent, so NokkelNr gets the empty
                ' value the parameter was built with.
                Me.NokkelNr = param36nokkelnr.Value.ToString.Trim

                ' Any exception from Customer.Load is swallowed. In that case Customer keeps the
                ' value it had before this call, while a load that completes with a non-"00"
                ' ErrorCode sets Customer to Nothing.
                If skipCustLoad = False Then
                    'Load customer
                    Try
                        Dim cust As New RentaTec.Customer.Customer
                        Call cust.Load(Me.CustomerId, server)
                        If cust.ErrorCode <> "00" Then
                            Me.Customer = Nothing
                        Else
                            Me.Customer = cust
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' Cleared on success, so a Status of "51" left by an earlier failed load does not
                ' survive a later successful one.
                Me.Status = ""
            ElseIf param37returkode.Value.ToString.Trim = "51" Then
                ' The stripped input is stored, so callers can still show which registration
                ' number was asked for while the other properties keep their earlier values.
                Me.RegNr = CarRegnr
                Me.Status = "51"
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Calls dtp230cl for this car's RegNr and an order number with returkode seeded "04". Nothing
    ''' is read back, so the outcome is known only through exceptions.
    ''' </summary>
    Public Sub FjernPkkStatus(ByVal ordernr As String, ByVal server As Iseries.Server)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp230cl(?,?,?)"

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = Me.RegNr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("ordrenr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ordernr

            Dim param3 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            ' This seeded value is the only difference from SetPkkStatus, which calls the same
            ' program with "02".
            param3.Value = "04"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
            End With

            cmd.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>
    ''' Same call as FjernPkkStatus with the returkode seeded "02". The output is not inspected.
    ''' </summary>
    Public Sub SetPkkStatus(ByVal ordernr As String, ByVal server As Iseries.Server)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp230cl(?,?,?)"

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            param1.Value = RegNr

            Dim param2 As New iDB2.iSeries.iDB2Parameter("ordrenr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ordernr

            Dim param3 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = "02"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
            End With

            cmd.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>
    ''' Asks dtp229cl for this car's periodic-control dates and returns them in a new PkkStatus. The
    ''' order number and the kontrollutfort output are sent empty and not read, and the returned
    ''' dates are left untrimmed.
    ''' </summary>
    Public Function GetPkkStatus(ByVal server As Iseries.Server) As PkkStatus
        Dim returnStatus As New PkkStatus
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.Connection = server.Connection
            cmd.CommandText = "call ixneRa.dtp229cl(?,?,?,?,?,?)"

            Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1.Direction = ParameterDirection.InputOutput
            ' A Nothing RegNr is sent as "" rather than Nothing. This is one of the few methods
            ' here that guards against an unloaded car.
            If RegNr IsNot Nothing Then
                param1.Value = RegNr
            Else
                param1.Value = ""
            End If

            Dim param2 As New iDB2.iSeries.iDB2Parameter("ordrenr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2.Direction = ParameterDirection.InputOutput
            param2.Value = ""

            Dim param3 As New iDB2.iSeries.iDB2Parameter("fradato", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3.Direction = ParameterDirection.InputOutput
            param3.Value = ""

            Dim param4 As New iDB2.iSeries.iDB2Parameter("tildato", iDB2.iSeries.iDB2DbType.iDB2Char)
            param4.Direction = ParameterDirection.InputOutput
            param4.Value = ""

            Dim param5 As New iDB2.iSeries.iDB2Parameter("kontrollutfort", iDB2.iSeries.iDB2DbType.iDB2Char)
            param5.Direction = ParameterDirection.InputOutput
            param5.Value = ""

            Dim param6 As New iDB2.iSeries.iDB2Parameter("behkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param6.Direction = ParameterDirection.InputOutput
            param6.Value = "01"

            With cmd.Parameters
                .Add(param1)
                .Add(param2)
                .Add(param3)
                .Add(param4)
                .Add(param5)
                .Add(param6)
            End With

            cmd.ExecuteNonQuery()

            ' fradato goes to LastPkk and tildato to NextPkk, with no Trim and no date parsing.
            returnStatus.LastPkk = param3.Value.ToString
            returnStatus.NextPkk = param4.Value.ToString

            ' With the seed "01", an unchanged field gives InPeriod False. Only a trimmed "00"
            ' gives True.
            If param6.Value.ToString.Trim = "00" Then
                returnStatus.InPeriod = True
            Else
                returnStatus.InPeriod = False
            End If
        End Using
        Return returnStatus
    End Function

    ''' <summary>
    ''' Sends the four customer numbers for a vehicle to dtp238r with returkode "21". The ByRef
    ''' arguments are never assigned, so callers see no change to them and get no return code.
    ''' </summary>
    Public Sub UpdateCustomerRefs(ByRef ownersId As String, ByRef usersId As String, ByRef payersId As String, ByRef leasersId As String, ByVal server As Iseries.Server, Optional ByVal regNr As String = "")
        ' An omitted regNr falls back to this car's RegNr. VB treats Nothing as equal to "", so an
        ' unloaded car also reaches the exception below.
        If regNr = "" Then
            regNr = Me.RegNr
        End If
        If regNr = "" Then
            Throw New Exception("Regnr not defined.")
        End If
        Using cmd As New iDB2.iSeries.iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp238r(?,?,?,?,?,?)"

                Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = regNr

                Dim param2 As New iDB2.iSeries.iDB2Parameter("kundenreier", iDB2.iSeries.iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ownersId

                Dim param3 As New iDB2.iSeries.iDB2Parameter("kundenrbruker", iDB2.iSeries.iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = usersId

                Dim param4 As New iDB2.iSeries.iDB2Parameter("kundenrbetaler", iDB2.iSeries.iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.InputOutput
                param4.Value = payersId

                Dim param5 As New iDB2.iSeries.iDB2Parameter("kundenrleaser", iDB2.iSeries.iDB2DbType.iDB2Char)
                param5.Direction = ParameterDirection.InputOutput
                param5.Value = leasersId

                Dim param6 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
                param6.Direction = ParameterDirection.InputOutput
                ' "21" here and "01" in GetCustomerRefs are the only difference between the two
                ' calls to dtp238r.
                param6.Value = "21"

                .Parameters.Add(param1)
                .Parameters.Add(param2)
                .Parameters.Add(param3)
                .Parameters.Add(param4)
                .Parameters.Add(param5)
                .Parameters.Add(param6)

                .ExecuteNonQuery()
            End With

        End Using
    End Sub

    ''' <summary>
    ''' Reads the owner, user, payer and leaser numbers for a vehicle from dtp238r into the ByRef
    ''' arguments. The same regNr fallback and exception as in UpdateCustomerRefs apply. The return
    ''' code is not checked, so the arguments get whatever the program leaves in the outputs.
    ''' </summary>
    Public Sub GetCustomerRefs(ByRef ownersId As String, ByRef usersId As String, ByRef payersId As String, ByRef leasersId As String, ByVal server As Iseries.Server, Optional ByVal regNr As String = "")
        If regNr = "" Then
            regNr = Me.RegNr
        End If
        If regNr = "" Then
            Throw New Exception("Regnr not defined.")
        End If
        Using cmd As New iDB2.iSeries.iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp238r(?,?,?,?,?,?)"

                Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = regNr

                Dim param2 As New iDB2.iSeries.iDB2Parameter("kundenreier", iDB2.iSeries.iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""

                Dim param3 As New iDB2.iSeries.iDB2Parameter("kundenrbruker", iDB2.iSeries.iDB2DbType.iDB2Char)
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = ""

                Dim param4 As New iDB2.iSeries.iDB2Parameter("kundenrbetaler", iDB2.iSeries.iDB2DbType.iDB2Char)
                param4.Direction = ParameterDirection.InputOutput
                param4.Value = ""

                Dim param5 As New iDB2.iSeries.iDB2Parameter("kundenrleaser", iDB2.iSeries.iDB2DbType.iDB2Char)
                param5.Direction = ParameterDirection.InputOutput
                param5.Value = ""

                Dim param6 As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
                param6.Direction = ParameterDirection.InputOutput
                param6.Value = "01"

                .Parameters.Add(param1)
                .Parameters.Add(param2)
                .Parameters.Add(param3)
                .Parameters.Add(param4)
                .Parameters.Add(param5)
                .Parameters.Add(param6)

                .ExecuteNonQuery()

                ' Trimmed so that the padding of the fixed-length output does not stay in the
                ' customer numbers.
                ownersId = param2.Value.ToString.Trim
                usersId = param3.Value.ToString.Trim
                payersId = param4.Value.ToString.Trim
                leasersId = param5.Value.ToString.Trim
            End With

        End Using
    End Sub

    ''' <summary>
    ''' Writes every property back through dtp207cl with returkode "21", using the same parameter
    ''' layout and version rule as load. Nothing is read back after the call, so neither the return
    ''' code nor any changed output reaches the object. Failures show up only as exceptions.
    ''' </summary>
    Public Sub Save(ByVal server As Iseries.Server)

        Try
            Using cmd As New iDB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                Dim commandString As String = ""
                ' Must follow the same version rule as load and as the conditional Add below, so
                ' the placeholder count matches the parameters added.
                If CLng(SystemSettings.i5_wg_version) < 1611 Then
                    commandString = "call ixneRa.dtp207cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Else
                    commandString = "call ixneRa.dtp207cl(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                End If
                cmd.CommandText = commandString

                Dim param1RegNr As New iDB2.iSeries.iDB2Parameter("regnr", RegNr)
                param1RegNr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param1RegNr.Direction = ParameterDirection.InputOutput
                param1RegNr.Value = RegNr

                Dim param2merke As New iDB2.iSeries.iDB2Parameter("merke", "")
                param2merke.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param2merke.Direction = ParameterDirection.InputOutput
                param2merke.Value = Brand

                Dim param3modellkode As New iDB2.iSeries.iDB2Parameter("modellkode", "")
                param3modellkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param3modellkode.Direction = ParameterDirection.InputOutput
                param3modellkode.Value = ModelCode

                Dim param4modelltekst As New iDB2.iSeries.iDB2Parameter("modelltekst", "")
                param4modelltekst.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param4modelltekst.Direction = ParameterDirection.InputOutput
                param4modelltekst.Value = ModelDesc

                Dim param5fargekodeutv As New iDB2.iSeries.iDB2Parameter("fargekodeutv", "")
                param5fargekodeutv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param5fargekodeutv.Direction = ParameterDirection.InputOutput
                param5fargekodeutv.Value = ColorCodeExt

                Dim param6fargeutv As New iDB2.iSeries.iDB2Parameter("fargeutv", "")
                param6fargeutv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param6fargeutv.Direction = ParameterDirection.InputOutput
                param6fargeutv.Value = ColorExt

                Dim param7fargekodeinv As New iDB2.iSeries.iDB2Parameter("fargekodeinv", "")
                param7fargekodeinv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param7fargekodeinv.Direction = ParameterDirection.InputOutput
                param7fargekodeinv.Value = ColorCodeInt

                Dim param8fargeinnv As New iDB2.iSeries.iDB2Parameter("fargeinnv", "")
                param8fargeinnv.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param8fargeinnv.Direction = ParameterDirection.InputOutput
                param8fargeinnv.Value = ColorInt

                Dim param9utstyr As New iDB2.iSeries.iDB2Parameter("utstyr", "")
                param9utstyr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param9utstyr.Direction = ParameterDirection.InputOutput
                param9utstyr.Value = Equipment

                Dim param10aarsmodell As New iDB2.iSeries.iDB2Parameter("aarsmodell", "")
                param10aarsmodell.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param10aarsmodell.Direction = ParameterDirection.InputOutput
                ' Integer properties go into Char parameters. A value of 0, from an unparsable
                ' field on load, is sent as "0" and not as blank.
                param10aarsmodell.Value = ModelYear

                Dim param11vekt As New iDB2.iSeries.iDB2Parameter("vekt", "")
                param11vekt.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param11vekt.Direction = ParameterDirection.InputOutput
                param11vekt.Value = Weight

                Dim param12fregdato As New iDB2.iSeries.iDB2Parameter("fregdato", "")
                param12fregdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param12fregdato.Direction = ParameterDirection.InputOutput
                ' DateTime.MinValue, the "no date" value set by load and the field default, is
                ' sent as a single space. Any other date is formatted by
                ' Formats.DateFormats.GetDateStr.
                If FirstRegDate <> DateTime.MinValue Then
                    param12fregdato.Value = Formats.DateFormats.GetDateStr(FirstRegDate)
                Else
                    param12fregdato.Value = " "
                End If

                Dim param13sregdato As New iDB2.iSeries.iDB2Parameter("sregdato", "")
                param13sregdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param13sregdato.Direction = ParameterDirection.InputOutput
                If LastRegDate <> DateTime.MinValue Then
                    param13sregdato.Value = Formats.DateFormats.GetDateStr(LastRegDate)
                Else
                    param13sregdato.Value = " "
                End If

                Dim param14lagersted As New iDB2.iSeries.iDB2Parameter("lagersted", "")
                param14lagersted.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param14lagersted.Direction = ParameterDirection.InputOutput
                param14lagersted.Value = Location

                Dim param15ankommetdato As New iDB2.iSeries.iDB2Parameter("ankommetdato", "")
                param15ankommetdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param15ankommetdato.Direction = ParameterDirection.InputOutput
                If ArrivedDate <> DateTime.MinValue Then
                    param15ankommetdato.Value = Formats.DateFormats.GetDateStr(ArrivedDate)
                Else
                    param15ankommetdato.Value = " "
                End If

                Dim param16reservertselger As New iDB2.iSeries.iDB2Parameter("reservertselger", "")
                param16reservertselger.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param16reservertselger.Direction = ParameterDirection.InputOutput
                param16reservertselger.Value = ReservedAgent

                Dim param17reservertdato As New iDB2.iSeries.iDB2Parameter("reservertdato", "")
                param17reservertdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param17reservertdato.Direction = ParameterDirection.InputOutput
                If ReservedAgentDate <> DateTime.MinValue Then
                    param17reservertdato.Value = Formats.DateFormats.GetDateStr(ReservedAgentDate)
                Else
                    param17reservertdato.Value = " "
                End If

                Dim param18kmstand As New iDB2.iSeries.iDB2Parameter("kmstand", "")
                param18kmstand.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param18kmstand.Direction = ParameterDirection.InputOutput
                param18kmstand.Value = Km

                Dim param19kmdato As New iDB2.iSeries.iDB2Parameter("kmdato", "")
                param19kmdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param19kmdato.Direction = ParameterDirection.InputOutput
                If Kmdate <> DateTime.MinValue Then
                    param19kmdato.Value = Formats.DateFormats.GetDateStr(Kmdate)
                Else
                    param19kmdato.Value = " "
                End If

                Dim param20forventetpris As New iDB2.iSeries.iDB2Parameter("forventetpris", "")
                param20forventetpris.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param20forventetpris.Direction = ParameterDirection.InputOutput
                param20forventetpris.Value = ExpectedPrice

                Dim param21teknmodellkode As New iDB2.iSeries.iDB2Parameter("teknmodellkode", "")
                param21teknmodellkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param21teknmodellkode.Direction = ParameterDirection.InputOutput
                param21teknmodellkode.Value = TechModelCode

                Dim param22chassisnr As New iDB2.iSeries.iDB2Parameter("chassisnr", "")
                param22chassisnr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param22chassisnr.Direction = ParameterDirection.InputOutput
                param22chassisnr.Value = VIN

                Dim param23interntnr As New iDB2.iSeries.iDB2Parameter("interntnr", "")
                param23interntnr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param23interntnr.Direction = ParameterDirection.InputOutput
                param23interntnr.Value = InternalNumber

                Dim param24produksjonsdato As New iDB2.iSeries.iDB2Parameter("produksjonsdato", "")
                param24produksjonsdato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param24produksjonsdato.Direction = ParameterDirection.InputOutput
                ' The production date is always sent empty, whatever ProductionDate holds.
                param24produksjonsdato.Value = ""

                Dim param25bilkode As New iDB2.iSeries.iDB2Parameter("bilkode", "")
                param25bilkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param25bilkode.Direction = ParameterDirection.InputOutput
                param25bilkode.Value = CarCode

                Dim param26biltype As New iDB2.iSeries.iDB2Parameter("biltype", "")
                param26biltype.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param26biltype.Direction = ParameterDirection.InputOutput
                param26biltype.Value = CarType

                Dim param27klasskode As New iDB2.iSeries.iDB2Parameter("klasskode", "")
                param27klasskode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param27klasskode.Direction = ParameterDirection.InputOutput
                param27klasskode.Value = ClassCode

                Dim param28beregnetkm As New iDB2.iSeries.iDB2Parameter("beregnetkm", "")
                param28beregnetkm.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param28beregnetkm.Direction = ParameterDirection.InputOutput
                param28beregnetkm.Value = CalculatedKm

                Dim param29servavtalekode As New iDB2.iSeries.iDB2Parameter("servavtalekode", "")
                param29servavtalekode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param29servavtalekode.Direction = ParameterDirection.InputOutput
                param29servavtalekode.Value = ServiceAppointementCode

                Dim param30servavtaledato As New iDB2.iSeries.iDB2Parameter("servavtaledato", "")
                param30servavtaledato.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param30servavtaledato.Direction = ParameterDirection.InputOutput
                If ServiceAppointementDate <> DateTime.MinValue Then
                    param30servavtaledato.Value = Formats.DateFormats.GetDateStr(ServiceAppointementDate)
                Else
                    param30servavtaledato.Value = " "
                End If

                Dim param31typegodkjennelse As New iDB2.iSeries.iDB2Parameter("typegodkjennelse", "")
                param31typegodkjennelse.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param31typegodkjennelse.Direction = ParameterDirection.InputOutput
                param31typegodkjennelse.Value = TypeApproval

                Dim param32motorvolum As New iDB2.iSeries.iDB2Parameter("motorvolum", "")
                param32motorvolum.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param32motorvolum.Direction = ParameterDirection.InputOutput
                param32motorvolum.Value = MotorVolum

                Dim param33dekkdimensjon As New iDB2.iSeries.iDB2Parameter("dekkdimensjon", "")
                param33dekkdimensjon.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param33dekkdimensjon.Direction = ParameterDirection.InputOutput
                param33dekkdimensjon.Value = WheelDimension

                Dim param34girkasse As New iDB2.iSeries.iDB2Parameter("girkasse", "")
                param34girkasse.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param34girkasse.Direction = ParameterDirection.InputOutput
                ' Sends the transmission's AppCode. A Car that was never loaded has Nothing here
                ' and sends a single space.
                If Me.Transmission Is Nothing Then
                    param34girkasse.Value = " "
                Else
                    param34girkasse.Value = Me.Transmission.AppCode
                End If

                Dim param35drivhjul As New iDB2.iSeries.iDB2Parameter("drivhjul", "")
                param35drivhjul.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param35drivhjul.Direction = ParameterDirection.InputOutput
                ' WheelDrive starts as "", so this branch is taken only if a caller assigned
                ' Nothing. The value is sent trimmed.
                If Me.WheelDrive Is Nothing Then
                    param35drivhjul.Value = " "
                Else
                    param35drivhjul.Value = Me.WheelDrive.ToString.Trim
                End If

                Dim param36eierskundenr As New iDB2.iSeries.iDB2Parameter("eierskundenr", "")
                param36eierskundenr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param36eierskundenr.Direction = ParameterDirection.InputOutput
                param36eierskundenr.Value = CustomerId

                Dim param36nokkelNr As New iDB2.iSeries.iDB2Parameter("nokkelnr", "")
                param36nokkelNr.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param36nokkelNr.Direction = ParameterDirection.InputOutput
                ' Set on every save but only sent from version 1611, through the conditional Add
                ' below.
                param36nokkelNr.Value = NokkelNr

                ' This seeded code is what separates a save from load's call to the same program,
                ' which seeds "01".
                Dim param37returkode As New iDB2.iSeries.iDB2Parameter("returkode", "21")
                param37returkode.iDB2DbType = iDB2.iSeries.iDB2DbType.iDB2Char
                param37returkode.Direction = ParameterDirection.InputOutput

                With cmd.Parameters
                    .Add(param1RegNr)
                    .Add(param2merke)
                    .Add(param3modellkode)
                    .Add(param4modelltekst)
                    .Add(param5fargekodeutv)
                    .Add(param6fargeutv)
                    .Add(param7fargekodeinv)
                    .Add(param8fargeinnv)
                    .Add(param9utstyr)
                    .Add(param10aarsmodell)
                    .Add(param11vekt)
                    .Add(param12fregdato)
                    .Add(param13sregdato)
                    .Add(param14lagersted)
                    .Add(param15ankommetdato)
                    .Add(param16reservertselger)
                    .Add(param17reservertdato)
                    .Add(param18kmstand)
                    .Add(param19kmdato)
                    .Add(param20forventetpris)
                    .Add(param21teknmodellkode)
                    .Add(param22chassisnr)
                    .Add(param23interntnr)
                    .Add(param24produksjonsdato)
                    .Add(param25bilkode)
                    .Add(param26biltype)
                    .Add(param27klasskode)
                    .Add(param28beregnetkm)
                    .Add(param29servavtalekode)
                    .Add(param30servavtaledato)
                    .Add(param31typegodkjennelse)
                    .Add(param32motorvolum)
                    .Add(param33dekkdimensjon)
                    .Add(param34girkasse)
                    .Add(param35drivhjul)
                    .Add(param36eierskundenr)
                    If CLng(SystemSettings.i5_wg_version) >= 1611 Then
                        .Add(param36nokkelNr)
                    End If
                    .Add(param37returkode)
                End With

                ' The command is executed for its side effect only. The outputs, including
                ' returkode, are not examined.
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds a free-text remark to this car through dtp253cl with returkode "22" and an empty
    ''' customer number. It returns a Remark built from the InputOutput values as the program left
    ''' them, including the sequence number it assigns. The return code is not checked, so a failed
    ''' call still returns a Remark.
    ''' </summary>
    Public Function AddRemark(ByVal remarktext As String, ByVal displaycode As String, ByVal server As Iseries.Server) As RentaTec.Remarks.Remark
        Dim returnremark As New RentaTec.Remarks.Remark
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp253cl(?,?,?,?,?,?)"
            cmd.Connection = server.Connection

            Dim param1regnr As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1regnr.Direction = ParameterDirection.InputOutput
            param1regnr.Value = Me.RegNr

            Dim param2kundenr As New iDB2.iSeries.iDB2Parameter("kundenr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2kundenr.Direction = ParameterDirection.InputOutput
            ' Left empty because the remark belongs to the vehicle and not to a customer.
            param2kundenr.Value = ""

            Dim param3tekst As New iDB2.iSeries.iDB2Parameter("tekst", iDB2.iSeries.iDB2DbType.iDB2Char)
            param3tekst.Direction = ParameterDirection.InputOutput
            param3tekst.Value = remarktext

            Dim param4kunpaordre As New iDB2.iSeries.iDB2Parameter("kunpaordre", iDB2.iSeries.iDB2DbType.iDB2Char)
            param4kunpaordre.Direction = ParameterDirection.InputOutput
            param4kunpaordre.Value = displaycode

            Dim param5sekvens As New iDB2.iSeries.iDB2Parameter("sekvens", iDB2.iSeries.iDB2DbType.iDB2Char)
            param5sekvens.Direction = ParameterDirection.InputOutput
            param5sekvens.Value = ""

            Dim param6returkode As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param6returkode.Direction = ParameterDirection.InputOutput
            param6returkode.Value = "22"

            With cmd.Parameters
                .Add(param1regnr)
                .Add(param2kundenr)
                .Add(param3tekst)
                .Add(param4kunpaordre)
                .Add(param5sekvens)
                .Add(param6returkode)
            End With

            cmd.ExecuteNonQuery()

            returnremark.CustomerID = param2kundenr.Value.ToString.Trim
            returnremark.Regnr = param1regnr.Value.ToString.Trim
            returnremark.Sequence = param5sekvens.Value.ToString.Trim
            returnremark.Text = param3tekst.Value.ToString.Trim
            returnremark.Displaycode = param4kunpaordre.Value.ToString.Trim

        End Using
        Return returnremark
    End Function

    ''' <summary>
    ''' Lists the remarks for this car's RegNr from the dtp050r result set, one Remark per row. No
    ''' rows gives an empty list.
    ''' </summary>
    Public Function GetRemarks(ByVal server As Iseries.Server) As List(Of RentaTec.Remarks.Remark)
        Dim returnRemarksList As New List(Of RentaTec.Remarks.Remark)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp050r(?,?)"
            cmd.Connection = server.Connection

            Dim param1regnr As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1regnr.Direction = ParameterDirection.InputOutput
            param1regnr.Value = Me.RegNr

            Dim param2kundenr As New iDB2.iSeries.iDB2Parameter("kundenr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2kundenr.Direction = ParameterDirection.InputOutput
            param2kundenr.Value = ""

            cmd.Parameters.Add(param1regnr)
            cmd.Parameters.Add(param2kundenr)

            ' Columns are read by position: registration, customer, sequence, display code and
            ' text. Their order must match the program's result set.
            Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
            While reader.Read
                Dim remark As New RentaTec.Remarks.Remark
                With remark
                    .Regnr = reader(0).ToString.Trim
                    .CustomerID = reader(1).ToString.Trim
                    .Sequence = reader(2).ToString.Trim
                    .Displaycode = reader(3).ToString.Trim
                    .Text = reader(4).ToString.Trim
                End With
                returnRemarksList.Add(remark)
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return returnRemarksList
    End Function

    ''' <summary>
    ''' Reads this car's history from dtp048r into VehicleHistoryLine objects, keeping every column
    ''' as trimmed text. RegNr must be set, because Trim is called on it.
    ''' </summary>
    Public Function ShowHistory(ByVal server As Iseries.Server) As List(Of VehicleHistoryLine)
        Dim returnHistoryList As New List(Of VehicleHistoryLine)
        Using cmd As New iDB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp048r(?,?)"
            cmd.Connection = server.Connection

            Dim param1regnr As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
            param1regnr.Direction = ParameterDirection.InputOutput
            ' RegNr is trimmed here, while Bilhistorikk and BilhistorikkVedlikehold pass the
            ' registration number as given.
            param1regnr.Value = Me.RegNr.Trim

            Dim param2retkode As New iDB2.iSeries.iDB2Parameter("returkode", iDB2.iSeries.iDB2DbType.iDB2Char)
            param2retkode.Direction = ParameterDirection.InputOutput
            param2retkode.Value = "01"

            cmd.Parameters.Add(param1regnr)
            cmd.Parameters.Add(param2retkode)

            Dim reader As iDB2.iSeries.iDB2DataReader = cmd.ExecuteReader()
            While reader.Read
                Dim historyRow As New VehicleHistoryLine
                With historyRow
                    .Textcode = reader(0).ToString.Trim
                    .DateHistory = reader(1).ToString.Trim
                    .Referanse = reader(2).ToString.Trim
                    .Sum = reader(3).ToString.Trim
                    .Taxcode = reader(4).ToString.Trim
                    .Sellernr = reader(5).ToString.Trim
                    .Sellername = reader(6).ToString.Trim
                End With
                returnHistoryList.Add(historyRow)
            End While
            reader.Close()
            reader = Nothing
        End Using
        Return returnHistoryList
    End Function

    ''' <summary>
    ''' Reads this car's invoices from dtp033r and groups them. A row whose column 8 trims to "P"
    ''' starts a new CarInvoice, and every following row adds its text column to that invoice's
    ''' BLBList. For example, rows P, X, X, P, X give two invoices with two and one extra text
    ''' lines.
    ''' </summary>
    Public Function GetInvoices(ByVal server As Iseries.Server) As List(Of CarInvoice)
        Dim invoicelist As New List(Of CarInvoice)
        Using cmd As New iDB2.iSeries.iDB2Command
            With cmd
                .Connection = server.Connection
                .CommandText = "call ixneRa.dtp033r(?,?)"

                Dim param1 As New iDB2.iSeries.iDB2Parameter("regnr", iDB2.iSeries.iDB2DbType.iDB2Char)
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = Me.RegNr.Trim

                Dim param2 As New iDB2.iSeries.iDB2Parameter("kode", iDB2.iSeries.iDB2DbType.iDB2Char)
                param2.Direction = ParameterDirection.InputOutput
                ' Sent as the single character "1". The other programs in this class get
                ' two-character codes.
                param2.Value = "1"

                .Parameters.Add(param1)
                .Parameters.Add(param2)

                Dim reader As iDB2.iSeries.iDB2DataReader = .ExecuteReader
                ' Index of the last invoice added. It starts at -1, so the result set must begin
                ' with a "P" row, or invoicelist(-1) throws ArgumentOutOfRangeException.
                Dim counter As Integer = -1
                Dim skipContent As Boolean = False
                While reader.Read
                    ' The comparison is exact and case-sensitive after Trim, so "p" counts as a
                    ' continuation row.
                    If reader(8).ToString.Trim = "P" Then
                        skipContent = False
                        counter += 1
                    Else
                        skipContent = True
                    End If

                    If skipContent = False Then
                        Dim invoice As New CarInvoice
                        With invoice
                            .Invoicedate = reader(0).ToString.Trim
                            .Invoicenr = reader(1).ToString.Trim
                            .Km = reader(2).ToString.Trim
                            .Invoicetype = reader(3).ToString.Trim
                            .Invoicesum = reader(4).ToString.Trim
                            .Invoicelayout = reader(5).ToString.Trim
                            .Ordernr = reader(6).ToString.Trim
                            .Text = reader(7).ToString.Trim
                        End With
                        invoicelist.Add(invoice)
                        skipContent = True
                    Else
                        ' Continuation rows contribute only column 7. Their other columns are not
                        ' read.
                        Dim text As String = reader(7).ToString.Trim
                        invoicelist(counter).BLBList.Add(text)
                    End If
                End While
                reader.Close()
                reader = Nothing
            End With
        End Using
        Return invoicelist
    End Function

End Class
