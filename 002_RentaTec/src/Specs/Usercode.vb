' Loads user codes from the stored procedure ixneRa.dtp015r, one per row, with the code from
' column 0 and the description from column 1, both trimmed. Unlike Sections, this list gets no
' empty "Ikke valgt" entry, so its first item is the first row returned, and it is empty when the
' procedure returns no rows.
Namespace Specs
    Public Class Usercodes
        Inherits List(Of RentaTec.Specs.Usercode)

        Public Sub New(ByVal server As RentaTec.Iseries.Server)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command
                cm.Connection = server.Connection
                cm.CommandText = "call ixneRa.dtp015r"


                Dim rd As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While rd.Read = True

                    Dim sect As Usercode
                    sect = New Usercode(rd(0).ToString().Trim(), rd(1).ToString().Trim())
                    Me.Add(sect)
                Loop

                rd.Close()
                rd = Nothing
            End Using
        End Sub
    End Class

    Public Class Usercode

        Private m_Code As String = ""
        Private m_Desc As String = ""

        ''' <summary>
        ''' Leaves both code and description as empty strings.
        ''' </summary>
        Sub New()

        End Sub

        Public Sub New(ByVal usercodecode As String, ByVal usercodedesc As String)
            m_Code = usercodecode
            m_Desc = usercodedesc
        End Sub

        Public Property Code() As String
            Get
                Return m_Code
            End Get
            Set(ByVal value As String)
                m_Code = value
            End Set
        End Property

        Public Property Desc() As String
            Get
                Return m_Desc
            End Get
            Set(ByVal value As String)
                m_Desc = value
            End Set
        End Property

        ''' <summary>
        ''' Example: code "AB" with description "Admin" gives "AB - Admin". ToString returns the
        ''' same text, while ValueMember returns only "AB".
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return Code + " - " + Desc
            End Get
        End Property
        Public ReadOnly Property ValueMember() As String
            Get
                Return Code
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Me.DisplayMember
        End Function
    End Class
End Namespace
