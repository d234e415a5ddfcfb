' Each test runs against its own pyftpdlib server on 127.0.0.1, serving a fresh folder.
Public Class DownloadTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets its own folders; the ".d" suffix keeps them apart from the temp file
    ''' GetTempFileName creates, and the trailing slash lets paths be joined by concatenation.
    ''' </summary>
    ReadOnly remote As String = Directory.CreateDirectory(Path.GetTempFileName() & ".d").FullName & "/"
    ReadOnly local As String = Directory.CreateDirectory(Path.GetTempFileName() & ".d").FullName & "/"
    Shared nextPort As Integer = 20000 + New Random().Next(20000)
    ''' <summary>
    ''' Instances start from a shared random base port between 20000 and 39999, and
    ''' Interlocked.Increment gives each a distinct port even when tests run in parallel.
    ''' </summary>
    ReadOnly port As Integer = Threading.Interlocked.Increment(nextPort)
    ReadOnly server As Process
    Dim ex As Exception

    Sub New()
        File.WriteAllText(remote & "a.txt", "hello")
        server = Process.Start("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {port} -u user -P pass -w -d {remote}")
        ' Polls up to 50 times, 100 ms apart (about five seconds), until the server accepts a
        ' connection.
        For i = 1 To 50
            Try
                Call New Net.Sockets.TcpClient("127.0.0.1", port).Close()
                Exit For
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub

    Function Download(delete As Boolean) As Boolean
        Return DownloadSingleFile($"ftp://127.0.0.1:{port}/", "user", "pass", "a.txt", local, delete, ex)
    End Function

    <Fact> Sub DownloadKeepsServerCopy()
        Assert.True(Download(False))
        Assert.Null(ex)
        Assert.Equal("hello", File.ReadAllText(local & "a.txt"))
        Assert.True(File.Exists(remote & "a.txt"))
    End Sub

    <Fact> Sub DownloadThenDeleteRemovesServerCopy()
        Assert.True(Download(True))
        Assert.Equal("hello", File.ReadAllText(local & "a.txt"))
        Assert.False(File.Exists(remote & "a.txt"))
    End Sub

    <Fact> Sub FailedDownloadReportsExceptionAndDeletesNothing()
        ' An existing local copy makes the download fail, and the test expects an IOException with
        ' the server file left in place.
        File.WriteAllText(local & "a.txt", "old")
        Assert.False(Download(True))
        Assert.IsType(Of IOException)(ex)
        Assert.True(File.Exists(remote & "a.txt"))
    End Sub
End Class
