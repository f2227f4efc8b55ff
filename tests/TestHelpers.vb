Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' An HTTP/1.1 server on 127.0.0.1 for the tests. Each connection gets one reply and is closed; the
''' reply function receives the request head and returns the status line, with any extra header lines
''' after it, and the body.
''' </summary>
Friend Class TestServer
    Implements IDisposable

    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly reply As Func(Of String, (Status As String, Body As Byte()))

    Sub New(reply As Func(Of String, (Status As String, Body As Byte())))
        Me.reply = reply
        listener.Start()
        Dim serving As New Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
    End Sub

    ReadOnly Property Port As Integer
        Get
            Return DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        Try
            Do
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Dim head As New StringBuilder()
                    Do Until head.ToString().EndsWith(vbCrLf & vbCrLf)
                        Dim b As Integer = stream.ReadByte()
                        If b < 0 Then Exit Do
                        head.Append(ChrW(b))
                    Loop
                    Dim answer = reply(head.ToString())
                    Dim body As Byte() = If(answer.Body, New Byte() {})
                    Dim header As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & answer.Status & vbCrLf &
                        "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(header, 0, header.Length)
                    stream.Write(body, 0, body.Length)
                End Using
            Loop
        Catch ex As SocketException
            ' Dispose stops the listener, which ends AcceptTcpClient.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class

''' <summary>
''' Drives a frmFileDownload, shown as Main shows it, through its private controls. A WinForms Timer,
''' started first, answers each dialog the form opens (a Form in Application.OpenForms under Mono):
''' a message box is recorded as "caption: text" and closed with Answer; a file dialog gets
''' FileToPick typed and accepted, or is cancelled when FileToPick is Nothing.
''' </summary>
Friend Class FormDriver
    Implements IDisposable

    Private ReadOnly Form As New frmFileDownload()
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Public FileToPick As String
    Private ReadOnly ticksShown As New Dictionary(Of Form, Integer)
    Private WithEvents dialogTimer As New System.Windows.Forms.Timer With {.Interval = 50}

    Sub New()
        dialogTimer.Start()
        Form.Show()
    End Sub

    Function Control(name As String) As Control
        Return ControlOf(Form, name)
    End Function

    Shared Function ControlOf(window As frmFileDownload, name As String) As Control
        Return DirectCast(GetType(frmFileDownload).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window), Control)
    End Function

    Sub Click(name As String)
        ' Mono's file dialog shows the same Form each time, so each click starts the count anew.
        ticksShown.Clear()
        DirectCast(Control(name), Button).PerformClick()
    End Sub

    ''' <summary>Fills URL and File Directory, clicks Download ! and waits for the download to end.</summary>
    Sub Download(url As String, folder As String)
        Control("txtURL").Text = url
        Control("txtFileName").Text = folder
        Click("cmdDownload")
        WaitFor(Function() Control("cmdDownload").Enabled)
    End Sub

    Sub WaitFor(condition As Func(Of Boolean))
        Dim giveUp As Date = Date.Now.AddSeconds(30)
        Do Until condition()
            If Date.Now > giveUp Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Reads a downloaded file once the download thread has closed it.</summary>
    Function ReadWhenClosed(path As String) As Byte()
        Dim bytes As Byte() = Nothing
        WaitFor(Function()
                    Try
                        bytes = File.ReadAllBytes(path)
                        Return True
                    Catch ex As IOException
                        Return False
                    End Try
                End Function)
        Return bytes
    End Function

    Private Sub dialogTimer_Tick(sender As Object, e As EventArgs) Handles dialogTimer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If dialog Is Form OrElse Not dialog.Visible OrElse Not dialog.IsHandleCreated Then Continue For
            Dim shown As Integer = 0
            ticksShown.TryGetValue(dialog, shown)
            ticksShown(dialog) = shown + 1
            ' Answered on the tick after it shows: Mono's file dialog loses a click in the tick it opens.
            If shown <> 1 Then Continue For
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(dialog.Text & ": " & CStr(text.GetValue(dialog)))
                Dim result As DialogResult = Answer
                dialog.BeginInvoke(Sub() dialog.DialogResult = result)
            ElseIf FileToPick IsNot Nothing Then
                dialog.ActiveControl.Text = FileToPick
                DirectCast(dialog.AcceptButton, Button).PerformClick()
            Else
                dialog.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialogTimer.Dispose()
        Form.Close()
    End Sub
End Class
