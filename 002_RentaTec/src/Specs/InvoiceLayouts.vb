Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class InvoiceLayouts
        Inherits List(Of InvoiceLayout)

        ''' <summary>
        ''' salgskanal and mvakode go in with their current values and come back as the procedure
        ''' leaves them. retur is always sent as "01", whatever the caller passed. layout is ByVal,
        ''' so the value read back at the end does not reach the caller.
        ''' </summary>
        Public Shared Sub GetLayoutOptions(layout As String, ByRef salgskanal As String, ByRef mvakode As String, ByRef retur As String, server As RentaTec.Iseries.Server)
            Using cmdLayout As New iDB2Command
                cmdLayout.Connection = server.Connection
                cmdLayout.CommandText = "call ixneRa.dtp275r(?,?,?,?)"
                ' All four parameters are InputOutput so the procedure can overwrite each one.
                ' They are added in the same order as the four markers in the call.
                Dim parLayout As New iDB2Parameter("layoutkode", CType(7, iDB2DbType))
                parLayout.Direction = ParameterDirection.InputOutput
                parLayout.Value = layout
                Dim parSalgskanal As New iDB2Parameter("salgskanal", CType(7, iDB2DbType))
                parSalgskanal.Direction = ParameterDirection.InputOutput
                parSalgskanal.Value = salgskanal
                Dim parMomskode As New iDB2Parameter("momskode", CType(7, iDB2DbType))
                parMomskode.Direction = ParameterDirection.InputOutput
                parMomskode.Value = mvakode
                Dim parRetur As New iDB2Parameter("retur", CType(7, iDB2DbType))
                parRetur.Direction = ParameterDirection.InputOutput
                parRetur.Value = "01"

                cmdLayout.Parameters.Add(parLayout)
                cmdLayout.Parameters.Add(parSalgskanal)
                cmdLayout.Parameters.Add(parMomskode)
                cmdLayout.Parameters.Add(parRetur)

                cmdLayout.ExecuteNonQuery()

                ' Values are read from the parameter objects only after the call returns, each
                ' with surrounding spaces trimmed.
                layout = parLayout.Value.ToString.Trim
                salgskanal = parSalgskanal.Value.ToString.Trim
                mvakode = parMomskode.Value.ToString.Trim
                retur = parRetur.Value.ToString.Trim
            End Using

        End Sub

        ''' <summary>
        ''' The first entry is always a placeholder with an empty code and the text "Ikke valgt", so
        ''' index 0 never comes from the procedure. For example, two procedure rows give a list of
        ''' three.
        ''' </summary>
        Public Sub New(server As RentaTec.Iseries.Server)
            Dim tomLayout As New InvoiceLayout("", "Ikke valgt")
            Add(tomLayout)

            Using cmdGetLayouts As New iDB2Command()
                cmdGetLayouts.Connection = server.Connection
                cmdGetLayouts.CommandText = "call ixneRa.dtp011r"
                Dim drLayouts As iDB2DataReader = cmdGetLayouts.ExecuteReader
                Do While drLayouts.Read
                    Add(New InvoiceLayout(drLayouts(0).ToString.Trim, drLayouts(1).ToString.Trim))
                Loop
                drLayouts.Close()
                drLayouts = Nothing
            End Using
        End Sub
    End Class
    Public Class InvoiceLayout
        Public Sub New()

        End Sub
        ''' <summary>
        ''' This constructor sets the backing fields directly, while the parameterless one leaves
        ''' both at "".
        ''' </summary>
        Public Sub New(invoiceLayoutCode As String, invoiceLayoutDesc As String)
            m_code = invoiceLayoutCode
            m_desc = invoiceLayoutDesc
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

        ''' <summary>
        ''' For example, Code "A1" and Desc "Standard" give "A1 - Standard".
        ''' </summary>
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
    End Class

    Public Class InvoiceTypes
        Inherits List(Of InvoiceType)

        ''' <summary>
        ''' No placeholder entry is added here, unlike InvoiceLayouts, so an empty result gives an
        ''' empty list.
        ''' </summary>
        Public Sub New(server As RentaTec.Iseries.Server)
            Using cmdGetInvoiceTypes As New iDB2Command
                cmdGetInvoiceTypes.Connection = server.Connection
                cmdGetInvoiceTypes.CommandText = "call ixneRa.dtp010r"
                Dim drInvoiceTypes As iDB2DataReader = cmdGetInvoiceTypes.ExecuteReader
                Do While drInvoiceTypes.Read
                    Add(New InvoiceType(drInvoiceTypes(0).ToString.Trim, drInvoiceTypes(1).ToString.Trim))
                Loop
                drInvoiceTypes.Close()
                drInvoiceTypes = Nothing
            End Using
        End Sub
    End Class
    ''' <summary>
    ''' Mirrors InvoiceLayout, with the same properties and the same "code - desc" display format.
    ''' </summary>
    Public Class InvoiceType
        Public Sub New()

        End Sub
        Public Sub New(invoiceTypeCode As String, invoiceTypeDesc As String)
            m_code = invoiceTypeCode
            m_desc = invoiceTypeDesc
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
    End Class
End Namespace
