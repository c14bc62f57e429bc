Imports System.Security
Imports System.Security.Permissions
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Text.RegularExpressions.Regex

''' <summary>
''' Runs a report through the local reporting server and mails the resulting CSV.
''' </summary>
Module Reports
    Public REFERENCE_START_DATE As Date

	''' <summary>
	''' Periods are in seconds. For example, DAYS16 = 16 × 86400 = 1382400.
	''' </summary>
	Private Const ONE_WEEK As Integer = 604800 ' 1 week
	Private Const DAYS15 As Integer = 1296000
	Private Const DAYS16 As Integer = 1382400
	Private Const DAYS98 As Integer = 8467200

	Private Const ONE_HOUR As Integer = 3600
	Private Const ONE_DAY As Integer = 86400
	''' <summary>
	''' 30 × 86400 = 2592000 seconds.
	''' </summary>
	Private Const WL_MONTH As Long = 2592000

	''' <summary>
	''' Returns "" on success, otherwise error text. The frequency codes are 1 daily, 7.1 weekly
	''' from Monday, 7.6 weekly from Saturday, 15 twice monthly, 30 monthly and 90 quarterly. Any
	''' other value runs the report unchanged.
	''' </summary>
	Public Function sendReport(ByVal reportpath As String, _
							   ByVal reportfile As String, _
							   ByVal email As String, _
							   ByVal reportlength As Integer, _
							   ByVal doSSL As Boolean,
							   ByVal returnemail As String,
							   ByVal smtpServer As String,
							   ByVal portNumber As Integer,
							   ByVal senderEmail As String,
							   ByVal senderPassword As String,
								 ByVal frequency As Double,
								 ByVal UseDefaultTimespan As Boolean,
								 ByVal sendEmails As Boolean,
								 ByVal thisUserID As String,
								 ByVal weblinkPort As Integer) As String

        Dim msg As String = ""

        ' A bare "LEN=" or "END=" means no new value was computed, so the read loop keeps the line
        ' from the report file.
        Dim lenLine As String = "LEN="
        Dim endLine As String = "END="
        Dim divLine As String = "DIV="
        Dim dt As Date = Now
        Dim rewriteTimes As Boolean = False
        Dim lengthInMonths As Integer

        Dim sr As StreamReader = Nothing
        Dim sw As StreamWriter = Nothing
        Dim otherLines As String = ""

        If reportpath <> "" Then
            reportpath &= "\"
        End If

        Dim reportFilespecOriginal = Constants.ASI_FOLDER & "WebLink\System.3\History\Reports\" & reportpath & reportfile & ".rpt"
        Dim reportFilespecNew As String = Constants.ASI_FOLDER & "WebLink\System.3\History\Reports\" & reportpath & reportfile & "_Scheduled_Report" & ".rpt"

		' Nothing here writes this file. The mail step only looks for this exact name with today's
		' date.
		Dim csvFileName As String = Constants.ASI_FOLDER & "WebLink\System.3\History\Reports\" & reportpath & reportfile & "_Scheduled_Report" & Format(Date.Now(), "-yyyy-MM-dd") & ".csv"
		Dim reportFrequency As String = ""

		''' Change the START/END/LEN times to meet reporting period needs
		Try
			' A Double is compared exactly, so weekly reports need exactly 7.1 or 7.6.
			Select Case frequency
					''' daily report
				Case 1
					reportFrequency = "(daily)"
				Case 7.1, 7.6
					''' weekly
					reportFrequency = "(weekly)"
					''' 604,800 seconds in a week  (7 days times 24 hours times 60 minutes times 60 seconds)
					lenLine = "LEN=" & ONE_WEEK
					Dim dow As DayOfWeek = DayOfWeek.Monday
					If frequency = 7.6 Then
						dow = DayOfWeek.Saturday
					Else
						dow = DayOfWeek.Monday
					End If
					''' search back for the previous Saturday (7.6) or Monday
					Do Until dt.DayOfWeek = dow
						' Steps back at most six days. If today is already the target weekday,
						' today is kept.
						dt = DateAdd(DateInterval.Day, -1, dt)
					Loop

					''' change the date to be the first minute of the run day
					dt = New DateTime(dt.Year, dt.Month, dt.Day, 0, 0, 0)
					' END is the seconds from REFERENCE_START_DATE to 08:00 on that day. On a
					' Wednesday, the Monday variant ends on Monday at 08:00 and starts 604800
					' seconds earlier.
					endLine = "END=" & DateDiff(DateInterval.Second, REFERENCE_START_DATE, New DateTime(dt.Year, dt.Month, dt.Day, 8, 0, 0))
					''' this flag dictates whether the report file is rewritten with the new times
					rewriteTimes = True
				Case 15
					''' reporting period changes on the 1st and the 15th of each month
					reportFrequency = "(bi-weekly)"
					''' get current month
					Dim currentDate As Date = Now()
					Dim iDaysNow As Integer = DateTime.DaysInMonth(currentDate.Year, Date.Now().Month)
					iDaysNow = 31
					Dim iCutOffDay As Integer = iDaysNow / 2 + 1
					' The length is always 16 days, whichever half of the month is reported.
					lenLine = "LEN=" & DAYS16

					' On the 1st the period ends at 08:00 that day. On any other day it ends at
					' 08:00 on the 15th of the current month.
					If (Date.Now().Day = 1) Then
						''' the period ends on the 1st of this month

						endLine = "END=" & DateDiff(DateInterval.Second, REFERENCE_START_DATE,
													New DateTime(Now().Year, Date.Now().Month, Date.Now().Day, 8, 0, 0))
					Else
						''' the period ends on the 15th of this month
						endLine = "END=" & DateDiff(DateInterval.Second, REFERENCE_START_DATE,
							New DateTime(Now().Year, Date.Now().Month, 15, 8, 0, 0))

					End If
					''' this flag dictates whether the report file is rewritten with the new times
					rewriteTimes = True

				Case 30
					reportFrequency = "(monthly)"
					''' monthly
					''' the period ends on the first of this month

					Dim firstOfThisMonthAt8 As Date = New DateTime(Now().Year, Date.Now().Month, 1, 8, 0, 0)

					' The period ends at 08:00 on the 1st of this month.
					endLine = "END=" & DateDiff(DateInterval.Second, REFERENCE_START_DATE, firstOfThisMonthAt8)

					''' subtract 7 days from the first of this month to land in the PREVIOUS month
					Dim dayInPreviousMonth As Date = New DateTime(Now().Year, Date.Now().Month, 1)
					' Seven days before the 1st always falls in the previous month, including
					' December of the prior year. A 30-day month gives 30 × 86400 + 7200 =
					' 2599200.
					dayInPreviousMonth = DateAdd(DateInterval.Day, -7, dayInPreviousMonth)

					''' the length of the previous month plus 2 hours
					lenLine = "LEN=" & (DateTime.DaysInMonth(dayInPreviousMonth.Year, dayInPreviousMonth.Month) * ONE_DAY + 7200)

					''' this flag dictates whether the report file is rewritten with the new times
					rewriteTimes = True
				' LEN is fixed at 8467200 + 7200 = 8474400 seconds, whatever the month lengths
				' are.
				Case 90
					''' quarterly
					reportFrequency = "(quarterly)"
					''' the period ends on the first of this month
					Dim fourMonthsEarlier As Date
					Dim firstOfThisMonthAt8 As Date = New DateTime(Now().Year, Date.Now().Month, 1, 8, 0, 0)

					endLine = "END=" & DateDiff(DateInterval.Second, REFERENCE_START_DATE, firstOfThisMonthAt8)

					''' subtract 4 months from firstOfThisMonthAt8
					fourMonthsEarlier = DateAdd(DateInterval.Month, -4, firstOfThisMonthAt8)

					''' add days until the new date is the first of the month
					Do Until fourMonthsEarlier.Day = 1
						fourMonthsEarlier = DateAdd(DateInterval.Day, 1, fourMonthsEarlier)
					Loop
					''' 98 days (3 months = about 90 days) plus 2 hours (7200)
					lenLine = "LEN=" & (DAYS98 + 7200)
					''' this flag dictates whether the report file is rewritten with the new times
					rewriteTimes = True
			End Select

			Dim quotedReportToRun As String = ""
			Dim reportToRun As String = ""

			' The file is rewritten only for a recognised frequency when UseDefaultTimespan is
			' set. Otherwise the original runs as is.
			If rewriteTimes = True And UseDefaultTimespan Then
				If File.Exists(reportFilespecOriginal) = False Then
					File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": report (" & reportFilespecOriginal & ") does not exist " & vbCrLf)
					msg = "Report (" & reportFilespecOriginal & ") does not exist"
					Return msg
				End If
				sr = New StreamReader(reportFilespecOriginal)

				''' WL_MONTHs are computed as approximately 2592000 seconds (30 days)

				Dim configtext As String = ""
				''' LEN and END will be the keynames
				Do While sr.EndOfStream = False
					configtext = sr.ReadLine

					If Not configtext Is Nothing Then
						' Keys are matched after trimming and ignoring case.
						If (configtext.Trim.ToUpper.IndexOf("LEN=") = 0) Then

							If IsNumeric(configtext.Trim.Substring(4)) Then
								Dim lengthInSeconds As Long = (configtext.Trim.Substring(4))
								If (Not (lengthInSeconds Mod WL_MONTH)) <> 0 Then
									''' convert seconds to WL_MONTHs
									lengthInMonths = lengthInSeconds / WL_MONTH
								End If
							End If
							' A computed value takes precedence. The file's own line is used only
							' when nothing was computed, as for daily reports, and then only the
							' first matching line.
							If lenLine = "LEN=" Then
								lenLine = configtext
							End If

						ElseIf (configtext.Trim.ToUpper.IndexOf("END=") = 0) Then

							If endLine = "END=" Then
								endLine = configtext
							End If

						Else
							' All other lines are kept in their original order.
							otherLines &= configtext & vbCrLf
						End If
					End If
				Loop
				sr.Close()

				''' write the new times to a new file instead of the original
				sw = New StreamWriter(reportFilespecNew)
				' The new file starts with END, then LEN, then the remaining lines. A key absent
				' from both sources is written bare.
				sw.WriteLine(endLine)
				sw.WriteLine(lenLine)
				sw.WriteLine(otherLines)
				sw.Close()

				reportToRun = reportFilespecNew

				' The quoted path is used only in log text.
				quotedReportToRun = """" & reportFilespecNew & """"
			Else

				reportToRun = reportFilespecOriginal

				quotedReportToRun = """" & reportFilespecOriginal & """"

				' An unchanged report yields a CSV name without "_Scheduled_Report".
				csvFileName = Constants.ASI_FOLDER & "WebLink\System.3\History\Reports\" & reportpath & reportfile & Format(Date.Now(), "-yyyy-MM-dd") & ".csv"
			End If

			If File.Exists(reportToRun) Then
				Dim response As System.Net.WebResponse
				' The report path goes into the query string as is, spaces and backslashes
				' included.
				Dim wlURL As String = "http://localhost:" & main.weblinkPortNumber & "/?sys=-report " & reportToRun
				Dim request As Net.WebRequest = System.Net.WebRequest.Create(wlURL)

				File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": Weblink post:" & wlURL & vbCrLf)

				' Set the Method property of the request to POST.
				request.Method = "POST"

				' Set the Timeout property of the request to one minute.
				request.Timeout = 60000

				' Create POST data and convert it to a byte array.

				Dim postData As String = ""
				' The server is driven by the URL alone, so an empty body is posted with length 0.
				Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData)

				' Set the ContentType property of the WebRequest.
				request.ContentType = ""
				' Set the ContentLength property of the WebRequest.
				request.ContentLength = byteArray.Length
				' Get the request stream.
				Dim dataStream As Stream = request.GetRequestStream()
				' Write the data to the request stream.
				dataStream.Write(byteArray, 0, byteArray.Length)
				' Close the Stream object.
				dataStream.Close()
				' Get the response.
				response = request.GetResponse()

				' Log the status. 
				File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": response status from Weblink post:" & (CType(response, Net.HttpWebResponse)).StatusDescription & vbCrLf)

				' Get the stream containing content returned by the server.
				dataStream = response.GetResponseStream()
				' Open the stream using a StreamReader for easy access.
				Dim reader As New StreamReader(dataStream)
				' Read the content.
				Dim responseFromServer As String = reader.ReadToEnd()
				' Log the content.
				File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": response body from Weblink post:" & responseFromServer & vbCrLf)

				' Clean up the streams.
				reader.Close()
				dataStream.Close()

				' The mail step runs right after the response and only checks whether the CSV
				' exists.
				File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": report file = " & reportToRun & vbCrLf)
			Else
				' This is logged but not returned, so the mail step reports the missing CSV.
				File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": report (" & quotedReportToRun & ") does not exist " & vbCrLf)
			End If
		Catch ex As Exception
			' Any failure returns before mailing. Finally still runs.
			File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": error shelling process " & ex.Message & vbCrLf)
			msg = ex.Message
			Return msg
		Finally
			''' this filecheck prevents lingering files from accumulating, possibly taking up disk space
			If Not sr Is Nothing Then sr.Close()
			If Not sw Is Nothing Then sw.Close()
			' The temporary copy is deleted on every path, including early returns, so each run
			' rebuilds it from the original.
			If File.Exists(reportFilespecNew) Then File.Delete(reportFilespecNew)
		End Try

        ''' for debugging purposes.
        File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": SendEmails " & sendEmails & vbCrLf)

        ''' only send the email if sendEmails is true
        If sendEmails Then

            Dim myMailHandler As mySendMail = New mySendMail()
            ' With sendEmails False, no check is made and "" is returned.
            If File.Exists(csvFileName) = False Then
                If File.Exists(reportFilespecOriginal) = False Then
                    msg = "Report (" & reportFilespecOriginal & ") does not exist"
                Else
                    ' The report exists, but no CSV was produced today.
                    msg = "Error creating attachment from CSV file (" & csvFileName & ")"
                End If

                File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & msg & vbCrLf)
            Else
                ' The From address is returnemail, while the SMTP login uses senderEmail.
                Dim result As String = myMailHandler.SendMessage("Reports data " & reportFrequency & " - " & reportfile, "CSV data for the report named """ & reportfile & """ is attached", returnemail, email, "", csvFileName, doSSL, smtpServer, portNumber, senderEmail, senderPassword)

                msg = result
            End If

        End If
        Return msg
    End Function

    Function ConvertToSecureString(ByVal str As String)
        Dim securePass As SecureString = New SecureString()
        Dim chars() As Char = str.ToCharArray()
        For Each c As Char In chars : securePass.AppendChar(c) : Next
        Return securePass
    End Function

    Public Sub RunNotepadAsAdministrator()

        Dim userName As String = "Administrator"

        Dim password As SecureString = ConvertToSecureString("my password")
        Const domain As String = Nothing
        Dim program As String = "notepad.exe"

        Try
            System.Diagnostics.Process.Start(program, userName, password, domain)
        Catch ex As Exception
        End Try
    End Sub

End Module
