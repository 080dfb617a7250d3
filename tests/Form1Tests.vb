<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    <Fact>
    Public Sub GetMemoGivesTheTextBetweenItsMarkers()
        Dim form As New Form1
        Dim htm$ = "<body >说明<input name=""ver"" value=""1.1""""/>"
        ' The end marker is two quote characters, which htm holds right after 1.1. An empty string
        ' is expected when either marker is missing.
        Assert.Equal("1.1", form.GetMemo(htm, "ver"" value=""", """"""))
        Assert.Equal("", form.GetMemo(htm, "softname"" value=""", """"""))
        Assert.Equal("", form.GetMemo(htm, "<body >", "</body>"))
        form.Dispose()
    End Sub

    <Fact>
    Public Sub LoadFileGivesBackWhatSaveToFileWrote()
        Dim form As New Form1
        Dim path$ = IO.Path.GetTempFileName(), text$ = "更新说明"
        form.SaveToFile(text, path)
        Assert.Equal(text, form.LoadFile(path))
        IO.File.Delete(path)
        ' Once the file is deleted, LoadFile is expected to return an empty string rather than
        ' throw.
        Assert.Equal("", form.LoadFile(path))
        form.Dispose()
    End Sub
End Class
