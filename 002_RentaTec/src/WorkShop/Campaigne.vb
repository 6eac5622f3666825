' Reads and updates a vehicle's workshop campaigns by calling DB2 for i stored procedures in
' library ixneRa. GetCampaigneList builds Campaigne objects from the result set of dtp031r.
' VehicleRegnrHasCampaigne asks dtp226r about a vehicle and reads the answer from an in/out return
' code. UpdateStatus sends an instance's Regnr and Code with a new status to dtp227r. Every call
' runs on the connection held by the passed Server, which must already be open; these methods
' neither open nor close it.
Imports IBM.Data.DB2.iSeries

Namespace WorkShop
    Public Class Campaigne
        ''' <summary>
        ''' All six fields start as Nothing. GetCampaigneList fills them with trimmed column text,
        ''' period bounds included, so they are never parsed as dates.
        ''' </summary>
        Private _regnr, _code, _periodefrom, _periodeto, _flag, _text As String

        Public Property Regnr As String
            Get
                Return _regnr
            End Get
            Set(value As String)
                _regnr = value
            End Set
        End Property

        Public Property Code As String
            Get
                Return _code
            End Get
            Set(value As String)
                _code = value
            End Set
        End Property

        Public Property PeriodeFrom As String
            Get
                Return _periodefrom
            End Get
            Set(value As String)
                _periodefrom = value
            End Set
        End Property

        Public Property PeriodeTo As String
            Get
                Return _periodeto
            End Get
            Set(value As String)
                _periodeto = value
            End Set
        End Property

        Public Property Flag As String
            Get
                Return _flag
            End Get
            Set(value As String)
                _flag = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        ''' <summary>
        ''' The return parameter is preset, and its value after the call is not read, so only an
        ''' exception from ExecuteNonQuery signals trouble.
        ''' </summary>
        Public Sub UpdateStatus(ByVal newCode As String, ByVal server As RentaTec.Iseries.Server)


            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                With cmd
                    ' Question marks bind by position in the order parameters are added below, not
                    ' by name, so p1 to p4 must keep the procedure's order.
                    .CommandText = "call ixneRa.dtp227r(?,?,?,?)"
                    .Connection = server.Connection


                    Dim p1 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    p1.Direction = ParameterDirection.InputOutput
                    p1.Value = Regnr

                    Dim p2 As New iDB2Parameter("kampanjekode", iDB2DbType.iDB2Char)
                    p2.Direction = ParameterDirection.InputOutput
                    p2.Value = Code

                    Dim p3 As New iDB2Parameter("statuskode", iDB2DbType.iDB2Char)
                    p3.Direction = ParameterDirection.InputOutput
                    p3.Value = newCode

                    Dim p4 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                    p4.Direction = ParameterDirection.InputOutput
                    p4.Value = "02"

                    .Parameters.Add(p1)
                    .Parameters.Add(p2)
                    .Parameters.Add(p3)
                    .Parameters.Add(p4)
                    .ExecuteNonQuery()
                End With
            End Using


        End Sub

        Public Shared Function GetCampaigneList(ByVal regnr As String, ByVal server As RentaTec.Iseries.Server) As List(Of Campaigne)
            Dim campaigneList As New List(Of Campaigne)

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                With cmd
                    ' Single in/out parameter; the rows come back as a result set read through
                    ' ExecuteReader.
                    .CommandText = "call ixneRa.dtp031r(?)"

                    .Connection = server.Connection

                    Dim p0 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    p0.Direction = ParameterDirection.InputOutput
                    p0.Value = regnr
                    .Parameters.Add(p0)
                End With

                Dim r As IBM.Data.DB2.iSeries.iDB2DataReader = cmd.ExecuteReader
                Do While r.Read
                    Dim carrier As New Campaigne
                    With carrier
                        ' Columns are taken by position 0 to 5 and trimmed, which strips the blank
                        ' padding DB2 CHAR values carry.
                        .Regnr = r.Item(0).ToString.Trim
                        .Code = r.Item(1).ToString.Trim
                        .PeriodeFrom = r.Item(2).ToString.Trim
                        .PeriodeTo = r.Item(3).ToString.Trim
                        .Flag = r.Item(4).ToString.Trim
                        .Text = r.Item(5).ToString.Trim
                    End With
                    campaigneList.Add(carrier)
                Loop
                r.Close()
                r = Nothing

            End Using

            ' With no rows this is an empty list, never Nothing.
            Return campaigneList
        End Function

        Public Shared Function VehicleRegnrHasCampaigne(ByVal regnr As String, ByVal server As RentaTec.Iseries.Server, Optional ByVal chassisnr As String = "") As Boolean
            Dim result As Boolean = False

            Using cmd As New IBM.Data.DB2.iSeries.iDB2Command
                With cmd
                    .CommandText = "call ixneRa.dtp226r(?,?,?)"

                    .Connection = server.Connection


                    ' Chassis number goes first, ahead of regnr, to match the placeholder order
                    ' rather than this method's argument order; it is empty when not passed.
                    Dim p1 As New iDB2Parameter("chassisnr", iDB2DbType.iDB2Char)
                    p1.Direction = ParameterDirection.InputOutput
                    p1.Value = chassisnr

                    Dim p2 As New iDB2Parameter("regnr", iDB2DbType.iDB2Char)
                    p2.Direction = ParameterDirection.InputOutput
                    p2.Value = regnr

                    Dim p4 As New iDB2Parameter("retur", iDB2DbType.iDB2Char)
                    p4.Direction = ParameterDirection.InputOutput
                    p4.Value = "01"

                    .Parameters.Add(p1)
                    .Parameters.Add(p2)
                    .Parameters.Add(p4)

                    .ExecuteNonQuery()

                    ' After the call retur is read back: "00" yields True and "51" False. Any
                    ' other code, including an untouched "01", also leaves False, so False does
                    ' not separate "no campaign" from an unexpected reply.
                    Dim returVal As String = p4.Value.ToString.Trim
                    If returVal = "00" Then
                        result = True
                    ElseIf returVal = "51" Then
                        result = False
                    End If
                End With
            End Using

            Return result
        End Function

    End Class
End Namespace
