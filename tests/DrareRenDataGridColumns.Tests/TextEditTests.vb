''' <summary>
''' TextEdit in a form, taking a key as the window gets it.
''' </summary>
Public Class TextEditTests

    <Fact>
    Public Sub KeyReachesTheKeyEvents()
        Using form As New Form(), box As New DrareRen.DataGridColumns.TextEdit()
            form.Controls.Add(box)
            form.Show()
            Application.DoEvents()
            Dim pressed As New List(Of Keys)
            AddHandler box.KeyDown, Sub(sender, e) pressed.Add(e.KeyCode)
            ' &H100 is WM_KEYDOWN, and its wParam carries the key code, 65 for Keys.A.
            Dim keyDown As Message = Message.Create(box.Handle, &H100, New IntPtr(Keys.A), IntPtr.Zero)
            ' WndProc is called through Control's protected method, so the message passes through
            ' TextEdit's own handling as a window message would.
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, New Object() {keyDown})
            Assert.Equal(Keys.A, pressed.Single())
            Assert.Equal(CInt(Keys.A), box.PreProcessKey)
        End Using
    End Sub

End Class
