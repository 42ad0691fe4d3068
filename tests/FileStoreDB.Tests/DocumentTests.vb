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
    ''' Clicks Upload Files (and does what is asked with its progress window at once), then waits
    ''' until the upload has ended and closed its progress window.
    ''' </summary>
    Private Function UploadAll(Optional ByVal during As Action(Of FileStoreDB.ProgressBarWindow) = Nothing) As FileStoreDB.ProgressBarWindow
        CallPrivate(form, "ButtonUpload_Click", Nothing, EventArgs.Empty)
        Dim progress As FileStoreDB.ProgressBarWindow = Application.OpenForms.OfType(Of FileStoreDB.ProgressBarWindow)().Single()
        If during IsNot Nothing Then during(progress)
        Dim upload As Button = Find(Of Button)(form, "ButtonUpload")
        DialogAnswerer.WaitFor(Function() FileStoreDB.Main.selectedFilesTable.Rows(0)("Status").ToString <> "Ready" AndAlso upload.Enabled AndAlso Not progress.Visible)
        Return progress
    End Function

    ''' <summary>
    ''' The upload closes its progress window and the grid shows each row's new Status without
    ''' a further repaint: the Status cell on screen is the same before and after one. It
    ''' changes the grid's rows and the progress window on the form's thread only: Mono's check
    ''' of that is on while it runs, and no other thread changes a row.
    ''' </summary>
    <Fact>
    Public Sub UploadStoresTheSelectedFilesAndClosesItsProgressWindow()
        Dim contents()() As Byte = {New Byte() {1, 2, 3, 0, 255}, Enumerable.Range(0, 20000).Select(Function(i) CByte(i Mod 251)).ToArray()}
        AddRows(contents, "upload")
        Dim formThread As Threading.Thread = Threading.Thread.CurrentThread
        Dim elsewhere As New List(Of String)
        Dim onChange As DataColumnChangeEventHandler = Sub(sender, e) If Threading.Thread.CurrentThread IsNot formThread Then elsewhere.Add(e.Column.ColumnName)
        AddHandler FileStoreDB.Main.selectedFilesTable.ColumnChanged, onChange
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Assert.False(UploadAll().Visible)
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
            RemoveHandler FileStoreDB.Main.selectedFilesTable.ColumnChanged, onChange
        End Try
        Assert.Empty(elsewhere)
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
        UploadAll(Sub(progress) Find(Of Button)(progress, "CancelUploadButton").PerformClick())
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
    ''' A click on a row's Remove button while the upload runs (sending its first file, of 8 MB)
    ''' is not taken: both files are stored.
    ''' </summary>
    <Fact>
    Public Sub RemoveIsNotTakenWhileUploading()
        AddRows(New Byte()() {New Byte(8000000) {}, New Byte() {6}}, "busy")
        Dim grid As DataGrid = Find(Of DataGrid)(form, "resultsGrid")
        Dim remove As Rectangle = grid.RectangleToScreen(grid.GetCellBounds(1, GridColumnTests.StyleIndex(grid, " ")))
        UploadAll(Sub(progress)
                      progress.Location = New Point(0, Screen.PrimaryScreen.Bounds.Bottom - progress.Height)
                      DialogAnswerer.WaitFor(Function() Not Find(Of Button)(form, "ButtonUpload").Enabled)
                      ClickScreen(New Point(remove.X + remove.Width \ 2, remove.Y + remove.Height \ 2))
                  End Sub)
        Assert.Empty(answerer.Messages)
        Assert.Equal(New String() {"Success!", "Success!"}, FileStoreDB.Main.selectedFilesTable.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Status"))))
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Private Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal screen As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delay As ULong) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal button As UInteger, ByVal press As Boolean, ByVal delay As ULong) As Integer

    ''' <summary>
    ''' A left click at a point of the screen, through the X server as the mouse makes it.
    ''' </summary>
    Private Shared Sub ClickScreen(ByVal p As Point)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        XTestFakeMotionEvent(display, -1, p.X, p.Y, 0)
        XTestFakeButtonEvent(display, 1, True, 0)
        XTestFakeButtonEvent(display, 1, False, 0)
        XCloseDisplay(display)
    End Sub

    ''' <summary>
    ''' A file that could not be stored (the server can't be reached) is kept, though Delete
    ''' Original is ticked.
    ''' </summary>
    <Fact>
    Public Sub FailedUploadKeepsTheOriginal()
        AddRows(New Byte()() {New Byte() {7}}, "failed")
        FileStoreDB.Main.selectedFilesTable.Rows(0)("deleteCheckBox") = "True"
        Dim computer As String = FileStoreDB.Main.ComputerName
        FileStoreDB.Main.ComputerName = "no-such-host.invalid"
        Try
            UploadAll()
            DialogAnswerer.WaitFor(Function() answerer.Messages.Count = 2)
        Finally
            FileStoreDB.Main.ComputerName = computer
        End Try
        Assert.Equal("Failure", FileStoreDB.Main.selectedFilesTable.Rows(0)("Status"))
        Assert.True(IO.File.Exists(CStr(FileStoreDB.Main.selectedFilesTable.Rows(0)("FullName"))))
    End Sub

    ''' <summary>
    ''' An error in the upload loop (a KeyWords cell left null, as Ctrl+0 in the grid leaves it)
    ''' ends the upload: its progress window closes and Upload Files can be clicked again.
    ''' </summary>
    <Fact>
    Public Sub UploadErrorEndsTheUpload()
        AddRows(New Byte()() {New Byte() {8}}, "error")
        FileStoreDB.Main.selectedFilesTable.Rows(0)("KeyWords") = DBNull.Value
        CallPrivate(form, "ButtonUpload_Click", Nothing, EventArgs.Empty)
        Dim progress As FileStoreDB.ProgressBarWindow = Application.OpenForms.OfType(Of FileStoreDB.ProgressBarWindow)().Single()
        DialogAnswerer.WaitFor(Function() answerer.Messages.Count > 0)
        Assert.True(Find(Of Button)(form, "ButtonUpload").Enabled)
        Assert.False(progress.Visible)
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
        ClickOpen("open.bin", "OpenButton")
        Assert.Equal(data, IO.File.ReadAllBytes(Path.Combine(Application.StartupPath, "temp", tag & "open.bin")))
    End Sub

    ''' <summary>
    ''' The Open/Save dialog's answer picks the action: Cancel writes nothing and asks nothing,
    ''' Save writes the stored bytes of the row clicked where the user chose.
    ''' </summary>
    <Fact>
    Public Sub SaveWritesTheStoredBytesWhereChosenAndCancelNothing()
        Dim data() As Byte = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 7)).ToArray()
        Stored("save.bin", "save", data)
        Stored("zz.bin", "save", New Byte() {1})
        Dim target As String = Path.Combine(Path.GetTempPath(), tag & "chosen.bin")
        Dim offered As String = Nothing
        answerer.Answer = Function(dialog As Form)
                              Dim save As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Save")
                              If save Is Nothing OrElse TypeOf dialog Is FileStoreDB.OpenSaveDialogBox Then Return False
                              Dim name As ComboBox = dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text.StartsWith(tag))
                              offered = name.Text
                              name.Text = target
                              save.PerformClick()
                              Return True
                          End Function
        ClickOpen("save.bin", "CancelBtn")
        Assert.Null(offered)
        Assert.False(IO.File.Exists(Path.Combine(Application.StartupPath, "temp", tag & "save.bin")))
        ClickOpen("save.bin", "SaveButton")
        Assert.Equal(tag & "save.bin", offered)
        Assert.Equal(data, IO.File.ReadAllBytes(target))
    End Sub

    ''' <summary>
    ''' Lists this test's files sorted by Name, last first, as a click on that header sorts
    ''' them, and makes the named one current.
    ''' </summary>
    Private Sub ShowSorted(ByVal name As String)
        CallPrivate(form, "RemoveFoundFilesButton_Click", Nothing, EventArgs.Empty)
        Find(Of TextBox)(form, "SearchBox").Text = tag
        CallPrivate(form, "FindFiles_Click", Nothing, EventArgs.Empty)
        Dim grid As DataGrid = Find(Of DataGrid)(form, "foundResultsGrid")
        grid.CurrentRowIndex = GridColumnTests.SortedByName(grid).Cast(Of DataRowView)().ToList().FindIndex(Function(r) CStr(r("Name")) = tag & name)
    End Sub

    ''' <summary>
    ''' Makes the named file current in the sorted list and clicks its Open button, answering the
    ''' Open/Save dialog with the named button.
    ''' </summary>
    Private Sub ClickOpen(ByVal name As String, ByVal answer As String)
        ShowSorted(name)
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

    ''' <summary>
    ''' Delete, confirmed, removes the row clicked in the sorted list, from the list and the
    ''' database, and no other.
    ''' </summary>
    <Fact>
    Public Sub DeleteRemovesOnlyThatFile()
        Dim gone As Integer = Stored("gone.txt", "x", New Byte() {1})
        Stored("kept.txt", "x", New Byte() {2})
        ShowSorted("gone.txt")
        answerer.Answer = Function(dialog As Form)
                              Dim yes As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Yes")
                              If yes IsNot Nothing Then yes.PerformClick()
                              Return yes IsNot Nothing
                          End Function
        CallPrivate(form, "deleteButtonColumn_Click", Nothing, "  ", "")
        Assert.Equal(New String() {tag & "kept.txt"}, ListedNames())
        Assert.Null(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE RecordNumber = @p0", gone))
        Assert.NotNull(StandIn.Scalar("SELECT RecordNumber FROM Documents WHERE DocumentName = @p0", tag & "kept.txt"))
    End Sub

    ''' <summary>
    ''' The options are saved and loaded back, the password hashed: it is neither stored nor
    ''' shown, and the start's password box takes it (after a wrong one), also once the options
    ''' are saved again unchanged. A save that fails leaves the window open.
    ''' </summary>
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
        Dim stored As String = CStr(StandIn.Scalar("SELECT Password FROM UserSettings WHERE userName = 'Primary '"))
        Assert.DoesNotContain("secret", stored)
        Dim reopened As New FileStoreDB.PropertiesWindow()
        reopened.Show()
        Assert.DoesNotContain("secret", Find(Of TextBox)(reopened, "TextBox1").Text)
        Assert.Equal("my hint", Find(Of TextBox)(reopened, "TextBox3").Text)
        Assert.True(Find(Of CheckBox)(reopened, "defaultDeleteFilesCheckBox").Checked)
        CallPrivate(reopened, "SavePropertiesButton_Click", Nothing, EventArgs.Empty)
        Assert.Equal(stored, StandIn.Scalar("SELECT Password FROM UserSettings WHERE userName = 'Primary '"))

        answerer.Messages.Clear()
        Dim attempts As New Queue(Of String)(New String() {"wrong", "secret"})
        answerer.Answer = Function(dialog As Form)
                              If Not TypeOf dialog Is FileStoreDB.PasswordDialog Then Return False
                              ' After the wrong one, waits until its error box is answered.
                              If answerer.Messages.Count < 2 - attempts.Count Then Return True
                              If attempts.Count = 0 Then dialog.Close() : Return True
                              Find(Of TextBox)(dialog, "TextBox1").Text = attempts.Dequeue()
                              ' Clicked once this answer returns: the error box it may show is answered later.
                              dialog.BeginInvoke(New MethodInvoker(AddressOf Find(Of Button)(dialog, "EnterButton").PerformClick))
                              Return True
                          End Function
        FirstStartTests.Startup(Of Object)("verifyPassword")
        Assert.Empty(attempts)
        Assert.Equal(New String() {"The Password is incorrect."}, answerer.Messages)

        Dim failing As New FileStoreDB.PropertiesWindow()
        failing.Show()
        Dim computer As String = FileStoreDB.Main.ComputerName
        FileStoreDB.Main.ComputerName = "no-such-host.invalid"
        Try
            CallPrivate(failing, "SavePropertiesButton_Click", Nothing, EventArgs.Empty)
        Finally
            FileStoreDB.Main.ComputerName = computer
        End Try
        Assert.DoesNotContain("Options have been saved", answerer.Messages)
        Assert.True(failing.Visible)
        failing.Close()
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
