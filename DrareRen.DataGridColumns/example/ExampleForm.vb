''' <summary>
''' A short caller of DrareRen.DataGridColumns: a DataGrid laid out with the three column styles,
''' a TextEdit, and a button that picks a row with frmDG and writes it into the TextEdit.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Ripe and Show are String columns because DataGridCheckColumn compares the cell text with
    ''' "True" and writes "True" or "False" back; the Show cells stay empty, since the button column
    ''' draws PerpetualText instead of the value.
    ''' </summary>
    Private ReadOnly table As New DataTable("Fruit")
    Private ReadOnly grid As New DataGrid
    Private ReadOnly picked As New TextEdit
    Private WithEvents pickButton As New Button
    Private WithEvents showColumn As New DataGridXPButtonColumn

    Public Sub New()
        Text = "DrareRen.DataGridColumns example"
        Size = New Size(420, 300)
        table.Columns.Add("ID", GetType(Integer))
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Ripe", GetType(String))
        table.Columns.Add("Show", GetType(String))
        table.Rows.Add(1, "Apple", "True", "")
        table.Rows.Add(2, "Banana", "False", "")
        table.Rows.Add(3, "Cherry", "True", "")

        Dim style As New DataGridTableStyle
        ' The style applies only when its MappingName equals the bound table's name, here "Fruit".
        style.MappingName = table.TableName
        Dim nameColumn As New DataGridLabelColumn
        nameColumn.MappingName = "Name" : nameColumn.HeaderText = "Name" : nameColumn.Width = 120
        Dim ripeColumn As New DataGridCheckColumn
        ripeColumn.MappingName = "Ripe" : ripeColumn.HeaderText = "Ripe" : ripeColumn.Alignment = HorizontalAlignment.Center
        showColumn.MappingName = "Show" : showColumn.HeaderText = "" : showColumn.PerpetualText = "Show"
        ' ID gets no column style, so the grid shows only these three columns, even though the
        ' picker later uses ID as its value member.
        style.GridColumnStyles.AddRange(New DataGridColumnStyle() {nameColumn, ripeColumn, showColumn})
        grid.TableStyles.Add(style)
        grid.DataSource = table
        grid.SetBounds(8, 8, 390, 180)

        picked.SetBounds(8, 200, 280, 24)
        pickButton.Text = "Pick..."
        pickButton.SetBounds(298, 200, 100, 24)
        Controls.AddRange(New Control() {grid, picked, pickButton})
    End Sub

    Private Sub pickButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pickButton.Click
        Dim picker As New frmDG
        picker.Tbl = table
        picker.ValueMember = "ID"
        picker.DisplayMember = "Name"
        ' The picker opens on the row that is current in the grid.
        picker.StartRow = grid.CurrentRowIndex
        picker.ShowDialog(Me)
        ' ReturnRow indexes table.Rows directly; a cancelled pick gives back StartRow, so the
        ' start row's name is written then.
        picked.Text = table.Rows(picker.ReturnRow)("Name").ToString
        picker.Dispose()
    End Sub

    Private Sub showColumn_Click(ByVal sender As DataGridXPButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String) Handles showColumn.Click
        ' The event's value is the empty Show cell, so the name is read through the current row,
        ' which the column's mouse handler set to the clicked row just before raising Click.
        picked.Text = table.Rows(grid.CurrentRowIndex)("Name").ToString
    End Sub

    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

End Class
