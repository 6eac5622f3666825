Imports RentaTec.Formats

Namespace MenuPricingIntegration
Public Class LorvitraMenuPricing
    ''' <summary>
    ''' Importerer varer fra fil og retunerer en generisk liste som ikke er fylt inn med merarbeidsteksten.
    ''' </summary>
    ''' <param name="datfile">Full pathe til dat-fil.</param>
    ''' <param name="startEndSign">uttrykk som indikerer start og slutt. pleier å være MENU PRICINGS</param>
    Public Function ImportMenuPricing(datfile As String, startEndSign As String) As List(Of MenuPricingIntegration.MenuPriceItem)
        Dim r As New List(Of MenuPriceItem)
        Dim contents As String = ""

        'Manipulaion av import-linjer
        If IO.File.Exists(datfile) Then
            contents = IO.File.ReadAllText(datfile, System.Text.Encoding.Default)
        Else
            MsgBox("En feil oppstod. Import-fil ble ikke funnet.")
            Return r
        End If

        Dim lines() As String = contents.Split(vbCrLf)
        Dim counterStarted As Boolean = False

        For i As Integer = 0 To lines.Length - 1
            'kaster bort alt etter MENU PRICING er STOPP
            '-------------------------------------------
            If lines(i).Trim.ToUpper = startEndSign.ToUpper Then
                ' The first marker line starts reading and the second one ends it.
                If counterStarted = True Then
                    Exit For
                Else
                    counterStarted = True
                    Continue For
                End If
            End If
            ' Lines under 22 characters after trimming are skipped, blank ones included.
            If lines(i).Trim.Length < 22 Then Continue For

            If counterStarted Then
                Dim lineString As String = lines(i).PadRight(136)
                If lineString.Trim = "" Then Continue For
                Dim item As New MenuPriceItem
                ' The columns are the code from position 1 for 24 characters, the description at
                ' 24 for 82, the time at 106 for 10 and the amount at 116 for 20. A shorter line is
                ' padded with blanks, so its missing columns come out blank.
                item.ItemCode = lineString.Substring(1, 24)
                item.ItemDesc = StringFormats.RensUgyldigKarakter(lineString.Substring(24, 82).Trim)
                item.ItemTimeValue = lineString.Substring(106, 10)
                ' Decimal points become commas so the values follow the comma decimal format.
                item.ItemTimeValue = item.ItemTimeValue.Replace(".", ",")
                item.ItemAmount = lineString.Substring(116, 20)
                item.ItemAmount = item.ItemAmount.Replace(".", ",")
                ' A zero amount marks a work line. Any other amount makes a part line, whose code
                ' is cleaned like the description.
                If item.ItemAmount.Trim = "0,00" Then
                    item.ItemType = MenuPriceItem.MenuPriceItemType.Work
                Else
                    item.ItemType = MenuPriceItem.MenuPriceItemType.Part
                    Dim itemNr As String = item.ItemCode
                    itemNr = StringFormats.RensUgyldigKarakter(itemNr)
                    item.ItemCode = itemNr
                End If

                r.Add(item)
            End If
        Next

        Return r
    End Function
End Class
End Namespace
