<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class TrialMessageBox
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
    Friend WithEvents UnlockButton As System.Windows.Forms.Button
    Friend WithEvents PurchaseButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Message1 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TrialMessageBox))
        Me.Message1 = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.PurchaseButton = New System.Windows.Forms.Button()
        Me.UnlockButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Message1
        '
        Me.Message1.Location = New System.Drawing.Point(24, 16)
        Me.Message1.Name = "Message1"
        Me.Message1.Size = New System.Drawing.Size(520, 56)
        Me.Message1.TabIndex = 0
        Me.Message1.Text = "This is the trial version of FileStoreDB. It has the same functionality as the fu" & _
            "ll version except that some of the features will become locked after the trial p" & _
            "eriod of 30 days. To unlock those features and convert FileStoreDB to the full v" & _
            "ersion, click on the Purchase button. After purchasing FileStoreDB an unlock cod" & _
            "e will be emailed to you."
        '
        'OKButton
        '
        Me.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OKButton.Location = New System.Drawing.Point(162, 81)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(64, 32)
        Me.OKButton.TabIndex = 1
        Me.OKButton.Text = "OK"
        '
        'PurchaseButton
        '
        Me.PurchaseButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.PurchaseButton.Location = New System.Drawing.Point(252, 81)
        Me.PurchaseButton.Name = "PurchaseButton"
        Me.PurchaseButton.Size = New System.Drawing.Size(64, 32)
        Me.PurchaseButton.TabIndex = 2
        Me.PurchaseButton.Text = "Purchase"
        '
        'UnlockButton
        '
        Me.UnlockButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UnlockButton.Location = New System.Drawing.Point(342, 81)
        Me.UnlockButton.Name = "UnlockButton"
        Me.UnlockButton.Size = New System.Drawing.Size(72, 32)
        Me.UnlockButton.TabIndex = 3
        Me.UnlockButton.Text = "Enter Unlock Code"
        '
        'TrialMessageBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(576, 118)
        Me.Controls.Add(Me.UnlockButton)
        Me.Controls.Add(Me.PurchaseButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.Message1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TrialMessageBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trial Version of FileStoreDB"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
