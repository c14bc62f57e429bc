' Stand-in for the reporting application WebLink, which is not to be had here. It listens on
' localhost at the port given as its first argument, else at the default the add-in's settings
' row holds, and serves the one call the service makes: POST /?sys=-report <report file>. It
' reads the report's END= and LEN= lines and writes, beside the report, the CSV that WebLink
' would: <report name less .rpt>-yyyy-MM-dd.csv for today, with the period's start and end and
' the report's other lines as rows.
Imports System.IO
Imports System.Net
Imports System.Text

Module WebLink

    Private Const DEFAULT_PORT As Integer = 8080
    ' END= and LEN= are seconds, END= counted from this date.
    Private ReadOnly REFERENCE_START_DATE As New Date(1970, 1, 1)

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & If(args.Length > 0, args(0), CStr(DEFAULT_PORT)) & "/")
        listener.Start()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim query As String = Uri.UnescapeDataString(context.Request.Url.Query)
            Dim body As String
            If context.Request.HttpMethod <> "POST" OrElse Not query.StartsWith("?sys=-report ") Then
                context.Response.StatusCode = 400
                body = "Unknown request " & query
            Else
                Dim reportFile As String = query.Substring("?sys=-report ".Length)
                If File.Exists(reportFile) Then
                    body = "Report written to " & RunReport(reportFile)
                Else
                    context.Response.StatusCode = 404
                    body = "Report (" & reportFile & ") does not exist"
                End If
            End If
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Writes the report's CSV beside it and returns the CSV's name.
    ''' </summary>
    Function RunReport(ByVal reportFile As String) As String
        Dim periodEnd As Long = 0
        Dim periodLength As Long = 0
        Dim rows As New List(Of String)
        For Each line As String In File.ReadAllLines(reportFile)
            Dim setting As String = line.Trim()
            If setting.ToUpper().StartsWith("END=") Then
                periodEnd = CLng(setting.Substring(4))
            ElseIf setting.ToUpper().StartsWith("LEN=") Then
                periodLength = CLng(setting.Substring(4))
            ElseIf setting <> "" Then
                rows.Add(setting)
            End If
        Next
        rows.Insert(0, "Start," & REFERENCE_START_DATE.AddSeconds(periodEnd - periodLength).ToString("yyyy-MM-dd HH:mm:ss"))
        rows.Insert(1, "End," & REFERENCE_START_DATE.AddSeconds(periodEnd).ToString("yyyy-MM-dd HH:mm:ss"))

        Dim csvFile As String = reportFile.Substring(0, reportFile.Length - ".rpt".Length) & Format(Today, "-yyyy-MM-dd") & ".csv"
        File.WriteAllLines(csvFile, rows)
        Return csvFile
    End Function

End Module
