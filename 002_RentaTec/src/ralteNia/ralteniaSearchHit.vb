' Holds one search hit as text, with every property defaulting to an empty string. Each property's
' trailing comment names the DB2 column it is filled from.
Namespace ralteNia
    Public Class ralteniaSearchHit
        Public Property PartNumber As String = "" 'LVNRFV
        Public Property PartName As String = "" 'VTXTFF
        Public Property PartPrice As String = "" 'VSPRFF
        Public Property PartBrand As String = "" 'VMRKFF
        Public Property DealerPartStockAmount As String = "" 'LBEHFV
        Public Property DealerName As String = "" 'FORHTXT
        Public Property DealerAddress As String = "" 'FORHADR
        Public Property DealerPhone As String = "" 'FORHT01
        Public Property DealerEmail As String = "" 'FORHEADR

    End Class
End Namespace
