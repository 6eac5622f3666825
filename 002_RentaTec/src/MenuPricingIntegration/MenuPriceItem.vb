Namespace MenuPricingIntegration
    ''' <summary>
    ''' One line of a menu-pricing file, as LorvitraMenuPricing.ImportMenuPricing reads it.
    ''' </summary>
    Public Class MenuPriceItem
        Public Enum MenuPriceItemType
            Work
            Part
        End Enum

        Public Property ItemCode As String
        Public Property ItemDesc As String
        Public Property ItemAmount As String
        Public Property ItemTimeValue As String
        Public Property ItemType As MenuPriceItemType
    End Class
End Namespace
