''' <summary>
''' Shows the row's value as read-only text. It is also the base of the columns that answer a
''' click on a cell (DataGridXPButtonColumn, DataGridCheckColumn) without an edit control.
''' </summary>
Public Class DataGridLabelColumn
    Inherits DataGridColumnStyle

    Private grid As DataGrid

    Protected Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)
        If grid IsNot Nothing Then RemoveHandler grid.MouseUp, AddressOf Grid_MouseUp
        grid = value
        If grid IsNot Nothing Then AddHandler grid.MouseUp, AddressOf Grid_MouseUp
        MyBase.SetDataGridInColumn(value)
    End Sub

    ''' <summary>
    ''' A left click on a cell of this column makes that row current and hands it to CellClick.
    ''' The new-row line holds no row yet, so a click there is passed over.
    ''' </summary>
    Private Sub Grid_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim hit As DataGrid.HitTestInfo = grid.HitTest(e.X, e.Y)
        If e.Button <> MouseButtons.Left OrElse hit.Type <> DataGrid.HitTestType.Cell Then Return
        If Me.DataGridTableStyle Is Nothing OrElse Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me) <> hit.Column Then Return
        Dim source As CurrencyManager = CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager)
        If hit.Row >= source.Count Then Return
        grid.CurrentCell = New DataGridCell(hit.Row, hit.Column)
        CellClick(source, hit.Row)
        grid.Invalidate()
    End Sub

    ''' <summary>
    ''' A label does nothing when clicked.
    ''' </summary>
    Protected Overridable Sub CellClick(ByVal source As CurrencyManager, ByVal rowNum As Integer)
    End Sub

    Protected Function CellText(ByVal source As CurrencyManager, ByVal rowNum As Integer) As String
        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        If value Is Nothing OrElse IsDBNull(value) Then Return NullText
        Return value.ToString()
    End Function

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The cell has no edit control: it is read-only.
    ''' </summary>
    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal displayText As String, ByVal cellIsVisible As Boolean)
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        Return FontHeight + 4
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return FontHeight + 4
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
        Return New Size(Width, FontHeight + 4)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, SystemBrushes.Window, SystemBrushes.WindowText, alignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        DrawText(g, bounds, CellText(source, rowNum), foreBrush)
    End Sub

    Protected Sub DrawText(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal foreBrush As Brush)
        Dim format As New StringFormat(StringFormatFlags.NoWrap)
        format.LineAlignment = StringAlignment.Center
        Select Case Alignment
            Case HorizontalAlignment.Center : format.Alignment = StringAlignment.Center
            Case HorizontalAlignment.Right : format.Alignment = StringAlignment.Far
        End Select
        g.DrawString(text, Me.DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.op_Implicit(bounds), format)
    End Sub

End Class
