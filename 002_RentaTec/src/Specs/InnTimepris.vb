Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class InnTimepris

        Public Shared Function HentInntimepriser(server As RentaTec.Iseries.Server) As InnTimepriser
            Dim inntimepriser As New InnTimepriser

            Using cmdHentInnTimepriser As New IDB2Command
                ' The procedure is called with no parameters, and its result set is read like a
                ' query.
                cmdHentInnTimepriser.CommandText = "call ixneRa.dtp069r"
                cmdHentInnTimepriser.Connection = server.Connection
                Dim drInnTimepriser As IDB2DataReader = cmdHentInnTimepriser.ExecuteReader
                Do While drInnTimepriser.Read
                    If IsNumeric(drInnTimepriser(0).ToString.Trim) Then
                        inntimepriser.P = CDbl(drInnTimepriser(0).ToString.Trim)
                    End If
                    If IsNumeric(drInnTimepriser(1).ToString.Trim) Then
                        inntimepriser.V = CDbl(drInnTimepriser(1).ToString.Trim)
                    End If
                    If IsNumeric(drInnTimepriser(2).ToString.Trim) Then
                        inntimepriser.L = CDbl(drInnTimepriser(2).ToString.Trim)
                    End If
                    If IsNumeric(drInnTimepriser(3).ToString.Trim) Then
                        inntimepriser.A = CDbl(drInnTimepriser(3).ToString.Trim)
                    End If
                    If IsNumeric(drInnTimepriser(4).ToString.Trim) Then
                        inntimepriser.T = CDbl(drInnTimepriser(4).ToString.Trim)
                    End If
                    If IsNumeric(drInnTimepriser(5).ToString.Trim) Then
                        inntimepriser.R = CDbl(drInnTimepriser(5).ToString.Trim)
                    End If
                Loop
                drInnTimepriser.Close()
                drInnTimepriser = Nothing
            End Using

            Return inntimepriser
        End Function
    End Class

    ''' <summary>
    ''' The fields are filled by position: column 0 fills P, 1 fills V, 2 fills L, 3 fills A, 4
    ''' fills T and 5 fills R. Each field stays 0 until a numeric value arrives.
    ''' </summary>
    Public Class InnTimepriser
        Public P As Double = 0
        Public V As Double = 0
        Public L As Double = 0
        Public A As Double = 0
        Public T As Double = 0
        Public R As Double = 0
    End Class

End Namespace
