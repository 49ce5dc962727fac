Namespace Reports.StandardReports
Partial Class rptPOList
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private htPCurrencyID As New Hashtable()
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents VendorHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents VoucherHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents VoucherFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents VendorFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Sub InitializeComponent()
		Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPOList))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.Field51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.VendorHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.VendorFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.VoucherHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label36 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label38 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Field48 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtDueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblDueDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.VoucherFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtBillableCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field51, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field42, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field44, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label36, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label38, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field48, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtBillableCost, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.ColumnSpacing = 0!
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.Field10, Me.TaskID, Me.Field19, Me.Field20, Me.Field26, Me.Project, Me.Field33, Me.Line3, Me.Field51, Me.Field52, Me.TextBox1})
		Me.Detail.Height = 0.3958333!
		Me.Detail.Name = "Detail"
		'
		'txtSubject
		'
		Me.txtSubject.CanGrow = False
		Me.txtSubject.DataField = "ShortDescription"
		Me.txtSubject.Height = 0.15625!
		Me.txtSubject.Left = 0!
		Me.txtSubject.MultiLine = False
		Me.txtSubject.Name = "txtSubject"
		Me.txtSubject.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.txtSubject.Tag = "detail"
		Me.txtSubject.Text = Nothing
		Me.txtSubject.Top = 0.03125!
		Me.txtSubject.Width = 7.46875!
		'
		'Field10
		'
		Me.Field10.DataField = "UnitDescription"
		Me.Field10.Height = 0.15625!
		Me.Field10.Left = 4.21875!
		Me.Field10.Name = "Field10"
		Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
		Me.Field10.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
		Me.Field10.Tag = "detail"
		Me.Field10.Text = Nothing
		Me.Field10.Top = 0.1875!
		Me.Field10.Width = 0.59375!
		'
		'TaskID
		'
		Me.TaskID.DataField = "ProjectNumber"
		Me.TaskID.Height = 0.15625!
		Me.TaskID.Left = 0.5!
		Me.TaskID.Name = "TaskID"
		Me.TaskID.OutputFormat = resources.GetString("TaskID.OutputFormat")
		Me.TaskID.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
		Me.TaskID.Tag = "detail"
		Me.TaskID.Text = Nothing
		Me.TaskID.Top = 0.1875!
		Me.TaskID.Width = 1.3125!
		'
		'Field19
		'
		Me.Field19.DataField = "UnitCost"
		Me.Field19.Height = 0.15625!
		Me.Field19.Left = 3.4375!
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
		Me.Field20.Left = 2.625!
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
		Me.Field26.Left = 0!
		Me.Field26.Name = "Field26"
		Me.Field26.OutputFormat = resources.GetString("Field26.OutputFormat")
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
		Me.Project.Left = 7.075!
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
		Me.Field33.Left = 1.8125!
		Me.Field33.Name = "Field33"
		Me.Field33.OutputFormat = resources.GetString("Field33.OutputFormat")
		Me.Field33.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
		Me.Field33.Tag = "detail"
		Me.Field33.Text = Nothing
		Me.Field33.Top = 0.1875!
		Me.Field33.Width = 0.8125!
		'
		'Line3
		'
		Me.Line3.Height = 0!
		Me.Line3.Left = 0.031!
		Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.Line3.LineWeight = 1.0!
		Me.Line3.Name = "Line3"
		Me.Line3.Top = 0.343!
		Me.Line3.Width = 7.96875!
		Me.Line3.X1 = 0.031!
		Me.Line3.X2 = 7.99975!
		Me.Line3.Y1 = 0.343!
		Me.Line3.Y2 = 0.343!
		'
		'Field51
		'
		Me.Field51.DataField = "BillableCost"
		Me.Field51.Height = 0.15625!
		Me.Field51.Left = 5.71875!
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
		Me.Field52.Left = 4.8125!
		Me.Field52.Name = "Field52"
		Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
		Me.Field52.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
		Me.Field52.Tag = "detail"
		Me.Field52.Text = Nothing
		Me.Field52.Top = 0.1875!
		Me.Field52.Width = 0.90625!
		'
		'TextBox1
		'
		Me.TextBox1.DataField = "LinePCurrencyID"
		Me.TextBox1.Height = 0.15625!
		Me.TextBox1.Left = 6.615!
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
		Me.TextBox1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
		Me.TextBox1.Tag = "detail"
		Me.TextBox1.Text = Nothing
		Me.TextBox1.Top = 0.187!
		Me.TextBox1.Width = 0.4499998!
		'
		'ReportHeader
		'
		Me.ReportHeader.CanShrink = True
		Me.ReportHeader.Height = 0!
		Me.ReportHeader.Name = "ReportHeader"
		'
		'ReportFooter
		'
		Me.ReportFooter.Height = 0!
		Me.ReportFooter.KeepTogether = True
		Me.ReportFooter.Name = "ReportFooter"
		'
		'PageHeader
		'
		Me.PageHeader.CanShrink = True
		Me.PageHeader.Height = 0!
		Me.PageHeader.Name = "PageHeader"
		'
		'PageFooter
		'
		Me.PageFooter.Height = 0!
		Me.PageFooter.Name = "PageFooter"
		'
		'VendorHeader
		'
		Me.VendorHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.VendorHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtVendorName})
		Me.VendorHeader.DataField = "VendorID"
		Me.VendorHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
		Me.VendorHeader.Height = 0.1451389!
		Me.VendorHeader.Name = "VendorHeader"
		Me.VendorHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
		'
		'txtVendorName
		'
		Me.txtVendorName.Height = 0.15625!
		Me.txtVendorName.Left = 0!
		Me.txtVendorName.Name = "txtVendorName"
		Me.txtVendorName.Style = "font-size: 8pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
		Me.txtVendorName.Text = Nothing
		Me.txtVendorName.Top = 0!
		Me.txtVendorName.Width = 6.8125!
		'
		'VendorFooter
		'
		Me.VendorFooter.Height = 0!
		Me.VendorFooter.Name = "VendorFooter"
		'
		'VoucherHeader
		'
		Me.VoucherHeader.CanShrink = True
		Me.VoucherHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label25, Me.Field22, Me.Field32, Me.Field36, Me.Field37, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.Field42, Me.Field43, Me.Field44, Me.Label36, Me.Label38, Me.Field48, Me.txtDueDate, Me.lblDueDate})
		Me.VoucherHeader.DataField = "PurchaseOrderKey"
		Me.VoucherHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
		Me.VoucherHeader.Height = 0.59375!
		Me.VoucherHeader.KeepTogether = True
		Me.VoucherHeader.Name = "VoucherHeader"
		Me.VoucherHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
		'
		'Label25
		'
		Me.Label25.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label25.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label25.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label25.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label25.Height = 0.15625!
		Me.Label25.HyperLink = Nothing
		Me.Label25.Left = 0.0625!
		Me.Label25.Name = "Label25"
		Me.Label25.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-se" &
    "t: 1"
		Me.Label25.Text = "Order Number"
		Me.Label25.Top = 0.03125!
		Me.Label25.Width = 0.96875!
		'
		'Field22
		'
		Me.Field22.DataField = "PurchaseOrderNumber"
		Me.Field22.Height = 0.15625!
		Me.Field22.Left = 1.0625!
		Me.Field22.Name = "Field22"
		Me.Field22.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.Field22.Text = Nothing
		Me.Field22.Top = 0.03125!
		Me.Field22.Width = 2.3125!
		'
		'Field32
		'
		Me.Field32.DataField = "OrderedBy"
		Me.Field32.Height = 0.15625!
		Me.Field32.Left = 1.0625!
		Me.Field32.Name = "Field32"
		Me.Field32.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
		Me.Field32.Text = Nothing
		Me.Field32.Top = 0.21875!
		Me.Field32.Width = 2.65625!
		'
		'Field36
		'
		Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field36.Height = 0.15625!
		Me.Field36.Left = 0!
		Me.Field36.Name = "Field36"
		Me.Field36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field36.Text = "Line"
		Me.Field36.Top = 0.40625!
		Me.Field36.Width = 0.5!
		'
		'Field37
		'
		Me.Field37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field37.Height = 0.15625!
		Me.Field37.Left = 7.065001!
		Me.Field37.Name = "Field37"
		Me.Field37.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field37.Text = "Open Amount"
		Me.Field37.Top = 0.406!
		Me.Field37.Width = 0.875!
		'
		'Field38
		'
		Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field38.Height = 0.15625!
		Me.Field38.Left = 0.5!
		Me.Field38.Name = "Field38"
		Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field38.Text = "Project"
		Me.Field38.Top = 0.40625!
		Me.Field38.Width = 1.3125!
		'
		'Field39
		'
		Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field39.Height = 0.15625!
		Me.Field39.Left = 1.8125!
		Me.Field39.Name = "Field39"
		Me.Field39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field39.Text = "Task ID"
		Me.Field39.Top = 0.40625!
		Me.Field39.Width = 0.8125!
		'
		'Field40
		'
		Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field40.Height = 0.15625!
		Me.Field40.Left = 2.625!
		Me.Field40.Name = "Field40"
		Me.Field40.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field40.Text = "Quantity"
		Me.Field40.Top = 0.40625!
		Me.Field40.Width = 0.8125!
		'
		'Field41
		'
		Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field41.Height = 0.15625!
		Me.Field41.Left = 3.4375!
		Me.Field41.Name = "Field41"
		Me.Field41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field41.Text = "Unit Cost"
		Me.Field41.Top = 0.40625!
		Me.Field41.Width = 0.78125!
		'
		'Field42
		'
		Me.Field42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field42.Height = 0.15625!
		Me.Field42.Left = 4.21875!
		Me.Field42.Name = "Field42"
		Me.Field42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field42.Text = "UOM"
		Me.Field42.Top = 0.40625!
		Me.Field42.Width = 0.59375!
		'
		'Field43
		'
		Me.Field43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field43.Height = 0.15625!
		Me.Field43.Left = 4.8125!
		Me.Field43.Name = "Field43"
		Me.Field43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field43.Text = "Net Cost"
		Me.Field43.Top = 0.40625!
		Me.Field43.Width = 0.90625!
		'
		'Field44
		'
		Me.Field44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field44.Height = 0.15625!
		Me.Field44.Left = 5.71875!
		Me.Field44.Name = "Field44"
		Me.Field44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
		Me.Field44.Text = "Gross Amount"
		Me.Field44.Top = 0.40625!
		Me.Field44.Width = 1.346251!
		'
		'Label36
		'
		Me.Label36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label36.Height = 0.15625!
		Me.Label36.HyperLink = Nothing
		Me.Label36.Left = 0.0625!
		Me.Label36.Name = "Label36"
		Me.Label36.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-se" &
    "t: 1"
		Me.Label36.Text = "Ordered By"
		Me.Label36.Top = 0.21875!
		Me.Label36.Width = 0.9375!
		'
		'Label38
		'
		Me.Label38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Label38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Label38.Height = 0.15625!
		Me.Label38.HyperLink = Nothing
		Me.Label38.Left = 3.875!
		Me.Label38.Name = "Label38"
		Me.Label38.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-se" &
    "t: 1"
		Me.Label38.Text = "Order Date"
		Me.Label38.Top = 0.03125!
		Me.Label38.Width = 0.96875!
		'
		'Field48
		'
		Me.Field48.DataField = "PODate"
		Me.Field48.Height = 0.15625!
		Me.Field48.Left = 4.875!
		Me.Field48.Name = "Field48"
		Me.Field48.OutputFormat = resources.GetString("Field48.OutputFormat")
		Me.Field48.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.Field48.Text = Nothing
		Me.Field48.Top = 0.03125!
		Me.Field48.Width = 1.15625!
		'
		'txtDueDate
		'
		Me.txtDueDate.DataField = "DueDate"
		Me.txtDueDate.Height = 0.15625!
		Me.txtDueDate.Left = 4.875!
		Me.txtDueDate.Name = "txtDueDate"
		Me.txtDueDate.OutputFormat = resources.GetString("txtDueDate.OutputFormat")
		Me.txtDueDate.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
		Me.txtDueDate.Text = Nothing
		Me.txtDueDate.Top = 0.21875!
		Me.txtDueDate.Width = 1.15625!
		'
		'lblDueDate
		'
		Me.lblDueDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lblDueDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDueDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lblDueDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDueDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lblDueDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDueDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lblDueDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDueDate.Height = 0.15625!
		Me.lblDueDate.HyperLink = Nothing
		Me.lblDueDate.Left = 3.875!
		Me.lblDueDate.Name = "lblDueDate"
		Me.lblDueDate.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-se" &
    "t: 1"
		Me.lblDueDate.Text = "Due Date"
		Me.lblDueDate.Top = 0.21875!
		Me.lblDueDate.Width = 0.9375!
		'
		'VoucherFooter
		'
		Me.VoucherFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field53, Me.txtBillableCost, Me.Field55, Me.Line4, Me.Label41})
		Me.VoucherFooter.Height = 0.2284722!
		Me.VoucherFooter.KeepTogether = True
		Me.VoucherFooter.Name = "VoucherFooter"
		'
		'Field53
		'
		Me.Field53.DataField = "OpenAmount"
		Me.Field53.Height = 0.15625!
		Me.Field53.Left = 7.055!
		Me.Field53.Name = "Field53"
		Me.Field53.OutputFormat = resources.GetString("Field53.OutputFormat")
		Me.Field53.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
		Me.Field53.SummaryGroup = "VoucherHeader"
		Me.Field53.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.Field53.Text = Nothing
		Me.Field53.Top = 0.031!
		Me.Field53.Width = 0.875!
		'
		'txtBillableCost
		'
		Me.txtBillableCost.DataField = "BillableCost"
		Me.txtBillableCost.Height = 0.15625!
		Me.txtBillableCost.Left = 5.71875!
		Me.txtBillableCost.Name = "txtBillableCost"
		Me.txtBillableCost.OutputFormat = resources.GetString("txtBillableCost.OutputFormat")
		Me.txtBillableCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
		Me.txtBillableCost.SummaryGroup = "VoucherHeader"
		Me.txtBillableCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtBillableCost.Text = Nothing
		Me.txtBillableCost.Top = 0.03125!
		Me.txtBillableCost.Width = 0.90625!
		'
		'Field55
		'
		Me.Field55.DataField = "TotalCost"
		Me.Field55.Height = 0.15625!
		Me.Field55.Left = 4.8125!
		Me.Field55.Name = "Field55"
		Me.Field55.OutputFormat = resources.GetString("Field55.OutputFormat")
		Me.Field55.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
		Me.Field55.SummaryGroup = "VoucherHeader"
		Me.Field55.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.Field55.Text = Nothing
		Me.Field55.Top = 0.03125!
		Me.Field55.Width = 0.90625!
		'
		'Line4
		'
		Me.Line4.Height = 0.01099999!
		Me.Line4.Left = 0.062!
		Me.Line4.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.Line4.LineWeight = 1.0!
		Me.Line4.Name = "Line4"
		Me.Line4.Top = 0.219!
		Me.Line4.Width = 7.888!
		Me.Line4.X1 = 0.062!
		Me.Line4.X2 = 7.95!
		Me.Line4.Y1 = 0.219!
		Me.Line4.Y2 = 0.23!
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
		Me.Label41.Left = 3.84375!
		Me.Label41.Name = "Label41"
		Me.Label41.Style = "background-color: rgb(255,255,255); font-size: 8pt; text-align: right; ddo-char-se" &
    "t: 1"
		Me.Label41.Text = "Totals:"
		Me.Label41.Top = 0.03125!
		Me.Label41.Width = 0.9375!
		'
		'rptPOList
		'
		Me.MasterReport = False
		OleDBDataSource1.ConnectionString = ""
		OleDBDataSource1.SQL = ""
		Me.DataSource = OleDBDataSource1
		Me.PageSettings.Margins.Bottom = 0.5!
		Me.PageSettings.Margins.Left = 0.5!
		Me.PageSettings.Margins.Right = 0.5!
		Me.PageSettings.Margins.Top = 0.5!
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.989584!
		Me.Sections.Add(Me.ReportHeader)
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.VendorHeader)
		Me.Sections.Add(Me.VoucherHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.VoucherFooter)
		Me.Sections.Add(Me.VendorFooter)
		Me.Sections.Add(Me.PageFooter)
		Me.Sections.Add(Me.ReportFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Norma" &
            "l"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "No" &
            "rmal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Norma" &
            "l"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field51, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field42, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field44, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label36, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label38, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field48, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtBillableCost, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

    Private txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field44 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label36 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label38 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field48 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblDueDate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Field51 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBillableCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

End Class
End Namespace
