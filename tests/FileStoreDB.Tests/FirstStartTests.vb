''' <summary>
''' The program's first start on a fresh server.
''' </summary>
Public Class FirstStartTests
    Implements IClassFixture(Of StandIn)

    <Fact>
    Public Sub FirstStartAttachesFileStoreAndMakesItsLogin()
        Using answerer As New DialogAnswerer()
            Dim master As New SqlClient.SqlCommand("SELECT name FROM master.dbo.syslogins WHERE name = 'FileStore'", New SqlClient.SqlConnection("Initial Catalog=master;server=" & FileStoreDB.Main.ComputerName & "\FileStore"))
            master.Connection.Open()
            ' ExecuteScalar gives Nothing when no row matches, so the FileStore login must not
            ' exist before startup.
            Assert.Null(master.ExecuteScalar())
            ' Runs the program's checkDBAttached with no arguments and ignores its result.
            Startup(Of Object)("checkDBAttached")
            ' Any message box the answerer closed during startup would have its text in Messages.
            Assert.Empty(answerer.Messages)
            Assert.Equal("FileStore", master.ExecuteScalar())
            master.Connection.Close()
            ' The expected name ends in a space, and Assert.Equal compares exactly.
            Assert.Equal("Primary ", StandIn.Scalar("Select userName from UserSettings WHERE userName = 'Primary'"))
        End Using
    End Sub

    ''' <summary>
    ''' Finds FileStoreDB.Startup in the program's assembly, invokes its static method of that name
    ''' with no arguments, public or not, and casts the result to T.
    ''' </summary>
    Friend Shared Function Startup(Of T)(ByVal name As String) As T
        Return CType(GetType(FileStoreDB.Main).Assembly.GetType("FileStoreDB.Startup").GetMethod(name, Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(Nothing, Nothing), T)
    End Function

End Class
