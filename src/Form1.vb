Imports System, System.Net, System.Net.Sockets, System.IO, System.String, System.Text, System.Collections.Generic, System.Security.Cryptography

Public Class Form1
    ''' <summary>
    ''' This value is joined with the application version and hashed in Form1_Load, and the
    ''' resulting digest is sent as the auth value with every counter post.
    ''' </summary>
    Dim pass As String = "YOUR_PASS_PHRASE"
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = 0
        ' MD5CalcString returns uppercase hex, so ToLower leaves 32 lowercase hex digits in
        ' TextBox2, which each post.php request then reuses.
        TextBox2.Text = MD5CalcString(pass + Application.ProductVersion).ToLower

        Dim ct As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/counter.txt")
        Dim res As HttpWebResponse = ct.GetResponse
        Dim read As New StreamReader(res.GetResponseStream)
        TextBox1.Text = read.ReadToEnd
        read.Close()

        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ' Load calls the click handler directly, so the update starts as soon as the form opens,
        ' without a click.
        Call Button1_Click(sender, e)
    End Sub

    Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ct As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/counter.txt")
        Dim res As HttpWebResponse = ct.GetResponse
        Dim read As New StreamReader(res.GetResponseStream)
        TextBox1.Text = read.ReadToEnd
        read.Close()

        If TextBox1.Text >= 0 Then
            ' The counter is read fresh, raised by one and posted back before the download starts.
            ' The completion handler later re-reads it and posts one less, so a read of 4 posts 5
            ' here.
            TextBox1.Text += 1
            Dim up As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/post.php?auth=" & TextBox2.Text & "&w=" & TextBox1.Text)
            up.GetResponse().Close()

            Dim localFile As String = Path.Combine(My.Application.Info.DirectoryPath, "Customize Webtool.exe")

            Try
                If IO.File.Exists(localFile) Then
                    ' The current executable is copied to a .old file before it is deleted, so
                    ' OnFileDownloadCompleted can copy it back if the download fails.
                    IO.File.Copy(localFile, localFile & ".old", True)
                    IO.File.Delete(localFile)
                    Dim wc As New System.Net.WebClient()
                    AddHandler wc.DownloadProgressChanged, AddressOf OnDownloadProgressChanged
                    ' DownloadFileAsync returns at once, and progress and completion are reported
                    ' through the two handlers; the bar's 0 to 100 range matches
                    ' ProgressPercentage.
                    wc.DownloadFileAsync(New System.Uri("http://updates.example/CWTFILES/cwt_update_standard/Customize%20Webtool.exe"), localFile)
                    AddHandler wc.DownloadFileCompleted, AddressOf OnFileDownloadCompleted
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub ProgressBar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

    Private Sub OnDownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)

        Dim percentage As Integer = e.ProgressPercentage
        ' A reported 37 sets the bar to 37 and the label to "37%".
        ProgressBar1.Value = percentage
        Label2.Text = percentage & "%"

    End Sub

    Private Sub OnFileDownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' On success, once the message is acknowledged, the counter is re-read and posted one
        ' lower, the new executable is started and the form is disposed.
        If e.Error Is Nothing AndAlso Not e.Cancelled Then
            If MessageBox.Show("Successful", "INFO", MessageBoxButtons.OK, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK Then
                Dim ct As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/counter.txt")
                Dim res As HttpWebResponse = ct.GetResponse
                Dim read As New StreamReader(res.GetResponseStream)
                TextBox1.Text = read.ReadToEnd
                read.Close()

                TextBox1.Text -= 1
                Dim up As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/post.php?auth=" & TextBox2.Text & "&w=" & TextBox1.Text)
                up.GetResponse().Close()

                Dim localFile As String = Path.Combine(My.Application.Info.DirectoryPath, "Customize Webtool.exe")
                Process.Start(localFile)
                Me.Dispose()
            End If
        End If
        ' A cancelled download returns here without restoring the backup or changing the counter.
        If e.Cancelled Then
            Exit Sub
        ElseIf e.Error IsNot Nothing Then
            Dim localFile As String = Path.Combine(My.Application.Info.DirectoryPath, "Customize Webtool.exe")
            ' The backup is written back over the failed download with overwrite enabled, then the
            ' counter is decremented the same way as on success before the error text is shown.
            IO.File.Copy(localFile & ".old", localFile, True)
            Dim ct As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/counter.txt")
            Dim res As HttpWebResponse = ct.GetResponse
            Dim read As New StreamReader(res.GetResponseStream)
            TextBox1.Text = read.ReadToEnd
            read.Close()
            TextBox1.Text -= 1
            Dim up As HttpWebRequest = WebRequest.Create("http://updates.example/CWTFILES/counter/post.php?auth=" & TextBox2.Text & "&w=" & TextBox1.Text)
            up.GetResponse().Close()
            MsgBox(e.Error.ToString)
            Exit Sub
        End If
        Exit Sub
    End Sub

    Public Function MD5CalcString(ByVal strData As String) As String
        Dim md5Obj As New MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte = System.Text.Encoding.UTF8.GetBytes(strData)

        Dim result() As Byte = md5Obj.ComputeHash(bytesToHash)
        md5Obj = Nothing

        ' MD5 always yields 16 bytes, so the returned string is always 32 characters.
        Return ByteArrayToString(result)
    End Function

    Private Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New System.Text.StringBuilder(arrInput.Length)
        Dim i As Int32
        For i = 0 To arrInput.Length - 1
            ' "X2" writes each byte as two uppercase hex digits, so byte 10 becomes "0A" and the
            ' output is twice the input length.
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString()
    End Function

End Class
