' Reads order lines from the BESTR table into a list of BestiltVare objects.
' Bestilt.HentBestilteVarer builds the query from SystemSettings library names, runs it on the
' Server's connection and copies eight columns per row into string properties, which BestiltVare
' only carries.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Namespace Bestilling
    Public Class Bestilt


        ''' <summary>
        ''' Returns the rows in ascending ODATFV order, or an empty list when none match.
        ''' </summary>
        Shared Function HentBestilteVarer(server As Server) As List(Of BestiltVare)
            Dim lvare As New List(Of BestiltVare)
            Using c As New iDB2Command
                ' The table name is quoted, giving LIB."PREFIX.BESTR", so the dot is part of the
                ' table name rather than a schema separator. Rows whose OKODFV is NULL are also
                ' excluded, because <> against NULL is unknown in SQL.
                Dim sql As String = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BESTR"" where OKODFV <> 'U' order by ODATFV asc"
                c.CommandText = sql
                c.Connection = server.Connection
                Dim reader As iDB2DataReader = c.ExecuteReader
                While reader.Read
                    Dim vare As New BestiltVare
                    ' Every column is converted with ToString, so a database NULL becomes an empty
                    ' string and numbers or dates keep the provider's default text form.
                    vare.Varenummer = reader("OVNRFV").ToString
                    vare.BestiltAntall = reader("OANTFV").ToString
                    vare.BestiltDato = reader("ODATFV").ToString
                    vare.AntallLevert = reader("OLNTFV").ToString
                    vare.AntallIRest = reader("ORSTFV").ToString
                    vare.ForventetLevUke = reader("OLUKFV").ToString
                    vare.LevNr = reader("OLEVFV").ToString
                    vare.Lagernr = reader("OLNRFV").ToString
                    lvare.Add(vare)
                End While
                reader.Close()
                reader = Nothing
            End Using
            Return lvare
        End Function
    End Class
    ''' <summary>
    ''' Field holder for one BESTR row; all values are strings as copied by HentBestilteVarer, with
    ''' no parsing.
    ''' </summary>
    Public Class BestiltVare
        Private _varenummer As String
        Private _bestilt_antall As String
        Private _bestilt_dato As String
        Private _antall_levert As String
        Private _antall_i_rest As String
        Private _forventet_lev_uke As String
        Private _levNr As String
        Private _lagernr As String

        Public Property Lagernr As String
            Set(value As String)
                _lagernr = value
            End Set
            Get
                Return _lagernr
            End Get
        End Property

        Public Property AntallLevert As String
            Set(value As String)
                _antall_levert = value
            End Set
            Get
                Return _antall_levert
            End Get
        End Property

        Public Property AntallIRest As String
            Set(value As String)
                _antall_i_rest = value
            End Set
            Get
                Return _antall_i_rest
            End Get
        End Property

        Public Property ForventetLevUke As String
            Set(value As String)
                _forventet_lev_uke = value
            End Set
            Get
                Return _forventet_lev_uke
            End Get
        End Property

        Public Property LevNr As String
            Set(value As String)
                _levNr = value
            End Set
            Get
                Return _levNr
            End Get
        End Property

        Public Property Varenummer As String
            Set(value As String)
                _varenummer = value
            End Set
            Get
                Return _varenummer
            End Get
        End Property
        Public Property BestiltAntall As String
            Set(value As String)
                _bestilt_antall = value
            End Set
            Get
                Return _bestilt_antall
            End Get
        End Property
        Public Property BestiltDato As String
            Set(value As String)
                _bestilt_dato = value
            End Set
            Get
                Return _bestilt_dato
            End Get
        End Property
    End Class
End Namespace
