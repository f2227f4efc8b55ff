' Windows Forms window that collects a URL, destination folder, credentials and optional proxy
' settings, then hands them to a CDownload object whose downloadFile runs on a new thread. The
' download button is disabled while a download is running. The worker reports back through
' HandleStatus or EnableDownloadAgainAfterError, which re-enable the button when the download
' finishes or fails. Both callbacks move onto the form's thread before touching controls. The
' proxy checkbox decides whether the proxy fields can be edited and whether their values are
' passed on.
Imports System.Threading
Imports System.IO
Public Class frmFileDownload

    <STAThread()> _
    Shared Sub Main()

        Application.Run(New frmFileDownload)
    End Sub

    Private WithEvents Form1 As System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Form1 = Me

        'Required for Windows Form Designer support
        InitializeComponent()
    End Sub


    Private Sub cmdDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDirectory.Click

        With OpenFileDialog1
            .CheckFileExists = True
            .CheckPathExists = True
            .InitialDirectory = "C:\"
        End With

        Dim dres As DialogResult = OpenFileDialog1.ShowDialog()

        Select Case dres
            Case DialogResult.OK
                Dim strFileNameFull As String = OpenFileDialog1.FileName
                ' Keeps only the folder of the chosen file, e.g. "C:\dl\a.zip" becomes "C:\dl" on Windows and
                ' "/dl/a.zip" becomes "/dl" under Mono.
                Dim lastIndex As Integer = strFileNameFull.LastIndexOf(Path.DirectorySeparatorChar)
                ' A separator at index 0, or none at all (-1), leaves the folder box unchanged.
                If lastIndex > 0 Then
                    txtFileName.Text = strFileNameFull.Substring(0, lastIndex)
                End If
            Case Else
                ' Cancelling the dialog resets the folder to the drive root.
                txtFileName.Text = "C:\"
        End Select
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        Try

            ' The button is disabled before validation, so every failure in this handler must
            ' reach the Catch to re-enable it. On success it stays disabled until the worker calls
            ' back.
            cmdDownload.Enabled = False
            Dim URL As String = txtURL.Text
            If (URL = "") Then
                Throw New ApplicationException("URL must be provided..")
            End If
            Dim folder As String = txtFileName.Text
            Dim sUserName As String = txtUserName.Text

            Dim sPassword As String = txtPassword.Text
            Dim sProxyServer As String = txtProxyServer.Text
            Dim bUseProxy As Boolean = checkBox1.Checked
            Dim sProxyUserName As String = Nothing
            Dim sProxyPassword As String = Nothing
            ' Without a proxy, port 80 is still passed, and the proxy user name and password are
            ' passed as Nothing.
            Dim lPort As Integer = 80

            If bUseProxy Then
                sProxyUserName = txtProxyUserName.Text
                sProxyPassword = txtProxyPassword.Text
                If txtPort.Text = "" Then
                    txtPort.Text = "80"
                End If
                ' Non-numeric port text makes CInt throw, which lands in the Catch below.
                lPort = CInt(txtPort.Text)
            End If
            Dim downloader As CDownload = New CDownload(URL, sUserName, sPassword, bUseProxy, sProxyServer, lPort, sProxyUserName, sProxyPassword, _
             folder, Me)
            Dim downloadThread As System.Threading.Thread = New System.Threading.Thread(AddressOf downloader.downloadFile)
            downloadThread.Start()

        Catch ex As Exception
            MessageBox.Show("Some Error occured while downloading file try again" + ex.ToString())
            cmdDownload.Enabled = True
        End Try
    End Sub

    Private Sub DisableProxy()
        txtPort.Enabled = False
        txtProxyPassword.Enabled = False
        txtProxyUserName.Enabled = False
        txtProxyServer.Enabled = False
    End Sub

    Private Sub EnableProxy()
        txtPort.Enabled = True
        ' Turning the proxy on overwrites any port typed earlier with 80.
        txtPort.Text = "80"
        txtProxyPassword.Enabled = True
        txtProxyUserName.Enabled = True
        txtProxyServer.Enabled = True
    End Sub
    ''' <summary>
    ''' A first call with started False sets the bar's maximum and value to the total, so the bar
    ''' starts full and counts down. For example, (1000, False) fills the bar, (400, True) sets it
    ''' to 400, and (0, True) empties it and re-enables the button. Negative sizes skip the bar
    ''' update.
    ''' </summary>
    Public Sub HandleStatus(ByVal FileSize As Integer, ByVal started As Boolean)
        ' CDownload calls from its own thread; the controls are changed on the form's thread.
        If InvokeRequired Then
            ' Invoke is synchronous, so the worker thread waits until the form thread has applied
            ' this update.
            Invoke(New Action(Of Integer, Boolean)(AddressOf HandleStatus), FileSize, started)
            Return
        End If
        lblStatus.Text = "File Size Remaining : " + CStr(FileSize)
        If Not started Then
            Try
                prgFileDownload.Maximum = FileSize
                ' A negative size makes these setters throw; the empty Catch ignores that.
                prgFileDownload.Value = FileSize
            Catch ex As Exception

            End Try
        Else
            If FileSize >= 0 Then
                prgFileDownload.Value = FileSize
            End If

            If FileSize = 0 Then
                cmdDownload.Enabled = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Shows the worker's full exception text and lets the user start another download.
    ''' </summary>
    Public Sub EnableDownloadAgainAfterError(ByVal e As Exception)
        If InvokeRequired Then
            Invoke(New Action(Of Exception)(AddressOf EnableDownloadAgainAfterError), e)
            Return
        End If
        MessageBox.Show(e.ToString(), "Error in HTTP download", MessageBoxButtons.OK)
        cmdDownload.Enabled = True
    End Sub

    Private Sub checkBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBox1.CheckedChanged
        If checkBox1.Checked Then
            EnableProxy()
        Else
            DisableProxy()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Application.Exit()
    End Sub
End Class
