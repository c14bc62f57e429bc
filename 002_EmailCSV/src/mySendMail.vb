' Sends one plain-text email with one file attached through an SMTP server, using the given sender
' credentials and optional SSL. SendMessage builds the message, sets up the client, and sends
' synchronously. Its Finally block disposes whichever of attachment, message and client were
' created. It returns an empty string on success, or the exception message and stack trace on
' failure. SmtpClient_OnCompleted turns an async completion error into text in the same way.
Imports System.Net.Mail


Public Class mySendMail

    ''' <summary>
    ''' Each SendMessage call overwrites this field and disposes it at the end, so one instance
    ''' should not send from two threads at once.
    ''' </summary>
    Private message As MailMessage

    Function SendMessage( _
                          ByVal subject As String, _
                          ByVal messageBody As String, _
                          ByVal fromAddress As String, _
                          ByVal toAddress As String, _
                          ByVal ccAddress As String, _
                          ByVal attachfilepath As String, _
                          ByVal doSSL As Boolean, _
                          ByVal smtpServer As String, _
                          ByVal portNumber As Integer,
    ByVal senderEmail As String,
    ByVal senderPassword As String) As String

        Dim msg As String = ""
        Dim smtp As SmtpClient = Nothing
        Dim attach As Attachment = Nothing
        Try
            System.IO.File.AppendAllText(main.LogFileName, Format(Now, "hh:mm:sst").ToLower & ": begin email processing" & vbCrLf)

            ' create a new mail message
            message = New MailMessage(fromAddress, toAddress, subject, messageBody)
            If (ccAddress <> "") Then message.CC.Add(ccAddress)

            ' create an instance of the SmtpClient class for specifying the SMTP server
            smtp = New SmtpClient(smtpServer, portNumber)

            smtp.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network

            Dim objCredential As New System.Net.NetworkCredential(
                                            senderEmail,
                                            senderPassword
                                      )
            ' Default credentials are turned off so the server gets the given sender account and
            ' password.
            smtp.UseDefaultCredentials = False
            smtp.Credentials = objCredential

            ' The attachment opens the file at attachfilepath. A missing file throws here and
            ' comes back through msg.
            attach = New Attachment(attachfilepath)

            message.Attachments.Add(attach)
            message.IsBodyHtml = False

            ' send the message
            smtp.EnableSsl = doSSL

            smtp.Send(message)

        Catch ex As Exception
            msg = ex.Message & vbCrLf & ex.StackTrace
        Finally
            ' Not every runtime's MailMessage.Dispose closes the attached file, so the attachment is
            ' disposed too.
            If Not (attach Is Nothing) Then attach.Dispose()
            If Not (message Is Nothing) Then message.Dispose()
            If Not (smtp Is Nothing) Then smtp.Dispose()
        End Try
        Return msg
    End Function


    Function SmtpClient_OnCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) As String
        Dim msg As String = ""

        If e.Cancelled Then
        End If
        ' A cancelled send with no error still returns an empty string.
        If Not IsNothing(e.Error) Then
            msg = e.Error.ToString()
        End If
        Return msg
    End Function
End Class
