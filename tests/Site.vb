' Starts the site with the start script, on ports of its own, from a copy of the web root with a fresh database,
' and stops it when the tests are done.
Public Class Site
    Implements IDisposable

    Public Const Address As String = "http://127.0.0.1:18080"
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "datareport-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim repository = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Run($"mkdir -p '{Folder}' && cp -r '{repository}/src' '{Folder}/' && rm -f '{Folder}/src/App_Data/app.db' && " &
            $"ROOT='{Folder}/src' NO_BUILD=1 PORT=18080 FCGI_PORT=19000 API_PORT=19100 '{repository}/start.sh'")
        Using client As New HttpClient
            For attempt = 1 To 120
                Threading.Thread.Sleep(500)
                If client.GetAsync(Address & "/default.aspx").Result.StatusCode = HttpStatusCode.Unauthorized Then Return
            Next
        End Using
        Throw New TimeoutException("The site did not start")
    End Sub

    ' Runs SQL on the site's database and returns what sqlite3 prints.
    Public Function Query(sql As String) As String
        Return Run($"sqlite3 '{Folder}/src/App_Data/app.db' ""{sql}""").Trim()
    End Function

    ' Serves TLS on the port, with a certificate of its own that the machine doesn't trust, until the site stops.
    Public Sub ServeUntrustedTls(port As Integer)
        Run($"cd '{Folder}/run' && openssl req -x509 -newkey rsa:2048 -nodes -keyout tls.key -out tls.crt -subj /CN=127.0.0.1 -days 1 2>/dev/null && " &
            $"{{ openssl s_server -accept {port} -cert tls.crt -key tls.key -www >/dev/null 2>&1 & echo $! > tls.pid; }} && sleep 1")
    End Sub

    Private Shared Function Run(command As String) As String
        Dim info As New ProcessStartInfo("bash", "-c " & "'" & command.Replace("'", "'\''") & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using process = Diagnostics.Process.Start(info)
            Dim output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run($"kill $(cat '{Folder}'/run/*.pid); rm -rf '{Folder}'")
    End Sub
End Class

' A browser signed in as one account: it keeps its session cookie and posts the page's hidden fields back.
Public Class Browser
    Private ReadOnly client As HttpClient
    Public Html As String
    Public Location As Uri

    Public Sub New(account As String)
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site.Address)}
        client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(account & ":")))
    End Sub

    Public Function Open(path As String) As String
        Send(client.GetAsync(path))
        Return Html
    End Function

    ' Posts the page back as the control named target does, with the given names and values of form fields.
    Public Function PostBack(target As String, ParamArray fields As String()) As HttpResponseMessage
        Dim form = Regex.Matches(Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""").Cast(Of Match)().
            Where(Function(m) m.Groups(1).Value <> "__EVENTTARGET").
            Select(Function(m) New KeyValuePair(Of String, String)(m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value))).ToList()
        form.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", target))
        For i = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Send(client.PostAsync(Location, New FormUrlEncodedContent(form)))
    End Function

    ' Follows a redirect, signed in as a browser stays, and keeps a page that comes back.
    Private Function Send(request As Task(Of HttpResponseMessage)) As HttpResponseMessage
        Dim response = request.Result
        If response.Headers.Location IsNot Nothing Then response = client.GetAsync(response.Headers.Location).Result
        If response.Content.Headers.ContentType.MediaType = "text/html" Then
            Html = response.Content.ReadAsStringAsync().Result
            Location = response.RequestMessage.RequestUri
        End If
        Return response
    End Function

    ' The grid's data rows, each as its cells joined by "|".
    Public Function Rows() As String()
        Return Regex.Matches(Html, "<tr>((?:<td>[^<]*</td>)+)</tr>").Cast(Of Match)().
            Select(Function(m) Regex.Replace(m.Groups(1).Value, "</td><td>", "|").Replace("<td>", "").Replace("</td>", "")).ToArray()
    End Function
End Class
