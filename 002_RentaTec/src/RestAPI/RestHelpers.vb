' Thin HttpWebRequest wrapper that sends GET and form-encoded POST requests carrying a key given
' to the constructor, and returns the reply body as UTF-8 text. The svvauth field must be set
' before GetRest is called, because it chooses which authorization header is sent. PostRest lets
' network and HTTP-status exceptions reach its caller, while GetRest swallows them and returns "".
Imports System.Text
Imports System.Net
Imports System.IO
Namespace RestAPI


    Public Class RestHelpers
        Private key As String
        Public svvauth As Boolean = False

        ''' <summary>
        ''' The ServicePointManager settings are process-wide, so creating any instance changes them
        ''' for every later request in the application. Assigning Tls12 replaces, rather than adds
        ''' to, any protocols enabled before.
        ''' </summary>
        Sub New(Optional token As String = "")
            key = token

            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Net.ServicePointManager.Expect100Continue = True

        End Sub

        Public Function PostRest(endpoint As String, datastr As String) As String
            Dim postData As String = datastr
            ' ASCII encoding turns any non-ASCII character into "?", so callers must escape the
            ' body first. ContentLength is taken from the byte count, not the string length.
            Dim byteArray = System.Text.Encoding.ASCII.GetBytes(postData)
            Dim dataStream As Stream
            Dim request As Net.HttpWebRequest
            Dim response As Net.HttpWebResponse

            Dim responseText As String = ""
            request = Net.HttpWebRequest.Create(endpoint)
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = byteArray.Length
            request.Headers.Add("Authorization", "Bearer " & key)
            request.Method = "POST"

            dataStream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()

            ' GetResponse throws a WebException for error statuses. That exception is not caught
            ' here, so it reaches the caller's Try.
            response = CType(request.GetResponse(), Net.HttpWebResponse)

            Dim encoding As Encoding = encoding.GetEncoding("utf-8")
            Dim stream As System.IO.Stream = response.GetResponseStream()
            Dim reader As New StreamReader(stream, encoding)
            Dim readResult As String = reader.ReadToEnd()
            response.Close()

            responseText = readResult

            Return responseText

        End Function

        Public Function GetRest(endpoint) As String
            Dim response As HttpWebResponse
            Dim responseText As String = ""
            Dim request As HttpWebRequest = WebRequest.Create(endpoint)
            ' With svvauth at its default of False, the bearer header is sent. When it is True,
            ' the same key goes in an "SVV-Authorization: Apikey" header instead.
            If svvauth Then
                request.Headers.Add("SVV-Authorization", "Apikey " & key)
            Else
                request.Headers.Add("Authorization", "Bearer " & key)
            End If

            request.Method = "GET"

            ' Any failure, including an error HTTP status, leaves responseText as "", which the
            ' Consent methods treat as "no result".
            Try
                response = request.GetResponse()

                Dim encoding As Encoding = encoding.GetEncoding("utf-8")
                Dim stream As Stream = response.GetResponseStream()
                Dim reader As New StreamReader(stream, encoding)
                Dim readResult As String = reader.ReadToEnd()
                responseText = readResult

                response.Close()
                reader.Close()
                stream.Close()

            Catch ex As Exception
            End Try

            Return responseText
        End Function
    End Class

End Namespace
