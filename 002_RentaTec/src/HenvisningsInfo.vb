''' <summary>
''' Holds a flat set of string values for one item and up to two Henvisning entries. It exposes them
''' through plain read/write properties with no logic, validation or cross-field rules, so callers
''' fill and read it field by field in any order.
''' </summary>
Public Class HenvisningsInfo

    ''' <summary>
    ''' Every backing field starts as an empty string, so a getter returns "" rather than Nothing
    ''' until a caller explicitly assigns Nothing.
    ''' </summary>
    Private _varenr As String = ""
    Private _tekst As String = ""
    Private _lagernr As String = ""
    ''' <summary>
    ''' Antall and DispAntall are kept as text, not numbers; nothing here checks that they parse, so
    ''' callers must convert them and handle blank or non-numeric values themselves.
    ''' </summary>
    Private _antall As String = ""
    Private _dispAntall As String = ""
    Private _henvisning1 As String = ""
    Private _henvisning1Tekst As String = ""
    ''' <summary>
    ''' The first Henvisning group has Lagernr and DispAntall counterparts, while the Henvisning2
    ''' group below has only a value and a Tekst.
    ''' </summary>
    Private _henvisning1Lagernr As String = ""
    Private _henvisning1DispAntall As String = ""
    Private _henvisning2 As String = ""
    Private _henvisning2Tekst As String = ""
    Private _retur As String = ""


    Public Property Varenr() As String
        Get
            Return _varenr
        End Get
        Set(ByVal value As String)
            _varenr = value
        End Set
    End Property

    Public Property Tekst() As String
        Get
            Return _tekst
        End Get
        Set(ByVal value As String)
            _tekst = value
        End Set
    End Property

    Public Property Lagernr() As String
        Get
            Return _lagernr
        End Get
        Set(ByVal value As String)
            _lagernr = value
        End Set
    End Property

    Public Property Antall() As String
        Get
            Return _antall
        End Get
        Set(ByVal value As String)
            _antall = value
        End Set
    End Property

    Public Property DispAntall() As String
        Get
            Return _dispAntall
        End Get
        Set(ByVal value As String)
            _dispAntall = value
        End Set
    End Property

    Public Property Henvisning1() As String
        Get
            Return _henvisning1
        End Get
        Set(ByVal value As String)
            _henvisning1 = value
        End Set
    End Property

    Public Property Henvisning1Tekst() As String
        Get
            Return _henvisning1Tekst
        End Get
        Set(ByVal value As String)
            _henvisning1Tekst = value
        End Set
    End Property

    Public Property Henvisning1Lagernr() As String
        Get
            Return _henvisning1Lagernr
        End Get
        Set(ByVal value As String)
            _henvisning1Lagernr = value
        End Set
    End Property

    Public Property Henvisning1DispAntall() As String
        Get
            Return _henvisning1DispAntall
        End Get
        Set(ByVal value As String)
            _henvisning1DispAntall = value
        End Set
    End Property

    Public Property Henvisning2() As String
        Get
            Return _henvisning2
        End Get
        Set(ByVal value As String)
            _henvisning2 = value
        End Set
    End Property

    Public Property Henvisning2Tekst() As String
        Get
            Return _henvisning2Tekst
        End Get
        Set(ByVal value As String)
            _henvisning2Tekst = value
        End Set
    End Property

    ''' <summary>
    ''' Retur is independent of the other fields; setting any property never changes another.
    ''' </summary>
    Public Property Retur() As String
        Get
            Return _retur
        End Get
        Set(ByVal value As String)
            _retur = value
        End Set
    End Property

End Class
