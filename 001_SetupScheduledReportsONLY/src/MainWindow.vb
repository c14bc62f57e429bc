' Windows Forms setup window that checks and completes what a scheduled-report e-mail service
' needs on a Firebird database: 7-Zip, the isql tool, database tables and a settings row, a report
' template file, a reports option, a minimum WebLink.exe version and the svc_EmailCSV Windows
' service. MainWindow_Load finds the install folder, checks each item and sets that row's button,
' label and icon, then calls StartInstall_Click to perform the steps still needed. An enabled
' button is the shared state that marks a step as still to do, so the install pass acts on what
' Load found. Database work runs isql scripts and service setup runs a batch file and sc, each
' waited on before the next step.
Imports System.IO
Imports System.IO.File
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.Common

Public Class MainWindow
    ''' <summary>
    ''' Opened by openDB and left open for the caller; Load closes it after the table check, and
    ''' again in its Finally block if it is still open.
    ''' </summary>
    Private myConnection As FbConnection
    Private myTransaction As FbTransaction
    Public Const SERVICE_NAME As String = "svc_EmailCSV"
    Private proc As System.Diagnostics.Process = Nothing
    ''' <summary>
    ''' Filled by findOtherInstanceByName with the processes that match the name it looks up.
    ''' </summary>
    Private processes As Process()
    ''' <summary>
    ''' Picks, with NOT_PROGRAM_FILES, which isql script variant setupDBEntities and
    ''' insertSettingsRow run. NOT_PROGRAM_FILES is tested first, so while it is True this flag has
    ''' no effect.
    ''' </summary>
    Public Shared _64BIT_WINDOWS As Boolean = False
    Public Shared NOT_PROGRAM_FILES As Boolean = True
    ''' <summary>
    ''' Base for the install folder and the isql bin folder; Load sets it back to C:\ on every
    ''' start.
    ''' </summary>
    Public Shared ROOT_FOLDER As String = "C:\"
    Public Shared PROGRAM_FILES_PATH_x86 As String = "C:\Program Files (x86)\"
    Public Shared PROGRAM_FILES_PATH_NOx86 As String = "C:\Program Files\"
    ''' <summary>
    ''' Install folder holding WebLink.exe, EmailCSV.exe and the Firebird tools. Load and openDB
    ''' move it under a Program Files folder when WebLink.exe is not found under ROOT_FOLDER.
    ''' </summary>
    Public Shared ZALDETIA_FOLDER As String = ROOT_FOLDER + "DorroTo\"
    ''' <summary>
    ''' This value is computed once from ZALDETIA_FOLDER. It does not follow later changes, so each
    ''' place that moves ZALDETIA_FOLDER must recompute it too.
    ''' </summary>
    Public Shared SOURCE_FOLDER as String = ZALDETIA_FOLDER & "WebLink\System.3\"

