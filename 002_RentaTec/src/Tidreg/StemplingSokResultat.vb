' Holds one row of a stamping search: employee, minutes, department, codes, workshop order and
' line number as strings, plus note and import flags, all set by the single constructor. The in
' and out dates and times are kept as separate strings behind Protected Friend properties.
' InnTidspunkt and UtTidspunkt parse and combine them into DateTime values on every read. Nothing
' is parsed at construction, so a malformed date or time only fails when one of those two
' properties is read.
Imports System.Data.OleDb
Imports IBM.Data.DB2.iSeries
Namespace Tidreg
Public Class StemplingSokResultat
    
    ''' <summary>
    ''' Assigns through the setters rather than the fields. The argument order differs from the
    ''' assignment order, so callers must follow the signature; for example, inndato is the second
    ''' argument and antmin the sixth.
    ''' </summary>
    Sub New(ByVal ansnr As String, inndato As String, inntid As String, utdato As String, uttid As String, antmin As String, avd As String, skiftkode As String, jobbtype As String, faktkode As String, priskode As String, ordrenr_verksted As String, linjenr As String, hasNote As Boolean, importert As Boolean)
        Me.Ansattnr = ansnr
        Me.AntMinutter = antmin
        Me.Avdeling = avd
        Me.FaktKode = faktkode
        Me.Inndato = inndato
        Me.Inntid = inntid
        Me.JobbType = jobbtype
        Me.OrdreNrVerksted = ordrenr_verksted
        Me.PrisKode = priskode
        Me.SkiftKode = skiftkode
        Me.Utdato = utdato
        Me.Uttid = uttid
        Me.LinjeNr = linjenr
        Me.HasNote = hasNote
        Me.Importert = importert
    End Sub

    Private _importert As Boolean = False
    Public Property Importert() As Boolean
        Get
            Return _importert
        End Get
        Set(value As Boolean)
            _importert = value
        End Set
    End Property
    Private _ansattnr As String
    Public Property Ansattnr() As String
        Get
            Return _ansattnr
        End Get
        Set(ByVal value As String)
            _ansattnr = value
        End Set
    End Property
    ''' <summary>
    ''' The minute count is kept as supplied. It is not derived from InnTidspunkt and UtTidspunkt,
    ''' so the two can disagree.
    ''' </summary>
    Private _ant_minutter As String
    Public Property AntMinutter() As String
        Get
            Return _ant_minutter
        End Get
        Set(ByVal value As String)
            _ant_minutter = value
        End Set
    End Property
    Private _avdeling As String
    Public Property Avdeling() As String
        Get
            Return _avdeling
        End Get
        Set(ByVal value As String)
            _avdeling = value
        End Set
    End Property
    Private _skift_kode As String
    Public Property SkiftKode() As String
        Get
            Return _skift_kode
        End Get
        Set(ByVal value As String)
            _skift_kode = value
        End Set
    End Property
    Private _jobb_type As String
    Public Property JobbType() As String
        Get
            Return _jobb_type
        End Get
        Set(ByVal value As String)
            _jobb_type = value
        End Set
    End Property
    Private _fakt_kode As String
    Public Property FaktKode() As String
        Get
            Return _fakt_kode
        End Get
        Set(ByVal value As String)
            _fakt_kode = value
        End Set
    End Property
    Private _pris_kode As String
    Public Property PrisKode() As String
        Get
            Return _pris_kode
        End Get
        Set(ByVal value As String)
            _pris_kode = value
        End Set
    End Property
    Private _ordrenr_verksted As String
    Public Property OrdreNrVerksted() As String
        Get
            Return _ordrenr_verksted
        End Get
        Set(ByVal value As String)
            _ordrenr_verksted = value
        End Set
    End Property
    Private _linjenr As String
    Public Property LinjeNr() As String
        Get
            Return _linjenr
        End Get
        Set(ByVal value As String)
            _linjenr = value
        End Set
    End Property
    Private _has_note As Boolean
    Public Property HasNote() As Boolean
        Get
            Return _has_note
        End Get
        Set(ByVal value As Boolean)
            _has_note = value
        End Set
    End Property
    ''' <summary>
    ''' Protected Friend limits reading and writing to this assembly or subclasses; outside code
    ''' sees only the combined DateTime properties.
    ''' </summary>
    Private _inndato As String
    Protected Friend Property Inndato() As String
        Get
            Return _inndato
        End Get
        Set(ByVal value As String)
            _inndato = value
        End Set
    End Property
    Private _inntid As String
    Protected Friend Property Inntid() As String
        Get
            Return _inntid
        End Get
        Set(ByVal value As String)
            _inntid = value
        End Set
    End Property
    Private _utdato As String
    Protected Friend Property Utdato() As String
        Get
            Return _utdato
        End Get
        Set(ByVal value As String)
            _utdato = value
        End Set
    End Property
    Private _uttid As String
    Protected Friend Property Uttid() As String
        Get
            Return _uttid
        End Get
        Set(ByVal value As String)
            _uttid = value
        End Set
    End Property
    ''' <summary>
    ''' Parses Inndato and Inntid with CDate using the current culture. It takes only day, month and
    ''' year from Inndato and only hour, minute and second from Inntid, so any date part of Inntid
    ''' is ignored. Each part passes through a String local and is converted back to Integer for the
    ''' DateTime constructor. Unparseable text makes CDate throw InvalidCastException. For example,
    ''' Inntid 07:30:15 contributes hour 7, minute 30 and second 15.
    ''' </summary>
    Public ReadOnly Property InnTidspunkt() As DateTime
        Get
            ''direct read of day, month, year, minute seems to return wrong values - maybe localization
            Dim _inn_date_day As String = CDate(Me.Inndato).Day
            Dim _inn_date_month As String = CDate(Me.Inndato).Month
            Dim _inn_date_year As String = CDate(Me.Inndato).Year
            Dim _inn_time_hour As String = CDate(Me.Inntid).Hour
            Dim _inn_time_minute As String = CDate(Me.Inntid).Minute
            Dim _inn_time_second As String = CDate(Me.Inntid).Second
            Dim _inn_tidspunkt As New DateTime(_inn_date_year, _inn_date_month, _inn_date_day, _inn_time_hour, _inn_time_minute, _inn_time_second)
            Return _inn_tidspunkt
        End Get
    End Property
    ''' <summary>
    ''' Combines Utdato and Uttid the same way. Each read parses the strings anew, so repeated reads
    ''' repeat the work and can raise the same exceptions.
    ''' </summary>
    Public ReadOnly Property UtTidspunkt() As DateTime
        Get
            Dim _day As String = CDate(Me.Utdato).Day
            Dim _month As String = CDate(Me.Utdato).Month
            Dim _year As String = CDate(Me.Utdato).Year
            Dim _hour As String = CDate(Me.Uttid).Hour
            Dim _minute As String = CDate(Me.Uttid).Minute
            Dim _second As String = CDate(Me.Uttid).Second
            Dim _ut_tidspunkt As New DateTime(_year, _month, _day, _hour, _minute, _second)
            Return _ut_tidspunkt
        End Get
    End Property
End Class
End Namespace
