' Keeps a queue of local files, stores them in a database and lets the user find, open, save or
' delete stored documents. Two DataTables in one DataSet back two DataGrids. Load creates the
' tables, renames their columns while binding them, and then builds table styles that look columns
' up by those names, so that order must hold. An upload runs on a background thread (ThreadProc),
' which walks the queue, calls insertDocument for each row, and uses Invoke to send status changes
' and control states back to the form. Each database call opens its own connection to a named
' instance on this machine and closes it in Finally.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports DrareRen.DataGridColumns
Public Class Main

    ''' <summary>
    ''' The upload queue. It is Shared so the nested ThreadProc can read it without a form
    ''' reference. MakeTable replaces this first instance with the table it creates inside ds, so
    ''' the field and the grid share one table only after Load.
    ''' </summary>
    Public Shared WithEvents selectedFilesTable As New System.Data.DataTable("selectedFilesTable")
    ''' <summary>
    ''' The search results. MakeFoundTable replaces this instance with the one inside ds, in the
    ''' same way as selectedFilesTable.
    ''' </summary>
    Public Shared WithEvents foundFilesTable As New System.Data.DataTable("foundFilesTable")

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Counts upload threads started in this process; threadStarter uses it only to name each new
    ''' thread, as in "Thread1", "Thread2".
    ''' </summary>
    Public Shared threadCount As Integer = 0
    ''' <summary>
    ''' Holds both tables. The grids bind to it by table name, and AutoSizeTable and AutoSizeCol
    ''' reach the tables through grid.DataSource cast to DataSet, so both grids must stay bound to a
    ''' DataSet.
    ''' </summary>
    Private ds As New System.Data.DataSet("ds")
    ''' <summary>
    ''' The button, label and check columns are WithEvents so their Click handlers attach through
    ''' Handles. The style builders place them into the grids' table styles.
    ''' </summary>
    Private WithEvents removeButtonColumn As New DataGridXPButtonColumn
    Private WithEvents OpenButtonColumn As New DataGridXPButtonColumn
    Private WithEvents statusLabel As New DataGridLabelColumn
    Private WithEvents deleteButtonColumn As New DataGridXPButtonColumn
    Private WithEvents deleteCheckBox As New DataGridCheckColumn
    ''' <summary>
    ''' Read once, when the class is first used, and joined into every connection string as the
    ''' server part.
    ''' </summary>
    Public Shared ComputerName As String = SystemInformation.ComputerName
    ''' <summary>
    ''' Read each time a row is added to the queue, so a change affects only rows added after it.
    ''' </summary>
    Public Shared deleteByDefault As Boolean = False
    Public Shared trialVersion As Boolean = False
    ''' <summary>
    ''' When True at Load, the whole Upload tab page is disabled.
    ''' </summary>
    Public Shared trialExpired As Boolean
    ''' <summary>
    ''' One dialog is reused for every selection and disposed on exit.
    ''' </summary>
    Private openFile As New System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Built in code by InitializeMyToolBar rather than by the designer.
    ''' </summary>
    Private toolBar1 As New ToolBar

    ''' <summary>
    ''' The steps depend on each other: binding renames the columns that MakeTable and
    ''' MakeFoundTable create, and the style builders read those names and Hidden mappings. An
    ''' exception at any step skips the rest and is reported. Finally still refreshes the toolbar.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            EnableDoubleBuffering()
            ' Six queue columns: FullName, Name, KeyWords, the Remove button's column,
            ' deleteCheckBox and Status.
            MakeTable(6)
            ' Seven result columns: Name, KeyWords, Date Uploaded, Size, RecordNumber and the two
            ' button columns.
            MakeFoundTable(7)
            BindResultsGrid()
            BindFoundResultsGrid()
            createDataGridTableStyle()
            createFoundDataGridTableStyle()
            If trialExpired = True Then
                Upload.Enabled = False
            End If
            InitializeMyToolBar()
        Catch ex As Exception
            MsgBox("Main_Load " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            toolBar1.Refresh()
        End Try
    End Sub

    Public Sub EnableDoubleBuffering()
        'Enable Double Buffering
        Try
            ' Together these flags make all painting happen in WM_PAINT through an off-screen
            ' buffer, which cuts flicker. UpdateStyles applies them at once.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)
            Me.UpdateStyles()
        Catch ex As Exception
            MsgBox("EnableDoubleBuffering " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    Private Sub MakeTable(ByVal numCols As Integer) 'populates the selectedFilesTable with the # of columns passed-in as numCols
        Try
            ' Adding a second table with the same name to ds throws, so this may run only once per
            ' DataSet.
            selectedFilesTable = ds.Tables.Add("selectedFilesTable") 'creates a new DataTable and adds it to the DataSet, ds.
            Dim colCount As Integer = 0
            For colCount = 1 To numCols
                ' Each column added with an empty name gets a default name (Column1, Column2,
                ' ...), which BindResultsGrid later replaces. Every column is String, so anything
                ' stored in it becomes text.
                selectedFilesTable.Columns.Add("", System.Type.GetType("System.String"))
            Next
        Catch ex As Exception
            MsgBox("MakeTable " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    Private Sub MakeFoundTable(ByVal numCols As Integer) 'populates the foundFilesTable with the # of columns passed-in as numCols
        Try
            foundFilesTable = ds.Tables.Add("foundFilesTable") 'creates a new DataTable and adds it to the DataSet, ds.
            Dim colCount As Integer = 0
            For colCount = 1 To numCols
                foundFilesTable.Columns.Add("", System.Type.GetType("System.String"))
            Next
        Catch ex As Exception
            MsgBox("MakeFoundTable " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    Private Sub ButtonSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selectFilesButton.Click
        getFiles()
    End Sub

    ''' <summary>
    ''' Shows the multi-select dialog and appends one "Ready" row per chosen path. The select,
    ''' remove and upload buttons are disabled while the rows are added. Finally resizes the grid
    ''' even when the dialog was cancelled.
    ''' </summary>
    Private Sub getFiles()
        Try
            Dim myRow As DataRow
            Dim shortFileName As String
            openFile.Multiselect = True
            With openFile
                .Title = "Select file(s) to upload."
                ' FilterIndex is 1-based, so 2 selects "All files (*.*)".
                .Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
                .FilterIndex = 2
                .AddExtension = False
                .CheckFileExists = True
                .CheckPathExists = True
                .ValidateNames = True
                .DereferenceLinks = True
                .RestoreDirectory = True

                If .ShowDialog(Me) = DialogResult.OK Then
                    If .FileNames.Length > 0 Then
                        Dim pb As New ProgressBarWindow
                        ' The second bar runs from 0 to the file count. Each row sets it to its
                        ' 0-based index, so for 3 files it shows 0, 1, 2.
                        pb.pb2PassMax = .FileNames.Length
                        pb.showPB1 = False
                        pb.Message = "FileStoreDB is generating the list of files that are to be uploaded. Please wait."
                        pb.Show()
                        pb.Refresh()
                        selectFilesButton.Enabled = False
                        RemoveFilesButton.Enabled = False
                        ButtonUpload.Enabled = False
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        For i As Integer = 0 To .FileNames.Length - 1
                            ' Keeps the text after the last path separator of this machine.
                            ' Example: "C:\Docs\a b.txt" gives "a b.txt".
                            shortFileName = System.IO.Path.GetFileName(.FileNames(i))
                            myRow = selectedFilesTable.NewRow()
                            myRow(0) = .FileNames(i)
                            myRow(1) = shortFileName

                            'Regex.Replace replaces every character of the 'shortFileName' variable other than letters, digits, underscores, ampersands and hyphens with a space. The resulting string is assigned to the KeyWords column by default.
                            shortFileName = Regex.Replace(shortFileName, "[^\w\&-]", " ")
                            ' Only the ends are trimmed. Example: "my-report (final).txt" becomes
                            ' "my-report  final  txt", keeping its inner double spaces.
                            shortFileName = Trim(shortFileName)
                            myRow(2) = shortFileName

                            ' The flag is stored as the text "True" or as an empty string, and
                            ' Upload deletes an original only for "True".
                            If deleteByDefault = True Then
                                myRow(4) = "True"
                            Else
                                myRow(4) = ""
                            End If
                            ' Upload skips only rows whose Status is "Success!", so "Ready" and
                            ' "Failure" rows are both sent.
                            myRow(5) = "Ready"
                            selectedFilesTable.Rows.Add(myRow)
                            pb.pb2CurrentValue = i
                        Next i
                        pb.Close()
                        pb.Dispose()
                        System.Windows.Forms.Cursor.Current = Cursors.Arrow
                        selectFilesButton.Enabled = True
                        RemoveFilesButton.Enabled = True
                        ButtonUpload.Enabled = True
                    End If 'length > 0
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs on every path, cancel included, so the columns are fitted to whatever the queue
            ' now holds.
            AutoSizeTable(selectedFilesTable, resultsGrid)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one queue row from a path and a name. The keywords are made differently from getFiles:
    ''' every character that is not an ASCII letter, digit or space is removed, not replaced.
    ''' Example: "my-report (final).txt" becomes "myreport finaltxt".
    ''' </summary>
    Private Sub addToselectedFilesTable(ByVal fullName As String, ByVal name As String)
        Try
            Dim myRow As DataRow
            myRow = selectedFilesTable.NewRow()
            myRow(0) = fullName
            myRow(1) = name
            Dim shortKeyWords As String
            shortKeyWords = System.Text.RegularExpressions.Regex.Replace(name, "[^A-Za-z0-9 ]", "")
            shortKeyWords = Microsoft.VisualBasic.Trim(shortKeyWords)
            myRow(2) = shortKeyWords

            If deleteByDefault = True Then
                ' The column is String, so True and False are held as "True" and "False". Only
                ' "True" makes Upload delete the original.
                myRow(4) = True
            Else
                myRow(4) = False
            End If
            myRow(5) = "Ready"
            selectedFilesTable.Rows.Add(myRow)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Renames the default columns by position. The style builders, AutoSizeTable, AutoSizeCol and
    ''' Upload all look columns up by these names, so a rename here must be matched in all of them.
    ''' </summary>
    Private Sub BindResultsGrid()
        Try
            ' The style builders and AutoSizeTable both test Hidden to skip a column, so the full
            ' path gets no grid column but stays in the row for Upload.
            selectedFilesTable.Columns(0).ColumnMapping = MappingType.Hidden
            selectedFilesTable.Columns(0).ColumnName = "FullName"
            selectedFilesTable.Columns(1).ColumnName = "Name"
            selectedFilesTable.Columns(2).ColumnName = "KeyWords"
            ' A single-space name gives the Remove button's column a blank header and no data.
            ' Column names in a table must differ, which is why the results table uses one space
            ' and two spaces for its button columns.
            selectedFilesTable.Columns(3).ColumnName = " "
            selectedFilesTable.Columns(4).ColumnName = "deleteCheckBox"
            selectedFilesTable.Columns(5).ColumnName = "Status"
            ' The table style's MappingName must match this member name, or the grid ignores the
            ' style.
            resultsGrid.SetDataBinding(ds, "selectedFilesTable")
            resultsGrid.CaptionText = "Files to be uploaded into database:"
        Catch ex As Exception
            MsgBox("BindResultsGrid " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    Private Sub BindFoundResultsGrid()
        Try
            foundFilesTable.Columns(0).ColumnName = "Name"
            foundFilesTable.Columns(1).ColumnName = "KeyWords"
            foundFilesTable.Columns(2).ColumnName = "Date Uploaded"
            foundFilesTable.Columns(3).ColumnName = "Size"
            foundFilesTable.Columns(4).ColumnName = "RecordNumber"
            ' The record number is kept off the grid but stays in each row for the key and for the
            ' Open and Delete handlers.
            foundFilesTable.Columns(4).ColumnMapping = MappingType.Hidden
            foundFilesTable.Columns(5).ColumnName = " "
            foundFilesTable.Columns(6).ColumnName = "  "
            foundResultsGrid.SetDataBinding(ds, "foundFilesTable")

            ' RecordNumber becomes the primary key. Adding a row whose RecordNumber is already
            ' present throws, and the empty Catch in addTofoundFilesTable drops that row, so a
            ' record matched by several searches is listed once.
            Dim pk(1) As DataColumn
            pk(0) = ds.Tables("foundFilesTable").Columns("RecordNumber")
            ds.Tables("foundFilesTable").PrimaryKey = pk

            foundResultsGrid.CaptionText = "Files that meet your search criteria:"

        Catch ex As Exception
            MsgBox("BindFoundResultsGrid " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds one table style by walking the table's columns in order and adding a column style for
    ''' each one that isn't Hidden. So GridColumnStyles holds only the visible columns, in table
    ''' order, and AutoSizeTable relies on that when it passes positions to AutoSizeCol.
    ''' </summary>
    Private Sub createDataGridTableStyle()
        'Create a DataGridTableStyle
        Try
            ' Clearing first keeps a second call from adding another style for the same table.
            resultsGrid.TableStyles.Clear()
            'The table column that each block below styles
            Dim thisColumn As Integer = 0

            'Create TableStyle for the selectedFilesTable DataTable
            Dim myGridTableStyle As New DataGridTableStyle
            myGridTableStyle.MappingName = "selectedFilesTable"

            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = selectedFilesTable.Columns(thisColumn).ColumnName
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            'Name
            thisColumn = thisColumn + 1
            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = selectedFilesTable.Columns(thisColumn).ColumnName
                ' The widths are starting values that AutoSizeTable replaces. Name is read-only,
                ' but KeyWords is editable, so a user can change a row's keywords before upload
                ' and Upload sends the edited text.
                gridTextBoxColumn1.Width = 330
                gridTextBoxColumn1.ReadOnly = True
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            'KeyWords
            thisColumn = thisColumn + 1
            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = "KeyWords"
                gridTextBoxColumn1.Width = 330
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            'Remove Selected Files Button
            thisColumn = thisColumn + 1
            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                ' The Remove button is bound to the dataless " " column. Its clicks reach
                ' removeButtonColumn_Click.
                removeButtonColumn.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                removeButtonColumn.HeaderText = selectedFilesTable.Columns(thisColumn).ColumnName
                removeButtonColumn.Width = 50
                removeButtonColumn.NullText = String.Empty
                removeButtonColumn.PerpetualText = "Remove"
                myGridTableStyle.GridColumnStyles.Add(removeButtonColumn)
            End If

            'Delete Original Files Yes/No
            thisColumn = thisColumn + 1
            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                ' Bound to the column whose text Upload compares with "True".
                deleteCheckBox.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                deleteCheckBox.HeaderText = "Delete Original"
                deleteCheckBox.Alignment = HorizontalAlignment.Center
                deleteCheckBox.Width = 85
                deleteCheckBox.NullText = String.Empty
                myGridTableStyle.GridColumnStyles.Add(deleteCheckBox)
            End If

            'Status
            thisColumn = thisColumn + 1
            If selectedFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                statusLabel.MappingName = selectedFilesTable.Columns(thisColumn).ColumnName
                statusLabel.HeaderText = selectedFilesTable.Columns(thisColumn).ColumnName
                statusLabel.Width = 55
                statusLabel.NullText = String.Empty
                myGridTableStyle.GridColumnStyles.Add(statusLabel)
            End If

            'Update Counter
            thisColumn = thisColumn + 1

            resultsGrid.TableStyles.Add(myGridTableStyle)

        Catch ex As Exception
            MsgBox("createDataGridTableStyle " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern for the results table. RecordNumber is Hidden at binding, so six
    ''' column styles result: Name, KeyWords, Date Uploaded, Size, Open and Delete.
    ''' </summary>
    Private Sub createFoundDataGridTableStyle()
        'Create a DataGridTableStyle
        Try
            foundResultsGrid.TableStyles.Clear()
            'The table column that each block below styles
            Dim thisColumn As Integer = 0

            'Create TableStyle for the foundFilesTable DataTable
            Dim myGridTableStyle As New DataGridTableStyle
            ' Must match the member name given to SetDataBinding in BindFoundResultsGrid.
            myGridTableStyle.MappingName = "foundFilesTable"

            'Name
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.Width = 330
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            thisColumn = thisColumn + 1
            'KeyWords
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.Width = 330
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            thisColumn = thisColumn + 1
            'Date Uploaded
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = "Uploaded"
                gridTextBoxColumn1.Width = 65
                gridTextBoxColumn1.ReadOnly = True
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            thisColumn = thisColumn + 1
            'Size
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.Width = 40
                gridTextBoxColumn1.ReadOnly = True
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            thisColumn = thisColumn + 1
            'RecordNumber
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                Dim gridTextBoxColumn1 As New DataGridTextBoxColumn
                gridTextBoxColumn1.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                gridTextBoxColumn1.HeaderText = "Record #"
                gridTextBoxColumn1.Width = 55
                myGridTableStyle.GridColumnStyles.Add(gridTextBoxColumn1)
            End If

            thisColumn = thisColumn + 1
            'Open Files
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                ' The Open button is bound to the " " column. The Delete button below is bound to
                ' the "  " column. Both columns get no values from addTofoundFilesTable.
                OpenButtonColumn.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                OpenButtonColumn.HeaderText = foundFilesTable.Columns(thisColumn).ColumnName
                OpenButtonColumn.Width = 50
                OpenButtonColumn.NullText = String.Empty
                OpenButtonColumn.PerpetualText = "Open"
                myGridTableStyle.GridColumnStyles.Add(OpenButtonColumn)
            End If

            thisColumn = thisColumn + 1
            'Delete Files
            If foundFilesTable.Columns(thisColumn).ColumnMapping = MappingType.Hidden Then
            Else
                deleteButtonColumn.MappingName = foundFilesTable.Columns(thisColumn).ColumnName
                deleteButtonColumn.HeaderText = foundFilesTable.Columns(thisColumn).ColumnName
                deleteButtonColumn.Width = 50
                deleteButtonColumn.NullText = String.Empty
                deleteButtonColumn.PerpetualText = "Delete"
                myGridTableStyle.GridColumnStyles.Add(deleteButtonColumn)
            End If

            'Update Counter
            thisColumn = thisColumn + 1

            foundResultsGrid.TableStyles.Add(myGridTableStyle)

        Catch ex As Exception
            MsgBox("createFoundDataGridTableStyle " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Delete on a row that was only added locally, with no AcceptChanges, removes it from the
    ''' table outright. This assumes the click has made the clicked cell's row the grid's current
    ''' row.
    ''' </summary>
    Private Sub removeButtonColumn_Click(ByVal sender As DrareRen.DataGridColumns.DataGridXPButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String) Handles removeButtonColumn.Click
        Try
            clickedRow(resultsGrid).Delete()
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The row whose button was clicked: the grid's current row, in the grid's own order, which a
    ''' click on a column header changes.
    ''' </summary>
    Private Function clickedRow(ByVal grid As DataGrid) As DataRow
        ' The grid's CurrencyManager gives its current item as a DataRowView. Row returns the
        ' underlying DataRow, so Delete and Item act on the table whatever sort order the grid
        ' shows.
        Return CType(grid.BindingContext(grid.DataSource, grid.DataMember).Current, DataRowView).Row
    End Function

    ''' <summary>
    ''' Converts the row's text RecordNumber to Integer, so a non-numeric value throws into the
    ''' Catch. The number goes back to retrieveDocument as text, e.g. "42" becomes 42 and then "42".
    ''' </summary>
    Private Sub OpenButtonColumn_Click(ByVal sender As DrareRen.DataGridColumns.DataGridXPButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String) Handles OpenButtonColumn.Click
        Try
            Dim thisRow As DataRow = clickedRow(foundResultsGrid)
            Dim recordNumber As Integer = thisRow.Item("RecordNumber")
            Dim myOpenSaveDialogBox As New OpenSaveDialogBox()
            ' The dialog's result picks the action. Yes (Open) opens the document from a temp copy
            ' (option 1), No (Save) saves it where the user chooses (option 2), and any other
            ' result, Cancel among them, does nothing.
            Dim userResponse As MsgBoxResult = myOpenSaveDialogBox.ShowDialog()
            If userResponse = MsgBoxResult.Yes Then
                retrieveDocument(recordNumber, 1)
            ElseIf userResponse = MsgBoxResult.No Then
                retrieveDocument(recordNumber, 2)
            Else
                Return
            End If
            myOpenSaveDialogBox.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the DataSet, the dialog and the toolbar only after the user answers Yes. An error
    ''' on the way still ends the application.
    ''' </summary>
    Public Sub ExitApplication()
        Try
            If MessageBox.Show("Do you want to exit?", "FileStoreDB", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ds.Dispose()
                openFile.Dispose()
                toolBar1.Dispose()
                Application.Exit()
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
            Application.Exit()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Counts only visible columns in colCount, so the count matches the column style positions.
    ''' Example for the queue: FullName is hidden, Name is 0, KeyWords 1, " " 2, deleteCheckBox 3
    ''' (counted but not resized) and Status 4.
    ''' </summary>
    Public Sub AutoSizeTable(ByRef thisTable As DataTable, ByRef thisGrid As DataGrid)
        'This procedure will automatically resize all visible columns in the designated table
        Try
            ' The grid must be bound to a DataSet holding a table of this name. Otherwise the cast
            ' or the lookup throws into the Catch.
            Dim numColsTotal As Integer = CType(thisGrid.DataSource, DataSet).Tables(thisTable.TableName).Columns.Count
            Dim numCol As Integer = 0
            Dim colCount As Integer = 0

            For numCol = 0 To numColsTotal - 1
                If thisTable.Columns(numCol).ColumnMapping = MappingType.Hidden Then
                Else
                    If thisTable.Columns(numCol).ColumnName <> "deleteCheckBox" Then
                        AutoSizeCol(colCount, thisTable, thisGrid)
                    End If
                    colCount = colCount + 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Measures every cell's text in this column and keeps a width 20 pixels above the widest, with
    ''' 60 as the floor. Example: if the widest cell measures 212.4, the width becomes 232.4. If
    ''' every cell is narrower than 60, the width stays 60.
    ''' </summary>
    Public Sub AutoSizeCol(ByVal colu As Integer, ByRef table As DataTable, ByRef grid As DataGrid)
        'this procedure will automatically resize the column passed into this subroutine.
        '60 is the minimum width of any column.
        Try
            Dim width As Single = 60
            Dim numRowsTotal As Integer = CType(grid.DataSource, DataSet).Tables(table.TableName).Rows.Count
            ' GenericTypographic measures without the extra padding that GDI+ adds by default.
            Dim strFormat As New StringFormat(StringFormat.GenericTypographic)
            Dim graphics As Graphics = Graphics.FromHwnd(grid.Handle)
            Dim sz As SizeF

            Dim row As Integer = 0

            For row = 0 To numRowsTotal - 1
                If IsDBNull(grid.Item(row, colu).ToString) Then  'if the cell isn't empty then...
                Else
                    ' With a layout width of 500, longer text wraps during measuring, so one cell
                    ' can push the column only to about 520.
                    sz = graphics.MeasureString(grid.Item(row, colu).ToString, grid.Font, 500, strFormat) 'get the height and width of the cell contents.
                    If sz.Width > width Then 'if cell contents width is larger than the width of the column then...
                        width = sz.Width + 20 'set width of the column equal to the new width plus an extra 20 pixels for spacing.
                    End If
                End If
            Next
            graphics.Dispose()

            ' colu is a visible-column position, the same index the style builders produced.
            grid.TableStyles(0).GridColumnStyles(colu).Width = width
            If table.TableName = "selectedFilesTable" Then
                ' After Name or KeyWords is sized, KeyWords is widened if the two together fall
                ' short of 640. Example: Name 200 and KeyWords 300 sum to 500, so KeyWords becomes
                ' 300 + 640 - 500 = 440. Name is sized before KeyWords, so the last adjustment
                ' follows the KeyWords measurement.
                If grid.TableStyles(0).GridColumnStyles(colu).HeaderText = "Name" Or grid.TableStyles(0).GridColumnStyles(colu).HeaderText = "KeyWords" Then
                    If (grid.TableStyles(0).GridColumnStyles("Name").Width + grid.TableStyles(0).GridColumnStyles("KeyWords").Width) < 640 Then
                        grid.TableStyles(0).GridColumnStyles("KeyWords").Width = grid.TableStyles(0).GridColumnStyles("KeyWords").Width + 640 - (grid.TableStyles(0).GridColumnStyles("KeyWords").Width + grid.TableStyles(0).GridColumnStyles("Name").Width)
                    End If
                End If
            Else
                ' The results grid uses the same rule with 605 in place of 640.
                If grid.TableStyles(0).GridColumnStyles(colu).HeaderText = "Name" Or grid.TableStyles(0).GridColumnStyles(colu).HeaderText = "KeyWords" Then
                    If (grid.TableStyles(0).GridColumnStyles("Name").Width + grid.TableStyles(0).GridColumnStyles("KeyWords").Width) < 605 Then
                        grid.TableStyles(0).GridColumnStyles("KeyWords").Width = grid.TableStyles(0).GridColumnStyles("KeyWords").Width + 605 - (grid.TableStyles(0).GridColumnStyles("KeyWords").Width + grid.TableStyles(0).GridColumnStyles("Name").Width)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The progress window is created and shown here, on the form's thread. ThreadProc uses it from
    ''' the worker and closes it when the upload ends. An empty queue still starts the thread, which
    ''' closes the window at once.
    ''' </summary>
    Private Sub ButtonUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpload.Click
        Try
            Dim pb As New ProgressBarWindow
            pb.pb2PassMax = selectedFilesTable.Rows.Count
            pb.pb1PassMax = 100
            pb.showPB1 = True
            pb.Message = "FileStoreDB is uploading the selected files. Please wait."
            pb.Show()
            pb.Refresh()
            Dim tp As New ThreadProc
            tp.OwnerForm = Me
            tp.ProgressWindow = pb
            tp.threadStarter()
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    'Delegate used to make calls to multi-thread
    Private disableDelegate As System.Windows.Forms.MethodInvoker = New System.Windows.Forms.MethodInvoker(AddressOf disableBeforeUpload)

    'Delegate used to make calls to multi-thread
    Private enableDelegate As System.Windows.Forms.MethodInvoker = New System.Windows.Forms.MethodInvoker(AddressOf enableAfterUpload)

    ''' <summary>
    ''' This blocks list changes and a second upload while the worker reads selectedFilesTable:
    ''' the grid (its Remove buttons and cells) and the Upload Files menu too.
    ''' </summary>
    Private Sub disableBeforeUpload()
        ' Runs on the form's thread through Invoke from Upload. Invoke waits, so every control is
        ' disabled before the worker reads the first row.
        Upload.Cursor = Cursors.WaitCursor
        selectFilesButton.Enabled = False
        RemoveFilesButton.Enabled = False
        ButtonUpload.Enabled = False
        toolBar1.Enabled = False
        resultsGrid.Enabled = False
        MenuItem2.Enabled = False
    End Sub

    ''' <summary>
    ''' Called through Invoke when the upload loop ends normally and from its Catch, so the form
    ''' takes input again either way.
    ''' </summary>
    Private Sub enableAfterUpload()
        toolBar1.Enabled = True
        selectFilesButton.Enabled = True
        RemoveFilesButton.Enabled = True
        ButtonUpload.Enabled = True
        resultsGrid.Enabled = True
        MenuItem2.Enabled = True
        Upload.Cursor = Cursors.Arrow
        ' The grid is redrawn with the rows' final Status.
        resultsGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Shared because ThreadProc calls it after a successful insert. A file that is already gone is
    ''' skipped. Any other error is shown here and doesn't stop the upload.
    ''' </summary>
    Public Shared Sub deleteSourceFile(ByVal FullName As String)
        'Deletes selected files from hard drive
        Try
            Dim filename As String = FullName
            If File.Exists(filename) Then File.Delete(filename)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file and sends its name, bytes, byte count and keywords to the
    ''' insertDocument stored procedure. Returns 1 on success and 0 after any exception, which is
    ''' shown to the user. Shared and called on the upload thread.
    ''' </summary>
    Public Shared Function insertDocument(ByVal DocumentLocation As String, ByVal DocumentName As String, ByVal Keys As String, ByVal progress As ProgressBarWindow) As Object
        Dim conn As New SqlClient.SqlConnection
        Dim sql As New SqlClient.SqlCommand
        Dim fs As System.IO.FileStream
        Dim Result As Object = 1
        ' The server is the FileStore named instance on this machine, taken from
        ' SystemInformation.ComputerName. Opening the connection waits the default 15 seconds.
        conn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
        ' 0 lets the command wait with no time limit.
        sql.CommandTimeout = 0
        ' The progress window is changed on its own thread: this runs on the upload thread.
        progress.OnWindowThread(AddressOf progress.reset)
        Try
            ' Read-only open. A missing or locked file throws into the Catch, so the row ends as
            ' "Failure".
            fs = New IO.FileStream(DocumentLocation, IO.FileMode.Open, IO.FileAccess.Read)
            ' The array is sized to the whole file, so the file is held in memory in one piece.
            ' Example: a 1,024-byte file gives upper bound 1023, and a zero-byte file gives bound
            ' -1, an empty array. A file over Integer.MaxValue bytes overflows CInt, which lands
            ' in the Catch and returns 0; Finally closes the file.
            Dim FileData(CInt(fs.Length) - 1) As Byte
            fs.Read(FileData, 0, FileData.Length)
            fs.Close()
            progress.FileSize = FileData.Length
            progress.StartTimer()
            ' The connection opens only after the file is read, so a read failure never reaches
            ' the server.
            conn.Open()
            sql.Connection = conn
            sql.CommandType = CommandType.StoredProcedure
            sql.CommandText = "insertDocument"
            sql.Parameters.Add("@DocumentName", SqlDbType.NVarChar)
            sql.Parameters.Add("@Document", SqlDbType.Image)
            ' The size parameter is declared as text and given the Integer length, so 1024 travels
            ' as "1024".
            sql.Parameters.Add("@DocumentSize", SqlDbType.NVarChar)
            sql.Parameters.Add("@Keys", SqlDbType.NVarChar)
            sql.Parameters("@DocumentName").Value = DocumentName
            sql.Parameters("@Document").Value = FileData
            sql.Parameters("@DocumentSize").Value = FileData.Length
            sql.Parameters("@Keys").Value = Keys
            sql.ExecuteNonQuery()
            sql.Parameters.Clear()
        Catch ex As Exception
            progress.OnWindowThread(AddressOf progress.StopTimer)
            ' Dropping TopMost lets the message box that follows show above the progress window.
            progress.OnWindowThread(Sub() progress.TopMost = False)
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
            Result = 0
        Finally
            If fs IsNot Nothing Then fs.Close()
            progress.OnWindowThread(AddressOf progress.StopTimer)
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn.Dispose()
            End If
            sql.Dispose()
            ' Assigning the function name sets the return value. No Return comes earlier, so the
            ' result is 1 unless the Catch ran.
            insertDocument = Result
        End Try
    End Function

    ''' <summary>
    ''' Runs the retrieveDocument procedure for one record and reads fields 0, 1 and 2 as name,
    ''' bytes and byte count. Option 1 writes a copy under the startup folder's temp folder and
    ''' opens it. Option 2 asks where to save it.
    ''' </summary>
    Private Sub retrieveDocument(ByVal RecordNumber As String, ByVal userOption As Integer)
        Dim conn As New SqlClient.SqlConnection
        Dim sql As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Try
            Retrieve.Cursor = Cursors.WaitCursor
            conn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
            conn.Open()
            sql.CommandTimeout = 0
            sql.Connection = conn
            sql.CommandType = CommandType.StoredProcedure
            sql.CommandText = "retrieveDocument"
            sql.Parameters.Add("@RecordNumber", SqlDbType.NVarChar)
            sql.Parameters("@RecordNumber").Value = RecordNumber
            ' SingleRow gives at most the first row. If there is none, Read returns False and
            ' reading dr(0) throws into the Catch.
            dr = sql.ExecuteReader(CommandBehavior.SingleRow)
            dr.Read()
            If userOption = 1 Then 'first create a temp file and write the retrieved record to it
                Dim fs As System.IO.FileStream
                ' Only the file-name part of the stored name is used, and the result must lie
                ' inside the temp folder and be longer than its path. Example: "report.pdf" maps
                ' into temp; "..\x" becomes just "x"; an empty name resolves to the folder itself
                ' and is rejected. A missing temp folder makes File.Create throw.
                Dim tempFolder As String = Path.GetFullPath(Application.StartupPath & "\temp\")
                Dim location As String = Path.GetFullPath(tempFolder & Path.GetFileName(CStr(dr(0))))
                If Not location.StartsWith(tempFolder, StringComparison.OrdinalIgnoreCase) OrElse location.Length <= tempFolder.Length Then
                    Throw New IOException("Invalid document name.")
                End If
                ' An older copy with the same name is replaced. If another program holds it open,
                ' Delete throws and is reported.
                If File.Exists(location) Then File.Delete(location)
                fs = File.Create(location)
                ' Writes exactly the stored byte count, e.g. 1,024 bytes for a 1,024-byte record.
                fs.Write(dr(1), 0, dr(2))
                fs.Close()
                ' Process.Start with a document path opens it with the program registered for its
                ' extension.
                System.Diagnostics.Process.Start(location)  'this starts another process to open the document

            ElseIf userOption = 2 Then
                Dim SaveFileDialog As New SaveFileDialog
                SaveFileDialog.OverwritePrompt = True
                ' The stored name is offered as the default file name.
                SaveFileDialog.FileName = dr(0)
                If SaveFileDialog.ShowDialog = DialogResult.OK Then
                    Dim fs As System.IO.FileStream
                    ' OpenFile creates or truncates the chosen file. OverwritePrompt has already
                    ' asked before replacing an existing one.
                    fs = SaveFileDialog.OpenFile
                    fs.Write(dr(1), 0, dr(2))
                    fs.Close()
                End If
                SaveFileDialog.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
            Retrieve.Cursor = Cursors.Arrow
        Finally
            sql.Dispose()
            If dr IsNot Nothing AndAlso dr.IsClosed <> True Then dr.Close()
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn.Dispose()
            End If
            Retrieve.Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' Removes every queued row, uploaded or not.
    ''' </summary>
    Private Sub RemoveFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveFilesButton.Click
        Try
            Upload.Cursor = Cursors.WaitCursor
            selectedFilesTable.Clear()
            Upload.Cursor = Cursors.Arrow
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs findKeys once per word in the search box, each time on its own connection, and adds all
    ''' rows to foundFilesTable without clearing it. Earlier results stay, and the RecordNumber key
    ''' drops repeats. The "No Files" message appears only when the table is empty after all the
    ''' words have run.
    ''' </summary>
    Private Sub FindFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindFilesButton.Click
        Try
            ' Split with no delimiter splits on single spaces. "tax  invoice" gives "tax", "" and
            ' "invoice", and the empty part is skipped below. An empty box gives one empty string,
            ' so no query runs.
            Dim strArr() As String = Split(SearchBox.Text)
            Dim size As Integer = strArr.Length
            Dim i As Integer = 0
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            While i < size
                If Trim(strArr(i).ToString) <> "" Then
                    Dim conn As New SqlClient.SqlConnection
                    Dim sql As New SqlClient.SqlCommand
                    Dim dr As SqlClient.SqlDataReader
                    Try
                        conn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
                        conn.Open()
                        sql.Connection = conn
                        sql.CommandType = CommandType.StoredProcedure
                        sql.CommandText = "findKeys"
                        sql.Parameters.Add("@strSearch", SqlDbType.NVarChar)
                        sql.Parameters("@strSearch").Value = strArr(i)
                        ' SingleResult reads only the procedure's first result set.
                        dr = sql.ExecuteReader(CommandBehavior.SingleResult)
                        Do While dr.Read
                            ' Fields 0 to 4 are taken as name, keywords, upload date, size and
                            ' record number.
                            addTofoundFilesTable(dr(0), dr(1), dr(2), dr(3), dr(4))
                        Loop
                    Catch ex As Exception
                        ' A failed word is reported and the loop goes on to the next word.
                        System.Windows.Forms.Cursor.Current = Cursors.Arrow
                        MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
                    Finally
                        sql.Dispose()
                        If dr IsNot Nothing AndAlso dr.IsClosed <> True Then dr.Close()
                        If conn.State = ConnectionState.Open Then
                            conn.Close()
                            conn.Dispose()
                        End If
                    End Try

                End If
                i = i + 1
            End While
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
            If foundFilesTable.Rows.Count = 0 Then MsgBox("No Files Were Found.", MsgBoxStyle.Information)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            AutoSizeTable(foundFilesTable, foundResultsGrid)
        End Try
    End Sub

    ''' <summary>
    ''' Fills columns 0 to 4 and leaves the two button columns empty. The date is stored as text in
    ''' the current culture's short date form. The empty Catch drops any row that can't be added, a
    ''' repeated RecordNumber among them.
    ''' </summary>
    Private Sub addTofoundFilesTable(ByVal Name As String, ByVal Keys As String, ByVal DateUploaded As Date, ByVal documentsize As String, ByVal recordnumber As String)
        Try
            Dim myRow As DataRow
            myRow = foundFilesTable.NewRow()
            myRow(0) = Name
            myRow(1) = Keys
            myRow(2) = Format(DateUploaded, "Short Date")
            myRow(3) = documentsize
            myRow(4) = recordnumber
            foundFilesTable.Rows.Add(myRow)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Matches tab pages by Name. Each tab sets its own focus and AcceptButton, so Enter runs Find
    ''' on the Retrieve tab and Select on the Upload tab.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If TabControl1.SelectedTab.Name = "Retrieve" Then
                SearchBox.Focus()
                Me.AcceptButton = FindFilesButton
            ElseIf TabControl1.SelectedTab.Name = "Upload" Then
                selectFilesButton.Focus()
                Me.AcceptButton = selectFilesButton
            Else
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds every record that findAllRecords returns to the rows already listed. Records already
    ''' shown are dropped by the key.
    ''' </summary>
    Private Sub findAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles findAllButton.Click
        Dim conn As New SqlClient.SqlConnection
        Dim sql As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            conn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
            conn.Open()
            sql.Connection = conn
            sql.CommandType = CommandType.StoredProcedure
            sql.CommandText = "findAllRecords"
            dr = sql.ExecuteReader(CommandBehavior.SingleResult)
            Do While dr.Read
                addTofoundFilesTable(dr(0), dr(1), dr(2), dr(3), dr(4))
            Loop
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            sql.Dispose()
            If dr IsNot Nothing AndAlso dr.IsClosed <> True Then dr.Close()
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn.Dispose()
            End If
            AutoSizeTable(foundFilesTable, foundResultsGrid)
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
        End Try
    End Sub

    Private Sub RemoveFoundFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveFoundFilesButton.Click
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            foundFilesTable.Clear()
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The grid row is removed only when deleteDocument returns 1. Answering No leaves rowIsDeleted
    ''' at 0, so both the record and its row stay.
    ''' </summary>
    Private Sub deleteButtonColumn_Click(ByVal sender As DrareRen.DataGridColumns.DataGridXPButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String) Handles deleteButtonColumn.Click
        Try
            Dim rowIsDeleted As Integer = 0
            Dim thisRow As DataRow = clickedRow(foundResultsGrid)
            Dim recordNumber As Integer = thisRow.Item("RecordNumber")
            If MessageBox.Show("Deleting this file will delete it from the Database. Continue?", "FileStoreDB", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                rowIsDeleted = deleteDocument(recordNumber)
            End If
            If rowIsDeleted = 1 Then thisRow.Delete()
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs the deleteDocument procedure for one record. It returns 1 whenever no exception occurs,
    ''' whatever the procedure did, and 0 after a failure, which is shown. The reader is only a way
    ''' to run the procedure and is closed in Finally.
    ''' </summary>
    Private Function deleteDocument(ByVal RecordNumber As String) As Object
        Dim Result As Object = 1
        Dim conn As New SqlClient.SqlConnection
        Dim sql As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Try
            Retrieve.Cursor = Cursors.WaitCursor
            conn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
            conn.Open()
            sql.CommandTimeout = 0
            sql.Connection = conn
            sql.CommandType = CommandType.StoredProcedure
            sql.CommandText = "deleteDocument"
            sql.Parameters.Add("@RecordNumber", SqlDbType.NVarChar)
            sql.Parameters("@RecordNumber").Value = RecordNumber
            dr = sql.ExecuteReader(CommandBehavior.SingleResult)
        Catch ex As Exception
            Result = 0
            Retrieve.Cursor = Cursors.Arrow
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            sql.Dispose()
            If dr IsNot Nothing AndAlso dr.IsClosed <> True Then dr.Close()
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn.Dispose()
            End If
            deleteDocument = Result
            Retrieve.Cursor = Cursors.Arrow
        End Try
    End Function

    ''' <summary>
    ''' Loads three images from embedded resources named by default namespace and file name, then
    ''' adds one button per image in the same order. If a resource is missing, Image.FromStream
    ''' throws, the error is reported, and the toolbar is never added to the form.
    ''' </summary>
    Private Sub InitializeMyToolBar()
        Try
            Dim myImages As New ImageList()
            Const MyResourceName As String = "FileStoreDB.Properties.png"
            Const MyResourceName2 As String = "FileStoreDB.Help.png"
            Const MyResourceName3 As String = "FileStoreDB.Exit.gif"
            Dim MyAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
            Dim myImage As Image
            Dim myStream As Stream
            myStream = MyAssembly.GetManifestResourceStream(MyResourceName)
            myImage = Image.FromStream(myStream)
            myImages.Images.Add(myImage)
            myStream = MyAssembly.GetManifestResourceStream(MyResourceName2)
            myImage = Image.FromStream(myStream)
            myImages.Images.Add(myImage)
            myStream = MyAssembly.GetManifestResourceStream(MyResourceName3)
            myImage = Image.FromStream(myStream)
            myImages.Images.Add(myImage)
            Dim toolButton1 As New ToolBarButton()
            Dim toolButton2 As New ToolBarButton()
            Dim toolButton3 As New ToolBarButton()
            toolBar1.ImageList = myImages
            toolButton1.Text = "Options"
            toolButton1.ImageIndex = 0
            toolButton2.Text = "Help"
            toolButton2.ImageIndex = 1
            toolButton3.Text = "Exit"
            toolButton3.ImageIndex = 2
            toolBar1.Buttons.Add(toolButton1)
            toolBar1.Buttons.Add(toolButton2)
            toolBar1.Buttons.Add(toolButton3)
            ' toolBar1 isn't declared WithEvents, so its handler is attached here.
            AddHandler toolBar1.ButtonClick, AddressOf toolBar1_ButtonClick
            Me.Controls.Add(toolBar1)
        Catch ex As Exception
            MsgBox("InitializeMyToolBar " & ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
            toolBar1.Refresh()
        End Try
    End Sub

    ' Handling the ToolBar's ButtonClick event.
    Protected Sub toolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Evaluate the Button property to determine which button was clicked.
        Try
            ' The indexes follow the Add order in InitializeMyToolBar: 0 Options, 1 Help, 2 Exit.
            Select Case toolBar1.Buttons.IndexOf(e.Button)
                Case 0
                    Dim pw As New PropertiesWindow()
                    pw.ShowDialog()
                Case 1
                    openHelp()
                Case 2
                    ExitApplication()
            End Select
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

    Private Sub openHelp()
        ' Opens the help file in the startup folder with its associated program. When it runs from
        ' the toolbar, an error is caught by toolBar1_ButtonClick.
        System.Diagnostics.Process.Start(Application.StartupPath & "\FileStoreDB Help.hlp")
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim aboutFileStore As New AboutFileStore()
        aboutFileStore.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each tab-switching menu item selects its tab before calling the matching button handler.
    ''' Selecting a different tab raises SelectedIndexChanged, which sets focus and AcceptButton
    ''' first.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        TabControl1.SelectedTab = Upload
        ButtonSelect_Click(sender, e)
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        TabControl1.SelectedTab = Upload
        RemoveFilesButton_Click(sender, e)
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        TabControl1.SelectedTab = Upload
        ButtonUpload_Click(sender, e)
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        TabControl1.SelectedTab = Retrieve
        FindFiles_Click(sender, e)
    End Sub

    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        TabControl1.SelectedTab = Retrieve
        findAllButton_Click(sender, e)
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        TabControl1.SelectedTab = Retrieve
        RemoveFoundFilesButton_Click(sender, e)
    End Sub

    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        Dim pw As New PropertiesWindow()
        pw.ShowDialog()
    End Sub

    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        openHelp()
    End Sub

    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        ExitApplication()
    End Sub

    ''' <summary>
    ''' OwnerForm and ProgressWindow must be set before threadStarter is called; Upload uses both
    ''' without checking them.
    ''' </summary>
    Public Class ThreadProc

        ''' <summary>
        ''' The form whose Invoke moves status and control changes onto its thread.
        ''' </summary>
        Private MainForm As Main
        Private progress As ProgressBarWindow
        ''' <summary>
        ''' Checked after each row. When True, the loop ends after the current file, and the rows
        ''' left keep their Status. Shared so it can be set without a ThreadProc reference.
        ''' </summary>
        Public Shared StopUploadRequested As Boolean = False

        Property OwnerForm() As Main
            Set(ByVal Value As Main)
                MainForm = Value
            End Set
            Get
                Return MainForm
            End Get
        End Property

        Property ProgressWindow() As ProgressBarWindow
            Set(ByVal Value As ProgressBarWindow)
                progress = Value
            End Set
            Get
                Return progress
            End Get
        End Property

        ''' <summary>
        ''' Starts Upload on a new thread and returns at once. threadCount is shared by every
        ''' upload.
        ''' </summary>
        Public Sub threadStarter()
            ' A Cancel of an earlier upload must not stop this one.
            StopUploadRequested = False
            Dim myThread As Threading.Thread = New System.Threading.Thread(AddressOf Upload)
            threadCount = threadCount + 1
            myThread.Name = "Thread" & threadCount.ToString
            ' A background thread doesn't keep the process alive after the form exits.
            myThread.IsBackground = True
            myThread.Start()
        End Sub

        ''' <summary>
        ''' Disables the form, sends each row not yet stored, records each outcome, and deletes the
        ''' originals that were asked for. It then closes the progress window and enables the form.
        ''' One failed row doesn't stop the rest; it only triggers the closing message.
        ''' </summary>
        Private Sub Upload()
            Try
                MainForm.Invoke(MainForm.disableDelegate)
                Dim r As DataRow
                Dim failureFlag As Integer = 0
                Dim i As Integer = 0
                For Each r In selectedFilesTable.Rows
                    Dim result As Integer = 0
                    Dim fi As New IO.FileInfo(r("FullName"))
                    ' A second Upload sends only what failed or is new. Example: of three rows, if
                    ' only the second failed, the next run sends only the second.
                    If r("Status") <> "Success!" Then 'if the source file hasn't been successfully uploaded yet then...
                        progress.OnWindowThread(Sub()
                                                    progress.Message2 = "Uploading File " & r("Name").ToString
                                                    progress.Refresh()
                                                End Sub)
                        result = insertDocument(r("FullName"), r("Name"), r("KeyWords"), progress) 'set a local variable as the result after calling the function to call the SQL database
                        ' The grid shows the table, so its rows change on the form's thread.
                        If result = 1 Then 'if the source file is successfully uploaded to the DB then..
                            ' Invoke waits, so the lambda runs while r still refers to this row,
                            ' before the loop moves r on.
                            MainForm.Invoke(New System.Windows.Forms.MethodInvoker(Sub() r("Status") = "Success!"))
                        Else
                            MainForm.Invoke(New System.Windows.Forms.MethodInvoker(Sub() r("Status") = "Failure"))
                            failureFlag = 1
                        End If
                        ' Only a file that is stored is deleted. The column is String, so only the
                        ' text "True" deletes the original. getFiles stores "True", and the Boolean
                        ' True stored by addToselectedFilesTable is held as that same text.
                        If result = 1 AndAlso r("deleteCheckBox").ToString = "True" Then
                            deleteSourceFile(r("FullName"))
                        End If
                    End If
                    i = i + 1
                    ' i counts skipped rows too, so after three rows the bar shows 3 whatever
                    ' their status.
                    progress.OnWindowThread(Sub() progress.pb2CurrentValue = i)
                    ' The check comes after the current file has finished, so a stop request never
                    ' interrupts an insert.
                    If StopUploadRequested = True Then Exit For
                Next r
                ' The progress window is closed on the form's thread too; its Closed handler
                ' disposes it.
                MainForm.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf progress.Close))
                MainForm.Invoke(MainForm.enableDelegate)
                GC.Collect()
                If failureFlag = 1 Then
                    MsgBox("One or more of your files did not successfully Upload. You can try again by clicking on ''Upload'' again, or you can start over by re-selecting the files that failed.", MsgBoxStyle.Information)
                End If
            Catch ex As Exception
                ' The upload ends here too, so its progress window closes and the form takes
                ' input again.
                MainForm.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf progress.Close))
                MainForm.Invoke(MainForm.enableDelegate)
                MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
                GC.Collect()
            Finally
            End Try
        End Sub

    End Class

End Class
