Public Class PasswordDialog

    Dim PasswordText As String
    Dim HintText As String

    Private Sub PasswordDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Focus()
        ' Pressing Enter in the box runs the same check as the button.
        Me.AcceptButton = EnterButton
    End Sub

    Public Property Password() As String
        Get
            Return Me.PasswordText
        End Get
        Set(ByVal Value As String)
            Me.PasswordText = Value
        End Set
    End Property

    Public Property Hint() As String
        Get
            Return Me.HintText
        End Get
        Set(ByVal Value As String)
            Me.HintText = Value
            Me.Label2.Text = "Hint: " & Value
        End Set
    End Property

    Private Sub EnterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnterButton.Click
        ' Only the typed text is trimmed; the stored password is compared as is. With no control
        ' box, a match or Exit are the only ways out.
        If Trim(TextBox1.Text) = PasswordText Then
            Me.Close()
        Else
            MsgBox("The Password is incorrect.", MsgBoxStyle.Exclamation)
        End If

    End Sub

    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        Application.Exit()

    End Sub

    Private Sub PasswordDialog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.Dispose()
    End Sub
End Class
