' Stand-in for Telerik's RadGrid: a table of the DataTable that NeedDataSource hands it, one auto-generated column
' a data column, with a filter box a column (contains), a numeric pager, and export to Excel through ClosedXML
' (.xlsx) or as Excel's XML Spreadsheet (.xls). It asks for data once a request: on Rebind, or before it renders.
Public Enum GridKnownFunction
    NoFilter
    Contains
End Enum

Public Enum GridExcelExportFormat
    ExcelML
    Xlsx
End Enum

Public Class GridColumn
    Public Property UniqueName As String
    Public Property Visible As Boolean = True
    Public Property AutoPostBackOnFilter As Boolean
    Public Property CurrentFilterFunction As GridKnownFunction
    Friend FilterValue As String
End Class

Public Class GridColumnCreatedEventArgs
    Inherits EventArgs
    Public Property Column As GridColumn
End Class

Public Delegate Sub GridColumnCreatedEventHandler(sender As Object, e As GridColumnCreatedEventArgs)

Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridExcelSettings
    Public Property Format As GridExcelExportFormat
End Class

Public Class GridExportSettings
    Public Property FileName As String = "RadGridExport"
    Public Property IgnorePaging As Boolean
    Public Property ExportOnlyData As Boolean
    ''' <summary>
    ''' ExportOnlyData, OpenInNewWindow and SuppressColumnDataFormatStrings are never read by this
    ''' stub, while Telerik's export acts on each of them.
    ''' </summary>
    Public Property OpenInNewWindow As Boolean
    Public Property SuppressColumnDataFormatStrings As Boolean
    Public ReadOnly Property Excel As New GridExcelSettings
End Class

Public Class GridTableView
    Private ReadOnly grid As RadGrid
    Public Property RequiresBinding As Boolean

    Friend Sub New(grid As RadGrid)
        Me.grid = grid
    End Sub

    Public Sub ExportToExcel()
        grid.Export()
    End Sub
End Class

