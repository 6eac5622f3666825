' Stand-in for the road authority's web site (www.vegvesen.no): the vehicle information page, the EU-kontroll
' deadline page and the vehicle data JSON API (enkeltoppslag/kjoretoydata, header "SVV-Authorization: Apikey ..."),
' answering from its own few vehicles. Usage: Vegvesen.exe [port] (default 8113), listening on 127.0.0.1.
Imports System.Net
Imports System.Text

Module Program
    ' Registration number, chassis number, last approved and next deadline (yyyy-mm-dd, "" when none), status.
    ReadOnly Vehicles As String()() = {
        New String() {"EK12345", "WVWZZZ1KZ9W000001", "2023-04-12", "2025-04-30", "REGISTRERT"},
        New String() {"DN98765", "YV1SW61R021000002", "2019-03-01", "2021-03-31", "AVREGISTRERT"},
        New String() {"EL10001", "5YJ3E7EB0KF000003", "", "2027-06-01", "REGISTRERT"}}

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 0, args(0), "8113") & "/")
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

    Function Find(column As Integer, key As String) As String()
        Return Vehicles.FirstOrDefault(Function(v) v(column) = If(key, "").Trim.ToUpper)
    End Function

    ' dd.mm.yyyy from yyyy-mm-dd.
    Function Norsk(d As String) As String
        Return d.Substring(8, 2) & "." & d.Substring(5, 2) & "." & d.Substring(0, 4)
    End Function

    Function Answer(request As HttpListenerRequest, ByRef status As Integer, ByRef type As String) As String
        Dim path = request.Url.AbsolutePath
        If path.StartsWith("/ws/") Then
            ' Any SVV-Authorization value that starts with "Apikey " is accepted here, because the
            ' key itself is never checked; the road authority's real API validates the key before
            ' it answers.
            If Not If(request.Headers("SVV-Authorization"), "").StartsWith("Apikey ") Then status = 403 : Return "Mangler API-nøkkel"
            type = "application/json"
            Dim v = Find(1, request.QueryString("understellsnummer"))
            If v Is Nothing Then Return "{}"
            Dim kontroll = If(v(2) = "", "", """periodiskKjoretoyKontroll"":{""kontrollfrist"":""" & v(3) & """,""sistGodkjent"":""" & v(2) & """},")
            Return "{""kjoretoydataListe"":[{""kjoretoyId"":{""kjennemerke"":""" & v(0) & """,""understellsnummer"":""" & v(1) & """}," & kontroll &
                   """registrering"":{""registreringsstatus"":{""kodeVerdi"":""" & v(4) & """}}}]}"
        End If
        Dim regnr = request.QueryString("registreringsnummer")
        Dim car = Find(0, regnr)
        If car Is Nothing Then Return "<html><body><p>Fant ikke kjøretøy med registreringsnummer " & regnr & "</p></body></html>"
        If path.EndsWith("/Kontrollfrist") Then
            Dim utlopt = If(String.CompareOrdinal(car(3), Date.Today.ToString("yyyy-MM-dd")) < 0, " class=""utlopt""", "")
            Return "<html><body><div class=""kontroll""><div><table><tr><th>Sist EU-godkjent</th><td>" & If(car(2) = "", "", Norsk(car(2))) &
                   "</td></tr><tr id=""fristforkontroll""><th>Neste frist for godkjent EU-kontroll</th><td" & utlopt & ">" & Norsk(car(3)) &
                   "</td></tr></table></div></div><a class=""nyheter-linkframe"" href=""http://www.vegvesen.no/Kjoretoy/Kjop+og+salg/Kj%C3%B8ret%C3%B8yopplysninger?registreringsnummer=" &
                   car(0) & """>Kjøretøyopplysninger</a></body></html>"
        End If
        Dim page As New StringBuilder("<html><body><h2>" & car(0) & "</h2>" & vbLf)
        If car(4) = "AVREGISTRERT" Then page.Append("<h3 style=""margin-bottom: 0;"">Avregistrert</h3>" & vbLf)
        page.Append("<dl>" & vbLf & "<dt>Understellsnummer</dt><dd>" & car(1) & "</dd>" & vbLf)
        If car(2) = "" Then
            page.Append("</dl>" & vbLf & "<p>Første kontroll er " & Norsk(car(3)) & "</p>" & vbLf)
        Else
            page.Append("<dt>Sist EU-godkjent</dt><dd>" & Norsk(car(2)) & "</dd>" & vbLf &
                        "<dt>Neste frist for godkjent EU-kontroll</dt><dd>" & Norsk(car(3)) & "</dd>" & vbLf & "</dl>" & vbLf)
        End If
        Return page.Append("</body></html>").ToString
    End Function
End Module
