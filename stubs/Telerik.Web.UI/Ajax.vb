' Stand-ins for Telerik's AJAX controls. Full postbacks stand in for partial updates: the managers render
' nothing, the AJAX panel is a plain panel and the loading panel shows nothing.
Public Class RadScriptManager
    Inherits Control
End Class

Public Class RadAjaxManager
    Inherits Control
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadAjaxLoadingPanel
    Inherits Control

    Protected Overrides Sub Render(writer As HtmlTextWriter)
    End Sub
End Class
