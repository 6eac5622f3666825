Namespace Specs
    ''' <summary>
    ''' The lists are created at construction, so they are empty, never Nothing, until filled.
    ''' </summary>
    Public Class KodeRegister

        Public Usercodes As New List(Of Specs.Usercode)
        Public Sections As New List(Of Specs.Section)
        Public SalesChannels As New List(Of Specs.SalesChannel)
        Public Jobtypes As New List(Of Specs.Jobtype)
        Public Invoicelayouts As New List(Of Specs.InvoiceLayout)
        Public Invoicetypes As New List(Of Specs.InvoiceType)

        ''' <summary>
        ''' Assigns each of the six fields a new collection built from the same server; until this
        ''' runs, each field holds the empty list created at construction.
        ''' </summary>
        Public Sub HentKoder(ByVal server As Iseries.Server)

            Dim sql As String

            sql = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"""

            ' Each assignment replaces the previous list object, so calling this again drops
            ' anything added to these fields in the meantime.
            Usercodes = New Specs.Usercodes(server)
            Sections = New Specs.Sections(server)
            SalesChannels = New Specs.SalesChannels(server)
            Jobtypes = New Specs.Jobtypes(server)
            Invoicelayouts = New Specs.InvoiceLayouts(server)
            Invoicetypes = New Specs.InvoiceTypes(server)

        End Sub

    End Class
End Namespace
