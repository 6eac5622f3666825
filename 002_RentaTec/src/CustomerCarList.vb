' The constructor fills the list with one customer's cars. It pads the id to six characters, calls
' dtp007R with that id and the code "1", and maps four of the returned columns into Car objects.
Imports IBM.Data.DB2.iSeries


Public Class CustomerCarList
    Inherits List(Of Car)

    Sub New(ByVal server As Iseries.Server, ByVal customerId As Integer)

        Dim cust As String = customerId.ToString.Trim

        ' The id is formatted to six characters before the call, because the procedure takes it as
        ' a char parameter.
        cust = Formats.StringFormats.FormatCustomerId(cust, 6)

        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp007R(?,?)"
            cmd.Connection = server.Connection
            ' A timeout of 0 removes the time limit, so a slow procedure call blocks the caller
            ' until it returns.
            cmd.CommandTimeout = 0

            Dim customer_id As IBM.Data.DB2.iSeries.iDB2Parameter
            customer_id = New IBM.Data.DB2.iSeries.iDB2Parameter("fcustid", iDB2DbType.iDB2Char)
            customer_id.Direction = ParameterDirection.InputOutput
            customer_id.Value = cust

            Dim kode As IBM.Data.DB2.iSeries.iDB2Parameter
            kode = New IBM.Data.DB2.iSeries.iDB2Parameter("kode", iDB2DbType.iDB2Char)
            kode.Direction = ParameterDirection.InputOutput
            kode.Value = "1"

            cmd.Parameters.Add(customer_id)
            cmd.Parameters.Add(kode)

            Dim rdr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader

            While rdr.Read()
                Dim response As New Car

                ' Columns are read by position: 0 is the registration number, 5 the brand, 6 the
                ' model code and 8 the model text. The other columns are ignored.
                response.RegNr = rdr.Item(0).ToString.Trim

                response.Brand = rdr.Item(5).ToString.Trim
                response.ModelDesc = rdr.Item(8).ToString.Trim
                response.ModelCode = rdr.Item(6).ToString.Trim
                Me.Add(response)
            End While
            rdr.Close()
            rdr = Nothing
        End Using

    End Sub

End Class
