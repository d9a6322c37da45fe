Imports Telbebex.Common

Public Class SettingsPersistenceTests

    <Fact>
    Public Sub SerializationRestoresTheControlsInTheOrderTheyWereSaved()
        ' A random temporary folder means each run starts with no saved files.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Serialization.SerializationFolder = folder
        Serialization.DatabaseName = "db"
        Using text As New TextBox With {.Text = "abc", .Tag = "t"}, check As New CheckBox With {.Checked = True}, list As New ComboBox,
              maximized As New Form With {.Size = New Size(500, 400), .WindowState = FormWindowState.Maximized}, grid As New DataGridView,
              form As New Form With {.Location = New Point(40, 30), .Size = New Size(300, 200)}
            list.Items.AddRange(New Object() {"a", "b", "c"})
            list.SelectedIndex = 2
            ' With serialization off, Save writes nothing and does not even create the folder.
            Serialization.IsSerializationEnabled = False
            Serialization.Save("Form.dat", text, check, maximized, grid, list, form)
            Assert.False(Directory.Exists(folder))

            Serialization.IsSerializationEnabled = True
            Serialization.Save("Form.dat", text, check, maximized, grid, list, form)
            ' The file lands under the folder, then Serialization, the database name and 0. Delete
            ' below passes the same 0.
            Dim saved As String = Path.Combine(folder, "Serialization", "db", "0", "Form.dat")
            Assert.True(File.Exists(saved))
            ' Every value is changed before Restore, so the assertions prove each was read back,
            ' including the maximized state and the other form's bounds.
            text.Text = "" : text.Tag = Nothing : check.Checked = False : list.SelectedIndex = 0
            maximized.WindowState = FormWindowState.Normal : form.Location = Point.Empty : form.Size = New Size(200, 150)
            Serialization.Restore("Form.dat", text, check, maximized, grid, list, form)
            Assert.Equal("abc", text.Text)
            Assert.Equal("t", text.Tag)
            Assert.True(check.Checked)
            Assert.Equal(FormWindowState.Maximized, maximized.WindowState)
            Assert.Equal(2, list.SelectedIndex)
            Assert.Equal(New Rectangle(40, 30, 300, 200), form.Bounds)

            ' A file that cannot be read restores nothing.
            File.WriteAllText(saved, "not a saved form")
            Serialization.Restore("Form.dat", text, New ListBox)
            Assert.Equal("abc", text.Text)

            ' SetMDIPercent is made a no-op before Delete, so no shell has to answer it.
            ' Serialization is then switched off again for the tests that follow.
            CommonModule.SetMDIPercent = Sub(percent) Return
            Assert.True(Serialization.Delete(0, "*.dat"))
            Serialization.IsSerializationEnabled = False
            Assert.False(File.Exists(saved))
        End Using
    End Sub

    <Fact>
    Public Sub ElementStateIsSavedAsTextAndReadBack()
        Dim file As String = Path.GetRandomFileName()
        Dim writer As New ElementStatePersistency
        ' Load is called on a file that does not exist yet, before the first write. Values are
        ' stored as text, so the index 3 reads back as the string "3".
        writer.Load(file)
        writer.WriteState("tbName", "Text", "Иван")
        writer.WriteState("cbType", "SelectedIndex", 3)
        writer.Save(file)

        Dim reader As New ElementStatePersistency
        reader.Load(file)
        Assert.Equal("Иван", reader.ReadState("tbName", "Text", ""))
        Assert.Equal("3", reader.ReadState("cbType", "SelectedIndex", 0))
        ' A missing element or property returns the given default.
        Assert.Equal("none", reader.ReadState("tbPhone", "Text", "none"))
    End Sub

End Class
