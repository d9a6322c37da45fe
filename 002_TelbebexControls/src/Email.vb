Imports Telbebex.Common
Imports Telbebex.Resources

''' <summary>
''' Containes common subs and functions used for sending email
''' </summary>
Public Class Email

    ''' <summary>
    ''' Send email task - gets email object from <see cref="Telbebex.Common.EmailQueue">EmailQueue</see> end delegates its sending to <see cref="Telbebex.Common.EmailTask">EmailTask</see> in CommonModule
    ''' </summary>
    Public Shared Sub SendMailTask()
        If CommonModule.EmailQueue.Count <> 0 AndAlso CommonModule.CheckSMTPConfig() Then
            ' The mail leaves the queue before sending, so a failed send does not put it back.
            Dim Mail As EmailFields = CType(CommonModule.EmailQueue.Dequeue(), EmailFields)
            For Each at As EmailFields.Attachment In Mail.Attachments
                ' Rewinds the stream so it is read from its first byte.
                at.Stream.Position = 0

                ' The limit is 25 * 1024 * 1024 = 26,214,400 bytes per attachment.
                If at.Stream.Length > 25 * 1024 * 1024 Then Throw New Exception
            Next

            Try
                CommonModule.EmailTask(Mail)
                If Mail.IsMessageBox Then
                    MIMessageBox.Show(Dictionary.GetResource("strEmailSuccess"), Dictionary.GetResource("strSendEmail"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
                Else
                    CommonModule.SetMDITempStatusWithColor(Dictionary.GetResource("strEmailSuccess"), Color.Black)
                End If
            Catch ex As Exception When TypeOf ex Is Net.Mail.SmtpException OrElse TypeOf ex Is Net.Mail.SmtpFailedRecipientException
                WriteError(ex, "Email.SendMailTask")
                If Mail.IsMessageBox Then
                    MIMessageBox.Show(String.Format(Dictionary.GetResource("strEmailSendingError")), Dictionary.GetResource("strAttention"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                Else
                    CommonModule.SetMDITempStatusWithColor(Dictionary.GetResource("strEmailSendingError"), Color.Red)
                End If
            Catch ex As Exception
                WriteError(ex, "Email.SendMailTask")
                ' Any other error always shows a message box, whatever IsMessageBox says.
                MIMessageBox.Show(Dictionary.GetResource("strErrorSendingErrorReport"), Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
            Finally
                ' Runs after a successful or failed send.
                For Each at As EmailFields.Attachment In Mail.Attachments
                    If at.Stream IsNot Nothing Then
                        at.Stream.Close()
                        at.Stream.Dispose()
                    End If
                Next
            End Try
        End If
    End Sub

End Class
