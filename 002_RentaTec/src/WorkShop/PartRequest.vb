' Enumerations classify lines and their edit or delete permissions, and a class holds two status
' strings. Nothing in this file sets or checks these values.
Namespace WorkShop
    Public Enum LineType
        PartLine
        PriceLine
        TextLine
        Other
    End Enum

    Public Enum PartLineType
        BLDCanEditAndDelete
    End Enum

    Public Enum PriceLineType
        BLBCanEditAndDelete
        BOBCanEditAndDelete
    End Enum

    Public Enum TextLineType
        TXTCanEditAndDelete
        TXFCanDelete
        TXRCanDelete
    End Enum

    ''' <summary>
    ''' Both fields are public and have no initializer, so they start as Nothing until a caller
    ''' assigns them.
    ''' </summary>
    Public Class SluttmeldStatus

        Public MomsStatus As String
        Public RestStatus As String


    End Class
End Namespace
