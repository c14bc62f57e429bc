Imports System.Diagnostics
Imports System.Reflection
Imports Setup_Scheduled_Reports_ONLY

''' <summary>
''' The setup window opened on a fresh run folder, with a WebLink database that lacks the
''' add-in's tables.
''' </summary>
Public Class SetupTests
    Implements IDisposable

    ''' <summary>
    ''' A new run folder for each test, since xunit constructs this class once per test.
    ''' </summary>
    Private ReadOnly folder As String
    ''' <summary>
    ''' The text of every message box the install pass showed, in order; tests check it is empty or
    ''' holds one expected message.
    ''' </summary>
    Private ReadOnly messages As New List(Of String)

    Public Sub New()
        StopService()
        StopWebLink()
        folder = NewRunFolder()
        ResetDatabase()
    End Sub

    ''' <summary>
    ''' The install pass may have started the service under the lock file, so it is stopped before
    ''' the folder is removed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        StopService()
        DeleteRunFolder(folder)
    End Sub

    ''' <summary>
    ''' Opens the setup window, whose Load checks each step and runs the install pass. A message
    ''' box would wait for a click: each is closed, and its text kept in messages.
    ''' </summary>
    Private Function OpenSetup() As MainWindow
        ' A WinForms timer ticks on the UI thread, so it keeps firing inside the modal loop of a
        ' message box shown during Load.
        Dim closer As New Timer() With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If Not TypeOf box Is MainWindow Then
                        ' The box's text is read from its private msgbox_text field by reflection,
                        ' since the form does not expose it.
                        messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    End If
                Next
            End Sub
        closer.Start()
        Dim window As New MainWindow()
        window.Show()
        ' Show returns only after Load and its install pass have run, so the closer is needed no
        ' longer.
        closer.Stop()
        Return window
    End Function

    Private Shared Function Shown(ByVal window As MainWindow, ByVal control As String) As String
        ' Searches nested containers too and takes the first match, so the control name must
        ' exist.
        Return window.Controls.Find(control, True)(0).Text
    End Function

    Private Shared Function Required(ByVal window As MainWindow, ByVal button As String) As Boolean
        Return window.Controls.Find(button, True)(0).Enabled
    End Function

    <Fact>
    Public Sub InstallPassCreatesTablesCopiesTemplateUpgradesWebLinkAndStartsService()
        Using window As MainWindow = OpenSetup()
            Assert.Empty(messages)
            Assert.True(TableExists("CSV_SUBSCRIPTIONS"))
            Assert.Equal("Done", Shown(window, "lblDB"))

            Assert.True(File.Exists("C:\DorroTo\WebLink\System.3\ScheduledReports.web"))
            Assert.Equal("Copied", Shown(window, "lblSRtemplate"))

            Assert.Equal("3.1.1.3", FileVersionInfo.GetVersionInfo("C:\DorroTo\WebLink.exe").FileVersion)
            ' The replaced WebLink is kept as exactly one backup whose name carries a suffix after
            ' .bak_.
            Assert.Equal("3.0.0.0", FileVersionInfo.GetVersionInfo(Directory.GetFiles(".", "C:\DorroTo\WebLink.exe.bak_*").Single()).FileVersion)
            Assert.True(File.Exists("C:\DorroTo\WebLink_3.1.1.3.txt"))
            Assert.Equal("ver 3.1.1.3 OK", Shown(window, "lblWL"))

            Assert.Equal("OK - enabled", Shown(window, "lblOptionsFile"))

            ' The service runs, the WMI stand-in lists it, and sc's settings for it succeeded.
            Assert.True(File.Exists(SERVICE_LOCK))
            Assert.True(CBool(window.isServiceInstalled(MainWindow.SERVICE_NAME)))
            Assert.Equal("OK", Shown(window, "lblStartSvc"))
            Assert.False(Required(window, "btnStartSvc"))
            Assert.Equal("Done", Shown(window, "lblComplete"))
        End Using

        ' A second pass finds every step done, and adds no second settings row.
        Using window As MainWindow = OpenSetup()
            Assert.Empty(messages)
            Assert.Equal(1, CInt(Sql("SELECT COUNT(*) FROM CSV_SETTINGS")))
            Assert.Equal("Found", Shown(window, "lblSRtemplate"))
            Assert.Equal("Started", Shown(window, "lblStartSvc"))
            Assert.Equal("Done", Shown(window, "lblComplete"))
        End Using
    End Sub

    <Fact>
    Public Sub ReportsOffInOptionsFileIsShownDisabled()
        ' The options file starts with reports switched off, so the install step stays required.
        File.WriteAllText("C:\DorroTo\WebLink\System.3\_weblink.opt", "Reports=0" & vbCrLf)

        Using window As MainWindow = OpenSetup()
            Assert.Equal("Reports disabled", Shown(window, "lblOptionsFile"))
            Assert.True(Required(window, "btnOptionsFile"))
            Assert.True(Required(window, "StartInstall"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingIsqlStopsWithItsMessage()
        ' Without isql the pass stops after one message, before any table is created.
        File.Delete("C:\DorroTo\Firebird_2_0\bin\isql.exe")

        Using window As MainWindow = OpenSetup()
            Assert.Contains("(ISQL) is required", messages.Single())
            Assert.False(TableExists("CSV_SUBSCRIPTIONS"))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceThatDoesNotStartStaysRequired()
        ' With no service program, mono-service cannot run it, so no lock file appears and the
        ' start step stays required.
        File.Delete("C:\DorroTo\EmailCSV.exe")

        Using window As MainWindow = OpenSetup()
            Assert.Single(messages)
            Assert.False(File.Exists(SERVICE_LOCK))
            Assert.True(Required(window, "btnStartSvc"))
            Assert.Equal("Not started", Shown(window, "lblStartSvc"))
            Assert.True(Required(window, "StartInstall"))
        End Using
    End Sub

    <Fact>
    Public Sub TableScriptThatFailsLeavesTheDatabaseStepRequired()
        ' The missing table script makes isql fail, so the database step reports one message and
        ' stays required.
        File.Delete("C:/DorroTo/Firebird_2_0/bin/CreateDBEntities_ZALDETIA.sql")

        Using window As MainWindow = OpenSetup()
            Assert.Contains("could not be installed", messages.Single())
            Assert.False(TableExists("CSV_SUBSCRIPTIONS"))
            Assert.Equal("Required", Shown(window, "lblDB"))
            Assert.True(Required(window, "btnDB"))
            Assert.True(Required(window, "StartInstall"))
        End Using
    End Sub

End Class
