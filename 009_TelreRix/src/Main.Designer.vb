Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Friend WithEvents cmdModify As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdUninstall As System.Windows.Forms.Button
    Friend WithEvents cmdInstall As System.Windows.Forms.Button
    Friend WithEvents fraServices As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.cmdModify = New System.Windows.Forms.Button()
        Me.fraServices = New System.Windows.Forms.GroupBox()
        Me.cmdInstall = New System.Windows.Forms.Button()
        Me.cmdUninstall = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraServices.SuspendLayout()
        Me.SuspendLayout()
        '
        'picMain
        '
        Me.picMain.BackColor = System.Drawing.Color.Transparent
        Me.picMain.Image = CType(resources.GetObject("picMain.Image"), System.Drawing.Image)
        Me.picMain.Location = New System.Drawing.Point(37, 58)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(144, 112)
        Me.picMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picMain.TabIndex = 4
        Me.picMain.TabStop = False
        '
        'cmdModify
        '
        Me.cmdModify.Location = New System.Drawing.Point(333, 35)
        Me.cmdModify.Name = "cmdModify"
        Me.cmdModify.Size = New System.Drawing.Size(192, 34)
        Me.cmdModify.TabIndex = 5
        Me.cmdModify.Text = "Modify Settings"
        '
        'fraServices
        '
        Me.fraServices.Controls.Add(Me.cmdInstall)
        Me.fraServices.Controls.Add(Me.cmdUninstall)
        Me.fraServices.Controls.Add(Me.cmdStop)
        Me.fraServices.Controls.Add(Me.cmdStart)
        Me.fraServices.Location = New System.Drawing.Point(307, 94)
        Me.fraServices.Name = "fraServices"
        Me.fraServices.Size = New System.Drawing.Size(243, 198)
        Me.fraServices.TabIndex = 6
        Me.fraServices.TabStop = False
        Me.fraServices.Text = "Task Manager Services"
        '
        'cmdInstall
        '
        Me.cmdInstall.Location = New System.Drawing.Point(38, 70)
        Me.cmdInstall.Name = "cmdInstall"
        Me.cmdInstall.Size = New System.Drawing.Size(167, 35)
        Me.cmdInstall.TabIndex = 3
        Me.cmdInstall.Text = "Install"
        Me.cmdInstall.Visible = False
        '
        'cmdUninstall
        '
        Me.cmdUninstall.Location = New System.Drawing.Point(38, 140)
        Me.cmdUninstall.Name = "cmdUninstall"
        Me.cmdUninstall.Size = New System.Drawing.Size(167, 35)
        Me.cmdUninstall.TabIndex = 2
        Me.cmdUninstall.Text = "Uninstall"
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(38, 94)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(167, 35)
        Me.cmdStop.TabIndex = 1
        Me.cmdStop.Text = "Stop"
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(38, 47)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(167, 35)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Start"
        '
        'Main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(670, 370)
        Me.Controls.Add(Me.fraServices)
        Me.Controls.Add(Me.cmdModify)
        Me.Controls.Add(Me.picMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Main"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Evrebex Task Manager Configuration"
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraServices.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
