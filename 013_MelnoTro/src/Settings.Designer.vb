<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Settings))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.fbWebSite = New System.Windows.Forms.FolderBrowserDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdNewSite = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.rbWebSMTPTLS = New System.Windows.Forms.RadioButton()
        Me.rbWebSMTPSSL = New System.Windows.Forms.RadioButton()
        Me.rbWebSMTPNone = New System.Windows.Forms.RadioButton()
        Me.txtWebSMTPPort = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdTestMail = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtWebSMTPServer = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cbWebSMTPAuthMethod = New System.Windows.Forms.ComboBox()
        Me.txtWebSMTPPassword = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtWebSMTPUserID = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.txtWebDBDatabase = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtWebDBServer = New System.Windows.Forms.TextBox()
        Me.btnTestWebDb = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtWebDBUserID = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtWebDBPassword = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.cmdCMPBrowse = New System.Windows.Forms.Button()
        Me.txtCMPPath = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdReleases = New System.Windows.Forms.Button()
        Me.cmdWebBrowse = New System.Windows.Forms.Button()
        Me.txtWebPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSiteID = New System.Windows.Forms.TextBox()
        Me.txtSiteName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblWebSite = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnTestEmail = New System.Windows.Forms.Button()
        Me.dteCheckTime = New System.Windows.Forms.DateTimePicker()
        Me.txtEmailNotify = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cbAutoInstall = New System.Windows.Forms.CheckBox()
        Me.cbAutoCheckUpdate = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtNotifyFrom = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(464, 580)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 20
        Me.btnCancel.Text = "Close"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(536, 566)
        Me.TabControl1.TabIndex = 52
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdDelete)
        Me.TabPage1.Controls.Add(Me.cmdNewSite)
        Me.TabPage1.Controls.Add(Me.cmdNext)
        Me.TabPage1.Controls.Add(Me.cmdPrev)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Controls.Add(Me.lblWebSite)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(528, 540)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Site Settings"
        '
        'cmdDelete
        '
        Me.cmdDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDelete.Location = New System.Drawing.Point(148, 505)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdDelete.TabIndex = 59
        Me.cmdDelete.Text = "Delete Site"
        '
        'cmdNewSite
        '
        Me.cmdNewSite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdNewSite.Location = New System.Drawing.Point(88, 505)
        Me.cmdNewSite.Name = "cmdNewSite"
        Me.cmdNewSite.Size = New System.Drawing.Size(56, 23)
        Me.cmdNewSite.TabIndex = 58
        Me.cmdNewSite.Text = "New Site"
        '
        'cmdNext
        '
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdNext.Location = New System.Drawing.Point(56, 505)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(28, 23)
        Me.cmdNext.TabIndex = 57
        Me.cmdNext.Text = ">>"
        '
        'cmdPrev
        '
        Me.cmdPrev.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdPrev.Location = New System.Drawing.Point(24, 505)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(28, 23)
        Me.cmdPrev.TabIndex = 56
        Me.cmdPrev.Text = "<<"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPTLS)
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPSSL)
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPNone)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPPort)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.cmdTestMail)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPServer)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.cbWebSMTPAuthMethod)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPPassword)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPUserID)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Location = New System.Drawing.Point(24, 328)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(488, 171)
        Me.GroupBox4.TabIndex = 55
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Outgoing Mail"
        '
        'rbWebSMTPTLS
        '
        Me.rbWebSMTPTLS.AutoSize = True
        Me.rbWebSMTPTLS.Location = New System.Drawing.Point(257, 122)
        Me.rbWebSMTPTLS.Name = "rbWebSMTPTLS"
        Me.rbWebSMTPTLS.Size = New System.Drawing.Size(45, 17)
        Me.rbWebSMTPTLS.TabIndex = 55
        Me.rbWebSMTPTLS.TabStop = True
        Me.rbWebSMTPTLS.Text = "TLS"
        Me.rbWebSMTPTLS.UseVisualStyleBackColor = True
        '
        'rbWebSMTPSSL
        '
        Me.rbWebSMTPSSL.AutoSize = True
        Me.rbWebSMTPSSL.Location = New System.Drawing.Point(207, 122)
        Me.rbWebSMTPSSL.Name = "rbWebSMTPSSL"
        Me.rbWebSMTPSSL.Size = New System.Drawing.Size(45, 17)
        Me.rbWebSMTPSSL.TabIndex = 54
        Me.rbWebSMTPSSL.TabStop = True
        Me.rbWebSMTPSSL.Text = "SSL"
        Me.rbWebSMTPSSL.UseVisualStyleBackColor = True
        '
        'rbWebSMTPNone
        '
        Me.rbWebSMTPNone.AutoSize = True
        Me.rbWebSMTPNone.Location = New System.Drawing.Point(152, 123)
        Me.rbWebSMTPNone.Name = "rbWebSMTPNone"
        Me.rbWebSMTPNone.Size = New System.Drawing.Size(51, 17)
        Me.rbWebSMTPNone.TabIndex = 53
        Me.rbWebSMTPNone.TabStop = True
        Me.rbWebSMTPNone.Text = "None"
        Me.rbWebSMTPNone.UseVisualStyleBackColor = True
        '
        'txtWebSMTPPort
        '
        Me.txtWebSMTPPort.Location = New System.Drawing.Point(152, 145)
        Me.txtWebSMTPPort.Name = "txtWebSMTPPort"
        Me.txtWebSMTPPort.Size = New System.Drawing.Size(100, 20)
        Me.txtWebSMTPPort.TabIndex = 52
        Me.txtWebSMTPPort.Text = "25"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 50
        Me.Label6.Text = "Port:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 13)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "SSL:"
        '
        'cmdTestMail
        '
        Me.cmdTestMail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTestMail.Location = New System.Drawing.Point(392, 24)
        Me.cmdTestMail.Name = "cmdTestMail"
        Me.cmdTestMail.Size = New System.Drawing.Size(88, 23)
        Me.cmdTestMail.TabIndex = 48
        Me.cmdTestMail.Text = "&Test Connection"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(16, 24)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(80, 16)
        Me.Label23.TabIndex = 39
        Me.Label23.Text = "Server:"
        '
        'txtWebSMTPServer
        '
        Me.txtWebSMTPServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPServer.Location = New System.Drawing.Point(152, 24)
        Me.txtWebSMTPServer.Name = "txtWebSMTPServer"
        Me.txtWebSMTPServer.Size = New System.Drawing.Size(224, 20)
        Me.txtWebSMTPServer.TabIndex = 0
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(16, 96)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(128, 16)
        Me.Label19.TabIndex = 47
        Me.Label19.Text = "Authentication Method:"
        '
        'cbWebSMTPAuthMethod
        '
        Me.cbWebSMTPAuthMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWebSMTPAuthMethod.Items.AddRange(New Object() {"", "NTLM", "CRAM-MD5", "PLAIN", "LOGIN", "NONE"})
        Me.cbWebSMTPAuthMethod.Location = New System.Drawing.Point(152, 96)
        Me.cbWebSMTPAuthMethod.Name = "cbWebSMTPAuthMethod"
        Me.cbWebSMTPAuthMethod.Size = New System.Drawing.Size(136, 21)
        Me.cbWebSMTPAuthMethod.TabIndex = 5
        '
        'txtWebSMTPPassword
        '
        Me.txtWebSMTPPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPPassword.Location = New System.Drawing.Point(152, 72)
        Me.txtWebSMTPPassword.Name = "txtWebSMTPPassword"
        Me.txtWebSMTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWebSMTPPassword.Size = New System.Drawing.Size(224, 20)
        Me.txtWebSMTPPassword.TabIndex = 4
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(16, 72)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(88, 16)
        Me.Label21.TabIndex = 43
        Me.Label21.Text = "Password:"
        '
        'txtWebSMTPUserID
        '
        Me.txtWebSMTPUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPUserID.Location = New System.Drawing.Point(152, 48)
        Me.txtWebSMTPUserID.Name = "txtWebSMTPUserID"
        Me.txtWebSMTPUserID.Size = New System.Drawing.Size(224, 20)
        Me.txtWebSMTPUserID.TabIndex = 2
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(16, 48)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(88, 16)
        Me.Label22.TabIndex = 41
        Me.Label22.Text = "User ID:"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txtWebDBDatabase)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.txtWebDBServer)
        Me.GroupBox5.Controls.Add(Me.btnTestWebDb)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.txtWebDBUserID)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.txtWebDBPassword)
        Me.GroupBox5.Location = New System.Drawing.Point(24, 183)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(488, 136)
        Me.GroupBox5.TabIndex = 54
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Web Database Settings"
        '
        'txtWebDBDatabase
        '
        Me.txtWebDBDatabase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBDatabase.Location = New System.Drawing.Point(120, 48)
        Me.txtWebDBDatabase.Name = "txtWebDBDatabase"
        Me.txtWebDBDatabase.Size = New System.Drawing.Size(256, 20)
        Me.txtWebDBDatabase.TabIndex = 2
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(16, 48)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 16)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "Database:"
        '
        'txtWebDBServer
        '
        Me.txtWebDBServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBServer.Location = New System.Drawing.Point(120, 24)
        Me.txtWebDBServer.Name = "txtWebDBServer"
        Me.txtWebDBServer.Size = New System.Drawing.Size(256, 20)
        Me.txtWebDBServer.TabIndex = 0
        '
        'btnTestWebDb
        '
        Me.btnTestWebDb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestWebDb.Location = New System.Drawing.Point(392, 24)
        Me.btnTestWebDb.Name = "btnTestWebDb"
        Me.btnTestWebDb.Size = New System.Drawing.Size(88, 23)
        Me.btnTestWebDb.TabIndex = 1
        Me.btnTestWebDb.Text = "&Test Connection"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(16, 24)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(72, 16)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "Server:"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(16, 72)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 16)
        Me.Label15.TabIndex = 16
        Me.Label15.Text = "User ID:"
        '
        'txtWebDBUserID
        '
        Me.txtWebDBUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBUserID.Location = New System.Drawing.Point(120, 72)
        Me.txtWebDBUserID.Name = "txtWebDBUserID"
        Me.txtWebDBUserID.Size = New System.Drawing.Size(256, 20)
        Me.txtWebDBUserID.TabIndex = 4
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(16, 96)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(80, 16)
        Me.Label14.TabIndex = 18
        Me.Label14.Text = "Password:"
        '
        'txtWebDBPassword
        '
        Me.txtWebDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBPassword.Location = New System.Drawing.Point(120, 96)
        Me.txtWebDBPassword.Name = "txtWebDBPassword"
        Me.txtWebDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWebDBPassword.Size = New System.Drawing.Size(256, 20)
        Me.txtWebDBPassword.TabIndex = 5
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.cmdCMPBrowse)
        Me.GroupBox7.Controls.Add(Me.txtCMPPath)
        Me.GroupBox7.Controls.Add(Me.Label4)
        Me.GroupBox7.Controls.Add(Me.cmdReleases)
        Me.GroupBox7.Controls.Add(Me.cmdWebBrowse)
        Me.GroupBox7.Controls.Add(Me.txtWebPath)
        Me.GroupBox7.Controls.Add(Me.Label1)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.txtSiteID)
        Me.GroupBox7.Controls.Add(Me.txtSiteName)
        Me.GroupBox7.Controls.Add(Me.Label3)
        Me.GroupBox7.Location = New System.Drawing.Point(24, 43)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(488, 134)
        Me.GroupBox7.TabIndex = 53
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Update Manager Settings"
        '
        'cmdCMPBrowse
        '
        Me.cmdCMPBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdCMPBrowse.Image = CType(resources.GetObject("cmdCMPBrowse.Image"), System.Drawing.Image)
        Me.cmdCMPBrowse.Location = New System.Drawing.Point(444, 104)
        Me.cmdCMPBrowse.Name = "cmdCMPBrowse"
        Me.cmdCMPBrowse.Size = New System.Drawing.Size(24, 20)
        Me.cmdCMPBrowse.TabIndex = 31
        '
        'txtCMPPath
        '
        Me.txtCMPPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCMPPath.Location = New System.Drawing.Point(120, 104)
        Me.txtCMPPath.Name = "txtCMPPath"
        Me.txtCMPPath.Size = New System.Drawing.Size(320, 20)
        Me.txtCMPPath.TabIndex = 29
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 16)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Path to CMP:"
        '
        'cmdReleases
        '
        Me.cmdReleases.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdReleases.Location = New System.Drawing.Point(312, 32)
        Me.cmdReleases.Name = "cmdReleases"
        Me.cmdReleases.Size = New System.Drawing.Size(88, 23)
        Me.cmdReleases.TabIndex = 28
        Me.cmdReleases.Text = "Releases"
        '
        'cmdWebBrowse
        '
        Me.cmdWebBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdWebBrowse.Image = CType(resources.GetObject("cmdWebBrowse.Image"), System.Drawing.Image)
        Me.cmdWebBrowse.Location = New System.Drawing.Point(444, 80)
        Me.cmdWebBrowse.Name = "cmdWebBrowse"
        Me.cmdWebBrowse.Size = New System.Drawing.Size(24, 20)
        Me.cmdWebBrowse.TabIndex = 7
        '
        'txtWebPath
        '
        Me.txtWebPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebPath.Location = New System.Drawing.Point(120, 80)
        Me.txtWebPath.Name = "txtWebPath"
        Me.txtWebPath.Size = New System.Drawing.Size(320, 20)
        Me.txtWebPath.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Site ID:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Name:"
        '
        'txtSiteID
        '
        Me.txtSiteID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSiteID.Location = New System.Drawing.Point(120, 32)
        Me.txtSiteID.Name = "txtSiteID"
        Me.txtSiteID.Size = New System.Drawing.Size(176, 20)
        Me.txtSiteID.TabIndex = 0
        '
        'txtSiteName
        '
        Me.txtSiteName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSiteName.Location = New System.Drawing.Point(120, 56)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(176, 20)
        Me.txtSiteName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Path to Website:"
        '
        'lblWebSite
        '
        Me.lblWebSite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebSite.Location = New System.Drawing.Point(24, 16)
        Me.lblWebSite.Name = "lblWebSite"
        Me.lblWebSite.Size = New System.Drawing.Size(300, 16)
        Me.lblWebSite.TabIndex = 52
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(528, 540)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Auto Update Settings"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtNotifyFrom)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.btnTestEmail)
        Me.GroupBox1.Controls.Add(Me.dteCheckTime)
        Me.GroupBox1.Controls.Add(Me.txtEmailNotify)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.cbAutoInstall)
        Me.GroupBox1.Controls.Add(Me.cbAutoCheckUpdate)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(488, 147)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Updates"
        '
        'btnTestEmail
        '
        Me.btnTestEmail.Location = New System.Drawing.Point(398, 78)
        Me.btnTestEmail.Name = "btnTestEmail"
        Me.btnTestEmail.Size = New System.Drawing.Size(75, 23)
        Me.btnTestEmail.TabIndex = 8
        Me.btnTestEmail.Text = "Test"
        Me.btnTestEmail.UseVisualStyleBackColor = True
        '
        'dteCheckTime
        '
        Me.dteCheckTime.CustomFormat = "MM'/'dd'/'yyyy hh':'mm tt"
        Me.dteCheckTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dteCheckTime.Location = New System.Drawing.Point(216, 32)
        Me.dteCheckTime.Name = "dteCheckTime"
        Me.dteCheckTime.ShowUpDown = True
        Me.dteCheckTime.Size = New System.Drawing.Size(160, 20)
        Me.dteCheckTime.TabIndex = 3
        '
        'txtEmailNotify
        '
        Me.txtEmailNotify.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEmailNotify.Location = New System.Drawing.Point(184, 81)
        Me.txtEmailNotify.Name = "txtEmailNotify"
        Me.txtEmailNotify.Size = New System.Drawing.Size(208, 20)
        Me.txtEmailNotify.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(24, 81)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(144, 16)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Email Address to Notify"
        '
        'cbAutoInstall
        '
        Me.cbAutoInstall.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.cbAutoInstall.Location = New System.Drawing.Point(24, 56)
        Me.cbAutoInstall.Name = "cbAutoInstall"
        Me.cbAutoInstall.Size = New System.Drawing.Size(176, 24)
        Me.cbAutoInstall.TabIndex = 4
        Me.cbAutoInstall.Text = "Auto Install Update"
        '
        'cbAutoCheckUpdate
        '
        Me.cbAutoCheckUpdate.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.cbAutoCheckUpdate.Location = New System.Drawing.Point(24, 32)
        Me.cbAutoCheckUpdate.Name = "cbAutoCheckUpdate"
        Me.cbAutoCheckUpdate.Size = New System.Drawing.Size(176, 24)
        Me.cbAutoCheckUpdate.TabIndex = 2
        Me.cbAutoCheckUpdate.Text = "Auto Check for Updates"
        '
        'btnSave
        '
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSave.Location = New System.Drawing.Point(368, 580)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(84, 23)
        Me.btnSave.TabIndex = 61
        Me.btnSave.Text = "Save Settings"
        '
        'txtNotifyFrom
        '
        Me.txtNotifyFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNotifyFrom.Location = New System.Drawing.Point(184, 109)
        Me.txtNotifyFrom.Name = "txtNotifyFrom"
        Me.txtNotifyFrom.Size = New System.Drawing.Size(208, 20)
        Me.txtNotifyFrom.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(24, 109)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(144, 16)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "From Address for Notify"
        '
        'Settings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(555, 613)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Evrebex Release Manager"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents fbWebSite As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdTestMail As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtWebSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cbWebSMTPAuthMethod As System.Windows.Forms.ComboBox
    Friend WithEvents txtWebSMTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtWebSMTPUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtWebDBDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtWebDBServer As System.Windows.Forms.TextBox
    Friend WithEvents btnTestWebDb As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtWebDBUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtWebDBPassword As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdReleases As System.Windows.Forms.Button
    Friend WithEvents cmdWebBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWebPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSiteID As System.Windows.Forms.TextBox
    Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblWebSite As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dteCheckTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtEmailNotify As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cbAutoInstall As System.Windows.Forms.CheckBox
    Friend WithEvents cbAutoCheckUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdNewSite As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents rbWebSMTPTLS As System.Windows.Forms.RadioButton
    Friend WithEvents rbWebSMTPSSL As System.Windows.Forms.RadioButton
    Friend WithEvents rbWebSMTPNone As System.Windows.Forms.RadioButton
    Friend WithEvents txtWebSMTPPort As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdCMPBrowse As System.Windows.Forms.Button
    Friend WithEvents txtCMPPath As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnTestEmail As Button
    Friend WithEvents txtNotifyFrom As TextBox
    Friend WithEvents Label7 As Label
End Class
