Namespace Reports.StandardReports
Partial Class rptPOProjectList
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents ProjectHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents ProjectFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtVendor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private Field51 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPONumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectBillableCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalBillableCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label42 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPOProjectList))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Field51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPONumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalBillableCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label42 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ProjectHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectBillableCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPONumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalBillableCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectBillableCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.Field10, Me.txtVendor, Me.Field19, Me.Field20, Me.Field26, Me.Project, Me.Field33, Me.Line3, Me.Field51, Me.Field52, Me.txtPONumber, Me.TextBox2})
        Me.Detail.Height = 0.40625!
        Me.Detail.Name = "Detail"
        '
        'txtSubject
        '
        Me.txtSubject.CanGrow = False
        Me.txtSubject.DataField = "ShortDescription"
        Me.txtSubject.Height = 0.15625!
        Me.txtSubject.Left = 0.0!
        Me.txtSubject.MultiLine = False
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtSubject.Tag = "detail"
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.03125!
        Me.txtSubject.Width = 8.5625!
        '
        'Field10
        '
        Me.Field10.DataField = "UnitDescription"
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 6.59375!
        Me.Field10.Name = "Field10"
        Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
        Me.Field10.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field10.Tag = "detail"
        Me.Field10.Text = Nothing
        Me.Field10.Top = 0.1875!
        Me.Field10.Width = 0.59375!
        '
        'txtVendor
        '
        Me.txtVendor.Height = 0.15625!
        Me.txtVendor.Left = 0.0!
        Me.txtVendor.Name = "txtVendor"
        Me.txtVendor.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtVendor.Tag = "detail"
        Me.txtVendor.Text = Nothing
        Me.txtVendor.Top = 0.1875!
        Me.txtVendor.Width = 2.75!
        '
        'Field19
        '
        Me.Field19.DataField = "UnitCost"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 5.8125!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field19.Tag = "detail"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.1875!
        Me.Field19.Width = 0.78125!
        '
        'Field20
        '
        Me.Field20.DataField = "Quantity"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 5.0!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.1875!
        Me.Field20.Width = 0.8125!
        '
        'Field26
        '
        Me.Field26.DataField = "LineNumber"
        Me.Field26.Height = 0.15625!
        Me.Field26.Left = 3.6875!
        Me.Field26.Name = "Field26"
        Me.Field26.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field26.Tag = "detail"
        Me.Field26.Text = Nothing
        Me.Field26.Top = 0.1875!
        Me.Field26.Width = 0.5!
        '
        'Project
        '
        Me.Project.DataField = "OpenAmount"
        Me.Project.Height = 0.15625!
        Me.Project.Left = 9.42!
        Me.Project.Name = "Project"
        Me.Project.OutputFormat = resources.GetString("Project.OutputFormat")
        Me.Project.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Project.Tag = "detail"
        Me.Project.Text = Nothing
        Me.Project.Top = 0.187!
        Me.Project.Width = 0.875!
        '
        'Field33
        '
        Me.Field33.DataField = "TaskID"
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 4.1875!
        Me.Field33.Name = "Field33"
        Me.Field33.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field33.Tag = "detail"
        Me.Field33.Text = Nothing
        Me.Field33.Top = 0.1875!
        Me.Field33.Width = 0.8125!
        '
        'Line3
        '
        Me.Line3.Height = 0.00999999!
        Me.Line3.Left = 0.0!
        Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.356!
        Me.Line3.Width = 10.295!
        Me.Line3.X1 = 0.0!
        Me.Line3.X2 = 10.295!
        Me.Line3.Y1 = 0.356!
        Me.Line3.Y2 = 0.366!
        '
        'Field51
        '
        Me.Field51.DataField = "BillableCost"
        Me.Field51.Height = 0.15625!
        Me.Field51.Left = 8.09375!
        Me.Field51.Name = "Field51"
        Me.Field51.OutputFormat = resources.GetString("Field51.OutputFormat")
        Me.Field51.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field51.Tag = "detail"
        Me.Field51.Text = Nothing
        Me.Field51.Top = 0.1875!
        Me.Field51.Width = 0.90625!
        '
        'Field52
        '
        Me.Field52.DataField = "TotalCost"
        Me.Field52.Height = 0.15625!
        Me.Field52.Left = 7.1875!
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field52.Tag = "detail"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.1875!
        Me.Field52.Width = 0.90625!
        '
        'txtPONumber
        '
        Me.txtPONumber.Height = 0.15625!
        Me.txtPONumber.Left = 2.75!
        Me.txtPONumber.Name = "txtPONumber"
        Me.txtPONumber.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtPONumber.Tag = "detail"
        Me.txtPONumber.Text = Nothing
        Me.txtPONumber.Top = 0.1875!
        Me.txtPONumber.Width = 0.9375!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "LinePCurrencyID"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 9.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox2.Tag = "detail"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.19!
        Me.TextBox2.Width = 0.4200001!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.txtTotalBillableCost, Me.TextBox3, Me.Label42})
        Me.ReportFooter.Height = 0.2388889!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.DataField = "OpenAmount"
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 9.410001!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.031!
        Me.TextBox1.Width = 0.875!
        '
        'txtTotalBillableCost
        '
        Me.txtTotalBillableCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtTotalBillableCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalBillableCost.DataField = "BillableCost"
        Me.txtTotalBillableCost.Height = 0.15625!
        Me.txtTotalBillableCost.Left = 8.09375!
        Me.txtTotalBillableCost.Name = "txtTotalBillableCost"
        Me.txtTotalBillableCost.OutputFormat = resources.GetString("txtTotalBillableCost.OutputFormat")
        Me.txtTotalBillableCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalBillableCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalBillableCost.Text = Nothing
        Me.txtTotalBillableCost.Top = 0.03125!
        Me.txtTotalBillableCost.Width = 0.90625!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.DataField = "TotalCost"
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 7.1875!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.03125!
        Me.TextBox3.Width = 0.90625!
        '
        'Label42
        '
        Me.Label42.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Height = 0.15625!
        Me.Label42.HyperLink = Nothing
        Me.Label42.Left = 6.21875!
        Me.Label42.Name = "Label42"
        Me.Label42.Style = "background-color: rgb(255,255,255); font-size: 8pt; text-align: right; ddo-char-s" &
    "et: 1"
        Me.Label42.Text = "Grand Totals:"
        Me.Label42.Top = 0.03125!
        Me.Label42.Width = 0.9375!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field36, Me.Field37, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.Field42, Me.Field43, Me.Field44, Me.Field56})
        Me.PageHeader.Height = 0.2395833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field36
        '
        Me.Field36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Height = 0.15625!
        Me.Field36.Left = 3.6875!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field36.Tag = "header"
        Me.Field36.Text = "Line"
        Me.Field36.Top = 0.0625!
        Me.Field36.Width = 0.5!
        '
        'Field37
        '
        Me.Field37.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Height = 0.15625!
        Me.Field37.Left = 9.43!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field37.Tag = "header"
        Me.Field37.Text = "Open Amount"
        Me.Field37.Top = 0.063!
        Me.Field37.Width = 0.875!
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 0.0!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field38.Tag = "header"
        Me.Field38.Text = "Vendor"
        Me.Field38.Top = 0.0625!
        Me.Field38.Width = 2.75!
        '
        'Field39
        '
        Me.Field39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 4.1875!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field39.Tag = "header"
        Me.Field39.Text = "Task ID"
        Me.Field39.Top = 0.0625!
        Me.Field39.Width = 0.8125!
        '
        'Field40
        '
        Me.Field40.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Height = 0.15625!
        Me.Field40.Left = 5.0!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field40.Tag = "header"
        Me.Field40.Text = "Quantity"
        Me.Field40.Top = 0.0625!
        Me.Field40.Width = 0.8125!
        '
        'Field41
        '
        Me.Field41.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Height = 0.15625!
        Me.Field41.Left = 5.8125!
        Me.Field41.Name = "Field41"
        Me.Field41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field41.Tag = "header"
        Me.Field41.Text = "Unit Cost"
        Me.Field41.Top = 0.0625!
        Me.Field41.Width = 0.8125005!
        '
        'Field42
        '
        Me.Field42.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.Height = 0.15625!
        Me.Field42.Left = 6.625!
        Me.Field42.Name = "Field42"
        Me.Field42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field42.Tag = "header"
        Me.Field42.Text = "UOM"
        Me.Field42.Top = 0.0625!
        Me.Field42.Width = 0.59375!
        '
        'Field43
        '
        Me.Field43.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.Height = 0.15625!
        Me.Field43.Left = 7.219!
        Me.Field43.Name = "Field43"
        Me.Field43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field43.Tag = "header"
        Me.Field43.Text = "Net Cost"
        Me.Field43.Top = 0.063!
        Me.Field43.Width = 0.90625!
        '
        'Field44
        '
        Me.Field44.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Height = 0.15625!
        Me.Field44.Left = 8.125!
        Me.Field44.Name = "Field44"
        Me.Field44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field44.Tag = "header"
        Me.Field44.Text = "Gross Amount"
        Me.Field44.Top = 0.0625!
        Me.Field44.Width = 1.305!
        '
        'Field56
        '
        Me.Field56.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field56.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Height = 0.15625!
        Me.Field56.Left = 2.75!
        Me.Field56.Name = "Field56"
        Me.Field56.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field56.Tag = "header"
        Me.Field56.Text = "PO Number"
        Me.Field56.Top = 0.0625!
        Me.Field56.Width = 0.9375!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ProjectHeader
        '
        Me.ProjectHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ProjectHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName})
        Me.ProjectHeader.DataField = "ProjectNumber"
        Me.ProjectHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.ProjectHeader.Height = 0.1451389!
        Me.ProjectHeader.Name = "ProjectHeader"
        Me.ProjectHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtProjectName
        '
        Me.txtProjectName.Height = 0.15625!
        Me.txtProjectName.Left = 0.0!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "font-size: 8pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.0!
        Me.txtProjectName.Width = 6.8125!
        '
        'ProjectFooter
        '
        Me.ProjectFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field53, Me.txtProjectBillableCost, Me.Field55, Me.Label41})
        Me.ProjectFooter.Height = 0.2076389!
        Me.ProjectFooter.Name = "ProjectFooter"
        '
        'Field53
        '
        Me.Field53.DataField = "OpenAmount"
        Me.Field53.Height = 0.15625!
        Me.Field53.Left = 9.43!
        Me.Field53.Name = "Field53"
        Me.Field53.OutputFormat = resources.GetString("Field53.OutputFormat")
        Me.Field53.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field53.SummaryGroup = "ProjectHeader"
        Me.Field53.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field53.Text = Nothing
        Me.Field53.Top = 0.031!
        Me.Field53.Width = 0.875!
        '
        'txtProjectBillableCost
        '
        Me.txtProjectBillableCost.DataField = "BillableCost"
        Me.txtProjectBillableCost.Height = 0.15625!
        Me.txtProjectBillableCost.Left = 8.09375!
        Me.txtProjectBillableCost.Name = "txtProjectBillableCost"
        Me.txtProjectBillableCost.OutputFormat = resources.GetString("txtProjectBillableCost.OutputFormat")
        Me.txtProjectBillableCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtProjectBillableCost.SummaryGroup = "ProjectHeader"
        Me.txtProjectBillableCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtProjectBillableCost.Text = Nothing
        Me.txtProjectBillableCost.Top = 0.03125!
        Me.txtProjectBillableCost.Width = 0.90625!
        '
        'Field55
        '
        Me.Field55.DataField = "TotalCost"
        Me.Field55.Height = 0.15625!
        Me.Field55.Left = 7.1875!
        Me.Field55.Name = "Field55"
        Me.Field55.OutputFormat = resources.GetString("Field55.OutputFormat")
        Me.Field55.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field55.SummaryGroup = "ProjectHeader"
        Me.Field55.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field55.Text = Nothing
        Me.Field55.Top = 0.03125!
        Me.Field55.Width = 0.90625!
        '
        'Label41
        '
        Me.Label41.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Height = 0.15625!
        Me.Label41.HyperLink = Nothing
        Me.Label41.Left = 6.21875!
        Me.Label41.Name = "Label41"
        Me.Label41.Style = "background-color: rgb(255,255,255); font-size: 8pt; text-align: right; ddo-char-s" &
    "et: 1"
        Me.Label41.Text = "Totals:"
        Me.Label41.Top = 0.03125!
        Me.Label41.Width = 0.9375!
        '
        'rptPOProjectList
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.375!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.ProjectHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.ProjectFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPONumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalBillableCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectBillableCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
