''' <summary>
''' Checks a web page for an update, lists the files it names, and on request downloads them next to
''' the program before starting it. On load, the page's body fragment is saved to update.htm and
''' shown in wb1, while hidden input values supply a tilde-separated file list, the remote version
''' and the program name. Each list entry becomes one ListView row. Button2 downloads every row's
''' Tag URL and records the remote version under the current user's registry key only when all
''' downloads finished whole. Both buttons start softname and dispose the form, so they rely on the
''' load handler having run first.
''' </summary>
Public Class Form1
    Private RegPath As String = "Software\BaiduKeywordsHelper\Config"
    Dim localver$ = "1.0"
    Dim remotever$, softver$, softkey$, softname$
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the fetch fails, htm is empty and every GetMemo call returns "". The empty list then
        ' splits into one empty entry whose field lookups raise errors, and those errors are
        ' skipped, so no rows are added.
        On Error Resume Next
        Dim htm$ = GetHttpPage("http://www.softvendor.example/update/baidukey/ver.htm", "gb2312")
        If htm = "" Then
            MsgBox("无法连接更新服务器", MsgBoxStyle.Exclamation, "提示")
            Button2.Enabled = False
        End If
        Dim memo$ = GetMemo(htm, "<body >", "<input")
        SaveToFile(memo, Application.StartupPath & "\update.htm")
        ' The end marker is two consecutive double-quote characters, so each value runs up to the
        ' first point where two quotes appear together.
        Dim files$ = GetMemo(htm, "files"" value=""", """""")
        remotever = GetMemo(htm, "ver"" value=""", """""")
        softname = GetMemo(htm, "softname"" value=""", """""")
        Dim filelist$() = files.Split("~"c)
        Dim info$, i%
        For i = 0 To UBound(filelist)
            info = filelist(i)
            ' Each entry is split on "|": field 1 becomes the row text (file name), field 2 the
            ' first subitem (folder), and field 0 the Tag (URL). For example, "u|a.dll|\lib\"
            ' gives text a.dll, subitem \lib\ and Tag u.
            ListView1.Items.Add(Split(info, "|")(1))
            ListView1.Items(ListView1.Items.Count - 1).SubItems.Add(Split(info, "|")(2))
            ListView1.Items(ListView1.Items.Count - 1).Tag = Split(info, "|")(0)
        Next
        wb1.Navigate(Application.StartupPath & "\update.htm")
    End Sub

    ''' <summary>
    ''' Writes with the system default code page, the same one LoadFile reads with. Errors only go
    ''' to the debug output.
    ''' </summary>
    Sub SaveToFile(ByRef Content As String, ByVal FileName As String)
        If FileName = "" Then Exit Sub
        Try
            Dim fs As IO.FileStream
            fs = IO.File.Create(FileName)
            Dim b() As Byte
            b = System.Text.Encoding.Default.GetBytes(Content)
            fs.Write(b, 0, b.Length)
            fs.Close()
            fs = Nothing
        Catch ex As Exception
            Debug.Print(ex.ToString)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' trytime is in seconds, and 0 means 10, so both timeouts become 10000 ms. After any error the
    ''' result stays Nothing, which the load handler's = "" test treats as no connection.
    ''' </summary>
    Function GetHttpPage(ByVal url As String, ByVal encode As String, Optional ByVal trytime As Integer = 0) As String
        On Error Resume Next
        Dim req As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(url)
        req.CookieContainer = New System.Net.CookieContainer()
        req.UserAgent = "Mozilla/4.0 (compatible; MSIE 9.0; Windows NT 6.1; SV1; Maxthon)"
        If trytime = 0 Then trytime = 10
        req.Timeout = trytime * 1000
        req.ReadWriteTimeout = trytime * 1000
        Dim res As System.Net.WebResponse = req.GetResponse
        Dim resStream As System.IO.Stream = res.GetResponseStream()
        Dim MyStreamReader As New System.IO.StreamReader(resStream, System.Text.Encoding.GetEncoding(encode))
        GetHttpPage = MyStreamReader.ReadToEnd() '返回网页代码
        resStream.Close()
        res.Close()
    End Function
    ''' <summary>
    ''' Sizes the buffer from the file length and returns "" on any error.
    ''' </summary>
    Function LoadFile(ByVal FileName As String) As String
        If FileName = "" Then Return ""
        LoadFile = ""
        Try
            Dim fs As IO.FileStream
            fs = IO.File.Open(FileName, IO.FileMode.Open)
            Dim b(fs.Length - 1) As Byte
            fs.Read(b, 0, fs.Length)
            fs.Close()
            fs = Nothing
            LoadFile = New String(System.Text.Encoding.Default.GetChars(b))
        Catch ex As Exception
            LoadFile = ""
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns the text strictly between the first firststr and the next endstr after it, or "" if
    ''' either is missing. For example, with "x[ab]y", "[" and "]": i=2, j=5, k=5-3=2, and Mid gives
    ''' "ab".
    ''' </summary>
    Function GetMemo(ByVal temp, ByVal firststr, ByVal endstr) As String
        On Error Resume Next
        If InStr(temp, firststr) > 0 Then
            Dim i, j As Integer '记录位置
            i = InStr(temp, firststr)
            If i = 0 Then
                GetMemo = ""
                Exit Function
            End If
            j = InStr(i + Len(firststr), temp, endstr) '截取区间
            If j = 0 Then
                GetMemo = ""
                Exit Function
            End If
            Dim k As Long '保存截取区间
            k = j - (i + Len(firststr))
            GetMemo = Mid(temp, i + Len(firststr), k)
            Exit Function
        Else
            GetMemo = ""
            Exit Function
        End If
    End Function

    Private Sub wb1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles wb1.DocumentCompleted

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        On Error Resume Next
        Button1.Enabled = False
        Button2.Enabled = False
        Prog.Visible = True
        Dim i%, url$
        Dim ok As Boolean = True
        For i = 0 To ListView1.Items.Count - 1
            url = ListView1.Items(i).Tag
            Dim path$
            ' With StartupPath C:\App, folder \lib\ and name a.dll, this gives C:\App\lib\a.dll.
            ' Doubled backslashes are collapsed before the name is appended.
            path = Application.StartupPath & ListView1.Items(i).SubItems(1).Text
            path = Replace(path, "\\", "\") & ListView1.Items(i).Text.Trim
            If Not DownloadFile(url, path, ListView1, i) Then ok = False
            Application.DoEvents()
        Next

        Dim MyRegKey As Microsoft.Win32.RegistryKey
        Dim myUserKey As Microsoft.Win32.RegistryKey
        myUserKey = Microsoft.Win32.Registry.CurrentUser
        ' The key is created if absent and then reopened writable. Because the version is written
        ' only when ok, a partial update keeps the old version recorded.
        MyRegKey = myUserKey.OpenSubKey(RegPath, True)
        If MyRegKey Is Nothing Then
            myUserKey.CreateSubKey(RegPath).Close()
            MyRegKey = myUserKey.OpenSubKey(RegPath, True)
        End If
        If ok Then MyRegKey.SetValue("ver", remotever)
        MyRegKey.Close()
        myUserKey.Close()


        ' A nonzero Err.Number left by any skipped error also reports failure.
        If ok And Err.Number = 0 Then
            MsgBox("更新成功", MsgBoxStyle.Information, "提示")
        Else
            MsgBox("更新失败", MsgBoxStyle.Critical, "提示")
        End If
        Shell(Application.StartupPath & "\" & softname, vbNormalFocus)
        Button1.Enabled = True
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Adds a length subitem and a status subitem to row loopno and streams the body to Filename in
    ''' chunks of up to 1025 bytes, advancing Prog. It succeeds only with no error and byte count
    ''' equal to ContentLength, so a response without a declared length (-1) never counts as
    ''' complete.
    ''' </summary>
    Function DownloadFile(ByVal URL As String, ByVal Filename As String, ByVal lstview As System.Windows.Forms.ListView, ByVal loopno As Integer) As Boolean
        On Error Resume Next
        Dim myHttpWebRequest As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(URL)
        Dim myhttpWebResponse As System.Net.HttpWebResponse = myHttpWebRequest.GetResponse()
        Dim contentlen As Long = myhttpWebResponse.ContentLength
        lstview.Items(loopno).SubItems.Add(contentlen)
        lstview.Items(loopno).SubItems.Add("正在下载")
        Me.Prog.Maximum = contentlen
        Dim responseStream As System.IO.Stream = myhttpWebResponse.GetResponseStream()
        Dim saveStream As System.IO.FileStream
        If responseStream IsNot Nothing Then saveStream = New System.IO.FileStream(Filename, IO.FileMode.Create)
        Dim sum As Long = 0
        Dim nSize As Integer
        Dim Buffer(1024) As Byte
        nSize = responseStream.Read(Buffer, 0, Buffer.Length)
        Do While nSize > 0
            sum = nSize + sum
            Application.DoEvents()
            saveStream.Write(Buffer, 0, nSize)
            Me.Prog.Value = sum
            nSize = 0 '读取出错时结束循环
            nSize = responseStream.Read(Buffer, 0, Buffer.Length)
        Loop
        DownloadFile = (Err.Number = 0 And sum = contentlen)
        ' Index 3 is the status added above (0 text, 1 folder, 2 length), replaced here by the
        ' result.
        lstview.Items(loopno).SubItems.RemoveAt(3)
        lstview.Items(loopno).SubItems.Add(IIf(DownloadFile, "已经完成", "下载失败"))
        saveStream.Close()
        responseStream.Close()
    End Function

    ''' <summary>
    ''' Starts the program without downloading anything.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        Shell(Application.StartupPath & "\" & softname, vbNormalFocus)
        Me.Dispose()
    End Sub
End Class
