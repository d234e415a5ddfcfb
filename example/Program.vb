' Usage: example ftpAddress user password fileToDownload targetFolder [delete]
Module Program
    Sub Main(args As String())
        Dim ex As Exception = Nothing
        If DownloadSingleFile(args(0), args(1), args(2), args(3), args(4), args.Length > 5, ex) Then
            Console.WriteLine("Downloaded")
        Else
            Console.WriteLine("Failed: " & ex.Message)
        End If
    End Sub
End Module
