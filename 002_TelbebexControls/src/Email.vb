' Sends the next queued mail through the common helper and tells the user how it ended, either
' with a message box or with coloured status text, as the mail's own IsMessageBox flag chooses.
Imports Telbebex.Common
Imports Telbebex.Resources

''' <summary>
''' Containes common subs and functions used for sending email
''' </summary>
Public Class Email

    ''' <summary>
    ''' Send email task - sends the next mail of <see cref="Telbebex.Common.EmailQueue">EmailQueue</see> through <see cref="Telbebex.Common.EmailHelper.SendMailTask">EmailHelper.SendMailTask</see> and shows how it ended
    ''' </summary>
    Public Shared Sub SendMailTask()
        Dim Mail As EmailFields = Nothing
        ' Mail starts as Nothing and is read after this call in the success and retry branches, so
        ' those branches depend on the helper having set it.
        Select Case EmailHelper.SendMailTask(Mail)
            Case EmailHelper.EmailSendState.Success
                If Mail.IsMessageBox Then
                    MIMessageBox.Show(Dictionary.GetResource("strEmailSuccess"), Dictionary.GetResource("strSendEmail"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
                Else
                    CommonModule.SetMDITempStatusWithColor(Dictionary.GetResource("strEmailSuccess"), Color.Black)
                End If
            Case EmailHelper.EmailSendState.SendingErrorRetry
                If Mail.IsMessageBox Then
                    MIMessageBox.Show(String.Format(Dictionary.GetResource("strEmailSendingError")), Dictionary.GetResource("strAttention"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
                Else
                    ' Red status text marks the failure, against black for success.
                    CommonModule.SetMDITempStatusWithColor(Dictionary.GetResource("strEmailSendingError"), Color.Red)
                End If
            ' Always shows a box, whatever IsMessageBox says, and never reads Mail; any state not
            ' listed here shows nothing.
            Case EmailHelper.EmailSendState.ErrorWhileSendingReport
                MIMessageBox.Show(Dictionary.GetResource("strErrorSendingErrorReport"), Dictionary.GetResource("strErrorCaption"), MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
        End Select
    End Sub

End Class
