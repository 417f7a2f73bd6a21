Namespace Passwordstate

    Public Class PasswordList

        ' Every shared password list and folder; Folder reads "True" for a folder.
        Public Shared Function QueryPasswordLists_Admin_ForExpiringPasswordsReport() As DataTable
            Return Common.QueryDatabase("SELECT PasswordListID, PasswordList, Description, TreePath, Folder, ImageFileName FROM PasswordLists")
        End Function

    End Class

End Namespace
