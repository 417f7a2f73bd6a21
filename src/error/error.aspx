<%@ Page AutoEventWireup="false" CodeBehind="error.aspx.vb" Inherits="error_error" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body>
    <h2>An error has occurred</h2>
    <p><asp:Label ID="ErrorCode" runat="server" /></p>
</body>
</html>
