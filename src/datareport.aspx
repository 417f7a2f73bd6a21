<%@ Page AutoEventWireup="false" CodeBehind="datareport.aspx.vb" Inherits="admin_reporting_datareport" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Reporting</title>
    <asp:Literal ID="litHead" runat="server" />
</head>
<body>
<form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
    <telerik:RadAjaxPanel ID="MainPanel" runat="server">
        <h2><asp:Image ID="Image1" runat="server" ImageUrl="/images/bullet_key.png" AlternateText="" /> <asp:Label ID="ReportName" runat="server" /></h2>
        <p><asp:Label ID="ReportDescription" runat="server" /></p>
        <div id="AlertDiv" runat="server" visible="false" class="alert"><asp:Label ID="AlertLabel" runat="server" /></div>
        <div id="ReportFilter" runat="server" class="filter">
            <div id="StandardReportFilters" runat="server">
                <asp:Label ID="UserGroupLabel" runat="server" />
                <telerik:RadAutoCompleteBox ID="UsersSecurityGroups" runat="server" Width="220px" />
                Site Location
                <telerik:RadComboBox ID="Sites" runat="server" />
                Period
                <telerik:RadComboBox ID="Duration" runat="server">
                    <Items>
                        <telerik:RadComboBoxItem Text="Last 7 Days" Value="7" />
                        <telerik:RadComboBoxItem Text="Last 30 Days" Value="30" Selected="true" />
                        <telerik:RadComboBoxItem Text="Last 90 Days" Value="90" />
                        <telerik:RadComboBoxItem Text="Last 365 Days" Value="365" />
                        <telerik:RadComboBoxItem Text="All" Value="0" />
                    </Items>
                </telerik:RadComboBox>
                <asp:LinkButton ID="RunReportButton" runat="server" Text="Run Report" />
            </div>
            <div id="ExpiryingPasswordsReport" runat="server" visible="false">
                Password Lists
                <telerik:RadComboBox ID="PasswordListComboBox" runat="server" CheckBoxes="true" />
                Expiring within <asp:TextBox ID="ExpiringPasswordsPeriod" runat="server" Text="30" Width="40px" /> days
                <asp:CheckBox ID="QueryExpiredPasswords" runat="server" Text="Include expired passwords" />
                <asp:LinkButton ID="RunReportButton2" runat="server" Text="Run Report" />
                <asp:Image ID="SearchLoadingImage2" runat="server" ImageUrl="/images/bullet_key.png" Visible="false" />
            </div>
            <asp:Image ID="SearchLoadingImage" runat="server" ImageUrl="/images/bullet_key.png" Visible="false" />
            <div id="FilterAdvice" runat="server">
                <asp:Label ID="ExportLabel" runat="server" Text="Type in a column's filter box to filter the report; the export holds the filtered rows." />
            </div>
        </div>
        <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" PageSize="10" AllowFilteringByColumn="true" OnColumnCreated="RadGrid1_ColumnCreated" />
        <asp:LinkButton ID="ReturnButton" runat="server" Text="Return" />
        <asp:LinkButton ID="ExportButton" runat="server" Text="Export to Excel (.xlsx)" />
        <asp:LinkButton ID="ExportButton2" runat="server" Text="Export to Excel XML (.xls)" />
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="AjaxLoadingPanel1" runat="server">
        <asp:Image ID="Image2" runat="server" ImageUrl="/images/bullet_key.png" />
    </telerik:RadAjaxLoadingPanel>
</form>
</body>
</html>
