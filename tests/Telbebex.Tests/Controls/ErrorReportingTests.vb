Imports System.Reflection
Imports System.Xml.Linq
Imports Telbebex.Common
Imports Telbebex.Controls
Imports Telbebex.Resources

''' <summary>
''' Drives the error path end to end, from the logged error through the reporting form to the stored
''' report, and checks the form's field validation.
''' </summary>
Public Class ErrorReportingTests

    ''' <summary>Starts the error-report server stand-in on the port of the ClubTelbebexUrl setting, keeping the reports in folder.</summary>
    Private Shared Function StartServer(ByVal folder As String) As Process
        ' Walks up from the test assembly's folder until the stubs folder appears, so the script
        ' is found from whatever output depth the tests run in.
        Dim dir As String = Path.GetDirectoryName(GetType(ErrorReportingTests).Assembly.Location)
        Do Until File.Exists(Path.Combine(dir, "stubs/ErrorReportServer/errorreportserver.py"))
            dir = Path.GetDirectoryName(dir)
        Loop
        ' The script gets the report folder and port 8731. python3 must be found on the PATH.
        Dim server As Process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" ""{1}"" 8731", Path.Combine(dir, "stubs/ErrorReportServer/errorreportserver.py"), folder)) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart (about 10 s), until a TCP connection to the port
        ' succeeds.
        For i As Integer = 1 To 100
            Try
                Using New Net.Sockets.TcpClient("localhost", 8731)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' If the process has exited, the connection could only have reached some other listener,
        ' so the port was already in use.
        Assert.False(server.HasExited, "port 8731 is taken")
        Return server
    End Function

    <Fact>
    Public Sub ShowErrorLogsTheErrorAndTheFilledFormSendsTheReportToTheServer()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ErrorReport.AppPath = folder
        ' The log that the form attaches, under the name and in the folder where the main program's ShowError writes it.
        File.WriteAllText(Path.Combine(CommonModule.GetApplicationDataPath(), "Error.Log"), "earlier errors")
        Dim failure As Exception = Nothing
        ' Throwing and catching gives the exception a real stack trace for the log and the report.
        Try
            Throw New InvalidOperationException("disk full")
        Catch ex As InvalidOperationException
            failure = ex
        End Try
        Dim server As Process = StartServer(Path.Combine(folder, "reports"))
        Try
            ' ShowError writes the log entry and opens the reporting form. The step fills in the
            ' form and sends it.
            Drive(Sub() ErrorReport.ShowError(failure, "Tests.Save", "caption"),
                  Sub(f)
                      Assert.IsType(Of ErrorReportingForm)(f)
                      f.Controls("tbName").Text = "Ivan Petrov"
                      f.Controls("tbEmail").Text = "ivan@example.com"
                      ' Attaching the error log is on by default.
                      Assert.True(CType(f.Controls("chbAttachErrorLog"), CheckBox).Checked)
                      Click(f, "btnSend")
                  End Sub)
        Finally
            ' Kill runs in Finally, so the server is stopped even when the form steps fail.
            server.Kill()
        End Try
        Assert.Contains("Method name: Tests.Save", File.ReadAllText(Directory.GetFiles(folder, "*.Log")(0)))
        ' The first file in the reports folder is the XML report the server stored.
        Dim report As XElement = XElement.Load(Directory.GetFiles(Path.Combine(folder, "reports"))(0))
        Assert.Equal("Ivan Petrov", report.Element("Name").Value)
        Assert.Equal("ivan@example.com", report.Element("Email").Value)
        Assert.Contains("Exception: disk full", report.Element("Description").Value)
        Assert.Equal("earlier errors", report.Element("ErrorLog").Value)
        ' A PNG of the screen.
        Assert.Equal("PNG", Text.Encoding.ASCII.GetString(Convert.FromBase64String(report.Element("Screenshot").Value), 1, 3))
    End Sub

    <Fact>
    Public Sub EmptyMandatoryFieldsAndABadEmailAreMarkedAndKeepSendDisabled()
        Using form As New ErrorReportingForm()
            form.Show()
            ' ReportingErr is not public, so it is read by reflection to check the error marks.
            Dim marks As ErrorProvider = CType(GetType(ErrorReportingForm).GetProperty("ReportingErr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form, Nothing), ErrorProvider)
            Dim name As Control = form.Controls("tbName"), mail As Control = form.Controls("tbEmail")
            Dim description As Control = form.Controls("tbDescription"), send As Control = form.Controls("btnSend")
            ' Emptying a mandatory field marks it and disables Send.
            name.Text = ""
            Assert.Equal(Dictionary.GetResource("strMandatoryField"), marks.GetError(name))
            Assert.False(send.Enabled)
            name.Text = "Ivan Petrov"
            description.Text = "The total is wrong."
            ' An address with nothing after "@" is marked invalid, and Send stays off though the
            ' other fields are filled.
            mail.Text = "ivan@"
            Assert.Equal(Dictionary.GetResource("strInvalidEmail"), marks.GetError(mail))
            Assert.False(send.Enabled)
            mail.Text = "ivan@example.com"
            ' An empty error text means the mark has been cleared.
            Assert.Equal("", marks.GetError(mail))
            Assert.True(send.Enabled)
        End Using
    End Sub

End Class
