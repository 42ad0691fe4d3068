<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' frmDG over a three-row table, shown as a caller shows it.
''' </summary>
Public Class FrmDGTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh picker, and Dispose
    ''' frees it.
    ''' </summary>
    Private ReadOnly picker As New DrareRen.DataGridColumns.frmDG()
    Private grid As DataGrid

    Public Sub New()
        Dim table As New DataTable("Colors")
        table.Columns.Add("ID", GetType(Integer))
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Secret", GetType(String))
        table.Rows.Add(1, "Red", "a")
        table.Rows.Add(2, "Green", "b")
        table.Rows.Add(3, "Blue", "c")
        picker.Tbl = table
        picker.ValueMember = "ID"
        picker.DisplayMember = "Name"
        ' StartRow 1 is both the row the grid opens on and the row that Cancel or Escape returns.
        picker.StartRow = 1
    End Sub

    Private Sub ShowPicker()
        picker.Show()
        ' DoEvents runs the pending window messages before the grid is looked up.
        Application.DoEvents()
        grid = CType(picker.Controls.Find("DataGrid1", True)(0), DataGrid)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        picker.Dispose()
    End Sub

    Private Sub Raise(ByVal target As Control, ByVal handler As String, ByVal e As EventArgs)
        ' The handler is found by name and by e's exact type, so "OnKeyDown" with a KeyEventArgs
        ' reaches the override that a real key press would reach.
        target.GetType().GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

    <Fact>
    Public Sub OkReturnsTheRowPicked()
        ShowPicker()
        Assert.Same(picker.Tbl, grid.DataSource)
        Assert.Equal(1, grid.CurrentRowIndex)
        ' Moving to row 2 before OK shows that OK returns the current row, not StartRow.
        grid.CurrentRowIndex = 2
        Raise(picker.Controls.Find("btnOk", True)(0), "OnClick", EventArgs.Empty)
        Assert.Equal(2, picker.ReturnRow)
    End Sub

    <Fact>
    Public Sub CancelAndEscapeReturnStartRow()
        ShowPicker()
        grid.CurrentRowIndex = 2
        Raise(picker.Controls.Find("btnCancel", True)(0), "OnClick", EventArgs.Empty)
        Assert.Equal(1, picker.ReturnRow)

        ' The first picker is closed by Cancel, so Escape is tested on a second one with StartRow
        ' 0, which must return 0 even with row 2 current.
        Dim second As New DrareRen.DataGridColumns.frmDG()
        second.Tbl = picker.Tbl : second.ValueMember = "ID" : second.DisplayMember = "Name" : second.StartRow = 0
        second.Show()
        Application.DoEvents()
        Dim secondGrid As DataGrid = CType(second.Controls.Find("DataGrid1", True)(0), DataGrid)
        secondGrid.CurrentRowIndex = 2
        Raise(secondGrid, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.Equal(0, second.ReturnRow)
        second.Dispose()
    End Sub

    <Fact>
    Public Sub ChildFieldsAreLeftOutWithAllDictionaryColumns2()
        ' With this mode, ChildFields names columns to leave out: of ID, Name and Secret, two
        ' remain.
        picker.allDictionaryColumns = 2
        picker.ChildFields(0) = "Secret"
        ShowPicker()
        Dim columns As GridColumnStylesCollection = grid.TableStyles(0).GridColumnStyles
        Assert.Equal(2, columns.Count)
        Assert.True(columns.Contains("ID") AndAlso columns.Contains("Name"))
        Assert.False(columns.Contains("Secret"))
    End Sub

End Class
