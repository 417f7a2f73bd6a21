Namespace Passwordstate

    Public Class SecurityAdmin

        ' True when the session's user holds the security administrator role.
        Public Shared Function QueryIfSecurityAdminRole(Role As String) As Boolean
            Return Common.QueryDatabase("SELECT 1 FROM SecurityAdminRoles WHERE UserID = @p0 AND Role = @p1", HttpContext.Current.Session("UserID") & "", Role).Rows.Count > 0
        End Function

    End Class

End Namespace
