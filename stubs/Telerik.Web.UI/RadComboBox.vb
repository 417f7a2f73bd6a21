' Stand-in for Telerik's RadComboBox: a drop-down list, or a list of check boxes when CheckBoxes is set.
' Its items and their choices are kept in view state, so they survive postbacks.
Public Enum RadComboBoxSort
    None
    Ascending
End Enum

Public Class RadComboBoxItem
    Public Property Text As String = ""
    Public Property Value As String = ""
    Public Property ToolTip As String = ""
    Public Property ImageUrl As String = ""
    Public Property Selected As Boolean
    Friend Owner As RadComboBoxItemCollection

    Public Sub Remove()
        Owner.Remove(Me)
    End Sub
End Class

Public Class RadComboBoxItemCollection
    Inherits Collection(Of RadComboBoxItem)

    Protected Overrides Sub InsertItem(index As Integer, item As RadComboBoxItem)
        item.Owner = Me
        MyBase.InsertItem(index, item)
    End Sub
End Class

Public Class RadComboBox
    Inherits WebControl
    Implements IPostBackDataHandler

    Public ReadOnly Property Items As New RadComboBoxItemCollection
    Public Property CheckBoxes As Boolean
    Public Property Sort As RadComboBoxSort

    Public ReadOnly Property SelectedValue As String
        Get
            Dim item = If(Items.FirstOrDefault(Function(i) i.Selected), Items.FirstOrDefault())
            Return If(item Is Nothing, "", item.Value)
        End Get
    End Property

    ''' <summary>
    ''' Checked and selected are one flag here, while Telerik's items keep a Checked flag apart from
    ''' Selected, and its CheckedItems reads Checked.
    ''' </summary>
    Public ReadOnly Property CheckedItems As IList(Of RadComboBoxItem)
        Get
            Return Items.Where(Function(i) i.Selected).ToList()
        End Get
    End Property

    Public Function FindItemByValue(value As String) As RadComboBoxItem
        Return Items.FirstOrDefault(Function(i) i.Value = value)
    End Function

    Public Sub SortItems()
        If Sort = RadComboBoxSort.None Then Return
        Dim sorted = Items.OrderBy(Function(i) i.Text).ToList()
        Items.Clear()
        sorted.ForEach(AddressOf Items.Add)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return New Pair(MyBase.SaveViewState(), Items.SelectMany(Function(i) {i.Text, i.Value, i.ToolTip, i.ImageUrl, If(i.Selected, "1", "")}).ToArray())
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim saved As Pair = savedState
        Dim fields As String() = saved.Second
        MyBase.LoadViewState(saved.First)
        Items.Clear()
        For n As Integer = 0 To fields.Length - 1 Step 5
            Items.Add(New RadComboBoxItem With {.Text = fields(n), .Value = fields(n + 1), .ToolTip = fields(n + 2), .ImageUrl = fields(n + 3), .Selected = fields(n + 4) <> ""})
        Next
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Page.RegisterRequiresPostBack(Me)
    End Sub

    ' A disabled list keeps its choice; a list of check boxes posts nothing when none is checked.
    Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim values = postCollection.GetValues(postDataKey)
        If IsEnabled AndAlso (CheckBoxes OrElse values IsNot Nothing) Then
            For Each item In Items
                item.Selected = values IsNot Nothing AndAlso values.Contains(item.Value)
            Next
        End If
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return If(CheckBoxes, HtmlTextWriterTag.Div, HtmlTextWriterTag.Select)
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        MyBase.AddAttributesToRender(writer)
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        For Each item In Items
            Dim fields = {UniqueID, HttpUtility.HtmlAttributeEncode(item.Value), HttpUtility.HtmlAttributeEncode(item.ToolTip), HttpUtility.HtmlAttributeEncode(item.ImageUrl), HttpUtility.HtmlEncode(item.Text), If(item.Selected, If(CheckBoxes, " checked", " selected"), "")}
            If CheckBoxes Then
                writer.Write("<label title=""{2}""><input type=""checkbox"" name=""{0}"" value=""{1}""{5} /><img src=""{3}"" alt="""" />{4}</label><br />", fields)
            Else
                writer.Write("<option value=""{1}"" title=""{2}""{5}>{4}</option>", fields)
            End If
        Next
    End Sub
End Class
