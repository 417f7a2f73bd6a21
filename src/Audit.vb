Namespace Passwordstate

    Public Class Audit

        ' Stores an audit row for the session's user, at this time.
        Public Shared Sub AddAuditing(AuditType As String, Description As String, PasswordListID As Integer, PasswordID As Integer)
            Common.QueryDatabase("INSERT INTO Auditing (UserID, AuditType, Description, PasswordListID, PasswordID, DateTime) VALUES (@p0, @p1, @p2, @p3, @p4, datetime('now'))", HttpContext.Current.Session("UserID"), AuditType, Description, PasswordListID, PasswordID)
        End Sub

    End Class

End Namespace
