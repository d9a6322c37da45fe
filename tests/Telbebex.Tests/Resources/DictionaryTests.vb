Imports Telbebex.Resources

Public Class DictionaryTests

    <Fact>
    Public Sub GetResourceGivesTheBulgarianTextAndTheKeyWhenUnknown()
        Assert.Equal("Днес", Dictionary.GetResource("strToday"))
        Assert.Equal("noSuchKey", Dictionary.GetResource("noSuchKey"))
    End Sub

    Private Class ServerForm
        Inherits Form
        Public ReadOnly btnOK As New Button With {.Name = "btnOK", .Text = "OK"}
        Public ReadOnly lblUnknown As New Label With {.Name = "lblUnknown", .Text = "x"}
        Public ReadOnly tbName As New TextBox With {.Name = "tbName", .Text = "kept"}

        Public Sub New()
            Name = "MIServerDialog"
            Dim panel As New Panel
            panel.Controls.Add(btnOK)
            Controls.AddRange(New Control() {panel, lblUnknown, tbName})
            Dictionary.ApplyResources(Me)
        End Sub
    End Class

    <Fact>
    Public Sub ApplyResourcesPutsTheDictionaryTextsOnTheForm()
        Using frm As New ServerForm
            Assert.Equal(Dictionary.GetResource("MIServerDialog.Text"), frm.Text)
            Assert.Equal("ОК", frm.btnOK.Text)
            Assert.Equal("NOT TRANSLATED", frm.lblUnknown.Text)
            Assert.Equal("kept", frm.tbName.Text)
        End Using
    End Sub

End Class
