Imports System.Data.SqlClient
Imports DORLEMEX.Support

Partial Public Class Setup
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Setup))
        Me.tcFiles = New System.Windows.Forms.TabControl()
        Me.tpFiles = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.cmdDAPath = New System.Windows.Forms.Button()
        Me.txtDAPath = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtProcID = New System.Windows.Forms.TextBox()
        Me.cbWebTimeZoneIndex = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtWebDownLoadChunkSize = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtWebHelpLocation = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtWebPublicSiteAddress = New System.Windows.Forms.TextBox()
        Me.txtFilePath = New System.Windows.Forms.TextBox()
        Me.cmbFileBrowse = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbWebFarm = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.cmdWebBrowse = New System.Windows.Forms.Button()
        Me.txtWebPath = New System.Windows.Forms.TextBox()
        Me.cbProcessAtStart = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSiteID = New System.Windows.Forms.TextBox()
        Me.txtSiteName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tpRegistration = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtUserRegCode = New System.Windows.Forms.TextBox()
        Me.lblUserRegCode = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtRegistration = New System.Windows.Forms.TextBox()
        Me.cmdUpdateRegistration = New System.Windows.Forms.Button()
        Me.tpSchedule = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.dteAutoDailyTasks = New System.Windows.Forms.DateTimePicker()
        Me.cbDiaryEmailsRun = New System.Windows.Forms.CheckBox()
        Me.cbImportRun = New System.Windows.Forms.CheckBox()
        Me.dteAutoSchedule = New System.Windows.Forms.DateTimePicker()
        Me.cbCalendarRun = New System.Windows.Forms.CheckBox()
        Me.cbAutoScheduleRun = New System.Windows.Forms.CheckBox()
        Me.tpMail = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.rbWebSMTPTLS = New System.Windows.Forms.RadioButton()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.rbWebSMTPSSL = New System.Windows.Forms.RadioButton()
        Me.rbWebSMTPNone = New System.Windows.Forms.RadioButton()
        Me.fbSMTPPath = New System.Windows.Forms.Button()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.txtSMTPPath = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.txtWebSMTPPort = New System.Windows.Forms.TextBox()
        Me.cmdCopyMailSettings = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtWebSMTPServer = New System.Windows.Forms.TextBox()
        Me.btnTestWebMail = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cbWebSMTPAuthMethod = New System.Windows.Forms.ComboBox()
        Me.txtWebSMTPPassword = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtWebSMTPUserID = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtNonSSOPrefix = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.txtTestFromAddress = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.rbSMTPTLS = New System.Windows.Forms.RadioButton()
        Me.rbSMTPSSL = New System.Windows.Forms.RadioButton()
        Me.rbSMTPNone = New System.Windows.Forms.RadioButton()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.txtSMTPPort = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtEmailTestTo = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtSMTPServer = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSMTPUserID = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSMTPPassword = New System.Windows.Forms.TextBox()
        Me.cbSMTPAuthMethod = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmdTestMail = New System.Windows.Forms.Button()
        Me.tpDatabase = New System.Windows.Forms.TabPage()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.chkTMDBSettings = New System.Windows.Forms.CheckBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDBServer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDBDatabase = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtDBUserID = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtDBPassword = New System.Windows.Forms.TextBox()
        Me.btnTestConnect = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkWebDBSettings = New System.Windows.Forms.CheckBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.cmdCopySettings = New System.Windows.Forms.Button()
        Me.txtWebDBDatabase = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtWebDBServer = New System.Windows.Forms.TextBox()
        Me.btnTestWebDb = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtWebDBUserID = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtWebDBPassword = New System.Windows.Forms.TextBox()
        Me.LDAP = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboLDAPSearchScope = New System.Windows.Forms.ComboBox()
        Me.lblLDAPSearchScope = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.cboLDAPVersion = New System.Windows.Forms.ComboBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.cboLDAPSSLMode = New System.Windows.Forms.ComboBox()
        Me.chkLDAPUseSSL = New System.Windows.Forms.CheckBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtLDAPSearchAttr = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.txtLDAPTestUserID = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtLDAPTestPassword = New System.Windows.Forms.TextBox()
        Me.chkLDAPAD = New System.Windows.Forms.CheckBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.cmdTestLDAP = New System.Windows.Forms.Button()
        Me.lblLDAPAdmin = New System.Windows.Forms.Label()
        Me.txtLDAPUserID = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtLDAPPassword = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtLDAPServerPort = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtLDAPServer = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtLDAPRootDN = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtLDAPTimeout = New System.Windows.Forms.TextBox()
        Me.Google = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.txtGoogleSMTPOAuthClientID = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.txtGoogleSMTPOAuthClientSecret = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.txtGoogleCalendarOAuthClientID = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.txtGoogleCalendarOAuthClientSecret = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.txtGoogleEmailOAuthClientID = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.txtGoogleEmailOAuthClientSecret = New System.Windows.Forms.TextBox()
        Me.tpLogging = New System.Windows.Forms.TabPage()
        Me.btnDeactivate = New System.Windows.Forms.Button()
        Me.btnCurrentLogging = New System.Windows.Forms.Button()
        Me.btnActivate = New System.Windows.Forms.Button()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.cboService = New System.Windows.Forms.ComboBox()
        Me.tpSysInfo = New System.Windows.Forms.TabPage()
        Me.btnSysInfoCopy = New System.Windows.Forms.Button()
        Me.txtSysInfo = New System.Windows.Forms.TextBox()
        Me.btnSysInfoGet = New System.Windows.Forms.Button()
        Me.fbWebSite = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.sbSettings = New System.Windows.Forms.StatusBar()
        Me.lblWebSite = New System.Windows.Forms.Label()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdNewSite = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.btnApplyToWebsite = New System.Windows.Forms.Button()
        Me.tcFiles.SuspendLayout()
        Me.tpFiles.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.tpRegistration.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.tpSchedule.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tpMail.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tpDatabase.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.LDAP.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Google.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.tpLogging.SuspendLayout()
        Me.tpSysInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcFiles
        '
        Me.tcFiles.Controls.Add(Me.tpFiles)
        Me.tcFiles.Controls.Add(Me.tpRegistration)
        Me.tcFiles.Controls.Add(Me.tpSchedule)
        Me.tcFiles.Controls.Add(Me.tpMail)
        Me.tcFiles.Controls.Add(Me.tpDatabase)
        Me.tcFiles.Controls.Add(Me.LDAP)
        Me.tcFiles.Controls.Add(Me.Google)
        Me.tcFiles.Controls.Add(Me.tpLogging)
        Me.tcFiles.Controls.Add(Me.tpSysInfo)
        Me.tcFiles.Location = New System.Drawing.Point(8, 53)
        Me.tcFiles.Name = "tcFiles"
        Me.tcFiles.SelectedIndex = 0
        Me.tcFiles.Size = New System.Drawing.Size(896, 732)
        Me.tcFiles.TabIndex = 0
        '
        'tpFiles
        '
        Me.tpFiles.Controls.Add(Me.GroupBox8)
        Me.tpFiles.Controls.Add(Me.GroupBox7)
        Me.tpFiles.Location = New System.Drawing.Point(4, 29)
        Me.tpFiles.Name = "tpFiles"
        Me.tpFiles.Size = New System.Drawing.Size(888, 699)
        Me.tpFiles.TabIndex = 0
        Me.tpFiles.Text = "Files"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.cmdDAPath)
        Me.GroupBox8.Controls.Add(Me.txtDAPath)
        Me.GroupBox8.Controls.Add(Me.Label27)
        Me.GroupBox8.Controls.Add(Me.Label26)
        Me.GroupBox8.Controls.Add(Me.txtProcID)
        Me.GroupBox8.Controls.Add(Me.cbWebTimeZoneIndex)
        Me.GroupBox8.Controls.Add(Me.Label25)
        Me.GroupBox8.Controls.Add(Me.Label24)
        Me.GroupBox8.Controls.Add(Me.txtWebDownLoadChunkSize)
        Me.GroupBox8.Controls.Add(Me.Label20)
        Me.GroupBox8.Controls.Add(Me.txtWebHelpLocation)
        Me.GroupBox8.Controls.Add(Me.Label17)
        Me.GroupBox8.Controls.Add(Me.txtWebPublicSiteAddress)
        Me.GroupBox8.Controls.Add(Me.txtFilePath)
        Me.GroupBox8.Controls.Add(Me.cmbFileBrowse)
        Me.GroupBox8.Controls.Add(Me.Label4)
        Me.GroupBox8.Controls.Add(Me.cbWebFarm)
        Me.GroupBox8.Location = New System.Drawing.Point(35, 269)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(826, 380)
        Me.GroupBox8.TabIndex = 1
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Web Site Settings"
        '
        'cmdDAPath
        '
        Me.cmdDAPath.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdDAPath.Image = CType(resources.GetObject("cmdDAPath.Image"), System.Drawing.Image)
        Me.cmdDAPath.Location = New System.Drawing.Point(730, 228)
        Me.cmdDAPath.Name = "cmdDAPath"
        Me.cmdDAPath.Size = New System.Drawing.Size(38, 29)
        Me.cmdDAPath.TabIndex = 58
        '
        'txtDAPath
        '
        Me.txtDAPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDAPath.Location = New System.Drawing.Point(192, 224)
        Me.txtDAPath.Name = "txtDAPath"
        Me.txtDAPath.Size = New System.Drawing.Size(512, 26)
        Me.txtDAPath.TabIndex = 57
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(19, 227)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(173, 21)
        Me.Label27.TabIndex = 56
        Me.Label27.Text = "Digital Assets Path"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(19, 191)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(152, 22)
        Me.Label26.TabIndex = 55
        Me.Label26.Text = "Web Process ID"
        '
        'txtProcID
        '
        Me.txtProcID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProcID.Location = New System.Drawing.Point(192, 189)
        Me.txtProcID.Name = "txtProcID"
        Me.txtProcID.Size = New System.Drawing.Size(333, 26)
        Me.txtProcID.TabIndex = 4
        '
        'cbWebTimeZoneIndex
        '
        Me.cbWebTimeZoneIndex.Location = New System.Drawing.Point(192, 152)
        Me.cbWebTimeZoneIndex.Name = "cbWebTimeZoneIndex"
        Me.cbWebTimeZoneIndex.Size = New System.Drawing.Size(499, 28)
        Me.cbWebTimeZoneIndex.TabIndex = 3
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(19, 155)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(152, 23)
        Me.Label25.TabIndex = 9
        Me.Label25.Text = "Time Zone Index"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(19, 118)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(152, 24)
        Me.Label24.TabIndex = 7
        Me.Label24.Text = "Download Size"
        '
        'txtWebDownLoadChunkSize
        '
        Me.txtWebDownLoadChunkSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDownLoadChunkSize.Location = New System.Drawing.Point(192, 117)
        Me.txtWebDownLoadChunkSize.Name = "txtWebDownLoadChunkSize"
        Me.txtWebDownLoadChunkSize.Size = New System.Drawing.Size(333, 26)
        Me.txtWebDownLoadChunkSize.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(19, 83)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 24)
        Me.Label20.TabIndex = 5
        Me.Label20.Text = "Help Address"
        '
        'txtWebHelpLocation
        '
        Me.txtWebHelpLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebHelpLocation.Location = New System.Drawing.Point(192, 82)
        Me.txtWebHelpLocation.Name = "txtWebHelpLocation"
        Me.txtWebHelpLocation.Size = New System.Drawing.Size(499, 26)
        Me.txtWebHelpLocation.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(22, 50)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 22)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Public Address"
        '
        'txtWebPublicSiteAddress
        '
        Me.txtWebPublicSiteAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebPublicSiteAddress.Location = New System.Drawing.Point(192, 47)
        Me.txtWebPublicSiteAddress.Name = "txtWebPublicSiteAddress"
        Me.txtWebPublicSiteAddress.Size = New System.Drawing.Size(499, 26)
        Me.txtWebPublicSiteAddress.TabIndex = 0
        '
        'txtFilePath
        '
        Me.txtFilePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFilePath.Location = New System.Drawing.Point(192, 327)
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.Size = New System.Drawing.Size(512, 26)
        Me.txtFilePath.TabIndex = 4
        '
        'cmbFileBrowse
        '
        Me.cmbFileBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbFileBrowse.Image = CType(resources.GetObject("cmbFileBrowse.Image"), System.Drawing.Image)
        Me.cmbFileBrowse.Location = New System.Drawing.Point(730, 323)
        Me.cmbFileBrowse.Name = "cmbFileBrowse"
        Me.cmbFileBrowse.Size = New System.Drawing.Size(38, 31)
        Me.cmbFileBrowse.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(14, 329)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(167, 25)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Common File Path"
        '
        'cbWebFarm
        '
        Me.cbWebFarm.Location = New System.Drawing.Point(22, 278)
        Me.cbWebFarm.Name = "cbWebFarm"
        Me.cbWebFarm.Size = New System.Drawing.Size(269, 33)
        Me.cbWebFarm.TabIndex = 9
        Me.cbWebFarm.Text = "Web Farm "
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.cmdWebBrowse)
        Me.GroupBox7.Controls.Add(Me.txtWebPath)
        Me.GroupBox7.Controls.Add(Me.cbProcessAtStart)
        Me.GroupBox7.Controls.Add(Me.Label1)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.txtSiteID)
        Me.GroupBox7.Controls.Add(Me.txtSiteName)
        Me.GroupBox7.Controls.Add(Me.Label3)
        Me.GroupBox7.Location = New System.Drawing.Point(35, 15)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(819, 216)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Task Manager Settings"
        '
        'cmdWebBrowse
        '
        Me.cmdWebBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdWebBrowse.Image = CType(resources.GetObject("cmdWebBrowse.Image"), System.Drawing.Image)
        Me.cmdWebBrowse.Location = New System.Drawing.Point(730, 115)
        Me.cmdWebBrowse.Name = "cmdWebBrowse"
        Me.cmdWebBrowse.Size = New System.Drawing.Size(38, 30)
        Me.cmdWebBrowse.TabIndex = 7
        '
        'txtWebPath
        '
        Me.txtWebPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebPath.Location = New System.Drawing.Point(192, 117)
        Me.txtWebPath.Name = "txtWebPath"
        Me.txtWebPath.Size = New System.Drawing.Size(512, 26)
        Me.txtWebPath.TabIndex = 2
        '
        'cbProcessAtStart
        '
        Me.cbProcessAtStart.Location = New System.Drawing.Point(19, 164)
        Me.cbProcessAtStart.Name = "cbProcessAtStart"
        Me.cbProcessAtStart.Size = New System.Drawing.Size(282, 35)
        Me.cbProcessAtStart.TabIndex = 6
        Me.cbProcessAtStart.Text = "Include this site in processing"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 22)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Site ID"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(19, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Name"
        '
        'txtSiteID
        '
        Me.txtSiteID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSiteID.Location = New System.Drawing.Point(192, 47)
        Me.txtSiteID.Name = "txtSiteID"
        Me.txtSiteID.Size = New System.Drawing.Size(461, 26)
        Me.txtSiteID.TabIndex = 0
        '
        'txtSiteName
        '
        Me.txtSiteName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSiteName.Location = New System.Drawing.Point(192, 82)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(461, 26)
        Me.txtSiteName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(19, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 24)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Path to Website"
        '
        'tpRegistration
        '
        Me.tpRegistration.Controls.Add(Me.GroupBox10)
        Me.tpRegistration.Location = New System.Drawing.Point(4, 29)
        Me.tpRegistration.Name = "tpRegistration"
        Me.tpRegistration.Size = New System.Drawing.Size(888, 699)
        Me.tpRegistration.TabIndex = 4
        Me.tpRegistration.Text = "Registration"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Button2)
        Me.GroupBox10.Controls.Add(Me.txtUserRegCode)
        Me.GroupBox10.Controls.Add(Me.lblUserRegCode)
        Me.GroupBox10.Controls.Add(Me.Label29)
        Me.GroupBox10.Controls.Add(Me.txtRegistration)
        Me.GroupBox10.Controls.Add(Me.cmdUpdateRegistration)
        Me.GroupBox10.Location = New System.Drawing.Point(35, 15)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(755, 168)
        Me.GroupBox10.TabIndex = 1
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Site Registration"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(627, 31)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(90, 33)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Test Key"
        '
        'txtUserRegCode
        '
        Me.txtUserRegCode.Location = New System.Drawing.Point(250, 76)
        Me.txtUserRegCode.Name = "txtUserRegCode"
        Me.txtUserRegCode.Size = New System.Drawing.Size(467, 26)
        Me.txtUserRegCode.TabIndex = 4
        Me.txtUserRegCode.Visible = False
        '
        'lblUserRegCode
        '
        Me.lblUserRegCode.Location = New System.Drawing.Point(19, 77)
        Me.lblUserRegCode.Name = "lblUserRegCode"
        Me.lblUserRegCode.Size = New System.Drawing.Size(211, 30)
        Me.lblUserRegCode.TabIndex = 3
        Me.lblUserRegCode.Text = "User Level Key"
        Me.lblUserRegCode.Visible = False
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(19, 38)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(211, 29)
        Me.Label29.TabIndex = 2
        Me.Label29.Text = "Registration Key"
        '
        'txtRegistration
        '
        Me.txtRegistration.Location = New System.Drawing.Point(250, 35)
        Me.txtRegistration.Name = "txtRegistration"
        Me.txtRegistration.Size = New System.Drawing.Size(368, 26)
        Me.txtRegistration.TabIndex = 1
        '
        'cmdUpdateRegistration
        '
        Me.cmdUpdateRegistration.Location = New System.Drawing.Point(525, 117)
        Me.cmdUpdateRegistration.Name = "cmdUpdateRegistration"
        Me.cmdUpdateRegistration.Size = New System.Drawing.Size(192, 34)
        Me.cmdUpdateRegistration.TabIndex = 0
        Me.cmdUpdateRegistration.Text = "Get Registration"
        '
        'tpSchedule
        '
        Me.tpSchedule.BackColor = System.Drawing.SystemColors.Control
        Me.tpSchedule.Controls.Add(Me.GroupBox2)
        Me.tpSchedule.Location = New System.Drawing.Point(4, 29)
        Me.tpSchedule.Name = "tpSchedule"
        Me.tpSchedule.Size = New System.Drawing.Size(888, 699)
        Me.tpSchedule.TabIndex = 1
        Me.tpSchedule.Text = "Schedule"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label48)
        Me.GroupBox2.Controls.Add(Me.dteAutoDailyTasks)
        Me.GroupBox2.Controls.Add(Me.cbDiaryEmailsRun)
        Me.GroupBox2.Controls.Add(Me.cbImportRun)
        Me.GroupBox2.Controls.Add(Me.dteAutoSchedule)
        Me.GroupBox2.Controls.Add(Me.cbCalendarRun)
        Me.GroupBox2.Controls.Add(Me.cbAutoScheduleRun)
        Me.GroupBox2.Location = New System.Drawing.Point(35, 15)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(730, 235)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Schedule"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(38, 86)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(161, 20)
        Me.Label48.TabIndex = 8
        Me.Label48.Text = "Daily Tasks Run Time"
        '
        'dteAutoDailyTasks
        '
        Me.dteAutoDailyTasks.CustomFormat = "MM'/'dd'/'yyyy hh':'mm tt"
        Me.dteAutoDailyTasks.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dteAutoDailyTasks.Location = New System.Drawing.Point(358, 80)
        Me.dteAutoDailyTasks.Name = "dteAutoDailyTasks"
        Me.dteAutoDailyTasks.ShowUpDown = True
        Me.dteAutoDailyTasks.Size = New System.Drawing.Size(256, 26)
        Me.dteAutoDailyTasks.TabIndex = 7
        '
        'cbDiaryEmailsRun
        '
        Me.cbDiaryEmailsRun.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDiaryEmailsRun.Location = New System.Drawing.Point(38, 191)
        Me.cbDiaryEmailsRun.Name = "cbDiaryEmailsRun"
        Me.cbDiaryEmailsRun.Size = New System.Drawing.Size(282, 36)
        Me.cbDiaryEmailsRun.TabIndex = 6
        Me.cbDiaryEmailsRun.Text = "Read Emails for Project Diary"
        '
        'cbImportRun
        '
        Me.cbImportRun.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbImportRun.Location = New System.Drawing.Point(38, 151)
        Me.cbImportRun.Name = "cbImportRun"
        Me.cbImportRun.Size = New System.Drawing.Size(282, 35)
        Me.cbImportRun.TabIndex = 5
        Me.cbImportRun.Text = "Process Import"
        '
        'dteAutoSchedule
        '
        Me.dteAutoSchedule.CustomFormat = "MM'/'dd'/'yyyy hh':'mm tt"
        Me.dteAutoSchedule.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dteAutoSchedule.Location = New System.Drawing.Point(358, 47)
        Me.dteAutoSchedule.Name = "dteAutoSchedule"
        Me.dteAutoSchedule.ShowUpDown = True
        Me.dteAutoSchedule.Size = New System.Drawing.Size(256, 26)
        Me.dteAutoSchedule.TabIndex = 1
        '
        'cbCalendarRun
        '
        Me.cbCalendarRun.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbCalendarRun.Location = New System.Drawing.Point(38, 111)
        Me.cbCalendarRun.Name = "cbCalendarRun"
        Me.cbCalendarRun.Size = New System.Drawing.Size(282, 35)
        Me.cbCalendarRun.TabIndex = 4
        Me.cbCalendarRun.Text = "Send  Calendar Reminders"
        '
        'cbAutoScheduleRun
        '
        Me.cbAutoScheduleRun.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbAutoScheduleRun.Location = New System.Drawing.Point(38, 45)
        Me.cbAutoScheduleRun.Name = "cbAutoScheduleRun"
        Me.cbAutoScheduleRun.Size = New System.Drawing.Size(282, 35)
        Me.cbAutoScheduleRun.TabIndex = 0
        Me.cbAutoScheduleRun.Text = "Auto Schedule Projects"
        '
        'tpMail
        '
        Me.tpMail.Controls.Add(Me.GroupBox4)
        Me.tpMail.Controls.Add(Me.GroupBox3)
        Me.tpMail.Location = New System.Drawing.Point(4, 29)
        Me.tpMail.Name = "tpMail"
        Me.tpMail.Size = New System.Drawing.Size(888, 699)
        Me.tpMail.TabIndex = 3
        Me.tpMail.Text = "Mail "
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPTLS)
        Me.GroupBox4.Controls.Add(Me.Label51)
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPSSL)
        Me.GroupBox4.Controls.Add(Me.rbWebSMTPNone)
        Me.GroupBox4.Controls.Add(Me.fbSMTPPath)
        Me.GroupBox4.Controls.Add(Me.Label47)
        Me.GroupBox4.Controls.Add(Me.txtSMTPPath)
        Me.GroupBox4.Controls.Add(Me.Label45)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPPort)
        Me.GroupBox4.Controls.Add(Me.cmdCopyMailSettings)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPServer)
        Me.GroupBox4.Controls.Add(Me.btnTestWebMail)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.cbWebSMTPAuthMethod)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPPassword)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.txtWebSMTPUserID)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Location = New System.Drawing.Point(35, 371)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(843, 320)
        Me.GroupBox4.TabIndex = 50
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Web Site Outgoing Mail"
        '
        'rbWebSMTPTLS
        '
        Me.rbWebSMTPTLS.AutoSize = True
        Me.rbWebSMTPTLS.Location = New System.Drawing.Point(438, 215)
        Me.rbWebSMTPTLS.Name = "rbWebSMTPTLS"
        Me.rbWebSMTPTLS.Size = New System.Drawing.Size(63, 24)
        Me.rbWebSMTPTLS.TabIndex = 49
        Me.rbWebSMTPTLS.TabStop = True
        Me.rbWebSMTPTLS.Text = "TLS"
        Me.rbWebSMTPTLS.UseVisualStyleBackColor = True
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(38, 250)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(205, 23)
        Me.Label51.TabIndex = 53
        Me.Label51.Text = "SMTP Path"
        '
        'rbWebSMTPSSL
        '
        Me.rbWebSMTPSSL.AutoSize = True
        Me.rbWebSMTPSSL.Location = New System.Drawing.Point(350, 215)
        Me.rbWebSMTPSSL.Name = "rbWebSMTPSSL"
        Me.rbWebSMTPSSL.Size = New System.Drawing.Size(65, 24)
        Me.rbWebSMTPSSL.TabIndex = 48
        Me.rbWebSMTPSSL.TabStop = True
        Me.rbWebSMTPSSL.Text = "SSL"
        Me.rbWebSMTPSSL.UseVisualStyleBackColor = True
        '
        'rbWebSMTPNone
        '
        Me.rbWebSMTPNone.AutoSize = True
        Me.rbWebSMTPNone.Location = New System.Drawing.Point(256, 215)
        Me.rbWebSMTPNone.Name = "rbWebSMTPNone"
        Me.rbWebSMTPNone.Size = New System.Drawing.Size(72, 24)
        Me.rbWebSMTPNone.TabIndex = 47
        Me.rbWebSMTPNone.TabStop = True
        Me.rbWebSMTPNone.Text = "None"
        Me.rbWebSMTPNone.UseVisualStyleBackColor = True
        '
        'fbSMTPPath
        '
        Me.fbSMTPPath.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.fbSMTPPath.Image = CType(resources.GetObject("fbSMTPPath.Image"), System.Drawing.Image)
        Me.fbSMTPPath.Location = New System.Drawing.Point(637, 246)
        Me.fbSMTPPath.Name = "fbSMTPPath"
        Me.fbSMTPPath.Size = New System.Drawing.Size(38, 29)
        Me.fbSMTPPath.TabIndex = 52
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(38, 216)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(40, 20)
        Me.Label47.TabIndex = 51
        Me.Label47.Text = "SSL"
        '
        'txtSMTPPath
        '
        Me.txtSMTPPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSMTPPath.Location = New System.Drawing.Point(256, 247)
        Me.txtSMTPPath.Name = "txtSMTPPath"
        Me.txtSMTPPath.Size = New System.Drawing.Size(358, 26)
        Me.txtSMTPPath.TabIndex = 51
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(38, 137)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(38, 20)
        Me.Label45.TabIndex = 49
        Me.Label45.Text = "Port"
        '
        'txtWebSMTPPort
        '
        Me.txtWebSMTPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPPort.Location = New System.Drawing.Point(256, 136)
        Me.txtWebSMTPPort.Name = "txtWebSMTPPort"
        Me.txtWebSMTPPort.Size = New System.Drawing.Size(358, 26)
        Me.txtWebSMTPPort.TabIndex = 5
        Me.txtWebSMTPPort.Text = "25"
        '
        'cmdCopyMailSettings
        '
        Me.cmdCopyMailSettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCopyMailSettings.Location = New System.Drawing.Point(653, 61)
        Me.cmdCopyMailSettings.Name = "cmdCopyMailSettings"
        Me.cmdCopyMailSettings.Size = New System.Drawing.Size(166, 34)
        Me.cmdCopyMailSettings.TabIndex = 3
        Me.cmdCopyMailSettings.Text = "&Copy Settings"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(38, 34)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(128, 23)
        Me.Label23.TabIndex = 39
        Me.Label23.Text = "Server"
        '
        'txtWebSMTPServer
        '
        Me.txtWebSMTPServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPServer.Location = New System.Drawing.Point(256, 31)
        Me.txtWebSMTPServer.Name = "txtWebSMTPServer"
        Me.txtWebSMTPServer.Size = New System.Drawing.Size(358, 26)
        Me.txtWebSMTPServer.TabIndex = 0
        '
        'btnTestWebMail
        '
        Me.btnTestWebMail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestWebMail.Location = New System.Drawing.Point(653, 26)
        Me.btnTestWebMail.Name = "btnTestWebMail"
        Me.btnTestWebMail.Size = New System.Drawing.Size(166, 32)
        Me.btnTestWebMail.TabIndex = 1
        Me.btnTestWebMail.Text = "&Test Connection"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(38, 181)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(205, 24)
        Me.Label19.TabIndex = 47
        Me.Label19.Text = "Authentication Method"
        '
        'cbWebSMTPAuthMethod
        '
        Me.cbWebSMTPAuthMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWebSMTPAuthMethod.Items.AddRange(New Object() {"", "NTLM", "CRAM-MD5", "PLAIN", "LOGIN", "NONE"})
        Me.cbWebSMTPAuthMethod.Location = New System.Drawing.Point(256, 177)
        Me.cbWebSMTPAuthMethod.Name = "cbWebSMTPAuthMethod"
        Me.cbWebSMTPAuthMethod.Size = New System.Drawing.Size(218, 28)
        Me.cbWebSMTPAuthMethod.TabIndex = 6
        '
        'txtWebSMTPPassword
        '
        Me.txtWebSMTPPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPPassword.Location = New System.Drawing.Point(256, 101)
        Me.txtWebSMTPPassword.Name = "txtWebSMTPPassword"
        Me.txtWebSMTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWebSMTPPassword.Size = New System.Drawing.Size(358, 26)
        Me.txtWebSMTPPassword.TabIndex = 4
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(38, 102)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(141, 25)
        Me.Label21.TabIndex = 43
        Me.Label21.Text = "Password"
        '
        'txtWebSMTPUserID
        '
        Me.txtWebSMTPUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebSMTPUserID.Location = New System.Drawing.Point(256, 66)
        Me.txtWebSMTPUserID.Name = "txtWebSMTPUserID"
        Me.txtWebSMTPUserID.Size = New System.Drawing.Size(358, 26)
        Me.txtWebSMTPUserID.TabIndex = 2
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(38, 69)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(141, 25)
        Me.Label22.TabIndex = 41
        Me.Label22.Text = "User ID"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtNonSSOPrefix)
        Me.GroupBox3.Controls.Add(Me.Label58)
        Me.GroupBox3.Controls.Add(Me.txtTestFromAddress)
        Me.GroupBox3.Controls.Add(Me.Label52)
        Me.GroupBox3.Controls.Add(Me.rbSMTPTLS)
        Me.GroupBox3.Controls.Add(Me.rbSMTPSSL)
        Me.GroupBox3.Controls.Add(Me.rbSMTPNone)
        Me.GroupBox3.Controls.Add(Me.Label46)
        Me.GroupBox3.Controls.Add(Me.txtSMTPPort)
        Me.GroupBox3.Controls.Add(Me.Label44)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.txtEmailTestTo)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.txtSMTPServer)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.txtSMTPUserID)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.txtSMTPPassword)
        Me.GroupBox3.Controls.Add(Me.cbSMTPAuthMethod)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.cmdTestMail)
        Me.GroupBox3.Location = New System.Drawing.Point(35, 15)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(843, 350)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Task Manager Outgoing Mail"
        '
        'txtNonSSOPrefix
        '
        Me.txtNonSSOPrefix.Location = New System.Drawing.Point(256, 317)
        Me.txtNonSSOPrefix.Name = "txtNonSSOPrefix"
        Me.txtNonSSOPrefix.Size = New System.Drawing.Size(371, 26)
        Me.txtNonSSOPrefix.TabIndex = 49
        '
        'Label58
        '
        Me.Label58.Location = New System.Drawing.Point(38, 320)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(160, 23)
        Me.Label58.TabIndex = 50
        Me.Label58.Text = "Non-SSO Prefix"
        '
        'txtTestFromAddress
        '
        Me.txtTestFromAddress.Location = New System.Drawing.Point(256, 282)
        Me.txtTestFromAddress.Name = "txtTestFromAddress"
        Me.txtTestFromAddress.Size = New System.Drawing.Size(371, 26)
        Me.txtTestFromAddress.TabIndex = 47
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(38, 285)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(160, 23)
        Me.Label52.TabIndex = 48
        Me.Label52.Text = "Test From Address"
        '
        'rbSMTPTLS
        '
        Me.rbSMTPTLS.AutoSize = True
        Me.rbSMTPTLS.Location = New System.Drawing.Point(427, 208)
        Me.rbSMTPTLS.Name = "rbSMTPTLS"
        Me.rbSMTPTLS.Size = New System.Drawing.Size(63, 24)
        Me.rbSMTPTLS.TabIndex = 46
        Me.rbSMTPTLS.TabStop = True
        Me.rbSMTPTLS.Text = "TLS"
        Me.rbSMTPTLS.UseVisualStyleBackColor = True
        '
        'rbSMTPSSL
        '
        Me.rbSMTPSSL.AutoSize = True
        Me.rbSMTPSSL.Location = New System.Drawing.Point(346, 208)
        Me.rbSMTPSSL.Name = "rbSMTPSSL"
        Me.rbSMTPSSL.Size = New System.Drawing.Size(65, 24)
        Me.rbSMTPSSL.TabIndex = 45
        Me.rbSMTPSSL.TabStop = True
        Me.rbSMTPSSL.Text = "SSL"
        Me.rbSMTPSSL.UseVisualStyleBackColor = True
        '
        'rbSMTPNone
        '
        Me.rbSMTPNone.AutoSize = True
        Me.rbSMTPNone.Location = New System.Drawing.Point(256, 208)
        Me.rbSMTPNone.Name = "rbSMTPNone"
        Me.rbSMTPNone.Size = New System.Drawing.Size(72, 24)
        Me.rbSMTPNone.TabIndex = 44
        Me.rbSMTPNone.TabStop = True
        Me.rbSMTPNone.Text = "None"
        Me.rbSMTPNone.UseVisualStyleBackColor = True
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(38, 209)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(67, 20)
        Me.Label46.TabIndex = 42
        Me.Label46.Text = "Protocol"
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSMTPPort.Location = New System.Drawing.Point(256, 132)
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Size = New System.Drawing.Size(371, 26)
        Me.txtSMTPPort.TabIndex = 6
        Me.txtSMTPPort.Text = "25"
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(38, 133)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(38, 20)
        Me.Label44.TabIndex = 41
        Me.Label44.Text = "Port"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(653, 237)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(166, 33)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Send Test"
        '
        'txtEmailTestTo
        '
        Me.txtEmailTestTo.Location = New System.Drawing.Point(256, 241)
        Me.txtEmailTestTo.Name = "txtEmailTestTo"
        Me.txtEmailTestTo.Size = New System.Drawing.Size(371, 26)
        Me.txtEmailTestTo.TabIndex = 8
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(38, 244)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(160, 23)
        Me.Label28.TabIndex = 38
        Me.Label28.Text = "Email Test To"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(38, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(128, 24)
        Me.Label11.TabIndex = 9
        Me.Label11.Text = "Server"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSMTPServer.Location = New System.Drawing.Point(256, 25)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(371, 26)
        Me.txtSMTPServer.TabIndex = 2
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(38, 63)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(141, 23)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "User ID"
        '
        'txtSMTPUserID
        '
        Me.txtSMTPUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSMTPUserID.Location = New System.Drawing.Point(256, 60)
        Me.txtSMTPUserID.Name = "txtSMTPUserID"
        Me.txtSMTPUserID.Size = New System.Drawing.Size(371, 26)
        Me.txtSMTPUserID.TabIndex = 4
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(38, 95)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(141, 23)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Password"
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSMTPPassword.Location = New System.Drawing.Point(256, 95)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSMTPPassword.Size = New System.Drawing.Size(371, 26)
        Me.txtSMTPPassword.TabIndex = 5
        '
        'cbSMTPAuthMethod
        '
        Me.cbSMTPAuthMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSMTPAuthMethod.Items.AddRange(New Object() {"", "NTLM", "CRAM-MD5", "PLAIN", "LOGIN", "NONE"})
        Me.cbSMTPAuthMethod.Location = New System.Drawing.Point(256, 170)
        Me.cbSMTPAuthMethod.Name = "cbSMTPAuthMethod"
        Me.cbSMTPAuthMethod.Size = New System.Drawing.Size(218, 28)
        Me.cbSMTPAuthMethod.TabIndex = 7
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(38, 172)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(205, 24)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "Authentication Method"
        '
        'cmdTestMail
        '
        Me.cmdTestMail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTestMail.Location = New System.Drawing.Point(653, 20)
        Me.cmdTestMail.Name = "cmdTestMail"
        Me.cmdTestMail.Size = New System.Drawing.Size(166, 34)
        Me.cmdTestMail.TabIndex = 3
        Me.cmdTestMail.Text = "&Test Connection"
        '
        'tpDatabase
        '
        Me.tpDatabase.Controls.Add(Me.GroupBox6)
        Me.tpDatabase.Controls.Add(Me.GroupBox5)
        Me.tpDatabase.Location = New System.Drawing.Point(4, 29)
        Me.tpDatabase.Name = "tpDatabase"
        Me.tpDatabase.Size = New System.Drawing.Size(888, 699)
        Me.tpDatabase.TabIndex = 2
        Me.tpDatabase.Text = "Database"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.chkTMDBSettings)
        Me.GroupBox6.Controls.Add(Me.Label50)
        Me.GroupBox6.Controls.Add(Me.Label5)
        Me.GroupBox6.Controls.Add(Me.txtDBServer)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Controls.Add(Me.txtDBDatabase)
        Me.GroupBox6.Controls.Add(Me.Label7)
        Me.GroupBox6.Controls.Add(Me.txtDBUserID)
        Me.GroupBox6.Controls.Add(Me.Label8)
        Me.GroupBox6.Controls.Add(Me.txtDBPassword)
        Me.GroupBox6.Controls.Add(Me.btnTestConnect)
        Me.GroupBox6.Location = New System.Drawing.Point(26, 15)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(819, 241)
        Me.GroupBox6.TabIndex = 1
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Task Manager Database"
        '
        'chkTMDBSettings
        '
        Me.chkTMDBSettings.AutoSize = True
        Me.chkTMDBSettings.Location = New System.Drawing.Point(192, 193)
        Me.chkTMDBSettings.Name = "chkTMDBSettings"
        Me.chkTMDBSettings.Size = New System.Drawing.Size(22, 21)
        Me.chkTMDBSettings.TabIndex = 11
        Me.chkTMDBSettings.UseVisualStyleBackColor = True
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(38, 191)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(63, 20)
        Me.Label50.TabIndex = 10
        Me.Label50.Text = "Encrypt"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(38, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(116, 22)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Server"
        '
        'txtDBServer
        '
        Me.txtDBServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBServer.Location = New System.Drawing.Point(192, 47)
        Me.txtDBServer.Name = "txtDBServer"
        Me.txtDBServer.Size = New System.Drawing.Size(397, 26)
        Me.txtDBServer.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(38, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 24)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Database"
        '
        'txtDBDatabase
        '
        Me.txtDBDatabase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBDatabase.Location = New System.Drawing.Point(192, 82)
        Me.txtDBDatabase.Name = "txtDBDatabase"
        Me.txtDBDatabase.Size = New System.Drawing.Size(397, 26)
        Me.txtDBDatabase.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(38, 118)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(116, 24)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "User ID"
        '
        'txtDBUserID
        '
        Me.txtDBUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBUserID.Location = New System.Drawing.Point(192, 117)
        Me.txtDBUserID.Name = "txtDBUserID"
        Me.txtDBUserID.Size = New System.Drawing.Size(397, 26)
        Me.txtDBUserID.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(38, 153)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(128, 24)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Password"
        '
        'txtDBPassword
        '
        Me.txtDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBPassword.Location = New System.Drawing.Point(192, 152)
        Me.txtDBPassword.Name = "txtDBPassword"
        Me.txtDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDBPassword.Size = New System.Drawing.Size(397, 26)
        Me.txtDBPassword.TabIndex = 4
        '
        'btnTestConnect
        '
        Me.btnTestConnect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestConnect.Location = New System.Drawing.Point(627, 42)
        Me.btnTestConnect.Name = "btnTestConnect"
        Me.btnTestConnect.Size = New System.Drawing.Size(167, 34)
        Me.btnTestConnect.TabIndex = 1
        Me.btnTestConnect.Text = "&Test Connection"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkWebDBSettings)
        Me.GroupBox5.Controls.Add(Me.Label49)
        Me.GroupBox5.Controls.Add(Me.cmdCopySettings)
        Me.GroupBox5.Controls.Add(Me.txtWebDBDatabase)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.txtWebDBServer)
        Me.GroupBox5.Controls.Add(Me.btnTestWebDb)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.txtWebDBUserID)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.txtWebDBPassword)
        Me.GroupBox5.Location = New System.Drawing.Point(26, 279)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(819, 233)
        Me.GroupBox5.TabIndex = 21
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Web Database Settings"
        '
        'chkWebDBSettings
        '
        Me.chkWebDBSettings.AutoSize = True
        Me.chkWebDBSettings.Location = New System.Drawing.Point(192, 180)
        Me.chkWebDBSettings.Name = "chkWebDBSettings"
        Me.chkWebDBSettings.Size = New System.Drawing.Size(22, 21)
        Me.chkWebDBSettings.TabIndex = 20
        Me.chkWebDBSettings.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(38, 178)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(63, 20)
        Me.Label49.TabIndex = 19
        Me.Label49.Text = "Encrypt"
        '
        'cmdCopySettings
        '
        Me.cmdCopySettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCopySettings.Location = New System.Drawing.Point(627, 66)
        Me.cmdCopySettings.Name = "cmdCopySettings"
        Me.cmdCopySettings.Size = New System.Drawing.Size(167, 33)
        Me.cmdCopySettings.TabIndex = 3
        Me.cmdCopySettings.Text = "&Copy Settings"
        '
        'txtWebDBDatabase
        '
        Me.txtWebDBDatabase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBDatabase.Location = New System.Drawing.Point(192, 70)
        Me.txtWebDBDatabase.Name = "txtWebDBDatabase"
        Me.txtWebDBDatabase.Size = New System.Drawing.Size(410, 26)
        Me.txtWebDBDatabase.TabIndex = 2
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(38, 72)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(116, 24)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "Database"
        '
        'txtWebDBServer
        '
        Me.txtWebDBServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBServer.Location = New System.Drawing.Point(192, 35)
        Me.txtWebDBServer.Name = "txtWebDBServer"
        Me.txtWebDBServer.Size = New System.Drawing.Size(410, 26)
        Me.txtWebDBServer.TabIndex = 0
        '
        'btnTestWebDb
        '
        Me.btnTestWebDb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestWebDb.Location = New System.Drawing.Point(627, 31)
        Me.btnTestWebDb.Name = "btnTestWebDb"
        Me.btnTestWebDb.Size = New System.Drawing.Size(167, 33)
        Me.btnTestWebDb.TabIndex = 1
        Me.btnTestWebDb.Text = "&Test Connection"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(38, 37)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(116, 23)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "Server"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(38, 107)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(116, 25)
        Me.Label15.TabIndex = 16
        Me.Label15.Text = "User ID"
        '
        'txtWebDBUserID
        '
        Me.txtWebDBUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBUserID.Location = New System.Drawing.Point(192, 105)
        Me.txtWebDBUserID.Name = "txtWebDBUserID"
        Me.txtWebDBUserID.Size = New System.Drawing.Size(410, 26)
        Me.txtWebDBUserID.TabIndex = 4
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(38, 142)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(128, 25)
        Me.Label14.TabIndex = 18
        Me.Label14.Text = "Password"
        '
        'txtWebDBPassword
        '
        Me.txtWebDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWebDBPassword.Location = New System.Drawing.Point(192, 140)
        Me.txtWebDBPassword.Name = "txtWebDBPassword"
        Me.txtWebDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWebDBPassword.Size = New System.Drawing.Size(410, 26)
        Me.txtWebDBPassword.TabIndex = 5
        '
        'LDAP
        '
        Me.LDAP.Controls.Add(Me.GroupBox1)
        Me.LDAP.Location = New System.Drawing.Point(4, 29)
        Me.LDAP.Name = "LDAP"
        Me.LDAP.Size = New System.Drawing.Size(888, 699)
        Me.LDAP.TabIndex = 5
        Me.LDAP.Text = "LDAP"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboLDAPSearchScope)
        Me.GroupBox1.Controls.Add(Me.lblLDAPSearchScope)
        Me.GroupBox1.Controls.Add(Me.Label43)
        Me.GroupBox1.Controls.Add(Me.cboLDAPVersion)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.cboLDAPSSLMode)
        Me.GroupBox1.Controls.Add(Me.chkLDAPUseSSL)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Controls.Add(Me.Label40)
        Me.GroupBox1.Controls.Add(Me.Label39)
        Me.GroupBox1.Controls.Add(Me.txtLDAPSearchAttr)
        Me.GroupBox1.Controls.Add(Me.Label38)
        Me.GroupBox1.Controls.Add(Me.txtLDAPTestUserID)
        Me.GroupBox1.Controls.Add(Me.Label36)
        Me.GroupBox1.Controls.Add(Me.txtLDAPTestPassword)
        Me.GroupBox1.Controls.Add(Me.chkLDAPAD)
        Me.GroupBox1.Controls.Add(Me.Label37)
        Me.GroupBox1.Controls.Add(Me.cmdTestLDAP)
        Me.GroupBox1.Controls.Add(Me.lblLDAPAdmin)
        Me.GroupBox1.Controls.Add(Me.txtLDAPUserID)
        Me.GroupBox1.Controls.Add(Me.Label35)
        Me.GroupBox1.Controls.Add(Me.txtLDAPPassword)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label33)
        Me.GroupBox1.Controls.Add(Me.txtLDAPServerPort)
        Me.GroupBox1.Controls.Add(Me.Label34)
        Me.GroupBox1.Controls.Add(Me.Label30)
        Me.GroupBox1.Controls.Add(Me.txtLDAPServer)
        Me.GroupBox1.Controls.Add(Me.Label31)
        Me.GroupBox1.Controls.Add(Me.txtLDAPRootDN)
        Me.GroupBox1.Controls.Add(Me.Label32)
        Me.GroupBox1.Controls.Add(Me.txtLDAPTimeout)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 15)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(844, 464)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "LDAP Settings"
        '
        'cboLDAPSearchScope
        '
        Me.cboLDAPSearchScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLDAPSearchScope.Items.AddRange(New Object() {"Whole Subtree", "Single Level", "Base Object"})
        Me.cboLDAPSearchScope.Location = New System.Drawing.Point(376, 31)
        Me.cboLDAPSearchScope.Name = "cboLDAPSearchScope"
        Me.cboLDAPSearchScope.Size = New System.Drawing.Size(218, 28)
        Me.cboLDAPSearchScope.TabIndex = 67
        Me.cboLDAPSearchScope.Visible = False
        '
        'lblLDAPSearchScope
        '
        Me.lblLDAPSearchScope.Location = New System.Drawing.Point(243, 34)
        Me.lblLDAPSearchScope.Name = "lblLDAPSearchScope"
        Me.lblLDAPSearchScope.Size = New System.Drawing.Size(141, 23)
        Me.lblLDAPSearchScope.TabIndex = 66
        Me.lblLDAPSearchScope.Text = "Search Scope"
        '
        'Label43
        '
        Me.Label43.Location = New System.Drawing.Point(37, 320)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(128, 28)
        Me.Label43.TabIndex = 63
        Me.Label43.Text = "LDAP Version"
        '
        'cboLDAPVersion
        '
        Me.cboLDAPVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLDAPVersion.Items.AddRange(New Object() {"2", "3"})
        Me.cboLDAPVersion.Location = New System.Drawing.Point(192, 317)
        Me.cboLDAPVersion.Name = "cboLDAPVersion"
        Me.cboLDAPVersion.Size = New System.Drawing.Size(74, 28)
        Me.cboLDAPVersion.TabIndex = 62
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(272, 358)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(112, 23)
        Me.Label42.TabIndex = 61
        Me.Label42.Text = "SSL Mode"
        '
        'cboLDAPSSLMode
        '
        Me.cboLDAPSSLMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLDAPSSLMode.Items.AddRange(New Object() {"Automatic", "Implicit", "Explicit", "None"})
        Me.cboLDAPSSLMode.Location = New System.Drawing.Point(398, 354)
        Me.cboLDAPSSLMode.Name = "cboLDAPSSLMode"
        Me.cboLDAPSSLMode.Size = New System.Drawing.Size(216, 28)
        Me.cboLDAPSSLMode.TabIndex = 60
        '
        'chkLDAPUseSSL
        '
        Me.chkLDAPUseSSL.Location = New System.Drawing.Point(192, 351)
        Me.chkLDAPUseSSL.Name = "chkLDAPUseSSL"
        Me.chkLDAPUseSSL.Size = New System.Drawing.Size(26, 35)
        Me.chkLDAPUseSSL.TabIndex = 59
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(37, 357)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(141, 23)
        Me.Label41.TabIndex = 58
        Me.Label41.Text = "Use SSL"
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(395, 143)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(499, 24)
        Me.Label40.TabIndex = 57
        Me.Label40.Text = "Leave blank to default to ""cn"" or ""uid"""
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(38, 143)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(141, 24)
        Me.Label39.TabIndex = 56
        Me.Label39.Text = "Search Attribute"
        '
        'txtLDAPSearchAttr
        '
        Me.txtLDAPSearchAttr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPSearchAttr.Location = New System.Drawing.Point(192, 140)
        Me.txtLDAPSearchAttr.Name = "txtLDAPSearchAttr"
        Me.txtLDAPSearchAttr.Size = New System.Drawing.Size(192, 26)
        Me.txtLDAPSearchAttr.TabIndex = 55
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(38, 402)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(141, 23)
        Me.Label38.TabIndex = 54
        Me.Label38.Text = "Test User ID"
        '
        'txtLDAPTestUserID
        '
        Me.txtLDAPTestUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPTestUserID.Location = New System.Drawing.Point(192, 400)
        Me.txtLDAPTestUserID.Name = "txtLDAPTestUserID"
        Me.txtLDAPTestUserID.Size = New System.Drawing.Size(166, 26)
        Me.txtLDAPTestUserID.TabIndex = 53
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(394, 402)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(137, 23)
        Me.Label36.TabIndex = 52
        Me.Label36.Text = "Test Password"
        '
        'txtLDAPTestPassword
        '
        Me.txtLDAPTestPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPTestPassword.Location = New System.Drawing.Point(538, 400)
        Me.txtLDAPTestPassword.Name = "txtLDAPTestPassword"
        Me.txtLDAPTestPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtLDAPTestPassword.Size = New System.Drawing.Size(140, 26)
        Me.txtLDAPTestPassword.TabIndex = 54
        '
        'chkLDAPAD
        '
        Me.chkLDAPAD.Location = New System.Drawing.Point(192, 29)
        Me.chkLDAPAD.Name = "chkLDAPAD"
        Me.chkLDAPAD.Size = New System.Drawing.Size(26, 35)
        Me.chkLDAPAD.TabIndex = 50
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(38, 34)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(141, 23)
        Me.Label37.TabIndex = 49
        Me.Label37.Text = "Active Directory"
        '
        'cmdTestLDAP
        '
        Me.cmdTestLDAP.Location = New System.Drawing.Point(704, 395)
        Me.cmdTestLDAP.Name = "cmdTestLDAP"
        Me.cmdTestLDAP.Size = New System.Drawing.Size(115, 35)
        Me.cmdTestLDAP.TabIndex = 48
        Me.cmdTestLDAP.Text = "Test LDAP"
        '
        'lblLDAPAdmin
        '
        Me.lblLDAPAdmin.Location = New System.Drawing.Point(37, 177)
        Me.lblLDAPAdmin.Name = "lblLDAPAdmin"
        Me.lblLDAPAdmin.Size = New System.Drawing.Size(153, 25)
        Me.lblLDAPAdmin.TabIndex = 47
        Me.lblLDAPAdmin.Text = "Administrator DN"
        '
        'txtLDAPUserID
        '
        Me.txtLDAPUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPUserID.Location = New System.Drawing.Point(192, 175)
        Me.txtLDAPUserID.Name = "txtLDAPUserID"
        Me.txtLDAPUserID.Size = New System.Drawing.Size(627, 26)
        Me.txtLDAPUserID.TabIndex = 4
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(38, 212)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(141, 23)
        Me.Label35.TabIndex = 45
        Me.Label35.Text = "Password"
        '
        'txtLDAPPassword
        '
        Me.txtLDAPPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPPassword.Location = New System.Drawing.Point(192, 210)
        Me.txtLDAPPassword.Name = "txtLDAPPassword"
        Me.txtLDAPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtLDAPPassword.Size = New System.Drawing.Size(192, 26)
        Me.txtLDAPPassword.TabIndex = 5
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(256, 281)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(499, 23)
        Me.Label13.TabIndex = 43
        Me.Label13.Text = "Leave blank to default to Port 389"
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(37, 281)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(141, 23)
        Me.Label33.TabIndex = 42
        Me.Label33.Text = "Port"
        '
        'txtLDAPServerPort
        '
        Me.txtLDAPServerPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPServerPort.Location = New System.Drawing.Point(192, 281)
        Me.txtLDAPServerPort.Name = "txtLDAPServerPort"
        Me.txtLDAPServerPort.Size = New System.Drawing.Size(51, 26)
        Me.txtLDAPServerPort.TabIndex = 7
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(256, 246)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(499, 23)
        Me.Label34.TabIndex = 40
        Me.Label34.Text = "(seconds) Leave blank to default to 10 seconds"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(38, 72)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(128, 24)
        Me.Label30.TabIndex = 9
        Me.Label30.Text = "LDAP Server"
        '
        'txtLDAPServer
        '
        Me.txtLDAPServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPServer.Location = New System.Drawing.Point(192, 70)
        Me.txtLDAPServer.Name = "txtLDAPServer"
        Me.txtLDAPServer.Size = New System.Drawing.Size(627, 26)
        Me.txtLDAPServer.TabIndex = 2
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(37, 107)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(153, 25)
        Me.Label31.TabIndex = 11
        Me.Label31.Text = "Root Search DN"
        '
        'txtLDAPRootDN
        '
        Me.txtLDAPRootDN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPRootDN.Location = New System.Drawing.Point(192, 105)
        Me.txtLDAPRootDN.Name = "txtLDAPRootDN"
        Me.txtLDAPRootDN.Size = New System.Drawing.Size(627, 26)
        Me.txtLDAPRootDN.TabIndex = 3
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(37, 246)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(141, 23)
        Me.Label32.TabIndex = 13
        Me.Label32.Text = "Timeout"
        '
        'txtLDAPTimeout
        '
        Me.txtLDAPTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLDAPTimeout.Location = New System.Drawing.Point(192, 246)
        Me.txtLDAPTimeout.Name = "txtLDAPTimeout"
        Me.txtLDAPTimeout.Size = New System.Drawing.Size(51, 26)
        Me.txtLDAPTimeout.TabIndex = 6
        '
        'Google
        '
        Me.Google.BackColor = System.Drawing.SystemColors.Control
        Me.Google.Controls.Add(Me.GroupBox9)
        Me.Google.Location = New System.Drawing.Point(4, 29)
        Me.Google.Name = "Google"
        Me.Google.Size = New System.Drawing.Size(888, 699)
        Me.Google.TabIndex = 6
        Me.Google.Text = "Google"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Label59)
        Me.GroupBox9.Controls.Add(Me.txtGoogleSMTPOAuthClientID)
        Me.GroupBox9.Controls.Add(Me.Label60)
        Me.GroupBox9.Controls.Add(Me.txtGoogleSMTPOAuthClientSecret)
        Me.GroupBox9.Controls.Add(Me.Label54)
        Me.GroupBox9.Controls.Add(Me.txtGoogleCalendarOAuthClientID)
        Me.GroupBox9.Controls.Add(Me.Label55)
        Me.GroupBox9.Controls.Add(Me.txtGoogleCalendarOAuthClientSecret)
        Me.GroupBox9.Controls.Add(Me.Label56)
        Me.GroupBox9.Controls.Add(Me.txtGoogleEmailOAuthClientID)
        Me.GroupBox9.Controls.Add(Me.Label57)
        Me.GroupBox9.Controls.Add(Me.txtGoogleEmailOAuthClientSecret)
        Me.GroupBox9.Location = New System.Drawing.Point(26, 15)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(819, 554)
        Me.GroupBox9.TabIndex = 2
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Google OAuth Settings"
        '
        'Label59
        '
        Me.Label59.Location = New System.Drawing.Point(38, 335)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(432, 23)
        Me.Label59.TabIndex = 12
        Me.Label59.Text = "SMTP Client ID"
        '
        'txtGoogleSMTPOAuthClientID
        '
        Me.txtGoogleSMTPOAuthClientID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleSMTPOAuthClientID.Location = New System.Drawing.Point(38, 358)
        Me.txtGoogleSMTPOAuthClientID.Name = "txtGoogleSMTPOAuthClientID"
        Me.txtGoogleSMTPOAuthClientID.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleSMTPOAuthClientID.TabIndex = 5
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(38, 391)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(372, 23)
        Me.Label60.TabIndex = 13
        Me.Label60.Text = "SMTP Client Secret"
        '
        'txtGoogleSMTPOAuthClientSecret
        '
        Me.txtGoogleSMTPOAuthClientSecret.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleSMTPOAuthClientSecret.Location = New System.Drawing.Point(38, 417)
        Me.txtGoogleSMTPOAuthClientSecret.Name = "txtGoogleSMTPOAuthClientSecret"
        Me.txtGoogleSMTPOAuthClientSecret.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleSMTPOAuthClientSecret.TabIndex = 6
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(38, 47)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(372, 23)
        Me.Label54.TabIndex = 3
        Me.Label54.Text = "Calendar Client ID"
        '
        'txtGoogleCalendarOAuthClientID
        '
        Me.txtGoogleCalendarOAuthClientID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleCalendarOAuthClientID.Location = New System.Drawing.Point(38, 73)
        Me.txtGoogleCalendarOAuthClientID.Name = "txtGoogleCalendarOAuthClientID"
        Me.txtGoogleCalendarOAuthClientID.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleCalendarOAuthClientID.TabIndex = 0
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(38, 105)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(372, 24)
        Me.Label55.TabIndex = 5
        Me.Label55.Text = "Calendar Client Secret"
        '
        'txtGoogleCalendarOAuthClientSecret
        '
        Me.txtGoogleCalendarOAuthClientSecret.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleCalendarOAuthClientSecret.Location = New System.Drawing.Point(38, 132)
        Me.txtGoogleCalendarOAuthClientSecret.Name = "txtGoogleCalendarOAuthClientSecret"
        Me.txtGoogleCalendarOAuthClientSecret.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleCalendarOAuthClientSecret.TabIndex = 2
        '
        'Label56
        '
        Me.Label56.Location = New System.Drawing.Point(38, 190)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(432, 23)
        Me.Label56.TabIndex = 7
        Me.Label56.Text = "Email Client ID"
        '
        'txtGoogleEmailOAuthClientID
        '
        Me.txtGoogleEmailOAuthClientID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleEmailOAuthClientID.Location = New System.Drawing.Point(38, 213)
        Me.txtGoogleEmailOAuthClientID.Name = "txtGoogleEmailOAuthClientID"
        Me.txtGoogleEmailOAuthClientID.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleEmailOAuthClientID.TabIndex = 3
        '
        'Label57
        '
        Me.Label57.Location = New System.Drawing.Point(38, 246)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(372, 23)
        Me.Label57.TabIndex = 9
        Me.Label57.Text = "Email Client Secret"
        '
        'txtGoogleEmailOAuthClientSecret
        '
        Me.txtGoogleEmailOAuthClientSecret.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGoogleEmailOAuthClientSecret.Location = New System.Drawing.Point(38, 272)
        Me.txtGoogleEmailOAuthClientSecret.Name = "txtGoogleEmailOAuthClientSecret"
        Me.txtGoogleEmailOAuthClientSecret.Size = New System.Drawing.Size(690, 26)
        Me.txtGoogleEmailOAuthClientSecret.TabIndex = 4
        '
        'tpLogging
        '
        Me.tpLogging.BackColor = System.Drawing.SystemColors.Control
        Me.tpLogging.Controls.Add(Me.btnDeactivate)
        Me.tpLogging.Controls.Add(Me.btnCurrentLogging)
        Me.tpLogging.Controls.Add(Me.btnActivate)
        Me.tpLogging.Controls.Add(Me.Label53)
        Me.tpLogging.Controls.Add(Me.cboService)
        Me.tpLogging.Location = New System.Drawing.Point(4, 29)
        Me.tpLogging.Name = "tpLogging"
        Me.tpLogging.Size = New System.Drawing.Size(888, 699)
        Me.tpLogging.TabIndex = 7
        Me.tpLogging.Text = "Logging"
        '
        'btnDeactivate
        '
        Me.btnDeactivate.Location = New System.Drawing.Point(658, 48)
        Me.btnDeactivate.Name = "btnDeactivate"
        Me.btnDeactivate.Size = New System.Drawing.Size(147, 32)
        Me.btnDeactivate.TabIndex = 8
        Me.btnDeactivate.Text = "Deactivate"
        Me.btnDeactivate.UseVisualStyleBackColor = True
        '
        'btnCurrentLogging
        '
        Me.btnCurrentLogging.Location = New System.Drawing.Point(104, 118)
        Me.btnCurrentLogging.Name = "btnCurrentLogging"
        Me.btnCurrentLogging.Size = New System.Drawing.Size(226, 33)
        Me.btnCurrentLogging.TabIndex = 7
        Me.btnCurrentLogging.Text = "Current Activate Logging"
        Me.btnCurrentLogging.UseVisualStyleBackColor = True
        '
        'btnActivate
        '
        Me.btnActivate.Location = New System.Drawing.Point(466, 47)
        Me.btnActivate.Name = "btnActivate"
        Me.btnActivate.Size = New System.Drawing.Size(148, 33)
        Me.btnActivate.TabIndex = 4
        Me.btnActivate.Text = "Activate"
        Me.btnActivate.UseVisualStyleBackColor = True
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(37, 54)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(61, 20)
        Me.Label53.TabIndex = 5
        Me.Label53.Text = "Service"
        '
        'cboService
        '
        Me.cboService.FormattingEnabled = True
        Me.cboService.Location = New System.Drawing.Point(104, 50)
        Me.cboService.Name = "cboService"
        Me.cboService.Size = New System.Drawing.Size(323, 28)
        Me.cboService.TabIndex = 3
        '
        'tpSysInfo
        '
        Me.tpSysInfo.Controls.Add(Me.btnSysInfoCopy)
        Me.tpSysInfo.Controls.Add(Me.txtSysInfo)
        Me.tpSysInfo.Controls.Add(Me.btnSysInfoGet)
        Me.tpSysInfo.Location = New System.Drawing.Point(4, 29)
        Me.tpSysInfo.Name = "tpSysInfo"
        Me.tpSysInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSysInfo.Size = New System.Drawing.Size(888, 699)
        Me.tpSysInfo.TabIndex = 8
        Me.tpSysInfo.Text = "System Info"
        Me.tpSysInfo.UseVisualStyleBackColor = True
        '
        'btnSysInfoCopy
        '
        Me.btnSysInfoCopy.Location = New System.Drawing.Point(462, 295)
        Me.btnSysInfoCopy.Name = "btnSysInfoCopy"
        Me.btnSysInfoCopy.Size = New System.Drawing.Size(288, 43)
        Me.btnSysInfoCopy.TabIndex = 2
        Me.btnSysInfoCopy.Text = "Copy System Info"
        Me.btnSysInfoCopy.UseVisualStyleBackColor = True
        '
        'txtSysInfo
        '
        Me.txtSysInfo.Location = New System.Drawing.Point(51, 39)
        Me.txtSysInfo.Multiline = True
        Me.txtSysInfo.Name = "txtSysInfo"
        Me.txtSysInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSysInfo.Size = New System.Drawing.Size(778, 239)
        Me.txtSysInfo.TabIndex = 1
        '
        'btnSysInfoGet
        '
        Me.btnSysInfoGet.Location = New System.Drawing.Point(102, 295)
        Me.btnSysInfoGet.Name = "btnSysInfoGet"
        Me.btnSysInfoGet.Size = New System.Drawing.Size(288, 43)
        Me.btnSysInfoGet.TabIndex = 0
        Me.btnSysInfoGet.Text = "Get System Info"
        Me.btnSysInfoGet.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSave.Location = New System.Drawing.Point(627, 842)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(135, 33)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save Settings"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(774, 842)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(135, 33)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Close"
        '
        'sbSettings
        '
        Me.sbSettings.Location = New System.Drawing.Point(0, 896)
        Me.sbSettings.Name = "sbSettings"
        Me.sbSettings.Size = New System.Drawing.Size(924, 29)
        Me.sbSettings.TabIndex = 12
        Me.sbSettings.Text = "Status:"
        '
        'lblWebSite
        '
        Me.lblWebSite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebSite.Location = New System.Drawing.Point(19, 18)
        Me.lblWebSite.Name = "lblWebSite"
        Me.lblWebSite.Size = New System.Drawing.Size(883, 23)
        Me.lblWebSite.TabIndex = 15
        '
        'cmdPrev
        '
        Me.cmdPrev.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdPrev.Location = New System.Drawing.Point(13, 791)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(45, 33)
        Me.cmdPrev.TabIndex = 16
        Me.cmdPrev.Text = "<<"
        '
        'cmdNext
        '
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdNext.Location = New System.Drawing.Point(64, 791)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(45, 33)
        Me.cmdNext.TabIndex = 17
        Me.cmdNext.Text = ">>"
        '
        'cmdNewSite
        '
        Me.cmdNewSite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdNewSite.Location = New System.Drawing.Point(115, 791)
        Me.cmdNewSite.Name = "cmdNewSite"
        Me.cmdNewSite.Size = New System.Drawing.Size(64, 33)
        Me.cmdNewSite.TabIndex = 18
        Me.cmdNewSite.Text = "New"
        '
        'cmdDelete
        '
        Me.cmdDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDelete.Location = New System.Drawing.Point(186, 791)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(68, 33)
        Me.cmdDelete.TabIndex = 19
        Me.cmdDelete.Text = "Delete"
        '
        'btnApplyToWebsite
        '
        Me.btnApplyToWebsite.Location = New System.Drawing.Point(13, 842)
        Me.btnApplyToWebsite.Name = "btnApplyToWebsite"
        Me.btnApplyToWebsite.Size = New System.Drawing.Size(166, 33)
        Me.btnApplyToWebsite.TabIndex = 20
        Me.btnApplyToWebsite.Text = "Apply to Website"
        '
        'Setup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(924, 925)
        Me.Controls.Add(Me.btnApplyToWebsite)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdNewSite)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdPrev)
        Me.Controls.Add(Me.lblWebSite)
        Me.Controls.Add(Me.sbSettings)
        Me.Controls.Add(Me.tcFiles)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Setup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Task Manager Settings"
        Me.tcFiles.ResumeLayout(False)
        Me.tpFiles.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.tpRegistration.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.tpSchedule.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tpMail.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tpDatabase.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.LDAP.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Google.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.tpLogging.ResumeLayout(False)
        Me.tpLogging.PerformLayout()
        Me.tpSysInfo.ResumeLayout(False)
        Me.tpSysInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
