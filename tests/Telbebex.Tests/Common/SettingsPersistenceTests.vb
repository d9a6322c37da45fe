Imports Telbebex.Common

Public Class SettingsPersistenceTests

    <Fact>
    Public Sub SerializationRestoresTheControlsInTheOrderTheyWereSaved()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Serialization.SerializationFolder = folder
        Serialization.DatabaseName = "db"
        Using text As New TextBox With {.Text = "abc", .Tag = "t"}, check As New CheckBox With {.Checked = True}, list As New ComboBox
            list.Items.AddRange(New Object() {"a", "b", "c"})
            list.SelectedIndex = 2
            Serialization.IsSerializationEnabled = False
            Serialization.Save("Form.dat", text, check, list)
            Assert.False(Directory.Exists(folder))

            Serialization.IsSerializationEnabled = True
            Serialization.Save("Form.dat", text, check, list)
            Assert.True(File.Exists(Path.Combine(folder, "Serialization", "db", "0", "Form.dat")))
            text.Text = "" : text.Tag = Nothing : check.Checked = False : list.SelectedIndex = 0
            Serialization.Restore("Form.dat", text, check, list)
            Serialization.IsSerializationEnabled = False
            Assert.Equal("abc", text.Text)
            Assert.Equal("t", text.Tag)
            Assert.True(check.Checked)
            Assert.Equal(2, list.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ElementStateIsSavedAsTextAndReadBack()
        Dim file As String = Path.GetRandomFileName()
        Dim writer As New ElementStatePersistency
        writer.Load(file)
        writer.WriteState("tbName", "Text", "Иван")
        writer.WriteState("cbType", "SelectedIndex", 3)
        writer.Save(file)

        Dim reader As New ElementStatePersistency
        reader.Load(file)
        Assert.Equal("Иван", reader.ReadState("tbName", "Text", ""))
        Assert.Equal("3", reader.ReadState("cbType", "SelectedIndex", 0))
        Assert.Equal("none", reader.ReadState("tbPhone", "Text", "none"))
    End Sub

End Class
