Imports System.Diagnostics
Imports System.Reflection

' xunit would run the classes side by side; they share the database, the working directory and
' the services folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a run folder laid out by stubs/runfolder.sh, the WebLink database, and
''' the programs' own entry points.
''' </summary>
Module Common

    Public ReadOnly RepoRoot As String = FindRepoRoot()
    Public Const WEBLINK_DATABASE As String = "User=SYSDBA;Password=masterkey;DataSource=localhost;Dialect=3;Database=C:\DorroTo\WebLink\System.3\_WEBLINK.FDB"
    Public Const SERVICE_LOCK As String = "/tmp/mono-services/svc_EmailCSV"

    Private Function FindRepoRoot() As String
        Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(folder.FullName, "stubs"))
            folder = folder.Parent
        Loop
        Return folder.FullName
    End Function

    ''' <summary>
    ''' Lays out a new run folder and makes it the working directory, with stubs/ (sc) on PATH.
    ''' </summary>
    Function NewRunFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "addin-run-" & Guid.NewGuid().ToString("N"))
        RunCommand("bash", "stubs/runfolder.sh " & folder, RepoRoot)
        Directory.SetCurrentDirectory(folder)
        Dim stubs As String = Path.Combine(RepoRoot, "stubs")
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(stubs) Then
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Return folder
    End Function

    Sub DeleteRunFolder(ByVal folder As String)
        Directory.SetCurrentDirectory(RepoRoot)
        Directory.Delete(folder, True)
    End Sub

    Function StartCommand(ByVal fileName As String, ByVal arguments As String, ByVal folder As String) As Process
        Dim info As New ProcessStartInfo(fileName, arguments)
        info.UseShellExecute = False
        info.WorkingDirectory = folder
        ' The test run's own MSBuild settings would steer the builds in runfolder.sh.
        For Each name As String In New ArrayList(info.EnvironmentVariables.Keys)
            If name.ToUpper().StartsWith("MSBUILD") Then info.EnvironmentVariables.Remove(name)
        Next
        Return Process.Start(info)
    End Function

    Sub RunCommand(ByVal fileName As String, ByVal arguments As String, ByVal folder As String)
        Using command As Process = StartCommand(fileName, arguments, folder)
            command.WaitForExit()
            Assert.True(command.ExitCode = 0, fileName & " " & arguments & " exited with " & command.ExitCode)
        End Using
    End Sub

    Sub WaitForPort(ByVal port As Integer)
        For i As Integer = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("nothing listens on port " & port)
    End Sub

    Function Sql(ByVal statement As String, ParamArray values() As Object) As Object
        Using connection As New FbConnection(WEBLINK_DATABASE)
            connection.Open()
            Using command As New FbCommand(statement, connection)
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    Function TableExists(ByVal table As String) As Boolean
        Return CInt(Sql("SELECT COUNT(*) FROM RDB$RELATIONS WHERE RDB$RELATION_NAME = @p0", table)) > 0
    End Function

    ''' <summary>
    ''' The WebLink database as the reporting application leaves it: no add-in tables, no users.
    ''' </summary>
    Sub ResetDatabase()
        FbConnection.ClearAllPools()
        For Each table As String In {"CSV_SUBSCRIPTIONS", "CSV_SETTINGS"}
            If TableExists(table) Then Sql("DROP TABLE " & table)
        Next
        Sql("DELETE FROM USERS")
    End Sub

    ''' <summary>
    ''' Stops the service that mono-service runs under the lock file, if any.
    ''' </summary>
    Sub StopService()
        If File.Exists(SERVICE_LOCK) Then
            Try
                Using service As Process = Process.GetProcessById(CInt(File.ReadAllText(SERVICE_LOCK).Trim()))
                    service.Kill()
                    service.WaitForExit()
                End Using
            Catch ex As ArgumentException
            End Try
            File.Delete(SERVICE_LOCK)
        End If
    End Sub

    Sub StopWebLink()
        For Each webLink As Process In Process.GetProcessesByName("WebLink")
            webLink.Kill()
            webLink.WaitForExit()
        Next
    End Sub

    ''' <summary>
    ''' Calls one of the service's protected handlers, as the service host does.
    ''' </summary>
    Sub CallService(ByVal service As EmailCSV.main, ByVal handler As String, ParamArray args() As Object)
        GetType(EmailCSV.main).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(service, args)
    End Sub

    Function ServiceField(ByVal name As String) As Object
        Return GetType(EmailCSV.main).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

End Module
