' Stand-in for the consent web service that RestAPI.Consent calls (/api/v1/consents and
' /api/v1/accounts, Bearer API key): a customer's consent flags (1/0), the link to a customer's
' consent form, and the dealer accounts, created from a form post and read back, on its own small
' data. Usage: ConsentApi.exe [port] (default 8109); Consent.base_url is http://127.0.0.1:port/api/v1.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Newtonsoft.Json

Module Program
    Const ApiKey As String = "gdpr-nokkel-lordevan"
    Dim Root As String

    ' Accounts by namespace, with the fields of the form that creates them.
    ReadOnly AccountFields As String() = {"namespace", "name", "vat", "email", "phone", "body", "privacy_url", "terms_url"}
    ReadOnly Accounts As New Dictionary(Of String, Dictionary(Of String, String)) From {
        {"lordevan", New Dictionary(Of String, String) From {{"namespace", "lordevan"}, {"name", "LordeVan Bil AS"}, {"vat", "999888777"},
            {"email", "post@lordevan.example"}, {"phone", "22000000"}, {"body", ""}, {"privacy_url", "https://lordevan.example/personvern"},
            {"terms_url", "https://lordevan.example/vilkar"}}}}

    ' Consents by account and customer: sms, email, marketing, digital_marketing, pkk, service, tier.
    ReadOnly ConsentFlags As String() = {"sms", "email", "marketing", "digital_marketing", "pkk_notifications", "service_notifications", "tier_notifications"}
    ReadOnly Consents As New Dictionary(Of String, Integer()) From {
        {"lordevan/10001", {1, 1, 0, 0, 1, 1, 0}}, {"lordevan/10002", {0, 1, 1, 1, 0, 0, 1}}}

    Sub Main(args As String())
        Root = "http://127.0.0.1:" & If(args.Length > 0, args(0), "8109")
        Dim listener As New HttpListener()
        listener.Prefixes.Add(Root & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Try
                Handle(context)
            Catch ex As Exception
                Try
                    Reply(context, 500, New With {.message = ex.Message})
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        If request.Headers("Authorization") <> "Bearer " & ApiKey Then Reply(context, 401, New With {.message = "Unauthenticated."}) : Return
        Dim path = request.Url.AbsolutePath.TrimEnd("/"c)
        Dim form As Collections.Specialized.NameValueCollection = Nothing
        If request.HttpMethod = "POST" Then
            Using r As New StreamReader(request.InputStream, Encoding.ASCII)
                form = HttpUtility.ParseQueryString(r.ReadToEnd())
            End Using
        End If
        Dim m = Regex.Match(path, "^/api/v1/consents/([^/]+)/([^/]+)$")
        If request.HttpMethod = "GET" AndAlso m.Success Then
            Dim flags As Integer() = Nothing
            If Not Consents.TryGetValue(m.Groups(1).Value & "/" & m.Groups(2).Value, flags) Then Reply(context, 404, New With {.message = "No consent for this customer."}) : Return
            Dim data As New Dictionary(Of String, Object) From {{"account_id", m.Groups(1).Value}, {"customer_id", m.Groups(2).Value}}
            For i = 0 To ConsentFlags.Length - 1
                data(ConsentFlags(i)) = flags(i)
            Next
            Reply(context, 200, New With {data})
        ElseIf request.HttpMethod = "POST" AndAlso path = "/api/v1/consents" Then
            Dim account = If(form("account_id"), ""), customer = If(form("customer_id"), "")
            If Not Accounts.ContainsKey(account) OrElse customer = "" Then Reply(context, 422, New With {.message = "account_id and customer_id must name an account and a customer."}) : Return
            Reply(context, 200, New With {.url = Root & "/skjema/" & account & "/" & customer})
        ElseIf request.HttpMethod = "POST" AndAlso path = "/api/v1/accounts" Then
            If If(form("namespace"), "") = "" OrElse If(form("name"), "") = "" Then Reply(context, 422, New With {.message = "namespace and name are required."}) : Return
            Accounts(form("namespace")) = AccountFields.ToDictionary(Function(f) f, Function(f) If(form(f), ""))
            Reply(context, 201, New With {.url = Root & "/skjema/" & form("namespace")})
        ElseIf request.HttpMethod = "GET" AndAlso path.StartsWith("/api/v1/accounts/") Then
            Dim account As Dictionary(Of String, String) = Nothing
            If Not Accounts.TryGetValue(path.Substring(17), account) Then Reply(context, 404, New With {.message = "No such account."}) : Return
            Reply(context, 200, New With {.data = account})
        Else
            Reply(context, 404, New With {.message = "No such resource."})
        End If
    End Sub

    Sub Reply(context As HttpListenerContext, status As Integer, body As Object)
        Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body))
        context.Response.StatusCode = status
        context.Response.ContentType = "application/json; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub
End Module
