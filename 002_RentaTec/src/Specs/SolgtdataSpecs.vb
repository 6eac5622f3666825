' Provides six lookup lists that all read the BKOD table and differ only in the xtypfb value they
' filter on. The filters are K for payment terms, H for insurance companies, E for buyer codes, F
' for trade-in codes, C for statuses and O for invoice types. Each list class has one shared
' function that takes the caller's server connection, runs the select and returns a new list of ID
' and text pairs. The ID comes from XKEYFB through CStr, untrimmed, and the text comes from
' XTXTFB, trimmed.
Namespace Specs
    ''' <summary>
    ''' Has only an empty constructor and holds no state.
    ''' </summary>
    Public Class SolgtdataSpecs

        Sub New()

        End Sub

    End Class


    'Betalingsbetingelser

    Public Class Betalingsbetingelser

        Sub New()

        End Sub


        ''' <summary>
        ''' Builds a new list on each call on the caller's connection. When no rows match, it
        ''' returns an empty list, not Nothing.
        ''' </summary>
        Public Shared Function BetalingsbetingelseListe(ByVal server As Iseries.Server) As List(Of Betalingsbetingelse)

            Dim liste As New List(Of Betalingsbetingelse)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                ' The table name follows the Lib."Prefix.BKOD" pattern, with the dot inside the
                ' quoted identifier. select * is enough because the loop reads the columns by
                ' name.
                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='K'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    Dim bb As New Betalingsbetingelse
                    ' CStr throws on a database null, so a null key stops the load, while a null
                    ' text becomes "" through ToString. The key is kept untrimmed, so any padding
                    ' stays in ID.
                    bb.ID = CStr(dr("XKEYFB"))
                    bb.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(bb)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class

    ''' <summary>
    ''' Holds one payment term. ID and Text start as empty strings, so an item that is never filled
    ''' returns "" rather than Nothing.
    ''' </summary>
    Public Class Betalingsbetingelse

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get


            Set(ByVal value As String)

                Me._id = value

            End Set

        End Property

        Public Property Text() As String

            Get

                Return Me._text

            End Get


            Set(ByVal value As String)

                Me._text = value

            End Set

        End Property

    End Class

    ' Forsikringselskaper

    Public Class Forsikringselskaper

        Sub New()

        End Sub


        ''' <summary>
        ''' Works like the payment term list but filters on xtypfb 'H'. It returns a new list each
        ''' time, empty when nothing matches.
        ''' </summary>
        Public Shared Function ForsikringselskapListe(ByVal server As Iseries.Server) As List(Of Forsikringselskap)

            Dim liste As New List(Of Forsikringselskap)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='H'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    ' Same mapping as the other lists: an untrimmed key read with CStr, which
                    ' throws on null, and trimmed text.
                    Dim fs As New Forsikringselskap
                    fs.ID = CStr(dr("XKEYFB"))
                    fs.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(fs)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class

    ''' <summary>
    ''' Same ID and text shape as Betalingsbetingelse, with both fields starting as empty strings.
    ''' </summary>
    Public Class Forsikringselskap

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get


            Set(ByVal value As String)

                Me._id = value

            End Set

        End Property

        Public Property Text() As String

            Get

                Return Me._text

            End Get


            Set(ByVal value As String)

                Me._text = value

            End Set

        End Property

    End Class

    ' Kjøperkode

    Public Class Kjoperkoder

        Sub New()

        End Sub


        ''' <summary>
        ''' Same read as the other lists, here for xtypfb 'E'; each call returns a new list.
        ''' </summary>
        Public Shared Function KjoperkodeList(ByVal server As Iseries.Server) As List(Of Kjoperkode)

            Dim liste As New List(Of Kjoperkode)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='E'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    Dim kj As New Kjoperkode
                    kj.ID = CStr(dr("XKEYFB"))
                    kj.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(kj)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class


    ''' <summary>
    ''' Same ID and text shape as the other items, with both fields starting as empty strings.
    ''' </summary>
    Public Class Kjoperkode

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get


            Set(ByVal value As String)

                Me._id = value

            End Set

        End Property

        Public Property Text() As String

            Get

                Return Me._text

            End Get


            Set(ByVal value As String)

                Me._text = value

            End Set

        End Property

    End Class


    'Innbyttekode

    Public Class Innbyttekoder

        Sub New()

        End Sub

        ''' <summary>
        ''' Same read again, filtered on xtypfb 'F'; a null XKEYFB in any matching row makes the
        ''' call throw.
        ''' </summary>
        Public Shared Function InnbyttekodeListe(ByVal server As Iseries.Server) As List(Of Innbyttekode)

            Dim liste As New List(Of Innbyttekode)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='F'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    Dim ib As New Innbyttekode
                    ib.ID = CStr(dr("XKEYFB"))
                    ib.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(ib)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class

    ''' <summary>
    ''' Same ID and text shape as the other items, with both fields starting as empty strings.
    ''' </summary>
    Public Class Innbyttekode

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get


            Set(ByVal value As String)

                Me._id = value

            End Set

        End Property

        Public Property Text() As String

            Get

                Return Me._text

            End Get


            Set(ByVal value As String)

                Me._text = value

            End Set

        End Property

    End Class

    'Status

    Public Class Statuser

        Sub New()

        End Sub

        ''' <summary>
        ''' Same read, filtered on xtypfb 'C'; rows come back in the order the database returns
        ''' them, since the query has no order by.
        ''' </summary>
        Public Shared Function StatusListe(ByVal server As Iseries.Server) As List(Of Status)

            Dim liste As New List(Of Status)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='C'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    Dim st As New Status
                    st.ID = CStr(dr("XKEYFB"))
                    st.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(st)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class


    ''' <summary>
    ''' Same ID and text shape as the other items, with both fields starting as empty strings.
    ''' </summary>
    Public Class Status

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get

            Set(ByVal value As String)

                Me._id = value


            End Set

        End Property

        Public Property Text() As String

            Get

                Return Me._text

            End Get

            Set(ByVal value As String)

                Me._text = value


            End Set

        End Property

    End Class

    'Fakturatyper

    Public Class Fakturatyper
        Sub New()

        End Sub

        ''' <summary>
        ''' The last of the six lists, filtered on xtypfb 'O'; the ID is kept untrimmed and the text
        ''' is trimmed, as in the others.
        ''' </summary>
        Public Shared Function FakturatypeListe(ByVal server As Iseries.Server) As List(Of Fakturatype)

            Dim liste As New List(Of Fakturatype)

            Using cm As New IBM.Data.DB2.iSeries.iDB2Command

                cm.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='O'"
                cm.Connection = server.Connection

                Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cm.ExecuteReader()

                Do While dr.Read = True

                    Dim fk As New Fakturatype
                    fk.ID = CStr(dr("XKEYFB"))
                    fk.Text = dr("XTXTFB").ToString().Trim()
                    liste.Add(fk)

                Loop

                dr.Close()
                dr = Nothing

            End Using

            Return liste

        End Function

    End Class

    ''' <summary>
    ''' Same ID and text shape as the other items, with both fields starting as empty strings.
    ''' </summary>
    Public Class Fakturatype

        Private _id As String = ""
        Private _text As String = ""

        Sub New()

        End Sub

        Public Property ID() As String

            Get

                Return Me._id

            End Get


            Set(ByVal value As String)

                Me._id = value


            End Set

        End Property


        Public Property Text() As String

            Get

                Return Me._text

            End Get

            Set(ByVal value As String)

                Me._text = value


            End Set

        End Property

    End Class

End Namespace
