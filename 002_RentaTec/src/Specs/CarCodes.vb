' Declares an empty CarCode list and a CarCode with only two private strings.
Namespace Specs
    Public Class CarCodes : Inherits List(Of CarCode)

    End Class


    Public Class CarCode
        Private m_code As String = ""
        Private m_desc As String = ""

    End Class
End Namespace
