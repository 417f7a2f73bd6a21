Namespace Passwordstate

    Public Class SecurityGroup

        Public Shared Function QueryAllSecurityGroups() As DataTable
            ' Named DisplayName, as QueryAllUsers names its column, and sorted by that name.
            Return Common.QueryDatabase("SELECT SecurityGroupID, SecurityGroupName AS DisplayName FROM SecurityGroups ORDER BY DisplayName")
        End Function

    End Class

End Namespace
