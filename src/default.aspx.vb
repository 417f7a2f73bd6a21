' The reports list, which the report page's Return button goes back to: a link to each report that the page handles.
Public Class reporting_default
    Inherits Page

    Protected ReportLinks As Literal

    Protected Overrides Sub OnLoad(e As EventArgs)
        For ReportID As Integer = 1 To 49
            If ReportID <> 35 Then ReportLinks.Text &= String.Format("<a href=""datareport.aspx?ReportID={0}"">Report {0}</a><br />", ReportID)
        Next
    End Sub

End Class
