''' <summary>
''' A check box over a String column: checked where the text is "True". A click toggles it,
''' storing "True" when checked and "False" when not.
''' </summary>
Public Class DataGridCheckColumn
    Inherits DataGridLabelColumn

    Protected Overrides Sub CellClick(ByVal source As CurrencyManager, ByVal rowNum As Integer)
        SetColumnValueAtRow(source, rowNum, IIf(CellText(source, rowNum) = "True", "False", "True"))
        source.EndCurrentEdit()
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        Dim size As Integer = Math.Min(13, bounds.Height - 2)
        If size <= 0 Then Return
        Dim x As Integer = bounds.X + 2
        Select Case Alignment
            Case HorizontalAlignment.Center : x = bounds.X + (bounds.Width - size) \ 2
            Case HorizontalAlignment.Right : x = bounds.Right - size - 2
        End Select
        ControlPaint.DrawCheckBox(g, x, bounds.Y + (bounds.Height - size) \ 2, size, size, IIf(CellText(source, rowNum) = "True", ButtonState.Checked, ButtonState.Normal))
    End Sub

End Class
