Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptSecurityGroups
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptSecurityGroups))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtSecurityGroupName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignedUsers = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetailRight = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetailHasRight = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtRightGroupName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtSecurityGroupName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailHasRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRightGroupName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'txtSecurityGroupName
        '
        Me.txtSecurityGroupName.Height = 0.2!
        Me.txtSecurityGroupName.Left = 1.992!
        Me.txtSecurityGroupName.Name = "txtSecurityGroupName"
        Me.txtSecurityGroupName.Style = "font-size: 12pt; font-weight: normal; vertical-align: bottom; ddo-char-set: 0"
        Me.txtSecurityGroupName.Text = Nothing
        Me.txtSecurityGroupName.Top = 0.0!
        Me.txtSecurityGroupName.Width = 4.987!
        '
        'TextBox2
        '
        Me.TextBox2.Height = 0.18!
        Me.TextBox2.Left = 3.481!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox2.Text = "Their Desktop Colors:"
        Me.TextBox2.Top = 0.397!
        Me.TextBox2.Width = 1.23!
        '
        'TextBox7
        '
        Me.TextBox7.Height = 0.18!
        Me.TextBox7.Left = 4.711!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.397!
        Me.TextBox7.Width = 0.2619996!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.18!
        Me.TextBox1.Left = 1.992!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox1.Text = "Their Desktop Layout:"
        Me.TextBox1.Top = 0.4!
        Me.TextBox1.Width = 1.229!
        '
        'TextBox8
        '
        Me.TextBox8.Height = 0.18!
        Me.TextBox8.Left = 3.221!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.397!
        Me.TextBox8.Width = 0.26!
        '
        'TextBox4
        '
        Me.TextBox4.Height = 0.18!
        Me.TextBox4.Left = 0!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-weight: bold"
        Me.TextBox4.Text = "Security Level:"
        Me.TextBox4.Top = 0.59!
        Me.TextBox4.Width = 1.948!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "securityGroupLevel"
        Me.TextBox5.Height = 0.18!
        Me.TextBox5.Left = 1.992!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.59!
        Me.TextBox5.Width = 0.2080002!
        '
        'TextBox3
        '
        Me.TextBox3.Height = 0.18!
        Me.TextBox3.Left = 4.973!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox3.Text = "Their Window Colors:"
        Me.TextBox3.Top = 0.397!
        Me.TextBox3.Width = 1.204001!
        '
        'TextBox9
        '
        Me.TextBox9.Height = 0.18!
        Me.TextBox9.Left = 6.177001!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.397!
        Me.TextBox9.Width = 0.2599997!
        '
        'TextBox10
        '
        Me.TextBox10.Height = 0.2!
        Me.TextBox10.Left = 0!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "font-size: 14pt; font-weight: bold"
        Me.TextBox10.Text = "Security Group:"
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 1.948!
        '
        'TextBox11
        '
        Me.TextBox11.Height = 0.18!
        Me.TextBox11.Left = 0!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "font-weight: bold"
        Me.TextBox11.Text = "Security Group Users:"
        Me.TextBox11.Top = 0.2!
        Me.TextBox11.Width = 1.948!
        '
        'txtAssignedUsers
        '
        Me.txtAssignedUsers.Height = 0.18!
        Me.txtAssignedUsers.Left = 1.992!
        Me.txtAssignedUsers.Name = "txtAssignedUsers"
        Me.txtAssignedUsers.Style = "font-size: 8.25pt; vertical-align: bottom; ddo-char-set: 0"
        Me.txtAssignedUsers.Text = Nothing
        Me.txtAssignedUsers.Top = 0.2!
        Me.txtAssignedUsers.Width = 4.987!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetailRight, Me.txtDetailHasRight})
        Me.Detail1.Height = 0.1875!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtDetailRight
        '
        Me.txtDetailRight.DataField = "Description"
        Me.txtDetailRight.Height = 0.18!
        Me.txtDetailRight.Left = 0.479!
        Me.txtDetailRight.Name = "txtDetailRight"
        Me.txtDetailRight.Style = "font-size: 8pt"
        Me.txtDetailRight.Text = Nothing
        Me.txtDetailRight.Top = 0.0!
        Me.txtDetailRight.Width = 6.5!
        '
        'txtDetailHasRight
        '
        Me.txtDetailHasRight.DataField = "HasRight"
        Me.txtDetailHasRight.Height = 0.18!
        Me.txtDetailHasRight.Left = 0.135!
        Me.txtDetailHasRight.Name = "txtDetailHasRight"
        Me.txtDetailHasRight.Style = "font-size: 8pt; text-align: center"
        Me.txtDetailHasRight.Text = Nothing
        Me.txtDetailHasRight.Top = 0!
        Me.txtDetailHasRight.Width = 0.3440002!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtRightGroupName})
        Me.GroupHeader1.DataField = "RightGroupName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtRightGroupName
        '
        Me.txtRightGroupName.DataField = "RightGroupName"
        Me.txtRightGroupName.Height = 0.18!
        Me.txtRightGroupName.Left = 0!
        Me.txtRightGroupName.Name = "txtRightGroupName"
        Me.txtRightGroupName.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtRightGroupName.Text = Nothing
        Me.txtRightGroupName.Top = 0!
        Me.txtRightGroupName.Width = 6.635!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.03125!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox10, Me.txtSecurityGroupName, Me.TextBox11, Me.txtAssignedUsers, Me.TextBox1, Me.TextBox2, Me.TextBox8, Me.TextBox7, Me.TextBox3, Me.TextBox4, Me.TextBox9, Me.TextBox5, Me.TextBox12, Me.Line1})
        Me.ReportHeader1.Height = 0.8333335!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.18!
        Me.TextBox12.Left = 0.0!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "font-weight: bold"
        Me.TextBox12.Text = "Security Group Can Change:"
        Me.TextBox12.Top = 0.4!
        Me.TextBox12.Width = 1.948!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineWeight = 4.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.8330001!
        Me.Line1.Width = 7.041016!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 7.041016!
        Me.Line1.Y1 = 0.8330001!
        Me.Line1.Y2 = 0.8330001!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.03125!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptSecurityGroups
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.0!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
            "l; font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtSecurityGroupName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailHasRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRightGroupName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDetailRight As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDetailHasRight As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRightGroupName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtSecurityGroupName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtAssignedUsers As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
End Class
End Namespace
