Namespace Reports.StandardReports
Partial Class rptBillingWorksheetFF

  'NOTE: The following procedure is required by the ActiveReports Designer
  'It can be modified using the ActiveReports Designer.
  'Do not modify it using the code editor.
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
  Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
  Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
  Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtInvoiceBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtBillAs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtFFTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private srTaskService As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
  Private srItem As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetFF))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.srTaskService = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.srItem = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
    Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtInvoiceBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtBillAs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtFFTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtInvoiceBy, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBillAs, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtFFTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.ColumnSpacing = 0.0!
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srTaskService, Me.srItem})
    Me.Detail.Height = 0.1666667!
    Me.Detail.Name = "Detail"
    '
    'srTaskService
    '
    Me.srTaskService.Border.BottomColor = System.Drawing.Color.Black
    Me.srTaskService.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srTaskService.Border.LeftColor = System.Drawing.Color.Black
    Me.srTaskService.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srTaskService.Border.RightColor = System.Drawing.Color.Black
    Me.srTaskService.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srTaskService.Border.TopColor = System.Drawing.Color.Black
    Me.srTaskService.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srTaskService.CloseBorder = False
    Me.srTaskService.Height = 0.0625!
    Me.srTaskService.Left = 0!
    Me.srTaskService.Name = "srTaskService"
    Me.srTaskService.Report = Nothing
    Me.srTaskService.Top = 0!
    Me.srTaskService.Width = 9.885417!
    '
    'srItem
    '
    Me.srItem.Border.BottomColor = System.Drawing.Color.Black
    Me.srItem.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srItem.Border.LeftColor = System.Drawing.Color.Black
    Me.srItem.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srItem.Border.RightColor = System.Drawing.Color.Black
    Me.srItem.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srItem.Border.TopColor = System.Drawing.Color.Black
    Me.srItem.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srItem.CloseBorder = False
    Me.srItem.Height = 0.07291666!
    Me.srItem.Left = 0!
    Me.srItem.Name = "srItem"
    Me.srItem.Report = Nothing
    Me.srItem.Top = 0.1041667!
    Me.srItem.Width = 9.875!
    '
    'ReportHeader
    '
    Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.txtEstimate, Me.txtInvoiceBy, Me.txtBillAs, Me.Label4, Me.txtFFTotal})
    Me.ReportHeader.Height = 0.6444445!
    Me.ReportHeader.Name = "ReportHeader"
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
    Me.Label1.Height = 0.156!
    Me.Label1.HyperLink = Nothing
    Me.Label1.Left = 0.2395833!
    Me.Label1.Name = "Label1"
    Me.Label1.Style = "ddo-char-set: 0; font-weight: bold; font-size: 8.25pt; "
    Me.Label1.Text = "Estimate"
    Me.Label1.Top = 0!
    Me.Label1.Width = 1.0!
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
    Me.Label2.Height = 0.156!
    Me.Label2.HyperLink = Nothing
    Me.Label2.Left = 0.2395833!
    Me.Label2.Name = "Label2"
    Me.Label2.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.Label2.Text = "Invoice By"
    Me.Label2.Top = 0.156!
    Me.Label2.Width = 1.0!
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
    Me.Label3.Height = 0.156!
    Me.Label3.HyperLink = Nothing
    Me.Label3.Left = 0.2395833!
    Me.Label3.Name = "Label3"
    Me.Label3.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.Label3.Text = "Bill As"
    Me.Label3.Top = 0.312!
    Me.Label3.Width = 1.0!
    '
    'txtEstimate
    '
    Me.txtEstimate.Border.BottomColor = System.Drawing.Color.Black
    Me.txtEstimate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtEstimate.Border.LeftColor = System.Drawing.Color.Black
    Me.txtEstimate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtEstimate.Border.RightColor = System.Drawing.Color.Black
    Me.txtEstimate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtEstimate.Border.TopColor = System.Drawing.Color.Black
    Me.txtEstimate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtEstimate.Height = 0.156!
    Me.txtEstimate.Left = 1.302083!
    Me.txtEstimate.Name = "txtEstimate"
    Me.txtEstimate.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.txtEstimate.Text = Nothing
    Me.txtEstimate.Top = 0!
    Me.txtEstimate.Width = 8.53125!
    '
    'txtInvoiceBy
    '
    Me.txtInvoiceBy.Border.BottomColor = System.Drawing.Color.Black
    Me.txtInvoiceBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtInvoiceBy.Border.LeftColor = System.Drawing.Color.Black
    Me.txtInvoiceBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtInvoiceBy.Border.RightColor = System.Drawing.Color.Black
    Me.txtInvoiceBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtInvoiceBy.Border.TopColor = System.Drawing.Color.Black
    Me.txtInvoiceBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtInvoiceBy.Height = 0.156!
    Me.txtInvoiceBy.Left = 1.302083!
    Me.txtInvoiceBy.Name = "txtInvoiceBy"
    Me.txtInvoiceBy.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.txtInvoiceBy.Text = Nothing
    Me.txtInvoiceBy.Top = 0.156!
    Me.txtInvoiceBy.Width = 8.53125!
    '
    'txtBillAs
    '
    Me.txtBillAs.Border.BottomColor = System.Drawing.Color.Black
    Me.txtBillAs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtBillAs.Border.LeftColor = System.Drawing.Color.Black
    Me.txtBillAs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtBillAs.Border.RightColor = System.Drawing.Color.Black
    Me.txtBillAs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtBillAs.Border.TopColor = System.Drawing.Color.Black
    Me.txtBillAs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtBillAs.Height = 0.156!
    Me.txtBillAs.Left = 1.302083!
    Me.txtBillAs.Name = "txtBillAs"
    Me.txtBillAs.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.txtBillAs.Text = Nothing
    Me.txtBillAs.Top = 0.312!
    Me.txtBillAs.Width = 8.53125!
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
    Me.Label4.Height = 0.156!
    Me.Label4.HyperLink = Nothing
    Me.Label4.Left = 0.2395833!
    Me.Label4.Name = "Label4"
    Me.Label4.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.Label4.Text = "Total To Bill"
    Me.Label4.Top = 0.468!
    Me.Label4.Width = 1.0!
    '
    'txtFFTotal
    '
    Me.txtFFTotal.Border.BottomColor = System.Drawing.Color.Black
    Me.txtFFTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtFFTotal.Border.LeftColor = System.Drawing.Color.Black
    Me.txtFFTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtFFTotal.Border.RightColor = System.Drawing.Color.Black
    Me.txtFFTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtFFTotal.Border.TopColor = System.Drawing.Color.Black
    Me.txtFFTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtFFTotal.Height = 0.156!
    Me.txtFFTotal.Left = 1.302083!
    Me.txtFFTotal.Name = "txtFFTotal"
    Me.txtFFTotal.Style = "font-weight: bold; font-size: 8.25pt; "
    Me.txtFFTotal.Text = Nothing
    Me.txtFFTotal.Top = 0.468!
    Me.txtFFTotal.Width = 8.541667!
    '
    'ReportFooter
    '
    Me.ReportFooter.Height = 0.0!
    Me.ReportFooter.Name = "ReportFooter"
    '
    'rptBillingWorksheetFF
    '
    Me.MasterReport = False
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 9.979167!
    Me.Sections.Add(Me.ReportHeader)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtInvoiceBy, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBillAs, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtFFTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

End Class
End Namespace
