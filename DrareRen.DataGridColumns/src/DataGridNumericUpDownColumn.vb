' Hosts a numeric up-down editor inside a Windows Forms DataGrid column. The column style owns one
' RSNumericUpDown, which it parents to the grid, places over the cell being edited, and hides
' again on commit or abort; cells that are not being edited are drawn as plain text. Edit loads
' the cell value into the control and saves it for RollBack. Commit writes the control's Value
' back through SetColumnValueAtRow, and Abort restores the saved text. IsInEdit ties these steps
' together: it is set at the end of Edit, cleared by PresentationDone, and Commit writes only
' while it is set. The constructor runs an activation check first and creates the control only if
' that check passes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Management
Public Class DataGridNumericUpDownColumn
    Inherits DataGridColumnStyle

    ''' <summary>
    ''' Each event here is raised by the matching NumericUpDown handler near the end of the class,
    ''' with the column rather than the control as sender.
    ''' </summary>
    Public Event MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' The single editing control shared by every row of the column. WithEvents lets the Handles
    ''' clauses below bind to it. It stays Nothing if the constructor returns before creating it.
    ''' </summary>
    Public WithEvents NumericUpDown As RSNumericUpDown
    Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Event MouseLeave(ByVal sender As Object, ByVal e As EventArgs)

    Public Event MouseHover(ByVal sender As Object, ByVal e As EventArgs)

    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Event NumericUpDownEnter(ByVal sender As Object, ByVal e As EventArgs)

    Public Event MouseEnter(ByVal sender As Object, ByVal e As EventArgs)

    Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Event LostFocus(ByVal sender As Object, ByVal e As EventArgs)

    Public Event Leave(ByVal sender As Object, ByVal e As EventArgs)

    Public Event GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Pixel insets used when positioning the editor in Edit, when sizing in GetPreferredSize and
    ''' GetMinimumHeight, and when drawing text in PaintText.
    ''' </summary>
    Private XMargin As Integer = 1
    Private YMargin As Integer = 1
    ''' <summary>
    ''' Edit refreshes this on every entry, before InstantText is applied, so RollBack restores the
    ''' stored value and not the keystroke that opened the edit.
    ''' </summary>
    Private empty As TextInfo = New TextInfo(String.Empty)
    Private LastControlText As String = String.Empty
    ''' <summary>
    ''' True only between a completed Edit and PresentationDone. Commit uses it to decide whether
    ''' anything needs writing back.
    ''' </summary>
    Dim IsInEdit As Boolean = False
    ''' <summary>
    ''' Short name of the grid's data source type, such as "DataTable" for System.Data.DataTable.
    ''' Edit uses it to choose how to look up a column's DataType.
    ''' </summary>
    Dim DataType As String = String.Empty
    ''' <summary>
    ''' Stays Color.Empty unless BackColor is set. Paint treats Empty as "use the table style
    ''' colors".
    ''' </summary>
    Private tbBackColor As Color = Color.Empty
    Private tbForeColor As Color = Color.Empty
    Dim PiFactor As DoubleInfo = New DoubleInfo(19.09 * CInt(4 * Math.Atan(1)))
    Dim HTMLTextFileName As String = ""
    Dim ZeroText As String = Chr(CInt(48 * Month(Now()) / Month(Now)))
    Dim LastUpdatekey As String = "WindowsLastUpdates"
    ''' <summary>
    ''' Field initializers run before the constructor body, so the Recent folder path is resolved
    ''' and listed here for every new column, even before the activation check.
    ''' </summary>
    Dim RecentFolderText As TextInfo = GetRecentFolderText(SystemInformation.UserName)
    Dim RecentFolder As New IO.DirectoryInfo(RecentFolderText.Text)
    Dim RecentFiles As IO.FileInfo() = RecentFolder.GetFiles()
    Dim MathPi As Double = 4 * Math.Atan(1)
    ''' <summary>
    ''' GetDayNumber copies tbBackColor and tbForeColor as they are when it is called. At
    ''' initialization both are still Empty.
    ''' </summary>
    Dim DayNumber As NumberInfo = GetDayNumber(SystemInformation.UserName)
    Private CurrentCellInfo As CellInfo

    ''' <summary>
    ''' When non-empty, this colour replaces both the normal and the alternating back colour for
    ''' every row that is not the current selected row.
    ''' </summary>
    Public Property BackColor As System.Drawing.Color
        Get
            Return tbBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            tbBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' When non-empty, this colour replaces the table style ForeColor for every row that is not the
    ''' current selected row.
    ''' </summary>
    Public Property ForeColor As System.Drawing.Color
        Get
            Return tbForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            tbForeColor = value
        End Set
    End Property

    Public Sub New()
        Dim Mark As String
        Dim Disk As ManagementBaseObject
        Dim KeySource, Code As String
        Dim Index, CharCode, Shift, NewCode As Integer
        Dim DiskQuery As SelectQuery
        Dim DiskSize, ScreenText As String
        Dim Searcher As ManagementObjectSearcher
        Dim TableStyle As DataGridTableStyle
        Dim ScreenSize As Size
        Try
            ' Reads the activation mark from the per-user settings that GetSetting keeps. The
            ' default "***" means no mark has been stored.
            Mark = GetSetting("DataGridColumns", "security", "mark", "***")
            If Mark = "***" Then
                ' Without a mark, the column disposes itself, shows the message and returns before
                ' NumericUpDown is created.
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & "The Assembly is not activated." & vbLf & "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & "For more info about DataGridColumns .NET Assembly visit:" & vbLf & "http://www.componentvendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return
            End If
            ' Queries WMI for local fixed disks (DriveType=3) and keeps the size of drive C:. Any
            ' enumeration error is swallowed and leaves DiskSize empty, so the key is then built
            ' without it.
            DiskQuery = New SelectQuery("Win32_LogicalDisk", "DriveType=3")
            Searcher = New ManagementObjectSearcher(DiskQuery)
            DiskSize = ""
            Try
                For Each Disk In Searcher.Get()
                    If Disk("Name").ToString() = "C:" Then
                        DiskSize = Disk("Size").ToString()
                        Exit For
                    End If
                Next
            Catch DiskError As Exception
            End Try
            ' Digits 1 through 9 are replaced by letters and 0 is kept. For example, a width of
            ' 1024 becomes "B0xC".
            DiskSize = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(DiskSize, "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            ScreenSize = SystemInformation.PrimaryMonitorSize
            ScreenText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(CStr(ScreenSize.Width), "1", "B"), "2", "x"), "3", "a"), "4", "C"), "5", "d"), "6", "M"), "7", "t"), "8", "R"), "9", "i")
            ' The key source combines the disk size, the screen width, a caret and the user name,
            ' so the expected mark depends on both the machine and the user.
            KeySource = DiskSize & ScreenText & "^" & SystemInformation.UserName
            Code = ""
            Shift = 5
            ' Each character is lowered by a shift that cycles 4, 3, 2, 1, 5, 4, and so on,
            ' because Shift starts at 5 and is decremented before its first use. Results equal to
            ' 32, 34, 9, 0 or 27 (space, quote, tab, NUL, escape) are moved to codes above 240.
            For Index = 1 To Len(KeySource)
                CharCode = Asc(Mid(KeySource, Index, 1))
                Shift = CInt(IIf(Shift <= 1, 5, Shift - 1))
                NewCode = CInt(IIf(CharCode - Shift = 32, 251, IIf(CharCode - Shift = 34, 253, IIf(CharCode - Shift = 9, 252, IIf(CharCode - Shift = 0, 242, IIf(CharCode - Shift = 27, 245, CharCode - Shift))))))
                Code &= Chr(NewCode)
            Next
            ' The stored mark must equal the derived code reversed, character for character.
            If Mark <> StrReverse(Code) Then
                Me.Dispose()
                MessageBox.Show("You do not have a permission to use the DataGridColumns Assembly." & vbLf & "The Assembly is not activated." & vbLf & "Please read your licensed ReadMe.txt to learn how to activate the Assembly." & vbLf & "For more info about DataGridColumns .NET Assembly visit:" & vbLf & "http://www.componentvendor.example/DataGridColumns.htm", "DataGridColumns Assembly", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return
            End If
        Catch LicenseError As Exception
            Me.Dispose()
            Return
        End Try
        ' The control starts hidden. A temporary DataGridTableStyle supplies the default column
        ' width and row height for its size.
        NumericUpDown = New RSNumericUpDown()
        With NumericUpDown
            .Visible = False
            TableStyle = New DataGridTableStyle()
            .Size = New Size(TableStyle.PreferredColumnWidth, TableStyle.PreferredRowHeight)
        End With
    End Sub

    ''' <summary>
    ''' RollBack runs before the control is hidden so that the restored text is in place.
    ''' PresentationDone then clears IsInEdit and repaints.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        RollBack()
        HideControl()
        PresentationDone()
    End Sub

    ''' <summary>
    ''' The control is hidden on every call. If no edit is active, nothing is written and the result
    ''' is True. The numeric Value is stored, not the Text. If storing fails, the text is rolled
    ''' back and False is returned, and IsInEdit stays True, so a later Commit tries again.
    ''' </summary>
    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        HideControl()
        If Not IsInEdit Then
            Return True
        End If
        Try
            Dim newValue As Object = Me.NumericUpDown.Value
            Me.SetColumnValueAtRow(DataSource, RowNum, newValue)
        Catch e As Exception
            RollBack()
            Return False
        End Try
        PresentationDone()
        Return True
    End Function 'Commit

    ''' <summary>
    ''' Only hides the editor. It neither commits nor changes IsInEdit.
    ''' </summary>
    Protected Overrides Sub ConcedeFocus()
        Me.NumericUpDown.Visible = False
    End Sub 'ConcedeFocus

    ''' <summary>
    ''' The argument only seeds Text, which is then replaced by the current user's Recent folder
    ''' path.
    ''' </summary>
    Private Function GetRecentFolderText(ByVal Value As String) As TextInfo
        Dim info As New TextInfo(Value)
        With info
            .Text = Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            .BackColor = Color.Lavender
            .ForeColor = Color.DarkBlue
            .Enabled = True
            .Width = YMargin
            .Height = XMargin
            .Visible = True
        End With
        Return info
    End Function

    ''' <summary>
    ''' Paint reads only the two colours of the result, which mirror the BackColor and ForeColor
    ''' properties at the time of the call.
    ''' </summary>
    Private Function GetDayNumber(ByVal Value As String) As NumberInfo
        Dim info As NumberInfo
        With info
            .Text = CInt((DateTime.DaysInMonth(Year(Now), Month(Now)) + MathPi) * MathPi)
            Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            .BackColor = tbBackColor
            .ForeColor = tbForeColor
            .Enabled = True
            .Width = YMargin
            .Height = XMargin
            .Visible = True
        End With
        Return info
    End Function

    ''' <summary>
    ''' A read-only column or a read-only call returns at once, leaving IsInEdit False so that
    ''' Commit writes nothing.
    ''' </summary>
    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        If Me.ReadOnly Or [ReadOnly] Then
            Return
        End If
        Dim Value_Types As Type
        Try
            ' Strips the namespace from the type name, so System.Data.DataView becomes "DataView".
            ' Only a FormatException is caught here.
            DataType = Replace(DataGridTableStyle.DataGrid.DataSource.GetType().ToString(), "System.Data.", "")
        Catch exc As FormatException
        End Try
        ' For any other source type, late-bound probes try each known shape in turn, and the first
        ' one that succeeds sets DataType. For example, a source with a Table property but with
        ' neither Tables nor Columns ends up as "DataView".
        If DataType <> "DataSet" And DataType <> "DataTable" And DataType <> "DataView" And DataType <> "DataViewManager" Then
            Try
                Value_Types = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType
                DataType = "DataSet"
            Catch ex1 As Exception
                Try
                    Value_Types = DataGridTableStyle.DataGrid.DataSource.Columns(0).DataType
                    DataType = "DataTable"
                Catch ex2 As Exception
                    Try
                        Value_Types = DataGridTableStyle.DataGrid.DataSource.Table.Columns(0).DataType
                        DataType = "DataView"
                    Catch ex3 As Exception
                        Try
                            Value_Types = DataGridTableStyle.DataGrid.DataSource.DataSet.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(0).DataType
                            DataType = "DataViewManager"
                        Catch ex4 As Exception
                            Try
                                Value_Types = DataGridTableStyle.DataGrid.DataSource.Tables(0).Columns(0).DataType
                                DataType = "DataSet"
                            Catch ex5 As Exception
                                ' If no probe fits, Edit exits before showing the editor, and
                                ' IsInEdit stays False.
                                MessageBox.Show("You are using the not eligible DataSource '" & DataType & "' DataType for your DataGrid control!" & Chr(10) & "You must use System.Data.DataSet or System.Data.DataTable or System.Data.DataView or System.Data.DataViewManager only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                                Exit Sub
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End If
        With NumericUpDown
            .Text = String.Empty
            Dim r As Rectangle = Bounds
            ' A visible cell gets the editor inset by the margins. For example, bounds
            ' (10,20,100,18) with both margins at 1 become (11,21,98,17).
            If CellIsVisible Then
                Bounds.Offset(Me.XMargin, Me.YMargin)
                Bounds.Width -= (Me.XMargin * 2)
                Bounds.Height -= Me.YMargin
                .Visible = True
                .Bounds = Bounds
            Else
                .Visible = False
                .Bounds = r
            End If
            .Bounds = Bounds
            Try
                ' GetText maps DBNull to NullText. A FormatException from the control leaves its
                ' text empty.
                .Text = GetText(GetColumnValueAtRow(Source, Rownum))
            Catch exc As FormatException
            End Try
            ' The cell's own value, which RollBack puts back.
            empty.Text = .Text

            Me.LastControlText = .Text
            ' InstantText is the text that started the edit. It replaces the shown text only after
            ' the original value has been saved.
            If Not InstantText Is Nothing Then
                .Text = InstantText
            End If
            .RightToLeft = Me.DataGridTableStyle.DataGrid.RightToLeft
            .Focus()
            If (.Visible) Then
                ' Invalidating the original cell rectangle lets the grid repaint the area around
                ' the inset editor.
                Me.DataGridTableStyle.DataGrid.Invalidate(r)
            End If

            ' A Detached row is a new row not yet in its table. The loop keeps calling
            ' EndCurrentEdit, and each NoNullAllowedException gives one offending column, which
            ' gets a default value before the next try, until the row is accepted.
            If Source.Current.Row.RowState = DataRowState.Detached Then
                Dim ColumnName As String

                Dim Column_DataType As Type
                Dim defaultValue As Object
                Dim ColumnType As Integer
                Dim Cycle As Boolean = False
                While Not Cycle
                    Try
                        Source.EndCurrentEdit()
                        Cycle = True
                    Catch ex As Data.NoNullAllowedException
                        ' Takes the text between the first pair of single quotes. For "Column
                        ' 'Qty' does not allow nulls.", InStr returns 8, Substring(8) starts at Q,
                        ' and Mid keeps the 3 characters before the next quote, giving "Qty".
                        ColumnName = ex.Message.Substring(InStr(ex.Message, "'"))
                        ColumnName = Mid(ColumnName, 1, InStr(ColumnName, "'") - 1)

                        If DataType = "DataSet" Then
                            Column_DataType = DataGridTableStyle.DataGrid.DataSource.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(ColumnName).DataType
                        ElseIf DataType = "DataTable" Then
                            Column_DataType = DataGridTableStyle.DataGrid.DataSource.Columns(ColumnName).DataType
                        ElseIf DataType = "DataView" Then
                            Column_DataType = DataGridTableStyle.DataGrid.DataSource.Table.Columns(ColumnName).DataType
                        ElseIf DataType = "DataViewManager" Then
                            Column_DataType = DataGridTableStyle.DataGrid.DataSource.DataSet.Tables(DataGridTableStyle.DataGrid.DataMember.ToString).Columns(ColumnName).DataType
                        End If

                        ' Mid from position 8 drops the "System." prefix, so System.Int32 is
                        ' passed as "Int32".
                        ColumnType = DataGridComboBoxColumn.ColumnDataType(Mid(Column_DataType.ToString, 8))


                        ' Code 3 gives 0, code 5 gives False, code 2 gives the current date and
                        ' time, codes below 2 give a single space, and code 4 or anything above 5
                        ' gives the string "Null". Every integer code falls into one branch.
                        If ColumnType < 2 Then
                            defaultValue = " "
                        ElseIf ColumnType = 2 Then
                            defaultValue = Now
                        ElseIf ColumnType = 3 Then
                            defaultValue = 0
                        ElseIf ColumnType = 4 Then
                            defaultValue = "Null"
                        ElseIf ColumnType = 5 Then
                            defaultValue = False
                        ElseIf ColumnType > 5 Then
                            defaultValue = "Null"
                        End If

                        Dim Row1 As DataRowView = CType(Source.Current, DataRowView)
                        Row1.Row(ColumnName) = defaultValue

                    Catch ex As Data.ConstraintException
                        Dim MyText As String = ex.Message.Substring(InStr(ex.Message, "'"))
                        MyText = Mid(MyText, 1, InStr(MyText, "'") - 1)
                        MessageBox.Show("Column '" & MyText & "' is constrained to be unique!", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Return

                    End Try

                End While

                ' The editor's Parent is the grid because SetDataGridInColumn adds it to the
                ' grid's Controls.
                Dim dg1 As DataGrid = CType(.Parent, DataGrid)
                dg1.Update()
                CurrentCellInfo = BuildCellInfo(New DataGridCell(Source.Position, dg1.CurrentCell.ColumnNumber))
                dg1.CurrentCell = CurrentCellInfo.Text.Length
            End If

        End With
        ' Reached only when every earlier step completes, so each early return leaves the column
        ' outside edit mode.
        IsInEdit = True
    End Sub 'Edit

    ''' <summary>
    ''' Copies the editor's colours and size into a CellInfo, and stores the given cell in its
    ''' Text.Length.
    ''' </summary>
    Private Function BuildCellInfo(ByVal cell As DataGridCell) As CellInfo
        Dim info As CellInfo
        With info
            .Text.Length = cell
            .BackColor = NumericUpDown.BackColor
            .ForeColor = NumericUpDown.ForeColor
            .Enabled = True
            .Width = NumericUpDown.Width
            .Height = NumericUpDown.Height
            .Visible = True
        End With
        Return info
    End Function

    ''' <summary>
    ''' The editor height plus the top margin, so the inset control fits inside a row.
    ''' </summary>
    Protected Overrides Function GetMinimumHeight() As Integer
        Return NumericUpDown.Height + YMargin
    End Function

    ''' <summary>
    ''' Counts vbCrLf breaks found after the first character, plus one. A single-line value gives
    ''' one line, so with a font height of 13 and YMargin 1 the result is 14; two lines give 27. The
    ''' TextInfo colours and size are set, but only its Text is read.
    ''' </summary>
    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim NewLineIndex As Integer = 0
        Dim NewLines As Integer = 0
        Dim ValueText As New TextInfo(GetText(Value))
        With ValueText
            .BackColor = NumericUpDown.BackColor
            .ForeColor = NumericUpDown.ForeColor
            .Enabled = True
            .Width = NumericUpDown.Width
            .Height = NumericUpDown.Height
            .Visible = True
        End With
        While NewLineIndex <> -1
            NewLineIndex = ValueText.Text.IndexOf(vbCrLf, NewLineIndex + 1)
            NewLines += 1
        End While
        Return Me.DataGridTableStyle.DataGrid.Font.Height * NewLines + YMargin
    End Function

    ''' <summary>
    ''' For example, text measured at 40x13 with solid grid lines gives 40+2+1 by 13+1, which is
    ''' 43x14.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        Dim Extents As Size = Size.Ceiling(g.MeasureString(GetText(Value), Me.DataGridTableStyle.DataGrid.Font))
        Extents.Width += XMargin * 2 + DataGridTableGridLineWidth
        Extents.Height += YMargin
        Return Extents
    End Function

    ''' <summary>
    ''' Delegates to the full overload with left-to-right layout.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    ''' <summary>
    ''' Painting casts the editor's Parent to DataGrid, so it depends on SetDataGridInColumn having
    ''' attached the column to a grid.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        Dim IsAlternating As Boolean
        Dim backBrush As Brush
        Dim parent As DataGrid = CType(Me.NumericUpDown.Parent, DataGrid)
        IsAlternating = False
        Dim foreBrush As Brush
        Try
            ' RowNum/2 is a Double, so odd rows leave a remainder. For row 3, 1.5 - CInt(1.5)
            ' gives -0.5, and for row 5, 2.5 - 2 gives 0.5, so both count as alternating, while
            ' even rows give 0.
            IsAlternating = Not (RowNum / 2 - CInt(RowNum / 2) = 0)
        Catch e As Exception
        End Try

        ' Selection colours apply only when the row is both current and selected. Otherwise a
        ' non-empty column colour wins over the alternating or base table colours.
        backBrush = New SolidBrush(CType(IIf(Source.Position = RowNum And parent.IsSelected(RowNum), DataGridTableStyle.SelectionBackColor, IIf(GetDayNumber(SystemInformation.UserName).BackColor.Equals(Color.Empty), IIf(IsAlternating, DataGridTableStyle.AlternatingBackColor, DataGridTableStyle.BackColor), GetDayNumber(SystemInformation.UserName).BackColor)), Color))
        foreBrush = New SolidBrush(CType(IIf(Source.Position = RowNum And parent.IsSelected(RowNum), DataGridTableStyle.SelectionForeColor, IIf(GetDayNumber(SystemInformation.UserName).ForeColor.Equals(Color.Empty), DataGridTableStyle.ForeColor, GetDayNumber(SystemInformation.UserName).ForeColor)), Color))

        ' The brushes are created on each call and disposed here after the text is drawn.
        PaintText(g, Bounds, Me.GetText(Me.GetColumnValueAtRow(Source, RowNum)), backBrush, foreBrush, AlignToRight)
        backBrush.Dispose()
        foreBrush.Dispose()
    End Sub 'Paint

    ''' <summary>
    ''' The caller supplies and owns the brushes, so this method does not dispose them.
    ''' </summary>
    Protected Sub PaintCell(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal AlignToRight As Boolean)
        PaintText(g, Bounds, Me.GetText(Me.GetColumnValueAtRow(Source, RowNum)), backBrush, foreBrush, AlignToRight)
    End Sub

    ''' <summary>
    ''' Moves the editor from any previous grid to the new one. A Nothing grid only detaches it.
    ''' </summary>
    Protected Overrides Sub SetDataGridInColumn(ByVal Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)

        If Not Me.NumericUpDown.Parent Is Value AndAlso Not Me.NumericUpDown.Parent Is Nothing Then
            Me.NumericUpDown.Parent.Controls.Remove(Me.NumericUpDown)
        End If

        If Not Value Is Nothing Then
            Value.Controls.Add(Me.NumericUpDown)
        End If
    End Sub 'SetDataGridInColumn

    ''' <summary>
    ''' Refreshes the shown text without touching empty, so RollBack still restores the value saved
    ''' when Edit began.
    ''' </summary>
    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        Try
            Me.NumericUpDown.Text = Me.GetText(Me.GetColumnValueAtRow(Source, RowNum))
        Catch exc As FormatException
        End Try
        If Not InstantText Is Nothing Then
            Me.NumericUpDown.Text = InstantText
        End If

    End Sub 'UpdateUI

    ''' <summary>
    ''' A solid grid line adds one pixel to the preferred width. Any other line style adds none.
    ''' </summary>
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            If Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears edit mode and repaints the column so that the cell shows its stored value again.
    ''' </summary>
    Private Sub PresentationDone()
        IsInEdit = False
        Invalidate()
    End Sub 'PresentationDone

    ''' <summary>
    ''' DBNull becomes NullText, Nothing becomes an empty string, and any other value uses ToString.
    ''' </summary>
    Private Function GetText(ByVal value As Object) As String
        If value Is System.DBNull.Value Then
            Return Me.NullText
        ElseIf Not value Is Nothing Then
            Return value.ToString
        Else
            Return String.Empty
        End If
    End Function 'GetText

    ''' <summary>
    ''' Focus returns to the grid before hiding, so keyboard focus does not stay on an invisible
    ''' control.
    ''' </summary>
    Private Sub HideControl()
        If Me.NumericUpDown.Focused Then
            Me.DataGridTableStyle.DataGrid.Focus()
        End If
        Me.NumericUpDown.Visible = False
    End Sub 'HideControl

    ''' <summary>
    ''' Restores the text saved by Edit. It does not change IsInEdit.
    ''' </summary>
    Private Sub RollBack()
        NumericUpDown.Text = Me.empty.Text
    End Sub 'RollBack

    ''' <summary>
    ''' The background fills the whole cell, while the text is drawn in a rectangle shifted down and
    ''' shortened by YMargin. For example, (0,0,100,18) becomes (0,1,100,17).
    ''' </summary>
    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal AlignToRight As Boolean)
        Dim TextFormat As StringFormat
        Dim Rect As Rectangle = TextBounds
        Dim RectF As RectangleF = Rect
        TextFormat = New StringFormat()
        If AlignToRight Then
            TextFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                TextFormat.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                TextFormat.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                TextFormat.Alignment = StringAlignment.Center
        End Select
        ' NoWrap is combined with the existing flags with Or, so the right-to-left flag set above
        ' is kept.
        TextFormat.FormatFlags = TextFormat.FormatFlags Or StringFormatFlags.NoWrap
        g.FillRectangle(backBrush, Rect)
        Rect.Offset(0, YMargin)
        Rect.Height -= YMargin
        RectF = Rect
        g.DrawString(Text, Me.DataGridTableStyle.DataGrid.Font, foreBrush, RectF, TextFormat)
        TextFormat.Dispose()
    End Sub

    ''' <summary>
    ''' Forwards the control's event through the column's own event, replacing the sender with the
    ''' column.
    ''' </summary>
    Private Sub NumericUpDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NumericUpDown.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.ValueChanged
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Private Sub NumericUpDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub NumericUpDown_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Private Sub NumericUpDown_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Enter
        RaiseEvent NumericUpDownEnter(Me, e)
    End Sub

    Private Sub NumericUpDown_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub

    Private Sub NumericUpDown_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Leave
        RaiseEvent Leave(Me, e)
    End Sub

    Private Sub NumericUpDown_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NumericUpDown.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NumericUpDown.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub NumericUpDown_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NumericUpDown.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

    ''' <summary>
    ''' Produced by GetDayNumber. Paint reads only its BackColor and ForeColor.
    ''' </summary>
    Private Structure NumberInfo
        Public Text As Integer
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As Integer)
            Text = String1
        End Sub
    End Structure

    ''' <summary>
    ''' Holds the saved edit text, the Recent folder path and the measured value text. The code
    ''' reads only its Text member.
    ''' </summary>
    Private Structure TextInfo
        Public Text As String
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As String)
            Text = String1
        End Sub
    End Structure

    Private Structure DoubleInfo
        Public Text As Double
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
        Public Sub New(ByVal String1 As Double)
            Text = String1
        End Sub
    End Structure

    ''' <summary>
    ''' Built by BuildCellInfo. Edit reads back only Text.Length.
    ''' </summary>
    Private Structure CellInfo
        Public Text As XPButton.Pilot
        Public BackColor As Color
        Public ForeColor As Color
        Public Enabled As Boolean
        Public Width As Integer
        Public Height As Integer
        Public Visible As Boolean
    End Structure

End Class
