<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Releases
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

    Friend WithEvents dgRelease As System.Windows.Forms.DataGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtLogText As System.Windows.Forms.TextBox
    Friend WithEvents tabDetail As System.Windows.Forms.TabControl
    Protected WithEvents txtRelNotes As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdGetReleases As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdInstallAll As System.Windows.Forms.Button
    Friend WithEvents cmdClearDateInstalled As System.Windows.Forms.Button
    Friend WithEvents chkTaskManager As System.Windows.Forms.CheckBox
    Friend WithEvents chkWeb As System.Windows.Forms.CheckBox
    Friend WithEvents chkDB As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdInstall As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkConversion As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim AppSettingsReader1 As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Releases))
        Me.dgRelease = New System.Windows.Forms.DataGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tabDetail = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtRelNotes = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txtLogText = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cmdGetReleases = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkConversion = New System.Windows.Forms.CheckBox()
        Me.cmdInstallAll = New System.Windows.Forms.Button()
        Me.cmdClearDateInstalled = New System.Windows.Forms.Button()
        Me.chkTaskManager = New System.Windows.Forms.CheckBox()
        Me.chkWeb = New System.Windows.Forms.CheckBox()
        Me.chkDB = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdInstall = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.dgRelease, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDetail.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgRelease
        '
        Me.dgRelease.DataMember = ""
        Me.dgRelease.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgRelease.Location = New System.Drawing.Point(51, 47)
        Me.dgRelease.Name = "dgRelease"
        Me.dgRelease.Size = New System.Drawing.Size(490, 444)
        Me.dgRelease.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(51, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(269, 29)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Releases"
        '
        'tabDetail
        '
        Me.tabDetail.Controls.Add(Me.TabPage1)
        Me.tabDetail.Controls.Add(Me.TabPage2)
        Me.tabDetail.Location = New System.Drawing.Point(51, 503)
        Me.tabDetail.Name = "tabDetail"
        Me.tabDetail.SelectedIndex = 0
        Me.tabDetail.Size = New System.Drawing.Size(781, 339)
        Me.tabDetail.TabIndex = 6
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtRelNotes)
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(773, 306)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Release Notes"
        '
        'txtRelNotes
        '
        Me.txtRelNotes.Location = New System.Drawing.Point(13, 12)
        Me.txtRelNotes.Multiline = True
        Me.txtRelNotes.Name = "txtRelNotes"
        Me.txtRelNotes.ReadOnly = CType(AppSettingsReader1.GetValue("txtRelNotes.ReadOnly", GetType(System.Boolean)), Boolean)
        Me.txtRelNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRelNotes.Size = New System.Drawing.Size(704, 280)
        Me.txtRelNotes.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtLogText)
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(773, 306)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Installation Log"
        '
        'txtLogText
        '
        Me.txtLogText.Location = New System.Drawing.Point(13, 12)
        Me.txtLogText.Multiline = CType(AppSettingsReader1.GetValue("TextBox1.Multiline", GetType(System.Boolean)), Boolean)
        Me.txtLogText.Name = "txtLogText"
        Me.txtLogText.ReadOnly = True
        Me.txtLogText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLogText.Size = New System.Drawing.Size(704, 280)
        Me.txtLogText.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdImport)
        Me.GroupBox1.Controls.Add(Me.cmdGetReleases)
        Me.GroupBox1.Location = New System.Drawing.Point(563, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(282, 140)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Releases"
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(26, 82)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(230, 35)
        Me.cmdImport.TabIndex = 16
        Me.cmdImport.Text = "Import a Release"
        '
        'cmdGetReleases
        '
        Me.cmdGetReleases.Location = New System.Drawing.Point(26, 29)
        Me.cmdGetReleases.Name = "cmdGetReleases"
        Me.cmdGetReleases.Size = New System.Drawing.Size(230, 35)
        Me.cmdGetReleases.TabIndex = 15
        Me.cmdGetReleases.Text = "Get Latest Releases"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkConversion)
        Me.GroupBox2.Controls.Add(Me.cmdInstallAll)
        Me.GroupBox2.Controls.Add(Me.cmdClearDateInstalled)
        Me.GroupBox2.Controls.Add(Me.chkTaskManager)
        Me.GroupBox2.Controls.Add(Me.chkWeb)
        Me.GroupBox2.Controls.Add(Me.chkDB)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.cmdInstall)
        Me.GroupBox2.Location = New System.Drawing.Point(563, 168)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(282, 323)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Install"
        '
        'chkConversion
        '
        Me.chkConversion.Location = New System.Drawing.Point(102, 171)
        Me.chkConversion.Name = "chkConversion"
        Me.chkConversion.Size = New System.Drawing.Size(154, 35)
        Me.chkConversion.TabIndex = 21
        Me.chkConversion.Text = "Conversion"
        '
        'cmdInstallAll
        '
        Me.cmdInstallAll.Location = New System.Drawing.Point(26, 266)
        Me.cmdInstallAll.Name = "cmdInstallAll"
        Me.cmdInstallAll.Size = New System.Drawing.Size(230, 35)
        Me.cmdInstallAll.TabIndex = 20
        Me.cmdInstallAll.Text = "Install All Releases"
        '
        'cmdClearDateInstalled
        '
        Me.cmdClearDateInstalled.Location = New System.Drawing.Point(26, 28)
        Me.cmdClearDateInstalled.Name = "cmdClearDateInstalled"
        Me.cmdClearDateInstalled.Size = New System.Drawing.Size(230, 35)
        Me.cmdClearDateInstalled.TabIndex = 19
        Me.cmdClearDateInstalled.Text = "Clear Date Installed"
        '
        'chkTaskManager
        '
        Me.chkTaskManager.Location = New System.Drawing.Point(102, 139)
        Me.chkTaskManager.Name = "chkTaskManager"
        Me.chkTaskManager.Size = New System.Drawing.Size(154, 35)
        Me.chkTaskManager.TabIndex = 18
        Me.chkTaskManager.Text = "Task Manager"
        '
        'chkWeb
        '
        Me.chkWeb.Location = New System.Drawing.Point(102, 104)
        Me.chkWeb.Name = "chkWeb"
        Me.chkWeb.Size = New System.Drawing.Size(87, 35)
        Me.chkWeb.TabIndex = 17
        Me.chkWeb.Text = "Web"
        '
        'chkDB
        '
        Me.chkDB.Location = New System.Drawing.Point(102, 69)
        Me.chkDB.Name = "chkDB"
        Me.chkDB.Size = New System.Drawing.Size(87, 35)
        Me.chkDB.TabIndex = 16
        Me.chkDB.Text = "DB"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(26, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 23)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Install:"
        '
        'cmdInstall
        '
        Me.cmdInstall.Location = New System.Drawing.Point(26, 212)
        Me.cmdInstall.Name = "cmdInstall"
        Me.cmdInstall.Size = New System.Drawing.Size(230, 35)
        Me.cmdInstall.TabIndex = 14
        Me.cmdInstall.Text = "Install Selected Release"
        '
        'Releases
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(1025, 953)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.tabDetail)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgRelease)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Releases"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Releases"
        CType(Me.dgRelease, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDetail.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
