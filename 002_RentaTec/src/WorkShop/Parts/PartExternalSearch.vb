' Declares the PartExternalSearch class in WorkShop.Parts; the class has no members.
Namespace WorkShop.Parts
Public Class PartExternalSearch
End Class
End Namespace
