Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptOpportunitySnapshotActivity
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptOpportunitySnapshotActivity))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.chkCompleted = New GrapeCity.ActiveReports.SectionReportModel.CheckBox()
        Me.txtActivityDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContactUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompany = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActivityType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignedUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNotes = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.chkCompleted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActivityDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActivityType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.chkCompleted, Me.txtActivityDate, Me.txtContactUserName, Me.txtCompany, Me.txtActivityType, Me.txtSubject, Me.txtAssignedUserName, Me.txtNotes})
        Me.Detail1.Height = 0.3229167!
        Me.Detail1.Name = "Detail1"
        '
        'chkCompleted
        '
        Me.chkCompleted.Border.BottomColor = System.Drawing.Color.Black
        Me.chkCompleted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.chkCompleted.Border.LeftColor = System.Drawing.Color.Black
        Me.chkCompleted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.chkCompleted.Border.RightColor = System.Drawing.Color.Black
        Me.chkCompleted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.chkCompleted.Border.TopColor = System.Drawing.Color.Black
        Me.chkCompleted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.chkCompleted.DataField = "Completed"
        Me.chkCompleted.Height = 0.1875!
        Me.chkCompleted.Left = 0.3125!
        Me.chkCompleted.Name = "chkCompleted"
        Me.chkCompleted.Style = ""
        Me.chkCompleted.Tag = "detail"
        Me.chkCompleted.Text = ""
        Me.chkCompleted.Top = 0.0!
        Me.chkCompleted.Width = 0.1875!
        '
        'txtActivityDate
        '
        Me.txtActivityDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActivityDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActivityDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtActivityDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtActivityDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityDate.Height = 0.1875!
        Me.txtActivityDate.Left = 0.8125!
        Me.txtActivityDate.Name = "txtActivityDate"
        Me.txtActivityDate.OutputFormat = resources.GetString("txtActivityDate.OutputFormat")
        Me.txtActivityDate.Style = "font-size: 8pt; "
        Me.txtActivityDate.Tag = "detail"
        Me.txtActivityDate.Text = "ActivityDate"
        Me.txtActivityDate.Top = 0.0!
        Me.txtActivityDate.Width = 0.75!
        '
        'txtContactUserName
        '
        Me.txtContactUserName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtContactUserName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactUserName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtContactUserName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactUserName.Border.RightColor = System.Drawing.Color.Black
        Me.txtContactUserName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactUserName.Border.TopColor = System.Drawing.Color.Black
        Me.txtContactUserName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactUserName.DataField = "ContactUserName"
        Me.txtContactUserName.Height = 0.1875!
        Me.txtContactUserName.Left = 1.625!
        Me.txtContactUserName.Name = "txtContactUserName"
        Me.txtContactUserName.Style = "font-size: 8pt; "
        Me.txtContactUserName.Tag = "detail"
        Me.txtContactUserName.Text = "ContactUserName"
        Me.txtContactUserName.Top = 0.0!
        Me.txtContactUserName.Width = 1.5!
        '
        'txtCompany
        '
        Me.txtCompany.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompany.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompany.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompany.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompany.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompany.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompany.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompany.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompany.DataField = "CompanyName"
        Me.txtCompany.Height = 0.1875!
        Me.txtCompany.Left = 3.1875!
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Style = "font-size: 8pt; "
        Me.txtCompany.Tag = "detail"
        Me.txtCompany.Text = "CompanyName"
        Me.txtCompany.Top = 0.0!
        Me.txtCompany.Width = 1.8125!
        '
        'txtActivityType
        '
        Me.txtActivityType.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActivityType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityType.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActivityType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityType.Border.RightColor = System.Drawing.Color.Black
        Me.txtActivityType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityType.Border.TopColor = System.Drawing.Color.Black
        Me.txtActivityType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActivityType.DataField = "TypeName"
        Me.txtActivityType.Height = 0.1875!
        Me.txtActivityType.Left = 5.0625!
        Me.txtActivityType.Name = "txtActivityType"
        Me.txtActivityType.Style = "font-size: 8pt; "
        Me.txtActivityType.Tag = "detail"
        Me.txtActivityType.Text = "ActivityType"
        Me.txtActivityType.Top = 0.0!
        Me.txtActivityType.Width = 0.75!
        '
        'txtSubject
        '
        Me.txtSubject.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.DataField = "Subject"
        Me.txtSubject.Height = 0.1875!
        Me.txtSubject.Left = 5.875!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 8pt; "
        Me.txtSubject.Tag = "detail"
        Me.txtSubject.Text = "Subject"
        Me.txtSubject.Top = 0.0!
        Me.txtSubject.Width = 2.9375!
        '
        'txtAssignedUserName
        '
        Me.txtAssignedUserName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssignedUserName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignedUserName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssignedUserName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignedUserName.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssignedUserName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignedUserName.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssignedUserName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignedUserName.DataField = "AssignedUserName"
        Me.txtAssignedUserName.Height = 0.1875!
        Me.txtAssignedUserName.Left = 8.875!
        Me.txtAssignedUserName.Name = "txtAssignedUserName"
        Me.txtAssignedUserName.Style = "font-size: 8pt; "
        Me.txtAssignedUserName.Tag = "detail"
        Me.txtAssignedUserName.Text = "AssignedUserName"
        Me.txtAssignedUserName.Top = 0.0!
        Me.txtAssignedUserName.Width = 1.0!
        '
        'txtNotes
        '
        Me.txtNotes.AutoReplaceFields = True
        Me.txtNotes.Border.BottomColor = System.Drawing.Color.Black
        Me.txtNotes.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNotes.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNotes.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNotes.Border.RightColor = System.Drawing.Color.Black
        Me.txtNotes.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNotes.Border.TopColor = System.Drawing.Color.Black
        Me.txtNotes.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNotes.CanShrink = True
        Me.txtNotes.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.txtNotes.Height = 0.0625!
        Me.txtNotes.Left = 0.8125!
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.RTF = resources.GetString("txtNotes.RTF")
        Me.txtNotes.Tag = "detail"
        Me.txtNotes.Top = 0.1875!
        Me.txtNotes.Width = 9.0625!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label3, Me.Label2, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Label8})
        Me.ReportHeader1.Height = 0.5!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: White; font-weight: bold; background-color: Black; "
        Me.Label1.Text = "Activity History to Date"
        Me.Label1.Top = 0.0!
        Me.Label1.Width = 10.0!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.8125!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Activity Date"
        Me.Label3.Top = 0.25!
        Me.Label3.Width = 0.75!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.125!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label2.Tag = "heading"
        Me.Label2.Text = "Completed"
        Me.Label2.Top = 0.25!
        Me.Label2.Width = 0.625!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 1.625!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "Contact"
        Me.Label4.Top = 0.25!
        Me.Label4.Width = 1.5!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 3.1875!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label5.Tag = "heading"
        Me.Label5.Text = "Company"
        Me.Label5.Top = 0.25!
        Me.Label5.Width = 1.8125!
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Height = 0.1875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 5.0625!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label6.Tag = "heading"
        Me.Label6.Text = "Activity Type"
        Me.Label6.Top = 0.25!
        Me.Label6.Width = 0.75!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.Black
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.LeftColor = System.Drawing.Color.Black
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.RightColor = System.Drawing.Color.Black
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.TopColor = System.Drawing.Color.Black
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 5.875!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label7.Tag = "heading"
        Me.Label7.Text = "Subject"
        Me.Label7.Top = 0.25!
        Me.Label7.Width = 2.9375!
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 8.875!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-weight: bold; font-size: 8pt; "
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Assigned To"
        Me.Label8.Top = 0.25!
        Me.Label8.Width = 1.0!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptOpportunitySnapshotActivity
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo" & _
            "nt-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: i" & _
            "talic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.chkCompleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActivityDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActivityType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Friend WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents chkCompleted As GrapeCity.ActiveReports.SectionReportModel.CheckBox
    Friend WithEvents txtActivityDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtContactUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtCompany As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtActivityType As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtAssignedUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtNotes As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Friend WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
End Class
End Namespace
