' Stand-in for the update server (updater.example): reached as the HTTP proxy, it serves
' the files of a folder by the path of the requested URL, 404 for a file it doesn't hold.
' Usage: UpdateServer.exe PORT FOLDER
Imports System.IO
Imports System.Net

Module Program
    Sub Main(args As String())
        Dim folder = Path.GetFullPath(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Serving " & folder & " on port " & args(0))
        Do
            Dim context = listener.GetContext()
            Dim file = Path.Combine(folder, context.Request.Url.AbsolutePath.TrimStart("/"c))
            Console.WriteLine(context.Request.HttpMethod & " " & context.Request.Url.ToString())
            If System.IO.File.Exists(file) Then
                Dim data = System.IO.File.ReadAllBytes(file)
                context.Response.ContentLength64 = data.Length
                context.Response.OutputStream.Write(data, 0, data.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub
End Module
