' Lists two part search kinds. Text has the value 0 and Number has the value 1.
Namespace WorkShop.Parts
    Public Enum PartSearchType
        Text
        Number
    End Enum
End Namespace
