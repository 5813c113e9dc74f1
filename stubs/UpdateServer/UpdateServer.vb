' Stand-in for the update server (stubs/): serves the files under a root folder and takes post.php?auth=X&w=N,
' writing N into counter.txt beside it when X is the lower-case MD5 hex of the pass phrase + version.
' Reach it through http_proxy=http://127.0.0.1:PORT; usage: UpdateServer.exe PORT ROOT PASS_PHRASE VERSION
Public Module UpdateServer
    Sub Main(ByVal args() As String)
        Start(CInt(args(0)), args(1), args(2), args(3))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function Start(ByVal port As Integer, ByVal root As String, ByVal pass As String, ByVal version As String) As HttpListener
        Dim hash() As Byte = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(pass & version))
        Dim token As String = BitConverter.ToString(hash).Replace("-", "").ToLower
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Listen(listener, root, token))
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Listen(ByVal listener As HttpListener, ByVal root As String, ByVal token As String)
        Try
            While True
                Serve(listener.GetContext(), root, token)
            End While
        Catch ex As Exception When Not listener.IsListening
        End Try
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext, ByVal root As String, ByVal token As String)
        Dim file As String = Path.Combine(root, Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath).TrimStart("/"c))
        If Path.GetFileName(file) = "post.php" Then
            If ctx.Request.QueryString("auth") = token Then
                IO.File.WriteAllText(Path.Combine(Path.GetDirectoryName(file), "counter.txt"), ctx.Request.QueryString("w"))
            Else
                ctx.Response.StatusCode = 403
            End If
        ElseIf IO.File.Exists(file) Then
            Dim data() As Byte = IO.File.ReadAllBytes(file)
            ctx.Response.ContentLength64 = data.Length
            ctx.Response.OutputStream.Write(data, 0, data.Length)
        Else
            ctx.Response.StatusCode = 404
        End If
        ctx.Response.Close()
    End Sub
End Module
