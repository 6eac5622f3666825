' Declares JobOrderline in WorkShop as a class with no members.
Namespace WorkShop

    Public Class JobOrderline




#Region "Parameters"


#End Region
    End Class
End Namespace
