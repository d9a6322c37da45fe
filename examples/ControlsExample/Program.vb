''' <summary>
''' A small host of the three Visual Basic libraries: an amount typed into a numbers-only box is
''' written out in words (Common) and shown in the skinned message box under a caption from the
''' dictionary (Resources); a date filter and a status bar sit below (Controls).
''' </summary>
Module Program

    Sub Main()
        ' The host runs in Bulgarian, the dictionary's language, and tells the libraries its DPI.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("bg-BG")
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        Using g As Graphics = Graphics.FromImage(New Bitmap(1, 1))
            CommonModule.InitDpi(g)
        End Using

        Dim form As New MIForm With {.Text = Dictionary.GetResource("mdiShell.Text"), .ClientSize = New Size(430, 190), .StartPosition = FormStartPosition.CenterScreen}
        Dim amount As New MITextBox With {.Location = New Point(12, 12), .Width = 150, .NumbersOnly = True, .Text = "1234.56"}
        Dim inWords As New MIButton With {.Location = New Point(172, 10), .Size = New Size(110, 24), .Text = "Словом"}
        Dim words As New MILabel With {.Location = New Point(12, 44), .Size = New Size(406, 34)}
        Dim filter As New MIDateFilter With {.Dock = DockStyle.Bottom}
        Dim status As New MIStatusBar
        AddHandler inWords.Click, Sub()
                                      words.Text = NumberToText.Convert(Val(amount.Text), CommonModule.TLanguage.Bulgarian, CommonModule.TCountry.Bulgaria)
                                      Dim answer = MIMessageBox.Show(words.Text, Dictionary.GetResource("strAttention"), MIMessageBox.MIMessageBoxButtons.OKCancel, MIMessageBox.MIMessageBoxIcon.Information)
                                      status.SetStatus(answer.ToString())
                                  End Sub
        AddHandler filter.DateFilterChanged, Sub() status.SetTempStatus(If(filter.FormattedDateFrom, "…") & " – " & If(filter.FormattedDateTo, "…"))
        form.Controls.AddRange(New Control() {amount, inWords, words, filter, status})
        Application.Run(form)
    End Sub

End Module
