<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptTrafficHotSheet
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Active Reports designer
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    'NOTE: The following procedure is required by the Active Reports Designer
    'It can be modified using the Active Reports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptTrafficHotSheet))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.box = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.rtToolTip = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnCount = 2
        Me.Detail1.ColumnSpacing = 0.1!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.box, Me.rtToolTip})
        Me.Detail1.Height = 0.385417!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtSubject
        '
        Me.txtSubject.Height = 0.125!
        Me.txtSubject.Left = 0.3125!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 6.75pt; font-weight: bold; ddo-char-set: 0"
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.0!
        Me.txtSubject.Width = 3.3125!
        '
        'box
        '
        Me.box.Height = 0.13!
        Me.box.Left = 0.14!
        Me.box.Name = "box"
        Me.box.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, Single))
        Me.box.Top = 0.03125!
        Me.box.Width = 0.14!
        '
        'rtToolTip
        '
        Me.rtToolTip.AutoReplaceFields = True
        Me.rtToolTip.CanShrink = True
        Me.rtToolTip.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtToolTip.Height = 0.13!
        Me.rtToolTip.Left = 0.3125!
        Me.rtToolTip.Name = "rtToolTip"
        Me.rtToolTip.RTF = resources.GetString("rtToolTip.RTF")
        Me.rtToolTip.Top = 0.1875!
        Me.rtToolTip.Width = 3.31!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.ColumnGroupKeepTogether = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.DataField = "GroupHeader1"
        Me.GroupHeader1.Height = 0.3125!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.1875!
        Me.txtHeader1.Left = 0.0625!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 9.75pt; font-weight: bold; ddo-char-set: 0"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0625!
        Me.txtHeader1.Width = 3.5!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.ColumnGroupKeepTogether = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.DataField = "GroupHeader2"
        Me.GroupHeader2.Height = 0.1984167!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0.125!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "background-color: Gainsboro; color: Black; font-size: 6.75pt; font-weight: norma" &
    "l; ddo-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 3.5!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.01041667!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        Me.ReportHeader1.Visible = False
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 3.53125!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptTrafficHotSheet
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.458333!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f" &
            "ont-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Friend WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Friend WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents box As GrapeCity.ActiveReports.SectionReportModel.Shape
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Friend WithEvents rtToolTip As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
End Class
