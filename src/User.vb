Namespace Passwordstate

    Public Class User

        Public Shared Function QueryAllUsers() As DataTable
            ' DisplayName joins first name and surname with a space, and SQLite's || gives null
            ' when either part is null.
            Return Common.QueryDatabase("SELECT UserID, FirstName || ' ' || Surname AS DisplayName FROM Users ORDER BY DisplayName")
        End Function

    End Class

End Namespace
