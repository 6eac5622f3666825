' Stand-in for regnr.info's vehicle page (https://regnr.info/<regnr>), with the EU-kontroll deadline and the last
' approval (in a cell's title) for its own few vehicles. Usage: RegnrInfo.exe [port] (default 8115), listening on 127.0.0.1.
Imports System.Net
Imports System.Text

Module Program
    ' Registration number, model, last approved and next deadline (dd.mm.yyyy, "" when none), deregistered.
    ReadOnly Vehicles As String()() = {
        New String() {"EK12345", "Volkswagen Golf", "12.04.2023", "30.04.2025", ""},
        New String() {"DN98765", "Volvo V70", "01.03.2019", "31.03.2021", "J"},
        New String() {"EL10001", "Tesla Model 3", "", "01.06.2027", ""}}

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 0, args(0), "8115") & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim status = 200, type = "text/html", body As String
            Try
                body = Answer(context.Request, status, type)
            Catch ex As Exception
                status = 500 : body = ex.Message
            End Try
            Dim bytes = Encoding.UTF8.GetBytes(body)
            context.Response.StatusCode = status
            context.Response.ContentType = type & "; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Answer(request As HttpListenerRequest, ByRef status As Integer, ByRef type As String) As String
        Dim regnr = request.Url.AbsolutePath.Trim("/"c).ToUpper
        Dim car = Vehicles.FirstOrDefault(Function(v) v(0) = regnr)
        If car Is Nothing Then Return "<html><body><p>Ingen treff på " & regnr & "</p></body></html>"
        Dim page As New StringBuilder("<html><body><h1>" & car(0) & " " & car(1) & "</h1>" & vbLf)
        If car(4) = "J" Then page.Append("<h3 style=""margin-bottom: 0;"">Avregistrert</h3>" & vbLf)
        If car(2) = "" Then
            page.Append("<p>Første kontroll er " & car(3) & "</p>" & vbLf)
        Else
            page.Append("<p>Neste frist er " & car(3) & "</p>" & vbLf & "<table><tr><td>EU-kontroll</td><td title=""" & car(2) & """>Godkjent</td></tr></table>" & vbLf)
        End If
        Return page.Append("</body></html>").ToString
    End Function
End Module
