' Builds the sales channel list: first a fixed "Ikke valgt" entry with an empty code, then one
' entry per row from the stored procedure ixneRa.dtp012r. Each row gives code, description, VAT
' and invoice type in columns 0 to 3, all trimmed. A channel keeps two descriptions: Desc, with
' slashes replaced for display, and OrgDesc, the trimmed original text.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class SalesChannels
        Inherits List(Of RentaTec.Specs.SalesChannel)
        Public Sub New(ByVal server As RentaTec.Iseries.Server)

            Dim sc As New RentaTec.Specs.SalesChannel("", "Ikke valgt", "", "")
            Me.Add(sc)

            Using cm As New iDB2Command
                cm.Connection = server.Connection
                cm.CommandText = "call ixneRa.dtp012r"


                Dim rd As iDB2DataReader = cm.ExecuteReader()

                Do While rd.Read = True

                    Dim channel As SalesChannel
                    ' The third and fourth constructor arguments are VAT and invoice type, in that
                    ' order, so column 2 ends up in Mva and column 3 in FaktType.
                    channel = New SalesChannel(rd(0).ToString().Trim(), rd(1).ToString().Trim(), rd(2).ToString().Trim(), rd(3).ToString().Trim())

                    Me.Add(channel)
                Loop

                rd.Close()
                rd = Nothing
            End Using
        End Sub

    End Class

    Public Class SalesChannel

        Private m_code As String = ""
        Private m_desc As String = ""
        Private m_orgdesc As String = ""
        Private m_fakt As String = ""
        Private m_mva As String = ""

        Public Sub New()

        End Sub

        Public Sub New(ByVal salesChannelCode As String, ByVal salesChannelDesc As String, ByVal m As String, ByVal ft As String)
            m_code = salesChannelCode
            ' A blank description falls back to the code. Otherwise each / or \ becomes " - ", so
            ' "A/B" is stored as "A - B" in Desc while OrgDesc keeps "A/B".
            If salesChannelDesc.Trim = "" Then
                m_desc = salesChannelCode
            Else
                m_desc = salesChannelDesc.Replace("/", " - ").Replace("\", " - ")
            End If
            m_orgdesc = salesChannelDesc.Trim()
            m_fakt = ft
            m_mva = m
        End Sub
        Public Property Mva() As String
            Get
                Return m_mva
            End Get
            Set(ByVal value As String)
                m_mva = value
            End Set
        End Property
        Public Property FaktType() As String
            Get
                Return m_fakt
            End Get
            Set(ByVal value As String)
                m_fakt = value
            End Set
        End Property
        Public Property Code() As String
            Get
                Return m_code
            End Get
            Set(ByVal value As String)
                m_code = value
            End Set
        End Property
        Public Property Desc() As String
            Get
                Return m_desc
            End Get
            Set(ByVal value As String)
                ' Setting Desc applies the same replacement, so Desc never holds a slash or
                ' backslash; OrgDesc is not touched.
                m_desc = value.Replace("/", " - ").Replace("\", " - ")
            End Set
        End Property
        Public Property OrgDesc() As String
            Get
                Return m_orgdesc
            End Get
            Set(ByVal value As String)
                m_orgdesc = value
            End Set
        End Property
        ''' <summary>
        ''' Example: code "01" with description "Butikk" gives "01 - Butikk", and the placeholder
        ''' gives " - Ikke valgt". DisplayMember2 puts the same two parts on separate lines instead.
        ''' </summary>
        Public ReadOnly Property DisplayMember() As String
            Get
                Return Code + " - " + Desc
            End Get
        End Property
        Public ReadOnly Property DisplayMember2() As String
            Get
                Return Code + vbNewLine + Desc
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
