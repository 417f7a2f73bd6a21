Namespace Passwordstate

    Public Class SiteLocation

        ' The remote site locations of the given names; an array holding only "" stands for all of them.
        Public Shared Function QuerySiteLocations(SiteLocations As String()) As DataTable
            If SiteLocations.Length = 1 AndAlso SiteLocations(0) = "" Then
                Return Common.QueryDatabase("SELECT SiteID, SiteLocation FROM SiteLocations ORDER BY SiteLocation")
            End If
            Return Common.QueryDatabase("SELECT SiteID, SiteLocation FROM SiteLocations WHERE SiteLocation IN (" & String.Join(", ", SiteLocations.Select(Function(s, i) "@p" & i)) & ") ORDER BY SiteLocation", SiteLocations)
        End Function

    End Class

End Namespace
