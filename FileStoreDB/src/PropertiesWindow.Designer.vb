<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertiesWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents defaultDeleteFilesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SavePropertiesButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents CancelPropertiesButton As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PropertiesWindow))
        Me.defaultDeleteFilesCheckBox = New System.Windows.Forms.CheckBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.SavePropertiesButton = New System.Windows.Forms.Button
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CancelPropertiesButton = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.RegisterTab = New System.Windows.Forms.TabPage
        Me.saveKeyButton = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.licenseKey = New System.Windows.Forms.TextBox
        Me.BuyFSDBButton = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.RegisterTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'defaultDeleteFilesCheckBox
        '
        Me.defaultDeleteFilesCheckBox.Location = New System.Drawing.Point(40, 32)
        Me.defaultDeleteFilesCheckBox.Name = "defaultDeleteFilesCheckBox"
        Me.defaultDeleteFilesCheckBox.Size = New System.Drawing.Size(216, 32)
        Me.defaultDeleteFilesCheckBox.TabIndex = 0
        Me.defaultDeleteFilesCheckBox.Text = "By default, delete Files from original location after uploading into FileStoreDB."
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(116, 63)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox1.Size = New System.Drawing.Size(160, 20)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = ""
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(116, 95)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox2.Size = New System.Drawing.Size(160, 20)
        Me.TextBox2.TabIndex = 2
        Me.TextBox2.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(52, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(208, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Password Protect FileStoreDB Files?"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(20, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Password:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(20, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Verify Password:"
        '
        'SavePropertiesButton
        '
        Me.SavePropertiesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SavePropertiesButton.Location = New System.Drawing.Point(227, 251)
        Me.SavePropertiesButton.Name = "SavePropertiesButton"
        Me.SavePropertiesButton.Size = New System.Drawing.Size(43, 24)
        Me.SavePropertiesButton.TabIndex = 4
        Me.SavePropertiesButton.Text = "Save"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(116, 127)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(160, 20)
        Me.TextBox3.TabIndex = 3
        Me.TextBox3.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(20, 127)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Hint:"
        '
        'CancelPropertiesButton
        '
        Me.CancelPropertiesButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelPropertiesButton.Location = New System.Drawing.Point(280, 251)
        Me.CancelPropertiesButton.Name = "CancelPropertiesButton"
        Me.CancelPropertiesButton.Size = New System.Drawing.Size(43, 24)
        Me.CancelPropertiesButton.TabIndex = 5
        Me.CancelPropertiesButton.Text = "Cancel"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.RegisterTab)
        Me.TabControl1.Location = New System.Drawing.Point(17, 16)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(304, 232)
        Me.TabControl1.TabIndex = 6
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.defaultDeleteFilesCheckBox)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(296, 206)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Files Settings"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TextBox1)
        Me.TabPage2.Controls.Add(Me.TextBox2)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.TextBox3)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(296, 206)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Password"
        '
        'RegisterTab
        '
        Me.RegisterTab.Controls.Add(Me.saveKeyButton)
        Me.RegisterTab.Controls.Add(Me.Label5)
        Me.RegisterTab.Controls.Add(Me.licenseKey)
        Me.RegisterTab.Controls.Add(Me.BuyFSDBButton)
        Me.RegisterTab.Location = New System.Drawing.Point(4, 22)
        Me.RegisterTab.Name = "RegisterTab"
        Me.RegisterTab.Size = New System.Drawing.Size(296, 206)
        Me.RegisterTab.TabIndex = 2
        Me.RegisterTab.Text = "Register FileStoreDB"
        '
        'saveKeyButton
        '
        Me.saveKeyButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveKeyButton.Location = New System.Drawing.Point(96, 144)
        Me.saveKeyButton.Name = "saveKeyButton"
        Me.saveKeyButton.Size = New System.Drawing.Size(104, 32)
        Me.saveKeyButton.TabIndex = 3
        Me.saveKeyButton.Text = "Save License Key"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(44, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(208, 33)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "To Enable the Full Version of FileStore DB, Enter the License Key:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'licenseKey
        '
        Me.licenseKey.Location = New System.Drawing.Point(76, 114)
        Me.licenseKey.Name = "licenseKey"
        Me.licenseKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.licenseKey.Size = New System.Drawing.Size(144, 20)
        Me.licenseKey.TabIndex = 1
        Me.licenseKey.Text = ""
        '
        'BuyFSDBButton
        '
        Me.BuyFSDBButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BuyFSDBButton.Location = New System.Drawing.Point(108, 16)
        Me.BuyFSDBButton.Name = "BuyFSDBButton"
        Me.BuyFSDBButton.Size = New System.Drawing.Size(80, 32)
        Me.BuyFSDBButton.TabIndex = 0
        Me.BuyFSDBButton.Text = "Purchase FileStoreDB"
        '
        'PropertiesWindow
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(338, 280)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.SavePropertiesButton)
        Me.Controls.Add(Me.CancelPropertiesButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PropertiesWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FileStoreDB Options"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.RegisterTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents BuyFSDBButton As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents saveKeyButton As System.Windows.Forms.Button
    Friend WithEvents licenseKey As System.Windows.Forms.TextBox
    Friend WithEvents RegisterTab As System.Windows.Forms.TabPage

End Class
