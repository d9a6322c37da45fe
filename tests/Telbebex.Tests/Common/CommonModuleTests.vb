Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Telbebex.Common

Public Class CommonModuleTests

    <Fact>
    Public Sub RoundingAndParsingIgnoreTheUsersCulture()
        ' Halves round away from zero, so 2.5 gives 3 and -2.5 gives -3, where Math.Round's
        ' default would give 2 and -2. 1.235 at two places gives 1.24.
        Assert.Equal(3.0, CommonModule.MIRound(2.5))
        Assert.Equal(-3.0, CommonModule.MIRound(-2.5))
        Assert.Equal(1.24, CommonModule.MIRound(1.235, 2))
        ' With 2, MIRoundOff rounds away two integer digits, so 455.2 becomes 500, the nearest
        ' hundred.
        Assert.Equal(500, CommonModule.MIRoundOff(455.2, 2))
        Dim value As Double
        ' The comma is read as the group separator and the dot as the decimal point, whatever the
        ' thread's culture. Text that is no number returns False.
        Assert.True(CommonModule.MINumericParse("1,234.5", value))
        Assert.Equal(1234.5, value)
        Assert.False(CommonModule.MINumericParse("abc", value))
    End Sub

    <Fact>
    Public Sub CalcStringEvaluatesExpressionsAndFallsBackToItsOwnParser()
        Assert.Equal(14.0, CommonModule.CalcString("2+3*4"))
        Assert.Equal(8.0, CommonModule.CalcString("2^3"))
        Assert.Equal(20.0, CommonModule.CalcString("(2+3)*4"))
        ' The unclosed bracket is evaluated on a task with a five-second wait, so a parser that
        ' loops fails the test instead of hanging it. The expected result is 0.
        Dim unclosed = Tasks.Task.Run(Function() CommonModule.CalcString("(2+3"))
        Assert.True(unclosed.Wait(5000))
        Assert.Equal(0.0, unclosed.Result)
    End Sub

    <Fact>
    Public Sub SqlTextIsQualifiedAndClausesReplaced()
        ' QualifySQL drops quotes, angle brackets, percent signs and asterisks, and keeps
        ' everything else, spaces included.
        Assert.Equal("OBrien - x", CommonModule.QualifySQL("O'Brien<> - x%*"))
        ' For a DataView row filter, the asterisk is bracketed so it matches literally, and the
        ' quote is doubled.
        Assert.Equal("a[*]b''c", CommonModule.QualifyRowFilter("a*b'c"))
        ' ReplaceSQL replaces the named clause's body up to the next clause and writes the
        ' keywords in upper case. Empty SQL stays empty.
        Assert.Equal("SELECT a FROM t WHERE b = 2 ORDER BY a", CommonModule.ReplaceSQL("select a from t where b = 1 order by a", "WHERE", "b = 2"))
        Assert.Equal("", CommonModule.ReplaceSQL("", "WHERE", "b = 2"))
    End Sub

    <Fact>
    Public Sub GroupedTableSumsEachGroupOrFails()
        Dim tbl As New DataTable
        tbl.Columns.Add("Item", GetType(String))
        tbl.Columns.Add("Qty", GetType(Integer))
        tbl.Rows.Add("a", 1) : tbl.Rows.Add("b", 5) : tbl.Rows.Add("a", 2)
        ' Quantities are summed per Item in the order the groups first appear: a gives 1 + 2 = 3,
        ' and b gives 5.
        Dim grouped As DataTable = CommonModule.GetGroupedTable(tbl, {"Item"}, tbl.Columns("Qty"))
        Assert.Equal({3, 5}, grouped.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Qty"))))
        ' A DBNull quantity makes the grouping throw rather than count as zero.
        tbl.Rows.Add("a", DBNull.Value)
        Assert.ThrowsAny(Of Exception)(Function() CommonModule.GetGroupedTable(tbl, {"Item"}, tbl.Columns("Qty")))
    End Sub

    <Fact>
    Public Sub FocusStackTakesEachNewGridCell()
        ' A fresh stack keeps focus pushes made elsewhere out of this test.
        CommonModule.ControlOnFocus = New Stack(Of Object)
        Dim first As New DataGridViewTextBoxCell, second As New DataGridViewTextBoxCell
        CommonModule.DataGridViewControlOnFocusPush(first)
        ' Pushing the cell already on top adds nothing, so ToArray, which lists from the top,
        ' yields second and then first.
        CommonModule.DataGridViewControlOnFocusPush(first)
        CommonModule.DataGridViewControlOnFocusPush(second)
        Assert.Equal(New Object() {second, first}, CommonModule.ControlOnFocus.ToArray())
    End Sub

    <Fact>
    Public Sub XmlSerializationRoundTrips()
        Dim item As New Models.ErrorReportingError With {.Name = "Иван", .ProductId = 7}
        ' XMLSerializeUTF8 declares UTF-8 in the XML header, while the round trip uses
        ' XMLSerialize. Malformed text yields an object with default fields (ProductId 0) instead
        ' of an exception.
        Dim xml As String = CommonModule.XMLSerializeUTF8(item)
        Assert.Contains("encoding=""utf-8""", xml)
        Dim back As Models.ErrorReportingError = CommonModule.XMLDeserialize(Of Models.ErrorReportingError)(CommonModule.XMLSerialize(item))
        Assert.Equal("Иван", back.Name)
        Assert.Equal(7, back.ProductId)
        Assert.Equal(0, CommonModule.XMLDeserialize(Of Models.ErrorReportingError)("<bad").ProductId)
    End Sub

    <Fact>
    Public Sub WriteErrorAppendsToTheApplicationLog()
        ' The log sits in the application data folder, named after the entry assembly's module
        ' plus .Log. Under a test runner, that is the runner's module.
        Dim log As String = Path.Combine(CommonModule.GetApplicationDataPath(), Reflection.Assembly.GetEntryAssembly().ManifestModule.Name & ".Log")
        CommonModule.WriteError(New InvalidOperationException("disk full"), "Tests.WriteError")
        Assert.Contains("Method name: Tests.WriteError", File.ReadAllText(log))
        Assert.Contains("Exception: disk full", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub UserInputChecks()
        ' Blank text and an address without a domain are rejected.
        Assert.True(CommonModule.IsValidEmail("ivan@example.com"))
        Assert.False(CommonModule.IsValidEmail("  "))
        Assert.False(CommonModule.IsValidEmail("ivan@"))
        ' With True, AB12 passes but ABCDE and ab fail, and a name needs three parts. With False,
        ' the short code passes.
        Assert.True(CommonModule.Regulation18ValidateUserCode(True, "AB12"))
        Assert.False(CommonModule.Regulation18ValidateUserCode(True, "ABCDE"))
        Assert.False(CommonModule.Regulation18ValidateUserCode(True, "ab"))
        Assert.True(CommonModule.Regulation18ValidateUserCode(False, "ab"))
        Assert.True(CommonModule.Regulation18ValidateUserName(True, "Иван Петров Иванов"))
        Assert.False(CommonModule.Regulation18ValidateUserName(True, "Иван Петров"))
    End Sub

    <Theory>
    <InlineData("abc", True, False, False, "Red")>
    <InlineData("Abc1", True, True, False, "Yellow")>
    <InlineData("Abc1!x", True, True, True, "Green")>
    Public Sub PasswordStrengthShowsOneTwoOrThreeBars(password As String, low As Boolean, middle As Boolean, high As Boolean, color As String)
        ' The three rows show one, two and three visible bars, and the low bar's colour names the
        ' level: Red, Yellow, Green.
        Dim pbLow As New PictureBox, pbMiddle As New PictureBox, pbHigh As New PictureBox
        CommonModule.ValidatePasswordStrength(password, pbLow, pbMiddle, pbHigh)
        Assert.Equal({low, middle, high}, {pbLow.Visible, pbMiddle.Visible, pbHigh.Visible})
        Assert.Equal(color, pbLow.BackColor.Name)
    End Sub

    <Fact>
    Public Sub BlockDataIsKeptEncrypted()
        CommonModule.BlockData = "2026-12-31;5"
        Assert.Equal("2026-12-31;5", CommonModule.BlockData)
        ' The private shared field d_prm behind BlockData is read by reflection. It must not hold
        ' the assigned text in readable form, even though the property returns that text
        ' unchanged.
        Dim field = GetType(CommonModule).GetField("d_prm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Assert.DoesNotContain("2026", CStr(field.GetValue(Nothing)))
    End Sub

    <Fact>
    Public Sub SendMailTalksSmtpToTheGivenServer()
        ' A minimal SMTP server on loopback port 25 greets with 220 and answers each command. It
        ' takes message lines after DATA up to a lone dot, ends on QUIT, and records every line it
        ' receives.
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Dim received As String = ""
        Dim server As New Thread(Sub()
                                     Using client = listener.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                                         writer.WriteLine("220 localhost")
                                         Dim inData As Boolean = False
                                         Do
                                             Dim line As String = reader.ReadLine()
                                             If line Is Nothing Then Exit Do
                                             received &= line & vbLf
                                             If inData Then
                                                 If line = "." Then inData = False : writer.WriteLine("250 queued")
                                             ElseIf line.StartsWith("DATA") Then
                                                 inData = True : writer.WriteLine("354 go on")
                                             ElseIf line.StartsWith("QUIT") Then
                                                 writer.WriteLine("221 bye") : Exit Do
                                             ElseIf line.StartsWith("EHLO") Then
                                                 writer.WriteLine("250 localhost")
                                             Else
                                                 writer.WriteLine("250 ok")
                                             End If
                                         Loop
                                     End Using
                                 End Sub)
        server.Start()
        CommonModule.SendMail("localhost", "shop@example.com", "ivan@example.com", "Invoice", "Hello")
        ' Join is capped at ten seconds so a stalled exchange cannot hang the run. The listener is
        ' then stopped to free the port.
        server.Join(10000)
        listener.Stop()
        ' The envelope recipient and the Subject header show that SendMail delivered its message
        ' to the named server.
        Assert.Contains("RCPT TO:<ivan@example.com>", received)
        Assert.Contains("Subject: Invoice", received)
    End Sub

End Class
