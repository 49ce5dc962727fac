<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptContactHistory
    Inherits Global.GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.

    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptContactHistory))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.CanShrink = True
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.Line3, Me.txtSubject, Me.txtName, Me.txtDate})
        Me.Detail1.Height = 0.5104167!
        Me.Detail1.Name = "Detail1"
        '
        'txtDetail
        '
        Me.txtDetail.AutoReplaceFields = true
        Me.txtDetail.CanShrink = true
        Me.txtDetail.Font = New System.Drawing.Font("Arial", 10!)
        Me.txtDetail.Height = 0.1875!
        Me.txtDetail.Left = 0.03125!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.RTF = resources.GetString("txtDetail.RTF")
        Me.txtDetail.Tag = ""
        Me.txtDetail.Top = 0.25!
        Me.txtDetail.Width = 7.34375!
        '
        'Line3
        '
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 0.03125!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.46875!
        Me.Line3.Width = 7.3125!
        Me.Line3.X1 = 0.03125!
        Me.Line3.X2 = 7.34375!
        Me.Line3.Y1 = 0.46875!
        Me.Line3.Y2 = 0.46875!
        '
        'txtSubject
        '
        Me.txtSubject.DataField = "printSubject"
        Me.txtSubject.Height = 0.1875!
        Me.txtSubject.Left = 0.0625!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.03125!
        Me.txtSubject.Width = 3.40625!
        '
        'txtName
        '
        Me.txtName.DataField = "printName"
        Me.txtName.Height = 0.1875!
        Me.txtName.Left = 3.469!
        Me.txtName.Name = "txtName"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0.031!
        Me.txtName.Width = 2.054!
        '
        'txtDate
        '
        Me.txtDate.DataField = "printDate"
        Me.txtDate.Height = 0.1875!
        Me.txtDate.Left = 5.523!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Style = "text-align: right"
        Me.txtDate.Text = " "
        Me.txtDate.Top = 0.03125!
        Me.txtDate.Width = 1.852!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.0!
        Me.Line1.Width = 7.34375!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 7.34375!
        Me.Line1.Y1 = 0.0!
        Me.Line1.Y2 = 0.0!
        '
        'PageFooter1
        '
        Me.PageFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1, Me.Line2})
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'Line2
        '
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 0.03125!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.0!
        Me.Line2.Width = 7.375!
        Me.Line2.X1 = 0.03125!
        Me.Line2.X2 = 7.40625!
        Me.Line2.Y1 = 0.0!
        Me.Line2.Y2 = 0.0!
        '
        'rptContactHistory
        '
        Me.MasterReport = false
        Me.PageSettings.DefaultPaperSize = false
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.458333!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo"& _ 
            "nt-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Headi"& _ 
            "ng2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Friend WithEvents txtDetail As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Friend WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Friend WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
