Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SearchBox As System.Windows.Forms.TextBox
    Friend WithEvents foundResultsGrid As System.Windows.Forms.DataGrid
    Friend WithEvents Upload As System.Windows.Forms.TabPage
    Friend WithEvents Retrieve As System.Windows.Forms.TabPage
    Friend WithEvents selectFilesButton As System.Windows.Forms.Button
    Friend WithEvents findAllButton As System.Windows.Forms.Button
    Friend WithEvents RemoveFoundFilesButton As System.Windows.Forms.Button
    Friend WithEvents FindFilesButton As System.Windows.Forms.Button
    Friend WithEvents resultsGrid As System.Windows.Forms.DataGrid
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents RemoveFilesButton As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents ButtonUpload As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Main))
        Me.selectFilesButton = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.Upload = New System.Windows.Forms.TabPage
        Me.resultsGrid = New System.Windows.Forms.DataGrid
        Me.RemoveFilesButton = New System.Windows.Forms.Button
        Me.ButtonUpload = New System.Windows.Forms.Button
        Me.Retrieve = New System.Windows.Forms.TabPage
        Me.RemoveFoundFilesButton = New System.Windows.Forms.Button
        Me.findAllButton = New System.Windows.Forms.Button
        Me.FindFilesButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.SearchBox = New System.Windows.Forms.TextBox
        Me.foundResultsGrid = New System.Windows.Forms.DataGrid
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.TabControl1.SuspendLayout()
        Me.Upload.SuspendLayout()
        CType(Me.resultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Retrieve.SuspendLayout()
        CType(Me.foundResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'selectFilesButton
        '
        Me.selectFilesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.selectFilesButton.Location = New System.Drawing.Point(576, 16)
        Me.selectFilesButton.Name = "selectFilesButton"
        Me.selectFilesButton.Size = New System.Drawing.Size(80, 24)
        Me.selectFilesButton.TabIndex = 1
        Me.selectFilesButton.Text = "Select Files"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Upload)
        Me.TabControl1.Controls.Add(Me.Retrieve)
        Me.TabControl1.Location = New System.Drawing.Point(72, 64)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(936, 616)
        Me.TabControl1.TabIndex = 1
        '
        'Upload
        '
        Me.Upload.Controls.Add(Me.resultsGrid)
        Me.Upload.Controls.Add(Me.RemoveFilesButton)
        Me.Upload.Controls.Add(Me.ButtonUpload)
        Me.Upload.Controls.Add(Me.selectFilesButton)
        Me.Upload.Location = New System.Drawing.Point(4, 22)
        Me.Upload.Name = "Upload"
        Me.Upload.Size = New System.Drawing.Size(928, 590)
        Me.Upload.TabIndex = 0
        Me.Upload.Text = "Upload Files"
        '
        'resultsGrid
        '
        Me.resultsGrid.DataMember = ""
        Me.resultsGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.resultsGrid.Location = New System.Drawing.Point(16, 48)
        Me.resultsGrid.Name = "resultsGrid"
        Me.resultsGrid.Size = New System.Drawing.Size(904, 528)
        Me.resultsGrid.TabIndex = 4
        '
        'RemoveFilesButton
        '
        Me.RemoveFilesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RemoveFilesButton.Location = New System.Drawing.Point(680, 16)
        Me.RemoveFilesButton.Name = "RemoveFilesButton"
        Me.RemoveFilesButton.Size = New System.Drawing.Size(102, 24)
        Me.RemoveFilesButton.TabIndex = 3
        Me.RemoveFilesButton.Text = "Clear List of Files"
        '
        'ButtonUpload
        '
        Me.ButtonUpload.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUpload.Location = New System.Drawing.Point(800, 16)
        Me.ButtonUpload.Name = "ButtonUpload"
        Me.ButtonUpload.Size = New System.Drawing.Size(96, 24)
        Me.ButtonUpload.TabIndex = 2
        Me.ButtonUpload.Text = "Upload Files"
        '
        'Retrieve
        '
        Me.Retrieve.Controls.Add(Me.RemoveFoundFilesButton)
        Me.Retrieve.Controls.Add(Me.findAllButton)
        Me.Retrieve.Controls.Add(Me.FindFilesButton)
        Me.Retrieve.Controls.Add(Me.Label1)
        Me.Retrieve.Controls.Add(Me.SearchBox)
        Me.Retrieve.Controls.Add(Me.foundResultsGrid)
        Me.Retrieve.Location = New System.Drawing.Point(4, 22)
        Me.Retrieve.Name = "Retrieve"
        Me.Retrieve.Size = New System.Drawing.Size(928, 590)
        Me.Retrieve.TabIndex = 1
        Me.Retrieve.Text = "Retrieve Files"
        '
        'RemoveFoundFilesButton
        '
        Me.RemoveFoundFilesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RemoveFoundFilesButton.Location = New System.Drawing.Point(614, 21)
        Me.RemoveFoundFilesButton.Name = "RemoveFoundFilesButton"
        Me.RemoveFoundFilesButton.Size = New System.Drawing.Size(102, 24)
        Me.RemoveFoundFilesButton.TabIndex = 8
        Me.RemoveFoundFilesButton.Text = "Clear List of Files"
        '
        'findAllButton
        '
        Me.findAllButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.findAllButton.Image = CType(resources.GetObject("findAllButton.Image"), System.Drawing.Image)
        Me.findAllButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.findAllButton.Location = New System.Drawing.Point(531, 21)
        Me.findAllButton.Name = "findAllButton"
        Me.findAllButton.Size = New System.Drawing.Size(72, 24)
        Me.findAllButton.TabIndex = 7
        Me.findAllButton.Text = "Find All Files"
        '
        'FindFilesButton
        '
        Me.FindFilesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FindFilesButton.Image = CType(resources.GetObject("FindFilesButton.Image"), System.Drawing.Image)
        Me.FindFilesButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.FindFilesButton.Location = New System.Drawing.Point(480, 21)
        Me.FindFilesButton.Name = "FindFilesButton"
        Me.FindFilesButton.Size = New System.Drawing.Size(40, 24)
        Me.FindFilesButton.TabIndex = 6
        Me.FindFilesButton.Text = "Find"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 24)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Key Words to Search For:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SearchBox
        '
        Me.SearchBox.Location = New System.Drawing.Point(168, 24)
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Size = New System.Drawing.Size(296, 20)
        Me.SearchBox.TabIndex = 4
        Me.SearchBox.Text = ""
        '
        'foundResultsGrid
        '
        Me.foundResultsGrid.DataMember = ""
        Me.foundResultsGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.foundResultsGrid.Location = New System.Drawing.Point(16, 56)
        Me.foundResultsGrid.Name = "foundResultsGrid"
        Me.foundResultsGrid.Size = New System.Drawing.Size(904, 528)
        Me.foundResultsGrid.TabIndex = 3
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem3, Me.MenuItem12, Me.MenuItem10, Me.MenuItem1, Me.MenuItem11})
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem5, Me.MenuItem6})
        Me.MenuItem2.Text = "&Upload Files"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "Select Files"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "Clear List of Files"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "Upload Files"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.MenuItem8, Me.MenuItem9})
        Me.MenuItem3.Text = "&Retrieve Files"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.Text = "Find by KeyWords"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 1
        Me.MenuItem8.Text = "Find All Files"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 2
        Me.MenuItem9.Text = "Clear List of Files"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 2
        Me.MenuItem12.Text = "&Options"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.Text = "&Help"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 4
        Me.MenuItem1.Text = "&About/Contact"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 5
        Me.MenuItem11.Text = "&Exit"
        '
        'Main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1080, 694)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FileStoreDB"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TabControl1.ResumeLayout(False)
        Me.Upload.ResumeLayout(False)
        CType(Me.resultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Retrieve.ResumeLayout(False)
        CType(Me.foundResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
