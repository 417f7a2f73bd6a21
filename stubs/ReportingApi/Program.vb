' Stand-in for the application's reporting API, another server of the application that the report page calls.
' Serves GET /api/reporting/{ReportID} on 127.0.0.1: 401 unless the APIKey header holds the key, else a JSON array
' of that report's rows in the data file, filtered by the parameters that the page sends. A row's Days is its date
' as a day count from today. Usage: mono ReportingApi.exe PORT KEY DATAFILE
Module Program

    Sub Main(args As String())
        Dim rows = JArray.Parse(File.ReadAllText(args(2))).Cast(Of JObject)()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/api/reporting/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim body = ""
            If context.Request.Headers("APIKey") <> args(1) Then
                context.Response.StatusCode = 401
            Else
                Dim reportID = context.Request.Url.Segments.Last()
                body = New JArray(rows.Where(Function(row) Matches(row, reportID, context.Request.QueryString)).Select(AddressOf Shape)).ToString()
            End If
            Dim bytes = Encoding.UTF8.GetBytes(body)
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ' A row answers when it is of the report and passes every filter that the query sets: Duration (days from
    ' today, 0 for all), UserID, SiteID, SecurityGroupName, PasswordListIDs, and QueryExpiredPasswords=False.
    Function Matches(row As JObject, reportID As String, query As NameValueCollection) As Boolean
        Dim duration = Val(query("Duration"))
        Dim listIDs = query("PasswordListIDs")
        Return row.Value(Of String)("ReportID") = reportID _
            AndAlso (duration = 0 OrElse Math.Abs(row.Value(Of Integer)("Days")) <= duration) _
            AndAlso {"UserID", "SiteID", "SecurityGroupName"}.All(Function(name) query(name) Is Nothing OrElse row.Value(Of String)(name) = query(name)) _
            AndAlso (listIDs Is Nothing OrElse listIDs.Split(","c).Contains(row.Value(Of String)("PasswordListID"))) _
            AndAlso Not (query("QueryExpiredPasswords") = "False" AndAlso row.Value(Of Boolean)("Expired"))
    End Function

    ' The row as the API returns it: its date in place of its day count, without its report number.
    Function Shape(row As JObject) As JObject
        Return New JObject(New JProperty("Date", Date.Today.AddDays(row.Value(Of Integer)("Days")).ToString("yyyy-MM-dd")),
                           row.Properties().Where(Function(p) p.Name <> "ReportID" AndAlso p.Name <> "Days"))
    End Function

End Module