#Region "Install_svc_EmailCSV_Service_Methods"

    ''' <summary>
    ''' Runs sc to set the service to its own process with interactive type and delayed automatic
    ''' start, and waits for sc to finish.
    ''' </summary>
    Private Sub SetInteractiveOption(ByVal serviceName As String)
        Dim proc As New Process
        With proc
            With .StartInfo
                .FileName = "sc"
                .WindowStyle = ProcessWindowStyle.Hidden
                ' sc reads a value only when a space follows each "option=", which is why every
                ' value is written after a space.
                .Arguments = " config svc_EmailCSV type= interact " & _
                    " type= own " & _
                    " start= delayed-auto "
            End With
            .Start()
            .WaitForExit()
            Dim exitCode As Integer = .ExitCode
            .Close()
            ' A nonzero sc exit code becomes an exception, so InstallService's Catch shows it and
            ' skips the steps that mark the service as done.
            If exitCode <> 0 Then
                Throw New InvalidOperationException
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs sc to set what Windows does when the service fails, and waits for sc to finish.
    ''' </summary>
    Private Sub SetRecoveryOptions(ByVal serviceName As String)
        Dim proc As New Process
        With proc
            With .StartInfo
                .FileName = "sc"
                .WindowStyle = ProcessWindowStyle.Hidden
                ' reset= 60 clears the failure count after 60 seconds without a failure. Each of
                ' the three actions restarts the service 60000 ms, one minute, after a failure.
                .Arguments = " failure svc_EmailCSV reset= 60 " & _
                    "actions= restart/60000/restart/60000/restart/60000 "
            End With
            .Start()
            .WaitForExit()
            Dim exitCode As Integer = .ExitCode
            .Close()
            If exitCode <> 0 Then
                Throw New InvalidOperationException
            End If
        End With
    End Sub

    ''' <summary>
    ''' Creates the add-in's tables by running an isql script, and disables btnDB only when isql
    ''' exits with code 0.
    ''' </summary>
    Private Sub setupDBEntities()
        Try
            Dim procMain As New ProcessStartInfo()
            ' The bin folder under ROOT_FOLDER is used when it exists. Otherwise the Program Files
            ' (x86) copy is used if that Program Files directory exists, and the plain Program
            ' Files copy if not.
            procMain.WorkingDirectory = ROOT_FOLDER & "DorroTo/Firebird_2_0/bin/"
            If Not System.IO.Directory.Exists(procMain.WorkingDirectory) Then
                If System.IO.Directory.Exists(PROGRAM_FILES_PATH_x86) Then
                    procMain.WorkingDirectory = PROGRAM_FILES_PATH_x86 & "DorroTo/Firebird_2_0/bin/"
                Else
                    procMain.WorkingDirectory = PROGRAM_FILES_PATH_NOx86 & "DorroTo/Firebird_2_0/bin/"
                End If
            End If
            ' The path is quoted because Program Files paths contain spaces.
            procMain.FileName = """" & procMain.WorkingDirectory & "isql.exe"""
            ' Script choice, in order: the NOT_PROGRAM_FILES variant, then the x64 variant, then
            ' the plain script.
            If NOT_PROGRAM_FILES = True Then
                procMain.Arguments = " -user sysdba -password masterkey -q -i CreateDBEntities_ZALDETIA.sql"
            ElseIf _64BIT_WINDOWS = True Then
                procMain.Arguments = " -user sysdba -password masterkey -q -i CreateDBEntities_x64.sql"
            Else
                procMain.Arguments = " -user sysdba -password masterkey -q -i CreateDBEntities.sql"
            End If
            procMain.WindowStyle = ProcessWindowStyle.Hidden
            ' The script is passed by bare file name, so isql resolves it against this working
            ' directory.
            procMain.UseShellExecute = True

            Dim proc As Process = Process.Start(procMain)
            ' This waits for isql to exit, so that insertSettingsRow, called next, runs against
            ' finished tables. A failed script leaves btnDB enabled, the step still required.
            proc.WaitForExit()
            If proc.ExitCode <> 0 Then
                Throw New InvalidOperationException("Database components for add-in could not be installed (isql exit code " & proc.ExitCode & ")")
            End If

            ' A disabled btnDB is the success signal that StartInstall_Click checks right after
            ' this call.
            btnDB.Enabled = False
            lblStatus.Text = "Database components for add-in were succesfully installed"

        Catch ex As Exception
            ' Errors are shown and not rethrown, so the caller sees a failure only through btnDB
            ' staying enabled.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the add-in's settings row through isql. It uses the same folder and script-variant
    ''' rules as setupDBEntities, with the settings-row scripts.
    ''' </summary>
    Private Sub insertSettingsRow()
        Try
            Dim procMain As New ProcessStartInfo()
            procMain.WorkingDirectory = ROOT_FOLDER & "DorroTo/Firebird_2_0/bin/"
            If Not System.IO.Directory.Exists(procMain.WorkingDirectory) Then
                If System.IO.Directory.Exists(PROGRAM_FILES_PATH_x86) Then
                    procMain.WorkingDirectory = PROGRAM_FILES_PATH_x86 & "DorroTo/Firebird_2_0/bin/"
                Else
                    procMain.WorkingDirectory = PROGRAM_FILES_PATH_NOx86 & "DorroTo/Firebird_2_0/bin/"
                End If
            End If
            procMain.FileName = """" & procMain.WorkingDirectory & "isql.exe"""
            If NOT_PROGRAM_FILES = True Then
                procMain.Arguments = " -user sysdba -password masterkey -q -i InsertSettingsRow_ZALDETIA.sql"
            ElseIf _64BIT_WINDOWS = True Then
                procMain.Arguments = " -user sysdba -password masterkey -q -i InsertSettingsRow_x64.sql"
            Else
                procMain.Arguments = " -user sysdba -password masterkey -q -i InsertSettingsRow.sql"
            End If
            procMain.WindowStyle = ProcessWindowStyle.Hidden
            procMain.UseShellExecute = True

            Dim proc As Process = Process.Start(procMain)
            proc.WaitForExit()
            If proc.ExitCode <> 0 Then
                Throw New InvalidOperationException("The add-in's settings row could not be added (isql exit code " & proc.ExitCode & ")")
            End If

            btnDB.Enabled = False
            lblStatus.Text = "Database components for add-in were succesfully installed"

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the service by running the InstallSVC.bat batch file with the install folder as
    ''' working directory, then sets recovery and start options through sc.
    ''' </summary>
    Private Sub InstallService()
        Try
            Dim procMain As New ProcessStartInfo()
            procMain.WorkingDirectory = ZALDETIA_FOLDER
            procMain.FileName = """" & ROOT_FOLDER & "DorroTo/InstallSVC.bat"""
            procMain.Arguments = " "
            procMain.WindowStyle = ProcessWindowStyle.Hidden
            procMain.UseShellExecute = True

            Dim proc As Process = Process.Start(procMain)
            ' The batch file's exit code does not decide success here; only the two sc steps below
            ' can fail this method through an exit code.
            proc.WaitForExit()

            ' Recovery options are set first. If that sc call fails, the interactive and start
            ' options are not applied.
            SetRecoveryOptions(SERVICE_NAME)
            SetInteractiveOption(SERVICE_NAME)

            ' These controls are reached only when both sc calls exit with 0.
            btnStartSvc.Enabled = False
            lblStartSvc.Text = "OK"
            picStartSvc.Image = My.Resources.green_ok
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Checks each prerequisite, sets each row's button, label and icon, then runs the install pass
    ''' once. FullyCompleted and ReadyForInstalNow start True and are cleared by any missing item.
    ''' </summary>
    Private Sub MainWindow_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim FullyCompleted As Boolean = True
        Dim ReadyForInstalNow As Boolean = True
        Try
            ' The folder is reset on every load. The order is: C:\DorroTo if WebLink.exe is
            ' there; otherwise Program Files (x86) if that directory exists; otherwise Program
            ' Files.
            ROOT_FOLDER = "C:\"
            ZALDETIA_FOLDER = ROOT_FOLDER + "DorroTo\"
            If Not (File.Exists(ZALDETIA_FOLDER & "WebLink.exe")) Then
                If System.IO.Directory.Exists(PROGRAM_FILES_PATH_x86) Then
                    ZALDETIA_FOLDER = PROGRAM_FILES_PATH_x86 + "DorroTo\"
                Else
                    ZALDETIA_FOLDER = PROGRAM_FILES_PATH_NOx86 + "DorroTo\"
                End If
            End If
            ' SOURCE_FOLDER is recomputed here because it does not follow ZALDETIA_FOLDER by
            ' itself.
            SOURCE_FOLDER = ZALDETIA_FOLDER & "WebLink\System.3\"

            ' 7-Zip counts as present when 7za.exe is found under either Program Files folder.
            If Not (File.Exists(PROGRAM_FILES_PATH_x86 & "7-Zip\7za.exe") Or File.Exists(PROGRAM_FILES_PATH_NOx86 & "7-Zip\7za.exe")) Then
                btn7zip.Text = "Install"
                btn7zip.Enabled = True
                lbl7zip.Text = "Missing"
                pic7zip.Image = My.Resources.red_x
                StartInstall.Text = "Start Install"
                FullyCompleted = False
                ReadyForInstalNow = False
            Else
                btn7zip.Text = "Done"
                btn7zip.Enabled = False
                lbl7zip.Text = "Done"
                pic7zip.Image = My.Resources.green_ok
                StartInstall.Text = "Finish Setup"
            End If
            ' isql is accepted in the install folder or under either Program Files folder.
            If Not (File.Exists(ZALDETIA_FOLDER & "Firebird_2_0\bin\isql.exe")) Then
                If (File.Exists(PROGRAM_FILES_PATH_NOx86 & "DorroTo\Firebird_2_0\bin\isql.exe") _
                    Or File.Exists(PROGRAM_FILES_PATH_x86 & "DorroTo\Firebird_2_0\bin\isql.exe")) Then
                Else
                    MsgBox("The Firebird interactive SQL interface (ISQL) is required to run this program. " & _
                        "Required executable """ & ZALDETIA_FOLDER & "Firebird_2_0\bin\isql.exe"" was not found. ")
                    ' Leaving here skips the remaining checks and the automatic install pass; the
                    ' Finally block still runs.
                    Exit Sub
                End If
            End If

            ' The report template is looked for in the WebLink System.3 folder, the folder
            ' SOURCE_FOLDER points to.
            If (File.Exists(ZALDETIA_FOLDER & "WebLink\System.3\ScheduledReports.web")) Then
                lblSRtemplate.Text = "Found"
                btnSRtemplate.Text = "Done"
                btnSRtemplate.Enabled = False
                picSRtemplate.Image = My.Resources.green_ok
            Else
                FullyCompleted = False
                ReadyForInstalNow = False
                lblSRtemplate.Text = "Copy"
                btnSRtemplate.Text = "Required"
                btnSRtemplate.Enabled = True
                picSRtemplate.Image = My.Resources.red_x
            End If

            ' The settings manager row is always marked done, so StartInstall_Click always takes
            ' its Else branch for it.
            lblSettingsManager.Text = "n/a"
            btnSettingsManager.Text = "Done"
            btnSettingsManager.Enabled = False
            picSettingsManager.Image = My.Resources.green_ok

            Dim sqlCheck As String = "SELECT * FROM CSV_SUBSCRIPTIONS"

            ' openDB has already shown the error details when it returns False.
            If Not openDB() Then
                MsgBox("Could not open database")
                Exit Sub
            End If

            If Not (myConnection Is Nothing) Then
                ' Counts base tables named CSV_SUBSCRIPTIONS; views are excluded because their
                ' RDB$VIEW_SOURCE is not null. A count of 0 means the tables still need to be
                ' created.
                sqlCheck = "SELECT COUNT(RDB$RELATION_NAME)" & _
                    "FROM RDB$RELATIONS " & _
                    "WHERE (RDB$RELATION_NAME = 'CSV_SUBSCRIPTIONS')" & _
                    "AND RDB$VIEW_SOURCE IS NULL"
                Dim command As New FbCommand(sqlCheck, myConnection)
                Dim returnSubscriptionsExists As Integer = CInt(command.ExecuteScalar())

                ' btnDB left enabled is how StartInstall_Click learns that the table script must
                ' run.
                If returnSubscriptionsExists = 0 Then
                    btnDB.Enabled = True
                    btnDB.Text = "Create"
                    lblDB.Text = "Required"
                    picDB.Image = My.Resources.red_x
                    FullyCompleted = False
                    ReadyForInstalNow = False
                Else
                    btnDB.Enabled = False
                    btnDB.Text = "Done"
                    lblDB.Text = "Done"
                    picDB.Image = My.Resources.green_ok
                End If
                myConnection.Close()
            End If

            Dim needNewWL As Boolean = False
            Dim sFileName As String = ZALDETIA_FOLDER & "WebLink.exe"
            ' GetVersionInfo throws when WebLink.exe is missing, which ends the load in the Catch
            ' block with a message.
            Dim versionInformation As FileVersionInfo = FileVersionInfo.GetVersionInfo(sFileName)

            ' Each version part keeps 0 unless the file supplies a value.
            Dim maj As Integer = 0, min As Integer = 0, build As Integer = 0, priv As Integer = 0
            If IsNumeric(versionInformation.ProductBuildPart) Then
                build = versionInformation.ProductBuildPart
            End If
            If IsNumeric(versionInformation.ProductPrivatePart) Then
                priv = versionInformation.ProductPrivatePart
            End If
            If IsNumeric(versionInformation.ProductMajorPart) Then
                maj = versionInformation.ProductMajorPart
            End If
            If IsNumeric(versionInformation.ProductMinorPart) Then
                min = versionInformation.ProductMinorPart
            End If
            If maj < 3 Then
                needNewWL = True
            ElseIf (maj = 3 And min < 1) Then
                needNewWL = True
            ElseIf (maj = 3 And min = 1 And build < 1) Then
                needNewWL = True
            End If

            If needNewWL Then
                ' The label shows the file's SpecialBuild text, which can be empty.
                lblWL.Text = "ver " & versionInformation.SpecialBuild
                btnWL.Enabled = True
                picWL.Image = My.Resources.red_x
                FullyCompleted = False
                ReadyForInstalNow = False
            Else
                lblWL.Text = "ver 3.1.1.0 OK"
                btnWL.Enabled = False
                picWL.Image = My.Resources.green_ok
            End If

            Dim SvcStarted As Boolean = False

            ' The service is looked for only when EmailCSV.exe exists. WMI errors are ignored and
            ' leave SvcStarted False, so the service step is offered.
            If (File.Exists(ZALDETIA_FOLDER & "EmailCSV.exe")) Then
                Try
                    SvcStarted = isServiceInstalled(SERVICE_NAME)
                Catch ex As Exception
                End Try

            End If
            If Not (SvcStarted) Then
                btnStartSvc.Enabled = True
                FullyCompleted = False
                ReadyForInstalNow = False
            Else
                btnStartSvc.Enabled = False
                picStartSvc.Image = My.Resources.green_ok
                lblStartSvc.Text = "Started"
            End If

            ' Both flags are always cleared together in this method, so a missing item hides the
            ' label.
            If FullyCompleted Then
                lblComplete.Text = "Done"
                lblComplete.Visible = True
            ElseIf ReadyForInstalNow Then
                lblComplete.Text = "Ready"
                lblComplete.Visible = True
            Else
                lblComplete.Visible = False
            End If
            ' The install pass runs right after the checks, so opening the window already performs
            ' the needed steps.
            StartInstall_Click(New Object(), New System.EventArgs())
        Catch ex As Exception
            ' A database error naming the unknown CSV_SUBSCRIPTIONS table is treated as the add-in
            ' not being installed, and the table step is enabled.
            If (ex.Message.IndexOf("Table unknown") > -1) And (ex.Message.IndexOf("CSV_SUBSCRIPTIONS") > -1) Then
                lblStatus.Text = "LanmeTo Scheduled Reports add-in is not installed"
                btnDB.Enabled = True
            Else
                MsgBox(ex.Message)
            End If
        Finally
            ' Covers an early exit or an exception that skipped the Close after the table check.
            If Not (myConnection Is Nothing) Then
                If Not myConnection.State = ConnectionState.Closed Then
                    myConnection.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub btn7zip_Click(sender As System.Object, e As System.EventArgs) Handles btn7zip.Click
        ' Opens the 7-Zip download page with the system's default handler for web addresses.
        System.Diagnostics.Process.Start("http://sourceforge.net/projects/sevenzip/files/7-Zip/4.65/7za465.zip/download/")
    End Sub

    ''' <summary>
    ''' End stops the application at once, without the normal form closing steps.
    ''' </summary>
    Private Sub exitProgram_Click(sender As System.Object, e As System.EventArgs) Handles exitProgram.Click
        End
    End Sub

    ''' <summary>
    ''' Opens myConnection to the add-in's Firebird database and returns True only if the connection
    ''' reports Open. Errors are shown in full and give False.
    ''' </summary>
    Function openDB() As Boolean
        openDB = False
        Try
            Dim connectionString As String
            Dim objconnectionStringbuilder As New FbConnectionStringBuilder()
            ' The folder is moved only when WebLink.exe is missing from its current value, so the
            ' folder Load picked is kept.
            If Not (File.Exists(ZALDETIA_FOLDER & "WebLink.exe")) Then
                If System.IO.Directory.Exists(PROGRAM_FILES_PATH_x86) Then
                    ZALDETIA_FOLDER = PROGRAM_FILES_PATH_x86 + "DorroTo\"
                Else
                    ZALDETIA_FOLDER = PROGRAM_FILES_PATH_NOx86 + "DorroTo\"
                End If
            End If
            SOURCE_FOLDER = ZALDETIA_FOLDER & "WebLink\System.3\"

            With objconnectionStringbuilder
                .DataSource = "localhost"
                ' The database file lives in SOURCE_FOLDER and is reached through the server on
                ' the local machine.
                .Database = SOURCE_FOLDER & "_WEBLINK.FDB"
                .UserID = "SYSDBA"
                .Password = "masterkey"
                ' Dialect 3 is Firebird's current SQL dialect, which the CSV_SUBSCRIPTIONS check
                ' query relies on.
                .Dialect = 3
            End With

            connectionString = objconnectionStringbuilder.ToString()

            myConnection = New FbConnection(connectionString)
            myConnection.Open()
            If (myConnection.State = ConnectionState.Open) Then
                openDB = True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString())
        Finally
        End Try
        Return openDB
    End Function

    ''' <summary>
    ''' Performs each step still marked as needed, in order: database tables and settings row,
    ''' report template, settings manager, reports option, WebLink.exe replacement and service
    ''' install. An exception stops the remaining steps.
    ''' </summary>
    Private Sub StartInstall_Click(sender As System.Object, e As System.EventArgs) Handles StartInstall.Click
        Dim FullyCompleted As Boolean = True
        Dim ReadyForInstalNow As Boolean = True

        Try
            ' The wait cursor is set back in Finally on every path, including the early Exit Sub.
            Cursor = Cursors.WaitCursor

            ' isql is looked for in the same three locations as at load.
            If Not (File.Exists(ZALDETIA_FOLDER & "Firebird_2_0\bin\isql.exe") _
                Or File.Exists(PROGRAM_FILES_PATH_NOx86 & "DorroTo\Firebird_2_0\bin\isql.exe") _
                Or File.Exists(PROGRAM_FILES_PATH_x86 & "DorroTo\Firebird_2_0\bin\isql.exe")) Then
                MsgBox("The Firebird interactive SQL interface (ISQL) is required to run this program. " & _
                    "Required executable """ & ZALDETIA_FOLDER & "Firebird_2_0\bin\isql.exe"" was not found. ")
                Exit Sub
            End If

            ' The Enabled state of btnDB acts as the flag that says the tables are missing. Load
            ' sets it from the CSV_SUBSCRIPTIONS check. The settings script runs in both branches,
            ' so it runs on every install pass, but not after the table script failed.
            If btnDB.Enabled Then
                setupDBEntities()
                If btnDB.Enabled Then
                    FullyCompleted = False
                    ReadyForInstalNow = False
                Else
                    ' The settings row is added only after the table script succeeded, because it
                    ' needs those tables.
                    insertSettingsRow()
                    btnDB.Enabled = False
                    lblDB.Text = "Done"
                    picDB.Image = My.Resources.green_ok
                End If
            Else
                insertSettingsRow()
            End If

            ' The template is copied from the EmailCSV subfolder. A missing source throws, which
            ' skips every later step.
            If Not (File.Exists(ZALDETIA_FOLDER & "WebLink\System.3\ScheduledReports.web")) Then
                System.IO.File.Copy(ZALDETIA_FOLDER & "EmailCSV\ScheduledReports.web", SOURCE_FOLDER & "ScheduledReports.web")
                lblSRtemplate.Text = "Copied"
                btnSRtemplate.Enabled = False
                picSRtemplate.Image = My.Resources.green_ok
            End If

            If btnSettingsManager.Enabled Then
                MsgBox("Can not install settings manager at this time")
            Else
                lblSettingsManager.Text = "Found"
                btnSettingsManager.Text = "Done"
                btnSettingsManager.Enabled = False
                picSettingsManager.Image = My.Resources.green_ok
            End If

            ' Reports count as enabled only when the options file has a reports=1 line.
            If ReportsOptionSet() Then
                btnOptionsFile.Enabled = False
                lblOptionsFile.Text = "OK - enabled"
                picOptionsFile.Image = My.Resources.green_ok
            Else
                btnOptionsFile.Enabled = True
                lblOptionsFile.Text = "Reports disabled"
                picOptionsFile.Image = My.Resources.red_x
                FullyCompleted = False
                ReadyForInstalNow = False
            End If

            If btnWL.Enabled Then
                ' The call is made to stop the first running WebLink process, so the file can be
                ' moved; the result is not used.
                If findOtherInstanceByName("WebLink", True) Or findOtherInstanceByName("WebLink.exe", True) Then
                End If
                ' The old executable is kept as a backup whose suffix is the current tick count,
                ' so repeated passes never reuse a name.
                System.IO.File.Move(ZALDETIA_FOLDER & "WebLink.exe", ZALDETIA_FOLDER & "WebLink.exe.bak_" & Now.Ticks.ToString)
                System.IO.File.Copy(ZALDETIA_FOLDER & "EmailCSV\WebLink.exe", ZALDETIA_FOLDER & "WebLink.exe", True)
                btnWL.Enabled = False
                lblWL.Text = "ver 3.1.1.3 OK"
                picWL.Image = My.Resources.green_ok
                ' An empty marker file records that the new version was put in place; Dispose
                ' releases the handle Create opens.
                If Not (File.Exists(ZALDETIA_FOLDER & "WebLink_3.1.1.3.txt")) Then
                    File.Create(ZALDETIA_FOLDER & "WebLink_3.1.1.3.txt").Dispose()
                End If
            End If

            ' InstallService also sets the service row's controls to done when it succeeds.
            If btnStartSvc.Enabled Then
                InstallService()
                ' InstallService leaves btnStartSvc enabled when the service did not start.
                If btnStartSvc.Enabled Then
                    FullyCompleted = False
                    ReadyForInstalNow = False
                End If
            End If

            If FullyCompleted Then
                lblComplete.Text = "Done"
                lblComplete.Visible = True
                ' The button is disabled only when every step is complete, so a partial pass can
                ' be retried.
                StartInstall.Enabled = False
            ElseIf ReadyForInstalNow Then
                lblComplete.Text = "Ready"
                lblComplete.Visible = True
            Else
                lblComplete.Visible = False
            End If

            Exit Sub

        Catch ex As Exception
            ' Same handling as in Load: an unknown CSV_SUBSCRIPTIONS table enables the table step
            ' again.
            If (ex.Message.IndexOf("Table unknown") > -1) And (ex.Message.IndexOf("CSV_SUBSCRIPTIONS") > -1) Then
                lblStatus.Text = "LanmeTo Scheduled Reports add-in is not installed"
                btnDB.Enabled = True
            Else
                MsgBox(ex.Message)
            End If
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Asks WMI on the local machine for every Windows service and returns True if any service's
    ''' Name equals svcName. The result is late-bound and holds a Boolean.
    ''' </summary>
    Public Function isServiceInstalled(ByVal svcName)
        Dim RetBool As Object
        Dim oWMIService As Object = GetObject("winmgmts:\\" + "." + "\root\CIMV2")
        Dim oColItems As Object
        Dim oItem As Object
        RetBool = False
        oColItems = oWMIService.ExecQuery("SELECT * from Win32_Service")
        ' Every service is checked, without stopping at the first match; a match only ever sets
        ' the result to True.
        For Each oItem In oColItems
            If oItem.Name = svcName Then
                RetBool = True
            End If
        Next

        isServiceInstalled = RetBool
    End Function

    ''' <summary>
    ''' Returns the Id of the first process with the given name, or 0 when none runs, and kills that
    ''' process first when KillIt is True.
    ''' </summary>
    Friend Function findOtherInstanceByName(ByVal processName As String, ByVal KillIt As Boolean) As Integer
        Dim myProcessId As Integer = 0
        processes = Process.GetProcessesByName(processName)
        Dim thisProcess As Process
        For Each thisProcess In processes
            myProcessId = thisProcess.Id
            If KillIt Then
                thisProcess.Kill()
            End If
            ' Only the first match is handled; any other processes with the same name keep
            ' running.
            Exit For
        Next

        findOtherInstanceByName = myProcessId
    End Function

    ''' <summary>
    ''' Reads the options file in SOURCE_FOLDER and returns True when the first line starting with
    ''' "reports=" (any case) has "1" right after the equals sign, as in "Reports=1". "reports=0",
    ''' "reports= 1", no such line, or a missing file all give False.
    ''' </summary>
    Private Function ReportsOptionSet() As Boolean
        Dim reportsEnabled As Boolean = False
        Dim readerFile As StreamReader = Nothing
        Dim line As String = ""
        Try
            readerFile = New StreamReader(SOURCE_FOLDER & "_weblink.opt")
            Do
                line = readerFile.ReadLine
                If Not line Is Nothing Then
                    If line.ToLower.IndexOf("reports=") = 0 Then
                        ' Mid is 1-based, so character 9 is the one right after the eight
                        ' characters of "reports=".
                        If Mid(line, 9, 1) = "1" Then
                            reportsEnabled = True
                        Else
                            reportsEnabled = False
                        End If
                        Exit Do
                    End If
                End If
            Loop Until readerFile.EndOfStream
        Catch e As Exception
            ' A read error is shown with its stack trace and leaves the result False.
            MsgBox("Error - " & e.Message & e.StackTrace())
        Finally
            If Not readerFile Is Nothing Then readerFile.Close()
        End Try

        ReportsOptionSet = reportsEnabled
    End Function

End Class
