' A stand-in for the vendor's update server, which can't be had here: a small working replacement.
' It is reached as an HTTP proxy, so the URLs in Form1 stay as they are. Each GET is answered with
' the file, from the given folder, whose name is the last segment of the request URL's path, and
' 404 where there is no such file.
' Usage: mono UpdateServer.exe PORT FOLDER
Public Module UpdateServer
    Public Sub Main(ByVal args() As String)
        Dim listener As New System.Net.HttpListener
        listener.Prefixes.Add("http://+:" & args(0) & "/")
        listener.Start()
        Do
            Dim context As System.Net.HttpListenerContext = listener.GetContext()
            Dim segments$() = context.Request.Url.Segments
            Dim path$ = IO.Path.Combine(args(1), segments(segments.Length - 1))
            If IO.File.Exists(path) Then
                Dim b() As Byte = IO.File.ReadAllBytes(path)
                context.Response.ContentLength64 = b.Length
                context.Response.OutputStream.Write(b, 0, b.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub
End Module
