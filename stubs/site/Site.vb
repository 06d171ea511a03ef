' Stand-in for the update site www.brisavex.com/Update: serves the files of one folder.
' The updater reaches it as its HTTP proxy (http_proxy, or WebRequest.DefaultWebProxy in the tests).
' Usage: mono updatesite.exe PORT FOLDER
Imports System.IO
Imports System.Net
Module Site
    Sub Main(ByVal args() As String)
        Dim folder As String = Path.GetFullPath(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("update site on port " & args(0) & " serving " & folder)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Console.WriteLine(context.Request.RawUrl)
            Dim body() As Byte = Nothing
            Dim urlPath As String = context.Request.Url.AbsolutePath
            If urlPath.Equals("/Update/Update.aspx", StringComparison.OrdinalIgnoreCase) Then
                Dim lines As New List(Of String)
                lines.Add(FileVersionInfo.GetVersionInfo(Path.Combine(folder, "brisavex.exe")).FileVersion)
                For Each fileName As String In Directory.GetFiles(folder)
                    lines.Add(Path.GetFileName(fileName) & "," & Path.GetFileName(fileName))
                Next
                body = Text.Encoding.UTF8.GetBytes(String.Join(vbCrLf, lines))
            ElseIf urlPath.StartsWith("/Update/UpdateFile/", StringComparison.OrdinalIgnoreCase) Then
                Dim fileName As String = Path.Combine(folder, Path.GetFileName(Uri.UnescapeDataString(urlPath.Substring(19))))
                If File.Exists(fileName) Then body = File.ReadAllBytes(fileName)
            End If
            If body Is Nothing Then
                context.Response.StatusCode = 404
            Else
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
            End If
            context.Response.Close()
        End While
    End Sub
End Module
