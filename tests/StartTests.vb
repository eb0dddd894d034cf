Public Class StartTests

    <Fact>
    Public Sub ATypeThatNamesNoActionWritesNothing()
        Assert.Equal("", Ask("HtmlText", "value=x"))
        Assert.Equal("", Ask("NoSuchAction"))
    End Sub

End Class
