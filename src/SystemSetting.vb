Namespace Passwordstate

    Public Class SystemSetting

        Public Shared Function QueryReportingAPIKey() As String
            ' Takes the first SystemSettings row, so an empty table makes Rows(0) throw; a null
            ' key gives an empty string.
            Return Common.QueryDatabase("SELECT ReportingAPIKey FROM SystemSettings").Rows(0)("ReportingAPIKey").ToString()
        End Function

    End Class

End Namespace
