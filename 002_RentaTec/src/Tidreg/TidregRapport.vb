' Wraps stored procedures in the ixneRa library for a set of time registration reports, each
' nested class holding one report's selection type and its two calls. HentInnmelding sends empty
' selections with returkode "01", runs ExecuteNonQuery and copies the InputOutput parameter values
' back into an InnmeldteValg. HentRapport sends the caller's strings in the same positional order
' with returkode "06" and returns the first column of each result row. Every call runs on
' server.Connection, which no method here opens or closes. The two InnmeldteSalgskanaler classes
' read and change the same dtis001 table, found through SystemSettings.Sql_Tidr_Lib.
Imports RentaTec.Iseries
Namespace Tidreg
''' <summary>
''' Rapporter for tidregistrering.
''' </summary>
Public Class TidregRapport
    ''' <summary>
    ''' Each report class pairs HentInnmelding, which reads the selections stored for the report,
    ''' with HentRapport, which runs it. Both methods call the same stored procedure in ixneRa.
    ''' </summary>
    Public Class PeriodiskDriftskontroll
        ''' <summary>
        ''' Holds the five selection values in the order dtp408r takes them and HentRapport accepts
        ''' them, so a caller can pass FraDato, TilDato, FraAvdeling, TilAvdeling and TimeFormatkode
        ''' straight through.
        ''' </summary>
        Public Class InnmeldteValg
            Private _fradato As String
            Public Property FraDato() As String
                Get
                    FraDato = _fradato
                End Get
                Set(ByVal value As String)
                    _fradato = value
                End Set
            End Property
            Private _tildato As String
            Public Property TilDato() As String
                Get
                    TilDato = _tildato
                End Get
                Set(ByVal value As String)
                    _tildato = value
                End Set
            End Property
            Private _fraavdeling As String
            Public Property FraAvdeling() As String
                Get
                    FraAvdeling = _fraavdeling
                End Get
                Set(ByVal value As String)
                    _fraavdeling = value
                End Set
            End Property
            Private _tilavdeling As String
            Public Property TilAvdeling() As String
                Get
                    TilAvdeling = _tilavdeling
                End Get
                Set(ByVal value As String)
                    _tilavdeling = value
                End Set
            End Property
            ''' <summary>
            ''' Time format code is carried as an opaque string; nothing in this file reads or
            ''' checks its content.
            ''' </summary>
            Private _timeformatkode As String
            Public Property TimeFormatkode() As String
                Get
                    TimeFormatkode = _timeformatkode
                End Get
                Set(ByVal value As String)
                    _timeformatkode = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Calls dtp408r with every selection empty and reads back what the procedure wrote into
        ''' the InputOutput parameters; no result set is read.
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As PeriodiskDriftskontroll.InnmeldteValg

            Dim retur As PeriodiskDriftskontroll.InnmeldteValg = New PeriodiskDriftskontroll.InnmeldteValg

            ' The Using disposes only the command; the connection belongs to server and stays as
            ' it was, so it must already be open.
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Six markers match the six parameters added below: five selections plus the
                ' return code in the last position.
                cmd.CommandText = "call ixneRa.dtp408r(?,?,?,?,?,?)"
                ' Sent empty; only what dtp408r writes back into this InputOutput parameter
                ' reaches the result.
                Dim fradato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fradato.Direction = ParameterDirection.InputOutput
                fradato.Value = ""

                Dim tildato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tildato.Direction = ParameterDirection.InputOutput
                tildato.Value = ""

                Dim fraavdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("fraavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraavdeling.Direction = ParameterDirection.InputOutput
                fraavdeling.Value = ""

                Dim tilavdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("tilavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilavdeling.Direction = ParameterDirection.InputOutput
                tilavdeling.Value = ""

                Dim timeformatkode As New IBM.Data.DB2.iSeries.iDB2Parameter("timeformatkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                timeformatkode.Direction = ParameterDirection.InputOutput
                timeformatkode.Value = ""

                ' HentRapport calls the same procedure with the same parameter list, so this value
                ' and the use of ExecuteNonQuery instead of ExecuteReader are the only differences
                ' between the two calls.
                Dim retkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retkode.Direction = ParameterDirection.InputOutput
                retkode.Value = "01"

                ' With "?" markers the provider binds parameters by position, so the Add order has
                ' to follow the procedure's parameter list; reordering these lines swaps values
                ' between fields.
                With cmd.Parameters
                    .Add(fradato)
                    .Add(tildato)
                    .Add(fraavdeling)
                    .Add(tilavdeling)
                    .Add(timeformatkode)
                    .Add(retkode)
                End With
                ' Output values can be read from the parameter objects once this returns; the
                ' returned row count is not used.
                cmd.ExecuteNonQuery()
                With retur
                    ' These values are copied without Trim, unlike the other report classes, so
                    ' any blank padding in the CHAR results stays in the properties and in later
                    ' comparisons.
                    .FraDato = fradato.Value.ToString
                    .TilDato = tildato.Value.ToString
                    .FraAvdeling = fraavdeling.Value.ToString
                    .TilAvdeling = tilavdeling.Value.ToString
                    .TimeFormatkode = timeformatkode.Value.ToString
                End With
            End Using

            Return retur

        End Function
        ''' <summary>
        ''' Runs the report with the caller's selections and returns one string per result row;
        ''' server comes last here, while Bonusberegning and Faktureringsoversikt take it first.
        ''' </summary>
        Public Shared Function HentRapport(ByVal fradato As String, ByVal tildato As String, ByVal fraavdeling As String, ByVal tilavdeling As String, ByVal timeformatkode As String, ByVal server As Iseries.Server) As List(Of String)

            Dim retur As List(Of String) = New List(Of String)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp408r(?,?,?,?,?,?)"

                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                ' Caller values go in unchanged; nothing is trimmed or padded before binding.
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim prmFraAvdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("fraavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraAvdeling.Direction = ParameterDirection.InputOutput
                prmFraAvdeling.Value = fraavdeling

                Dim prmTilAvdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("tilavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilAvdeling.Direction = ParameterDirection.InputOutput
                prmTilAvdeling.Value = tilavdeling

                Dim prmTimeFormatKode As New IBM.Data.DB2.iSeries.iDB2Parameter("timeformatkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTimeFormatKode.Direction = ParameterDirection.InputOutput
                prmTimeFormatKode.Value = timeformatkode

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' The value that marks this call as a report run rather than a selection read, as
                ' in HentInnmelding.
                retKode.Value = "06"

                With cmd.Parameters
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(prmFraAvdeling)
                    .Add(prmTilAvdeling)
                    .Add(prmTimeFormatKode)
                    .Add(retKode)
                End With

                ' The report comes back as a result set, not through the output parameters, whose
                ' values this method never reads.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' Only column 0 is kept, with no Trim, so each row's leading and trailing
                    ' blanks survive; a procedure that returns no rows gives an empty list, not
                    ' Nothing.
                    retur.Add(reader.Item(0).ToString)
                End While
                ' The reader is closed before the Using disposes the command that created it.
                reader.Close()
                reader = Nothing

            End Using

            Return retur

        End Function
    End Class
    ''' <summary>
    ''' Same pattern as PeriodiskDriftskontroll against dtp409r, with one order number and a date
    ''' range as the only selections.
    ''' </summary>
    Public Class Arbeidsordrestatistikk
        ''' <summary>
        ''' Holds the three selections in the order dtp409r and HentRapport use them.
        ''' </summary>
        Public Class InnmeldteValg
            Private _ordrenr As String
            Public Property Ordrenr() As String
                Get
                    Ordrenr = _ordrenr
                End Get
                Set(ByVal value As String)
                    _ordrenr = value
                End Set
            End Property
            Private _fradato As String
            Public Property FraDato() As String
                Get
                    FraDato = _fradato
                End Get
                Set(ByVal value As String)
                    _fradato = value
                End Set
            End Property
            Private _tildato As String
            Public Property TilDato() As String
                Get
                    TilDato = _tildato
                End Get
                Set(ByVal value As String)
                    _tildato = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Reads the stored selections for dtp409r by sending them empty with return code "01".
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As Arbeidsordrestatistikk.InnmeldteValg
            Dim retur As Arbeidsordrestatistikk.InnmeldteValg = New Arbeidsordrestatistikk.InnmeldteValg

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Four markers: order number, from date, to date and return code.
                cmd.CommandText = "call ixneRa.dtp409r(?,?,?,?)"
                Dim ordrenr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordrenr.Direction = ParameterDirection.InputOutput
                ' Sent empty; the procedure's output replaces it after the call.
                ordrenr.Value = ""

                Dim fradato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fradato.Direction = ParameterDirection.InputOutput
                fradato.Value = ""

                Dim tildato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tildato.Direction = ParameterDirection.InputOutput
                tildato.Value = ""

                Dim retkode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retkode.Direction = ParameterDirection.InputOutput
                ' Return code goes last, matching the final marker.
                retkode.Value = "01"

                With cmd.Parameters
                    .Add(ordrenr)
                    .Add(fradato)
                    .Add(tildato)
                    .Add(retkode)
                End With
                ' Runs without a result set; the values below come from the InputOutput
                ' parameters.
                cmd.ExecuteNonQuery()
                With retur
                    ' Trim strips the CHAR padding, so a blank stored selection comes back as an
                    ' empty string.
                    .Ordrenr = ordrenr.Value.ToString.Trim
                    .FraDato = fradato.Value.ToString.Trim
                    .TilDato = tildato.Value.ToString.Trim
                End With
            End Using
            Return retur
        End Function
        ''' <summary>
        ''' Argument order is order number, from date, to date, then server, matching the Add order
        ''' below except for server.
        ''' </summary>
        Public Shared Function HentRapport(ByVal ordrenr As String, ByVal fradato As String, ByVal tildato As String, ByVal server As Iseries.Server) As List(Of String)
            Dim retur As List(Of String) = New List(Of String)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command

                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp409r(?,?,?,?)"
                Dim ordNr As New IBM.Data.DB2.iSeries.iDB2Parameter("ordrenr", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                ordNr.Direction = ParameterDirection.InputOutput
                ' The order number is passed as given; it is neither checked nor trimmed here.
                ordNr.Value = ordrenr

                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Same "06" that the other HentRapport methods send.
                retKode.Value = "06"

                With cmd.Parameters
                    .Add(ordNr)
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(retKode)
                End With

                ' Each row of the procedure's result set becomes one list entry.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' First column only, untrimmed, in the order the reader returns rows.
                    retur.Add(reader.Item(0).ToString)
                End While
                reader.Close()
                reader = Nothing

            End Using

            ' An empty list means the procedure returned no rows for these selections.
            Return retur

        End Function
    End Class
    ''' <summary>
    ''' Mirrors PeriodiskDriftskontroll against dtp410r, with an employee range in place of the
    ''' department range, and it trims the values it reads back.
    ''' </summary>
    Public Class Ansattstatistikk
        ''' <summary>
        ''' Five selections in dtp410r's order: date range, employee range and time format code.
        ''' </summary>
        Public Class InnmeldteValg
            Private _fradato As String
            Public Property FraDato() As String
                Get
                    FraDato = _fradato
                End Get
                Set(ByVal value As String)
                    _fradato = value
                End Set
            End Property
            Private _tildato As String
            Public Property TilDato() As String
                Get
                    TilDato = _tildato
                End Get
                Set(ByVal value As String)
                    _tildato = value
                End Set
            End Property
            Private _fransatt As String
            Public Property FraAnsatt() As String
                Get
                    FraAnsatt = _fransatt
                End Get
                Set(ByVal value As String)
                    _fransatt = value
                End Set
            End Property
            Private _tilansatt As String
            Public Property TilAnsatt() As String
                Get
                    TilAnsatt = _tilansatt
                End Get
                Set(ByVal value As String)
                    _tilansatt = value
                End Set
            End Property
            Private _timeformatkode As String
            Public Property TimeFormatkode() As String
                Get
                    TimeFormatkode = _timeformatkode
                End Get
                Set(ByVal value As String)
                    _timeformatkode = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Sends all five selections empty with return code "01" and copies the trimmed outputs
        ''' into a new InnmeldteValg.
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As Ansattstatistikk.InnmeldteValg
            Dim retur As Ansattstatistikk.InnmeldteValg = New Ansattstatistikk.InnmeldteValg
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Six markers: five selections plus the return code.
                cmd.CommandText = "call ixneRa.dtp410r(?,?,?,?,?,?)"
                Dim fraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraDato.Direction = ParameterDirection.InputOutput
                fraDato.Value = ""

                Dim tilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilDato.Direction = ParameterDirection.InputOutput
                tilDato.Value = ""

                ' Employee range goes third and fourth, after the dates, in both calls to this
                ' procedure.
                Dim fraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fraansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraAnsatt.Direction = ParameterDirection.InputOutput
                fraAnsatt.Value = ""

                Dim tilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("tilansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilAnsatt.Direction = ParameterDirection.InputOutput
                tilAnsatt.Value = ""

                Dim timeFormatKode As New IBM.Data.DB2.iSeries.iDB2Parameter("timeformatkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                timeFormatKode.Direction = ParameterDirection.InputOutput
                timeFormatKode.Value = ""

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Last parameter, as the sixth marker requires.
                retKode.Value = "01"

                With cmd.Parameters
                    .Add(fraDato)
                    .Add(tilDato)
                    .Add(fraAnsatt)
                    .Add(tilAnsatt)
                    .Add(timeFormatKode)
                    .Add(retKode)
                End With
                ' No rows are read; output parameters carry the result.
                cmd.ExecuteNonQuery()
                With retur
                    ' Trim removes the CHAR padding from each returned value before storing it.
                    .FraDato = fraDato.Value.ToString.Trim
                    .TilDato = tilDato.Value.ToString.Trim
                    .FraAnsatt = fraAnsatt.Value.ToString.Trim
                    .TilAnsatt = tilAnsatt.Value.ToString.Trim
                    .TimeFormatkode = timeFormatKode.Value.ToString.Trim
                End With
            End Using
            Return retur
        End Function
        ''' <summary>
        ''' Arguments follow the procedure's parameter order, with server last.
        ''' </summary>
        Public Shared Function HentRapport(ByVal fradato As String, ByVal tildato As String, ByVal fraansatt As String, ByVal tilansatt As String, ByVal timeformatkode As String, ByVal server As Iseries.Server) As List(Of String)
            Dim retur As List(Of String) = New List(Of String)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp410r(?,?,?,?,?,?)"

                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim prmFraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fraansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraAnsatt.Direction = ParameterDirection.InputOutput
                ' Passed through untouched, so the caller decides the format the procedure sees.
                prmFraAnsatt.Value = fraansatt

                Dim prmTilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("tilansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilAnsatt.Direction = ParameterDirection.InputOutput
                prmTilAnsatt.Value = tilansatt

                Dim prmTimeFormatKode As New IBM.Data.DB2.iSeries.iDB2Parameter("timeformatkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTimeFormatKode.Direction = ParameterDirection.InputOutput
                prmTimeFormatKode.Value = timeformatkode

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Same "06" as the other report runs.
                retKode.Value = "06"

                With cmd.Parameters
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(prmFraAnsatt)
                    .Add(prmTilAnsatt)
                    .Add(prmTimeFormatKode)
                    .Add(retKode)
                End With

                ' Rows are read in the order the procedure returns them.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' No Trim here, so row text keeps its spacing.
                    retur.Add(reader.Item(0).ToString)
                End While
                reader.Close()
                reader = Nothing

            End Using

            ' Empty when the procedure returned no rows.
            Return retur

        End Function
    End Class
    ''' <summary>
    ''' Calls dtp414r with seven parameters and adds InnmeldteSalgskanaler for the dtis001 table and
    ''' the sales channel procedure.
    ''' </summary>
    Public Class Bonusberegning
        ''' <summary>
        ''' Six selections in dtp414r's order: employee range, date range, sales channel choice and
        ''' Excel choice.
        ''' </summary>
        Public Class InnmeldteValg
            Private _fraansatt As String
            Private _tilansatt As String
            Private _fradato As String
            Private _tildato As String
            Private _salgskanalutvelgelse As String
            ''' <summary>
            ''' Carried as a plain string; this file does not interpret its content.
            ''' </summary>
            Private _tilexcel As String
            Public Property FraAnsatt() As String
                Get
                    FraAnsatt = _fraansatt
                End Get
                Set(ByVal value As String)
                    _fraansatt = value
                End Set
            End Property
            Public Property TilAnsatt() As String
                Get
                    TilAnsatt = _tilansatt
                End Get
                Set(ByVal value As String)
                    _tilansatt = value
                End Set
            End Property
            Public Property FraDato() As String
                Get
                    FraDato = _fradato
                End Get
                Set(ByVal value As String)
                    _fradato = value
                End Set
            End Property
            Public Property TilDato() As String
                Get
                    TilDato = _tildato
                End Get
                Set(ByVal value As String)
                    _tildato = value
                End Set
            End Property
            Public Property Salgskanalutvelgelse() As String
                Get
                    Salgskanalutvelgelse = _salgskanalutvelgelse
                End Get
                Set(ByVal value As String)
                    _salgskanalutvelgelse = value
                End Set
            End Property
            Public Property TilExcel() As String
                Get
                    TilExcel = _tilexcel
                End Get
                Set(ByVal value As String)
                    _tilexcel = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Reads the stored selections for dtp414r by sending all six empty with return code "01".
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As Bonusberegning.InnmeldteValg
            Dim retur As Bonusberegning.InnmeldteValg = New Bonusberegning.InnmeldteValg
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Seven markers: six selections plus the return code.
                cmd.CommandText = "call ixneRa.dtp414r(?,?,?,?,?,?,?)"
                ' Parameter names use underscores here, but binding follows position, so the names
                ' do not tie values to procedure fields.
                Dim fraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraAnsatt.Direction = ParameterDirection.InputOutput
                fraAnsatt.Value = ""

                Dim tilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("til_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilAnsatt.Direction = ParameterDirection.InputOutput
                tilAnsatt.Value = ""

                Dim fraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraDato.Direction = ParameterDirection.InputOutput
                fraDato.Value = ""

                Dim tilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("til_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilDato.Direction = ParameterDirection.InputOutput
                tilDato.Value = ""

                Dim salgsKanalUtvelg As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanalutvelg", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                salgsKanalUtvelg.Direction = ParameterDirection.InputOutput
                salgsKanalUtvelg.Value = ""

                Dim exEl As New IBM.Data.DB2.iSeries.iDB2Parameter("tilexcel", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                exEl.Direction = ParameterDirection.InputOutput
                exEl.Value = ""

                ' Named "retur" rather than "returkode" in this class; it is still the seventh and
                ' last parameter.
                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                retKode.Value = "01"

                With cmd.Parameters
                    .Add(fraAnsatt)
                    .Add(tilAnsatt)
                    .Add(fraDato)
                    .Add(tilDato)
                    .Add(salgsKanalUtvelg)
                    .Add(exEl)
                    .Add(retKode)
                End With
                ' No result set is read; outputs come back in the parameters.
                cmd.ExecuteNonQuery()
                With retur
                    .FraAnsatt = fraAnsatt.Value.ToString.Trim
                    .TilAnsatt = tilAnsatt.Value.ToString.Trim
                    .FraDato = fraDato.Value.ToString.Trim
                    .TilDato = tilDato.Value.ToString.Trim
                    .Salgskanalutvelgelse = salgsKanalUtvelg.Value.ToString.Trim
                    ' Trimmed like the other values, so a blank stored choice becomes an empty
                    ' string.
                    .TilExcel = exEl.Value.ToString.Trim
                End With
            End Using
            Return retur
        End Function
        ''' <summary>
        ''' Server is the first argument here, and the employee range comes before the dates, unlike
        ''' the other report classes.
        ''' </summary>
        Public Shared Function HentRapport(ByVal server As Iseries.Server, ByVal fraansatt As String, ByVal tilansatt As String, ByVal fradato As String, ByVal tildato As String, ByVal salgskanalutvelg As String, ByVal tilexcel As String) As List(Of String)
            Dim retur As List(Of String) = New List(Of String)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                cmd.CommandText = "call ixneRa.dtp414r(?,?,?,?,?,?,?)"

                Dim prmFraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraAnsatt.Direction = ParameterDirection.InputOutput
                prmFraAnsatt.Value = fraansatt

                Dim prmTilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("til_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilAnsatt.Direction = ParameterDirection.InputOutput
                prmTilAnsatt.Value = tilansatt

                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("til_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim prmSalgskanalUtvelg As New IBM.Data.DB2.iSeries.iDB2Parameter("salgskanalutvelg", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmSalgskanalUtvelg.Direction = ParameterDirection.InputOutput
                ' The sales channel choice is sent as given.
                prmSalgskanalUtvelg.Value = salgskanalutvelg

                Dim exEl As New IBM.Data.DB2.iSeries.iDB2Parameter("tilexcel", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                exEl.Direction = ParameterDirection.InputOutput
                ' The Excel choice is sent as given; what it changes is decided by the procedure.
                exEl.Value = tilexcel

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("retur", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Same "06" as the other report runs.
                retKode.Value = "06"

                With cmd.Parameters
                    .Add(prmFraAnsatt)
                    .Add(prmTilAnsatt)
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(prmSalgskanalUtvelg)
                    .Add(exEl)
                    .Add(retKode)
                End With

                ' Report rows come from the result set, not from the output parameters.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' Only column 0, untrimmed.
                    retur.Add(reader.Item(0).ToString)
                End While
                reader.Close()
                reader = Nothing
            End Using
            ' Empty list when no rows came back.
            Return retur
        End Function
        ''' <summary>
        ''' Reads and changes the dtis001 table; the identically written class under
        ''' Effektivitetsanalyse works on the same table and procedure, so changes made through one
        ''' are seen through the other.
        ''' </summary>
        Public Class InnmeldteSalgskanaler
            ''' <summary>
            ''' Builds one SalesChannel per row of dtp070r's result set, taking Code from column 0
            ''' and Desc from column 1.
            ''' </summary>
            Public Shared Function HentSalgskanaler(server As Iseries.Server) As List(Of RentaTec.Specs.SalesChannel)
                Dim returListe As List(Of RentaTec.Specs.SalesChannel) = New List(Of RentaTec.Specs.SalesChannel)
                Using kmd As New IBM.Data.DB2.iSeries.iDB2Command
                    kmd.Connection = server.Connection
                    ' Called with no parameters; the rows it returns are read below.
                    kmd.CommandText = "call ixneRa.dtp070r"
                    Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = kmd.ExecuteReader
                    While reader.Read
                        ' A new object per row keeps list entries independent of one another.
                        Dim sk As New RentaTec.Specs.SalesChannel
                        With sk
                            ' Both columns are trimmed, so padded codes and descriptions compare
                            ' as plain text.
                            .Code = reader.Item(0).ToString.Trim
                            .Desc = reader.Item(1).ToString.Trim
                        End With
                        returListe.Add(sk)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                ' Empty when dtp070r returned no rows.
                Return returListe
            End Function
            ''' <summary>
            ''' Returns the first column of every dtis001 row, trimmed, sorted ascending on sskntf.
            ''' </summary>
            Public Shared Function HentSalgskanalListe(server As Iseries.Server) As List(Of String)
                Dim returListe As List(Of String) = New List(Of String)
                ' The library name is read on each call, so a change in SystemSettings moves later
                ' calls to another table.
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    ' select * is read by position below, so column 0 is whichever column the
                    ' table lists first.
                    Dim sql As String = "select * from " & bibliotek & ".dtis001 order by sskntf asc"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = komm.ExecuteReader
                    While reader.Read
                        ' Trim drops the CHAR padding from each value.
                        returListe.Add(reader.Item(0).ToString.Trim)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return returListe
            End Function
            ''' <summary>
            ''' Deletes every dtis001 row whose sskntf equals sk, so all duplicates go at once; no
            ''' match deletes nothing and raises no error in this code.
            ''' </summary>
            Public Shared Sub SlettSalgskanal(ByVal sk As String, server As Iseries.Server)
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    ' The library name is spliced into the text while the channel value is bound
                    ' through the marker.
                    Dim sql As String = "delete from " & bibliotek & ".dtis001 where sskntf=?"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    ' Bound as VarChar, unlike the CHAR parameters used for the procedures.
                    Dim skParm As New IBM.Data.DB2.iSeries.iDB2Parameter("sskntf", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                    ' A Nothing argument is sent as an empty string rather than as a null value.
                    skParm.Value = If(sk, "")
                    komm.Parameters.Add(skParm)
                    ' The affected row count is discarded, so the caller cannot tell from this
                    ' method whether anything was deleted.
                    komm.ExecuteNonQuery()
                End Using
            End Sub
            ''' <summary>
            ''' Inserts one row with only sskntf set; existing rows are not checked first, so a
            ''' duplicate is stored or rejected as the table's own constraints decide.
            ''' </summary>
            Public Shared Sub SettInnSalgskanal(ByVal sk As String, server As Iseries.Server)
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    Dim sql As String = "insert into " & bibliotek & ".dtis001 (sskntf) values (?)"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    Dim skParm As New IBM.Data.DB2.iSeries.iDB2Parameter("sskntf", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                    ' Nothing is sent as an empty string, as in SlettSalgskanal.
                    skParm.Value = If(sk, "")
                    komm.Parameters.Add(skParm)
                    ' Any failure from the insert comes out of this call as an exception; nothing
                    ' here catches it.
                    komm.ExecuteNonQuery()
                End Using
            End Sub
        End Class
    End Class
    ''' <summary>
    ''' Calls dtp415r with nine parameters; it is the only report here that keeps the return code
    ''' from HentInnmelding and sets a longer command timeout for HentRapport.
    ''' </summary>
    Public Class Faktureringsoversikt
        ''' <summary>
        ''' Eight selections in dtp415r's order plus Returkode, which only HentInnmelding fills.
        ''' </summary>
        Public Class InnmeldteValg
            Private _FraDato As String
            Private _TilDato As String
            Private _FraAnsatt As String
            Private _TilAnsatt As String
            Private _SpesifiserPrFaktura As String
            Private _TaMedFaktUTid As String
            Private _VisFordelingTidBelop As String
            Private _TidLinjerFraOrdre As String
            ''' <summary>
            ''' Backs Returkode, which holds the procedure's return code rather than a selection.
            ''' </summary>
            Private _Returkode As String

            Public Property FraDato() As String
                Get
                    FraDato = _FraDato
                End Get
                Set(ByVal value As String)
                    _FraDato = value
                End Set
            End Property

            Public Property TilDato() As String
                Get
                    TilDato = _TilDato
                End Get
                Set(ByVal value As String)
                    _TilDato = value
                End Set
            End Property

            Public Property FraAnsatt() As String
                Get
                    FraAnsatt = _FraAnsatt
                End Get
                Set(ByVal value As String)
                    _FraAnsatt = value
                End Set
            End Property

            Public Property TilAnsatt() As String
                Get
                    TilAnsatt = _TilAnsatt
                End Get
                Set(ByVal value As String)
                    _TilAnsatt = value
                End Set
            End Property

            Public Property SpesifiserPrFaktura() As String
                Get
                    SpesifiserPrFaktura = _SpesifiserPrFaktura
                End Get
                Set(ByVal value As String)
                    _SpesifiserPrFaktura = value
                End Set
            End Property

            Public Property TaMedFaktUTid() As String
                Get
                    TaMedFaktUTid = _TaMedFaktUTid
                End Get
                Set(ByVal value As String)
                    _TaMedFaktUTid = value
                End Set
            End Property

            Public Property VisFordelingTidBelop() As String
                Get
                    VisFordelingTidBelop = _VisFordelingTidBelop
                End Get
                Set(ByVal value As String)
                    _VisFordelingTidBelop = value
                End Set
            End Property

            Public Property TidLinjerFraOrdre() As String
                Get
                    TidLinjerFraOrdre = _TidLinjerFraOrdre
                End Get
                Set(ByVal value As String)
                    _TidLinjerFraOrdre = value
                End Set
            End Property

            ''' <summary>
            ''' Holds the trimmed return code dtp415r left after the "01" call; it is not passed
            ''' back into HentRapport, which sends its own "06".
            ''' </summary>
            Public Property Returkode() As String
                Get
                    Returkode = _Returkode
                End Get
                Set(ByVal value As String)
                    _Returkode = value
                End Set
            End Property

        End Class
        ''' <summary>
        ''' Sends all eight selections empty with return code "01" and copies all nine trimmed
        ''' outputs, return code included.
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As Faktureringsoversikt.InnmeldteValg
            Dim retur As Faktureringsoversikt.InnmeldteValg = New Faktureringsoversikt.InnmeldteValg
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Nine markers: eight selections plus the return code.
                cmd.CommandText = "call ixneRa.dtp415r(?,?,?,?,?,?,?,?,?)"

                Dim fraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraDato.Direction = ParameterDirection.InputOutput
                fraDato.Value = ""

                Dim tilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilDato.Direction = ParameterDirection.InputOutput
                tilDato.Value = ""

                Dim fraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fraansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraAnsatt.Direction = ParameterDirection.InputOutput
                fraAnsatt.Value = ""

                Dim tilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("tilansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilAnsatt.Direction = ParameterDirection.InputOutput
                tilAnsatt.Value = ""

                ' Per-invoice choice goes fifth, after the employee range.
                Dim faktPrFakt As New IBM.Data.DB2.iSeries.iDB2Parameter("spesifiserPrFaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faktPrFakt.Direction = ParameterDirection.InputOutput
                faktPrFakt.Value = ""

                Dim taMedFaktUTid As New IBM.Data.DB2.iSeries.iDB2Parameter("taMedFaktUTid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                taMedFaktUTid.Direction = ParameterDirection.InputOutput
                taMedFaktUTid.Value = ""

                Dim visFordeling As New IBM.Data.DB2.iSeries.iDB2Parameter("visFordeling_Tid_Belop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                visFordeling.Direction = ParameterDirection.InputOutput
                visFordeling.Value = ""

                Dim visTidlinjer As New IBM.Data.DB2.iSeries.iDB2Parameter("tidlinjerFraOrdre", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                visTidlinjer.Direction = ParameterDirection.InputOutput
                visTidlinjer.Value = ""

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Ninth and last parameter; its value after the call is kept in Returkode.
                retKode.Value = "01"

                With cmd.Parameters
                    .Add(fraDato)
                    .Add(tilDato)
                    .Add(fraAnsatt)
                    .Add(tilAnsatt)
                    .Add(faktPrFakt)
                    .Add(taMedFaktUTid)
                    .Add(visFordeling)
                    .Add(visTidlinjer)
                    .Add(retKode)
                End With
                ' Outputs are read from the parameters after this call.
                cmd.ExecuteNonQuery()

                With retur
                    .FraDato = fraDato.Value.ToString.Trim
                    .TilDato = tilDato.Value.ToString.Trim
                    .FraAnsatt = fraAnsatt.Value.ToString.Trim
                    .TilAnsatt = tilAnsatt.Value.ToString.Trim
                    .SpesifiserPrFaktura = faktPrFakt.Value.ToString.Trim
                    .TaMedFaktUTid = taMedFaktUTid.Value.ToString.Trim
                    .VisFordelingTidBelop = visFordeling.Value.ToString.Trim
                    .TidLinjerFraOrdre = visTidlinjer.Value.ToString.Trim
                    ' Read after the call, so it holds what the procedure wrote, not the "01"
                    ' sent.
                    .Returkode = retKode.Value.ToString.Trim
                End With
            End Using
            Return retur
        End Function
        ''' <summary>
        ''' Server first, then the eight selections in the procedure's order.
        ''' </summary>
        Public Shared Function HentRapport(ByVal server As Iseries.Server, ByVal fradato As String, ByVal tildato As String, _
                                           ByVal fraansatt As String, ByVal tilansatt As String, ByVal spesifiserPrFaktura As String, _
                                           ByVal taMedFaktUTid As String, ByVal visFordeling As String, ByVal tidlinjer As String) As List(Of String)
            Dim retur As List(Of String) = New List(Of String)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                ' CommandTimeout is in seconds, so this report gets 120 seconds; the other
                ' commands in this file keep the provider default.
                cmd.CommandTimeout = 120
                cmd.Connection = server.Connection
                ' Unquoted SQL names are not case sensitive, so DTP415R reaches the same procedure
                ' as dtp415r in HentInnmelding.
                cmd.CommandText = "call ixneRa.DTP415R(?,?,?,?,?,?,?,?,?)"

                ' Names differ from HentInnmelding's (fra_dato against fradato), which has no
                ' effect because binding is by position.
                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("til_dato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim prmFraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fra_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraAnsatt.Direction = ParameterDirection.InputOutput
                prmFraAnsatt.Value = fraansatt

                Dim prmTilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("til_ansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilAnsatt.Direction = ParameterDirection.InputOutput
                prmTilAnsatt.Value = tilansatt

                Dim faktPrFakt As New IBM.Data.DB2.iSeries.iDB2Parameter("spesifiserPrFaktura", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                faktPrFakt.Direction = ParameterDirection.InputOutput
                faktPrFakt.Value = spesifiserPrFaktura

                Dim taMedFakt As New IBM.Data.DB2.iSeries.iDB2Parameter("taMedFaktUTid", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                taMedFakt.Direction = ParameterDirection.InputOutput
                taMedFakt.Value = taMedFaktUTid

                ' The distribution choice is sent seventh and the time line choice eighth,
                ' matching HentInnmelding's order.
                Dim visFord As New IBM.Data.DB2.iSeries.iDB2Parameter("visFordeling_tid_belop", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                visFord.Direction = ParameterDirection.InputOutput
                visFord.Value = visFordeling

                Dim prmTidLinjer As New IBM.Data.DB2.iSeries.iDB2Parameter("tidlinjerFraOrdre", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTidLinjer.Direction = ParameterDirection.InputOutput
                prmTidLinjer.Value = tidlinjer

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Same "06" as the other report runs.
                retKode.Value = "06"

                With cmd.Parameters
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(prmFraAnsatt)
                    .Add(prmTilAnsatt)
                    .Add(faktPrFakt)
                    .Add(taMedFakt)
                    .Add(visFord)
                    .Add(prmTidLinjer)
                    .Add(retKode)
                End With

                ' Report rows come from the result set within the 120-second limit set above.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' Only column 0, untrimmed.
                    retur.Add(reader.Item(0).ToString)
                End While
                reader.Close()
                reader = Nothing
            End Using

            ' Empty when the procedure returned no rows.
            Return retur
        End Function
    End Class
    ''' <summary>
    ''' Calls dtp411r with twelve parameters and has its own InnmeldteSalgskanaler, written the same
    ''' as the one under Bonusberegning.
    ''' </summary>
    Public Class Effektivitetsanalyse
        ''' <summary>
        ''' Eleven selections in dtp411r's order: employee, department, date and job type ranges,
        ''' two codes and the sales channel choice.
        ''' </summary>
        Public Class InnmeldteValg
            Private _fraansatt As String
            Private _tilansatt As String
            Private _fraavdeling As String
            Private _tilavdeling As String
            Private _fradato As String
            Private _tildato As String
            Private _frajobbtype As String
            Private _tiljobbtype As String
            Private _kodearbeidstype As String
            Private _kodeansatt As String
            ''' <summary>
            ''' Matches the parameter named skutvelgelse in both calls.
            ''' </summary>
            Private _salgskanalutvelgelse As String
            Public Property FraAnsatt() As String
                Get
                    FraAnsatt = _fraansatt
                End Get
                Set(ByVal value As String)
                    _fraansatt = value
                End Set
            End Property
            Public Property TilAnsatt() As String
                Get
                    TilAnsatt = _tilansatt
                End Get
                Set(ByVal value As String)
                    _tilansatt = value
                End Set
            End Property
            Public Property FraAvdeling() As String
                Get
                    FraAvdeling = _fraavdeling
                End Get
                Set(ByVal value As String)
                    _fraavdeling = value
                End Set
            End Property
            Public Property TilAvdeling() As String
                Get
                    TilAvdeling = _tilavdeling
                End Get
                Set(ByVal value As String)
                    _tilavdeling = value
                End Set
            End Property
            Public Property FraDato() As String
                Get
                    FraDato = _fradato
                End Get
                Set(ByVal value As String)
                    _fradato = value
                End Set
            End Property
            Public Property TilDato() As String
                Get
                    TilDato = _tildato
                End Get
                Set(ByVal value As String)
                    _tildato = value
                End Set
            End Property
            Public Property FraJobbtype() As String
                Get
                    FraJobbtype = _frajobbtype
                End Get
                Set(ByVal value As String)
                    _frajobbtype = value
                End Set
            End Property
            Public Property TilJobbtype() As String
                Get
                    TilJobbtype = _tiljobbtype
                End Get
                Set(ByVal value As String)
                    _tiljobbtype = value
                End Set
            End Property
            Public Property KodeArbeidstype() As String
                Get
                    KodeArbeidstype = _kodearbeidstype
                End Get
                Set(ByVal value As String)
                    _kodearbeidstype = value
                End Set
            End Property
            Public Property KodeAnsatt() As String
                Get
                    KodeAnsatt = _kodeansatt
                End Get
                Set(ByVal value As String)
                    _kodeansatt = value
                End Set
            End Property
            Public Property SalgskanalUtvelgelse() As String
                Get
                    SalgskanalUtvelgelse = _salgskanalutvelgelse
                End Get
                Set(ByVal value As String)
                    _salgskanalutvelgelse = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Sends all eleven selections empty with return code "01" and copies the trimmed outputs.
        ''' </summary>
        Public Shared Function HentInnmelding(ByVal server As Iseries.Server) As Effektivitetsanalyse.InnmeldteValg
            Dim retur As Effektivitetsanalyse.InnmeldteValg = New Effektivitetsanalyse.InnmeldteValg
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Twelve markers: eleven selections plus the return code.
                cmd.CommandText = "call ixneRa.dtp411r(?,?,?,?,?,?,?,?,?,?,?,?)"
                Dim fraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fraansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraAnsatt.Direction = ParameterDirection.InputOutput
                fraAnsatt.Value = ""
                Dim tilansatt As New IBM.Data.DB2.iSeries.iDB2Parameter("tilansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilansatt.Direction = ParameterDirection.InputOutput
                tilansatt.Value = ""
                Dim fraavdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("fraavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraavdeling.Direction = ParameterDirection.InputOutput
                fraavdeling.Value = ""
                Dim tilavdeling As New IBM.Data.DB2.iSeries.iDB2Parameter("tilavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilavdeling.Direction = ParameterDirection.InputOutput
                tilavdeling.Value = ""
                Dim fradato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fradato.Direction = ParameterDirection.InputOutput
                fradato.Value = ""
                Dim tildato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tildato.Direction = ParameterDirection.InputOutput
                tildato.Value = ""
                Dim frajobbtype As New IBM.Data.DB2.iSeries.iDB2Parameter("frajobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                frajobbtype.Direction = ParameterDirection.InputOutput
                frajobbtype.Value = ""
                Dim tiljobbtype As New IBM.Data.DB2.iSeries.iDB2Parameter("tiljobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tiljobbtype.Direction = ParameterDirection.InputOutput
                tiljobbtype.Value = ""
                Dim kodearbeidstype As New IBM.Data.DB2.iSeries.iDB2Parameter("kodearbeidstype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kodearbeidstype.Direction = ParameterDirection.InputOutput
                kodearbeidstype.Value = ""
                Dim kodeansatt As New IBM.Data.DB2.iSeries.iDB2Parameter("kodeansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kodeansatt.Direction = ParameterDirection.InputOutput
                kodeansatt.Value = ""
                ' The parameter name skutvelgelse does not match this variable's name; position
                ' decides the binding.
                Dim salgskanalutvelgelse As New IBM.Data.DB2.iSeries.iDB2Parameter("skutvelgelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                salgskanalutvelgelse.Direction = ParameterDirection.InputOutput
                salgskanalutvelgelse.Value = ""
                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Twelfth and last, after the sales channel choice.
                retKode.Value = "01"

                ' The Add order here and in HentRapport must match dtp411r's parameter list, since
                ' values bind by position.
                With cmd.Parameters
                    .Add(fraAnsatt)
                    .Add(tilansatt)
                    .Add(fraavdeling)
                    .Add(tilavdeling)
                    .Add(fradato)
                    .Add(tildato)
                    .Add(frajobbtype)
                    .Add(tiljobbtype)
                    .Add(kodearbeidstype)
                    .Add(kodeansatt)
                    .Add(salgskanalutvelgelse)
                    .Add(retKode)
                End With

                ' No rows are read; outputs come back in the parameters.
                cmd.ExecuteNonQuery()
                With retur
                    .FraAnsatt = fraAnsatt.Value.ToString.Trim
                    .TilAnsatt = tilansatt.Value.ToString.Trim
                    .FraAvdeling = fraavdeling.Value.ToString.Trim
                    .TilAvdeling = tilavdeling.Value.ToString.Trim
                    .FraDato = fradato.Value.ToString.Trim
                    .TilDato = tildato.Value.ToString.Trim
                    .FraJobbtype = frajobbtype.Value.ToString.Trim
                    .TilJobbtype = tiljobbtype.Value.ToString.Trim
                    .KodeArbeidstype = kodearbeidstype.Value.ToString.Trim
                    .KodeAnsatt = kodeansatt.Value.ToString.Trim
                    ' Trimmed like the others, so blank stored values come back empty.
                    .SalgskanalUtvelgelse = salgskanalutvelgelse.Value.ToString.Trim
                End With

            End Using

            Return retur

        End Function
        ''' <summary>
        ''' Server first, then the eleven selections in the Add order used below.
        ''' </summary>
        Public Shared Function HentRapport(ByVal server As Iseries.Server, _
                                           ByVal fraansatt As String, ByVal tilansatt As String, ByVal fraavdeling As String, _
                                           ByVal tilavdeling As String, ByVal fradato As String, ByVal tildato As String, _
                                           ByVal frajobbtype As String, ByVal tiljobbtype As String, ByVal kodearbeidstype As String, _
                                           ByVal kodeansatt As String, ByVal skutvelgelse As String) As List(Of String)
            Dim retur As List(Of String) = New List(Of String)
            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection
                ' Same twelve-marker call as HentInnmelding.
                cmd.CommandText = "call ixneRa.dtp411r(?,?,?,?,?,?,?,?,?,?,?,?)"

                Dim prmFraAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("fraansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraAnsatt.Direction = ParameterDirection.InputOutput
                prmFraAnsatt.Value = fraansatt

                Dim prmTilAnsatt As New IBM.Data.DB2.iSeries.iDB2Parameter("tilansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilAnsatt.Direction = ParameterDirection.InputOutput
                prmTilAnsatt.Value = tilansatt

                Dim fraAvdel As New IBM.Data.DB2.iSeries.iDB2Parameter("fraavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraAvdel.Direction = ParameterDirection.InputOutput
                fraAvdel.Value = fraavdeling

                Dim tilAvdel As New IBM.Data.DB2.iSeries.iDB2Parameter("tilavdeling", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilAvdel.Direction = ParameterDirection.InputOutput
                tilAvdel.Value = tilavdeling

                Dim prmFraDato As New IBM.Data.DB2.iSeries.iDB2Parameter("fradato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmFraDato.Direction = ParameterDirection.InputOutput
                prmFraDato.Value = fradato

                Dim prmTilDato As New IBM.Data.DB2.iSeries.iDB2Parameter("tildato", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                prmTilDato.Direction = ParameterDirection.InputOutput
                prmTilDato.Value = tildato

                Dim fraJobb As New IBM.Data.DB2.iSeries.iDB2Parameter("frajobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                fraJobb.Direction = ParameterDirection.InputOutput
                fraJobb.Value = frajobbtype

                Dim tilJobb As New IBM.Data.DB2.iSeries.iDB2Parameter("tiljobbtype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                tilJobb.Direction = ParameterDirection.InputOutput
                tilJobb.Value = tiljobbtype

                Dim kodeArbeidst As New IBM.Data.DB2.iSeries.iDB2Parameter("kodearbeidstype", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kodeArbeidst.Direction = ParameterDirection.InputOutput
                kodeArbeidst.Value = kodearbeidstype

                Dim kodeAns As New IBM.Data.DB2.iSeries.iDB2Parameter("kodeansatt", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                kodeAns.Direction = ParameterDirection.InputOutput
                kodeAns.Value = kodeansatt

                Dim skUtvelg As New IBM.Data.DB2.iSeries.iDB2Parameter("skutvelgelse", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                skUtvelg.Direction = ParameterDirection.InputOutput
                ' Sales channel choice is sent as given, as eleventh parameter.
                skUtvelg.Value = skutvelgelse

                Dim retKode As New IBM.Data.DB2.iSeries.iDB2Parameter("returkode", IBM.Data.DB2.iSeries.iDB2DbType.iDB2Char)
                retKode.Direction = ParameterDirection.InputOutput
                ' Same "06" as the other report runs.
                retKode.Value = "06"

                ' Order matches HentInnmelding's, so values read there can be passed back here
                ' field for field.
                With cmd.Parameters
                    .Add(prmFraAnsatt)
                    .Add(prmTilAnsatt)
                    .Add(fraAvdel)
                    .Add(tilAvdel)
                    .Add(prmFraDato)
                    .Add(prmTilDato)
                    .Add(fraJobb)
                    .Add(tilJobb)
                    .Add(kodeArbeidst)
                    .Add(kodeAns)
                    .Add(skUtvelg)
                    .Add(retKode)
                End With

                ' Report rows come from the result set.
                Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While reader.Read
                    ' Only column 0, untrimmed, in reader order.
                    retur.Add(reader.Item(0).ToString)
                End While
                reader.Close()
                reader = Nothing

            End Using
            ' Empty when no rows came back.
            Return retur
        End Function
        ''' <summary>
        ''' Same members and SQL as Bonusberegning.InnmeldteSalgskanaler, against the same dtis001
        ''' table and dtp070r procedure, so an edit to one class does not change the other.
        ''' </summary>
        Public Class InnmeldteSalgskanaler
            ''' <summary>
            ''' One SalesChannel per dtp070r row: column 0 as Code, column 1 as Desc.
            ''' </summary>
            Public Shared Function HentSalgskanaler(server As Iseries.Server) As List(Of RentaTec.Specs.SalesChannel)
                Dim returListe As List(Of RentaTec.Specs.SalesChannel) = New List(Of RentaTec.Specs.SalesChannel)
                Using kmd As New IBM.Data.DB2.iSeries.iDB2Command
                    kmd.Connection = server.Connection
                    ' Called with no parameters; it returns rows rather than output values.
                    kmd.CommandText = "call ixneRa.dtp070r"
                    Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = kmd.ExecuteReader
                    While reader.Read
                        Dim sk As New RentaTec.Specs.SalesChannel
                        With sk
                            ' Both columns are trimmed so padded values compare as plain text.
                            .Code = reader.Item(0).ToString.Trim
                            .Desc = reader.Item(1).ToString.Trim
                        End With
                        returListe.Add(sk)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return returListe
            End Function
            ''' <summary>
            ''' First column of each dtis001 row, trimmed, ascending on sskntf.
            ''' </summary>
            Public Shared Function HentSalgskanalListe(server As Iseries.Server) As List(Of String)
                Dim returListe As List(Of String) = New List(Of String)
                ' Read on each call, so a change in SystemSettings moves later calls to another
                ' table.
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    ' select * is read by position, so the result depends on the table's column
                    ' order.
                    Dim sql As String = "select * from " & bibliotek & ".dtis001 order by sskntf asc"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    Dim reader As IBM.Data.DB2.iSeries.iDB2DataReader = komm.ExecuteReader
                    While reader.Read
                        ' Trim drops the CHAR padding.
                        returListe.Add(reader.Item(0).ToString.Trim)
                    End While
                    reader.Close()
                    reader = Nothing
                End Using
                Return returListe
            End Function
            ''' <summary>
            ''' Removes every row matching sk; when none match, nothing changes and no error is
            ''' raised here.
            ''' </summary>
            Public Shared Sub SlettSalgskanal(ByVal sk As String, server As Iseries.Server)
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    ' The library name is spliced into the text; the channel value goes through
                    ' the marker.
                    Dim sql As String = "delete from " & bibliotek & ".dtis001 where sskntf=?"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    Dim skParm As New IBM.Data.DB2.iSeries.iDB2Parameter("sskntf", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                    ' Nothing becomes an empty string before binding.
                    skParm.Value = If(sk, "")
                    komm.Parameters.Add(skParm)
                    komm.ExecuteNonQuery()
                End Using
            End Sub
            ''' <summary>
            ''' Inserts one row with only sskntf set, without checking for an existing one first.
            ''' </summary>
            Public Shared Sub SettInnSalgskanal(ByVal sk As String, server As Iseries.Server)
                Dim bibliotek As String = SystemSettings.Sql_Tidr_Lib
                Using komm As New IBM.Data.DB2.iSeries.iDB2Command
                    ' Other columns of dtis001, if any, are left to the table's defaults.
                    Dim sql As String = "insert into " & bibliotek & ".dtis001 (sskntf) values (?)"
                    komm.CommandText = sql
                    komm.Connection = server.Connection
                    Dim skParm As New IBM.Data.DB2.iSeries.iDB2Parameter("sskntf", IBM.Data.DB2.iSeries.iDB2DbType.iDB2VarChar)
                    ' Nothing becomes an empty string before binding.
                    skParm.Value = If(sk, "")
                    komm.Parameters.Add(skParm)
                    ' The affected row count is discarded; errors surface as exceptions to the
                    ' caller.
                    komm.ExecuteNonQuery()
                End Using
            End Sub
        End Class
    End Class
End Class
End Namespace
