' Drives the real Form1 against the stand-in update server (stubs/UpdateServer), started in-process on a loopback port.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' The local executable, the started.txt marker and the www source copy are all found in the
    ''' folder of the assembly that holds Form1.
    ''' </summary>
    Private ReadOnly appDir As String = Path.GetDirectoryName(GetType(CWTupdater.Form1).Assembly.Location)
    Private ReadOnly localFile As String = Path.Combine(appDir, "Customize Webtool.exe")
    Private ReadOnly startedFile As String = Path.Combine(appDir, "started.txt")
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The server writes counter.txt beside whichever post.php path is requested, so this file
    ''' changes only when a post targets CWTFILES/counter.
    ''' </summary>
    Private ReadOnly counterFile As String = Path.Combine(root, "CWTFILES", "counter", "counter.txt")
    Private ReadOnly served As String = Path.Combine(root, "CWTFILES", "cwt_update_standard", "Customize Webtool.exe")
    Private ReadOnly server As Net.HttpListener
    ''' <summary>
    ''' ClickBoxes records these values at the moment a message box appears, because clicking OK may
    ''' let the form change or close.
    ''' </summary>
    Private boxSeen As Boolean, errorSeen As Boolean, counterAtBox As String, downloadedAtBox As Boolean, progressAtBox As Integer, labelAtBox As String

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(counterFile))
        Directory.CreateDirectory(Path.GetDirectoryName(served))
        File.Copy(Path.Combine(appDir, "www", "Customize Webtool.exe"), served)
        ' Binding port 0 lets the system choose a free loopback port, which is then released so
        ' the HttpListener can take it.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The server answers post.php with 403 unless auth equals the MD5 hex of this phrase
        ' followed by this version.
        server = UpdateServer.Start(port, root, "YOUR_PASS_PHRASE", Application.ProductVersion)
        ' The default proxy sends every WebRequest, whatever its host, to the local server, which
        ' maps the URL path onto root.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & port)
    End Sub

    ''' <summary>
    ''' Stopping the listener makes GetContext throw, and Listen's exception filter ends its thread
    ''' quietly because IsListening is then false.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
        Directory.Delete(root, True)
    End Sub

    ' Shows Form1 with the given counter, pumping messages until it closes or the time is up; clicks OK on each message box.
    Private Function Run(ByVal counter As String, ByVal seconds As Integer, Optional ByVal oldCopy As Boolean = True) As CWTupdater.Form1
        File.WriteAllText(counterFile, counter)
        File.Delete(localFile)
        File.Delete(localFile & ".old")
        If oldCopy Then File.WriteAllText(localFile, "old")
        File.Delete(startedFile)
        ' Continuations posted to this context run on this thread whenever DoEvents pumps
        ' messages.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' A Windows Forms timer ticks from the message loop, so it still fires while a modal
        ' message box is pumping.
        Dim clicker As New Timer With {.Interval = 100}
        AddHandler clicker.Tick, AddressOf ClickBoxes
        clicker.Start()
        Dim form As New CWTupdater.Form1()
        form.Show()
        Dim until As Date = Now.AddSeconds(seconds)
        ' If the form never closes itself, it comes back still open after the given seconds.
        While Not form.IsDisposed AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        clicker.Dispose()
        Return form
    End Function

    Private Sub ClickBoxes(ByVal sender As Object, ByVal e As EventArgs)
        Dim forms() As Form = Application.OpenForms.Cast(Of Form).ToArray()
        ' Any open form other than Form1 counts as a message box, where the title INFO means
        ' success and any other title counts as an error.
        For Each box As Form In forms.Where(Function(f) Not TypeOf f Is CWTupdater.Form1)
            If box.Text = "INFO" Then
                Dim main As CWTupdater.Form1 = forms.OfType(Of CWTupdater.Form1).First
                boxSeen = True
                counterAtBox = File.ReadAllText(counterFile)
                downloadedAtBox = File.ReadAllBytes(localFile).SequenceEqual(File.ReadAllBytes(served))
                progressAtBox = CType(main.Controls("ProgressBar1"), ProgressBar).Value
                labelAtBox = main.Controls("Label2").Text
            Else
                errorSeen = True
            End If
            box.Controls.OfType(Of Button).First.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub StartPostsRaisedCounterAndDownloadsWithProgress()
        ' With a counter of 2, the server should have received 3 by the time the INFO box shows.
        Run("2", 30)
        Assert.True(boxSeen)
        Assert.Equal("3", counterAtBox)
        Assert.True(downloadedAtBox)
        Assert.Equal(100, progressAtBox)
        Assert.Equal("100%", labelAtBox)
    End Sub

    <Fact>
    Public Sub FinishLowersCounterStartsNewProgramAndCloses()
        Dim form As CWTupdater.Form1 = Run("2", 30)
        Dim until As Date = Now.AddSeconds(20)
        While Not File.Exists(startedFile) AndAlso Now < until
            Threading.Thread.Sleep(100)
        End While
        ' After finishing, the counter is back at its starting value of 2.
        Assert.Equal("2", File.ReadAllText(counterFile))
        Assert.True(File.Exists(startedFile))
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub NegativeCounterNoLocalCopyOrFailedDownloadNeverFinish()
        Dim form As CWTupdater.Form1 = Run("-1", 3)
        Assert.Equal("-1", File.ReadAllText(counterFile))
        Assert.Equal("old", File.ReadAllText(localFile))
        form.Dispose()

        Run("2", 3, oldCopy:=False).Dispose()
        Assert.False(File.Exists(localFile))

        ' With the served file gone, the server answers 404, so no INFO box appears and the old
        ' copy stays.
        File.Delete(served)
        form = Run("2", 3)
        Assert.False(boxSeen)
        Assert.True(errorSeen)
        Assert.Equal("old", File.ReadAllText(localFile))
        Assert.Equal("2", File.ReadAllText(counterFile))
        Assert.False(form.IsDisposed)
        form.Dispose()
    End Sub
End Class
