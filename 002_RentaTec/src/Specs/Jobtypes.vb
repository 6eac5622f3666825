Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class Jobtypes
        Inherits List(Of Jobtype)

        Public Sub New(server As RentaTec.Iseries.Server)

            Using cmdGetJobtypes As New iDB2Command
                cmdGetJobtypes.CommandText = "call ixneRa.dtp013r"
                cmdGetJobtypes.Connection = server.Connection
                Dim drJobtypes As iDB2DataReader = cmdGetJobtypes.ExecuteReader
                Do While drJobtypes.Read
                    Add(New Jobtype(drJobtypes(0).ToString.Trim, drJobtypes(1).ToString.Trim))
                Loop
                drJobtypes.Close()
                drJobtypes = Nothing
            End Using

        End Sub
    End Class
    <Serializable()> Public Class Jobtype
        Public Sub New()

        End Sub
        ''' <summary>
        ''' This constructor assigns through the properties rather than the fields, and both paths
        ''' store the same value.
        ''' </summary>
        Public Sub New(jobtypeCode As String, jobtypeDesc As String)
            Code = jobtypeCode
            Desc = jobtypeDesc
        End Sub
        Private m_code As String = ""
        Public Property Code As String
            Get
                Return m_code
            End Get
            Set(ByVal Value As String)
                m_code = Value
            End Set
        End Property
        Private m_desc As String = ""
        Public Property Desc As String
            Get
                Return m_desc
            End Get
            Set(ByVal Value As String)
                m_desc = Value
            End Set
        End Property
        Public ReadOnly Property DisplayMember As String
            Get
                Return Code & " - " & Desc
            End Get
        End Property

        Public ReadOnly Property ValueMember As String
            Get
                Return Code
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return DisplayMember
        End Function

        ''' <summary>
        ''' For example, Code "10" and Desc "Service" give "[10] Service", whereas DisplayMember
        ''' gives "10 - Service".
        ''' </summary>
        Public ReadOnly Property ComboboxDisplayMember() As String
            Get
                Return "[" & Code & "] " & Desc
            End Get
        End Property


    End Class
End Namespace
