Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each job of ../shared/JOBS.md through frmFileDownload, against servers on 127.0.0.1.</summary>
Public Class DownloadTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own empty folder under the temp path, because xUnit creates a new
    ''' instance of the class for every test. Dispose then removes the folder and everything the
    ''' downloads wrote into it.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Joins the user name and password as "name:password", takes the ASCII bytes and
    ''' Base64-encodes them after "Basic ". The fake servers compare this string against the
    ''' Authorization or Proxy-Authorization line of the request head.
    ''' </summary>
    Private Shared Function Basic(userAndPassword As String) As String
        Return "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(userAndPassword))
    End Function

    <Fact>
    Public Sub Main_OpensTheWindowAndCancelEndsTheProgram()
        Dim title As String = Nothing
        ' Main blocks in the form's message loop, so the test can only act from a WinForms timer
        ' that ticks inside that loop. It waits for the visible window, stops itself so Cancel is
        ' clicked only once, then records the title.
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       Dim window = Application.OpenForms.OfType(Of frmFileDownload)().FirstOrDefault()
                                       If window Is Nothing OrElse Not window.Visible Then Return
                                       timer.Stop()
                                       title = window.Text
                                       DirectCast(FormDriver.ControlOf(window, "cmdCancel"), Button).PerformClick()
                                   End Sub
            timer.Start()
            ' Returns only after the window closes, so if Cancel did not end the program the test
            ' would hang here.
            frmFileDownload.Main()
        End Using
        ' The title stays Nothing if no visible frmFileDownload ever appeared.
        Assert.Equal("HTTP file Downloader", title)
    End Sub

    <Fact>
    Public Sub Download_SavesTheBytesUnderTheLastSegmentOfTheFinalUri()
        ' Every byte value, from 255 down: the file starts FF FE, which a byte-order-mark check takes for UTF-16.
        Dim served As Byte() = Enumerable.Range(0, 5120).Select(Function(i) CByte(255 - i Mod 256)).ToArray()
        ' Served for any path other than /go and /files/data.bin, including the bare root used by
        ' the second download.
        Dim page As Byte() = Encoding.ASCII.GetBytes("<html>home</html>")
        ' A request for /go gets a 302 redirect to /files/data.bin. The expected file name is
        ' data.bin, not go, so the name must come from the URI after the redirect.
        Using server As New TestServer(Function(head)
                                           If head.StartsWith("GET /go ") Then Return ("302 Found" & vbCrLf & "Location: /files/data.bin", Nothing)
                                           If head.StartsWith("GET /files/data.bin ") Then Return ("200 OK", served)
                                           Return ("200 OK", page)
                                       End Function),
              driver As New FormDriver()
            ' The download thread must leave the controls to the form's thread.
            Dim changedOffThread As Boolean = False
            ' InvokeRequired is True only when the label's text is changed from a thread other
            ' than the form's. OrElse keeps the flag True once any such change has happened.
            AddHandler driver.Control("lblStatus").TextChanged, Sub(label, e) changedOffThread = changedOffThread OrElse DirectCast(label, Control).InvokeRequired
            driver.Download("http://127.0.0.1:" & server.Port & "/go", folder)
            ' ReadWhenClosed keeps retrying until the download thread has released the file.
            Assert.Equal(served, driver.ReadWhenClosed(Path.Combine(folder, "data.bin")))
            Assert.Equal("File Size Remaining : 0", driver.Control("lblStatus").Text)
            ' 5120 is the Content-Length of the served bytes, so the bar's maximum follows the
            ' response length.
            Assert.Equal(5120, DirectCast(driver.Control("prgFileDownload"), ProgressBar).Maximum)

            ' The path "/" has no last segment, so the download must fall back to the name
            ' default.htm.
            driver.Download("http://127.0.0.1:" & server.Port & "/", folder)
            Assert.Equal(page, driver.ReadWhenClosed(Path.Combine(folder, "default.htm")))
            Assert.Empty(driver.Messages)
            Assert.False(changedOffThread)
        End Using
    End Sub

    <Fact>
    Public Sub Download_ReportsAnEmptyUrlAndAServerError()
        ' Every request, whatever its path, gets a 404 with an empty body.
        Using server As New TestServer(Function(head) ("404 Not Found", Nothing)), driver As New FormDriver()
            ' The empty URL must be rejected with a message box, which becomes Messages(0).
            driver.Download("", folder)
            driver.Download("http://127.0.0.1:" & server.Port & "/missing.txt", folder)

            Assert.Equal(2, driver.Messages.Count)
            Assert.Contains("URL must be provided", driver.Messages(0))
            Assert.StartsWith("Error in HTTP download: ", driver.Messages(1))
            Assert.Contains("404", driver.Messages(1))
            ' Neither the rejected URL nor the 404 may leave a file behind.
            Assert.Empty(Directory.GetFiles(folder))
        End Using
    End Sub

    <Fact>
    Public Sub Download_AsksBeforeReplacingAnExistingFile()
        Dim target As String = Path.Combine(folder, "notes.txt")
        File.WriteAllText(target, "old")
        Using server As New TestServer(Function(head) ("200 OK", Encoding.ASCII.GetBytes("new"))), driver As New FormDriver()
            Dim url As String = "http://127.0.0.1:" & server.Port & "/notes.txt"
            ' Answering Cancel to the "File Exists" box keeps the old file.
            driver.Answer = DialogResult.Cancel
            ' Three refusals: a response left open holds one of the two connections a host gets.
            For refusal As Integer = 1 To 3
                driver.Download(url, folder)
            Next
            Assert.Equal("old", File.ReadAllText(target))

            driver.Answer = DialogResult.OK
            driver.Download(url, folder)
            Assert.Equal("new", Encoding.ASCII.GetString(driver.ReadWhenClosed(target)))

            ' Each refusal records two boxes, "File Exists" and then the rename hint, so 3 × 2 =
            ' 6. The accepted overwrite adds one more "File Exists", making 7, with that last one
            ' at index 6.
            Assert.Equal(7, driver.Messages.Count)
            Assert.StartsWith("File Exists: ", driver.Messages(0))
            Assert.Contains("File exists change the file name", driver.Messages(1))
            Assert.StartsWith("File Exists: ", driver.Messages(6))
        End Using
    End Sub

    <Fact>
    Public Sub Download_SendsTheServerUserNameAndPassword()
        Dim content As Byte() = Encoding.ASCII.GetBytes("for ann only")
        Using server As New TestServer(Function(head)
                                           ' The server answers 200 only when the request carries
                                           ' the Basic value of the expected credentials.
                                           ' Otherwise it sends 401 with a Basic challenge, which
                                           ' lets the client retry with what was typed.
                                           If head.Contains("Authorization: " & Basic("ann:s3cret")) Then Return ("200 OK", content)
                                           Return ("401 Unauthorized" & vbCrLf & "WWW-Authenticate: Basic realm=""files""", Nothing)
                                       End Function),
              driver As New FormDriver()
            Dim url As String = "http://127.0.0.1:" & server.Port & "/private.txt"
            driver.Control("txtUserName").Text = "ann"
            driver.Control("txtPassword").Text = "wrong"
            driver.Download(url, folder)
            ' The wrong password must produce exactly one message mentioning 401, with no file
            ' written.
            Assert.Contains("401", Assert.Single(driver.Messages))
            Assert.Empty(Directory.GetFiles(folder))

            driver.Control("txtPassword").Text = "s3cret"
            driver.Download(url, folder)
            Assert.Equal(content, driver.ReadWhenClosed(Path.Combine(folder, "private.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub ProxyCheckBox_EnablesTheProxyFieldsAndTheirPortMustBeANumber()
        Dim fields As String() = {"txtProxyServer", "txtPort", "txtProxyUserName", "txtProxyPassword"}
        Using driver As New FormDriver()
            Dim box As CheckBox = DirectCast(driver.Control("checkBox1"), CheckBox)
            ' The 8080 typed here is expected to be replaced with 80 as soon as the box is
            ' checked.
            driver.Control("txtPort").Text = "8080"
            box.Checked = True
            Assert.All(fields, Sub(name) Assert.True(driver.Control(name).Enabled))
            Assert.Equal("80", driver.Control("txtPort").Text)
            box.Checked = False
            Assert.All(fields, Sub(name) Assert.False(driver.Control(name).Enabled))

            box.Checked = True
            ' With a port that is not a number, the attempt must end in a single "Some Error
            ' occured" message.
            driver.Control("txtPort").Text = "eighty"
            driver.Download("http://127.0.0.1:1/never.txt", folder)
            Assert.Contains("Some Error occured", Assert.Single(driver.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub Download_GoesThroughTheTypedProxyWithItsUserNameAndPassword()
        Dim content As Byte() = Encoding.ASCII.GetBytes("from the proxy")
        Dim lastRequest As String = Nothing
        ' The proxy records the last request head. Without the expected Proxy-Authorization value
        ' it answers 407 with a Basic proxy challenge.
        Using proxy As New TestServer(Function(head)
                                          lastRequest = head
                                          If head.Contains("Proxy-Authorization: " & Basic("pat:pw")) Then Return ("200 OK", content)
                                          Return ("407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy""", Nothing)
                                      End Function),
              driver As New FormDriver()
            ' The host does not resolve, so only the proxy can serve it.
            Dim url As String = "http://files.example:" & proxy.Port & "/a/via.bin"
            DirectCast(driver.Control("checkBox1"), CheckBox).Checked = True
            driver.Control("txtProxyServer").Text = "127.0.0.1"
            ' Typed after the box is checked, since checking it resets the port to 80.
            driver.Control("txtPort").Text = CStr(proxy.Port)
            driver.Download(url, folder)
            ' No proxy user name or password is set yet, so exactly one 407 message is expected.
            Assert.Contains("407", Assert.Single(driver.Messages))

            driver.Control("txtProxyUserName").Text = "pat"
            driver.Control("txtProxyPassword").Text = "pw"
            driver.Download(url, folder)
            Assert.Equal(content, driver.ReadWhenClosed(Path.Combine(folder, "via.bin")))
            ' A request sent through a proxy names the absolute URL on its request line. The line
            ' starting with "GET " plus the full URL shows the request went via the typed proxy
            ' and not directly to the host.
            Assert.StartsWith("GET " & url & " ", lastRequest)
        End Using
    End Sub

    <Fact>
    Public Sub DirectoryButton_PutsTheChosenFilesFolderIntoFileDirectory()
        Dim chosen As String = Path.Combine(folder, "pick.txt")
        File.WriteAllText(chosen, "x")
        Using driver As New FormDriver()
            ' FormDriver's timer types this path into the open file dialog and accepts it.
            driver.FileToPick = chosen
            driver.Click("cmdDirectory")
            ' Only the folder of the picked file is expected in the field, not the file's full
            ' path.
            Assert.Equal(folder, driver.Control("txtFileName").Text)

            ' With no file to pick, the dialog is cancelled, and the field is expected to fall
            ' back to "C:\".
            driver.FileToPick = Nothing
            driver.Click("cmdDirectory")
            Assert.Equal("C:\", driver.Control("txtFileName").Text)
        End Using
    End Sub
End Class
