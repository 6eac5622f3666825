''' <summary>
''' Loads the rows returned by calling ixneRa.dtp0011r into this list of Employee, reading columns 0
''' to 4 by position as Id, Name, Department, Status and Sort, each trimmed, with null columns
''' becoming empty strings. ReSequence separately calls ixneRa.dtp2421r and reads no result. Both
''' use the given server's connection as it is.
''' </summary>
Public Class Employees
    Inherits List(Of Employee)

    Public Sub New(server As Iseries.Server)
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp0011r"
            cmd.Connection = server.Connection
            Dim dr As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
            Dim employee As Employee
            While dr.Read
                employee = New Employee
                employee.Id = dr(0).ToString.Trim
                employee.Name = dr(1).ToString.Trim
                employee.Department = dr(2).ToString.Trim
                employee.Status = dr(3).ToString.Trim
                employee.Sort = dr(4).ToString.Trim
                Me.Add(employee)
            End While
            dr.Close()
            dr = Nothing
        End Using
    End Sub
    Public Shared Sub ReSequence(server As Iseries.Server)
        Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
            cmd.CommandText = "call ixneRa.dtp2421r"
            cmd.Connection = server.Connection
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
