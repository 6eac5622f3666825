Imports IBM.Data.DB2.iSeries

Public Class Lagersteder
    ''' <summary>
    ''' Runs one query on the caller's connection and returns an empty list when no row matches.
    ''' </summary>
    Public Shared Function LagerstedList(server As RentaTec.Iseries.Server) As List(Of Lagersted)
        Dim lagerstedListe As New List(Of Lagersted)
        Dim lagersted As Lagersted

        Using cmd As New IDB2Command
            cmd.CommandText = "select * from " & SystemSettings.Sql_Read_Lib & ".""" & SystemSettings.Sql_Read_Lib_Prefix & ".BKOD"" where xtypfb='D'"
            cmd.Connection = server.Connection

            Dim dtr As IDB2DataReader = cmd.ExecuteReader

            Do While dtr.Read
                lagersted = New Lagersted
                lagersted.ID = dtr("XKEYFB").ToString.Trim
                lagersted.Text = dtr("XTXTFB").ToString.Trim
                lagerstedListe.Add(lagersted)
            Loop

            ' The reader is closed inside the Using block, so the connection is no longer busy
            ' with it by the time the command is disposed.
            dtr.Close()
            dtr = Nothing
        End Using

        Return lagerstedListe
    End Function

    Public Class Lagersted
        Private m_ID As String = ""
        Public Property ID() As String
            Get
                Return m_ID
            End Get
            Set(value As String)
                m_ID = value
            End Set
        End Property
        Private m_Text As String = ""
        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
            End Set
        End Property
    End Class
End Class
