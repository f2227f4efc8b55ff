Partial Class frmFileDownload
	Inherits System.Windows.Forms.Form

		#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        components.Dispose()
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.   
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.label8 = New System.Windows.Forms.Label
        Me.txtProxyPassword = New System.Windows.Forms.TextBox
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.label5 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.groupBox1 = New System.Windows.Forms.GroupBox
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.cmdDirectory = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.groupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdDownload = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.checkBox1 = New System.Windows.Forms.CheckBox
        Me.prgFileDownload = New System.Windows.Forms.ProgressBar
        Me.txtProxyUserName = New System.Windows.Forms.TextBox
        Me.txtProxyServer = New System.Windows.Forms.TextBox
        Me.label7 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(72, 88)
        Me.label8.Text = "Password"
        Me.label8.Size = New System.Drawing.Size(80, 16)
        Me.label8.TabIndex = 1
        '
        'txtProxyPassword
        '
        Me.txtProxyPassword.Location = New System.Drawing.Point(160, 88)
        Me.txtProxyPassword.PasswordChar = Chr(42)
        Me.txtProxyPassword.TabIndex = 5
        Me.txtProxyPassword.Size = New System.Drawing.Size(136, 20)
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(80, 16)
        Me.txtURL.TabIndex = 5
        Me.txtURL.Size = New System.Drawing.Size(216, 20)
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(16, 24)
        Me.label5.Text = "Server"
        Me.label5.Size = New System.Drawing.Size(56, 16)
        Me.label5.TabIndex = 4
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(208, 24)
        Me.label6.Text = "Port"
        Me.label6.Size = New System.Drawing.Size(24, 16)
        Me.label6.TabIndex = 3
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(160, 64)
        Me.txtPassword.PasswordChar = Chr(42)
        Me.txtPassword.TabIndex = 3
        Me.txtPassword.Size = New System.Drawing.Size(136, 20)
        '
        'groupBox1
        '
        Me.groupBox1.Location = New System.Drawing.Point(8, 112)
        Me.groupBox1.TabIndex = 8
        Me.groupBox1.TabStop = False
        Me.groupBox1.Size = New System.Drawing.Size(304, 120)
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(240, 24)
        Me.txtPort.TabIndex = 7
        Me.txtPort.Size = New System.Drawing.Size(56, 20)
        '
        'cmdDirectory
        '
        Me.cmdDirectory.Location = New System.Drawing.Point(280, 240)
        Me.cmdDirectory.Size = New System.Drawing.Size(32, 24)
        Me.cmdDirectory.TabIndex = 7
        Me.cmdDirectory.Text = "[...]"
        '
        'groupBox2
        '
        Me.groupBox2.Location = New System.Drawing.Point(8, 8)
        Me.groupBox2.TabIndex = 0
        Me.groupBox2.TabStop = False
        Me.groupBox2.Size = New System.Drawing.Size(304, 96)
        '
        'cmdDownload
        '
        Me.cmdDownload.Location = New System.Drawing.Point(112, 320)
        Me.cmdDownload.Size = New System.Drawing.Size(88, 24)
        Me.cmdDownload.TabIndex = 6
        Me.cmdDownload.Text = "Download !"
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(8, 296)
        Me.lblStatus.Size = New System.Drawing.Size(304, 16)
        Me.lblStatus.TabIndex = 4
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(160, 40)
        Me.txtUserName.TabIndex = 4
        Me.txtUserName.Size = New System.Drawing.Size(136, 20)
        '
        'checkBox1
        '
        Me.checkBox1.Location = New System.Drawing.Point(16, 0)
        Me.checkBox1.Text = "Proxy Server"
        Me.checkBox1.Size = New System.Drawing.Size(88, 16)
        Me.checkBox1.TabIndex = 0
        '
        'prgFileDownload
        '
        Me.prgFileDownload.Location = New System.Drawing.Point(8, 272)
        Me.prgFileDownload.TabIndex = 3
        Me.prgFileDownload.Size = New System.Drawing.Size(304, 16)
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.Location = New System.Drawing.Point(160, 56)
        Me.txtProxyUserName.TabIndex = 6
        Me.txtProxyUserName.Size = New System.Drawing.Size(136, 20)
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(80, 24)
        Me.txtProxyServer.TabIndex = 8
        Me.txtProxyServer.Size = New System.Drawing.Size(120, 20)
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(72, 56)
        Me.label7.Text = "User Name"
        Me.label7.Size = New System.Drawing.Size(80, 16)
        Me.label7.TabIndex = 2
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(24, 240)
        Me.label4.Text = "File Directory"
        Me.label4.Size = New System.Drawing.Size(80, 16)
        Me.label4.TabIndex = 1
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(96, 240)
        Me.txtFileName.TabIndex = 5
        Me.txtFileName.Size = New System.Drawing.Size(176, 20)
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(224, 320)
        Me.cmdCancel.Size = New System.Drawing.Size(88, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(16, 16)
        Me.label1.Text = "URL"
        Me.label1.Size = New System.Drawing.Size(48, 16)
        Me.label1.TabIndex = 2
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(72, 48)
        Me.label2.Text = "User Name"
        Me.label2.Size = New System.Drawing.Size(80, 16)
        Me.label2.TabIndex = 1
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(72, 64)
        Me.label3.Text = "Password"
        Me.label3.Size = New System.Drawing.Size(80, 16)
        Me.label3.TabIndex = 0
        '
        'frmFileDownload
        '
        Me.Text = "HTTP file Downloader"
        Me.MaximizeBox = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ClientSize = New System.Drawing.Size(322, 351)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.cmdDirectory)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.prgFileDownload)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.groupBox2)
        Me.groupBox1.Controls.Add(Me.checkBox1)
        Me.groupBox1.Controls.Add(Me.label8)
        Me.groupBox1.Controls.Add(Me.label7)
        Me.groupBox1.Controls.Add(Me.label6)
        Me.groupBox1.Controls.Add(Me.label5)
        Me.groupBox1.Controls.Add(Me.txtProxyPassword)
        Me.groupBox1.Controls.Add(Me.txtProxyUserName)
        Me.groupBox1.Controls.Add(Me.txtPort)
        Me.groupBox1.Controls.Add(Me.txtProxyServer)
        Me.groupBox2.Controls.Add(Me.label3)
        Me.groupBox2.Controls.Add(Me.label2)
        Me.groupBox2.Controls.Add(Me.label1)
        Me.groupBox2.Controls.Add(Me.txtPassword)
        Me.groupBox2.Controls.Add(Me.txtUserName)
        Me.groupBox2.Controls.Add(Me.txtURL)

    End Sub

#End Region

    Private WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents txtPort As System.Windows.Forms.TextBox
    Private WithEvents txtProxyUserName As System.Windows.Forms.TextBox
    Private WithEvents txtProxyPassword As System.Windows.Forms.TextBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents checkBox1 As System.Windows.Forms.CheckBox
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents cmdDirectory As System.Windows.Forms.Button
    Private WithEvents cmdDownload As System.Windows.Forms.Button
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Private WithEvents txtFileName As System.Windows.Forms.TextBox
    Private WithEvents lblStatus As System.Windows.Forms.Label
    Private WithEvents prgFileDownload As System.Windows.Forms.ProgressBar
    Private WithEvents txtUserName As System.Windows.Forms.TextBox
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents txtURL As System.Windows.Forms.TextBox

End Class
