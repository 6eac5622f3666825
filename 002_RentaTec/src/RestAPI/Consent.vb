' Client for a consent REST service. The shared GetToken runs a stored procedure over an IBM i DB2
' connection to obtain a bearer token. The instance methods take that token, build an endpoint
' from the configured base address and call RestHelpers with a GET or a form POST. They then map
' the JSON reply's "data" object or "url" field onto ConsentOptions, ConsentAccount or a string.
' Errors from the HTTP call are caught and discarded, so a failed call yields an object with unset
' properties or an empty string rather than an exception. The only shared state is the read-only
' URL fields.
Imports Newtonsoft
Imports IBM.Data.DB2.iSeries

Namespace RestAPI


    Public Class Consent

        ''' <summary>
        ''' The POST and GET consent endpoints share one base URL. GetConsent appends
        ''' "/account/customer" to it. The service's address is the appSetting Consent.base_url.
        ''' </summary>
        Shared ReadOnly consentAPI As String = If(Configuration.ConfigurationManager.AppSettings("Consent.base_url"), "https://consent.example/api/v1")
        ''' <summary>
        ''' The POST and GET consent URLs are identical; the HTTP method alone tells the two
        ''' operations apart.
        ''' </summary>
        Shared ReadOnly post_consentAPI As String = consentAPI & "/consents"
        Shared ReadOnly get_consentAPI As String = consentAPI & "/consents"
        ''' <summary>
        ''' This URL ends with a slash so that GetAccount can append the id directly. For example,
        ''' id "42" gives base &amp; "/accounts/42".
        ''' </summary>
        Shared ReadOnly get_accountAPI As String = consentAPI & "/accounts/"
        ''' <summary>
        ''' This URL has no trailing slash; it is the target of CreateAccount's POST.
        ''' </summary>
        Shared ReadOnly post_createaccountAPI As String = consentAPI & "/accounts"


        ''' <summary>
        ''' All values are strings, including the yes/no style consents. They are filled by
        ''' converting JToken values, so a key missing from the reply leaves its property Nothing.
        ''' </summary>
        Public Class ConsentOptions
            Public Property AccountID As String
            Public Property CustomerID As String
            Public Property SMS As String
            Public Property Email As String
            Public Property Marketing As String
            Public Property DigitalMarketing As String
            Public Property PKK_Notification As String
            Public Property Service_Notification As String
            Public Property Tier_Notification As String
        End Class

        ''' <summary>
        ''' ForesporselTekst is never sent by CreateAccount and never read from the reply.
        ''' GetAccount sets it locally.
        ''' </summary>
        Public Class ConsentAccount
            Public Property UrlNamespace As String
            Public Property FirmaNavn As String
            Public Property OrgNr As String
            Public Property Epost As String
            Public Property Telefon As String
            Public Property PersonvernUrl As String
            Public Property VilkaarUrl As String
            Public Property SkjemaTekst As String
            Public Property ForesporselTekst As String
        End Class

        ''' <summary>
        ''' The three parameters are bound by position to the three "?" placeholders, so the order
        ''' of the Add calls matters. The second parameter is sent empty, and after the call it
        ''' holds the value returned as the token.
        ''' </summary>
        Public Shared Function GetToken(server As Iseries.Server) As String
            Dim token As String = ""

            ' Using disposes only the command. The connection belongs to the server object and
            ' stays open.
            Using cmd As New iDB2Command
                cmd.CommandText = "Call ixnera.dap209r(?,?,?)"
                cmd.Connection = server.Connection
                Dim param1 As New iDB2Parameter("id", CType(7, iDB2DbType))
                param1.Direction = ParameterDirection.InputOutput
                param1.Value = "gdpr_skjema"
                Dim param2 As New iDB2Parameter("apikey", CType(7, iDB2DbType))
                param2.Direction = ParameterDirection.InputOutput
                param2.Value = ""
                Dim param3 As New iDB2Parameter("kode", CType(7, iDB2DbType))
                param3.Direction = ParameterDirection.InputOutput
                param3.Value = "01"

                With cmd.Parameters
                    .Add(param1)
                    .Add(param2)
                    .Add(param3)
                End With
                cmd.ExecuteNonQuery()

                ' Trim removes any spaces around the value the procedure wrote back.
                token = param2.Value.ToString.Trim
            End Using
            Return token

        End Function

        ''' <summary>
        ''' For example, account_id "A1" and customer_id "C9" give base &amp; "/consents/A1/C9". If
        ''' the call fails or the reply is empty, the result is a new ConsentOptions with every
        ''' property Nothing.
        ''' </summary>
        Public Function GetConsent(account_id As String, customer_id As String, token As String) As ConsentOptions
            Dim rest_endpoint As String = get_consentAPI & "/" & account_id & "/" & customer_id
            Dim rest As String
            Dim ro As New ConsentOptions
            rest = ""

            ' GetRest already returns "" on failure. This Catch additionally covers errors in
            ' constructing the helper, and in both cases rest stays "".
            Try
                Dim helper As New RestApi.RestHelpers(token)
                rest = helper.GetRest(rest_endpoint)
            Catch ex As Exception

            End Try


            If rest <> "" Then
                Dim Result As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(rest)
                Dim jData As Newtonsoft.Json.Linq.JToken = Result.SelectToken("data")

                With ro
                    ' The JSON keys are snake_case. Each JToken is converted to String by the
                    ' implicit narrowing conversion.
                    .AccountID = jData.SelectToken("account_id")
                    .CustomerID = jData.SelectToken("customer_id")
                    .SMS = jData.SelectToken("sms")
                    .Email = jData.SelectToken("email")
                    .Marketing = jData.SelectToken("marketing")
                    .DigitalMarketing = jData.SelectToken("digital_marketing")
                    .PKK_Notification = jData.SelectToken("pkk_notifications")
                    .Service_Notification = jData.SelectToken("service_notifications")
                    .Tier_Notification = jData.SelectToken("tier_notifications")
                End With

            End If

            Return ro
        End Function

        ''' <summary>
        ''' The ids are concatenated into the form body as given, without escaping. The method
        ''' returns the reply's "url" value, or "" when the POST produced no text.
        ''' </summary>
        Public Function GetConsentLinkUrl(account_id As String, customer_id As String, token As String) As String
            Dim result As String
            Dim rest_url As String = ""
            result = ""

            Try

                Dim helper As New RestApi.RestHelpers(token)
                Dim data As String = "account_id=" & account_id & "&customer_id=" & customer_id
                result = helper.PostRest(post_consentAPI, data)
            Catch ex As Exception

            End Try

            If result <> "" Then
                Dim RestResult As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(result)
                ' If the reply has no "url" key, this is Nothing, so the caller can receive
                ' Nothing rather than "".
                Dim urlresult As String = RestResult.SelectToken("url")

                rest_url = urlresult
            End If

            Return rest_url
        End Function

        ''' <summary>
        ''' No return type is declared, but the value returned is always rest_url: the reply's
        ''' "url", or "" on failure.
        ''' </summary>
        Public Function CreateAccount(account As ConsentAccount, token As String)
            Dim result As String
            Dim rest_url As String = ""
            result = ""

            Try
                Dim helper As New RestApi.RestHelpers(token)

                ' Each value is percent-escaped, and Nothing becomes "". For example, "A & B" is
                ' sent as "A%20%26%20B". The escaped text stays ASCII, which PostRest's ASCII
                ' encoding requires.
                Dim f = Function(v As String) Uri.EscapeDataString(If(v, ""))
                Dim accountform As String = "namespace=" & f(account.UrlNamespace) & "&name=" & f(account.FirmaNavn) &
                    "&vat=" & f(account.OrgNr) & "&email=" & f(account.Epost) & "&phone=" & f(account.Telefon) &
                    "&body=" & f(account.SkjemaTekst) & "&privacy_url=" & f(account.PersonvernUrl) & "&terms_url=" & f(account.VilkaarUrl)

                result = helper.PostRest(post_createaccountAPI, accountform)

            Catch ex As Exception

            End Try

            If result <> "" Then
                Dim RestResult As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(result)
                Dim urlresult As String = RestResult.SelectToken("url")

                rest_url = urlresult
            End If

            Return rest_url
        End Function

        ''' <summary>
        ''' The reply's "data" keys map to properties as follows: name→FirmaNavn, vat→OrgNr,
        ''' body→SkjemaTekst, privacy_url→PersonvernUrl, terms_url→VilkaarUrl.
        ''' </summary>
        Public Function GetAccount(account_id As String, token As String) As ConsentAccount
            Dim rest_endpoint As String = get_accountAPI & account_id

            Dim rest As String
            Dim ro As New ConsentAccount
            rest = ""

            Try
                Dim helper As New RestApi.RestHelpers(token)
                rest = helper.GetRest(rest_endpoint)
            Catch ex As Exception

            End Try

            If rest <> "" Then
                Dim Result As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(rest)
                Dim jData As Newtonsoft.Json.Linq.JToken = Result.SelectToken("data")

                With ro
                    .UrlNamespace = jData.SelectToken("namespace")
                    .FirmaNavn = jData.SelectToken("name")
                    .Epost = jData.SelectToken("email")
                    .Telefon = jData.SelectToken("phone")
                    .OrgNr = jData.SelectToken("vat")
                    .SkjemaTekst = jData.SelectToken("body")
                    ' In VB, Nothing = "" is True, so this default text replaces both an empty
                    ' body and a missing one.
                    If .SkjemaTekst = "" Then
                        .SkjemaTekst = "Ved å gi oss din godkjenning til å kommunisere med deg vil du motta informasjon som inneholder nyheter, innsikt, invitasjoner, kundeinformasjon med mer. Du velger selv hvilken informasjon du ønsker fra listen under. "
                    End If

                    .PersonvernUrl = jData.SelectToken("privacy_url")
                    .VilkaarUrl = jData.SelectToken("terms_url")
                    ' This text is fixed here regardless of the reply, and it is set only when the
                    ' reply was non-empty.
                    .ForesporselTekst = "(test) Hei. Vil du fortsatt motta meldinger fra oss?"
                End With

            End If

            Return ro
        End Function

    End Class

End Namespace
