''' <summary>
''' Sends the queued e-mails through the host's <see cref="CommonModule.EmailTask">EmailTask</see>
''' and tells the caller how the sending ended; the caller shows the message.
''' </summary>
Public NotInheritable Class EmailHelper

    Public Enum EmailSendState
        ''' <summary>EmailTask sent the mail.</summary>
        Success
        ''' <summary>EmailTask failed with an error other than an SMTP one.</summary>
        ErrorWhileSendingReport
        ''' <summary>The SMTP server refused the mail or could not be reached.</summary>
        SendingErrorRetry
        ''' <summary>No mail went out: the queue is empty or the SMTP configuration check failed.</summary>
        Timeout
    End Enum

    ''' <summary>
    ''' Send email task - gets email object from <see cref="CommonModule.EmailQueue">EmailQueue</see> end delegates its sending to <see cref="CommonModule.EmailTask">EmailTask</see> in CommonModule
    ''' </summary>
    Public Shared Function SendMailTask() As EmailSendState
        Return SendMailTask(Nothing)
    End Function

    ''' <summary>
    ''' The same, handing back the mail taken from the queue.
    ''' </summary>
    Public Shared Function SendMailTask(ByRef Mail As EmailFields) As EmailSendState
        If CommonModule.EmailQueue.Count = 0 OrElse Not CommonModule.CheckSMTPConfig() Then Return EmailSendState.Timeout

        ' The mail leaves the queue before sending, so a failed send does not put it back.
        Mail = CType(CommonModule.EmailQueue.Dequeue(), EmailFields)
        For Each at As EmailFields.Attachment In Mail.Attachments
            ' Rewinds the stream so it is read from its first byte.
            at.Stream.Position = 0

            ' The limit is 25 * 1024 * 1024 = 26,214,400 bytes per attachment.
            If at.Stream.Length > 25 * 1024 * 1024 Then Throw New Exception
        Next

        Try
            CommonModule.EmailTask(Mail)
            Return EmailSendState.Success
        Catch ex As Exception When TypeOf ex Is Net.Mail.SmtpException OrElse TypeOf ex Is Net.Mail.SmtpFailedRecipientException
            WriteError(ex, "EmailHelper.SendMailTask")
            Return EmailSendState.SendingErrorRetry
        Catch ex As Exception
            WriteError(ex, "EmailHelper.SendMailTask")
            Return EmailSendState.ErrorWhileSendingReport
        Finally
            ' Runs after a successful or failed send.
            For Each at As EmailFields.Attachment In Mail.Attachments
                If at.Stream IsNot Nothing Then
                    at.Stream.Close()
                    at.Stream.Dispose()
                End If
            Next
        End Try
    End Function

End Class
