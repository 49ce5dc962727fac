<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cboService As System.Windows.Forms.ComboBox
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkUsageOnly As System.Windows.Forms.CheckBox
    Friend WithEvents Services As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbVerb As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtboxResponse As System.Windows.Forms.TextBox
    Friend WithEvents txtboxBody As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnRemoveFiles As System.Windows.Forms.Button
    Friend WithEvents txtBackupPath As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtConnection As System.Windows.Forms.TextBox
    Friend WithEvents txtToExclude As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents txtPlaidAccessToken As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmdCCTest As System.Windows.Forms.Button
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFIID As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFIOrg As System.Windows.Forms.TextBox
    Friend WithEvents txtCCNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFiURL As System.Windows.Forms.TextBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cboService = New System.Windows.Forms.ComboBox()
        Me.btnRun = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkUsageOnly = New System.Windows.Forms.CheckBox()
        Me.Services = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.txtPlaidAccessToken = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmdCCTest = New System.Windows.Forms.Button()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFIID = New System.Windows.Forms.TextBox()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtFIOrg = New System.Windows.Forms.TextBox()
        Me.txtCCNumber = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFiURL = New System.Windows.Forms.TextBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtboxResponse = New System.Windows.Forms.TextBox()
        Me.txtboxBody = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbVerb = New System.Windows.Forms.ComboBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.txtToExclude = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtBackupPath = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtFilePath = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtConnection = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnRemoveFiles = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Services.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboService
        '
        Me.cboService.FormattingEnabled = True
        Me.cboService.Location = New System.Drawing.Point(83, 25)
        Me.cboService.Name = "cboService"
        Me.cboService.Size = New System.Drawing.Size(242, 24)
        Me.cboService.TabIndex = 0
        '
        'btnRun
        '
        Me.btnRun.Location = New System.Drawing.Point(377, 23)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(78, 27)
        Me.btnRun.TabIndex = 1
        Me.btnRun.Text = "Run"
        Me.btnRun.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Service"
        '
        'chkUsageOnly
        '
        Me.chkUsageOnly.AutoSize = True
        Me.chkUsageOnly.Location = New System.Drawing.Point(83, 59)
        Me.chkUsageOnly.Name = "chkUsageOnly"
        Me.chkUsageOnly.Size = New System.Drawing.Size(154, 21)
        Me.chkUsageOnly.TabIndex = 3
        Me.chkUsageOnly.Text = "Usage Update Only"
        Me.chkUsageOnly.UseVisualStyleBackColor = True
        Me.chkUsageOnly.Visible = False
        '
        'Services
        '
        Me.Services.Controls.Add(Me.TabPage1)
        Me.Services.Controls.Add(Me.TabPage2)
        Me.Services.Controls.Add(Me.TabPage3)
        Me.Services.Location = New System.Drawing.Point(14, 14)
        Me.Services.Name = "Services"
        Me.Services.SelectedIndex = 0
        Me.Services.Size = New System.Drawing.Size(552, 651)
        Me.Services.TabIndex = 19
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TabControl1)
        Me.TabPage1.Controls.Add(Me.btnRun)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.cboService)
        Me.TabPage1.Controls.Add(Me.chkUsageOnly)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(544, 622)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Services"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(26, 87)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(494, 515)
        Me.TabControl1.TabIndex = 22
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Button5)
        Me.TabPage4.Controls.Add(Me.Button3)
        Me.TabPage4.Controls.Add(Me.txtPlaidAccessToken)
        Me.TabPage4.Controls.Add(Me.Label16)
        Me.TabPage4.Controls.Add(Me.Button2)
        Me.TabPage4.Controls.Add(Me.Button1)
        Me.TabPage4.Controls.Add(Me.cmdCCTest)
        Me.TabPage4.Controls.Add(Me.txtPassword)
        Me.TabPage4.Controls.Add(Me.Label2)
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.txtFIID)
        Me.TabPage4.Controls.Add(Me.txtUserID)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.txtFIOrg)
        Me.TabPage4.Controls.Add(Me.txtCCNumber)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.txtFiURL)
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(486, 486)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Default"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(373, 367)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(90, 26)
        Me.Button3.TabIndex = 39
        Me.Button3.Text = "Test"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtPlaidAccessToken
        '
        Me.txtPlaidAccessToken.Location = New System.Drawing.Point(158, 337)
        Me.txtPlaidAccessToken.Name = "txtPlaidAccessToken"
        Me.txtPlaidAccessToken.Size = New System.Drawing.Size(305, 22)
        Me.txtPlaidAccessToken.TabIndex = 38
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(22, 340)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(132, 17)
        Me.Label16.TabIndex = 37
        Me.Label16.Text = "Plaid Access Token"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(373, 273)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(90, 27)
        Me.Button2.TabIndex = 36
        Me.Button2.Text = "Circ Ref"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(256, 273)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(90, 27)
        Me.Button1.TabIndex = 35
        Me.Button1.Text = "Test"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmdCCTest
        '
        Me.cmdCCTest.Location = New System.Drawing.Point(158, 273)
        Me.cmdCCTest.Name = "cmdCCTest"
        Me.cmdCCTest.Size = New System.Drawing.Size(90, 27)
        Me.cmdCCTest.TabIndex = 22
        Me.cmdCCTest.Text = "Test"
        Me.cmdCCTest.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(158, 243)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(305, 22)
        Me.txtPassword.TabIndex = 34
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 17)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "FIID"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(22, 247)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 17)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Password"
        '
        'txtFIID
        '
        Me.txtFIID.Location = New System.Drawing.Point(158, 93)
        Me.txtFIID.Name = "txtFIID"
        Me.txtFIID.Size = New System.Drawing.Size(305, 22)
        Me.txtFIID.TabIndex = 24
        Me.txtFIID.Text = "10898"
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(158, 213)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(305, 22)
        Me.txtUserID.TabIndex = 32
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 127)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 17)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "FiOrg"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(22, 217)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 17)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "User ID"
        '
        'txtFIOrg
        '
        Me.txtFIOrg.Location = New System.Drawing.Point(158, 123)
        Me.txtFIOrg.Name = "txtFIOrg"
        Me.txtFIOrg.Size = New System.Drawing.Size(305, 22)
        Me.txtFIOrg.TabIndex = 26
        Me.txtFIOrg.Text = "B1"
        '
        'txtCCNumber
        '
        Me.txtCCNumber.Location = New System.Drawing.Point(158, 183)
        Me.txtCCNumber.Name = "txtCCNumber"
        Me.txtCCNumber.Size = New System.Drawing.Size(305, 22)
        Me.txtCCNumber.TabIndex = 30
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 157)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 17)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "FiURL"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(22, 187)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(133, 17)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Credit Card Number"
        '
        'txtFiURL
        '
        Me.txtFiURL.Location = New System.Drawing.Point(158, 153)
        Me.txtFiURL.Name = "txtFiURL"
        Me.txtFiURL.Size = New System.Drawing.Size(305, 22)
        Me.txtFiURL.TabIndex = 28
        Me.txtFiURL.Text = "https://ofx.chase.com"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Button4)
        Me.TabPage5.Controls.Add(Me.TextBox1)
        Me.TabPage5.Controls.Add(Me.Label17)
        Me.TabPage5.Location = New System.Drawing.Point(4, 25)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(486, 486)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Scheduled Report"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(158, 117)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(186, 28)
        Me.Button4.TabIndex = 2
        Me.Button4.Text = "Create Scheduled Report"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(158, 82)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(306, 22)
        Me.TextBox1.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(19, 82)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(93, 17)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Calendar Key"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.txtUrl)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.txtboxResponse)
        Me.TabPage2.Controls.Add(Me.txtboxBody)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.cbVerb)
        Me.TabPage2.Controls.Add(Me.btnSend)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(544, 622)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Utilities"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(54, 28)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(26, 17)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Url"
        '
        'txtUrl
        '
        Me.txtUrl.Location = New System.Drawing.Point(85, 24)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(509, 22)
        Me.txtUrl.TabIndex = 7
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 254)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(72, 17)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "Response"
        '
        'txtboxResponse
        '
        Me.txtboxResponse.Location = New System.Drawing.Point(85, 250)
        Me.txtboxResponse.Multiline = True
        Me.txtboxResponse.Name = "txtboxResponse"
        Me.txtboxResponse.Size = New System.Drawing.Size(509, 179)
        Me.txtboxResponse.TabIndex = 5
        '
        'txtboxBody
        '
        Me.txtboxBody.Location = New System.Drawing.Point(85, 92)
        Me.txtboxBody.Multiline = True
        Me.txtboxBody.Name = "txtboxBody"
        Me.txtboxBody.Size = New System.Drawing.Size(509, 151)
        Me.txtboxBody.TabIndex = 4
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(41, 96)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 17)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Body"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(26, 65)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 17)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Method"
        '
        'cbVerb
        '
        Me.cbVerb.FormattingEnabled = True
        Me.cbVerb.Items.AddRange(New Object() {"GET", "POST", "PUT"})
        Me.cbVerb.Location = New System.Drawing.Point(85, 59)
        Me.cbVerb.Name = "cbVerb"
        Me.cbVerb.Size = New System.Drawing.Size(165, 24)
        Me.cbVerb.TabIndex = 1
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(257, 59)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(138, 26)
        Me.btnSend.TabIndex = 0
        Me.btnSend.Text = "Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lblStatus)
        Me.TabPage3.Controls.Add(Me.txtToExclude)
        Me.TabPage3.Controls.Add(Me.Label15)
        Me.TabPage3.Controls.Add(Me.txtBackupPath)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.txtFilePath)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.txtConnection)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.btnRemoveFiles)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(544, 622)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Purge Files"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(176, 286)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(104, 17)
        Me.lblStatus.TabIndex = 15
        Me.lblStatus.Text = "Not Processing"
        '
        'txtToExclude
        '
        Me.txtToExclude.Location = New System.Drawing.Point(32, 231)
        Me.txtToExclude.Name = "txtToExclude"
        Me.txtToExclude.Size = New System.Drawing.Size(509, 22)
        Me.txtToExclude.TabIndex = 14
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(29, 208)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(248, 17)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = "Keys To Exclude ( comma separated )"
        '
        'txtBackupPath
        '
        Me.txtBackupPath.Location = New System.Drawing.Point(32, 171)
        Me.txtBackupPath.Name = "txtBackupPath"
        Me.txtBackupPath.Size = New System.Drawing.Size(509, 22)
        Me.txtBackupPath.TabIndex = 12
        Me.txtBackupPath.Text = "\\203.0.113.10\cm\Backup"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(29, 148)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(88, 17)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Backup Path"
        '
        'txtFilePath
        '
        Me.txtFilePath.Location = New System.Drawing.Point(32, 108)
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.Size = New System.Drawing.Size(509, 22)
        Me.txtFilePath.TabIndex = 10
        Me.txtFilePath.Text = "\\203.0.113.10\cm\APP\WebDAV\"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(29, 85)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(63, 17)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "File Path"
        '
        'txtConnection
        '
        Me.txtConnection.Location = New System.Drawing.Point(32, 44)
        Me.txtConnection.Name = "txtConnection"
        Me.txtConnection.Size = New System.Drawing.Size(509, 22)
        Me.txtConnection.TabIndex = 8
        Me.txtConnection.Text = "Trusted_Connection=false;server=203.0.113.10;database=APP;User ID=sa;password=" &
    "<password>"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(29, 21)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(120, 17)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Connection String"
        '
        'btnRemoveFiles
        '
        Me.btnRemoveFiles.Location = New System.Drawing.Point(32, 280)
        Me.btnRemoveFiles.Name = "btnRemoveFiles"
        Me.btnRemoveFiles.Size = New System.Drawing.Size(124, 27)
        Me.btnRemoveFiles.TabIndex = 0
        Me.btnRemoveFiles.Text = "Remove Files"
        Me.btnRemoveFiles.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(230, 365)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(90, 27)
        Me.Button5.TabIndex = 40
        Me.Button5.Text = "Test PRIVEBEX"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(560, 663)
        Me.Controls.Add(Me.Services)
        Me.Name = "Form1"
        Me.Text = "Task Manager Harness"
        Me.Services.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
