Imports IBM.Data.DB2.iSeries

Namespace Specs
    Public Class Timepris

        Public Shared Function HentTimepriser(server As RentaTec.Iseries.Server) As Timepriser
            Dim timepriser As New Timepriser

            Using cmdHentTimepriser As New IDB2Command
                cmdHentTimepriser.CommandText = "call ixneRa.dtp044r"
                cmdHentTimepriser.Connection = server.Connection
                Dim drTimepriser As IDB2DataReader = cmdHentTimepriser.ExecuteReader
                Do While drTimepriser.Read
                    ' IsNumeric and CDbl both follow the current culture, so a value such as
                    ' "450,50" is read as 450.5 only where the comma is the decimal separator.
                    If IsNumeric(drTimepriser(0).ToString.Trim) Then
                        timepriser.P = CDbl(drTimepriser(0).ToString.Trim)
                    End If
                    If IsNumeric(drTimepriser(1).ToString.Trim) Then
                        timepriser.V = CDbl(drTimepriser(1).ToString.Trim)
                    End If
                    If IsNumeric(drTimepriser(2).ToString.Trim) Then
                        timepriser.L = CDbl(drTimepriser(2).ToString.Trim)
                    End If
                    If IsNumeric(drTimepriser(3).ToString.Trim) Then
                        timepriser.A = CDbl(drTimepriser(3).ToString.Trim)
                    End If
                    If IsNumeric(drTimepriser(4).ToString.Trim) Then
                        timepriser.T = CDbl(drTimepriser(4).ToString.Trim)
                    End If
                    If IsNumeric(drTimepriser(5).ToString.Trim) Then
                        timepriser.R = CDbl(drTimepriser(5).ToString.Trim)
                    End If
                Loop
                drTimepriser.Close()
                drTimepriser = Nothing
            End Using

            Return timepriser
        End Function
    End Class

    ''' <summary>
    ''' Column 0 fills P, followed by V, L, A, T and R in that order, and any field never set stays
    ''' 0.
    ''' </summary>
    Public Class Timepriser
        Public P As Double = 0
        Public V As Double = 0
        Public L As Double = 0
        Public A As Double = 0
        Public T As Double = 0
        Public R As Double = 0
    End Class

End Namespace
