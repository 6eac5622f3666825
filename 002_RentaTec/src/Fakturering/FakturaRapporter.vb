' Reads invoice header, detail and customer rows from three DB2 tables, restricted to an
' invoice-date range. It groups them into one FakturaRapportItem per invoice number, each with its
' detail lines. Rows arrive sorted by date, order number and line sequence. Whenever fakturanr
' changes, a new item starts, and later rows attach to the active item. The detail row marked as
' the invoice's sum line becomes an "MVA" line at 25 % of the invoiced VAT base and sets the
' item's sale price. Sale-type and order-type codes are turned into display text along the way.
Imports IBM.Data.DB2.iSeries


Namespace Fakturering
Public Class FakturaRapporter

    ''' <summary>
    ''' Returns the items in query order, by invoice date and then order number, or an empty list
    ''' when no invoice falls in the range. Time of day in fradato and tildato is ignored, since
    ''' only year, month and day reach the query.
    ''' </summary>
    Public Function HentFakturarapport(ByVal fradato As DateTime, ByVal tildato As DateTime, ByVal server As RentaTec.Iseries.Server) As List(Of FakturaRapportItem)
        Dim res As New List(Of FakturaRapportItem)
        Dim aktivFakturaItem As FakturaRapportItem = Nothing

        Using cmd As New iDB2Command

            Dim sBHDTfra As String = SystemSettings.LibPath & ".BHDT" & Chr(34)
            Dim sBHHDfra As String = SystemSettings.LibPath & ".BHHD" & Chr(34)
            Dim sKundeTab As String = SystemSettings.LibPath & ".RESK" & Chr(34)

            Dim fraDatoInt As Integer = 0
            Dim tilDatoInt As Integer = 0
            Dim reader As iDB2DataReader
            Dim sSQL As String


            fraDatoInt = 0
            tilDatoInt = 0

            'Fraldato og dato setter ned rapporten fra og til dato i med innledede nuller hvisnødvendig 

            Dim fraMM As String = fradato.Month
            ' Month and day are zero-padded to two digits so the concatenation always yields eight
            ' digits, e.g. 5 March 2014 gives "2014" & "03" & "05" = 20140305.
            If fraMM.Length = 1 Then fraMM = "0" & fraMM
            Dim fraDD As String = fradato.Day
            If fraDD.Length = 1 Then fraDD = "0" & fraDD

            Dim tilMM As String = tildato.Month
            If tilMM.Length = 1 Then tilMM = "0" & tilMM
            Dim tilDD As String = tildato.Day
            If tilDD.Length = 1 Then tilDD = "0" & tilDD

            fraDatoInt = CInt(fradato.Year & fraMM & fraDD)
            tilDatoInt = CInt(tildato.Year & tilMM & tilDD)
            'fra og til datoen er samlet i int og vil se ut som eksempel 20141201

            sSQL = "select h.ptypfb ordretype, h.ponrfb ordrenr, h.pregfb regnr, h.pknrfb kundenr, h.pfdtfb fakturadato, h.pfnrfb fakturanr, h.psqtfb sumlinjesekvens, h.pftpfb fakturatype, h.pibnfb innbytteregnr, d.qseqfb linjesekvens, d.qntofb nettobelop, d.qmvbfb mvabelop, d.qtotfb totalbelop, d.qgrlfb mvagrunnlag, d.qorefb oreavrunding, d.qfgrfb fakt_mvagrunnlag, d.qntifb nettopris, d.qtx2fb beloptxt, d.qlsmfb linjesum, d.qmvafb mvakode, k.rnvnfr kundenavn from " & sBHHDfra & " h inner join " & sBHDTfra & " d on d.qonrfb=h.ponrfb inner join " & sKundeTab & " k on k.rktofr=h.pknrfb where h.pfdtfb between " & fraDatoInt & " and " & tilDatoInt & " order by h.pfdtfb asc, h.ponrfb asc, d.qseqfb asc"

            cmd.CommandText = sSQL
            cmd.Connection = server.Connection

            Dim sLastFaktura As String = ""
            Dim bNewFaktura As Boolean
            Dim sFakturanr As String
            Dim fakturaItem As FakturaRapportItem
            Dim fakturaItemDetail As FakturaRapportItem.DetaljeLinje
            reader = cmd.ExecuteReader

            Do While reader.Read = True
                'Flytter sjekken på ny faktura id til det starter, denne setter ny faktura

                sFakturanr = reader("fakturanr")

                bNewFaktura = False
                ' A row starts a new item whenever its fakturanr differs from the previous row's,
                ' so rows of one invoice must be consecutive or the invoice splits into several
                ' items.
                If sLastFaktura <> sFakturanr Then bNewFaktura = True Else bNewFaktura = False
                sLastFaktura = sFakturanr

                If bNewFaktura = True Then
                    fakturaItem = New FakturaRapportItem

                    With fakturaItem
                        .Fakturanr = sFakturanr
                        ' FakturaDato is parsed as yyyyMMdd, so "20140305" gives 2014, 3, 5. Any
                        ' other length, a non-numeric part or an impossible date leaves
                        ' FakturaDatoType as Nothing, which for DateTime is DateTime.MinValue.
                        .FakturaDato = reader("fakturadato")

                        'Skiller forne dato til en datetype for å styre på datosortering senere)

                        If .FakturaDato.Length = 8 Then
                            Dim fakta As DateTime
                            Try
                                Dim nyDatoAar As Integer = CInt(.FakturaDato.Substring(0, 4))
                                Dim nyDatoMnd As Integer = CInt(.FakturaDato.Substring(4, 2))
                                Dim nyDatoDay As Integer = CInt(.FakturaDato.Substring(6, 2))
                                fakta = New DateTime(nyDatoAar, nyDatoMnd, nyDatoDay)
                                .FakturaDatoType = fakta
                            Catch ex As Exception
                                .FakturaDatoType = Nothing
                            End Try
                        Else
                            .FakturaDatoType = Nothing
                        End If

                        .Kundenavn = reader("kundenavn")
                        .Kundenr = reader("kundenr")

                        .Regnr = reader("regnr")
                        ' Fakturatype first takes the raw ordretype; the Select below replaces it
                        ' only for "F" and "C", so any other code stays as read.
                        .Fakturatype = reader("ordretype")

                        ' Unknown fakturatype codes give a single space as Salgstype.
                        Select Case reader("fakturatype")
                            Case "NB"
                                .Salgstype = "NYBIL"
                            Case "BB"
                                .Salgstype = "BRUKTBIL"
                            Case "IB"
                                .Salgstype = "INNBYTTE"
                            Case "EB"
                                .Salgstype = "EL-BIL"
                            Case "GF"
                                .Salgstype = "VAREKJØP"
                            Case Else
                                .Salgstype = " "
                        End Select

                        Select Case reader("ordretype")
                            Case "F"
                                .Fakturatype = "Faktura"
                            Case "C"
                                .Fakturatype = "Kreditnota"
                        End Select

                        'Dette kan bites i haugen og sjekken inn enklere, men strukturerer det slik nå slik at det blir mindre krøll.

                        fakturaItemDetail = New FakturaRapportItem.DetaljeLinje

                        'Inderigaste sjekk om detaljen er mva og ikke noe med varer å gjøre
                        With fakturaItemDetail
                            ' The row whose linjesekvens equals the header's sumlinjesekvens is
                            ' the sum line. Its Belop is 25 % of fakt_mvagrunnlag, e.g. 1000 gives
                            ' 250, and its totalbelop becomes the item's Salgspris.
                            If reader("sumlinjesekvens") = reader("linjesekvens") Then

                                'Her legges sumlinjen som beskriver MVA til - det er sumlinjen i db - etter linjene med salgsvarer

                                .Sekvens = reader("linjesekvens")
                                .Tekst = "MVA"
                                .Belop = CDbl(reader("fakt_mvagrunnlag")) * 0.25
                                fakturaItem.Salgspris = reader("totalbelop")
                            Else
                                .Sekvens = reader("linjesekvens")
                                .Tekst = reader("beloptxt")
                                .Belop = reader("linjesum")
                            End If
                        End With

                        ' The first row of an invoice always becomes its first detail line here,
                        ' so no row is lost when a new item starts.
                        .DetaljeLinjer.Add(fakturaItemDetail)
                    End With

                    res.Add(fakturaItem)
                    ' Following rows of the same invoice attach to aktivFakturaItem.
                    aktivFakturaItem = fakturaItem

                Else

                    'Ikke ny faktura, det her er ikke første rad så linjen legges til forrige faktura

                    Dim fakturaItemDetail2 As New FakturaRapportItem.DetaljeLinje

                    With fakturaItemDetail2

                        ' Same sum-line rule as for the first row, so a change to the MVA
                        ' calculation has to be made in both branches.
                        If reader("sumlinjesekvens") = reader("linjesekvens") Then

                            'Her legges sumlinjen som beskriver MVA til - det er sumlinjen i db - etter linjene med salgsvarer

                            .Sekvens = reader("linjesekvens")
                            .Tekst = "MVA"
                            .Belop = CDbl(reader("fakt_mvagrunnlag")) * 0.25
                            aktivFakturaItem.Salgspris = reader("totalbelop")
                        Else
                            .Sekvens = reader("linjesekvens")
                            .Tekst = reader("beloptxt")
                            .Belop = reader("linjesum")
                        End If

                    End With
                    ' Without an active item the detail line is not added and a message box is
                    ' shown instead.
                    If aktivFakturaItem IsNot Nothing Then
                        aktivFakturaItem.DetaljeLinjer.Add(fakturaItemDetail2)
                    Else
                        MsgBox("ListeItem er NULL")
                    End If
                End If
            Loop

            ' The reader is closed explicitly; the Using block disposes only the command, and the
            ' connection stays with server.
            reader.Close()
            reader = Nothing

        End Using

        Return res
    End Function

    ''' <summary>
    ''' One report entry per invoice number. Values are kept as text as read, except
    ''' FakturaDatoType, the parsed date used for date ordering.
    ''' </summary>
    Public Class FakturaRapportItem
        Public Property Fakturanr As String
        Public Property FakturaDato As String
        Public Property FakturaDatoType As DateTime
        Public Property Regnr As String
        Public Property Kundenr As String
        Public Property Kundenavn As String
        Public Property Salgspris As String
        Public Property Salgstype As String
        Public Property Fakturatype As String


        ''' <summary>
        ''' Initialised for each new item, so detail lines can be added right after New.
        ''' </summary>
        Public Property DetaljeLinjer As New List(Of DetaljeLinje)

        Public Class DetaljeLinje
            Public Property Sekvens As Integer
            Public Property Tekst As String
            ''' <summary>
            ''' Holds either the line sum or the computed MVA amount, both turned into text on
            ''' assignment.
            ''' </summary>
            Public Property Belop As String
        End Class
    End Class

End Class
End Namespace
