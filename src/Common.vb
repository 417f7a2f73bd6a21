Namespace Passwordstate

    Public Class Common

        ' Runs one SQL statement on the application's database, the values bound as @p0, @p1, ...
        Friend Shared Function QueryDatabase(Sql As String, ParamArray Values() As Object) As DataTable
            Dim Table As New DataTable
            Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                Dim Command As New SqliteCommand(Sql, Connection)
                For i As Integer = 0 To Values.Length - 1
                    Command.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Dim Adapter As New SqliteDataAdapter(Command)
                Adapter.Fill(Table)
            End Using
            Return Table
        End Function

        ' Loads the signed-in account's UserID, FirstName, Surname and the Base URL (SiteURL) into the session when
        ' they are missing; an account that is no user gets none.
        Public Shared Sub QuerySessionStatus(PagePath As String)
            Dim Session = HttpContext.Current.Session
            If Session("UserID") IsNot Nothing Then Return
            Dim Account As DataTable = QueryDatabase("SELECT UserID, FirstName, Surname, (SELECT BaseURL FROM SystemSettings) AS SiteURL FROM Users WHERE UserID = @p0", HttpContext.Current.User.Identity.Name)
            For Each r As DataRow In Account.Rows
                For Each c As DataColumn In Account.Columns
                    Session(c.ColumnName) = r(c)
                Next
            Next
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<link href=""/css/site.css"" rel=""stylesheet"" type=""text/css"" />"
        End Function

        Public Shared Sub AddDebugInfoDataNoRedirect(DebugType As String, Details As String, Severity As String)
            QueryDatabase("INSERT INTO DebugInfo (DebugType, Details, Severity, DateTime) VALUES (@p0, @p1, @p2, datetime('now'))", DebugType, Details, Severity)
        End Sub

        ' Stores the debug row, then shows the error page, which shows Session("ErrorCode").
        Public Shared Sub AddDebugInfoData(DebugType As String, Details As String, Severity As String)
            AddDebugInfoDataNoRedirect(DebugType, Details, Severity)
            HttpContext.Current.Response.Redirect("/error/error.aspx", True)
        End Sub

    End Class

End Namespace
