Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' FileStoreDB's jobs on the FileStore database, through the program's own code.
''' </summary>
Public Class DocumentTests
    Implements IClassFixture(Of StandIn), IDisposable

    Private ReadOnly answerer As New DialogAnswerer()
    Private ReadOnly form As New FileStoreDB.Main()
    Private ReadOnly tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        FirstStartTests.Startup(Of Object)("checkDBAttached")
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        answerer.Dispose()
    End Sub

    Friend Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, args)
    End Function

    Private Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' A file of this test's own, stored through the program's insertDocument.
    ''' </summary>
    Private Function Stored(ByVal name As String, ByVal keys As String, ByVal data() As Byte) As Integer
        Dim file As String = Path.Combine(Path.GetTempPath(), tag & name)
        IO.File.WriteAllBytes(file, data)
        Assert.Equal(1, CInt(FileStoreDB.Main.insertDocument(file, tag & name, tag & keys, New FileStoreDB.ProgressBarWindow())))
        Return CInt(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE DocumentName = @p0", tag & name))
    End Function

    Private Function ListedNames() As List(Of String)
        Return FileStoreDB.Main.foundFilesTable.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))).ToList()
    End Function

    ''' <summary>
    ''' Lists a Ready row for each file, as Select Files does.
    ''' </summary>
    Private Sub AddRows(ByVal contents()() As Byte, ByVal name As String)
        FileStoreDB.Main.selectedFilesTable.Clear()
        For i As Integer = 0 To contents.Length - 1
            Dim file As String = Path.Combine(Path.GetTempPath(), tag & name & i & ".bin")
            IO.File.WriteAllBytes(file, contents(i))
            Dim row As DataRow = FileStoreDB.Main.selectedFilesTable.NewRow()
            row("FullName") = file : row("Name") = Path.GetFileName(file) : row("KeyWords") = "upload"
            row("deleteCheckBox") = "" : row("Status") = "Ready"
            FileStoreDB.Main.selectedFilesTable.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Clicks Upload Files (and, if asked, the progress window's Cancel at once), then waits
    ''' until the upload has ended and closed its progress window.
    ''' </summary>
    Private Function UploadAll(Optional ByVal cancel As Boolean = False) As FileStoreDB.ProgressBarWindow
        CallPrivate(form, "ButtonUpload_Click", Nothing, EventArgs.Empty)
        Dim progress As FileStoreDB.ProgressBarWindow = Application.OpenForms.OfType(Of FileStoreDB.ProgressBarWindow)().Single()
        If cancel Then Find(Of Button)(progress, "CancelUploadButton").PerformClick()
        Dim upload As Button = Find(Of Button)(form, "ButtonUpload")
        DialogAnswerer.WaitFor(Function() FileStoreDB.Main.selectedFilesTable.Rows(0)("Status").ToString <> "Ready" AndAlso upload.Enabled AndAlso Not progress.Visible)
        Return progress
    End Function

    ''' <summary>
    ''' The upload closes its progress window and the grid shows each row's new Status without
    ''' a further repaint: the Status cell on screen is the same before and after one.
    ''' </summary>
    <Fact>
    Public Sub UploadStoresTheSelectedFilesAndClosesItsProgressWindow()
        Dim contents()() As Byte = {New Byte() {1, 2, 3, 0, 255}, Enumerable.Range(0, 20000).Select(Function(i) CByte(i Mod 251)).ToArray()}
        AddRows(contents, "upload")
        Assert.False(UploadAll().Visible)
        Dim grid As DataGrid = Find(Of DataGrid)(form, "resultsGrid")
        Dim status As Rectangle = Rectangle.Intersect(Screen.PrimaryScreen.Bounds, grid.RectangleToScreen(grid.GetCellBounds(1, GridColumnTests.StyleIndex(grid, "Status"))))
        Dim shown() As Byte = ScreenShot(status)
        grid.Refresh()
        Assert.Equal(ScreenShot(status), shown)
        Assert.Empty(answerer.Messages)
        For i As Integer = 0 To 1
            Assert.Equal("Success!", FileStoreDB.Main.selectedFilesTable.Rows(i)("Status"))
            Assert.Equal(contents(i), StandIn.Scalar("SELECT Document FROM Documents WHERE DocumentName = @p0", tag & "upload" & i & ".bin"))
        Next
    End Sub

    Private Shared Function ScreenShot(ByVal area As Rectangle) As Byte()
        Using shot As New Bitmap(area.Width, area.Height), g As Graphics = Graphics.FromImage(shot), png As New MemoryStream()
            g.CopyFromScreen(area.Location, Point.Empty, area.Size)
            shot.Save(png, Imaging.ImageFormat.Png)
            Return png.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Cancel stops the upload it belongs to after the file being sent, and no later one.
    ''' </summary>
    <Fact>
    Public Sub CancelledUploadDoesNotStopTheNext()
        AddRows(New Byte()() {New Byte() {1}, New Byte() {2}}, "cancelled")
        UploadAll(cancel:=True)
        Assert.Equal("Ready", FileStoreDB.Main.selectedFilesTable.Rows(1)("Status"))
        AddRows(New Byte()() {New Byte() {3}, New Byte() {4}}, "next")
        UploadAll()
        Assert.Empty(answerer.Messages)
        For i As Integer = 0 To 1
            Assert.Equal("Success!", FileStoreDB.Main.selectedFilesTable.Rows(i)("Status"))
            Assert.NotNull(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE DocumentName = @p0", tag & "next" & i & ".bin"))
        Next
    End Sub

    ''' <summary>
    ''' Select Files names each row after the file alone, whatever the path's separator, and
    ''' makes its keywords from that name.
    ''' </summary>
    <Fact>
    Public Sub SelectFilesListsTheFilesOwnNameAndKeywords()
        Dim file As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), tag)).FullName, "alpha-report.txt")
        IO.File.WriteAllText(file, "alpha")
        FileStoreDB.Main.selectedFilesTable.Clear()
        answerer.Answer = Function(dialog As Form)
                              Dim open As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open")
                              If open Is Nothing Then Return False
                              dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = file
                              open.PerformClick()
                              Return True
                          End Function
        CallPrivate(form, "ButtonSelect_Click", Nothing, EventArgs.Empty)
        Dim row As DataRow = FileStoreDB.Main.selectedFilesTable.Rows.Cast(Of DataRow)().Single()
        Assert.Equal(file, row("FullName"))
        Assert.Equal("alpha-report.txt", row("Name"))
        Assert.Equal("alpha-report txt", row("KeyWords"))
    End Sub

    <Fact>
    Public Sub FindByKeywordAndFindAllListTheFiles()
        Stored("a.txt", "apple pie", New Byte() {1})
        Stored("b.txt", "banana", New Byte() {2})
        Find(Of TextBox)(form, "SearchBox").Text = tag & "APPLE"
        CallPrivate(form, "FindFiles_Click", Nothing, EventArgs.Empty)
        Assert.Equal(New String() {tag & "a.txt"}, ListedNames())
        CallPrivate(form, "findAllButton_Click", Nothing, EventArgs.Empty)
        Assert.Contains(tag & "a.txt", ListedNames())
        Assert.Contains(tag & "b.txt", ListedNames())
        Assert.Empty(answerer.Messages)
    End Sub

    ''' <summary>
    ''' Open on a found file writes it to the program's temp folder before handing it to the
    ''' system (which Mono can't do here: that error box is expected).
    ''' </summary>
    <Fact>
    Public Sub OpenWritesTheStoredBytesToTheTempFolder()
        Dim data() As Byte = {9, 8, 7, 0, 6}
        Stored("open.bin", "open", data)
        FirstStartTests.Startup(Of Object)("maintenanceTempDir")
        ClickOpen("OpenButton")
        Assert.Equal(data, IO.File.ReadAllBytes(Path.Combine(Application.StartupPath, "temp", tag & "open.bin")))
    End Sub

    ''' <summary>
    ''' The Open/Save dialog's answer picks the action: Cancel writes nothing and asks nothing,
    ''' Save writes the stored bytes where the user chose.
    ''' </summary>
    <Fact>
    Public Sub SaveWritesTheStoredBytesWhereChosenAndCancelNothing()
        Dim data() As Byte = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 7)).ToArray()
        Stored("save.bin", "save", data)
        Dim target As String = Path.Combine(Path.GetTempPath(), tag & "chosen.bin")
        Dim asked As Boolean = False
        answerer.Answer = Function(dialog As Form)
                              Dim save As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Save")
                              If save Is Nothing OrElse TypeOf dialog Is FileStoreDB.OpenSaveDialogBox Then Return False
                              asked = True
                              dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = tag & "save.bin").Text = target
                              save.PerformClick()
                              Return True
                          End Function
        ClickOpen("CancelBtn")
        Assert.False(asked)
        Assert.False(IO.File.Exists(Path.Combine(Application.StartupPath, "temp", tag & "save.bin")))
        ClickOpen("SaveButton")
        Assert.True(asked)
        Assert.Equal(data, IO.File.ReadAllBytes(target))
    End Sub

    ''' <summary>
    ''' Lists this test's files, makes the first current and clicks its Open button, answering
    ''' the Open/Save dialog with the named button.
    ''' </summary>
    Private Sub ClickOpen(ByVal answer As String)
        CallPrivate(form, "findAllButton_Click", Nothing, EventArgs.Empty)
        Dim grid As DataGrid = Find(Of DataGrid)(form, "foundResultsGrid")
        grid.CurrentRowIndex = ListedNames().FindIndex(Function(n) n.StartsWith(tag))
        Dim previous As Func(Of Form, Boolean) = answerer.Answer
        answerer.Answer = Function(dialog As Form)
                              If TypeOf dialog Is FileStoreDB.OpenSaveDialogBox Then
                                  Find(Of Button)(dialog, answer).PerformClick()
                                  Return True
                              End If
                              Return previous IsNot Nothing AndAlso previous(dialog)
                          End Function
        CallPrivate(form, "OpenButtonColumn_Click", Nothing, "  ", "")
        answerer.Answer = previous
    End Sub

    <Fact>
    Public Sub DeleteRemovesOnlyThatFile()
        Dim gone As Integer = Stored("gone.txt", "x", New Byte() {1})
        Stored("kept.txt", "x", New Byte() {2})
        Assert.Equal(1, CInt(CallPrivate(form, "deleteDocument", gone.ToString())))
        Assert.Null(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE RecordNumber = @p0", gone))
        Assert.NotNull(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE DocumentName = @p0", tag & "kept.txt"))
    End Sub

    <Fact>
    Public Sub OptionsAreSavedAndLoadedBack()
        Dim options As New FileStoreDB.PropertiesWindow()
        options.Show()
        Find(Of TextBox)(options, "TextBox1").Text = "secret"
        Find(Of TextBox)(options, "TextBox2").Text = "secret"
        Find(Of TextBox)(options, "TextBox3").Text = "my hint"
        Find(Of CheckBox)(options, "defaultDeleteFilesCheckBox").Checked = True
        CallPrivate(options, "SavePropertiesButton_Click", Nothing, EventArgs.Empty)
        Assert.Equal(New String() {"Options have been saved"}, answerer.Messages)
        Dim reopened As New FileStoreDB.PropertiesWindow()
        reopened.Show()
        Assert.Equal("secret", Find(Of TextBox)(reopened, "TextBox1").Text)
        Assert.Equal("my hint", Find(Of TextBox)(reopened, "TextBox3").Text)
        Assert.True(Find(Of CheckBox)(reopened, "defaultDeleteFilesCheckBox").Checked)
        reopened.Close()
        StandIn.Scalar("UPDATE UserSettings SET Password = NULL, defaultDeleteFiles = 0 WHERE userName = 'Primary '")
    End Sub

    ''' <summary>
    ''' A start 40 days after the first one: the trial has ended and the Upload tab is disabled.
    ''' </summary>
    <Fact>
    Public Sub ExpiredTrialDisablesTheUploadTab()
        StandIn.Scalar("UPDATE UserSettings SET dateFirstUsed = @p0 WHERE userName = 'Primary '", Now.AddDays(-40))
        Dim uploadEnabled As Boolean? = Nothing
        answerer.Answer = Function(shown As Form)
                              If Not TypeOf shown Is FileStoreDB.Main OrElse shown Is form Then Return False
                              uploadEnabled = Find(Of TabPage)(shown, "Upload").Enabled
                              shown.Close()
                              Return True
                          End Function
        Try
            FileStoreDB.Startup.Main()
        Finally
            StandIn.Scalar("UPDATE UserSettings SET dateFirstUsed = @p0 WHERE userName = 'Primary '", Now)
            FileStoreDB.Main.trialExpired = False
        End Try
        For Each trial As Form In Application.OpenForms.OfType(Of FileStoreDB.TrialMessageBox)().ToList()
            trial.Close()
        Next
        Assert.Empty(answerer.Messages)
        Assert.False(uploadEnabled)
    End Sub

    <Fact>
    Public Sub WrongLoginPasswordIsRefused()
        Dim refused As SqlException = Assert.Throws(Of SqlException)(Sub() StandIn.Connect("wrong").Dispose())
        Assert.Contains("Login failed for user 'FileStore'", refused.Message)
    End Sub

    <Fact>
    Public Sub MissingProcedureReturnsTheServersError()
        Using connection As SqlConnection = StandIn.Connect(), command As New SqlCommand("noSuchProcedure", connection)
            command.CommandType = CommandType.StoredProcedure
            Dim failed As SqlException = Assert.Throws(Of SqlException)(Sub() command.ExecuteNonQuery())
            Assert.Contains("Could not find stored procedure 'noSuchProcedure'", failed.Message)
        End Using
    End Sub

End Class
