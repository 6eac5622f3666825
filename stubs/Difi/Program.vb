' Stand-in for the open data hotel's type-approval dataset (hotell.difi.no, api/json/vegvesen/utek), answering a
' look-up by chassis number (understellsnr) from its own few vehicles in the dataset's JSON form (posts, entries).
' Usage: Difi.exe [port] (default 8114), listening on 127.0.0.1.
Imports System.Net
Imports System.Text

''' <summary>
''' Serves only two fixed vehicles, so any other chassis number gets posts 0 and no entries, unlike
''' the full dataset; page and pages are always 1 whatever the request asks.
''' </summary>
Module Program
    ReadOnly Fields As String() = {"understellsnr", "typegodkjenningsnr", "modellbetegnelse", "farge", "reg_aar", "reg1g", "reg_forsteg_norge",
        "siste_reg_dato", "sist_pkk_godkjent", "neste_pkk", "avreg_dato", "vrakpant_utbetalt", "bruktimportert"}
    ReadOnly Vehicles As String()() = {
        New String() {"WVWZZZ1KZ9W000001", "e1*2001/116*0211*12", "GOLF", "Grå", "2009", "2009-05-02", "2009-05-02", "2020-01-15", "2023-04-12", "2025-04-30", "", "", "N"},
        New String() {"YV1SW61R021000002", "e4*98/14*0065*03", "V70", "Blå", "2002", "2001-11-20", "2002-02-11", "2015-08-03", "2019-03-01", "2021-03-31", "2021-06-01", "J", "J"}}

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 0, args(0), "8114") & "/")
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
        type = "application/json"
        If request.Url.AbsolutePath <> "/api/json/vegvesen/utek" Then status = 404 : Return "{}"
        Dim nr = If(request.QueryString("understellsnr"), "").Trim.ToUpper
        Dim found = Vehicles.Where(Function(v) v(0) = nr).Select(Function(v) "{" & String.Join(",", Fields.Select(Function(f, i) """" & f & """:""" & v(i) & """")) & "}").ToList
        Return "{""posts"":" & found.Count & ",""page"":1,""pages"":1,""entries"":[" & String.Join(",", found) & "]}"
    End Function
End Module