Public Class RadGrid
    Inherits WebControl

    Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
    Public Event ColumnCreated As GridColumnCreatedEventHandler
    Public Property DataSource As Object
    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer = 10
    Public Property AllowFilteringByColumn As Boolean
    Public ReadOnly Property ExportSettings As New GridExportSettings
    Public ReadOnly Property MasterTableView As GridTableView
    Private ReadOnly columns As New List(Of GridColumn)
    Private table As DataTable
    Private filteredRows As New List(Of DataRow)
    Private bound As Boolean

    Public Sub New()
        MasterTableView = New GridTableView(Me)
    End Sub

    Public Property CurrentPageIndex As Integer
        Get
            Return If(ViewState("CurrentPageIndex"), 0)
        End Get
        Set(value As Integer)
            ViewState("CurrentPageIndex") = value
        End Set
    End Property

    ' A pager button posts the number of its page.
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Dim pageNumber = Page.Request.Form(UniqueID & "$Page")
        If pageNumber IsNot Nothing Then CurrentPageIndex = CInt(pageNumber) - 1
    End Sub

    Public Sub Rebind()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
        table = TryCast(DataSource, DataTable)
        columns.Clear()
        If table IsNot Nothing Then
            For Each dataColumn As DataColumn In table.Columns
                Dim column As New GridColumn With {.UniqueName = dataColumn.ColumnName, .FilterValue = If(Page.Request.Form(UniqueID & "$Filter$" & dataColumn.ColumnName), "")}
                RaiseEvent ColumnCreated(Me, New GridColumnCreatedEventArgs With {.Column = column})
                columns.Add(column)
            Next
            filteredRows = table.Rows.Cast(Of DataRow).Where(Function(r) columns.All(Function(c) c.CurrentFilterFunction <> GridKnownFunction.Contains OrElse r(c.UniqueName).ToString().Contains(c.FilterValue))).ToList()
        Else
            filteredRows = New List(Of DataRow)
        End If
        bound = True
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        If Not bound Then Rebind()
        CurrentPageIndex = Math.Min(CurrentPageIndex, (filteredRows.Count - 1) \ PageSize)
    End Sub

    ' The rows that pass every column's filter; those of the current page alone when paged.
    Private Function ShownRows(paged As Boolean) As List(Of DataRow)
        Return If(paged AndAlso AllowPaging, filteredRows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList(), filteredRows)
    End Function

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim shown = columns.Where(Function(c) c.Visible).ToList()
        Dim rows = ShownRows(True)
        writer.Write("<table class=""rgMasterTable""><tr>")
        shown.ForEach(Sub(c) writer.Write("<th>{0}</th>", HttpUtility.HtmlEncode(c.UniqueName)))
        If AllowFilteringByColumn Then
            writer.Write("</tr><tr class=""rgFilterRow"">")
            shown.ForEach(Sub(c) writer.Write("<td><input type=""text"" name=""{0}$Filter${1}"" value=""{2}""{3} /></td>", UniqueID, HttpUtility.HtmlAttributeEncode(c.UniqueName), HttpUtility.HtmlAttributeEncode(c.FilterValue), If(c.AutoPostBackOnFilter, " onchange=""this.form.submit()""", "")))
        End If
        writer.Write("</tr>")
        For Each row In rows
            writer.Write("<tr>")
            shown.ForEach(Sub(c) writer.Write("<td>{0}</td>", HttpUtility.HtmlEncode(row(c.UniqueName).ToString())))
            writer.Write("</tr>")
        Next
        If rows.Count = 0 Then writer.Write("<tr><td colspan=""{0}"">No records to display.</td></tr>", Math.Max(1, shown.Count))
        writer.Write("</table>")
        Dim pageCount = (filteredRows.Count + PageSize - 1) \ PageSize
        For pageNumber = 1 To If(AllowPaging AndAlso pageCount > 1, pageCount, 0)
            writer.Write("<input type=""submit"" name=""{0}$Page"" value=""{1}""{2} />", UniqueID, pageNumber, If(pageNumber = CurrentPageIndex + 1, " class=""rgCurrentPage""", ""))
        Next
    End Sub

    ' Sends the filtered rows, of every page when IgnorePaging is set, in their visible columns, as an attachment.
    Friend Sub Export()
        If Not bound Then Rebind()
        Dim names = columns.Where(Function(c) c.Visible).Select(Function(c) c.UniqueName).ToArray()
        Dim sheet = If(table, New DataTable).Clone()
        ShownRows(Not ExportSettings.IgnorePaging).ForEach(AddressOf sheet.ImportRow)
        sheet = New DataView(sheet).ToTable("Report", False, names)
        Dim xlsx = ExportSettings.Excel.Format = GridExcelExportFormat.Xlsx
        Dim response = Page.Response
        response.Clear()
        response.AddHeader("Content-Disposition", "attachment; filename=" & ExportSettings.FileName & If(xlsx, ".xlsx", ".xls"))
        If xlsx Then
            response.ContentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
            Using book As New XLWorkbook(), stream As New MemoryStream()
                book.Worksheets.Add(sheet)
                book.SaveAs(stream)
                response.BinaryWrite(stream.ToArray())
            End Using
        Else
            response.ContentType = "application/vnd.ms-excel"
            response.Write("<?xml version=""1.0""?><Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""><Worksheet ss:Name=""Report""><Table>")
            response.Write(ExcelRow(names))
            For Each row As DataRow In sheet.Rows
                response.Write(ExcelRow(row.ItemArray))
            Next
            response.Write("</Table></Worksheet></Workbook>")
        End If
        response.End()
    End Sub

    Private Shared Function ExcelRow(values As IEnumerable(Of Object)) As String
        ' Every cell is typed String here, while Telerik's ExcelML export gives number and date
        ' cells their own types.
        Return "<Row>" & String.Concat(values.Select(Function(v) "<Cell><Data ss:Type=""String"">" & HttpUtility.HtmlEncode(v.ToString()) & "</Data></Cell>")) & "</Row>"
    End Function
End Class
