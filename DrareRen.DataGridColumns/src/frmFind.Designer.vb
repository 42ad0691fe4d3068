Partial Class frmFind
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
    Friend WithEvents btnFind As XPButton
    Friend WithEvents btnReplace As XPButton
    Friend WithEvents chbUp As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents chbMatch As CheckBox
    Friend WithEvents btnClose As XPButton
    Friend WithEvents btnReplaceAll As XPButton
    Friend WithEvents cbxReplace As ComboBox
    Friend WithEvents cbxFind As ComboBox
    Friend WithEvents Label2 As Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbxFind = New System.Windows.Forms.ComboBox
        Me.cbxReplace = New System.Windows.Forms.ComboBox
        Me.btnFind = New DrareRen.DataGridColumns.XPButton
        Me.btnReplace = New DrareRen.DataGridColumns.XPButton
        Me.btnReplaceAll = New DrareRen.DataGridColumns.XPButton
        Me.btnClose = New DrareRen.DataGridColumns.XPButton
        Me.chbMatch = New System.Windows.Forms.CheckBox
        Me.chbUp = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Find what:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Replace with:"
        '
        'cbxFind
        '
        Me.cbxFind.Location = New System.Drawing.Point(92, 6)
        Me.cbxFind.Name = "cbxFind"
        Me.cbxFind.Size = New System.Drawing.Size(210, 24)
        Me.cbxFind.TabIndex = 2
        '
        'cbxReplace
        '
        Me.cbxReplace.Location = New System.Drawing.Point(92, 39)
        Me.cbxReplace.Name = "cbxReplace"
        Me.cbxReplace.Size = New System.Drawing.Size(210, 24)
        Me.cbxReplace.TabIndex = 3
        '
        'btnFind
        '
        Me.btnFind.BackColor = System.Drawing.SystemColors.Window
        Me.btnFind.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnFind.Image = Nothing
        Me.btnFind.ImageAlign = DrareRen.DataGridColumns.XPButton.ImageAligns.Left
        Me.btnFind.Location = New System.Drawing.Point(316, 5)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(100, 27)
        Me.btnFind.TabIndex = 4
        Me.btnFind.Text = "Find Next"
        '
        'btnReplace
        '
        Me.btnReplace.BackColor = System.Drawing.SystemColors.Window
        Me.btnReplace.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnReplace.Image = Nothing
        Me.btnReplace.ImageAlign = DrareRen.DataGridColumns.XPButton.ImageAligns.Right
        Me.btnReplace.Location = New System.Drawing.Point(316, 39)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(100, 27)
        Me.btnReplace.TabIndex = 5
        Me.btnReplace.Text = "Replace"
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.BackColor = System.Drawing.SystemColors.Window
        Me.btnReplaceAll.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnReplaceAll.Image = Nothing
        Me.btnReplaceAll.ImageAlign = DrareRen.DataGridColumns.XPButton.ImageAligns.Left
        Me.btnReplaceAll.Location = New System.Drawing.Point(316, 73)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Size = New System.Drawing.Size(100, 27)
        Me.btnReplaceAll.TabIndex = 6
        Me.btnReplaceAll.Text = "Replace All"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Window
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnClose.Image = Nothing
        Me.btnClose.ImageAlign = DrareRen.DataGridColumns.XPButton.ImageAligns.Left
        Me.btnClose.Location = New System.Drawing.Point(316, 107)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 27)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "Close"
        '
        'chbMatch
        '
        Me.chbMatch.Location = New System.Drawing.Point(10, 79)
        Me.chbMatch.Name = "chbMatch"
        Me.chbMatch.Size = New System.Drawing.Size(113, 20)
        Me.chbMatch.TabIndex = 9
        Me.chbMatch.Text = "Match Case"
        '
        'chbUp
        '
        Me.chbUp.Location = New System.Drawing.Point(164, 79)
        Me.chbUp.Name = "chbUp"
        Me.chbUp.Size = New System.Drawing.Size(113, 20)
        Me.chbUp.TabIndex = 10
        Me.chbUp.Text = "Search Up"
        '
        'frmFind
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(427, 141)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chbUp, Me.chbMatch, Me.btnClose, Me.btnReplaceAll, Me.btnReplace, Me.btnFind, Me.cbxReplace, Me.cbxFind, Me.Label2, Me.Label1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFind"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Find"
        Me.ResumeLayout(False)

    End Sub

End Class
