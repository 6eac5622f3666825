' Workshop fixed prices are read from GOPR here. HentKategorier lists the distinct non-empty
' OKATFG category values. HentFastpriser returns the rows of one category as Fastpris objects.
' Both build the table name from Sql_Read_Lib and a quoted Sql_Read_Lib_Prefix plus ".GOPR". A
' value from HentKategorier can be passed straight to HentFastpriser.
Namespace WorkShop
    ''' <summary>
    ''' One fixed-price row from GOPR; the fixed price itself is held in property Fastpris.
    ''' </summary>
    Public Class Fastpris
        Private _merke As String
        Private _kode As String
        Private _modellkode As String
        Private _salgskanal As String
        Private _tid As Double
        Private _tekst As String
        Private _harVarer As Boolean
        Private _fastpris As Double
        Private _timepris As Double

        Public Property Merke() As String
            Get
                Return Me._merke
            End Get
            Set(ByVal value As String)
                Me._merke = value
            End Set
        End Property

        Public Property Kode() As String
            Get
                Return Me._kode
            End Get
            Set(ByVal value As String)
                Me._kode = value
            End Set
        End Property

        Public Property Modellkode() As String
            Get
                Return Me._modellkode
            End Get
            Set(ByVal value As String)
                Me._modellkode = value
            End Set
        End Property

        Public Property Salgskanal() As String
            Get
                Return Me._salgskanal
            End Get
            Set(ByVal value As String)
                Me._salgskanal = value
            End Set
        End Property

        Public Property Tid() As Double
            Get
                Return Me._tid
            End Get
            Set(ByVal value As Double)
                Me._tid = value
            End Set
        End Property

        Public Property Tekst() As String
            Get
                Return Me._tekst
            End Get
            Set(ByVal value As String)
                Me._tekst = value
            End Set
        End Property

        Public Property HarVarer() As Boolean
            Get
                Return Me._harVarer
            End Get
            Set(ByVal value As Boolean)
                Me._harVarer = value
            End Set
        End Property

        Public Property Fastpris() As Double
            Get
                Return Me._fastpris
            End Get
            Set(ByVal value As Double)
                Me._fastpris = value
            End Set
        End Property

        Public Property Timepris() As Double
            Get
                Return Me._timepris
            End Get
            Set(ByVal value As Double)
                Me._timepris = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Henter Fastpriser
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FastpriserVerksted

        ''' <summary>
        ''' Values are trimmed after DISTINCT, so two stored values that differ only in trailing
        ''' blanks can show up as equal strings.
        ''' </summary>
        Public Shared Function HentKategorier(ByVal server As Iseries.Server) As List(Of String)
            Dim resultList As New List(Of String)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection


                ' The prefix and ".GOPR" sit inside double quotes, so they form one identifier
                ' that contains a dot. Library X with prefix Y gives X."Y.GOPR".
                cmd.CommandText = "select distinct(OKATFG) from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".GOPR"" WHERE OKATFG <> ''"
                Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                While rdr.Read
                    resultList.Add(rdr.Item(0).ToString.Trim)
                End While
                rdr.Close()
                rdr = Nothing
            End Using
            Return resultList
        End Function
        ''' <summary>
        ''' Henter fastpriser for gitt kategori
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function HentFastpriser(ByVal merkekode As String, ByVal modellkode As String, ByVal soketekst As String, ByVal server As Iseries.Server) As List(Of Fastpris)
            ' The value of merkekode is what gets bound as the OKATFG category. Nothing is sent as
            ' "".
            Dim resultList As New List(Of Fastpris)
            Dim fastpris As Fastpris

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                cmd.Connection = server.Connection

                ' The loop reads items 0 to 8 by position, so this column list fixes the mapping.
                ' OKATFG comes back as item 9 but is not read.
                cmd.CommandText = "select OMRKFG,OOPKFG,OMKDFG,OSKNFG,OTIDFG,OTXTFG,OVKDFG,OFPRFG,OTPRFG,OKATFG from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".GOPR"""

                cmd.CommandText = cmd.CommandText + " where OKATFG=?"
                cmd.Parameters.Add(New IBM.Data.DB2.iSeries.iDB2Parameter("kategori", If(merkekode, "")))

                Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                Try
                    While rdr.Read


                        fastpris = New Fastpris

                        With fastpris
                            ' The reader values are Object and are converted on assignment. The
                            ' strings are not trimmed, unlike in HentKategorier.
                            .Merke = rdr.Item(0)
                            .Kode = rdr.Item(1)
                            .Modellkode = rdr.Item(2)
                            .Salgskanal = rdr.Item(3)
                            .Tid = rdr.Item(4)
                            .Tekst = rdr.Item(5)
                            ' Only OVKDFG equal to "0" after trimming sets HarVarer False. "1", ""
                            ' or any other value sets it True.
                            If (rdr.Item(6).ToString.Trim = "0") Then
                                .HarVarer = False
                            Else
                                .HarVarer = True
                            End If
                            .Fastpris = rdr.Item(7)
                            .Timepris = rdr.Item(8)

                        End With


                        resultList.Add(fastpris)
                    End While
                Finally
                    ' Closing in Finally ensures the reader is released even if converting a row
                    ' throws.
                    rdr.Close()
                End Try
                rdr = Nothing
            End Using

            Return resultList

        End Function

    End Class
End Namespace
