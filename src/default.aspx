<%@ Page AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="reporting_default" %>
<!DOCTYPE html>
<html>
<head><title>Reports</title><link href="/css/site.css" rel="stylesheet" type="text/css" /></head>
<body>
    <h2>Reports</h2>
    <asp:Literal ID="ReportLinks" runat="server" />
</body>
</html>
