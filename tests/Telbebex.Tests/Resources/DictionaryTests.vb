Imports Telbebex.Resources

Public Class DictionaryTests

    <Fact>
    Public Sub GetResourceGivesTheBulgarianTextAndTheKeyWhenUnknown()
        Assert.Equal("Днес", Dictionary.GetResource("strToday"))
        Assert.Equal("noSuchKey", Dictionary.GetResource("noSuchKey"))
    End Sub

End Class
