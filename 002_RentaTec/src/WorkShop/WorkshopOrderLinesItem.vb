' Describes one line of a workshop order: its text, type, sequence and data-line numbers, edit and
' delete permissions, and the WorkshopOrderlineData it was built from. Permits is a small value
' type that bundles the two permission flags.
Namespace WorkShop
Public Class WorkshopOrderLinesItem
    ''' <summary>
    ''' Permits is a structure, so a new item starts with both flags False, and the Permit property
    ''' hands out a copy. VB rejects assigning item.Permit.CanEdit directly, so assign a whole new
    ''' Permits instead.
    ''' </summary>
    Private _permit As Permits
    Private _linetype As LineType
    Private _linetypetxt As String
    Private _txt As String
    Private _sequencenr As String
    Private _datalinenr As String
    Private _lineinfo As String
    Private _ordernr As String
    Private _dataline As WorkshopOrderlineData
    Private _lineExtraInfo As String

    Public Property LineExtraInfo As String
        Get
            Return _lineExtraInfo
        End Get
        Set(ByVal value As String)
            _lineExtraInfo = value
        End Set
    End Property
    Public Property Ordernr() As String
        Get
            Return _ordernr
        End Get
        Set(ByVal value As String)
            _ordernr = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing until it is assigned, so code that reads its fields must check it first.
    ''' </summary>
    Public Property Dataline() As WorkshopOrderlineData
        Get
            Return _dataline
        End Get
        Set(ByVal value As WorkshopOrderlineData)
            _dataline = value
        End Set
    End Property
    Public Property Lineinfo() As String
        Get
            Return _lineinfo
        End Get
        Set(ByVal value As String)
            _lineinfo = value
        End Set
    End Property
    Public Property Permit() As Permits
        Get
            Return _permit
        End Get
        Set(ByVal value As Permits)
            _permit = value
        End Set
    End Property
    Public Property LineType() As LineType
        Get
            Return _linetype
        End Get
        Set(ByVal value As LineType)
            _linetype = value
        End Set
    End Property
    Public Property LineTypeTxt() As String
        Get
            Return _linetypetxt
        End Get
        Set(ByVal value As String)
            _linetypetxt = value
        End Set
    End Property
    Public Property Txt() As String
        Get
            Return _txt
        End Get
        Set(ByVal value As String)
            _txt = value
        End Set
    End Property
    Public Property Sequencenr() As String
        Get
            Return _sequencenr
        End Get
        Set(ByVal value As String)
            _sequencenr = value
        End Set
    End Property
    Public Property Datalinenr() As String
        Get
            Return _datalinenr
        End Get
        Set(ByVal value As String)
            _datalinenr = value
        End Set
    End Property
    ''' <summary>
    ''' These two auto-properties start as empty strings, while the other string properties start as
    ''' Nothing.
    ''' </summary>
    Public Property OperasjonNr As String = ""
    Public Property Salgskanal As String = ""
End Class
Public Structure Permits
    ''' <summary>
    ''' Dim members of a Structure are Public, so both flags can be read and written directly on a
    ''' Permits variable.
    ''' </summary>
    Dim CanDelete As Boolean
    Dim CanEdit As Boolean
    Public Sub New(ByVal canDelete As Boolean, ByVal canEdit As Boolean)
        Me.CanDelete = canDelete
        Me.CanEdit = canEdit
    End Sub
End Structure
End Namespace
