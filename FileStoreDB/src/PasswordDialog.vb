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

    ''' <summary>
    ''' The form a password is stored in: Base64 of a 12-byte salt, random unless one is given,
    ''' followed by 24 bytes of PBKDF2 over the password and that salt; 48 characters in all.
    ''' </summary>
    Public Shared Function HashPassword(ByVal password As String, Optional ByVal salt() As Byte = Nothing) As String
        If salt Is Nothing Then
            salt = New Byte(11) {}
            Security.Cryptography.RandomNumberGenerator.Create().GetBytes(salt)
        End If
        Dim stored(35) As Byte
        salt.CopyTo(stored, 0)
        Using pbkdf2 As New Security.Cryptography.Rfc2898DeriveBytes(password, salt, 10000)
            pbkdf2.GetBytes(24).CopyTo(stored, 12)
        End Using
        Return Convert.ToBase64String(stored)
    End Function

    ''' <summary>
    ''' Whether typed is the stored password: stored as HashPassword makes it, or in plain text as
    ''' saved before passwords were hashed.
    ''' </summary>
    Public Shared Function IsPassword(ByVal typed As String, ByVal stored As String) As Boolean
        Dim bytes() As Byte = Nothing
        Try
            bytes = Convert.FromBase64String(stored)
        Catch ex As FormatException
        End Try
        If bytes Is Nothing OrElse bytes.Length <> 36 Then Return typed = stored
        Array.Resize(bytes, 12)
        Return HashPassword(typed, bytes) = stored
    End Function

    Private Sub EnterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnterButton.Click
        ' Only the typed text is trimmed. With no control box, a match or Exit are the only ways
        ' out.
        If IsPassword(Trim(TextBox1.Text), PasswordText) Then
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
