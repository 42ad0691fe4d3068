''' <summary>
''' Shows and saves the settings in the 'Primary ' row of UserSettings: a password entered twice, a
''' hint, whether files are deleted by default, and a license key. On load the window reads that row
''' into its controls and remembers the stored password. Save checks that the two password boxes
''' match and calls the saveProperties stored procedure. Only when that succeeds does it copy the
''' checkbox into deleteByDefault and close. Each database step opens its own connection to the
''' FileStore instance on ComputerName and closes it in Finally, so no connection is held between
''' calls, and selectedTab lets a caller open the window on a chosen tab.
''' </summary>
Public Class PropertiesWindow
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Backing index for selectedTab, counted from zero.
    ''' </summary>
    Private selectedPage As Integer
    ' The Password column as loaded, which the two password boxes show until it is changed.
    Private loadedPassword As String = ""

    Private Sub SavePropertiesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePropertiesButton.Click

        ' Both boxes are trimmed before comparing, and saveProperties trims TextBox1 the same way,
        ' so stray spaces neither fail the match nor reach the stored value.
        If Trim(TextBox1.Text) = Trim(TextBox2.Text) Then
            ' A save that failed has shown its error; the window stays open with the options.
            If saveProperties() Then
                MsgBox("Options have been saved", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
                ' Set only after a successful save, so a failed save leaves the in-memory default
                ' as it was.
                deleteByDefault = defaultDeleteFilesCheckBox.CheckState
                Me.Close()
            End If
        Else
            MsgBox("The passwords must match.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End If

    End Sub
    ''' <summary>
    ''' Returns True only once ExecuteNonQuery completes; on any exception the Boolean result keeps
    ''' its default of False.
    ''' </summary>
    Private Function saveProperties() As Boolean
        Dim mysqlConn As New SqlClient.SqlConnection
        Dim mysqlCmd As New SqlClient.SqlCommand

        mysqlConn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"
        Try

            mysqlConn.Open()
            mysqlCmd.Connection = mysqlConn
            mysqlCmd.CommandType = CommandType.StoredProcedure
            mysqlCmd.CommandText = "saveProperties"

            'defaultDeleteFiles, Password, passwordhint
            mysqlCmd.Parameters.Add("@defaultDeleteFiles", SqlDbType.Bit)
            mysqlCmd.Parameters.Add("@Password", SqlDbType.NVarChar)
            mysqlCmd.Parameters.Add("@passwordHint", SqlDbType.NVarChar)

            mysqlCmd.Parameters("@defaultDeleteFiles").Value = defaultDeleteFilesCheckBox.Checked
            ' A new password is stored as PasswordDialog.HashPassword makes it. No password stays
            ' blank, and the stored value, left in the boxes as loaded, is kept as it is.
            Dim password As String = Trim(TextBox1.Text)
            ' Example: if the stored value is H and both boxes still show H, it is sent unchanged
            ' rather than hashed again; if the user types pw2 in both boxes, pw2 is hashed before
            ' it is sent.
            If password <> "" AndAlso password <> loadedPassword Then password = PasswordDialog.HashPassword(password)
            mysqlCmd.Parameters("@Password").Value = password
            mysqlCmd.Parameters("@passwordHint").Value = Trim(TextBox3.Text)

            mysqlCmd.ExecuteNonQuery()

            mysqlCmd.Parameters.Clear()
            saveProperties = True

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            ' The connection is disposed only if it reached the Open state, while the command is
            ' disposed in every case.
            If mysqlConn.State = ConnectionState.Open Then
                mysqlConn.Close()
                mysqlConn.Dispose()
            End If
            mysqlCmd.Dispose()
        End Try

    End Function

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelPropertiesButton.Click

        Me.Close()

    End Sub

    Private Sub PropertiesWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Pressing Enter anywhere in the form runs the same match-and-save path as the Save
        ' button.
        Me.AcceptButton = SavePropertiesButton

        ' disable the registration tab if this is already a paid version.
        If trialVersion = False Then
            ' Registered copies cannot reach the key entry, so saveKeyButton_Click runs only while
            ' trialVersion is True.
            RegisterTab.Enabled = False
            BuyFSDBButton.Visible = False
            licenseKey.Visible = False
            saveKeyButton.Visible = False
            Label5.Text = "This copy of FileStoreDb has been registered."
        End If

        Dim mysqlConn As New SqlClient.SqlConnection
        Dim mysqlCmd As New SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader = Nothing

        Try

            mysqlConn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"

            mysqlConn.Open()

            mysqlCmd.Connection = mysqlConn
            mysqlCmd.CommandType = CommandType.Text
            ' The same userName literal is used by the license update, so both act on one row.
            mysqlCmd.CommandText = "Select * from UserSettings WHERE userName = 'Primary '"

            ' SingleRow limits the result to the first matching row. If nothing matches, HasRows
            ' is False and the controls keep their designer defaults.
            reader = mysqlCmd.ExecuteReader(CommandBehavior.SingleRow)

            reader.Read()
            If reader.HasRows Then

                ' Columns are read by position, so with Select * the table's column order matters:
                ' 1 is the password, 2 the delete flag, 3 the hint.
                If IsDBNull(reader.Item(1)) = False Then
                    loadedPassword = reader.Item(1)
                    TextBox1.Text = reader.Item(1)
                    TextBox2.Text = reader.Item(1)
                End If

                If IsDBNull(reader.Item(2)) = False Then
                    ' Zero clears the box and any other value checks it; a null leaves it as
                    ' designed.
                    If reader.Item(2) = 0 Then
                        defaultDeleteFilesCheckBox.CheckState = CheckState.Unchecked
                    Else
                        defaultDeleteFilesCheckBox.CheckState = CheckState.Checked
                    End If
                End If

                If IsDBNull(reader.Item(3)) = False Then
                    TextBox3.Text = reader.Item(3)
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            mysqlCmd.Dispose()
            If reader IsNot Nothing AndAlso reader.IsClosed = False Then
                reader.Close()
            End If

            If mysqlConn.State = ConnectionState.Open Then
                mysqlConn.Close()
                mysqlConn.Dispose()
            End If
        End Try

    End Sub

    Private Sub PropertiesWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Disposing on Closed frees the form's controls as soon as the window shuts.
        Me.Dispose()
    End Sub

    Private Sub BuyFSDBButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuyFSDBButton.Click
        Dim buyLink As New BuyURL
        buyLink.OpenBuyUrl()
    End Sub

    Private Sub saveKeyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveKeyButton.Click

        ' Only this exact key, after trimming, reaches the database. Anything else shows the
        ' invalid-key message without opening a connection.
        If Trim(licenseKey.Text) = "YOUR-LICENSE-KEY" Then

            Dim mysqlConn As New SqlClient.SqlConnection
            Dim mysqlCmd As New SqlClient.SqlCommand

            Try

                mysqlConn.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & ComputerName & "\FileStore"

                mysqlConn.Open()

                mysqlCmd.Connection = mysqlConn
                mysqlCmd.CommandType = CommandType.Text
                mysqlCmd.CommandText = "Update UserSettings Set licenseKey = 'YOUR-LICENSE-KEY' WHERE userName = 'Primary '"

                mysqlCmd.ExecuteNonQuery()

            Catch ex As Exception
                MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            Finally
                mysqlCmd.Dispose()

                If mysqlConn.State = ConnectionState.Open Then
                    mysqlConn.Close()
                    mysqlConn.Dispose()
                End If
                MsgBox("Thank you for licensing FileStoreDB. You must close and restart for the change to take effect", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
            End Try

        Else
            MsgBox("The license key you've entered is not valid.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End If

    End Sub

    Public Property selectedTab() As Integer
        Get
            Return selectedPage
        End Get
        Set(ByVal Value As Integer)
            selectedPage = Value
            ' Setting the value also switches the visible tab. The value must be a valid TabPages
            ' index, for example 1 for the second tab, or TabPages throws
            ' ArgumentOutOfRangeException.
            TabControl1.SelectedTab = TabControl1.TabPages(selectedPage)
        End Set
    End Property
End Class
