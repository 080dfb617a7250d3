Public Class UpdateJobTests
    Private Shared ReadOnly Served$() = {"keywords.ini", "readme.txt"}
    Private Shared ReadOnly Notes$ = IO.Path.Combine(Application.StartupPath, "update.htm")

    Private Shared Function ShowForm() As Form1
        UseStandInServer()
        ShowForm = New Form1
        ShowForm.Show()
    End Function

    Private Shared Function Rows(form As Form1) As ListViewItem()
        Return CType(form.Controls("ListView1"), ListView).Items.Cast(Of ListViewItem).ToArray
    End Function

    ' The registry key under which Form1 stores the version.
    Private Shared Function KeyOf$(form As Form1)
        Return GetType(Form1).GetField("RegPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
    End Function

    ' Runs the action, closing each message box that it shows.
    Private Shared Sub ClosingMessageBoxes(form As Form, action As Action)
        Dim closer As New Timer With {.Interval = 200}
        ' The timer ticks on the UI thread while a modal message box keeps pumping messages, so
        ' each tick closes every open form except the one under test while action is still
        ' blocked.
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot form).ToList.ForEach(Sub(f) f.Close())
        closer.Start()
        action()
        closer.Dispose()
    End Sub

    <Fact>
    Public Sub OpensWithAnEmptyListWhenTheServerCannotBeReached()
        ' Nothing listens on a freshly freed port, so each request is refused; later tests still
        ' reach the server because UseStandInServer sets the proxy again on every call.
        System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy("127.0.0.1", FreePort())
        Dim form As New Form1
        ClosingMessageBoxes(form, AddressOf form.Show)
        Assert.Equal(New Drawing.Size(105, 278), CType(form.Controls("PictureBox1"), PictureBox).Image.Size)
        Assert.NotNull(form.Icon)
        Assert.Empty(Rows(form))
        Assert.False(CType(form.Controls("Button2"), Button).Enabled)
        form.Dispose()
        IO.File.Delete(Notes)
    End Sub

    <Fact>
    Public Sub ListsTheServedFilesOnStart()
        Dim form = ShowForm()
        Dim listed = Rows(form)
        Assert.Equal(Served, listed.Select(Function(row) row.Text))
        For Each row In listed
            Assert.Equal("\", row.SubItems(1).Text)
            Assert.Equal("http://www.softvendor.example/update/baidukey/" & row.Text, row.Tag)
        Next
        Assert.Contains("更新说明", IO.File.ReadAllText(Notes, Text.Encoding.Default))
        form.Dispose()
        IO.File.Delete(Notes)
    End Sub

    <Fact>
    Public Sub UpdateFetchesTheFilesAndStoresTheVersion()
        Dim form = ShowForm()
        Dim listed = Rows(form)
        ' Button2 is expected to download each listed row into Application.StartupPath byte for
        ' byte and to show the size in column 2.
        ClosingMessageBoxes(form, AddressOf CType(form.Controls("Button2"), Button).PerformClick)
        For Each row In listed
            Dim fetched$ = IO.Path.Combine(Application.StartupPath, row.Text)
            Dim bytes = IO.File.ReadAllBytes(IO.Path.Combine(Www, row.Text))
            Assert.Equal(bytes, IO.File.ReadAllBytes(fetched))
            Assert.Equal(bytes.Length.ToString, row.SubItems(2).Text)
            Assert.Equal("已经完成", row.SubItems(3).Text)
            IO.File.Delete(fetched)
        Next
        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyOf(form), True)
            Assert.Equal("1.1", key.GetValue("ver"))
            ' Deleting the value keeps later tests from seeing this version.
            key.DeleteValue("ver")
        End Using
        ' A successful update is expected to close the form.
        Assert.True(form.IsDisposed)
        IO.File.Delete(Notes)
    End Sub

    <Fact>
    Public Sub UpdateReportsFailedDownloadsAndKeepsTheOldFileAndVersion()
        Dim form = ShowForm()
        Dim listed = Rows(form)
        Dim kept$ = IO.Path.Combine(Application.StartupPath, listed(0).Text)
        IO.File.WriteAllText(kept, "old")
        ' The first file gets no answer; the second breaks off part way.
        Dim broken As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        broken.Start()
        Dim server As New Threading.Thread(
            Sub()
                ' There is one scripted answer per accepted connection, in order: the first sends
                ' nothing, and the second promises 100000 body bytes but delivers 3000.
                For Each answer In {"", "HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 100000" & vbCrLf & vbCrLf & New String("x"c, 3000)}
                    Dim client = broken.AcceptSocket()
                    client.Receive(New Byte(4095) {})
                    client.Send(Text.Encoding.ASCII.GetBytes(answer))
                    ' A zero linger timeout makes Close reset the connection instead of ending it
                    ' normally.
                    client.LingerState = New Net.Sockets.LingerOption(True, 0)
                    client.Close()
                Next
            End Sub)
        server.Start()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", CType(broken.LocalEndpoint, Net.IPEndPoint).Port)
        Dim regPath = KeyOf(form)
        ' Removing any earlier version lets the check below show that a failed update writes none.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(regPath).DeleteValue("ver", False)
        ClosingMessageBoxes(form, AddressOf CType(form.Controls("Button2"), Button).PerformClick)
        broken.Stop()
        Assert.Equal("old", IO.File.ReadAllText(kept))
        Assert.All(listed, Sub(row) Assert.Equal("下载失败", row.SubItems(3).Text))
        ' The ?. covers the key being absent altogether.
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regPath)?.GetValue("ver"))
        For Each row In listed
            IO.File.Delete(IO.Path.Combine(Application.StartupPath, row.Text))
        Next
        IO.File.Delete(Notes)
    End Sub

    <Fact>
    Public Sub SkipStartsTheMainProgram()
        Dim form = ShowForm()
        Dim program$ = IO.Path.Combine(Application.StartupPath, "Main.exe"), mark$ = program & ".ran"
        ' Main.exe is a shell script that touches the mark file, so this test needs sh, touch and
        ' chmod.
        IO.File.WriteAllText(program, "#!/bin/sh" & vbLf & "touch '" & mark & "'" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        CType(form.Controls("Button1"), Button).PerformClick()
        ' The launched process runs on its own, so this polls for the mark for up to 100 × 50 ms =
        ' 5 seconds.
        For wait% = 1 To 100
            If IO.File.Exists(mark) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.True(IO.File.Exists(mark))
        Assert.True(form.IsDisposed)
        IO.File.Delete(program)
        IO.File.Delete(mark)
        IO.File.Delete(Notes)
    End Sub
End Class
