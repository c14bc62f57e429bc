Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports EmailCSV

''' <summary>
''' A run folder with the add-in's tables, one user, and the settings row pointing at a local
''' SMTP server that keeps each message in a maildir.
''' </summary>
Public Class ServiceRun
    Implements IDisposable

    ''' <summary>
    ''' The run folder this fixture lays out, shared by every test in ServiceTests, because xunit
    ''' builds one ServiceRun per test class and disposes it after the last test.
    ''' </summary>
    Public ReadOnly Folder As String
    Public ReadOnly Mailbox As String
    Private ReadOnly smtp As Process

    Public Sub New()
        ' A service or WebLink left running by an earlier class would hold the lock file or port
        ' 8080, so both are stopped before the folder is laid out.
        StopService()
        StopWebLink()
        Folder = NewRunFolder()
        ResetDatabase()
        ' Outside Windows a drive-letter path is not rooted, so Path.Combine keeps the run folder
        ' in front and the scripts run from the folder that runfolder.sh laid out.
        Dim scripts As String = Path.Combine(Folder, "C:/DorroTo/Firebird_2_0/bin")
        ' The table script runs before the settings-row script, since the row goes into a table
        ' the first script creates.
        RunCommand("isql-fb", "-user sysdba -password masterkey -q -i CreateDBEntities_ZALDETIA.sql", scripts)
        RunCommand("isql-fb", "-user sysdba -password masterkey -q -i InsertSettingsRow_ZALDETIA.sql", scripts)
        Sql("INSERT INTO USERS (USER_ID, USER_EMAIL) VALUES (1, 'ann@example.com')")
        ' Points the service's mail at the local SMTP server started below, on port 2526.
        Sql("UPDATE CSV_SETTINGS SET SENDER_EMAIL = 'reports@example.com', SENDER_PASSWORD = 'secret', " &
            "RETURN_EMAIL = 'reports@example.com', SMTP_SERVER = '127.0.0.1', SMTP_PORT = 2526, DEBUG_LINE_DETAIL = 1")
        Mailbox = Path.Combine(Folder, "mail")
        ' The aiosmtpd Mailbox handler writes into a maildir, which needs all three subfolders;
        ' tests read delivered messages from new.
        For Each part As String In {"tmp", "new", "cur"}
            Directory.CreateDirectory(Path.Combine(Mailbox, part))
        Next
        smtp = StartCommand("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:2526 -c aiosmtpd.handlers.Mailbox " & Mailbox, Folder)
        ' Waits up to ten seconds, in 100 ms polls, for the SMTP server to accept connections, so
        ' the first test cannot send before it listens.
        WaitForPort(2526)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        smtp.Kill()
        StopWebLink()
        DeleteRunFolder(Folder)
    End Sub
End Class

