Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' The SQL Server stand-in on a fresh data folder, with FileStore_Data.MDF made anew in the
''' program's folder, for one test class.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private ReadOnly server As Process
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "filestore-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "stubs", "sqlserver.py"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim script As String = Path.Combine(root, "stubs", "sqlserver.py")
        Dim schema As String = Path.Combine(root, "FileStoreDB", "src", "FileStore.sql")
        Python(String.Format("""{0}"" --create ""{1}"" ""{2}""", script, Path.Combine(Application.StartupPath, "FileStore_Data.MDF"), schema)).WaitForExit()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        server = Python(String.Format("""{0}"" --data ""{1}"" --port {2}", script, DataFolder, port))
        server.StandardOutput.ReadLine() ' "serving ..." once it listens
    End Sub

    Private Shared Function Python(ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo("python3", arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' A connection as the program's login FileStore makes it.
    ''' </summary>
    Public Shared Function Connect(Optional ByVal password As String = "YOUR_DB_PASSWORD") As SqlConnection
        Dim connection As New SqlConnection("Initial Catalog=FileStore;User ID=FileStore;password=" & password & ";server=" & FileStoreDB.Main.ComputerName & "\FileStore")
        connection.Open()
        Return connection
    End Function

    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using connection As SqlConnection = Connect(), command As New SqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return command.ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        server.Kill()
        server.WaitForExit()
        Directory.Delete(DataFolder, True)
    End Sub

End Class

''' <summary>
''' Answers the modal dialogs the program opens while a test runs, so no test waits on one:
''' Answer may take a dialog; a message box it leaves is closed and its text kept in Messages.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable

    Private WithEvents timer As New Timer()
    Public ReadOnly Messages As New List(Of String)
    Public Answer As Func(Of Form, Boolean)

    Public Sub New()
        timer.Interval = 100
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not dialog.Visible Then Continue For
            If Answer IsNot Nothing AndAlso Answer(dialog) Then Continue For
            If dialog.GetType().Name = "MessageBoxForm" Then
                Dim text As Reflection.FieldInfo = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Messages.Add(If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog))))
                dialog.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pumps the program's messages until done is true or 30 seconds pass.
    ''' </summary>
    Public Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class
