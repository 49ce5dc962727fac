Namespace Reports.StandardReports
Partial Class rptEstimateTasks
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "ActiveReport Designer generated code"

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private lblHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblRate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuantityText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private SubReport2 As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimateTasks))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuantityText = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.SubReport2 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTaskDesc = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuantityText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtAmount, Me.txtQuantityText, Me.SubReport1, Me.SubReport2, Me.txtRate, Me.txtHours, Me.txtTaskDesc})
        Me.Detail.Height = 0.825!
        Me.Detail.Name = "Detail"
        '
        'txtTaskTitle
        '
        Me.txtTaskTitle.CanShrink = True
        Me.txtTaskTitle.DataField = "TaskName"
        Me.txtTaskTitle.Height = 0.203125!
        Me.txtTaskTitle.Left = 0.0!
        Me.txtTaskTitle.Name = "txtTaskTitle"
        Me.txtTaskTitle.Text = Nothing
        Me.txtTaskTitle.Top = 0.0625!
        Me.txtTaskTitle.Width = 4.625!
        '
        'txtAmount
        '
        Me.txtAmount.CanShrink = True
        Me.txtAmount.Height = 0.203125!
        Me.txtAmount.Left = 6.375!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right"
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.0625!
        Me.txtAmount.Width = 0.984375!
        '
        'txtQuantityText
        '
        Me.txtQuantityText.CanShrink = True
        Me.txtQuantityText.Height = 0.07!
        Me.txtQuantityText.Left = 0.0!
        Me.txtQuantityText.Name = "txtQuantityText"
        Me.txtQuantityText.Text = Nothing
        Me.txtQuantityText.Top = 0.5420001!
        Me.txtQuantityText.Width = 6.09375!
        '
        'SubReport1
        '
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.05729174!
        Me.SubReport1.Left = 0.0!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.Top = 0.6420001!
        Me.SubReport1.Width = 7.390625!
        '
        'SubReport2
        '
        Me.SubReport2.CloseBorder = False
        Me.SubReport2.Height = 0.05729157!
        Me.SubReport2.Left = 0.0!
        Me.SubReport2.Name = "SubReport2"
        Me.SubReport2.Report = Nothing
        Me.SubReport2.Top = 0.7390001!
        Me.SubReport2.Width = 7.390625!
        '
        'txtRate
        '
        Me.txtRate.CanShrink = True
        Me.txtRate.Height = 0.203125!
        Me.txtRate.Left = 5.5!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right"
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 0.0625!
        Me.txtRate.Width = 0.84375!
        '
        'txtHours
        '
        Me.txtHours.CanShrink = True
        Me.txtHours.Height = 0.203125!
        Me.txtHours.Left = 4.625!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right"
        Me.txtHours.Text = Nothing
        Me.txtHours.Top = 0.0625!
        Me.txtHours.Width = 0.84375!
        '
        'txtTaskDesc
        '
        Me.txtTaskDesc.AutoReplaceFields = True
        Me.txtTaskDesc.CanShrink = True
        Me.txtTaskDesc.DataField = "Description"
        Me.txtTaskDesc.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.txtTaskDesc.Height = 0.236!
        Me.txtTaskDesc.Left = 0.0!
        Me.txtTaskDesc.Name = "txtTaskDesc"
        Me.txtTaskDesc.RTF = resources.GetString("txtTaskDesc.RTF")
        Me.txtTaskDesc.Top = 0.266!
        Me.txtTaskDesc.Width = 4.625!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHours, Me.lblRate, Me.lblTotal})
        Me.GroupHeader1.Height = 0.2076389!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblHours
        '
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.ClassName = "TrackingSubject"
        Me.lblHours.Height = 0.1875!
        Me.lblHours.HyperLink = Nothing
        Me.lblHours.Left = 4.625!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center"
        Me.lblHours.Text = "Hours"
        Me.lblHours.Top = 0.0!
        Me.lblHours.Width = 0.84375!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.ClassName = "TrackingSubject"
        Me.lblRate.Height = 0.1875!
        Me.lblRate.HyperLink = Nothing
        Me.lblRate.Left = 5.510417!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center"
        Me.lblRate.Text = "Rate"
        Me.lblRate.Top = 0.0!
        Me.lblRate.Width = 0.84375!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.ClassName = "TrackingSubject"
        Me.lblTotal.Height = 0.1875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 6.390625!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center"
        Me.lblTotal.Text = "Total"
        Me.lblTotal.Top = 0.0!
        Me.lblTotal.Width = 0.984375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptEstimateTasks
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.510417!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" &
            " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" &
            "; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuantityText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region
    Friend WithEvents txtTaskDesc As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
End Class
End Namespace
