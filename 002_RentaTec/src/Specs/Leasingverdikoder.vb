Imports IBM.Data.DB2.iSeries


Namespace Specs
    Public Class LeasingVerdikoder
        Inherits List(Of LeasingVerdikode)

        ''' <summary>
        ''' Fills the list from dbp015r, with column 0 as code and column 1 as description.
        ''' </summary>
        Public Sub New(server As RentaTec.Iseries.Server)
            ' The command is disposed when the Using block ends, and the reader is closed
            ' explicitly below. The command never opens server.Connection itself.
            Using cmdGetLeasingVerdikoder As New iDB2Command()
                cmdGetLeasingVerdikoder.Connection = server.Connection
                cmdGetLeasingVerdikoder.CommandText = "call ixneRa.dbp015r"

                Dim drLeasingVerdikoder As iDB2DataReader = cmdGetLeasingVerdikoder.ExecuteReader
                ' The blank entry is added before any row is read, so index 0 is always empty. Its
                ' DisplayMember is " - ".
                Add(New LeasingVerdikode("", ""))
                Do While drLeasingVerdikoder.Read
                    ' Both columns are trimmed, so a padded value such as "3   " is stored as "3",
                    ' and ValueMember comparisons match the bare code.
                    Add(New LeasingVerdikode(drLeasingVerdikoder(0).ToString.Trim, drLeasingVerdikoder(1).ToString.Trim))
                Loop
                drLeasingVerdikoder.Close()
                drLeasingVerdikoder = Nothing
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Holds one code and description pair. The parameterless constructor leaves both as "" rather
    ''' than Nothing, so DisplayMember never concatenates a null.
    ''' </summary>
    Public Class LeasingVerdikode
        Public Sub New()

        End Sub
        Public Sub New(verdikode As String, verdikodetekst As String)
            m_Code = verdikode
            m_Desc = verdikodetekst
        End Sub
        Private m_Code As String = ""
        Public Property Code() As String
            Get
                Return m_Code
            End Get
            Set(ByVal Value As String)
                m_Code = Value
            End Set
        End Property
        Private m_Desc As String = ""
        Public Property Desc() As String
            Get
                Return m_Desc
            End Get
            Set(ByVal Value As String)
                m_Desc = Value
            End Set
        End Property

        ''' <summary>
        ''' For example, Code "3" and Desc "Normal" give "3 - Normal".
        ''' </summary>
        Public ReadOnly Property DisplayMember As String
            Get
                Return Code & " - " & Desc
            End Get
        End Property

        ''' <summary>
        ''' Returns only Code, so selecting the leading blank entry yields an empty value.
        ''' </summary>
        Public ReadOnly Property ValueMember As String
            Get
                Return Code
            End Get
        End Property

        ''' <summary>
        ''' Any caller that renders the object as text gets the same "code - desc" form as
        ''' DisplayMember, for example "3 - Normal".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DisplayMember
        End Function
    End Class
End Namespace
