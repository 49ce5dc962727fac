<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnCMP = New System.Windows.Forms.Button()
        Me.txtCMPath = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDORLEMEXPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnDORLEMEX = New System.Windows.Forms.Button()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.fbWeb = New System.Windows.Forms.FolderBrowserDialog()
        Me.chkConfig = New System.Windows.Forms.CheckBox()
        Me.chkServices = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnCMP
        '
        Me.btnCMP.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCMP.Image = CType(resources.GetObject("btnCMP.Image"), System.Drawing.Image)
        Me.btnCMP.Location = New System.Drawing.Point(503, 19)
        Me.btnCMP.Name = "btnCMP"
        Me.btnCMP.Size = New System.Drawing.Size(24, 20)
        Me.btnCMP.TabIndex = 8
        '
        'txtCMPath
        '
        Me.txtCMPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCMPath.Location = New System.Drawing.Point(179, 19)
        Me.txtCMPath.Name = "txtCMPath"
        Me.txtCMPath.Size = New System.Drawing.Size(320, 20)
        Me.txtCMPath.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(161, 18)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Path to Creative Manager TM:"
        '
        'txtDORLEMEXPath
        '
        Me.txtDORLEMEXPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDORLEMEXPath.Location = New System.Drawing.Point(179, 54)
        Me.txtDORLEMEXPath.Name = "txtDORLEMEXPath"
        Me.txtDORLEMEXPath.Size = New System.Drawing.Size(320, 20)
        Me.txtDORLEMEXPath.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 18)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Path to Evrebex TM:"
        '
        'btnDORLEMEX
        '
        Me.btnDORLEMEX.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDORLEMEX.Image = CType(resources.GetObject("btnDORLEMEX.Image"), System.Drawing.Image)
        Me.btnDORLEMEX.Location = New System.Drawing.Point(503, 54)
        Me.btnDORLEMEX.Name = "btnDORLEMEX"
        Me.btnDORLEMEX.Size = New System.Drawing.Size(24, 20)
        Me.btnDORLEMEX.TabIndex = 11
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(427, 84)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(100, 23)
        Me.btnGo.TabIndex = 14
        Me.btnGo.Text = "Process"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(17, 127)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(530, 244)
        Me.txtLog.TabIndex = 15
        '
        'chkConfig
        '
        Me.chkConfig.AutoSize = True
        Me.chkConfig.Location = New System.Drawing.Point(17, 87)
        Me.chkConfig.Name = "chkConfig"
        Me.chkConfig.Size = New System.Drawing.Size(169, 17)
        Me.chkConfig.TabIndex = 16
        Me.chkConfig.Text = "Convert Configuration Settings"
        Me.chkConfig.UseVisualStyleBackColor = True
        '
        'chkServices
        '
        Me.chkServices.AutoSize = True
        Me.chkServices.Location = New System.Drawing.Point(215, 87)
        Me.chkServices.Name = "chkServices"
        Me.chkServices.Size = New System.Drawing.Size(197, 17)
        Me.chkServices.TabIndex = 17
        Me.chkServices.Text = "Uninstall Creative Manager Services"
        Me.chkServices.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 387)
        Me.Controls.Add(Me.chkServices)
        Me.Controls.Add(Me.chkConfig)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.txtDORLEMEXPath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnDORLEMEX)
        Me.Controls.Add(Me.txtCMPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnCMP)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Evrebex Task Manager Conversion Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout

End Sub
    Friend WithEvents btnCMP As Button
    Friend WithEvents txtCMPath As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtDORLEMEXPath As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnDORLEMEX As Button
    Friend WithEvents btnGo As Button
    Friend WithEvents txtLog As TextBox
    Friend WithEvents fbWeb As FolderBrowserDialog
    Friend WithEvents chkConfig As CheckBox
    Friend WithEvents chkServices As CheckBox
End Class
