''' <summary>
''' Draws PerpetualText as a button in every row, and raises Click with that row current in the
''' grid when a row's button is clicked.
''' </summary>
Public Class DataGridXPButtonColumn
    Inherits DataGridLabelColumn

    ''' <summary>
    ''' The arguments are the column, its MappingName and the clicked row's cell text, or NullText
    ''' where the value is null.
    ''' </summary>
    Public Event Click(ByVal sender As DataGridXPButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String)

    Private m_perpetualText As String = String.Empty
    Public Property PerpetualText() As String
        Get
            Return m_perpetualText
        End Get
        Set(ByVal Value As String)
            m_perpetualText = Value
            ' Invalidate repaints the column so that every row shows the new caption.
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The base mouse handler calls this only for a left click on an existing row of this column,
    ''' after making that row current.
    ''' </summary>
    Protected Overrides Sub CellClick(ByVal source As CurrencyManager, ByVal rowNum As Integer)
        RaiseEvent Click(Me, MappingName, CellText(source, rowNum))
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        ' The face is inset 1 pixel on each side: bounds of 100x20 give a 98x18 face. A face with
        ' no area skips the button but still gets the text.
        Dim face As New Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - 2, bounds.Height - 2)
        If face.Width > 0 AndAlso face.Height > 0 Then ControlPaint.DrawButton(g, face, ButtonState.Normal)
        Dim format As New StringFormat(StringFormatFlags.NoWrap)
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        g.DrawString(PerpetualText, Me.DataGridTableStyle.DataGrid.Font, SystemBrushes.ControlText, RectangleF.op_Implicit(face), format)
    End Sub

End Class
