' The report page's jobs, done as a user does them: through the started site, signed in as the sample accounts.
Public Class DataReportTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' xUnit builds one Site for the whole class and shares it with every test in it, so a database
    ''' change made in one test is seen by the others.
    ''' </summary>
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub OpeningAReportShowsItsFiltersAndListsAndAuditsTheRun()
        ' The audit row that one run of report 3 by admin must store; it is counted before and
        ' after, since other tests on the shared site open this report too.
        Dim audits = "SELECT COUNT(*) FROM Auditing WHERE UserID = 'admin' AND Description = 'Alice Admin (admin) run the report ''What has a user been doing lately?''.'"
        Dim before = CInt(site.Query(audits))
        Dim html = New Browser("admin").Open("/datareport.aspx?ReportID=3")
        Assert.Contains("<span id=""ReportName"">What has a user been doing lately?</span>", html)
        ' Report 3 takes no site, so its Sites list must render disabled, while its user box stays
        ' enabled.
        Assert.Contains("<select name=""Sites"" disabled=""disabled""", html)
        Assert.Contains("<select name=""Duration"" id=", html)
        Assert.DoesNotMatch("<input type=""text"" name=""UsersSecurityGroups""[^>]*disabled", html)
        ' After the all-sites entry, the options follow their names (Internal 0, London 2, Sydney
        ' 1), not their IDs.
        Assert.Matches(">-- All Site Locations --</option><option value=""0"" [^>]*>Internal</option><option value=""2"" [^>]*>London</option><option value=""1"" [^>]*>Sydney</option>", html)
        ' The user box's datalist holds each display name in the order QueryAllUsers sorts them.
        Assert.Contains("<option value=""Alice Admin"" /><option value=""John Smith"" /><option value=""Mary Brown"" />", html)
        Assert.Equal(before + 1, CInt(site.Query(audits)))
    End Sub

    <Fact>
    Public Sub AnAccountWithoutTheReportingRoleIsSentAway()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=3")
        ' Each account must be sent to the security-admin error page, first on opening the report
        ' and then on posting back the page that admin was shown.
        For Each account In {"jsmith", "nobody"}
            Dim user As New Browser(account)
            user.Open("/datareport.aspx?ReportID=3")
            Assert.Equal("/error/nonsecurityadmin.aspx", user.Location.AbsolutePath)
            ' Nor can it post back the page that an account with the role was shown.
            user.Html = admin.Html
            user.Location = admin.Location
            user.PostBack("ExportButton")
            Assert.Equal("/error/nonsecurityadmin.aspx", user.Location.AbsolutePath)
        Next
    End Sub

    <Fact>
    Public Sub RunningAReportShowsTheRowsOfTheChosenUserSiteAndPeriod()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=4")
        ' The one row expected: two days before today, for admin at site 1; the reporting API
        ' turns a row's Days into this Date.
        Dim expected = {$"{Today.AddDays(-2):yyyy-MM-dd}|admin|1|sydney-ws01"}
        admin.PostBack("RunReportButton", "UsersSecurityGroups", "Alice Admin", "Sites", "1", "Duration", "30")
        Assert.Equal(expected, admin.Rows())
        Assert.Contains("value=""Alice Admin""", admin.Html)
        ' The site and period chosen stay chosen on the next postback.
        admin.PostBack("RunReportButton", "UsersSecurityGroups", "Alice Admin")
        ' The same single row means that site 1 and the 30-day period still filtered the second
        ' run.
        Assert.Equal(expected, admin.Rows())
        Assert.Contains("<option value=""1"" title="""" selected>Sydney</option>", admin.Html)
    End Sub

    <Fact>
    Public Sub AUserReportRunWithoutAUserShowsAnEmptyGrid()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=1")
        ' A run with no user chosen: the grid gets no rows and renders its empty-table message.
        admin.PostBack("RunReportButton")
        Assert.Empty(admin.Rows())
        Assert.Contains("No records to display.", admin.Html)
    End Sub

    <Fact>
    Public Sub TheSecurityGroupReportListsTheGroupsAndRunsForTheChosenOne()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=25")
        ' The box offers the security group names, sorted by name, and no user names.
        Assert.Contains("<option value=""Domain Admins"" /><option value=""Help Desk"" />", admin.Html)
        Assert.DoesNotContain("John Smith", admin.Html)
        admin.PostBack("RunReportButton", "UsersSecurityGroups", "Help Desk")
        ' The third field of each row is the password list name; only Help Desk's two lists come
        ' back.
        Assert.Equal({"Web Accounts", "Network Devices"}, admin.Rows().Select(Function(r) r.Split("|"c)(2)))
    End Sub

    <Fact>
    Public Sub TheExpiringPasswordsReportSendsTheCheckedListsThePeriodAndExpired()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=17")
        ' The check boxes are ordered by tree path, not by ID: Network Devices (3) comes before
        ' Windows Servers (2).
        Assert.Matches("value=""3"" />.*\\Infrastructure\\Network Devices.*value=""2"" />.*\\Infrastructure\\Windows Servers.*value=""4"" />.*\\Web Accounts", admin.Html)
        ' List 1 must not be offered as a check box.
        Assert.DoesNotContain("name=""PasswordListComboBox"" value=""1""", admin.Html)
        ' Name and value pairs: lists 2 and 4 are checked and the period is 30 days.
        Dim lists = {"PasswordListComboBox", "2", "PasswordListComboBox", "4", "ExpiringPasswordsPeriod", "30"}
        admin.PostBack("RunReportButton2", lists)
        ' The reporting API drops rows marked Expired when it gets QueryExpiredPasswords=False,
        ' which leaves two rows here.
        Assert.Equal({"Backup Server", "Intranet"}, admin.Rows().Select(Function(r) r.Split("|"c)(2)))
        admin.PostBack("RunReportButton2", lists.Concat({"QueryExpiredPasswords", "on"}).ToArray())
        ' Checking the expired box brings back the Old File Server row, between the other two.
        Assert.Equal({"Backup Server", "Old File Server", "Intranet"}, admin.Rows().Select(Function(r) r.Split("|"c)(2)))
    End Sub

    <Fact>
    Public Sub TheGridPagesAndFiltersByColumnWithoutAuditID()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=3")
        Assert.DoesNotContain("AuditID", admin.Html)
        ' Report 3 has 12 rows: 10 on the first page and 2 on the second.
        Assert.Equal(10, admin.Rows().Length)
        ' No button is named; only the grid's page 2 pager button is posted.
        admin.PostBack("", "RadGrid1$Page", "2")
        Assert.Equal(2, admin.Rows().Length)
        admin.PostBack("RunReportButton")
        ' A new run shows the first page again, although the grid keeps its page index in view
        ' state.
        Assert.Equal(10, admin.Rows().Length)
        admin.PostBack("", "RadGrid1$Filter$Activity", "Viewed")
        ' The grid filters Activity only when the page has set that column's filter function to
        ' Contains; four rows contain Viewed, and the second field is the UserID.
        Assert.Equal({"admin", "jsmith", "mbrown", "admin"}, admin.Rows().Select(Function(r) r.Split("|"c)(1)))
    End Sub

    <Fact>
    Public Sub AReportingAPIFailureIsStoredAndShownOnTheErrorPage()
        Dim before = CInt(site.Query("SELECT COUNT(*) FROM DebugInfo"))
        Dim admin As New Browser("admin")
        site.Query("UPDATE SystemSettings SET ReportingAPIKey = 'wrong'")
        Try
            ' With the wrong key, the reporting API answers 401.
            admin.Open("/datareport.aspx?ReportID=6")
        Finally
            ' The key is put back even when Open throws, so the shared site's later tests still
            ' reach the API.
            site.Query("UPDATE SystemSettings SET ReportingAPIKey = 'sample-reporting-key'")
        End Try
        Assert.Equal("/error/error.aspx", admin.Location.AbsolutePath)
        Assert.Contains("(401) Unauthorized", admin.Html)
        ' The failure must store exactly one DebugInfo row and show its text on the error page.
        Assert.Equal(before + 1, CInt(site.Query("SELECT COUNT(*) FROM DebugInfo")))
        ' An API whose certificate the machine doesn't trust is not read.
        site.ServeUntrustedTls(19443)
        site.Query("UPDATE SystemSettings SET BaseURL = 'https://127.0.0.1:19443'")
        Dim other As New Browser("admin")
        Try
            other.Open("/datareport.aspx?ReportID=6")
        Finally
            ' BaseURL is put back even on failure, for the same reason as the key above.
            site.Query("UPDATE SystemSettings SET BaseURL = 'http://127.0.0.1:19100'")
        End Try
        ' A TrustFailure on the error page shows that the untrusted certificate stopped the call.
        Assert.Contains("TrustFailure", other.Html)
    End Sub

    <Fact>
    Public Sub ExportsHoldTheFilteredRowsOfEveryPageWithoutAuditID()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=3")
        ' The first export button gives .xlsx.
        Dim xlsx = admin.PostBack("ExportButton")
        Assert.Equal("PasswordstateReport.xlsx", xlsx.Content.Headers.ContentDisposition.FileName)
        Using book As New XLWorkbook(New MemoryStream(xlsx.Content.ReadAsByteArrayAsync().Result))
            Assert.Equal({"Date", "UserID", "Activity"}, book.Worksheet(1).Row(1).CellsUsed().Select(Function(c) c.GetString()))
            ' 13 used rows: the header plus all 12 report rows, since the export takes every page.
            Assert.Equal(13, book.Worksheet(1).RowsUsed().Count())
        End Using
        ' The second export button gives an XML Spreadsheet, with a UserID filter of jsmith posted
        ' alongside.
        Dim xml = admin.PostBack("ExportButton2", "RadGrid1$Filter$UserID", "jsmith")
        Assert.Equal("PasswordstateReport.xls", xml.Content.Headers.ContentDisposition.FileName)
        Dim spreadsheet = xml.Content.ReadAsStringAsync().Result
        Assert.Contains("<Row><Cell><Data ss:Type=""String"">Date</Data></Cell><Cell><Data ss:Type=""String"">UserID</Data></Cell><Cell><Data ss:Type=""String"">Activity</Data></Cell></Row>", spreadsheet)
        Assert.Equal(4, Regex.Matches(spreadsheet, ">jsmith<").Count)
        ' Five rows: the header and the four jsmith rows, so the column filter holds for the
        ' export too.
        Assert.Equal(5, Regex.Matches(spreadsheet, "<Row>").Count)
    End Sub

    <Fact>
    Public Sub ReturnGoesToTheReportsList()
        Dim admin As New Browser("admin")
        admin.Open("/datareport.aspx?ReportID=3")
        admin.PostBack("ReturnButton")
        Assert.Equal("/default.aspx", admin.Location.AbsolutePath)
        ' The reports list links report 49, the last ID that default.aspx offers.
        Assert.Contains("<a href=""datareport.aspx?ReportID=49"">", admin.Html)
    End Sub
End Class
