' Stand-in for the dealer service that Lorvitra.LorvitraAPI and Lorvitra.LorvitraKampanje call: its
' OAuth token endpoint (authorization_code and refresh_token grants, client checked by Basic auth)
' and its service-campaign look-up by VIN (Bearer token and x-mme-organisation), answering from its
' own small data. Usage: LorvitraApi.exe [port] (default 8108); root_url is http://127.0.0.1:port,
' base_url is http://127.0.0.1:port/api.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Module Program
    ' The client that may exchange codes, and the users that the login page would hand out codes for.
    Const ClientId As String = "lordevan"
    Const ClientSecret As String = "lordevan-hemmelig"
    Const RedirectUri As String = "http://localhost/lordevan/auth"
    ReadOnly Codes As New Dictionary(Of String, String()) From {
        {"kode-ola", {"OLA", "lordevan-bil"}}, {"kode-kari", {"KARI", "lordevan-verksted"}}}
    ReadOnly AccessTokens As New Dictionary(Of String, String())
    ReadOnly RefreshTokens As New Dictionary(Of String, String())

    ' Service campaigns by VIN.
    ReadOnly Campaigns As New Dictionary(Of String, Object()) From {
        {"LDVTEST1234567890", {
            Campaign("3A21", "RECALL", "Bytte av bremseslange", "RECALL_NOT_SERVICED_YET", "2023-03-01", "2026-12-31",
                     CampaignVariant("01", "Bremseslange foran", {Operation("3A21-01", "Bytt bremseslange", "0.8", False)}, {Part("LV-100-2001", "Bremseslange", "2")})),
            Campaign("4B07", "SERVICE", "Programvareoppdatering motor", "RECALL_ALREADY_SERVICED", "2022-05-01", "2025-05-01",
                     CampaignVariant("01", "Oppdatering", {Operation("4B07-01", "Last inn programvare", "0.5", False), Operation("4B07-02", "Prøvekjøring", "0.2", True)}, {}))}},
        {"LDVTEST0987654321", {
            Campaign("3A21", "RECALL", "Bytte av bremseslange", "RECALL_SCRAPPED", "2023-03-01", "2026-12-31",
                     CampaignVariant("01", "Bremseslange foran", {Operation("3A21-01", "Bytt bremseslange", "0.8", False)}, {}))}}}

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 0, args(0), "8108") & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Try
                Handle(context)
            Catch ex As Exception
                Try
                    Reply(context, 500, New With {.message = ex.Message, .statusCode = "500"})
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        Dim path = request.Url.AbsolutePath
        If request.HttpMethod = "POST" AndAlso path = "/oauth/token" Then
            Dim basic = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ClientId & ":" & ClientSecret))
            If request.Headers("Authorization") <> basic Then Reply(context, 401, New With {.error = "invalid_client"}) : Return
            Dim q = request.QueryString
            Dim user As String() = Nothing
            Select Case q("grant_type")
                Case "authorization_code"
                    If q("redirect_uri") <> RedirectUri OrElse Not Codes.TryGetValue(If(q("code"), ""), user) Then Reply(context, 400, New With {.error = "invalid_grant"}) : Return
                Case "refresh_token"
                    If Not RefreshTokens.TryGetValue(If(q("refresh_token"), ""), user) Then Reply(context, 400, New With {.error = "invalid_grant"}) : Return
                    RefreshTokens.Remove(q("refresh_token"))
                Case Else
                    Reply(context, 400, New With {.error = "unsupported_grant_type"}) : Return
            End Select
            Dim access = Guid.NewGuid().ToString("N"), refresh = Guid.NewGuid().ToString("N")
            AccessTokens(access) = user
            RefreshTokens(refresh) = user
            Reply(context, 200, New With {.access_token = access, .refresh_token = refresh, .sub = user(0), .defaultDomain = user(1), .expires_in = 3600, .token_type = "bearer"})
            Return
        End If
        Dim m = Regex.Match(path, "^/api/vehicles/vins/([^/]+)/servicecampaigns$")
        If request.HttpMethod = "GET" AndAlso m.Success Then
            Dim auth = If(request.Headers("Authorization"), "")
            If Not auth.StartsWith("Bearer ") OrElse Not AccessTokens.ContainsKey(auth.Substring(7)) Then
                Reply(context, 401, Failure("401", "UNAUTHORIZED", "Authorization", "The access token is missing or not valid.")) : Return
            End If
            If If(request.Headers("x-mme-organisation"), "") = "" Then
                Reply(context, 400, Failure("400", "BAD_REQUEST", "x-mme-organisation", "The organisation header is missing.")) : Return
            End If
            Dim list As Object() = Nothing
            If Not Campaigns.TryGetValue(m.Groups(1).Value.ToUpperInvariant(), list) Then
                Reply(context, 404, Failure("404", "NOT_FOUND", "vin", "No vehicle with VIN " & m.Groups(1).Value & ".")) : Return
            End If
            Reply(context, 200, list)
            Return
        End If
        Reply(context, 404, Failure("404", "NOT_FOUND", "path", "No such resource."))
    End Sub

    Sub Reply(context As HttpListenerContext, status As Integer, body As Object)
        Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body))
        context.Response.StatusCode = status
        context.Response.ContentType = "application/json; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    Function Failure(code As String, category As String, field As String, message As String) As Object
        Return New With {.errors = {New With {category, field, message, .resource = "servicecampaigns", .type = "ERROR"}},
                         message, .statusCode = code, .uuid = Guid.NewGuid().ToString()}
    End Function

    Function Campaign(number As String, type As String, description As String, status As String, start As String, [end] As String, ParamArray variants() As Object) As Object
        Return New With {.campaignNumber = number, .campaignType = type, description,
                         .campaignDescriptions = New With {description, .locale = "no-NO"},
                         .startDate = start, .endDate = [end], .statusVin = status, .campaignVariants = variants}
    End Function

    Function CampaignVariant(number As String, description As String, operations As Object(), parts As Object()) As Object
        Return New With {.campaignVariantNumber = number, description, .campaignOperations = operations, .campaignParts = parts,
                         .campaignSublets = New Object() {},
                         .campaignVariantDescriptions = {New With {description, .fullDescription = description, .locale = "no-NO"}},
                         .validToDate = "2026-12-31"}
    End Function

    Function Operation(code As String, description As String, hours As String, isOptional As Boolean) As Object
        Return New With {.operationCode = code, description, .operationHours = hours, .optional = isOptional, .groupId = "1", .orderId = "1"}
    End Function

    Function Part(number As String, description As String, quantity As String) As Object
        Return New With {.partNumber = number, description, quantity, .maxQuantity = quantity, .groupId = "1", .orderId = "1"}
    End Function
End Module