Public Class ServiceTests
    Implements IClassFixture(Of ServiceRun)

    Private Const REPORTS As String = "C:\DorroTo\WebLink\System.3\History\Reports\"
    Private ReadOnly run As ServiceRun
    Private ReadOnly csvDate As String = Format(Now, "-yyyy-MM-dd")

    Public Sub New(ByVal run As ServiceRun)
        Me.run = run
        Directory.SetCurrentDirectory(run.Folder)
        ' xunit constructs this class anew for each test, so each test starts with no
        ' subscriptions, archiving off, no delivery time and an empty mailbox.
        Sql("DELETE FROM CSV_SUBSCRIPTIONS")
        Sql("UPDATE CSV_SETTINGS SET ARCHIVE_ONLY = 0, DELIVERY_TIME = NULL")
        For Each mail As String In Mails()
            File.Delete(mail)
        Next
        ' Tests that stop WebLink, such as the first one and TickOn, leave none running, so it is
        ' restarted here; WaitForPort then covers both a new and a running instance.
        If Process.GetProcessesByName("WebLink").Length = 0 Then
            StartCommand(Path.Combine(run.Folder, "C:/DorroTo/WebLink.exe"), "", run.Folder)
        End If
        WaitForPort(8080)
    End Sub

    Private Sub Subscribe(ByVal subIndex As Integer, ByVal location As String, ByVal report As String, ByVal freqIndex As Double,
                          Optional ByVal forceSend As Integer = 0, Optional ByVal writeReport As Boolean = True, Optional ByVal lastSend As Date? = Nothing)
        ' A missing lastSend is stored as NULL.
        Sql("INSERT INTO CSV_SUBSCRIPTIONS (SUBINDEX, USER_ID, LOCATION, FILENAME, FREQINDEX, FORCE_SEND, LASTSEND) VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5)",
            subIndex, location, report, freqIndex, forceSend, If(lastSend.HasValue, CObj(lastSend.Value), DBNull.Value))
        If writeReport Then File.WriteAllLines(REPORTS & If(location = "", "", location & "\") & report & ".rpt", {"END=86400", "LEN=3600", "Sales,12"})
    End Sub

    Private Function Mails() As String()
        Return Directory.GetFiles(Path.Combine(run.Mailbox, "new"))
    End Function

    Private Function Row(ByVal column As String, ByVal subIndex As Integer) As Object
        Return Sql("SELECT " & column & " FROM CSV_SUBSCRIPTIONS WHERE SUBINDEX = @p0", subIndex)
    End Function

    ''' <summary>
    ''' Starts the service, runs one tick of its timer and stops it; returns what the tick logged.
    ''' </summary>
    Private Function Tick() As String
        Dim service As New main()
        CallService(service, "OnStart", CObj(New String() {}))
        ' The log's current length is taken so that only what this tick appends is returned.
        Dim logged As Long = If(File.Exists(main.LogFileName), New FileInfo(main.LogFileName).Length, 0)
        ' The timer handler is public and is called directly, so the tick runs synchronously
        ' instead of after the timer interval.
        service.TimerEventProcessor(Nothing)
        CallService(service, "OnStop")
        Return File.ReadAllText(main.LogFileName).Substring(CInt(logged))
    End Function

    ''' <summary>
    ''' Runs the service under mono-service, and WebLink, with their clocks set to the given day at
    ''' ten times the speed, until the service's first tick has ended.
    ''' </summary>
    Private Sub TickOn(ByVal day As Date)
        ' faketime starts the clock at the given moment and runs it ten times fast, so the
        ' 60-second timer interval passes in six real seconds.
        Dim clock As String = "-f ""@" & Format(day, "yyyy-MM-dd HH:mm:ss") & " x10"" "
        ' The log name the test expects the service to use for that fake day.
        Dim log As String = "C:\DorroTo\EmailCSV\Logs\EmailCSVsvc" & Format(day, "_MM_dd_yyyy") & ".log"
        StopWebLink()
        StartCommand("faketime", clock & "C:/DorroTo/WebLink.exe", run.Folder)
        WaitForPort(8080)
        Directory.CreateDirectory(Path.GetDirectoryName(SERVICE_LOCK))
        ' The service's Windows path is quoted: a backslash is an escape in this argument list.
        StartCommand("faketime", clock & "mono-service --no-daemon -l:" & SERVICE_LOCK & " -d:" & run.Folder & " 'C:\DorroTo\EmailCSV.exe'", run.Folder)
        Try
            ' Ticks come every six seconds here, and the second starts once the first has ended.
            For i As Integer = 1 To 300
                ' A second "Entering timer handler" line means the first tick has finished; 300
                ' polls of 100 ms allow 30 seconds.
                If File.Exists(log) AndAlso Regex.Matches(File.ReadAllText(log), "Entering timer handler").Count >= 2 Then Return
                Threading.Thread.Sleep(100)
            Next
            Throw New TimeoutException("no second tick in " & log)
        Finally
            ' Runs whether or not the tick was seen, so no process on the fake clock outlives the
            ' test.
            StopService()
            StopWebLink()
        End Try
    End Sub

    <Fact>
    Public Sub StartReadsSettingsRowArmsTimerAndFirstTickStartsWebLink()
        ' With WebLink stopped, the first tick has to find it missing, log that and start it.
        StopWebLink()
        Dim service As New main()
        CallService(service, "OnStart", CObj(New String() {}))
        Try
            ' The WebLink port comes from the settings row's default, as no row value was changed.
            Assert.Equal(8080, main.weblinkPortNumber)
            Assert.Equal("127.0.0.1", ServiceField("smtpServer"))
            Assert.Equal(2526, ServiceField("portNumber"))
            Assert.NotNull(ServiceField("oTimer"))
            Assert.True(Directory.Exists("C:\DorroTo\EmailCSV\Logs\"))

            service.TimerEventProcessor(Nothing)
            Assert.Contains("WebLink is not running", File.ReadAllText(main.LogFileName))
            WaitForPort(8080)
        Finally
            CallService(service, "OnStop")
        End Try
    End Sub

    <Fact>
    Public Sub DueReportsAreMailedWithTheirCsvAndStampedOnce()
        ' Daily is due without forcing; the weekly and monthly rows are forced, and the test
        ' expects the flag cleared after sending.
        Subscribe(1, "", "Daily", 1.0)
        Subscribe(2, "Sub", "Weekly", 7.1, forceSend:=1)
        Subscribe(3, "", "Monthly", 30.0, forceSend:=1)

        Tick()
        ' Mailing let go of the attached CSV.
        File.Open(REPORTS & "Daily" & csvDate & ".csv", FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()

        Dim messages As String() = Mails().Select(Function(mail) File.ReadAllText(mail)).ToArray()
        Dim sent As String = String.Join("", messages)
        Assert.Equal(3, messages.Length)
        Assert.Equal(3, messages.Count(Function(message) message.Contains("To: ann@example.com")))
        For Each csv As String In {"Daily", "Sub\Weekly_Scheduled_Report", "Monthly_Scheduled_Report"}
            ' The attachment is named after the whole CSV path, its backslashes escaped.
            Assert.Contains(("filename=""" & REPORTS & csv & csvDate & ".csv""").Replace("\", "\\"), sent)
        Next
        For subIndex As Integer = 1 To 3
            ' Each row's send is stamped with today's date.
            Assert.Equal(Today, CDate(Row("LASTSEND", subIndex)).Date)
            Assert.Equal(0S, Row("FORCE_SEND", subIndex))
        Next

        ' The weekly report was rewritten to end at 08:00 on this week's Monday, a week long; the
        ' monthly one to end at 08:00 on the 1st.
        Dim monday As Date = Today
        ' Steps back to the latest Monday, staying on today if it is a Monday; on a Wednesday it
        ' moves two days.
        Do Until monday.DayOfWeek = DayOfWeek.Monday
            monday = monday.AddDays(-1)
        Loop
        Assert.Equal({"Start," & Format(monday.AddDays(-7), "yyyy-MM-dd") & " 08:00:00", "End," & Format(monday, "yyyy-MM-dd") & " 08:00:00", "Sales,12"},
                     File.ReadAllLines(REPORTS & "Sub\Weekly_Scheduled_Report" & csvDate & ".csv"))
        Assert.Equal("End," & Format(Today, "yyyy-MM-01") & " 08:00:00", File.ReadAllLines(REPORTS & "Monthly_Scheduled_Report" & csvDate & ".csv")(1))

        ' A second tick the same day mails nothing more, since every row is now stamped and no
        ' longer forced.
        Tick()
        Assert.Equal(3, Mails().Length)
    End Sub

    <Fact>
    Public Sub MonthlyQuarterlyAndHalfMonthlyReportsAreDueOnTheirDays()
        ' Monday 5 January 2026: a quarter's first month, in the month's first half.
        Subscribe(7, "", "Monthly", 30.0, lastSend:=#12/1/2025#)
        Subscribe(8, "", "Quarterly", 90.0, lastSend:=#10/1/2025#)
        Subscribe(9, "", "QuarterSent", 90.0, lastSend:=#1/2/2026#)
        Subscribe(10, "", "HalfSent", 15.0, lastSend:=#1/2/2026#)

        TickOn(#1/5/2026 10:00:00 AM#)

        ' Only rows 7 and 8 are due; 9 and 10 were already sent in the current quarter or
        ' half-month and keep their old stamp.
        Assert.Equal(2, Mails().Length)
        Assert.Equal(Today, CDate(Row("LASTSEND", 7)).Date)
        Assert.Equal(Today, CDate(Row("LASTSEND", 8)).Date)
        Assert.Equal(#1/2/2026#, CDate(Row("LASTSEND", 9)))
        Assert.Equal(#1/2/2026#, CDate(Row("LASTSEND", 10)))
    End Sub

    <Fact>
    Public Sub CarbonCopyAddressGetsTheMailToo()
        ' The service was not started here, so its shared log name is set to a file in the run
        ' folder before SendMessage uses it.
        main.LogFileName = "mail.log"
        File.WriteAllText("cc.csv", "Sales,12")

        ' The test treats an empty string back as a successful send.
        Assert.Equal("", New mySendMail().SendMessage("Reports data", "CSV data", "reports@example.com", "ann@example.com", "bob@example.com",
                                                      "cc.csv", False, "127.0.0.1", 2526, "reports@example.com", "secret"))

        Assert.Contains("Cc: bob@example.com", File.ReadAllText(Mails().Single()))
    End Sub

    <Fact>
    Public Sub MissingReportIsMarkedAndNotMailed()
        Subscribe(4, "", "Gone", 1.0, writeReport:=False)

        Tick()

        ' A subscription whose report file is absent is flagged MISSING, mails nothing and gets no
        ' send stamp.
        Assert.Equal(1S, Row("MISSING", 4))
        Assert.Empty(Mails())
        Assert.IsType(Of DBNull)(Row("LASTSEND", 4))
    End Sub

    <Fact>
    Public Sub ArchiveOnlyMakesTheCsvAndSendsNoMail()
        ' The constructor turns archiving off again for the next test.
        Sql("UPDATE CSV_SETTINGS SET ARCHIVE_ONLY = 1")
        Subscribe(5, "", "Archived", 1.0)

        Tick()

        Assert.True(File.Exists(REPORTS & "Archived" & csvDate & ".csv"))
        Assert.Empty(Mails())
        Assert.Equal(Today, CDate(Row("LASTSEND", 5)).Date)
    End Sub

    <Fact>
    Public Sub DeliveryTimeNotReachedIsTooEarly()
        ' One minute before midnight today, so the tick falls before the delivery time unless the
        ' test runs in the day's last minute.
        Sql("UPDATE CSV_SETTINGS SET DELIVERY_TIME = @p0", Today.AddHours(23).AddMinutes(59))
        Subscribe(6, "", "Later", 1.0)

        Assert.Contains("too early", Tick())
        Assert.Empty(Mails())
    End Sub

End Class
