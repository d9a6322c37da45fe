Imports System.Net.Mail
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Telbebex.Common
Imports Telbebex.Controls
Imports Telbebex.Resources

Public Class ReportTests

    Private Shared Function Report() As ReportDocument
        Dim doc As New ReportDocument With {.Title = "Sales"}
        For i As Integer = 1 To 60
            doc.Lines.Add("Line " & i)
        Next
        Return doc
    End Function

    ''' <summary>
    ''' The viewer fills the host, which is shown so that its toolbar exists before the tests look
    ''' it up by name.
    ''' </summary>
    Private Shared Function Viewer(ByVal host As Form) As MICrystalViewer
        Dim v As New MICrystalViewer With {.ReportSource = Report(), .Dock = DockStyle.Fill}
        host.Controls.Add(v)
        host.Show()
        Return v
    End Function

    <Fact>
    Public Sub ViewerMailsTheReportToTheAddressOfTheEmailBoxThroughTheHostsEmailTask()
        Dim sent As EmailFields = Nothing, attached As String = Nothing, shown As String = Nothing
        ' Both hooks are shared static state. The SMTP check is forced true so sending goes ahead,
        ' and the email task captures the mail and decodes the attachment bytes as UTF-8 at the
        ' moment of sending.
        CommonModule.CheckSMTPConfig = Function() True
        CommonModule.EmailTask = Sub(m)
                                     sent = m
                                     attached = Encoding.UTF8.GetString(m.Attachments(0).Stream.ToArray())
                                 End Sub
        ' The queue is static and shared by every test, so it is emptied before this test relies
        ' on it.
        CommonModule.EmailQueue.Clear()
        CommonModule.EmailProperties = New EmailFields With {.Subject = "Sales", .IsMessageBox = True}
        CommonModule.EmailProperties.AttachmentFileName = "Sales.pdf"
        Using host As New Form
            ' Buttons(7) is the mail button on the viewer's toolbar.
            Dim bar As ToolBar = CType(Viewer(host).Controls("ViewerToolbar"), ToolBar)
            ' Drive runs the click first, then handles the dialogs in order: the email box, then
            ' the message box that follows sending.
            Drive(Sub() Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(7))),
                  Sub(f)
                      Assert.IsType(Of EmailBox)(f)
                      f.Controls("tbEmail").Text = "client@example.com"
                      ' Format index 1 changes the attachment from the preset Sales.pdf to
                      ' Sales.xls with the Excel media type, as the asserts below show.
                      CType(f.Controls("cbFileFormat"), ComboBox).SelectedIndex = 1
                      Click(f, "btnOK")
                  End Sub,
                  Sub(f) shown = TakeMessage(f))
        End Using
        Assert.Equal("client@example.com", sent.To)
        Assert.Equal("Sales.xls", sent.Attachments(0).FileName)
        Assert.Equal("application/vnd.ms-excel", sent.Attachments(0).Type.MediaType)
        Assert.StartsWith("Sales" & vbCrLf & "Line 1" & vbCrLf, attached)
        Assert.EndsWith("Line 60", attached)
        Assert.Equal(Dictionary.GetResource("strEmailSuccess"), shown)
    End Sub

    <Fact>
    Public Sub ManualZoomOutsideTwentyFiveToFourHundredShowsTheCodesMessage()
        Dim shown As String = Nothing
        Using host As New Form
            ' Buttons(8) carries the zoom drop-down menu, and its item 8 opens the form for typing
            ' a zoom value.
            Dim zoomMenu As ContextMenu = CType(Viewer(host).Controls("ViewerToolbar"), ToolBar).Buttons(8).DropDownMenu
            Drive(Sub() zoomMenu.MenuItems(8).PerformClick(),
                  Sub(f)
                      Assert.IsType(Of MIForm)(f)
                      For Each c As Control In f.Controls
                          ' Every MITextBox on the form gets 500, above the 400 limit.
                          If TypeOf c Is MITextBox Then c.Text = "500"
                      Next
                      CType(f.AcceptButton, Button).PerformClick()
                  End Sub,
                  Sub(f) shown = TakeMessage(f))
        End Using
        ' The message starts with the typed value in single quotes, followed by the resource text.
        Assert.Equal("'500'" & Dictionary.GetResource("strInvalidZoomValue"), shown)
    End Sub

    <Fact>
    Public Sub ViewerLogsASourceItCannotShowAndPassesItOnAsSourceError()
        ' A fresh random folder guarantees that the only *.Log file found below is the one this
        ' test wrote.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ErrorReport.AppPath = folder
        Dim raised As Boolean = False
        Using host As New Form
            ' A file name given as the source is something the viewer cannot show, so its error
            ' path runs while the host is shown.
            Dim v As New MICrystalViewer With {.ReportSource = "Sales.rpt"}
            AddHandler v.SourceError, Sub(s, e) raised = True
            host.Controls.Add(v)
            host.Show()
        End Using
        Assert.True(raised)
        ' The first log file in the folder must name the viewer's error handler exactly as written
        ' here.
        Assert.Contains("Method name: MICritalViewer.BaseCrystalReportViewer_Error", File.ReadAllText(Directory.GetFiles(folder, "*.Log")(0)))
    End Sub

    <Fact>
    Public Sub ExportCrystalReportReturnsTheExportedReport()
        Dim doc As ReportDocument = Report()
        Using exported As MemoryStream = CommonModule.ExportCrystalReport(doc, ExportFormatType.PortableDocFormat)
            ' The helper's stream must hold the same PDF content as exporting the same document
            ' directly; both sides are read as text.
            Assert.Equal(New StreamReader(doc.ExportToStream(ExportFormatType.PortableDocFormat)).ReadToEnd(), Encoding.UTF8.GetString(exported.ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub SendMailTaskHandsTheQueuedMailWithItsAttachmentToTheEmailTask()
        Dim sent As EmailFields = Nothing, attached As String = Nothing, shown As String = Nothing
        CommonModule.CheckSMTPConfig = Function() True
        CommonModule.EmailTask = Sub(m)
                                     sent = m
                                     attached = New StreamReader(m.AttachmentStream).ReadToEnd()
                                 End Sub
        Dim mail As New EmailFields With {.To = "client@example.com", .IsMessageBox = True}
        ' IsMessageBox makes a success message follow the send, which Drive hands to TakeMessage.
        mail.AttachmentFileName = "Offer.pdf"
        ' Left at its end: the task rewinds it.
        mail.AttachmentStream = New MemoryStream(Encoding.UTF8.GetBytes("offer"), False)
        mail.AttachmentStream.Position = 5
        CommonModule.EmailQueue.Clear()
        CommonModule.EmailQueue.Enqueue(mail)
        ' SendMailTask runs inside Drive because it shows a success message.
        Drive(Sub() Email.SendMailTask(), Sub(f) shown = TakeMessage(f))
        Assert.Same(mail, sent)
        Assert.Equal("offer", attached)
        Assert.Equal(Dictionary.GetResource("strEmailSuccess"), shown)
        ' After sending, the queue is empty, and CanRead is false because the attachment stream
        ' has been closed.
        Assert.Equal(0, CommonModule.EmailQueue.Count)
        Assert.False(mail.AttachmentStream.CanRead)
    End Sub

    <Fact>
    Public Sub SendMailTaskShowsAnSmtpFailureInRedInTheStatusBar()
        Dim status As String = Nothing, colour As Color
        CommonModule.CheckSMTPConfig = Function() True
        ' Every send throws SmtpException. The status hook captures the text and colour that would
        ' reach the main window's status bar.
        CommonModule.EmailTask = Sub(m) Throw New SmtpException("refused")
        CommonModule.SetMDITempStatusWithColor = Sub(t, c)
                                                     status = t
                                                     colour = c
                                                 End Sub
        CommonModule.EmailQueue.Clear()
        CommonModule.EmailQueue.Enqueue(New EmailFields With {.To = "client@example.com"})
        ' Called without Drive: an SMTP failure is reported through the status hook, not a dialog.
        Email.SendMailTask()
        Assert.Equal(Dictionary.GetResource("strEmailSendingError"), status)
        Assert.Equal(Color.Red, colour)
    End Sub

    <Fact>
    Public Sub SendMailTaskSendsNothingFromAnEmptyQueueOrWithoutSmtpConfiguration()
        Dim calls As Integer = 0
        CommonModule.EmailTask = Sub(m) calls += 1
        CommonModule.CheckSMTPConfig = Function() True
        CommonModule.EmailQueue.Clear()
        ' First case: the SMTP check passes, but the queue is empty.
        Email.SendMailTask()
        CommonModule.CheckSMTPConfig = Function() False
        CommonModule.EmailQueue.Enqueue(New EmailFields)
        ' Second case: one mail is queued, but the SMTP check fails. It is neither sent nor
        ' dropped, so the count stays 1.
        Email.SendMailTask()
        Assert.Equal(0, calls)
        Assert.Equal(1, CommonModule.EmailQueue.Count)
        ' Emptied so the queued mail does not carry over into other tests that share the static
        ' queue.
        CommonModule.EmailQueue.Clear()
    End Sub

End Class
