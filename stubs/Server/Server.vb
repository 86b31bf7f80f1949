' Stand-in for the update server: serves the files of the folder args(0) over HTTP
' at port args(1); the request's path names the file, 404 where there is none.
Imports System.IO
Imports System.Net

Module Server
    Sub Main(args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(1) & "/")
        listener.Start()
        Do
            Dim c = listener.GetContext()
            Dim f = args(0) & c.Request.Url.AbsolutePath
            If File.Exists(f) Then
                Dim b = File.ReadAllBytes(f)
                c.Response.OutputStream.Write(b, 0, b.Length)
            Else
                c.Response.StatusCode = 404
            End If
            c.Response.Close()
        Loop
    End Sub
End Module
