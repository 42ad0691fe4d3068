Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' Shows the trial notice whose text Main sets through setMessageText. The user can close it, open
''' the purchase page through BuyURL, or open PropertiesWindow on tab index 2, after which the box
''' closes itself.
''' </summary>
Public Class TrialMessageBox
    Inherits System.Windows.Forms.Form

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Me.Close()

    End Sub

    Private Sub PurchaseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseButton.Click
        Dim buyLink As BuyURL = New BuyURL()

        buyLink.OpenBuyUrl()

    End Sub

    Private messageText As String
    Public Property setMessageText() As String

        Get
            Return messageText
        End Get

        Set(ByVal Value As String)
            messageText = Value
            ' The label is updated as soon as the property is set, so the caller can set the text
            ' before calling Show.
            Me.Message1.Text = messageText
        End Set

    End Property

    Private Sub TrialMessageBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TrialMessageBox_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Disposing on Closing means a closed instance cannot be shown again, and each notice
        ' needs a new form.
        Me.Dispose()


    End Sub


    Private Sub UnlockButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnlockButton.Click
        Dim propertiesForm As PropertiesWindow = New PropertiesWindow()
        propertiesForm.selectedTab = 2
        ' Show is modeless, so this box closes straight after the properties window appears.
        propertiesForm.Show()
        Me.Close()
    End Sub
End Class
