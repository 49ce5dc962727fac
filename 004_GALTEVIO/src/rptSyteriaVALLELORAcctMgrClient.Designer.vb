Partial Class rptSyteriaVALLELORAcctMgrClient
	Inherits GrapeCity.ActiveReports.SectionReport

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAmtInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPOExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtSalesComm As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAfterCommVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPaidDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private ClientName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMiscExp As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAfterCommAGIgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtSalesCommgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAGIgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPOExpensegf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAmtInvoicedgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtEstimategf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMiscExpgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Estimategt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAfterCommAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtSalesCommgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPOExpensegt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAmtInvoicedgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMiscExpgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSyteriaVALLELORAcctMgrClient))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesComm = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPaidDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ClientName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMiscExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Estimategt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesCommgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOExpensegt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoicedgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMiscExpgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtAfterCommAGIgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesCommgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAGIgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOExpensegf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoicedgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimategf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMiscExpgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPaidDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientName1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMiscExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Estimategt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOExpensegt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMiscExpgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommAGIgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesCommgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAGIgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOExpensegf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoicedgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimategf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMiscExpgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3, Me.txtAmtInvoiced, Me.txtPOExpense, Me.txtVALLELOR, Me.txtSalesComm, Me.txtAfterCommVALLELOR, Me.txtPaidDate, Me.txtClientName, Me.ClientName1, Me.txtProjectName, Me.txtEstimate, Me.txtMiscExp})
        Me.Detail.Height = 0.21875!
        Me.Detail.Name = "Detail"
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.DataField = "ProjectNumber"
        Me.TextBox3.Height = 0.2!
        Me.TextBox3.Left = 1.6875!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0!
        Me.TextBox3.Width = 0.7!
        '
        'txtAmtInvoiced
        '
        Me.txtAmtInvoiced.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmtInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoiced.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmtInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoiced.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmtInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoiced.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmtInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoiced.DataField = "TotalInvoiced"
        Me.txtAmtInvoiced.Height = 0.2!
        Me.txtAmtInvoiced.Left = 4.4375!
        Me.txtAmtInvoiced.Name = "txtAmtInvoiced"
        Me.txtAmtInvoiced.OutputFormat = resources.GetString("txtAmtInvoiced.OutputFormat")
        Me.txtAmtInvoiced.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoiced.Text = Nothing
        Me.txtAmtInvoiced.Top = 0!
        Me.txtAmtInvoiced.Width = 0.75!
        '
        'txtPOExpense
        '
        Me.txtPOExpense.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPOExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpense.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPOExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpense.Border.RightColor = System.Drawing.Color.Black
        Me.txtPOExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpense.Border.TopColor = System.Drawing.Color.Black
        Me.txtPOExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpense.DataField = "POExpense"
        Me.txtPOExpense.Height = 0.2!
        Me.txtPOExpense.Left = 5.875!
        Me.txtPOExpense.Name = "txtPOExpense"
        Me.txtPOExpense.OutputFormat = resources.GetString("txtPOExpense.OutputFormat")
        Me.txtPOExpense.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPOExpense.Text = Nothing
        Me.txtPOExpense.Top = 0!
        Me.txtPOExpense.Width = 0.813!
        '
        'txtVALLELOR
        '
        Me.txtVALLELOR.Border.BottomColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.LeftColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.RightColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.TopColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Height = 0.2!
        Me.txtVALLELOR.Left = 6.6875!
        Me.txtVALLELOR.Name = "txtVALLELOR"
        Me.txtVALLELOR.OutputFormat = resources.GetString("txtVALLELOR.OutputFormat")
        Me.txtVALLELOR.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtVALLELOR.Text = Nothing
        Me.txtVALLELOR.Top = 0!
        Me.txtVALLELOR.Width = 0.6875!
        '
        'txtSalesComm
        '
        Me.txtSalesComm.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSalesComm.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesComm.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSalesComm.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesComm.Border.RightColor = System.Drawing.Color.Black
        Me.txtSalesComm.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesComm.Border.TopColor = System.Drawing.Color.Black
        Me.txtSalesComm.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesComm.Height = 0.2!
        Me.txtSalesComm.Left = 7.375!
        Me.txtSalesComm.Name = "txtSalesComm"
        Me.txtSalesComm.OutputFormat = resources.GetString("txtSalesComm.OutputFormat")
        Me.txtSalesComm.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesComm.Text = Nothing
        Me.txtSalesComm.Top = 0!
        Me.txtSalesComm.Width = 0.75!
        '
        'txtAfterCommVALLELOR
        '
        Me.txtAfterCommVALLELOR.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAfterCommVALLELOR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommVALLELOR.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAfterCommVALLELOR.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommVALLELOR.Border.RightColor = System.Drawing.Color.Black
        Me.txtAfterCommVALLELOR.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommVALLELOR.Border.TopColor = System.Drawing.Color.Black
        Me.txtAfterCommVALLELOR.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommVALLELOR.Height = 0.2!
        Me.txtAfterCommVALLELOR.Left = 8.125!
        Me.txtAfterCommVALLELOR.Name = "txtAfterCommVALLELOR"
        Me.txtAfterCommVALLELOR.OutputFormat = resources.GetString("txtAfterCommVALLELOR.OutputFormat")
        Me.txtAfterCommVALLELOR.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommVALLELOR.Text = Nothing
        Me.txtAfterCommVALLELOR.Top = 0!
        Me.txtAfterCommVALLELOR.Width = 0.875!
        '
        'txtPaidDate
        '
        Me.txtPaidDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPaidDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaidDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPaidDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaidDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtPaidDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaidDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtPaidDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaidDate.DataField = "LastPaid"
        Me.txtPaidDate.Height = 0.2!
        Me.txtPaidDate.Left = 9.0!
        Me.txtPaidDate.Name = "txtPaidDate"
        Me.txtPaidDate.OutputFormat = resources.GetString("txtPaidDate.OutputFormat")
        Me.txtPaidDate.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPaidDate.Text = Nothing
        Me.txtPaidDate.Top = 0!
        Me.txtPaidDate.Width = 0.875!
        '
        'txtClientName
        '
        Me.txtClientName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClientName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClientName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.RightColor = System.Drawing.Color.Black
        Me.txtClientName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.TopColor = System.Drawing.Color.Black
        Me.txtClientName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.DataField = "ClientName"
        Me.txtClientName.Height = 0.2!
        Me.txtClientName.Left = 0.25!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 0!
        Me.txtClientName.Width = 1.4375!
        '
        'ClientName1
        '
        Me.ClientName1.Border.BottomColor = System.Drawing.Color.Black
        Me.ClientName1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ClientName1.Border.LeftColor = System.Drawing.Color.Black
        Me.ClientName1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ClientName1.Border.RightColor = System.Drawing.Color.Black
        Me.ClientName1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ClientName1.Border.TopColor = System.Drawing.Color.Black
        Me.ClientName1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ClientName1.DataField = "SalesManagerInitials"
        Me.ClientName1.Height = 0.2!
        Me.ClientName1.Left = 0!
        Me.ClientName1.Name = "ClientName1"
        Me.ClientName1.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.ClientName1.Text = Nothing
        Me.ClientName1.Top = 0!
        Me.ClientName1.Width = 0.25!
        '
        'txtProjectName
        '
        Me.txtProjectName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.DataField = "ProjectName"
        Me.txtProjectName.Height = 0.2!
        Me.txtProjectName.Left = 2.375!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0!
        Me.txtProjectName.Width = 1.375!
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
        Me.txtEstimate.DataField = "Estimate"
        Me.txtEstimate.Height = 0.2!
        Me.txtEstimate.Left = 3.75!
        Me.txtEstimate.Name = "txtEstimate"
        Me.txtEstimate.OutputFormat = resources.GetString("txtEstimate.OutputFormat")
        Me.txtEstimate.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtEstimate.Text = Nothing
        Me.txtEstimate.Top = 0!
        Me.txtEstimate.Width = 0.6875!
        '
        'txtMiscExp
        '
        Me.txtMiscExp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMiscExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMiscExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExp.Border.RightColor = System.Drawing.Color.Black
        Me.txtMiscExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExp.Border.TopColor = System.Drawing.Color.Black
        Me.txtMiscExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExp.DataField = "MiscExp"
        Me.txtMiscExp.Height = 0.2!
        Me.txtMiscExp.Left = 5.1875!
        Me.txtMiscExp.Name = "txtMiscExp"
        Me.txtMiscExp.OutputFormat = resources.GetString("txtMiscExp.OutputFormat")
        Me.txtMiscExp.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtMiscExp.Text = Nothing
        Me.txtMiscExp.Top = 0!
        Me.txtMiscExp.Width = 0.6875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Estimategt, Me.txtAfterCommAGIgt, Me.txtSalesCommgt, Me.txtAGIgt, Me.txtPOExpensegt, Me.txtAmtInvoicedgt, Me.txtMiscExpgt, Me.TextBox28, Me.SubReport1})
        Me.ReportFooter.Height = 0.625!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Estimategt
        '
        Me.Estimategt.Border.BottomColor = System.Drawing.Color.Black
        Me.Estimategt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Estimategt.Border.LeftColor = System.Drawing.Color.Black
        Me.Estimategt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Estimategt.Border.RightColor = System.Drawing.Color.Black
        Me.Estimategt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Estimategt.Border.TopColor = System.Drawing.Color.Black
        Me.Estimategt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Estimategt.DataField = "Estimate"
        Me.Estimategt.Height = 0.2!
        Me.Estimategt.Left = 3.75!
        Me.Estimategt.Name = "Estimategt"
        Me.Estimategt.OutputFormat = resources.GetString("Estimategt.OutputFormat")
        Me.Estimategt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Estimategt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Estimategt.Text = Nothing
        Me.Estimategt.Top = 0!
        Me.Estimategt.Width = 0.6875!
        '
        'txtAfterCommAGIgt
        '
        Me.txtAfterCommAGIgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtAfterCommAGIgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommAGIgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommAGIgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAfterCommAGIgt.Height = 0.2!
        Me.txtAfterCommAGIgt.Left = 8.125!
        Me.txtAfterCommAGIgt.Name = "txtAfterCommAGIgt"
        Me.txtAfterCommAGIgt.OutputFormat = resources.GetString("txtAfterCommAGIgt.OutputFormat")
        Me.txtAfterCommAGIgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommAGIgt.Text = Nothing
        Me.txtAfterCommAGIgt.Top = 0!
        Me.txtAfterCommAGIgt.Width = 0.875!
        '
        'txtSalesCommgt
        '
        Me.txtSalesCommgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSalesCommgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtSalesCommgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSalesCommgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesCommgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtSalesCommgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesCommgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtSalesCommgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesCommgt.Height = 0.2!
        Me.txtSalesCommgt.Left = 7.375!
        Me.txtSalesCommgt.Name = "txtSalesCommgt"
        Me.txtSalesCommgt.OutputFormat = resources.GetString("txtSalesCommgt.OutputFormat")
        Me.txtSalesCommgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesCommgt.Text = Nothing
        Me.txtSalesCommgt.Top = 0!
        Me.txtSalesCommgt.Width = 0.75!
        '
        'txtAGIgt
        '
        Me.txtAGIgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAGIgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtAGIgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAGIgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAGIgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtAGIgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAGIgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtAGIgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAGIgt.Height = 0.2!
        Me.txtAGIgt.Left = 6.6875!
        Me.txtAGIgt.Name = "txtAGIgt"
        Me.txtAGIgt.OutputFormat = resources.GetString("txtAGIgt.OutputFormat")
        Me.txtAGIgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAGIgt.Text = Nothing
        Me.txtAGIgt.Top = 0!
        Me.txtAGIgt.Width = 0.6875!
        '
        'txtPOExpensegt
        '
        Me.txtPOExpensegt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPOExpensegt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtPOExpensegt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPOExpensegt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpensegt.Border.RightColor = System.Drawing.Color.Black
        Me.txtPOExpensegt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpensegt.Border.TopColor = System.Drawing.Color.Black
        Me.txtPOExpensegt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPOExpensegt.DataField = "POExpense"
        Me.txtPOExpensegt.Height = 0.2!
        Me.txtPOExpensegt.Left = 5.875!
        Me.txtPOExpensegt.Name = "txtPOExpensegt"
        Me.txtPOExpensegt.OutputFormat = resources.GetString("txtPOExpensegt.OutputFormat")
        Me.txtPOExpensegt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPOExpensegt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtPOExpensegt.Text = Nothing
        Me.txtPOExpensegt.Top = 0!
        Me.txtPOExpensegt.Width = 0.813!
        '
        'txtAmtInvoicedgt
        '
        Me.txtAmtInvoicedgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtAmtInvoicedgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoicedgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoicedgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmtInvoicedgt.DataField = "TotalInvoiced"
        Me.txtAmtInvoicedgt.Height = 0.2!
        Me.txtAmtInvoicedgt.Left = 4.438!
        Me.txtAmtInvoicedgt.Name = "txtAmtInvoicedgt"
        Me.txtAmtInvoicedgt.OutputFormat = resources.GetString("txtAmtInvoicedgt.OutputFormat")
        Me.txtAmtInvoicedgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoicedgt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtAmtInvoicedgt.Text = Nothing
        Me.txtAmtInvoicedgt.Top = 0!
        Me.txtAmtInvoicedgt.Width = 0.7495!
        '
        'txtMiscExpgt
        '
        Me.txtMiscExpgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMiscExpgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtMiscExpgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMiscExpgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExpgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtMiscExpgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExpgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtMiscExpgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMiscExpgt.DataField = "MiscExp"
        Me.txtMiscExpgt.Height = 0.2!
        Me.txtMiscExpgt.Left = 5.1875!
        Me.txtMiscExpgt.Name = "txtMiscExpgt"
        Me.txtMiscExpgt.OutputFormat = resources.GetString("txtMiscExpgt.OutputFormat")
        Me.txtMiscExpgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtMiscExpgt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMiscExpgt.Text = Nothing
        Me.txtMiscExpgt.Top = 0!
        Me.txtMiscExpgt.Width = 0.6875!
        '
        'TextBox28
        '
        Me.TextBox28.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox28.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox28.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox28.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.Height = 0.2!
        Me.TextBox28.Left = 9.0!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.OutputFormat = resources.GetString("TextBox28.OutputFormat")
        Me.TextBox28.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.TextBox28.Text = Nothing
        Me.TextBox28.Top = 0!
        Me.TextBox28.Width = 0.875!
        '
        'SubReport1
        '
        Me.SubReport1.Border.BottomColor = System.Drawing.Color.Black
        Me.SubReport1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SubReport1.Border.LeftColor = System.Drawing.Color.Black
        Me.SubReport1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SubReport1.Border.RightColor = System.Drawing.Color.Black
        Me.SubReport1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SubReport1.Border.TopColor = System.Drawing.Color.Black
        Me.SubReport1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.1875!
        Me.SubReport1.Left = 0.0625!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.ReportName = ""
        Me.SubReport1.Top = 0.375!
        Me.SubReport1.Width = 9.8125!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Label6, Me.txtConditions, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox19, Me.TextBox20, Me.lblClient, Me.TextBox22, Me.TextBox23, Me.TextBox24, Me.TextBox25})
        Me.PageHeader.Height = 0.625!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.25!
        Me.lblTask.Left = 1.6875!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.lblTask.Text = "Project"
        Me.lblTask.Top = 0.344!
        Me.lblTask.Width = 0.7!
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
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
        Me.Label6.Text = "VALLELOR By Account Manager/Client"
        Me.Label6.Top = 0!
        Me.Label6.Width = 3.5!
        '
        'txtConditions
        '
        Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
        Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
        Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 5.90625!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0!
        Me.txtConditions.Width = 3.8125!
        '
        'TextBox15
        '
        Me.TextBox15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Height = 0.25!
        Me.TextBox15.Left = 4.4375!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox15.Text = "Amount Billed"
        Me.TextBox15.Top = 0.34375!
        Me.TextBox15.Width = 0.75!
        '
        'TextBox16
        '
        Me.TextBox16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Height = 0.25!
        Me.TextBox16.Left = 5.875!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox16.Text = "PO"
        Me.TextBox16.Top = 0.34375!
        Me.TextBox16.Width = 0.8125!
        '
        'TextBox17
        '
        Me.TextBox17.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Height = 0.25!
        Me.TextBox17.Left = 6.6875!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox17.Text = "Comm VALLELOR"
        Me.TextBox17.Top = 0.34375!
        Me.TextBox17.Width = 0.6875!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Height = 0.25!
        Me.TextBox18.Left = 7.375!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox18.Text = "Sales Commission "
        Me.TextBox18.Top = 0.34375!
        Me.TextBox18.Width = 0.75!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Height = 0.25!
        Me.TextBox19.Left = 8.125!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox19.Text = "After Comm VALLELOR"
        Me.TextBox19.Top = 0.34375!
        Me.TextBox19.Width = 0.875!
        '
        'TextBox20
        '
        Me.TextBox20.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Height = 0.25!
        Me.TextBox20.Left = 9.0!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox20.Text = "Paid Date"
        Me.TextBox20.Top = 0.34375!
        Me.TextBox20.Width = 0.875!
        '
        'lblClient
        '
        Me.lblClient.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblClient.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblClient.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblClient.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblClient.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblClient.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblClient.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblClient.Height = 0.25!
        Me.lblClient.Left = 0.25!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.lblClient.Text = "Client"
        Me.lblClient.Top = 0.34375!
        Me.lblClient.Width = 1.4375!
        '
        'TextBox22
        '
        Me.TextBox22.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Height = 0.25!
        Me.TextBox22.Left = 0!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox22.Text = "SM"
        Me.TextBox22.Top = 0.344!
        Me.TextBox22.Width = 0.25!
        '
        'TextBox23
        '
        Me.TextBox23.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Height = 0.25!
        Me.TextBox23.Left = 2.375!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox23.Text = "Project Name"
        Me.TextBox23.Top = 0.34375!
        Me.TextBox23.Width = 1.375!
        '
        'TextBox24
        '
        Me.TextBox24.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Height = 0.25!
        Me.TextBox24.Left = 3.75!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox24.Text = "Estimate"
        Me.TextBox24.Top = 0.34375!
        Me.TextBox24.Width = 0.6875!
        '
        'TextBox25
        '
        Me.TextBox25.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.Height = 0.25!
        Me.TextBox25.Left = 5.1875!
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox25.Text = "Misc Exp"
        Me.TextBox25.Top = 0.34375!
        Me.TextBox25.Width = 0.6875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.1979167!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 3.9375!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.03125!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 4.59375!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.03125!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 3.53125!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.03125!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 4.375!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.03125!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 6.9375!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.03125!
        Me.txtDatePrinted.Width = 2.90625!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH1})
        Me.GroupHeader1.DataField = "AccountManager"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGH1
        '
        Me.txtGH1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGH1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGH1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGH1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGH1.Border.RightColor = System.Drawing.Color.Black
        Me.txtGH1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGH1.Border.TopColor = System.Drawing.Color.Black
        Me.txtGH1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGH1.Height = 0.1875!
        Me.txtGH1.Left = 0!
        Me.txtGH1.Name = "txtGH1"
        Me.txtGH1.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.txtGH1.Text = Nothing
        Me.txtGH1.Top = 0!
        Me.txtGH1.Width = 7.34375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAfterCommAGIgf1, Me.txtSalesCommgf1, Me.txtAGIgf1, Me.txtPOExpensegf1, Me.txtAmtInvoicedgf1, Me.txtEstimategf1, Me.txtMiscExpgf1, Me.TextBox27})
        Me.GroupFooter1.Height = 0.21875!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtAfterCommAGIgf1
        '
        Me.txtAfterCommAGIgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommAGIgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommAGIgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAfterCommAGIgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtAfterCommAGIgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAfterCommAGIgf1.Height = 0.2!
        Me.txtAfterCommAGIgf1.Left = 8.125!
        Me.txtAfterCommAGIgf1.Name = "txtAfterCommAGIgf1"
        Me.txtAfterCommAGIgf1.OutputFormat = resources.GetString("txtAfterCommAGIgf1.OutputFormat")
        Me.txtAfterCommAGIgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommAGIgf1.Text = Nothing
        Me.txtAfterCommAGIgf1.Top = 0!
        Me.txtAfterCommAGIgf1.Width = 0.875!
        '
        'txtSalesCommgf1
        '
        Me.txtSalesCommgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSalesCommgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesCommgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSalesCommgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesCommgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtSalesCommgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesCommgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtSalesCommgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesCommgf1.Height = 0.2!
        Me.txtSalesCommgf1.Left = 7.375!
        Me.txtSalesCommgf1.Name = "txtSalesCommgf1"
        Me.txtSalesCommgf1.OutputFormat = resources.GetString("txtSalesCommgf1.OutputFormat")
        Me.txtSalesCommgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesCommgf1.Text = Nothing
        Me.txtSalesCommgf1.Top = 0!
        Me.txtSalesCommgf1.Width = 0.75!
        '
        'txtAGIgf1
        '
        Me.txtAGIgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAGIgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAGIgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAGIgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAGIgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtAGIgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAGIgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtAGIgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAGIgf1.Height = 0.2!
        Me.txtAGIgf1.Left = 6.697917!
        Me.txtAGIgf1.Name = "txtAGIgf1"
        Me.txtAGIgf1.OutputFormat = resources.GetString("txtAGIgf1.OutputFormat")
        Me.txtAGIgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAGIgf1.Text = Nothing
        Me.txtAGIgf1.Top = 0!
        Me.txtAGIgf1.Width = 0.6875!
        '
        'txtPOExpensegf1
        '
        Me.txtPOExpensegf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPOExpensegf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpensegf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPOExpensegf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpensegf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtPOExpensegf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOExpensegf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtPOExpensegf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPOExpensegf1.DataField = "POExpense"
        Me.txtPOExpensegf1.Height = 0.2!
        Me.txtPOExpensegf1.Left = 5.875!
        Me.txtPOExpensegf1.Name = "txtPOExpensegf1"
        Me.txtPOExpensegf1.OutputFormat = resources.GetString("txtPOExpensegf1.OutputFormat")
        Me.txtPOExpensegf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPOExpensegf1.SummaryGroup = "GroupHeader1"
        Me.txtPOExpensegf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtPOExpensegf1.Text = Nothing
        Me.txtPOExpensegf1.Top = 0!
        Me.txtPOExpensegf1.Width = 0.813!
        '
        'txtAmtInvoicedgf1
        '
        Me.txtAmtInvoicedgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoicedgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoicedgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmtInvoicedgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmtInvoicedgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmtInvoicedgf1.DataField = "TotalInvoiced"
        Me.txtAmtInvoicedgf1.Height = 0.2!
        Me.txtAmtInvoicedgf1.Left = 4.4375!
        Me.txtAmtInvoicedgf1.Name = "txtAmtInvoicedgf1"
        Me.txtAmtInvoicedgf1.OutputFormat = resources.GetString("txtAmtInvoicedgf1.OutputFormat")
        Me.txtAmtInvoicedgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoicedgf1.SummaryGroup = "GroupHeader1"
        Me.txtAmtInvoicedgf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtAmtInvoicedgf1.Text = Nothing
        Me.txtAmtInvoicedgf1.Top = 0!
        Me.txtAmtInvoicedgf1.Width = 0.75!
        '
        'txtEstimategf1
        '
        Me.txtEstimategf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimategf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimategf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimategf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimategf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimategf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimategf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstimategf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimategf1.DataField = "Estimate"
        Me.txtEstimategf1.Height = 0.2!
        Me.txtEstimategf1.Left = 3.75!
        Me.txtEstimategf1.Name = "txtEstimategf1"
        Me.txtEstimategf1.OutputFormat = resources.GetString("txtEstimategf1.OutputFormat")
        Me.txtEstimategf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtEstimategf1.SummaryGroup = "GroupHeader1"
        Me.txtEstimategf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimategf1.Text = Nothing
        Me.txtEstimategf1.Top = 0!
        Me.txtEstimategf1.Width = 0.6875!
        '
        'txtMiscExpgf1
        '
        Me.txtMiscExpgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMiscExpgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExpgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMiscExpgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExpgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtMiscExpgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMiscExpgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtMiscExpgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMiscExpgf1.DataField = "MiscExp"
        Me.txtMiscExpgf1.Height = 0.2!
        Me.txtMiscExpgf1.Left = 5.1875!
        Me.txtMiscExpgf1.Name = "txtMiscExpgf1"
        Me.txtMiscExpgf1.OutputFormat = resources.GetString("txtMiscExpgf1.OutputFormat")
        Me.txtMiscExpgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtMiscExpgf1.SummaryGroup = "GroupHeader1"
        Me.txtMiscExpgf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMiscExpgf1.Text = Nothing
        Me.txtMiscExpgf1.Top = 0!
        Me.txtMiscExpgf1.Width = 0.6875!
        '
        'TextBox27
        '
        Me.TextBox27.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox27.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox27.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox27.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.Height = 0.2!
        Me.TextBox27.Left = 9.0!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.OutputFormat = resources.GetString("TextBox27.OutputFormat")
        Me.TextBox27.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.TextBox27.Text = Nothing
        Me.TextBox27.Top = 0!
        Me.TextBox27.Width = 0.875!
        '
        'rptSyteriaVALLELORAcctMgrClient
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.9375!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPaidDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientName1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMiscExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Estimategt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOExpensegt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMiscExpgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommAGIgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesCommgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAGIgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOExpensegf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoicedgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimategf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMiscExpgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
