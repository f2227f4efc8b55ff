' Downloads one HTTP resource into a local folder and reports progress and errors to a
' frmFileDownload form. The constructors only store the URL, the optional server and proxy
' credentials, the target folder and the form. downloadFile then does all the work in one call: it
' sends the request, names the file after the last segment of the final response path, creates
' that file and copies the body into it chunk by chunk. Progress goes to the form through
' HandleStatus, and each caught failure goes through EnableDownloadAgainAfterError.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Security.Permissions

Public Class CDownload

    Private ReadOnly UriToResolve As String
    Private ReadOnly proxy As Boolean
    Private ReadOnly normalUserName As String
    Private ReadOnly normalPassword As String
    Private ReadOnly proxyServer As String
    Private ReadOnly proxyUserName As String
    Private ReadOnly proxyPassword As String
    Private ReadOnly proxyPort As Integer
    Private ReadOnly downloadFolder As String
    ''' <summary>
    ''' Receives every progress and error callback, so the form must outlive the call to
    ''' downloadFile.
    ''' </summary>
    Private ReadOnly frmMain As frmFileDownload = Nothing
    ''' <summary>
    ''' Kept as a field, so after downloadFile returns it still refers to the writer that Finally
    ''' closed.
    ''' </summary>
    Private pfileWriter As StreamWriter = Nothing
    Private sFile As String = Nothing

    ''' <summary>
    ''' The file is saved in folderOnDisk under the name that the response URI gives.
    ''' </summary>
    Sub New(ByVal url As String, ByVal normalUser As String, ByVal normalPass As String, _
    ByVal proxy As Boolean, _
    ByVal proxyServer As String, ByVal proxyPort As Integer, _
    ByVal proxyUser As String, _
    ByVal proxyPass As String, _
    ByVal folderOnDisk As String, _
    ByVal frmMain As frmFileDownload)
        Me.UriToResolve = url
        Me.normalUserName = normalUser
        Me.normalPassword = normalPass
        Me.proxy = proxy
        Me.proxyServer = proxyServer
        Me.proxyUserName = proxyUser
        Me.proxyPassword = proxyPass
        Me.proxyPort = proxyPort
        Me.downloadFolder = folderOnDisk
        Me.frmMain = frmMain
    End Sub

    Sub New(ByVal url As String, ByVal frmMain As frmFileDownload)
        ' With this overload the file goes to C:\temp\, no credentials are sent and no proxy is
        ' set.
        Me.New(url, Nothing, Nothing, False, Nothing, 0, Nothing, Nothing, "C:\temp\", frmMain)
    End Sub


    Sub New(ByVal fileURL As String, ByVal folderOnDisk As String, _
    ByVal frmMain As frmFileDownload)
        Me.New(fileURL, Nothing, Nothing, False, Nothing, 0, Nothing, Nothing, folderOnDisk, frmMain)
    End Sub

    Public Sub downloadFile()
        Dim bufferSize As Integer = 1024
        Dim numberOfBytesRead As Integer = 0
        Dim charBuffer(1025) As Char
        Dim downloadSuccess As Boolean = False
        Dim Filepath As String = Nothing

        While Not (downloadSuccess)
            Dim pResponse As HttpWebResponse = Nothing
            Try
                If proxy Then
                    Dim pProxy As WebProxy = New WebProxy(proxyServer, proxyPort)
                    pProxy.BypassProxyOnLocal = True
                    ' This sets the process-wide default proxy, so the request created next, and
                    ' later requests in the process, pick it up.
                    GlobalProxySelection.Select = pProxy
                End If

                ' Open an stream to the HTTP resource specified by the HTTP URL.
                Dim pRequest As HttpWebRequest = DirectCast(System.Net.WebRequest.Create(UriToResolve), System.Net.HttpWebRequest)

                pRequest.AllowAutoRedirect = True
                ' In VB a string compared with Nothing counts as empty, so an empty user name
                ' sends no credentials, just as Nothing does.
                If normalUserName <> Nothing Then pRequest.Credentials = New NetworkCredential(normalUserName, normalPassword)
                If proxyUserName <> Nothing Then pRequest.Proxy.Credentials = New NetworkCredential(proxyUserName, proxyPassword)

                pResponse = DirectCast(pRequest.GetResponse(), System.Net.HttpWebResponse)

                Dim strPath As String = pResponse.ResponseUri.AbsolutePath
                Dim iPos As Integer = InStrRev(strPath, "/")

                Dim strFileName As String
                ' Example: a response path of /files/report.pdf gives iPos 7, and Substring(7)
                ' yields report.pdf. A bare / fails the length test and falls back to default.htm.
                If iPos > 0 And Len(strPath) > 1 Then
                    strFileName = strPath.Substring(iPos)
                Else
                    strFileName = "default.htm"
                End If

                Console.WriteLine("file Name is {0}", strFileName)
                Console.WriteLine(pResponse.StatusDescription)
                downloadSuccess = True

                ' The form first gets this total as the progress-bar maximum. The loop then sends
                ' the bytes still left after each chunk, for example 3000, then 1976, then 952.
                Dim totalSize As Long = pResponse.ContentLength

                ' Let the controller inform the caller application to set a max size for the progress bar since we know the file size
                frmMain.HandleStatus(CInt(totalSize), False)

                ' With a folder shorter than three characters, sFile stays Nothing and FileStream
                ' then throws an ArgumentNullException, which the inner Catch reports.
                If downloadFolder.Length >= 3 Then
                    Dim lastBackslash As Integer = downloadFolder.LastIndexOf("\")
                    If lastBackslash = downloadFolder.Length Then
                        Filepath = downloadFolder
                        sFile = downloadFolder & strFileName
                    Else
                        ' If condition perform only if "Filepath" is a Empty string. 
                        If Filepath = "" Then Filepath = downloadFolder
                        ' Check if last character is "\" if not apend "\" else directly concat with file name.
                        If Right(Filepath, 1) <> "\" Then Filepath = downloadFolder & "\"
                        ' Example: D:\dl becomes D:\dl\report.pdf; D:\dl\ is already terminated
                        ' and is used as it is.
                        sFile = Filepath & strFileName
                    End If
                End If

                Try
                    If File.Exists(sFile) Then
                        Dim answer As DialogResult = MessageBox.Show("File Already Exist..Delete it..", "File Exists", MessageBoxButtons.OKCancel)
                        If answer = DialogResult.OK Then
                            File.Delete(sFile)
                        Else
                            ' No Catch in this Try matches this exception, so it reaches the outer
                            ' Catch for System.Exception and is reported to the form.
                            Throw New ApplicationException("File exists change the file name before downloading")
                        End If
                    End If

                    Try
                        Dim requestToWriteInDisk As New FileIOPermission(FileIOPermissionAccess.AllAccess, Filepath)

                        ' CreateNew throws if the file appeared after the check above; that
                        ' exception lands in the Catch for System.Exception below.
                        pfileWriter = New StreamWriter(New FileStream(sFile, FileMode.CreateNew, FileAccess.Write, FileShare.None), Encoding.GetEncoding(28591))
                    Catch ex As System.ArgumentNullException
                        downloadSuccess = True
                        frmMain.EnableDownloadAgainAfterError(ex)
                    Catch ex As System.ArgumentException
                        downloadSuccess = True
                        frmMain.EnableDownloadAgainAfterError(ex)
                    Catch ex As System.Exception
                        downloadSuccess = True
                        frmMain.EnableDownloadAgainAfterError(ex)
                    End Try

                Catch ex As System.IO.IOException
                    downloadSuccess = True
                    frmMain.EnableDownloadAgainAfterError(ex)
                End Try
                ' Without a file to write into, the error is already reported and nothing is read.
                If pfileWriter Is Nothing Then Exit Try

                Dim pReader As New StreamReader(pResponse.GetResponseStream, Encoding.GetEncoding(28591), False)
                ' ISO-8859-1 maps each byte to one char and back, so every byte value is written as
                ' it was sent and the count read can be subtracted from the byte total.
                numberOfBytesRead = pReader.Read(charBuffer, 0, bufferSize)

                ' Store each read in the file
                While numberOfBytesRead > 0
                    ' Only the count actually read is written, so a short final read does not copy
                    ' stale characters left in the buffer.
                    pfileWriter.Write(charBuffer, 0, numberOfBytesRead)
                    totalSize = totalSize - numberOfBytesRead
                    frmMain.HandleStatus(CInt(totalSize), True)

                    numberOfBytesRead = pReader.Read(charBuffer, 0, bufferSize)
                End While
                ' Leave the status bar empty
                frmMain.HandleStatus(0, True)
            Catch ex As System.Net.WebException
                Console.WriteLine("A WebException has been caught!")
                Console.WriteLine(ex.ToString())
                ' ProtocolError means the server answered with an error status, such as 404,
                ' rather than the connection failing.
                If ex.Status = WebExceptionStatus.ProtocolError Then
                    Console.Write("The protocol error returned by the server is ")
                    Console.WriteLine(ex.Message)
                    Console.WriteLine()
                End If
                downloadSuccess = True
                frmMain.EnableDownloadAgainAfterError(ex)
            Catch ex As System.UriFormatException
                Console.WriteLine("A URIFormatException has been caught!")
                Console.WriteLine(ex.ToString())
                downloadSuccess = True
                frmMain.EnableDownloadAgainAfterError(ex)
            Catch ex As System.Exception
                downloadSuccess = True
                frmMain.EnableDownloadAgainAfterError(ex)
            Finally
                ' If the file stream or the response is still not closed, close it.
                If pfileWriter IsNot Nothing Then pfileWriter.Close()
                ' Finally runs after Exit Try, after success and after every caught error, so the
                ' response is released on all of these paths.
                If pResponse IsNot Nothing Then pResponse.Close()
            End Try
        End While
    End Sub

End Class
