' Sends one HTML mail over SSL through SMTP using the given server, port, timeout and sender
' credentials, and can attach a file. Each outcome, whether success or a caught exception, is
' returned as an ExecutionResult. It is also stored in the shared LastExecutionResult, so the
' latest call's result can be read later.
Imports System.Net.Mail

Public Module MailHelper
    ''' <summary>
    ''' Overwritten by every SendMail call and shared across all callers.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult

    Public Function SendMail(MailTo As String, MailSubject As String,
                            MailMessage As String, MailAttachmentPath As String,
                            MailFrom As String, MailSmtp As String, MailSmtpPort As String,
                             MailTimeOut As Integer,
                             SenderMailAddress As String,
                             SenderMailPassword As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Try
            Using Letter As New MailMessage


                Letter.From = New MailAddress(SenderMailAddress)
                Letter.To.Add(MailTo)
                Letter.Subject = MailSubject
                Letter.Body = MailMessage
                Letter.IsBodyHtml = True

                ' An empty path skips the attachment; a missing file throws and is reported as
                ' FAILED.
                If MailAttachmentPath <> "" Then
                    Letter.Attachments.Add(New System.Net.Mail.Attachment(MailAttachmentPath))
                End If


                Using Sender As New SmtpClient
                    Sender.Host = MailSmtp
                    ' The string port is converted implicitly; non-numeric text throws and lands
                    ' in the catch.
                    Sender.Port = MailSmtpPort
                    Sender.Timeout = MailTimeOut
                    Sender.UseDefaultCredentials = True
                    Sender.EnableSsl = True

                    Dim NetworkCredential As New System.Net.NetworkCredential(SenderMailAddress, SenderMailPassword)
                    Sender.Credentials = NetworkCredential


                    Sender.Send(Letter)
                End Using
            End Using

            Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            Result.MessageException = ex.Message
            Result.Result = RESULTTYPE.FAILED
        End Try

        MailHelper.LastExecutionResult = Result
        Return Result
    End Function

End Module
