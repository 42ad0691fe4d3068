<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The upload grid as Main lays it out: its Remove, Delete Original and Status columns.
''' </summary>
Public Class GridColumnTests
    Implements IDisposable

    Private ReadOnly form As New FileStoreDB.Main()
    Private ReadOnly grid As DataGrid

    Public Sub New()
        form.Show()
        Application.DoEvents()
        grid = CType(form.Controls.Find("resultsGrid", True)(0), DataGrid)
        For Each name As String In New String() {"a.txt", "b.txt"}
            Dim row As DataRow = FileStoreDB.Main.selectedFilesTable.NewRow()
            row("FullName") = "/tmp/" & name
            row("Name") = name
            row("KeyWords") = name
            row("deleteCheckBox") = ""
            row("Status") = "Ready"
            FileStoreDB.Main.selectedFilesTable.Rows.Add(row)
        Next
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        form.Dispose()
    End Sub

    Friend Shared Function StyleIndex(ByVal grid As DataGrid, ByVal mappingName As String) As Integer
        Return grid.TableStyles(0).GridColumnStyles.IndexOf(grid.TableStyles(0).GridColumnStyles(mappingName))
    End Function

    ''' <summary>
    ''' The grid's rows sorted by Name, last first, as a click on that header sorts them.
    ''' </summary>
    Friend Shared Function SortedByName(ByVal grid As DataGrid) As DataView
        Dim view As DataView = CType(CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager).List, DataView)
        view.Sort = "Name DESC"
        Return view
    End Function

    ''' <summary>
    ''' A left click in the middle of a cell, as the grid gets it from the mouse.
    ''' </summary>
    Private Sub ClickCell(ByVal row As Integer, ByVal column As Integer)
        Dim r As Rectangle = grid.GetCellBounds(row, column)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        For Each handler As String In New String() {"OnMouseDown", "OnMouseUp"}
            GetType(DataGrid).GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, New Object() {e})
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' With the grid sorted by Name, last first, b.txt shows first, and its Remove button
    ''' removes it.
    ''' </summary>
    <Fact>
    Public Sub RemoveButtonRemovesThatRow()
        SortedByName(grid)
        ClickCell(0, StyleIndex(grid, " "))
        Assert.Equal(1, FileStoreDB.Main.selectedFilesTable.Rows.Count)
        Assert.Equal("a.txt", FileStoreDB.Main.selectedFilesTable.Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub DeleteOriginalClickTogglesTrue()
        ClickCell(0, StyleIndex(grid, "deleteCheckBox"))
        Assert.Equal("True", FileStoreDB.Main.selectedFilesTable.Rows(0)("deleteCheckBox").ToString)
        Assert.NotEqual("True", FileStoreDB.Main.selectedFilesTable.Rows(1)("deleteCheckBox").ToString)
        ClickCell(0, StyleIndex(grid, "deleteCheckBox"))
        Assert.NotEqual("True", FileStoreDB.Main.selectedFilesTable.Rows(0)("deleteCheckBox").ToString)
    End Sub

    ''' <summary>
    ''' The Status cell draws the row's status: the cell painted with a status differs from the
    ''' same cell painted empty.
    ''' </summary>
    <Fact>
    Public Sub StatusColumnShowsTheStatus()
        Dim column As DataGridColumnStyle = grid.TableStyles(0).GridColumnStyles("Status")
        Dim source As CurrencyManager = CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager)
        Dim paint As Reflection.MethodInfo = GetType(DataGridColumnStyle).GetMethod("Paint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(Graphics), GetType(Rectangle), GetType(CurrencyManager), GetType(Integer), GetType(Brush), GetType(Brush), GetType(Boolean)}, Nothing)
        Dim shots As New List(Of Bitmap)
        For Each status As String In New String() {"", "Success!"}
            FileStoreDB.Main.selectedFilesTable.Rows(0)("Status") = status
            Dim shot As New Bitmap(80, 20)
            Using g As Graphics = Graphics.FromImage(shot)
                paint.Invoke(column, New Object() {g, New Rectangle(0, 0, 80, 20), source, 0, Brushes.White, Brushes.Black, False})
            End Using
            shots.Add(shot)
        Next
        Dim differs As Boolean = False
        For x As Integer = 0 To 79
            For y As Integer = 0 To 19
                If shots(0).GetPixel(x, y) <> shots(1).GetPixel(x, y) Then differs = True
            Next
        Next
        Assert.True(differs)
    End Sub

End Class
