' Runs as a Windows service that, on each timer tick, makes sure the weblinksvc service or the
' WebLink.exe process is up, then reads due rows from CSV_SUBSCRIPTIONS in a Firebird database and
' hands each one to sendReport for email delivery or archiving. OnStart loads delivery, SMTP and
' debug settings from the first CSV_SETTINGS row into shared fields and arms a
' System.Threading.Timer, and TimerEventProcessor reads those fields on every tick. Each tick
' disarms the timer and uses skipProcessing so that one run works at a time. Its Finally re-arms
' the timer unless OnPause has set bPaused. After a report, the subscription row is stamped or
' marked missing through a second connection, so the main reader can stay open while the loop goes
' on.
Imports System.Data
Imports System.ServiceProcess
Imports FirebirdSql.Data.FirebirdClient
Imports System.Threading
Imports System.IO
Imports System.Configuration.Install

Public Class main
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Source name for the start, pause, continue and stop entries written with
    ''' EventLog.WriteEntry.
    ''' </summary>
    Public Const SERVICE_SOURCE As String = "ASI WebLink Reports Scheduler"
    ''' <summary>
    ''' Only its hour and minute are compared with the clock; a year of 1990 or earlier means no
    ''' delivery time is set.
    ''' </summary>
    Private Shared sendDeliveryTime As DateTime
    Private Shared senderEmail As String
    Private Shared senderPassword As String
    Private Shared returnemail As String
    Private Shared portNumber As Integer
    Private Shared smtpServer As String
    ''' <summary>
    ''' Passed through to sendReport on every call.
    ''' </summary>
    Public Shared weblinkPortNumber As Integer
    ''' <summary>
    ''' Holds a Boolean produced by CBool and is tested directly in If to decide whether the service
    ''' or the executable may be started.
    ''' </summary>
    Public Shared autoStartWeblink As Object

    ''' <summary>
    ''' Each openDB call replaces this reference with a new connection; OnStart and every tick open
    ''' it, and the tick's Finally closes it.
    ''' </summary>
    Private Shared mainDBconnection As FbConnection
    Private Shared foundItems As Integer

    ''' <summary>
    ''' Rebuilt at start and on every tick from the current month, day and year, so logging moves to
    ''' a new file when the date changes.
    ''' </summary>
    Public Shared LogFileName As String
    Private Shared LogFilePath As String
    Private Shared ConfigFile As String

    Private Shared LogsFolder As DirectoryInfo

    Private Shared evlMain As EventLog
    Private Shared tDelegate As TimerCallback
    Private Shared oTimer As System.Threading.Timer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Private Shared exitFlag As Boolean
    Private Shared doSSL As Boolean
    ''' <summary>
    ''' When True, sendReport is told not to email, and the SMTP settings and user email checks are
    ''' skipped.
    ''' </summary>
    Private Shared bArchiveOnly_noEmails As Boolean

    Private Shared DEBUG_MODE_KEY_MILESTONES As Boolean
    Private Shared DEBUG_MODE_LINE_DETAIL As Boolean
    Private Shared DEBUG_MODE_TIMER_FIRE As Boolean
    Private Shared DEBUG_MODE_DB As Boolean

    ''' <summary>
    ''' Set by the tick that does the work; any tick that finds it already set leaves at once.
    ''' </summary>
    Private Shared skipProcessing As Boolean
    ''' <summary>
    ''' Set by OnPause and cleared by OnContinue; while it is set, the Finally of a running tick
    ''' does not re-arm the timer.
    ''' </summary>
    Private Shared bPaused As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' One service instance is registered; Run blocks until the service stops.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New main}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Service1"
        Me.CanPauseAndContinue = True
    End Sub

    ''' <summary>
    ''' Reads the settings row, prepares the log folder and arms the timer.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        LogFilePath = ASI_FOLDER & "EmailCSV\Logs\"
        LogsFolder = New DirectoryInfo(LogFilePath)
        ' AppendAllText fails when the directory is missing, so the folder is created before the
        ' first log line is written.
        If Not LogsFolder.Exists Then LogsFolder.Create()
        LogFileName = LogFilePath & "EmailCSVsvc" & Format(Now, "_MM_dd_yyyy") & ".log"
        ' WebLink's END= values are seconds from this date.
        REFERENCE_START_DATE = New Date(1970, 1, 1)

        Try
            ' If the open fails, openDB logs it and the settings keep their defaults: Nothing
            ' strings, zero numbers and False flags. Nothing compares equal to "" in VB, so every
            ' due report is then logged as having incomplete email settings.
            If (openDB(mainDBconnection)) Then
                Dim oCmd As New FbCommand("SELECT FIRST 1 * FROM CSV_SETTINGS", mainDBconnection)
                Dim dbReader As FbDataReader = oCmd.ExecuteReader()
                If dbReader.Read() Then
                    ' A NULL delivery time leaves year 1, which the handler reads as none set.
                    sendDeliveryTime = If(IsDBNull(dbReader("DELIVERY_TIME")), Nothing, CDate(dbReader("DELIVERY_TIME")))
                    senderEmail = dbReader("SENDER_EMAIL").ToString()
                    senderPassword = dbReader("SENDER_PASSWORD").ToString()
                    returnemail = dbReader("RETURN_EMAIL").ToString()
                    smtpServer = dbReader("SMTP_SERVER").ToString()
                    ' CInt and CBool throw on a NULL column; the Catch logs it, fields assigned
                    ' before that keep their values, and the rest keep their defaults.
                    portNumber = CInt(dbReader("SMTP_PORT"))
                    doSSL = CBool(dbReader("DO_SSL"))
                    weblinkPortNumber = CInt(dbReader("WEBLINK_PORT"))
                    autoStartWeblink = CBool(dbReader("AUTOSTART_WEBLINK"))
                    bArchiveOnly_noEmails = CBool(dbReader("ARCHIVE_ONLY"))
                    DEBUG_MODE_KEY_MILESTONES = CBool(dbReader("DEBUG_KEY_MILESTONES"))
                    DEBUG_MODE_LINE_DETAIL = CBool(dbReader("DEBUG_LINE_DETAIL"))
                    DEBUG_MODE_TIMER_FIRE = CBool(dbReader("DEBUG_TIMER_FIRE"))
                    DEBUG_MODE_DB = CBool(dbReader("DEBUG_DB"))
                End If
                dbReader.Close()
                oCmd.Dispose()
                ' The connection is not kept between ticks; each tick opens its own.
                mainDBconnection.Close()
            End If
        Catch ex As Exception
            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Could not read settings: " & ex.Message & Environment.NewLine)
        End Try

        Try
            ' Event log failures are swallowed so the service still starts and the timer is still
            ' armed.
            Diagnostics.EventLog.WriteEntry(SERVICE_SOURCE, "WebLink Automated Reports Scheduler started")
        Catch ex As Exception
            ' Don't throw new exceptions.
        End Try

        tDelegate = New TimerCallback(AddressOf TimerEventProcessor)
        ' The first tick comes one TIMER_INTERVAL after start.
        oTimer = New System.Threading.Timer(tDelegate, Nothing, TIMER_INTERVAL, TIMER_INTERVAL)
    End Sub

    Protected Overrides Sub OnPause()
        MyBase.OnPause()
        Try
            bPaused = True
            Diagnostics.EventLog.WriteEntry(SERVICE_SOURCE, "WebLink Automated Reports Scheduler paused")
            ' Stopping the timer is what pauses the service; a run already in progress continues
            ' until it ends, and does not re-arm the timer.
            oTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
        Catch ex As Exception
            ' Don't throw new exceptions.
        End Try
    End Sub

    Protected Overrides Sub OnContinue()
        MyBase.OnContinue()
        Try
            bPaused = False
            Diagnostics.EventLog.WriteEntry(SERVICE_SOURCE, "WebLink Automated Reports Scheduler continuing")
            ' Resets the due time, so the first tick after continuing comes one full interval
            ' later.
            oTimer.Change(TIMER_INTERVAL, TIMER_INTERVAL)
        Catch ex As Exception
            ' Don't throw new exceptions.
        End Try
    End Sub

    ''' <summary>
    ''' Dispose of objects that need it here.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Attempt to log.  Ignore failures.
        Try
            Diagnostics.EventLog.WriteEntry(SERVICE_SOURCE, "WebLink Automated Reports Scheduler stopped")
        Catch ex As Exception
            ' Don't throw new exceptions.
        End Try
        oTimer.Dispose()
    End Sub

    ''' <summary>
    ''' Timer callback. It makes sure WebLink is running, then sends or archives each due
    ''' subscription, and re-arms the timer on the way out unless another tick's run is still in
    ''' progress or the service is paused.
    ''' </summary>
    Public Sub TimerEventProcessor(ByVal sender As Object)

        Dim errorOutputReturnFromReport As String

        Dim sSQL As String

        Dim frequency As Double

        Dim bTooEarly As Boolean = False
        Dim freqFilter As Double
        Dim stimeFilter As String
        Dim todayFilter As Date
        Dim lastSendDate As Date
        Dim bWeblinkRunning As Boolean

        Dim DaysBack As Integer

        Dim bUseDefaultSpan As Boolean
        ' True only for the tick that claimed skipProcessing, so a tick that leaves early does not
        ' clear the flag or re-arm the timer in Finally.
        Dim bThisTickRuns As Boolean = False

        Try
            '******************* stop the timer
            oTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            LogFileName = LogFilePath & "EmailCSVsvc" & Format(Now, "_MM_dd_yyyy") & ".log"
            If (DEBUG_MODE_LINE_DETAIL = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Entering timer handler" & Environment.NewLine)

            ' Exit Sub inside Try still runs Finally, which clears the flag and re-arms the timer
            ' only for the tick that set the flag; the run in progress re-arms it when it ends.
            If (skipProcessing = True) Then
                Exit Sub
            End If

            skipProcessing = True
            bThisTickRuns = True
            bWeblinkRunning = False

            '*************** determine if WebLink is running as a service.  If it is, try to start it.
            If (isServiceInstalled("weblinksvc")) Then
                Try
                    Dim serviceController As New ServiceProcess.ServiceController("weblinksvc")
                    ' If the service is stopped and autoStartWeblink is False, bWeblinkRunning
                    ' stays False and the executable check runs next.
                    If Not (serviceController Is Nothing) AndAlso (serviceController.Status <> ServiceProcess.ServiceControllerStatus.Running) Then
                        If (autoStartWeblink) Then
                            ' Start returns without waiting for the Running status; the tick still
                            ' goes on to the reports.
                            serviceController.Start()
                            bWeblinkRunning = True
                            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": started WebLink service, exiting " & Environment.NewLine)
                        End If
                    Else
                        bWeblinkRunning = True
                    End If
                Catch ex As Exception
                    ' Any controller error counts as not running, which sends control to the
                    ' executable check.
                    bWeblinkRunning = False

                End Try
            End If

            ' After launching WebLink.exe, bWeblinkRunning stays False, so this tick still ends at
            ' the not-running check below and reports wait for the next tick.
            If Not (bWeblinkRunning) Then
                Dim bstartWeblinkExe As Boolean = True
                ' Every path through the body leaves the loop on its first pass, either by Exit
                ' While or by clearing bstartWeblinkExe after Process.Start.
                While (bstartWeblinkExe)
                    ' The process is looked up under both names; a nonzero result from either
                    ' lookup counts as running.
                    If (findOtherInstanceByName("WebLink") = 0) Then
                        If (findOtherInstanceByName("WebLink.exe") = 0) Then
                            If (autoStartWeblink) Then
                                System.Diagnostics.Process.Start(ASI_FOLDER & "WebLink.exe")
                                If (bstartWeblinkExe = True) Then
                                    bstartWeblinkExe = False
                                Else
                                    File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & "Weblink Application is not running" & Environment.NewLine)
                                    Exit Sub
                                End If
                            Else
                                Exit While
                            End If
                        Else
                            ' weblink is running
                            bWeblinkRunning = True
                            Exit While
                        End If
                    Else
                        bWeblinkRunning = True
                        Exit While
                    End If
                End While

            End If

            If Not (bWeblinkRunning) Then
                If (DEBUG_MODE_LINE_DETAIL = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": WebLink is not running " & Environment.NewLine)
                Exit Sub
            Else
                If (DEBUG_MODE_LINE_DETAIL = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": WebLink is running " & Environment.NewLine)
            End If

            '************************************************************************
            freqFilter = 0
            stimeFilter = ""
            ' One second past midnight today; this is the LASTSEND cutoff when no delivery time is
            ' set.
            todayFilter = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 1)
            ' The cutoff is embedded in the SQL as a day.month.year text literal, not passed as a
            ' parameter.
            stimeFilter = Format(todayFilter, "dd.MM.yyyy, HH:mm:ss")

            If (sendDeliveryTime.Year > 1990) Then
                ' Example with delivery at 08:30: at 08:29 bTooEarly is set; from 08:30 on the
                ' cutoff becomes today at 08:30:00.
                If (Now.Hour > sendDeliveryTime.Hour) Or (((Now.Hour = sendDeliveryTime.Hour) And (Now.Minute >= sendDeliveryTime.Minute))) Then
                    stimeFilter = Format(todayFilter, "dd.MM.yyyy, ") & Format(sendDeliveryTime, "HH:mm:ss")
                Else
                    'time to send this report has not arrived yet
                    bTooEarly = True
                End If
            End If

            ' The filter admits every FREQINDEX up to quarterly (90.0); the Select Case below decides
            ' from today's date which of them are due.
            freqFilter = 90.9

            If (DEBUG_MODE_LINE_DETAIL = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": freqFilter = " & freqFilter & ", stimefilter = " & stimeFilter & Environment.NewLine)

            ' When it is too early, the query is not run at all, so even FORCE_SEND rows wait
            ' until the delivery time.
            If (bTooEarly = False) Then
                Dim dbReader As FbDataReader

                If (openDB(mainDBconnection)) Then

                    ' The column order matters: the loop reads by position, 0 LOCATION through 9
                    ' FORCE_SEND. A row matches when its frequency is in range, its user has a
                    ' non-empty email and its LASTSEND is before the cutoff, or when FORCE_SEND is
                    ' 1 regardless of the rest.
                    sSQL = "SELECT  LOCATION, FILENAME, FREQUENCY, SUBINDEX, USERS.USER_ID,  USERS.USER_EMAIL, FREQINDEX, LASTSEND, USE_DEFAULT_TIMESPAN, FORCE_SEND " &
                            " FROM CSV_SUBSCRIPTIONS INNER JOIN USERS ON CSV_SUBSCRIPTIONS.USER_ID = USERS.USER_ID " &
                            " WHERE ((FREQINDEX <= @freqFilter)  AND (NOT (USER_EMAIL IS NULL OR USER_EMAIL = ''))  " &
                            "AND (LASTSEND IS NULL OR LASTSEND < '" & stimeFilter & "')) " &
                            " OR (FORCE_SEND = 1) "

                    Dim oCmd As FbCommand
                    oCmd = New FbCommand(sSQL, mainDBconnection)
                    oCmd.Parameters.AddWithValue("@freqFilter", freqFilter)
                    If (DEBUG_MODE_LINE_DETAIL = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": sSQL = " & sSQL & vbCrLf)

                    dbReader = oCmd.ExecuteReader()
                    While dbReader.Read()
                        Dim forceSend As Integer = 0

                        ' A NULL or non-numeric FORCE_SEND counts as 0.
                        If (Not IsDBNull(dbReader("FORCE_SEND"))) Then
                            If (IsNumeric(dbReader("FORCE_SEND"))) Then
                                forceSend = CInt(dbReader("FORCE_SEND"))
                            End If
                        End If

                        ' LASTSEND is column 7; a NULL becomes a fixed past date, which never
                        ' equals today and is earlier than any reference date below.
                        If (IsDBNull(dbReader.GetValue(7))) Then
                            lastSendDate = New Date(2011, 1, 1)
                        Else
                            lastSendDate = CDate(dbReader.GetValue(7))
                        End If

                        ' Example with delivery at 08:30: a forced send at 06:00 stamps LASTSEND
                        ' and clears FORCE_SEND. At 09:00, LASTSEND is still before the 08:30
                        ' cutoff, so the SQL matches the row again, and this check skips it.
                        If (forceSend = 0) And (Date.Compare(lastSendDate.Date, todayFilter.Date) = 0) Then

                            'this report was already sent today, skip to next report
                            GoTo skipSend

                        Else
                            If (DEBUG_MODE_LINE_DETAIL = True) And (bArchiveOnly_noEmails = False) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": """ & dbReader.GetValue(1) & """ emailed to " & dbReader.GetValue(5) & ", for " & dbReader.GetValue(4) & " (" & dbReader.GetValue(2) & ")" & vbCrLf)
                            Dim bSendReport As Boolean

                            Dim firstOfThisMonth As Date
                            Dim dayInPreviousMonth As Date

                            ' A FREQINDEX that matches no Case keeps this forced-only decision,
                            ' with DaysBack 1.
                            bSendReport = (forceSend <> 0)

                            DaysBack = 1
                            frequency = CType(dbReader.GetValue(6), Double)

                            bUseDefaultSpan = True
                            ' Column 8 is USE_DEFAULT_TIMESPAN; zero turns the default span off
                            ' for sendReport.
                            If (dbReader.GetValue(8) = 0) Then bUseDefaultSpan = False

                            ' Column 6 is FREQINDEX, compared against these Double values.
                            Select Case dbReader.GetValue(6)
                                Case 1.0 ' daily at a fixed time
                                    ' Daily rows are always due once past the SQL cutoff and the
                                    ' sent-today check.
                                    bSendReport = True
                                    DaysBack = 1

                                Case 7.1 'monday
                                    bSendReport = (forceSend <> 0) Or (Now.DayOfWeek = DayOfWeek.Monday)
                                    DaysBack = 7

                                Case 7.6 'saturday
                                    bSendReport = (forceSend <> 0) Or (Now.DayOfWeek = DayOfWeek.Saturday)
                                    DaysBack = 7

                                Case 15.0 '1st and 16th of the month -> half of the days in the month
                                    Dim daysInMonth As Integer
                                    Dim day16 As Integer

                                    daysInMonth = 31
                                    ' 31 / 2 + 1 = 16.5, and CInt rounds half to even, so day16 is
                                    ' 16. That gives DaysBack 15 on the 16th and 31 - 16 = 15 on
                                    ' the 1st.
                                    day16 = CInt(daysInMonth / 2 + 1)

                                    ' On the 1st and the 16th the row is due whatever LASTSEND
                                    ' says; the sent-today check above stops a second send that
                                    ' day.
                                    If (Now.Day = day16) Then
                                        bSendReport = True
                                        DaysBack = day16 - 1
                                    Else
                                        If (Now.Day = 1) Then
                                            bSendReport = True
                                            DaysBack = daysInMonth - day16
                                        Else
                                            ' On days 2 to 15 the reference date is the 1st of
                                            ' this month; from the 17th on it is the 16th.
                                            Dim halfMonthStart As Date = New Date(Now.Year, Now.Month, 1)
                                            If (day16 < Now.Day) Then
                                                halfMonthStart = New Date(Now.Year, Now.Month, day16)
                                            End If
                                            If (forceSend <> 0) Or (Date.Compare(lastSendDate.Date, halfMonthStart.Date) < 0) Then
                                                'CANDIDATE: last send date is before the reference date
                                                bSendReport = True
                                                ' A catch-up send on any other day covers 16 days.
                                                DaysBack = 16
                                            End If
                                        End If
                                    End If

                                Case 30.0 '1 month
                                    ' Example: a row last sent on any day of the previous month is
                                    ' due on any day of this month. A row last sent in December is
                                    ' due in January because its year is lower. A row sent earlier
                                    ' this month is not due.
                                    bSendReport = (forceSend <> 0) Or ((lastSendDate.Date < Now.Date) And ((lastSendDate.Year < Now.Year) Or (lastSendDate.Month < Now.Month)))
                                    firstOfThisMonth = New Date(Now.Year, Now.Month, 1)
                                    ' Seven days before the 1st always falls in the previous
                                    ' month, so DaysBack is that month's length, e.g. February's
                                    ' length when run in March.
                                    dayInPreviousMonth = DateAdd(DateInterval.Day, -7, firstOfThisMonth)
                                    DaysBack = DateTime.DaysInMonth(dayInPreviousMonth.Year, dayInPreviousMonth.Month)

                                Case 90.0  ' 3 months -> last day of the quarter -> March 31, June 30, Sept 30, Dec 31
                                    ' Due in a quarter's first month, once: the last send is before
                                    ' the 1st of this month.
                                    bSendReport = (forceSend <> 0) Or (((Now.Month = 1) Or (Now.Month = 4) Or (Now.Month = 7) Or (Now.Month = 10)) And (Date.Compare(lastSendDate.Date, New Date(Now.Year, Now.Month, 1)) < 0))

                                    ' DaysBack is the current month's length, e.g. 30 when run in
                                    ' April.
                                    DaysBack = DateTime.DaysInMonth(Now.Year, Now.Month)

                            End Select

                            ' A row that is not due is not stamped, so the SQL matches it again on
                            ' the next tick.
                            If (bSendReport) Then
                                Dim emailAddress As String
                                Dim bEmailAddressIsBlank As Boolean

                                ' Column 5 is USER_EMAIL. The SQL drops rows with a NULL email
                                ' unless they are forced, so a blank address here comes from a
                                ' forced row.
                                bEmailAddressIsBlank = IsDBNull(dbReader.GetValue(5))
                                If (bArchiveOnly_noEmails = False) And bEmailAddressIsBlank Then
                                    File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": error******** email requested but Weblink user has no email address configured" & vbCrLf)

                                End If

                                emailAddress = ""
                                If Not bEmailAddressIsBlank Then
                                    emailAddress = CStr(dbReader.GetValue(5))
                                End If

                                ' Archive-only mode skips every check. Otherwise a blank user
                                ' email, a blank sender, password, server or return address, or a
                                ' port outside 0 to 65532 sends the row to the error log branch.
                                If (bArchiveOnly_noEmails = True) Or Not (bEmailAddressIsBlank Or senderPassword = "" Or senderEmail = "" Or smtpServer = "" Or
                                                                            portNumber < 0 Or portNumber > 65532 Or returnemail = "") Then

                                    If (DEBUG_MODE_KEY_MILESTONES = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": just inside if with dbreader of iuseremail" & vbCrLf)

                                    If (DEBUG_MODE_LINE_DETAIL = True) Then
                                        If (bArchiveOnly_noEmails = True) Then
                                            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Creating report " & dbReader.GetValue(1) & vbCrLf)
                                        Else
                                            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Sending " & dbReader.GetValue(1) & " on port #" & portNumber & " on " & smtpServer & vbCrLf)
                                        End If
                                    End If
                                    If (DEBUG_MODE_LINE_DETAIL = True) And (bArchiveOnly_noEmails = False) Then
                                        File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": senderEmail  = " & senderEmail & vbCrLf)
                                    End If

                                    ' The arguments are LOCATION, FILENAME, the address, the span
                                    ' and the SMTP settings, then the frequency, the span flag,
                                    ' whether to email, USER_ID and the port. An empty return
                                    ' string is treated as success.
                                    errorOutputReturnFromReport = sendReport(CStr(dbReader.GetValue(0)), CStr(dbReader.GetValue(1)), emailAddress, DaysBack, doSSL, returnemail, smtpServer, portNumber, senderEmail, senderPassword, frequency, bUseDefaultSpan, Not bArchiveOnly_noEmails, CStr(dbReader.GetValue(4)), weblinkPortNumber)

                                    If (errorOutputReturnFromReport = "") Then
                                        'successful delivery, as per the chedule
                                        UpdateSubscriptionTimestamp(CInt(dbReader.GetValue(3)))
                                    Else
                                        ' The match is case-insensitive. Any other error is only
                                        ' logged, and LASTSEND is left unchanged, so the row is
                                        ' tried again on the next tick.
                                        If (errorOutputReturnFromReport.ToLower.IndexOf("does not exist") > -1) Then
                                            setMissing(CInt(dbReader.GetValue(3)))
                                        Else

                                            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": " & errorOutputReturnFromReport & Environment.NewLine)
                                        End If
                                    End If


                                Else
                                    Dim errString As String

                                    errString = ""
                                    ' Only a blank password is named; other missing settings give
                                    ' the generic message.
                                    If (senderPassword = "") Then errString = ", blank password "

                                    File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": error******** email settings are incomplete" & errString & ", " & dbReader.GetValue(1) & " not sent" & vbCrLf)
                                End If

                            End If
                        End If
' Target of the GoTo above, at the end of the loop body.
skipSend:
                    End While

                    ' This path runs only when the loop ends normally; after an exception, the
                    ' Finally closes the connection.
                    dbReader.Close()
                    oCmd.Dispose()

                    mainDBconnection.Close()
                Else
                    File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Could not open database" & vbCrLf)
                End If
            Else
                File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": too early" & Environment.NewLine)
            End If
            ' A bare timestamp line marks the end of each tick that got this far in the log.
            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ":" & Environment.NewLine)

        Catch ex As Exception
            ' After an exception is logged, the Finally still clears skipProcessing and re-arms
            ' the timer.
            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": Error in TimerFireEvent" & Environment.NewLine)
            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": " & ex.ToString() & Environment.NewLine)

        Finally
            If (bThisTickRuns) Then
                ' Closing the connection also ends the reader and command that an error left open.
                If Not (mainDBconnection Is Nothing) Then mainDBconnection.Close()
                skipProcessing = False
                ' A paused service stays disarmed until OnContinue resets the timer.
                If Not (bPaused) Then oTimer.Change(TIMER_INTERVAL, TIMER_INTERVAL)
            End If
            If (DEBUG_MODE_TIMER_FIRE = True) Then File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": EXIT " & Environment.NewLine)
        End Try

    End Sub
    ''' <summary>
    ''' Uses late-bound WMI to list every Win32_Service and returns a boxed Boolean that is True if
    ''' any service Name equals svcName. It does not stop at the first match.
    ''' </summary>
    Function isServiceInstalled(ByVal svcName) As Object
        Dim objWMIService As Object
        Dim colItems As Object
        Dim objItem As Object
        Dim strComputer As String
        Dim matchFound As Object

        strComputer = "."

        ' "." names the local machine.
        objWMIService = GetObject("winmgmts:\\" & strComputer & "\root\CIMV2")
        matchFound = False

        colItems = objWMIService.ExecQuery("SELECT * from Win32_Service")

        For Each objItem In colItems
            If objItem.Name = svcName Then
                matchFound = True
            End If
        Next objItem

        Return matchFound
    End Function

    ''' <summary>
    ''' Opens the WebLink database, the one the setup program opens, into the given connection.
    ''' A failure is logged; a service has no desktop to show it on.
    ''' </summary>
    Private Shared Function openDB(ByRef connection As FbConnection) As Boolean
        Try
            Dim builder As New FbConnectionStringBuilder()
            builder.DataSource = "localhost"
            builder.Database = ASI_FOLDER & "WebLink\System.3\_WEBLINK.FDB"
            builder.UserID = "SYSDBA"
            builder.Password = "masterkey"
            builder.Dialect = 3
            connection = New FbConnection(builder.ToString())
            connection.Open()
            Return connection.State = ConnectionState.Open
        Catch ex As Exception
            File.AppendAllText(LogFileName, Format(Now, "hh:mm:sst").ToLower() & ": openDB: " & ex.Message & Environment.NewLine)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stamps the subscription just sent, and clears FORCE_SEND so a forced row goes once.
    ''' </summary>
    Private Shared Sub UpdateSubscriptionTimestamp(ByVal subIndex As Integer)
        updateSubscription("UPDATE CSV_SUBSCRIPTIONS SET LASTSEND = CURRENT_TIMESTAMP, FORCE_SEND = 0 WHERE SUBINDEX = @subIndex", subIndex)
    End Sub

    ''' <summary>
    ''' Marks the subscription whose report file does not exist, and clears FORCE_SEND.
    ''' </summary>
    Private Shared Sub setMissing(ByVal subIndex As Integer)
        updateSubscription("UPDATE CSV_SUBSCRIPTIONS SET MISSING = 1, FORCE_SEND = 0 WHERE SUBINDEX = @subIndex", subIndex)
    End Sub

    ''' <summary>
    ''' Uses its own local connection, so the update can run while TimerEventProcessor's reader is
    ''' still open on mainDBconnection. If openDB fails, nothing is updated and the row stays due.
    ''' An exception from ExecuteNonQuery reaches the caller's Catch and ends that tick's loop.
    ''' </summary>
    Private Shared Sub updateSubscription(ByVal sSQL As String, ByVal subIndex As Integer)
        Dim connection As FbConnection = Nothing
        If (openDB(connection)) Then
            Using oCmd As New FbCommand(sSQL, connection)
                ' subIndex is the SUBINDEX value the loop read from column 3.
                oCmd.Parameters.AddWithValue("@subIndex", subIndex)
                oCmd.ExecuteNonQuery()
            End Using
            connection.Close()
        End If
    End Sub
End Class
