Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Prepares the local database and the user's settings before the main window opens, then runs the
''' application's message loop. Main calls the steps in a fixed order. First it makes sure the
''' database is attached to the named server instance, attaching it and creating its login and owner
''' role when it is absent. Next it exits if another copy of the process is running, decides between
''' trial and full mode from the stored license key, and loads the password, the delete default and
''' the first-use date. Finally it shows the trial notice and clears the temp folder. The steps
''' share state through the module field dateFirstUsed and shared flags on Main, and each step
''' catches and reports its own exceptions, so startup carries on after one fails.
''' </summary>
Public Module Startup
    ''' <summary>
    ''' Filled by verifyPassword and read by Main to find the end of the trial. Nothing for a Date
    ''' is DateTime.MinValue, so if no date is read, MinValue plus 31 days lies far in the past and
    ''' Main treats the trial as expired.
    ''' </summary>
    Private dateFirstUsed As Date = Nothing
#Region "Main"
    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()


        Try

            ' This must come first, because every later step connects to the FileStore catalog,
            ' and that catalog exists only once the database is attached.
            Startup.checkDBAttached()
            Startup.oneInstanceTest()
            ' This sets Main.trialVersion, which the branch below reads, so it has to run before
            ' that branch.
            Startup.checkTrialVersion()
            Application.EnableVisualStyles()
            If FileStoreDB.Main.trialVersion = True Then
                ' The stored procedure runs before verifyPassword reads the dateFirstUsed column,
                ' so anything the procedure writes is visible to that read.
                Startup.checkDateFirstUsed()
                ' Besides the possible password prompt, this fills dateFirstUsed, which the
                ' end-of-trial calculation below depends on.
                Startup.verifyPassword()
                Dim trialBox As TrialMessageBox = New TrialMessageBox()
                Dim dateNow As DateTime = DateTime.Now
                ' The TimeSpan arguments are days, hours, minutes and seconds, so the trial lasts
                ' 31 whole days: first use on day 0 at 09:00 ends on day 31 at 09:00, and any
                ' later start marks the trial expired.
                Dim duration As TimeSpan = New TimeSpan(31, 0, 0, 0)

                Dim dateTrialEnds As DateTime = dateFirstUsed.Add(duration)
                ' This only ever sets the flag to True; nothing here resets it, so a True value
                ' set elsewhere stays.
                If dateNow > dateTrialEnds Then FileStoreDB.Main.trialExpired = True
                If FileStoreDB.Main.trialExpired = False Then
                    trialBox.setMessageText = "This is the trial version of FileStoreDB. " & _
                                                    "It has the same functionality as the full version except that " & _
                                                    "some of the features will become locked after the trial period of 30 days. " & _
                                                    "To unlock those features and convert FileStoreDB to the full version, " & _
                                                    "click on the Purchase button. After purchasing FileStoreDB an unlock code will be emailed to you."
                Else
                    trialBox.setMessageText = "The trial period for FileStoreDB has ended. " & _
                                                    "Some of the features of FileStoreDB are now disabled. " & _
                                                    "To continue using FileStoreDB with all of its features enabled, " & _
                                                    "you must purchase FileStoreDB by clicking on the Purchase button."
                End If

                ' Show is not modal, so startup continues at once and the notice stays open beside
                ' the main window.
                trialBox.Show()
            Else
                ' The full version still loads the password and settings but skips the first-use
                ' date step.
                Startup.verifyPassword()
            End If

            ' The temp folder is emptied or created before the main form runs, so it starts each
            ' session with no leftover files at its top level.
            maintenanceTempDir()
            ' Run blocks until the main form closes and then returns, which ends Main.
            Application.Run(New FileStoreDB.Main())

        Catch ex As Exception
            ' Only exceptions that escape the steps land here; the main form is then never run, so
            ' the application ends after this box.
            MsgBox("Main " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
              MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
        End Try

    End Sub

#End Region

#Region "create DB Login"
    ''' <summary>
    ''' Creates a server login named FileStore when master has none, and then hands it to
    ''' grantdbAccess for database access. Two connections are used because a SqlConnection cannot
    ''' run a second command while a data reader is open on it.
    ''' </summary>
    Private Sub createDBLogin()
        Dim querySqlCommand As SqlCommand
        Dim addLoginSqlCommand As SqlCommand
        Dim sqlText As String
        Dim connectionString As String
        Dim reader As SqlDataReader

        connectionString = "Initial Catalog=master;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
        Dim initialConnection As New SqlConnection(connectionString)
        Dim addLoginConnection As New SqlConnection(connectionString)

        querySqlCommand = New SqlCommand()
        addLoginSqlCommand = New SqlCommand()

        Try
            initialConnection.Open()
            With querySqlCommand
                ' The default CommandTimeout is 30 seconds, so the product is 18000 seconds.
                .CommandTimeout = .CommandTimeout * 600
            End With
            querySqlCommand.Connection = initialConnection
            sqlText = "SELECT name FROM master.dbo.syslogins WHERE name = 'FileStore'"
            querySqlCommand.CommandText = sqlText
            reader = querySqlCommand.ExecuteReader()
            ' No rows means no login named FileStore exists. An existing login is left untouched,
            ' so repeated runs create no duplicate.
            If reader.HasRows = False Then
                ' Chr(39) is a single quote, and the pair wraps the password as a string literal
                ' in the statement.
                sqlText = "sp_addlogin @loginame =FileStore, @passwd =" & Chr(39) & "YOUR_DB_PASSWORD" & Chr(39)

                addLoginSqlCommand.Connection = addLoginConnection
                addLoginConnection.Open()
                With addLoginSqlCommand
                    .CommandTimeout = .CommandTimeout * 600
                End With
                addLoginSqlCommand.CommandText = sqlText
                addLoginSqlCommand.ExecuteScalar()
                ' This is reached only when the login was just created, and grantdbAccess opens
                ' its own connections.
                Startup.grantdbAccess()
            End If
            reader.Close()


        Catch ex As Exception
            MsgBox("createDBLogin " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            With querySqlCommand
                .Dispose()
            End With
            With addLoginSqlCommand
                .Dispose()
            End With
            If initialConnection.State = ConnectionState.Open Then
                initialConnection.Close()
                initialConnection.Dispose()
            End If
            If addLoginConnection.State = ConnectionState.Open Then
                addLoginConnection.Close()
                addLoginConnection.Dispose()
            End If

        End Try

    End Sub

#End Region

#Region "Check DB Attached"
    ''' <summary>
    ''' Lists the databases on the instance through sp_databases and scans the first column for
    ''' FileStore. When the name is absent, it attaches the database files and then creates the
    ''' login.
    ''' </summary>
    Private Sub checkDBAttached()
        Dim querySqlCommand As SqlCommand
        Dim connectionString As String
        Dim dataReader As SqlDataReader
        Dim FileStoreDBAttached As Boolean

        connectionString = "Initial Catalog=master;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
        Dim initialConnection As New SqlConnection(connectionString)

        Try
            initialConnection.Open()
            querySqlCommand = New SqlCommand("  exec sp_databases", initialConnection)

            With querySqlCommand
                .CommandTimeout = .CommandTimeout * 600
            End With

            querySqlCommand.Connection = initialConnection
            dataReader = querySqlCommand.ExecuteReader
            FileStoreDBAttached = False
            While dataReader.Read
                ' This pumps pending window messages once per row read.
                Application.DoEvents()
                ' Both sides are upper-cased, so any casing of the name, such as filestore, counts
                ' as a match.
                If dataReader(0).ToString.ToUpper = "FILESTORE".ToUpper Then

                    FileStoreDBAttached = True
                End If


            End While

            dataReader.Close()
            ' The attach must come before the login step, because grantdbAccess switches into the
            ' FileStore database, which must already exist.
            If FileStoreDBAttached = False Then
                Startup.attachDB()
                Startup.createDBLogin()
            End If

        Catch ex As Exception
            MsgBox("checkDBAttached " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            If Not querySqlCommand Is Nothing Then
                With querySqlCommand
                    .Dispose()
                End With
            End If
            If initialConnection.State = ConnectionState.Open Then
                initialConnection.Close()
                initialConnection.Dispose()
            End If

        End Try

    End Sub
#End Region

#Region "dbAccess"

    ''' <summary>
    ''' Inside the FileStore database, maps the FileStore login to a database user and adds that
    ''' user to the db_owner role, which carries full rights in that database. Both commands run
    ''' over userConnection.
    ''' </summary>
    Private Sub grantdbAccess()
        Dim userSqlCommand As SqlCommand
        Dim sqlText As String
        Dim connectionString As String
        Dim ownerSqlCommand As SqlCommand

        connectionString = "Initial Catalog=master;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
        Dim userConnection As New SqlConnection(connectionString)
        Dim ownerConnection As New SqlConnection(connectionString)

        Try
            ' The sp_databases text is replaced before anything runs; the constructor is used here
            ' only to bind the connection.
            userSqlCommand = New SqlCommand("  exec sp_databases", userConnection)
            userConnection.Open()

            With userSqlCommand
                .CommandTimeout = .CommandTimeout * 600
            End With

            userSqlCommand.Connection = userConnection

            ' USE changes the database for the rest of this connection's life, so the following
            ' sp_grantdbaccess runs in FileStore rather than in master.
            sqlText = "Use FileStore"
            userSqlCommand.CommandText = sqlText
            userSqlCommand.ExecuteScalar()

            sqlText = "sp_grantdbaccess 'FileStore'"
            userSqlCommand.CommandText = sqlText
            userSqlCommand.ExecuteScalar()

            ' The same userConnection is passed again, so this command also runs in the FileStore
            ' database.
            ownerSqlCommand = New SqlCommand("  exec sp_databases", userConnection)
            ownerConnection.Open()

            With ownerSqlCommand
                .CommandTimeout = .CommandTimeout * 600
            End With
            ownerSqlCommand.Connection = userConnection
            ownerSqlCommand.CommandText = "Use FileStore"
            ownerSqlCommand.ExecuteScalar()

            ' db_owner is the fixed role that may perform any action in the database.
            sqlText = "sp_addrolemember 'db_owner','FileStore'"
            ownerSqlCommand.CommandText = sqlText
            ownerSqlCommand.ExecuteScalar()

        Catch ex As Exception
            MsgBox("grantdbAccess " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            If Not userSqlCommand Is Nothing Then
                With userSqlCommand
                    .Dispose()
                End With
            End If
            If Not ownerSqlCommand Is Nothing Then
                With ownerSqlCommand
                    .Dispose()
                End With
            End If

            If userConnection.State = ConnectionState.Open Then
                userConnection.Close()
                userConnection.Dispose()
            End If

            ' ownerConnection is opened above, so it is closed here if still open.
            If ownerConnection.State = ConnectionState.Open Then
                ownerConnection.Close()
                ownerConnection.Dispose()
            End If

        End Try

    End Sub

#End Region

#Region "Attach DB"
    ''' <summary>
    ''' Attaches the FileStore_Data.MDF and FileStore_Log.LDF files from the application folder to
    ''' the instance under the name FileStore. If a file is missing, the error is shown and
    ''' checkDBAttached still goes on to createDBLogin.
    ''' </summary>
    Private Sub attachDB()
        Dim attachSqlCommand As SqlCommand
        Dim sqlText As String
        Dim connectionString As String


        connectionString = "Initial Catalog=master;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
        Dim initialConnection As New SqlConnection(connectionString)

        Try
            attachSqlCommand = New SqlCommand("  exec sp_databases", initialConnection)
            initialConnection.Open()

            With attachSqlCommand
                .CommandTimeout = .CommandTimeout * 600
            End With

            attachSqlCommand.Connection = initialConnection

            sqlText = "Use Master"
            attachSqlCommand.CommandText = sqlText
            attachSqlCommand.ExecuteScalar()

            ' The file paths go in as parameters, so quotes or spaces in the startup path cannot
            ' break the statement.
            sqlText = " sp_attach_db  'FileStore', @dataFile, @logFile"
            attachSqlCommand.CommandText = sqlText
            attachSqlCommand.Parameters.AddWithValue("@dataFile", Application.StartupPath & "\FileStore_Data.MDF")
            attachSqlCommand.Parameters.AddWithValue("@logFile", Application.StartupPath & "\FileStore_Log.LDF")
            attachSqlCommand.ExecuteScalar()

        Catch ex As Exception
            MsgBox("attachDB " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            If Not attachSqlCommand Is Nothing Then
                With attachSqlCommand
                    .Dispose()
                End With
            End If
            If initialConnection.State = ConnectionState.Open Then
                initialConnection.Close()
                initialConnection.Dispose()
            End If

        End Try

    End Sub

#End Region

#Region "One Instance Test"
    ''' <summary>
    ''' Counts running processes that share this executable's file name, and that count includes
    ''' this process. Matching is by name only, so any other program with the same file name also
    ''' counts.
    ''' </summary>
    Private Sub oneInstanceTest()

        Try
            ' ModuleName includes the extension, but GetProcessesByName expects the name without
            ' it, hence the stripping below.
            Dim module_name As String = Process.GetCurrentProcess().MainModule.ModuleName

            Dim process_name As String = _
                System.IO.Path.GetFileNameWithoutExtension(module_name)

            ' Check for other processes with the same name.
            Dim processes() As Process = _
                Process.GetProcessesByName(process_name)

            ' See if there is more than one process. Main runs no message loop yet, which
            ' Application.Exit would end, so this process itself ends.
            If processes.Length > 1 Then
                Environment.Exit(0)
            End If

        Catch ex As Exception
            MsgBox("oneInstanceTest " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally

        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Runs the parameterless dateFirstUsed stored procedure in the FileStore database, signed in
    ''' as the FileStore login, and reads no result from it.
    ''' </summary>
    Private Sub checkDateFirstUsed()
        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Try

            connection.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
            connection.Open()

            command.Connection = connection

            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "dateFirstUsed"
            command.ExecuteNonQuery()


        Catch ex As Exception
            MsgBox("checkDateFirstUsed " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            With command
                .Dispose()
            End With

            If connection.State = ConnectionState.Open Then
                connection.Close()
                connection.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Reads the settings row whose userName is 'Primary ' as written. If a non-blank password is
    ''' stored, the row is handed to PasswordDialog together with its hint, and after that the
    ''' delete default and first-use date are copied into shared state.
    ''' </summary>
    Private Sub verifyPassword()
        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Dim dataReader As SqlDataReader

        Try

            connection.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
            connection.Open()

            command.Connection = connection

            command.CommandType = CommandType.Text
            command.CommandText = "Select Password, defaultDeleteFiles, dateFirstUsed, passwordHint from UserSettings WHERE userName = 'Primary '"
            ' SingleRow means only the first matching row is ever read.
            dataReader = command.ExecuteReader(CommandBehavior.SingleRow)

            ' The return value of Read is ignored, and HasRows decides below whether any column is
            ' touched.
            dataReader.Read()

            If dataReader.HasRows Then

                If Not IsDBNull(dataReader(0)) Then
                    ' A null or blank password means none is set, so no dialog appears.
                    If Not Trim(dataReader(0)) = "" Then
                        Dim passwordDlg As PasswordDialog = New PasswordDialog()
                        passwordDlg.Password = dataReader(0)
                        If Not IsDBNull(dataReader(3)) Then
                            passwordDlg.Hint = dataReader(3)
                        End If

                        ' ShowDialog blocks until the dialog closes, so the remaining columns are
                        ' read only after the user has dealt with it.
                        passwordDlg.ShowDialog()
                    End If
                End If

                If Not IsDBNull(dataReader(1)) Then
                    ' When the column is null, Main.deleteByDefault keeps whatever value it
                    ' already had.
                    FileStoreDB.Main.deleteByDefault = dataReader(1)
                End If

                If Not IsDBNull(dataReader(2)) Then
                    ' When the column is null, the field keeps its default, which Main counts as
                    ' an expired trial.
                    dateFirstUsed = dataReader(2)
                End If

            End If


        Catch ex As Exception
            MsgBox("verifyPassword " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            With command
                .Dispose()
            End With

            If Not dataReader Is Nothing AndAlso Not dataReader.IsClosed Then
                dataReader.Close()
            End If

            If connection.State = ConnectionState.Open Then
                connection.Close()
                connection.Dispose()
            End If

        End Try


    End Sub


    ''' <summary>
    ''' Deletes every file at the top level of the temp folder under the application folder, or
    ''' creates that folder if it does not exist. Subfolders and their contents are not listed by
    ''' GetFiles. A file that fails to delete raises an exception that ends the loop, leaving the
    ''' remaining files in place.
    ''' </summary>
    Private Sub maintenanceTempDir()

        Try

            Dim dirinfo As DirectoryInfo
            Dim fileName As String
            dirinfo = New DirectoryInfo(Application.StartupPath & "\temp\")
            If dirinfo.Exists Then
                For Each fileName In Directory.GetFiles(Application.StartupPath & "\temp\")
                    File.Delete(fileName)
                Next
            Else
                Dim tempDirinfo As DirectoryInfo
                tempDirinfo = New DirectoryInfo(Application.StartupPath & "\temp")
                tempDirinfo.Create()
            End If

        Catch ex As Exception
            MsgBox("maintenanceTempDir " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
        End Try


    End Sub


    Private Sub checkTrialVersion()

        ' The flag starts as True, so a missing row, a null or blank key, or a failed query all
        ' leave the program in trial mode.
        FileStoreDB.Main.trialVersion = True
        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Dim dataReader As SqlDataReader

        Try

            connection.ConnectionString = "Integrated security=false;Persist Security Info=False;Initial Catalog=FileStore;User ID=FileStore;password=YOUR_DB_PASSWORD;server=" & FileStoreDB.Main.ComputerName & "\FileStore"
            connection.Open()

            command.Connection = connection

            command.CommandType = CommandType.Text
            command.CommandText = "Select licenseKey from UserSettings WHERE userName = 'Primary '"
            dataReader = command.ExecuteReader(CommandBehavior.SingleRow)

            dataReader.Read()

            If dataReader.HasRows Then

                If Not IsDBNull(dataReader(0)) Then
                    ' Only the presence of a non-blank key is tested here; the key's content is
                    ' not examined.
                    If Not Trim(dataReader(0)) = "" Then
                        FileStoreDB.Main.trialVersion = False

                    End If
                End If

            End If


        Catch ex As Exception
            MsgBox("checkTrialVersion " & ex.Message.ToString, MsgBoxStyle.OkOnly + _
                  MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, Nothing)

        Finally
            With command
                .Dispose()
            End With

            If Not dataReader Is Nothing AndAlso Not dataReader.IsClosed Then
                dataReader.Close()
            End If

            If connection.State = ConnectionState.Open Then
                connection.Close()
                connection.Dispose()
            End If

        End Try
    End Sub


End Module
