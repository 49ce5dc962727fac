Namespace Reports.StandardReports
Partial Class rptEstimateDetailsActualized
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public miHeaderBorderStyle As Short = 3

#Region "ActiveReports Designer generated code"

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

    Dim txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Dim txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
      Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimateDetailsActualized))
      Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
      Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
      Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
      Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
      '
      'Detail
      '
      Me.Detail.CanShrink = True
      Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtEstExpenses, Me.TextBox1, Me.TextBox2})
      Me.Detail.Height = 0.2395834!
      Me.Detail.KeepTogether = True
      Me.Detail.Name = "Detail"
      '
      'txtTaskTitle
      '
      Me.txtTaskTitle.ClassName = "DetailBody"
      Me.txtTaskTitle.DataField = "Description1"
      Me.txtTaskTitle.Height = 0.1875!
      Me.txtTaskTitle.Left = 0.2552083!
      Me.txtTaskTitle.Name = "txtTaskTitle"
      Me.txtTaskTitle.Top = 0!
      Me.txtTaskTitle.Width = 0.9427918!
      '
      'txtEstExpenses
      '
      Me.txtEstExpenses.ClassName = "DetailBody"
      Me.txtEstExpenses.DataField = "BillableCost"
      Me.txtEstExpenses.Height = 0.1875!
      Me.txtEstExpenses.Left = 3.25!
      Me.txtEstExpenses.Name = "txtEstExpenses"
      Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
      Me.txtEstExpenses.Style = "text-align: right"
      Me.txtEstExpenses.Top = 0!
      Me.txtEstExpenses.Width = 0.869375!
      '
      'ReportHeader
      '
      Me.ReportHeader.CanShrink = True
      Me.ReportHeader.Height = 0!
      Me.ReportHeader.Name = "ReportHeader"
      '
      'ReportFooter
      '
      Me.ReportFooter.Height = 0.01041669!
      Me.ReportFooter.Name = "ReportFooter"
      Me.ReportFooter.PrintAtBottom = True
      '
      'TextBox1
      '
      Me.TextBox1.ClassName = "DetailBody"
      Me.TextBox1.DataField = "VendorName"
      Me.TextBox1.Height = 0.1875!
      Me.TextBox1.Left = 1.198!
      Me.TextBox1.Name = "TextBox1"
      Me.TextBox1.Top = 0!
      Me.TextBox1.Width = 1.026!
      '
      'TextBox2
      '
      Me.TextBox2.ClassName = "DetailBody"
      Me.TextBox2.DataField = "Description2"
      Me.TextBox2.Height = 0.1875!
      Me.TextBox2.Left = 2.224!
      Me.TextBox2.Name = "TextBox2"
      Me.TextBox2.Top = 0!
      Me.TextBox2.Width = 1.026!
      '
      'rptEstimateDetailsActualized
      '
      Me.MasterReport = False
      OleDBDataSource1.ConnectionString = ""
      OleDBDataSource1.SQL = ""
      Me.DataSource = OleDBDataSource1
      Me.PageSettings.PaperHeight = 11.0!
      Me.PageSettings.PaperWidth = 8.5!
      Me.PrintWidth = 7.510417!
      Me.Sections.Add(Me.ReportHeader)
      Me.Sections.Add(Me.Detail)
      Me.Sections.Add(Me.ReportFooter)
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" & _
              "ld; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" & _
              ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" & _
              "ld; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummarySubject", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDescription", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingSubject", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingDescription", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailHeader", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailBody", "Normal"))
      CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region
  End Class
End Namespace
