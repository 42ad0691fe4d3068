''' <summary>
''' Handles the buttons of an about dialog: OK closes the form, the visit and email buttons pass a
''' web address and a mailto address to the shell, and the Closed handler disposes the form.
''' </summary>
Public Class AboutFileStore

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub VisitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisitButton.Click
        Process.Start("www.jalvivo.com")
    End Sub

    Private Sub AboutFileStore_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Me.Dispose()
    End Sub


    Private Sub EmailButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailButton.Click

        Dim myProcess As System.Diagnostics.Process = _
            New System.Diagnostics.Process()

        myProcess.StartInfo.FileName = "mailto:techsupport@jalvivo.com"
        ' The shell resolves the mailto address to the default mail handler; without shell execute
        ' it would be looked up as an executable file.
        myProcess.StartInfo.UseShellExecute = True
        myProcess.StartInfo.RedirectStandardOutput = False
        myProcess.Start()


    End Sub
End Class
