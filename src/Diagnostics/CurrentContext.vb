Namespace Diagnostics

    ''' <summary>
    ''' Tracing and error reports for the request being served.
    ''' </summary>
    Public Class CurrentContext

        ''' <summary>
        ''' Writes a line to the request's trace (trace.axd when tracing is on in Web.config).
        ''' </summary>
        Public Shared Sub AddTraceInfo(className As String, methodName As String, data As String)
            Web.HttpContext.Current.Trace.Write(className, methodName & " " & data)
        End Sub

        ''' <summary>
        ''' Mails the exception to the address in the ErrorMailTo setting, through the SMTP server
        ''' of Web.config's mail settings.
        ''' </summary>
        Public Shared Sub SendErrorEmail(exception As Exception)
            Dim settings = Configuration.ConfigurationManager.AppSettings
            Dim request = Web.HttpContext.Current.Request
            Using message As New Net.Mail.MailMessage(settings("ErrorMailFrom"), settings("ErrorMailTo"))
                message.Subject = "Error on " & request.Url.AbsolutePath
                message.Body = "User: " & Web.HttpContext.Current.User.Identity.Name & vbCrLf & exception.ToString()
                Using client As New Net.Mail.SmtpClient()
                    client.Send(message)
                End Using
            End Using
        End Sub

    End Class

End Namespace
