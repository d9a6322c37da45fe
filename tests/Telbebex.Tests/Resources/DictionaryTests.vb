Imports Telbebex.Resources

Public Class DictionaryTests

    <Fact>
    Public Sub GetResourceGivesTheBulgarianTextAndTheKeyWhenUnknown()
        ' A known key yields its Bulgarian text.
        Assert.Equal("Днес", Dictionary.GetResource("strToday"))
        ' An unknown key comes back unchanged rather than as Nothing or an empty string, so a
        ' caller can still show something.
        Assert.Equal("noSuchKey", Dictionary.GetResource("noSuchKey"))
    End Sub

    Private Class ServerForm
        Inherits Form
        Public ReadOnly btnOK As New Button With {.Name = "btnOK", .Text = "OK"}
        Public ReadOnly lblUnknown As New Label With {.Name = "lblUnknown", .Text = "x"}
        Public ReadOnly tbName As New TextBox With {.Name = "tbName", .Text = "kept"}

        Public Sub New()
            ' The name must be set before ApplyResources, since the form's own key is built from
            ' it, as in "MIServerDialog.Text" below.
            Name = "MIServerDialog"
            Dim panel As New Panel
            ' The button sits inside a panel, so the test shows that nested controls are reached
            ' too.
            panel.Controls.Add(btnOK)
            Controls.AddRange(New Control() {panel, lblUnknown, tbName})
            ' Called last, after every control is added, since controls added afterwards would
            ' keep their own text.
            Dictionary.ApplyResources(Me)
        End Sub
    End Class

    <Fact>
    Public Sub ApplyResourcesPutsTheDictionaryTextsOnTheForm()
        Using frm As New ServerForm
            Assert.Equal(Dictionary.GetResource("MIServerDialog.Text"), frm.Text)
            Assert.Equal("ОК", frm.btnOK.Text)
            ' A label with no entry is marked, while the text box keeps "kept", so text boxes are
            ' left alone.
            Assert.Equal("NOT TRANSLATED", frm.lblUnknown.Text)
            Assert.Equal("kept", frm.tbName.Text)
        End Using
    End Sub

    ''' <summary>
    ''' What the designer writes for a form: US English goes to Dictionary.en.xml, and a tab
    ''' page's caption is written with its controls.
    ''' </summary>
    <Fact>
    Public Sub DesignerWritesTheTabPageCaptionsToTheEnglishDictionary()
        Assert.Equal("en", New Globalization.CultureInfo(CInt(MILocalizableForm.SupportedCultures.EnglishUS)).TwoLetterISOLanguageName)
        ' A fresh temporary file name keeps concurrent runs from sharing one file.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Using frm As New Form With {.Name = "Invoice"}, tabs As New TabControl, page As New TabPage With {.Name = "tpLines", .Text = "Lines"}
            page.Controls.Add(New Button With {.Name = "btnAdd", .Text = "Add"})
            tabs.TabPages.Add(page)
            frm.Controls.Add(tabs)
            ' The serializer type is not public, so it is created and called through reflection by
            ' name.
            Dim serializer As Object = Activator.CreateInstance(GetType(MILocalizableForm).Assembly.GetType("Telbebex.Resources.MICodeDomSerializer"))
            Dim store As New XMLStore(file)
            serializer.GetType().GetMethod("WriteLocalizedControlCollection", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(serializer, New Object() {Nothing, frm, store})
            store.Generate()
            store.Close()
        End Using
        Dim texts As New Hashtable
        Using reader As New System.Resources.ResXResourceReader(file)
            For Each entry As DictionaryEntry In reader
                texts.Add(entry.Key, entry.Value)
            Next
        End Using
        System.IO.File.Delete(file)
        ' Keys are the control name plus ".Text", with no form or tab page prefix.
        Assert.Equal("Lines", texts("tpLines.Text"))
        Assert.Equal("Add", texts("btnAdd.Text"))
    End Sub

End Class
