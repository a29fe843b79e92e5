Namespace Xen.Backup.MailSytem
    ''' <summary>
    ''' A mail to the recipients of the SMTP settings (XENBackupSettings), sent through System.Net.Mail.
    ''' </summary>
    Public Class XENBackupMail
        Public Property Subject As String = String.Empty
        Public Property Body As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub New(ByVal Subject As String)
            Me.Subject = Subject
        End Sub

        ''' <summary>
        ''' Recipients are separated by ";" or ",". Returns False when the mail could not be sent.
        ''' </summary>
        Public Function Send() As Boolean
            Try
                Using Mail As New Net.Mail.MailMessage, Client As New Net.Mail.SmtpClient(XENBackupSettings.SMTPServer, XENBackupSettings.SMTPPort)
                    Mail.From = New Net.Mail.MailAddress(XENBackupSettings.SMTPSender, XENBackupSettings.SMTPSenderDisplayName)
                    For Each Recipient As String In XENBackupSettings.SMTPRecipients.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                        Mail.To.Add(Recipient.Trim)
                    Next
                    Mail.Subject = Subject
                    Mail.Body = Body
                    If XENBackupSettings.SMTPUserName <> String.Empty Then Client.Credentials = New Net.NetworkCredential(XENBackupSettings.SMTPUserName, XENBackupSettings.SMTPPassword)
                    Client.Send(Mail)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
