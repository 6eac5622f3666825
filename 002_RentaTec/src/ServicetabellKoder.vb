' Calls the stored procedure ixneRa.dtp066r on the caller's connection and maps each returned
' row's KODE and NAVN columns, trimmed, to a ServicetabellKode. Each call builds and returns a new
' list, which is empty when the procedure returns no rows.
Imports RentaTec.Iseries
Imports IBM.Data.DB2.iSeries

Public Class ServicetabellKoder

    Sub New()

    End Sub

    Public Function HentServicetabellList(ByVal server As Server) As List(Of ServicetabellKode)

        Dim servicetabellList As New List(Of ServicetabellKode)

        Using cm As New iDB2Command

            cm.CommandText = "call ixneRa.dtp066r"
            cm.Connection = server.Connection

            Dim rd2 As iDB2DataReader = cm.ExecuteReader()

            Do While rd2.Read = True

                Dim st As New ServicetabellKode
                st.Kode = rd2("KODE").ToString().Trim()
                st.Tekst = rd2("NAVN").ToString().Trim()
                servicetabellList.Add(st)

            Loop

            rd2.Close()
            rd2 = Nothing

        End Using

        Return servicetabellList

    End Function

End Class
