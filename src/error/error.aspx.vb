' The error page that a stored debug row sends the browser to: it shows the session's ErrorCode.
Public Class error_error
    Inherits Page

    Protected ErrorCode As Label

    Protected Overrides Sub OnLoad(e As EventArgs)
        ErrorCode.Text = HttpUtility.HtmlEncode(Session("ErrorCode"))
    End Sub

End Class
