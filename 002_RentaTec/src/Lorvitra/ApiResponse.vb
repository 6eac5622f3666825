' Holds an API reply as strings: HTTP response code, status code, message and uuid, plus a list of
' ResponseError entries describing each error's category, field, message, resource and type.
Option Strict On
Option Explicit On
Option Infer Off

Imports Newtonsoft.Json

Namespace Lorvitra

    Public Class ApiResponse

        Property http_resp_code As String
        Property errors As List(Of ResponseError)
        Property message As String
        Property statusCode As String
        Property uuid As String

        Public Class ResponseError

            Property category As String
            Property field As String
            Property message As String
            Property resource As String
            Property type As String

        End Class
    End Class

End Namespace
