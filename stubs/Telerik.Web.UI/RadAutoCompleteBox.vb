' Stand-in for Telerik's RadAutoCompleteBox: a text box that suggests the DataTextField values of its DataSource.
' The typed text becomes the entry of the DataSource row that it matches: the row of that very text, else the
' first row that the Filter finds it in.
Public Enum RadAutoCompleteFilter
    Contains
    StartsWith
End Enum

Public Class AutoCompleteBoxEntry
    Public Property Text As String
    Public Property Value As String
End Class

Public Class RadAutoCompleteBox
    Inherits WebControl
    Implements IPostBackDataHandler

    Private typedText As String = ""
    Public Property DataSource As DataTable
    Public Property DataTextField As String
    Public Property DataValueField As String
    Public Property Filter As RadAutoCompleteFilter

    ''' <summary>
    ''' At most one entry comes from the typed text here, while Telerik's box can hold one entry for
    ''' each token the user picks.
    ''' </summary>
    Public ReadOnly Property Entries As List(Of AutoCompleteBoxEntry)
        Get
            Dim found As New List(Of AutoCompleteBoxEntry)
            If typedText = "" OrElse DataSource Is Nothing Then Return found
            Dim rows = DataSource.Rows.Cast(Of DataRow)()
            Dim row = If(rows.FirstOrDefault(Function(r) String.Equals(r(DataTextField).ToString(), typedText, StringComparison.OrdinalIgnoreCase)),
                         rows.FirstOrDefault(Function(r) If(Filter = RadAutoCompleteFilter.Contains,
                                                           r(DataTextField).ToString().IndexOf(typedText, StringComparison.OrdinalIgnoreCase) >= 0,
                                                           r(DataTextField).ToString().StartsWith(typedText, StringComparison.OrdinalIgnoreCase))))
            If row IsNot Nothing Then found.Add(New AutoCompleteBoxEntry With {.Text = row(DataTextField).ToString(), .Value = row(DataValueField).ToString()})
            Return found
        End Get
    End Property

    Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        If IsEnabled Then typedText = postCollection(postDataKey)
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Input
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, typedText)
        writer.AddAttribute("list", ClientID & "_list")
        MyBase.AddAttributesToRender(writer)
    End Sub

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        MyBase.Render(writer)
        writer.Write("<datalist id=""{0}_list"">", ClientID)
        For Each row As DataRow In DataSource.Rows
            writer.Write("<option value=""{0}"" />", HttpUtility.HtmlAttributeEncode(row(DataTextField).ToString()))
        Next
        writer.Write("</datalist>")
    End Sub
End Class
