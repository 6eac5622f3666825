' Wraps three stored procedures on an IBM i server used for parts ordering. A shared method
' changes the order type of one part number in one warehouse. BestillingsList reads rows of brand
' code, order type and line count. Each row's Merke and Bestillingstype then supply the parameters
' for Effektuer, which runs an ordering procedure in two steps. Return codes come back as trimmed
' char strings, and Effektuer treats "00" as the only code that lets it continue.
Imports IBM.Data.DB2.iSeries

Namespace Bestilling

Public Class Bestilling
    ''' <summary>
    ''' The result is the trimmed value the procedure writes into the fifth parameter. If the
    ''' procedure leaves that parameter untouched, the caller gets back the initial "21".
    ''' </summary>
    Public Shared Function EndreBestillingstype(ByVal btype As String, ByVal delenummer As String, ByVal ny_btype As String, ByVal lagernr As String, _
                                     ByVal server As Iseries.Server) As String
        EndreBestillingstype = ""
        Using command As New iDB2Command
            ' The five markers are bound by position in the order of the Add calls below, so the
            ' Add order must match the procedure's parameter order.
            command.CommandText = "call ixneRa.dlp249R(?,?,?,?,?)"
            command.Connection = server.Connection

            Dim par1 As New iDB2Parameter("bestillingstype", iDB2DbType.iDB2Char)
            par1.Direction = ParameterDirection.InputOutput
            par1.Value = btype

            Dim par2 As New iDB2Parameter("delenummer", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            par2.Value = delenummer

            Dim par3 As New iDB2Parameter("ny_bestillingstype", iDB2DbType.iDB2Char)
            par3.Direction = ParameterDirection.InputOutput
            par3.Value = ny_btype

            Dim par4 As New iDB2Parameter("lagernummer", iDB2DbType.iDB2Char)
            par4.Direction = ParameterDirection.InputOutput
            par4.Value = lagernr

            Dim par5 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            par5.Direction = ParameterDirection.InputOutput
            par5.Value = "21"

            With command.Parameters
                .Add(par1)
                .Add(par2)
                .Add(par3)
                .Add(par4)
                .Add(par5)
            End With

            ' No result set is read; the outcome travels only through the InputOutput return-code
            ' parameter.
            command.ExecuteNonQuery()

            EndreBestillingstype = par5.Value.ToString.Trim
        End Using
    End Function

    ''' <summary>
    ''' An instance method that reads no instance state, so a Bestilling must be created just to
    ''' call it. If the procedure returns no rows, the list is empty.
    ''' </summary>
    Public Function BestillingsList(server As Iseries.Server) As List(Of BestillingsListItem)
        Dim bestillingsliste As New List(Of BestillingsListItem)

        Using command As New iDB2Command
            command.CommandText = "call ixneRa.dlp018R"
            command.Connection = server.Connection

            Dim reader As iDB2DataReader = command.ExecuteReader
            Dim bestItem As BestillingsListItem

            While reader.Read

                bestItem = New BestillingsListItem

                ' Columns are read by position (0 brand, 1 order type, 2 line count), so a change
                ' in the procedure's column order would silently shift the values.
                bestItem.Merke = reader(0).ToString.Trim
                bestItem.Bestillingstype = reader(1).ToString.Trim
                bestItem.Antall_Linjer = reader(2).ToString.Trim

                bestillingsliste.Add(bestItem)
            End While

            reader.Close()
            reader = Nothing
        End Using

        Return bestillingsliste
    End Function

    ''' <summary>
    ''' Holds one row from BestillingsList, and its Effektuer method acts on that row's brand and
    ''' order type.
    ''' </summary>
    Public Class BestillingsListItem
        Private _merke As String
        Private _besttype As String
        Private _antall_linjer As String

        Public Property Merke As String
            Get
                Return _merke
            End Get
            Set(ByVal value As String)
                _merke = value
            End Set
        End Property

        Public Property Bestillingstype As String
            Get
                Return _besttype
            End Get
            Set(ByVal value As String)
                _besttype = value
            End Set
        End Property

        Public Property Antall_Linjer As String
            Get
                Return _antall_linjer
            End Get
            Set(ByVal value As String)
                _antall_linjer = value
            End Set
        End Property

        ''' <summary>
        ''' Calls dlp228R up to twice with the same seven parameters, sending "01" and then "06" in
        ''' the return-code field. The second call runs only if the first one returned "00". On
        ''' exit, result holds the code from the last call that ran.
        ''' </summary>
        Public Sub Effektuer(ByVal bestillingsmetode As String, ByVal utskrift As String, ByVal server As Iseries.Server, ByRef result As String)
            Dim par1 As New iDB2Parameter("bestillingsmaate", iDB2DbType.iDB2Char)
            par1.Direction = ParameterDirection.InputOutput
            par1.Value = bestillingsmetode

            Dim par2 As New iDB2Parameter("merkekode", iDB2DbType.iDB2Char)
            par2.Direction = ParameterDirection.InputOutput
            par2.Value = Me.Merke

            Dim par3 As New iDB2Parameter("bestillingstype", iDB2DbType.iDB2Char)
            par3.Direction = ParameterDirection.InputOutput
            par3.Value = Me.Bestillingstype

            Dim par4 As New iDB2Parameter("utskriftskode", iDB2DbType.iDB2Char)
            par4.Direction = ParameterDirection.InputOutput
            par4.Value = utskrift

            Dim par5 As New iDB2Parameter("formularkode", iDB2DbType.iDB2Char)
            par5.Direction = ParameterDirection.InputOutput
            ' The form code and printer id are always sent empty from here.
            par5.Value = ""

            Dim par6 As New iDB2Parameter("skriverid", iDB2DbType.iDB2Char)
            par6.Direction = ParameterDirection.InputOutput
            par6.Value = ""

            Dim par7 As New iDB2Parameter("returkode", iDB2DbType.iDB2Char)
            par7.Direction = ParameterDirection.InputOutput
            ' This empty value never reaches the database because it is replaced with "01" before
            ' the first call.
            par7.Value = ""

            Using command As New iDB2Command
                command.CommandText = "call ixneRa.dlp228R(?,?,?,?,?,?,?)"
                command.Connection = server.Connection

                With command.Parameters
                    par7.Value = "01"
                    .Add(par1)
                    .Add(par2)
                    .Add(par3)
                    .Add(par4)
                    .Add(par5)
                    .Add(par6)
                    .Add(par7)

                    command.ExecuteNonQuery()

                    result = par7.Value.ToString.Trim
                End With

            End Using

            ' Any code other than "00" stops here, and the caller receives the first call's code
            ' in result.
            If Not result = "00" Then
                Exit Sub
            End If

            ' A new command is built, and the same parameter objects are added to it again.
            Using command As New iDB2Command
                command.CommandText = "call ixneRa.dlp228R(?,?,?,?,?,?,?)"
                command.Connection = server.Connection

                With command.Parameters
                    ' par1 and par4 are reset because the first call may have written back into
                    ' these InputOutput parameters. par2, par3, par5 and par6 are not reset, so
                    ' they carry whatever the first call left in them.
                    par1.Value = bestillingsmetode
                    par4.Value = utskrift
                    ' Step code "06" replaces the "00" that the first call returned in this
                    ' parameter.
                    par7.Value = "06"
                    .Add(par1)
                    .Add(par2)
                    .Add(par3)
                    .Add(par4)
                    .Add(par5)
                    .Add(par6)
                    .Add(par7)

                    command.ExecuteNonQuery()

                    ' Overwrites the first call's "00" with the second call's code, which is what
                    ' the caller finally sees.
                    result = par7.Value.ToString.Trim
                End With
            End Using
        End Sub


    End Class



End Class

End Namespace
