''' <summary>
''' Downloads one file from an FTP server into a local folder and, if asked, deletes it from the
''' server afterwards. It reports success as a Boolean and passes any exception back through
''' ExceptionInfo instead of throwing.
''' </summary>
Module mod_downloader
    Public Function DownloadSingleFile(ByVal ftpAddress As String, ByVal ftpUser As String, ByVal ftpPassword As String, ByVal fileToDownload As String, ByVal downloadTargetFolder As String, ByVal deleteAfterDownload As Boolean, ByRef ExceptionInfo As Exception) As Boolean
        Dim resultBool As Boolean = False
        Try
            Dim sourceFile As String
            Dim targetFile As String

            ' The path is joined by plain concatenation, so the separator between address and file
            ' name must come from one of the two arguments.
            sourceFile = ftpAddress & fileToDownload
            targetFile = System.IO.Path.GetFileName(sourceFile)
            targetFile = targetFile.Replace("/", "\")
            ' The same applies to the folder: "C:\in" & "a.txt" gives "C:\ina.txt".
            targetFile = downloadTargetFolder & targetFile
            My.Computer.Network.DownloadFile(sourceFile, targetFile, ftpUser, ftpPassword)

            'Do we need to delete the file from Server
            If deleteAfterDownload = True Then

                'Delete File
                Dim request As System.Net.FtpWebRequest = Nothing
                ' The delete is sent only after DownloadFile has returned without an exception.
                request = DirectCast(System.Net.WebRequest.Create(sourceFile), System.Net.FtpWebRequest)
                With request
                    .Credentials = New System.Net.NetworkCredential(ftpUser, ftpPassword)
                    .Method = System.Net.WebRequestMethods.Ftp.DeleteFile
                End With
                Dim response As System.Net.FtpWebResponse = DirectCast(request.GetResponse, System.Net.FtpWebResponse)
                response.Close()
                request = Nothing
            End If
            ' On failure this line is skipped, so False is returned and ExceptionInfo is set. On
            ' success ExceptionInfo is left as the caller passed it.
            resultBool = True
        Catch ex As Exception
            ExceptionInfo = ex
        End Try
        Return resultBool
    End Function
End Module
