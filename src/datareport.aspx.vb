Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Net
Imports Newtonsoft.Json

Partial Class admin_reporting_datareport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs on every request, postbacks included. It first points the user/group picker at its list
    ''' source, then checks the session and the "PS Reporting" security-admin role. Only on the
    ''' first load does it fill the site list, set the title, description and enabled filters from
    ''' the ReportID query value, and write an audit entry. The report data itself is fetched later
    ''' by RunReport, driven by the grid or the run buttons.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' ReportID 25 is the only report whose picker lists security groups; every other value, a
        ' missing ReportID included, lists user accounts. RunReport relies on this: for report 25
        ' it sends the picked entry's Text, for the user reports the entry's Value (the UserID).
        If Request.QueryString("ReportID") = "25" Then
            ' Assigned on each request, outside the IsPostBack block, so the autocomplete has its
            ' source on postbacks as well as on the first load. Contains filtering matches typed
            ' text anywhere in DisplayName, so typing "ann" offers both "Joanne" and "Hannah".
            Me.UsersSecurityGroups.DataSource = Passwordstate.SecurityGroup.QueryAllSecurityGroups()
            Me.UsersSecurityGroups.Filter = RadAutoCompleteFilter.Contains
            Me.UsersSecurityGroups.DataTextField = "DisplayName"
            Me.UsersSecurityGroups.DataValueField = "SecurityGroupID"
            Me.UserGroupLabel.Text = "Security Group"
        Else
            Me.UsersSecurityGroups.DataSource = Passwordstate.User.QueryAllUsers()
            Me.UsersSecurityGroups.Filter = RadAutoCompleteFilter.Contains
            Me.UsersSecurityGroups.DataTextField = "DisplayName"
            Me.UsersSecurityGroups.DataValueField = "UserID"
            Me.UserGroupLabel.Text = "Passwordstate User Account"
        End If

        ' Passes only the path part of the request URL, without host or query string. It runs
        ' before the role check and before any report setup.
        Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

        ' The styling markup is placed in the litHead literal after a newline on every request,
        ' postbacks included.
        litHead.Text = System.Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

        ' Redirect with endResponse True ends the response at once, so a user without the "PS
        ' Reporting" role never reaches the report setup or audit below. The picker's data source
        ' has already been assigned by this point.
        If Passwordstate.SecurityAdmin.QueryIfSecurityAdminRole("PS Reporting") = False Then
            Response.Redirect("/error/nonsecurityadmin.aspx", True)
        End If

        ' Titles, alerts, the site list and the enabled state of the filters are set only on the
        ' first request. Postbacks from paging, filtering, export and the run buttons rely on the
        ' controls keeping what this block set.
        If Not Page.IsPostBack Then

            ' Filled before the Select, so every report has the site list with "All Site
            ' Locations" preselected, including reports that disable the site filter.
            QuerySites()

            ' CInt turns a missing ReportID into 0 and throws on non-numeric text, so only 1 to 49
            ' get a title here. Each case sets the title and description, then calls
            ' EnableControls(user picker, site list, duration). For example, report 3 enables the
            ' picker and duration but leaves sites disabled. Report 35's case is empty and sets
            ' nothing.
            Select Case CInt(Request.QueryString("ReportID"))

                Case 1
                    ReportName.Text = "What passwords can a user see?"
                    ReportDescription.Text = "Shows all passwords a user has access to, either based on the User Account or a Security Group they are a member of."
                    EnableControls(True, False, False)

                Case 2
                    ReportName.Text = "What passwords does a user still know?"
                    ReportDescription.Text = "Show all the passwords a user has seen since it was last reset."
                    AlertLabel.Text = "Please be aware this report may take a while to execute, depending on how many password records the user has access to. Also, activities like Password Added and Password Updated may not mean the user has seen the password, as they can use the Password Generator."
                    ' Reports 2 and 19 are the only ones that show the alert panel, each with its
                    ' own warning text.
                    AlertDiv.Visible = True
                    EnableControls(True, True, False)

                Case 3
                    ReportName.Text = "What has a user been doing lately?"
                    ReportDescription.Text = "Show all auditing activity for a user."
                    EnableControls(True, False, True)

                Case 4
                    ReportName.Text = "What Failed login attempts have there been?"
                    ReportDescription.Text = "Show any failed login attempts for a user."
                    EnableControls(True, True, True)

                Case 5
                    ' Report 5 is the only one that removes the Duration entry whose value is "0",
                    ' so that period can't be picked for it. This happens once, because the block
                    ' runs only on the first load.
                    Me.Duration.FindItemByValue("0").Remove()
                    ReportName.Text = "Who hasn't logged in recently?"
                    ReportDescription.Text = "Show a list of user accounts who have not logged in recently."
                    EnableControls(False, False, True)

                Case 6
                    ReportName.Text = "Who has one or more Security Administrator roles?"
                    ReportDescription.Text = "Show all Security Administrators and what roles they have."
                    EnableControls(False, False, False)

                Case 7
                    ReportName.Text = "What Remote Sessions has a user been doing lately?"
                    ReportDescription.Text = "Shows a list of hosts the user has been performing remoting into using the Remote Session Launcher feature."
                    EnableControls(True, True, True)

                Case 8
                    ReportName.Text = "What user accounts are currently disabled?"
                    ReportDescription.Text = "Shows all user accounts which are currently disabled in Passwordstate."
                    EnableControls(False, False, False)

                Case 9
                    ReportName.Text = "What user accounts are set to expire?"
                    ReportDescription.Text = "Shows all user accounts which have an expiry date set for their account."
                    EnableControls(False, False, False)

                Case 10
                    ReportName.Text = "Which users have logged in using the Emergency Access account?"
                    ReportDescription.Text = "Shows which users have been logging in with the Emergency Access login account."
                    EnableControls(False, False, True)

                Case 11
                    ReportName.Text = "What user account impersonation has been occurring?"
                    ReportDescription.Text = "Shows all user accounts who have been 'impersonated' by a Security Administrator."
                    EnableControls(False, False, True)

                Case 12
                    ReportName.Text = "What passwords have failed Heartbeat?"
                    ReportDescription.Text = "Shows a list of password records where the most recent account Heartbeat has failed."
                    EnableControls(False, True, False)

                Case 13
                    ReportName.Text = "What passwords have failed Reset?"
                    ReportDescription.Text = "Shows a list of password records where the most recent password reset attempt has failed."
                    EnableControls(False, True, False)

                Case 14
                    ReportName.Text = "What passwords require checkout?"
                    ReportDescription.Text = "Shows a list of password records which require exclusive check-out in order for a user to have access the record."
                    EnableControls(False, True, False)

                Case 15
                    ReportName.Text = "What passwords are currently checked out?"
                    ReportDescription.Text = "Shows a list of password records which are currently checked out."
                    EnableControls(False, True, False)

                Case 16
                    ReportName.Text = "What passwords require a Reason to be specified for access?"
                    ReportDescription.Text = "Shows a list of password records which require a Reason to be specified as to why the user is accessing the record."
                    EnableControls(False, True, False)

                Case 17
                    ' Report 17 uses its own filter panel instead of EnableControls. The filter
                    ' area is widened to 890 px, the shared password list picker is filled, and
                    ' the standard filters and filter advice are hidden. RunReport then reads this
                    ' panel's period box, list selection and expired-passwords checkbox in place
                    ' of Duration.
                    Me.ReportFilter.Style.Add("width", "890px")
                    ReportName.Text = "What passwords are expiring soon?"
                    ReportDescription.Text = "Shows a list of password records which are soon to expire - in Shared Password Lists."
                    QuerySharedPasswordLists()
                    Me.ExpiryingPasswordsReport.Visible = True
                    Me.StandardReportFilters.Visible = False
                    Me.FilterAdvice.Visible = False

                Case 18
                    ReportName.Text = "What passwords have recently been reset?"
                    ReportDescription.Text = "Shows a list of password records which have recently been reset."
                    EnableControls(False, True, True)

                Case 19
                    Me.AlertDiv.Visible = True
                    ' The alert text contains HTML (a line break and non-breaking spaces). A Label
                    ' writes its Text without encoding, so this markup is rendered as formatting.
                    Me.AlertLabel.Text = "Note: 1 Please be aware of the Linked Password column, as any linked passwords will show as duplicated password values.<br>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Note: 2 The Duplication IDs column shows which records have the duplicated passwords - the same ID value here means any records with this ID are using the same password value."
                    ReportName.Text = "What password values have been reused?"
                    ReportDescription.Text = "Shows a list of password records who's value has been used across multiple password records."
                    EnableControls(False, True, True)

                Case 20
                    ReportName.Text = "What passwords have not been used lately?"
                    ReportDescription.Text = "Shows a sorted list of all password records sorted by the oldest audit activity date for the record - any type of audit event."
                    EnableControls(False, True, False)

                Case 21
                    ReportName.Text = "What Passwords are not being synced?"
                    ReportDescription.Text = "Shows a list of password records where the 'Enabled for Resets' option is deselected - this is for Password List configured to do Password Resets."
                    EnableControls(False, True, False)

                Case 22
                    ReportName.Text = "Passwords Strength Compliance Status"
                    ReportDescription.Text = "Shows a compliance report of whether records in a Password List meet the Password Strength Policies assigned to the list."
                    EnableControls(False, True, False)

                Case 23
                    ReportName.Text = "What permissions exist (all users and security groups)?"
                    ReportDescription.Text = "Shows all permissions assigned to Password Lists and Password records for all users and security groups."
                    EnableControls(False, True, False)

                Case 24
                    ReportName.Text = "What permissions exist for a user?"
                    ReportDescription.Text = "Shows all permissions assigned to Password Lists and Password records for a specific user."
                    EnableControls(True, True, False)

                Case 25
                    ReportName.Text = "What Permissions exist for a Security Group?"
                    ReportDescription.Text = "Shows all permissions assigned to Password Lists and Password records for a specific security group."
                    EnableControls(True, True, False)

                Case 26
                    ReportName.Text = "What permissions have changed recently?"
                    ReportDescription.Text = "Shows a list of recent changes to permissions on Password Lists and Password records."
                    EnableControls(False, False, True)

                Case 27
                    ReportName.Text = "Who has been approved access to passwords recently?"
                    ReportDescription.Text = "Shows recently approved Access Requests to Password List and Password records - this is for the Request Access feature."
                    EnableControls(False, False, True)

                Case 28
                    ReportName.Text = "Who has been denied access to passwords recently?"
                    ReportDescription.Text = "Shows recently denied Access Requests to Password List and Password records - this is for the Request Access feature."
                    EnableControls(False, False, True)

                Case 29
                    ReportName.Text = "Remote Session Launcher Activity"
                    ReportDescription.Text = "Shows all Remote Session Launcher feature activity."
                    EnableControls(False, False, True)

                Case 30
                    ReportName.Text = "Browser Extension Activity"
                    ReportDescription.Text = "Shows all Browser Extension feature activity."
                    EnableControls(False, False, True)

                Case 31
                    ReportName.Text = "Mobile Client Actviity"
                    ReportDescription.Text = "Shows all Mobile Client feature activity."
                    EnableControls(False, False, True)

                Case 32
                    ReportName.Text = "API Activity"
                    ReportDescription.Text = "Shows all API feature activity."
                    EnableControls(False, False, True)

                Case 33
                    ReportName.Text = "Self Destruct Activity"
                    ReportDescription.Text = "Shows all Self Destruct feature activity."
                    EnableControls(False, False, True)

                Case 34
                    ReportName.Text = "Passive High Availability Module Activity"
                    ReportDescription.Text = "Shows all High Availability Module feature activity - when set in Passive Mode."
                    EnableControls(False, False, True)

                Case 35

                Case 36
                    ReportName.Text = "Show Passwords configured for resets and their dependencies"
                    ReportDescription.Text = "Shows all password records in Shared Password Lists (which are enabled for resets), including any dependencies for the accounts."
                    EnableControls(False, True, False)

                Case 37
                    ReportName.Text = "How many Administrators are assigned to each Shared Password List?"
                    ReportDescription.Text = "Shows a count of Administrators per Shared Password List. It enumerates the count for Security Group members, and shows which lists have no Administrators."
                    EnableControls(False, True, False)

                Case 38
                    ReportName.Text = "How many Administrators are assigned to each Password Folder?"
                    ReportDescription.Text = "Shows a count of Administrators per Password Folder. It enumerates the count for Security Group members, and shows which Folders have no Administrators."
                    EnableControls(False, True, False)

                Case 39
                    ReportName.Text = "Where are Privileged Account Credentials currently being used?"
                    ReportDescription.Text = "Shows which tables, and records, Privileged Account Credentials are currently being used."
                    EnableControls(False, True, False)

                Case 40
                    ReportName.Text = "What security groups exist, and who are their members?"
                    ReportDescription.Text = "Shows all the Security Groups in Passwordstate, as well as each of their members."
                    EnableControls(False, True, False)

                Case 41
                    ReportName.Text = "What authentication option is applied for each user?"
                    ReportDescription.Text = "This report considers System Wide authentication settings, user's personal Preferences, and User Account Policies - it does not consider the Allowed IP Ranges feature, as the results can be dynamic with this."
                    EnableControls(False, True, False)

                Case 42
                    ReportName.Text = "What Host records exist In Passwordstate, and what are each of their configuration items?"
                    ReportDescription.Text = "Shows all a list of all host records in Passwordstate, and what each of their settings are configured to."
                    EnableControls(False, True, False)

                Case 43
                    ReportName.Text = "What permissions exist for all Shared password records (enumerated permissions report)?"
                    ReportDescription.Text = "Shows all a list of all permissions applied to all Shared password records - either at the Password List level, or at the individual password record level."
                    EnableControls(False, True, False)

                Case 44
                    ReportName.Text = "What permissions exist For all Host Folders?"
                    ReportDescription.Text = "Shows a list of all permissions applied to Host folders, and enumerates the users from any security groups as well."
                    EnableControls(False, True, False)

                Case 45
                    ReportName.Text = "What documents have been uploaded into Password Folders?"
                    ReportDescription.Text = "Shows a list of all documents uploaded to Password Folders."
                    EnableControls(False, True, False)

                Case 46
                    ReportName.Text = "What documents have been uploaded into Password Lists?"
                    ReportDescription.Text = "Shows a list of all documents uploaded to Shared Password Lists."
                    EnableControls(False, True, False)

                Case 47
                    ReportName.Text = "What documents have been uploaded into Password records?"
                    ReportDescription.Text = "Shows a list of all documents uploaded to Shared Password records."
                    EnableControls(False, True, False)

                Case 48
                    ReportName.Text = "What documents have been uploaded into Host Folders?"
                    ReportDescription.Text = "Shows a list of all documents uploaded to Host Folders."
                    EnableControls(False, True, False)

                Case 49
                    ReportName.Text = "What documents have been uploaded into Host records?"
                    ReportDescription.Text = "Shows a list of all documents uploaded to Host records."
                    EnableControls(False, True, False)

            End Select

            ' Runs after the Select, so ReportName.Text already holds the title; the message reads
            ' like "First Last (42) run the report 'API Activity'." Because it sits in the
            ' first-load block, paging, filtering and exports add no further entries, while
            ' reloading the page adds another. For ReportID 35 or an unknown ID, the title is
            ' whatever the label already held.
            Passwordstate.Audit.AddAuditing("Reporting", Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") run the report '" & ReportName.Text & "'.", 0, 0)

        End If

    End Sub

    ''' <summary>
    ''' Sets the Enabled state of the three shared filters in a fixed argument order: user/group
    ''' picker, site list, duration list. RunReport picks which controls to read by report number,
    ''' not by these flags.
    ''' </summary>
    Public Sub EnableControls(ByVal EnableUserAccounts As Boolean, ByVal EnableSites As Boolean, ByVal EnableDuration As Boolean)
        Me.UsersSecurityGroups.Enabled = EnableUserAccounts
        Me.Sites.Enabled = EnableSites
        Me.Duration.Enabled = EnableDuration
    End Sub

    Sub QuerySites()

        ' A one-element array holding an empty string is passed to the site lookup. The returned
        ' table supplies a SiteLocation and SiteID per row.
        Dim SiteLocations As String() = New String(0) {""}
        Dim Sites As DataTable = Passwordstate.SiteLocation.QuerySiteLocations(SiteLocations)

        Dim i As Integer = 0

        ' Each row is inserted at the next index, so sites keep the order in which the lookup
        ' returned them.
        For Each r As DataRow In Sites.Rows

            Dim LItem As New RadComboBoxItem
            LItem.Text = r("SiteLocation").ToString()
            LItem.Value = r("SiteID")
            Me.Sites.Items.Insert(i, LItem)
            i += 1

        Next

        ' Inserted at index 0 after the loop, pushing every site down one place. Its empty value
        ' makes GetReportFromAPI leave SiteID out of the URL. With rows A and B, the final order
        ' is All, Internal, A, B.
        Dim AllSitesItem As New RadComboBoxItem
        AllSitesItem.Text = "-- All Site Locations --"
        AllSitesItem.Value = ""
        AllSitesItem.Selected = True
        Me.Sites.Items.Insert(0, AllSitesItem)

        ' Inserted at index 1, directly below the All entry, with value "0", which
        ' GetReportFromAPI sends as SiteID=0.
        Dim InternalItem As New RadComboBoxItem
        InternalItem.Text = "Internal"
        InternalItem.Value = "0"
        Me.Sites.Items.Insert(1, InternalItem)

        Me.Sites.DataBind()

        ' The lookup table is disposed after the loop; nothing later in this class reads it.
        Sites.Dispose()

    End Sub

    ''' <summary>
    ''' Fills the password list picker that only report 17 uses. Existing items are cleared first,
    ''' so a repeat call does not duplicate entries.
    ''' </summary>
    Sub QuerySharedPasswordLists()

        Me.PasswordListComboBox.Items.Clear()

        Dim SharedPasswordLists As DataTable = Passwordstate.PasswordList.QueryPasswordLists_Admin_ForExpiringPasswordsReport()

        Dim i As Integer = 0

        For Each r As DataRow In SharedPasswordLists.Rows

            ' The Folder value is compared through its string form. Only rows whose Folder prints
            ' as "False" become items; all other rows are skipped.
            If r("Folder").ToString() = "False" Then

                Dim L As New RadComboBoxItem

                ' Avoids a doubled separator at the root. TreePath "\" with list "Web" gives
                ' "\Web", while TreePath "\IT\Servers" gives "\IT\Servers\Web".
                If r("TreePath").ToString() = "\" Then
                    L.Text = r("TreePath").ToString() & r("PasswordList")
                Else
                    L.Text = r("TreePath").ToString() & "\" & r("PasswordList")
                End If

                ' The list's ID becomes the item value, which RunReport joins into the
                ' comma-separated PasswordListIDs parameter for report 17.
                L.Value = r("PasswordListID")
                ' The tooltip shows the description, a carriage return, then the tree path in
                ' parentheses.
                L.ToolTip = r("Description") & vbCr & "(Tree Path = " & r("TreePath").ToString() & ")"

                ' A row with no image file name gets the default key bullet icon. Otherwise the
                ' named file is taken from the lookup images folder.
                If r("ImageFileName").ToString() = "" Then
                    L.ImageUrl = "/images/bullet_key.png"
                Else
                    L.ImageUrl = "/images/LookupImages/" & r("ImageFileName").ToString()
                End If

                Me.PasswordListComboBox.Items.Insert(i, L)
                i = i + 1
            End If

        Next

        ' Binding and sorting run only when at least one item was added, counted by the loop
        ' variable. Items are sorted ascending by their text, which is the full tree path plus
        ' list name. Sorting moves items but keeps each one's value, so the IDs sent later still
        ' match the checked lists.
        If i > 0 Then
            Me.PasswordListComboBox.DataBind()
            Me.PasswordListComboBox.Sort = RadComboBoxSort.Ascending
            Me.PasswordListComboBox.SortItems()
        End If

    End Sub

    ''' <summary>
    ''' The grid raises this whenever it needs data, such as for paging, sorting, filtering or a
    ''' Rebind call. RunReport answers it by querying the reporting API again, so each of these
    ''' actions fetches fresh rows rather than reusing earlier ones.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RunReport()
    End Sub

    ''' <summary>
    ''' Goes back to default.aspx, resolved relative to this page's folder.
    ''' </summary>
    Protected Sub ReturnButton_Click(sender As Object, e As EventArgs) Handles ReturnButton.Click
        Response.Redirect("default.aspx")
    End Sub

    ''' <summary>
    ''' Applied to each column as the grid creates it. Filters default to Contains and post back
    ''' automatically when the filter text changes. A column whose UniqueName is AuditID is hidden
    ''' in every report that returns one.
    ''' </summary>
    Protected Sub RadGrid1_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs)

        e.Column.AutoPostBackOnFilter = True
        e.Column.CurrentFilterFunction = GridKnownFunction.Contains

        If e.Column.UniqueName = "AuditID" Then
            e.Column.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Overrides the export settings in code before exporting as .xlsx under a fixed file name.
    ''' IgnorePaging puts all rows in the file, not just the current page. ExportOnlyData leaves out
    ''' grid controls such as the filter row. Column format strings stay applied because
    ''' SuppressColumnDataFormatStrings is False.
    ''' </summary>
    Private Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton.Click

        'If Export button is clicked, override the export settings normally placed in the ASPX page
        Me.RadGrid1.AllowFilteringByColumn = True
        Me.RadGrid1.ExportSettings.FileName = "PasswordstateReport"
        Me.RadGrid1.ExportSettings.Excel.Format = GridExcelExportFormat.Xlsx
        Me.RadGrid1.ExportSettings.IgnorePaging = True
        Me.RadGrid1.ExportSettings.ExportOnlyData = True
        Me.RadGrid1.ExportSettings.OpenInNewWindow = True
        Me.RadGrid1.ExportSettings.SuppressColumnDataFormatStrings = False

        Me.RadGrid1.MasterTableView.RequiresBinding = False
        Me.RadGrid1.MasterTableView.ExportToExcel()

    End Sub

    ''' <summary>
    ''' Identical to ExportButton_Click except for the format: ExcelML, an XML spreadsheet format,
    ''' instead of .xlsx.
    ''' </summary>
    Private Sub ExportButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton2.Click

        'If Export button is clicked, override the export settings normally placed in the ASPX page
        Me.RadGrid1.AllowFilteringByColumn = True
        Me.RadGrid1.ExportSettings.FileName = "PasswordstateReport"
        Me.RadGrid1.ExportSettings.Excel.Format = GridExcelExportFormat.ExcelML
        Me.RadGrid1.ExportSettings.IgnorePaging = True
        Me.RadGrid1.ExportSettings.ExportOnlyData = True
        Me.RadGrid1.ExportSettings.OpenInNewWindow = True
        Me.RadGrid1.ExportSettings.SuppressColumnDataFormatStrings = False

        Me.RadGrid1.MasterTableView.RequiresBinding = False
        Me.RadGrid1.MasterTableView.ExportToExcel()

    End Sub

    ''' <summary>
    ''' Moves to the first page before loading, so a new result set is not shown at a page index
    ''' left over from the last run. RunReport sets the data source, and Rebind makes the grid
    ''' display it.
    ''' </summary>
    Private Sub RunReportButton_Click(sender As Object, e As EventArgs) Handles RunReportButton.Click

        Me.RadGrid1.CurrentPageIndex = 0
        RunReport()
        Me.RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' Same steps as RunReportButton_Click: reset to page one, load, rebind.
    ''' </summary>
    Private Sub RunReportButton2_Click(sender As Object, e As EventArgs) Handles RunReportButton2.Click

        Me.RadGrid1.CurrentPageIndex = 0
        RunReport()
        Me.RadGrid1.Rebind()
    End Sub

    ''' <summary>
    ''' Builds each report's request from the filter controls and hands it to GetReportFromAPI,
    ''' which sets RadGrid1.DataSource; this method returns nothing itself. The reporting API key is
    ''' read again on every call. GetReportFromAPI drops empty UserID, SiteID and optional values
    ''' from the URL, so an empty argument here means the parameter is not sent. Duration is the
    ''' exception: it is always appended, even as a bare "Duration=".
    ''' </summary>
    Sub RunReport()

        Dim ReportingAPIKey As String = ""
        ReportingAPIKey = Passwordstate.SystemSetting.QueryReportingAPIKey()

        ' Converted again from the query string. A ReportID of 0, 35 or above 49 matches no
        ' working case, so the grid's data source is not set here.
        Dim ReportID As Integer = CInt(Request.QueryString("ReportID"))

        Select Case ReportID

            Case 1
                ' Reports 1, 2, 24 and 25 need a picked user or group. With no entry, the grid
                ' gets an empty array and shows its no-records state without calling the API. If
                ' several entries are picked, only the first is used.
                If UsersSecurityGroups.Entries.Count = 0 Then
                    RadGrid1.DataSource = New String() {}
                Else
                    ' Report 1 sends only the UserID, with an empty Duration and no site, in line
                    ' with the site and duration filters being disabled for it.
                    GetReportFromAPI("1", ReportingAPIKey, "", UsersSecurityGroups.Entries(0).Value, "")
                End If

            Case 2 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    RadGrid1.DataSource = New String() {}
                Else
                    GetReportFromAPI("2", ReportingAPIKey, "", UsersSecurityGroups.Entries(0).Value, Me.Sites.SelectedValue)
                End If

            Case 3 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    ' Unlike report 1, report 3 still runs when no user is picked. It sends an
                    ' empty UserID, so the API is called without that parameter.
                    GetReportFromAPI("3", ReportingAPIKey, Me.Duration.SelectedValue, "", "", "", "", "")
                Else
                    GetReportFromAPI("3", ReportingAPIKey, Me.Duration.SelectedValue, UsersSecurityGroups.Entries(0).Value, "", "", "", "")
                End If

            Case 4 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    GetReportFromAPI("4", ReportingAPIKey, Me.Duration.SelectedValue, "", Me.Sites.SelectedValue)
                Else
                    GetReportFromAPI("4", ReportingAPIKey, Me.Duration.SelectedValue, UsersSecurityGroups.Entries(0).Value, Me.Sites.SelectedValue)
                End If

            Case 5 'Checked
                ' Report 5 passes only the duration, chosen from a list that no longer holds the
                ' "0" entry removed in Page_Load.
                GetReportFromAPI("5", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 6 'Checked
                GetReportFromAPI("6", ReportingAPIKey, "", "", "")

            Case 7 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    GetReportFromAPI("7", ReportingAPIKey, Me.Duration.SelectedValue, "", Me.Sites.SelectedValue)
                Else
                    GetReportFromAPI("7", ReportingAPIKey, Me.Duration.SelectedValue, UsersSecurityGroups.Entries(0).Value, Me.Sites.SelectedValue)
                End If

            Case 8 'Checked
                GetReportFromAPI("8", ReportingAPIKey, "", "", "")

            Case 9 'Checked
                GetReportFromAPI("9", ReportingAPIKey, "", "", "")

            Case 10 'Checked
                GetReportFromAPI("10", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 11 'Checked
                GetReportFromAPI("11", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 12 'Checked
                ' This and the other site-only reports (13 to 16, 19 to 23, 36 to 49) send an
                ' empty Duration. It still appears in the URL as "Duration=" with no value.
                GetReportFromAPI("12", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 13 'Checked
                GetReportFromAPI("13", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 14 'Checked
                GetReportFromAPI("14", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 15 'Checked
                GetReportFromAPI("15", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 16 'Checked
                GetReportFromAPI("16", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 17 'Checked
                'Here we need to build up a string of IDs based on what was selected from the RadComboBox
                Dim sb As New StringBuilder
                ' The counter starts at 1, so it equals the current item's position among the
                ' checked items. When it equals the checked count, the item is the last one and
                ' gets no trailing comma. Checked values 4, 7 and 9 give "4,7,9" and leave the
                ' counter at 4.
                Dim i As Integer = 1
                Dim CheckedAllItems As Boolean = True
                Dim CheckedItems As IList(Of RadComboBoxItem) = PasswordListComboBox.CheckedItems

                If CheckedItems.Count <> 0 Then
                    For Each CheckedItem As RadComboBoxItem In CheckedItems

                        If i <> CheckedItems.Count Then
                            sb.Append(CheckedItem.Value & ",")
                        Else
                            sb.Append(CheckedItem.Value)
                        End If

                        i = i + 1

                    Next

                End If

                ' After the loop, the counter minus one is the number of checked items. If that
                ' equals the total number of lists, every list was chosen and no IDs are sent. For
                ' example, 3 of 3 checked sends none, while 2 of 3 sends "4,7". With nothing
                ' checked the ID string stays empty, so PasswordListIDs is omitted in that case
                ' too.
                If i - 1 <> Me.PasswordListComboBox.Items.Count Then
                    CheckedAllItems = False
                End If

                If CheckedAllItems = True Then
                    ' Duration is the free text of the expiry period box here.
                    ' QueryExpiredPasswords.Checked is a Boolean converted implicitly to "True" or
                    ' "False", so it is never empty and is always appended.
                    GetReportFromAPI("17", ReportingAPIKey, ExpiringPasswordsPeriod.Text, "", Me.Sites.SelectedValue, "", "", QueryExpiredPasswords.Checked)
                Else
                    GetReportFromAPI("17", ReportingAPIKey, ExpiringPasswordsPeriod.Text, "", Me.Sites.SelectedValue, sb.ToString(), "", QueryExpiredPasswords.Checked)
                End If

            Case 18 'Checked
                GetReportFromAPI("18", ReportingAPIKey, Me.Duration.SelectedValue, "", Me.Sites.SelectedValue)

            Case 19 'Checked
                GetReportFromAPI("19", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 20 'Checked
                GetReportFromAPI("20", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 21 'Checked
                GetReportFromAPI("21", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 22 'Checked
                GetReportFromAPI("22", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 23 'Checked
                GetReportFromAPI("23", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 24 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    RadGrid1.DataSource = New String() {}
                Else
                    GetReportFromAPI("24", ReportingAPIKey, "", UsersSecurityGroups.Entries(0).Value, Me.Sites.SelectedValue)
                End If

            Case 25 'Checked
                If UsersSecurityGroups.Entries.Count = 0 Then
                    RadGrid1.DataSource = New String() {}
                Else
                    ' Report 25 sends the group's display text as SecurityGroupName, not its
                    ' SecurityGroupID value, and sends no UserID. GetReportFromAPI percent-encodes
                    ' the name.
                    GetReportFromAPI("25", ReportingAPIKey, "", "", Sites.SelectedValue, "", UsersSecurityGroups.Entries(0).Text)
                End If

            Case 26 'Checked
                GetReportFromAPI("26", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 27  'Checked
                GetReportFromAPI("27", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 28 'Checked
                GetReportFromAPI("28", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 29 'Checked
                GetReportFromAPI("29", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 30 'Checked
                GetReportFromAPI("30", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 31 'Checked
                GetReportFromAPI("31", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 32 'Checked
                GetReportFromAPI("32", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 33 'Checked
                GetReportFromAPI("33", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            Case 34 'Checked
                GetReportFromAPI("34", ReportingAPIKey, Me.Duration.SelectedValue, "", "")

            ' Report 35 does nothing, like its empty case in Page_Load, so this method gives the
            ' grid no data source.
            Case 35

            Case 36 'Checked
                GetReportFromAPI("36", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 37
                GetReportFromAPI("37", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 38
                GetReportFromAPI("38", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 39
                GetReportFromAPI("39", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 40
                GetReportFromAPI("40", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 41
                GetReportFromAPI("41", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 42
                GetReportFromAPI("42", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 43
                GetReportFromAPI("43", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 44
                GetReportFromAPI("44", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 45
                GetReportFromAPI("45", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 46
                GetReportFromAPI("46", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 47
                GetReportFromAPI("47", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 48
                GetReportFromAPI("48", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

            Case 49
                GetReportFromAPI("49", ReportingAPIKey, "", "", Me.Sites.SelectedValue)

        End Select

    End Sub

    ''' <summary>
    ''' Performs one synchronous GET against the reporting API under the session's SiteURL, parses
    ''' the JSON reply into a DataTable, and makes it the grid's data source. The last three
    ''' parameters are optional. Every parameter except Duration goes into the query string only
    ''' when it is non-empty. Exceptions are caught and logged, with a redirect for connection-level
    ''' errors.
    ''' </summary>
    Sub GetReportFromAPI(ReportID As String, ReportingAPIKey As String, Duration As String, UserID As String, SiteID As String, Optional PasswordListIDs As String = "", Optional SecurityGroupName As String = "", Optional QueryExpiredPasswords As String = "")

        Try
            ' TrimEnd removes a trailing slash from SiteURL so the path is not doubled:
            ' "<SiteURL>/" with report 3 and duration 7 gives
            ' "<SiteURL>/api/reporting/3?Duration=7". If the session holds no SiteURL, ToString
            ' throws and control goes to the Catch below.
            Dim url As String = String.Concat(Session("SiteURL").ToString().TrimEnd("/"c), "/api/reporting/", ReportID, "?Duration=", Duration)

            ' Optional values are appended in a fixed order. Continuing the example, UserID 12 and
            ' SiteID 0 produce "...?Duration=7&UserID=12&SiteID=0".
            If UserID <> "" Then
                url = url & "&UserID=" & UserID
            End If

            If SiteID <> "" Then
                url = url & "&SiteID=" & SiteID
            End If

            If PasswordListIDs <> "" Then
                url = url & "&PasswordListIDs=" & PasswordListIDs
            End If

            If SecurityGroupName <> "" Then
                ' The group name is percent-encoded with EscapeDataString, so "IT Admins" is sent
                ' as "IT%20Admins".
                url = url & "&SecurityGroupName=" & Uri.EscapeDataString(SecurityGroupName)
            End If

            ' Only report 17 passes this, as "True" or "False". Every other report leaves it
            ' empty, so the parameter is omitted.
            If QueryExpiredPasswords <> "" Then
                url = url & "&QueryExpiredPasswords=" & QueryExpiredPasswords
            End If


            ' validation method to accept only a certificate that the machine trusts
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ' Both ServicePointManager settings, this callback and the TLS 1.2 protocol set just
            ' above, are AppDomain-wide. They apply to every later HttpWebRequest in the
            ' application, not only this one. The callback returns True only when the certificate
            ' check reports no SSL policy errors.
            ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)

            ' With an infinite timeout, a slow report keeps this page request waiting until the
            ' API answers or the connection drops.
            request.Timeout = Threading.Timeout.Infinite
            ' The reporting API key is sent in a custom APIKey header, along with a Platform
            ' header whose value is UI.
            request.Headers.Add("APIKey", ReportingAPIKey)
            request.Headers.Add("Platform", "UI")
            request.Method = "GET"

            ' GetResponse throws a WebException for non-success HTTP status codes, so error
            ' replies go straight to the Catch block without being parsed. The Using blocks close
            ' the reader and response even if parsing throws.
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)

                Using reader As StreamReader = New StreamReader(response.GetResponseStream())
                    Dim json As String

                    ' Use the json returned from the api
                    json = reader.ReadToEnd()
                    ' Json.NET's DataTable conversion reads a JSON array of objects and turns each
                    ' property into a column, so the grid's columns follow the fields the API
                    ' returns.
                    Dim dataTable As DataTable = JsonConvert.DeserializeObject(Of DataTable)(json)

                    ' A table with zero rows is replaced by an empty array, giving the same empty
                    ' grid as when no user was picked.
                    If dataTable.Rows.Count > 0 Then
                        RadGrid1.DataSource = dataTable
                    Else
                        RadGrid1.DataSource = New String() {}
                    End If

                    dataTable.Dispose()

                End Using

            End Using

        Catch ex As Exception
            ' Redirect to error page if this is detected...
            If ex.Message.Contains("TLS secure channel") Or ex.Message.Contains("because they do not possess a common algorithm") Or ex.Message.Contains("underlying connection was closed") Then
                ' Exceptions whose message contains one of the three quoted phrases are logged
                ' without a redirect, then sent to the TLS error page. The match is a plain
                ' substring test on the message text.
                Passwordstate.Common.AddDebugInfoDataNoRedirect("General Error", "Error Code = " & ex.Message & ", StackTrace = " & ex.StackTrace, "Error")
                ' Redirect without an endResponse argument ends the response, so nothing further
                ' runs for this request.
                Response.Redirect("/error/tlserror.aspx")
            Else
                ' Any other exception stores its message and stack trace in session before being
                ' logged. The logged text points administrators to the Base URL setting, since the
                ' request URL is built from the session's SiteURL.
                HttpContext.Current.Session("ErrorCode") = ex.Message
                HttpContext.Current.Session("stacktrace") = ex.StackTrace
                Passwordstate.Common.AddDebugInfoData("General Error", "Please ask your Passwordstate Security Administrator to check if the 'Base URL' field is correct on the screen Administratiom -> System Settings -> Miscellaneous tab. Error Code = " & ex.Message & ", StackTrace = " & ex.StackTrace, "Error")
            End If
        End Try

    End Sub

End Class
