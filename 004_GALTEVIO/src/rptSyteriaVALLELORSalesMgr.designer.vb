Partial Class rptSyteriaVALLELORSalesMgr
    Inherits GrapeCity.ActiveReports.SectionReport

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSyteriaVALLELORSalesMgr))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCommPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPerfBased = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPrintSavings = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesComm = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPaidDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ClientName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PrintSavegt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesCommgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtExpensesgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoicedgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtSalesManager = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtAfterCommAGIgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesCommgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAGIgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtExpensesgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoicedgf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PrintSavegf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCommPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPerfBased, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPrintSavings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPaidDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientName1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrintSavegt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpensesgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommAGIgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesCommgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAGIgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpensesgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoicedgf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrintSavegf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3, Me.txtCommPaid, Me.txtPerfBased, Me.txtPrintSavings, Me.txtAmtInvoiced, Me.txtExpenses, Me.txtVALLELOR, Me.txtSalesComm, Me.txtAfterCommVALLELOR, Me.txtPaidDate, Me.txtClient, Me.ClientName1})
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
        Me.TextBox3.Left = 3.0!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.875!
        '
        'txtCommPaid
        '
        Me.txtCommPaid.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCommPaid.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCommPaid.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCommPaid.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCommPaid.Border.RightColor = System.Drawing.Color.Black
        Me.txtCommPaid.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCommPaid.Border.TopColor = System.Drawing.Color.Black
        Me.txtCommPaid.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCommPaid.DataField = "CommPaid"
        Me.txtCommPaid.Height = 0.2!
        Me.txtCommPaid.Left = 3.875!
        Me.txtCommPaid.Name = "txtCommPaid"
        Me.txtCommPaid.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtCommPaid.Text = Nothing
        Me.txtCommPaid.Top = 0.0!
        Me.txtCommPaid.Width = 0.46875!
        '
        'txtPerfBased
        '
        Me.txtPerfBased.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPerfBased.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerfBased.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPerfBased.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerfBased.Border.RightColor = System.Drawing.Color.Black
        Me.txtPerfBased.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerfBased.Border.TopColor = System.Drawing.Color.Black
        Me.txtPerfBased.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerfBased.DataField = "PerfBased"
        Me.txtPerfBased.Height = 0.2!
        Me.txtPerfBased.Left = 4.34375!
        Me.txtPerfBased.Name = "txtPerfBased"
        Me.txtPerfBased.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtPerfBased.Text = Nothing
        Me.txtPerfBased.Top = 0.0!
        Me.txtPerfBased.Width = 0.40625!
        '
        'txtPrintSavings
        '
        Me.txtPrintSavings.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPrintSavings.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPrintSavings.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPrintSavings.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPrintSavings.Border.RightColor = System.Drawing.Color.Black
        Me.txtPrintSavings.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPrintSavings.Border.TopColor = System.Drawing.Color.Black
        Me.txtPrintSavings.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPrintSavings.DataField = "PrintSave"
        Me.txtPrintSavings.Height = 0.2!
        Me.txtPrintSavings.Left = 4.75!
        Me.txtPrintSavings.Name = "txtPrintSavings"
        Me.txtPrintSavings.OutputFormat = resources.GetString("txtPrintSavings.OutputFormat")
        Me.txtPrintSavings.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPrintSavings.Text = Nothing
        Me.txtPrintSavings.Top = 0.0!
        Me.txtPrintSavings.Width = 0.6875!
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
        Me.txtAmtInvoiced.Left = 5.4375!
        Me.txtAmtInvoiced.Name = "txtAmtInvoiced"
        Me.txtAmtInvoiced.OutputFormat = resources.GetString("txtAmtInvoiced.OutputFormat")
        Me.txtAmtInvoiced.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoiced.Text = Nothing
        Me.txtAmtInvoiced.Top = 0.0!
        Me.txtAmtInvoiced.Width = 0.6875!
        '
        'txtExpenses
        '
        Me.txtExpenses.Border.BottomColor = System.Drawing.Color.Black
        Me.txtExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpenses.Border.LeftColor = System.Drawing.Color.Black
        Me.txtExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpenses.Border.RightColor = System.Drawing.Color.Black
        Me.txtExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpenses.Border.TopColor = System.Drawing.Color.Black
        Me.txtExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpenses.DataField = "TotalExpenses"
        Me.txtExpenses.Height = 0.2!
        Me.txtExpenses.Left = 6.125!
        Me.txtExpenses.Name = "txtExpenses"
        Me.txtExpenses.OutputFormat = resources.GetString("txtExpenses.OutputFormat")
        Me.txtExpenses.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtExpenses.Text = Nothing
        Me.txtExpenses.Top = 0.0!
        Me.txtExpenses.Width = 0.6875!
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
        Me.txtVALLELOR.Left = 6.8125!
        Me.txtVALLELOR.Name = "txtVALLELOR"
        Me.txtVALLELOR.OutputFormat = resources.GetString("txtVALLELOR.OutputFormat")
        Me.txtVALLELOR.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtVALLELOR.Text = Nothing
        Me.txtVALLELOR.Top = 0.0!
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
        Me.txtSalesComm.Left = 7.5!
        Me.txtSalesComm.Name = "txtSalesComm"
        Me.txtSalesComm.OutputFormat = resources.GetString("txtSalesComm.OutputFormat")
        Me.txtSalesComm.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesComm.Text = Nothing
        Me.txtSalesComm.Top = 0.0!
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
        Me.txtAfterCommVALLELOR.Left = 8.25!
        Me.txtAfterCommVALLELOR.Name = "txtAfterCommVALLELOR"
        Me.txtAfterCommVALLELOR.OutputFormat = resources.GetString("txtAfterCommVALLELOR.OutputFormat")
        Me.txtAfterCommVALLELOR.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommVALLELOR.Text = Nothing
        Me.txtAfterCommVALLELOR.Top = 0.0!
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
        Me.txtPaidDate.Left = 9.125!
        Me.txtPaidDate.Name = "txtPaidDate"
        Me.txtPaidDate.OutputFormat = resources.GetString("txtPaidDate.OutputFormat")
        Me.txtPaidDate.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPaidDate.Text = Nothing
        Me.txtPaidDate.Top = 0.0!
        Me.txtPaidDate.Width = 0.78125!
        '
        'txtClient
        '
        Me.txtClient.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClient.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClient.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClient.Border.RightColor = System.Drawing.Color.Black
        Me.txtClient.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClient.Border.TopColor = System.Drawing.Color.Black
        Me.txtClient.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClient.DataField = "ClientName"
        Me.txtClient.Height = 0.2!
        Me.txtClient.Left = 0.25!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.0!
        Me.txtClient.Width = 2.75!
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
        Me.ClientName1.DataField = "AccountManagerInitials"
        Me.ClientName1.Height = 0.2!
        Me.ClientName1.Left = 0.0!
        Me.ClientName1.Name = "ClientName1"
        Me.ClientName1.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.ClientName1.Text = Nothing
        Me.ClientName1.Top = 0.0!
        Me.ClientName1.Width = 0.25!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.PrintSavegt, Me.txtAfterCommAGIgt, Me.txtSalesCommgt, Me.txtAGIgt, Me.txtExpensesgt, Me.txtAmtInvoicedgt})
        Me.ReportFooter.Height = 0.3534722!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PrintSavegt
        '
        Me.PrintSavegt.Border.BottomColor = System.Drawing.Color.Black
        Me.PrintSavegt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.PrintSavegt.Border.LeftColor = System.Drawing.Color.Black
        Me.PrintSavegt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PrintSavegt.Border.RightColor = System.Drawing.Color.Black
        Me.PrintSavegt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PrintSavegt.Border.TopColor = System.Drawing.Color.Black
        Me.PrintSavegt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.PrintSavegt.DataField = "PrintSave"
        Me.PrintSavegt.Height = 0.2!
        Me.PrintSavegt.Left = 4.75!
        Me.PrintSavegt.Name = "PrintSavegt"
        Me.PrintSavegt.OutputFormat = resources.GetString("PrintSavegt.OutputFormat")
        Me.PrintSavegt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.PrintSavegt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.PrintSavegt.Text = Nothing
        Me.PrintSavegt.Top = 0.0!
        Me.PrintSavegt.Width = 0.6875!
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
        Me.txtAfterCommAGIgt.Left = 8.25!
        Me.txtAfterCommAGIgt.Name = "txtAfterCommAGIgt"
        Me.txtAfterCommAGIgt.OutputFormat = resources.GetString("txtAfterCommAGIgt.OutputFormat")
        Me.txtAfterCommAGIgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommAGIgt.Text = Nothing
        Me.txtAfterCommAGIgt.Top = 0.0!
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
        Me.txtSalesCommgt.Left = 7.5!
        Me.txtSalesCommgt.Name = "txtSalesCommgt"
        Me.txtSalesCommgt.OutputFormat = resources.GetString("txtSalesCommgt.OutputFormat")
        Me.txtSalesCommgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesCommgt.Text = Nothing
        Me.txtSalesCommgt.Top = 0.0!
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
        Me.txtAGIgt.Left = 6.8125!
        Me.txtAGIgt.Name = "txtAGIgt"
        Me.txtAGIgt.OutputFormat = resources.GetString("txtAGIgt.OutputFormat")
        Me.txtAGIgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAGIgt.Text = Nothing
        Me.txtAGIgt.Top = 0.0!
        Me.txtAGIgt.Width = 0.6875!
        '
        'txtExpensesgt
        '
        Me.txtExpensesgt.Border.BottomColor = System.Drawing.Color.Black
        Me.txtExpensesgt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtExpensesgt.Border.LeftColor = System.Drawing.Color.Black
        Me.txtExpensesgt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpensesgt.Border.RightColor = System.Drawing.Color.Black
        Me.txtExpensesgt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpensesgt.Border.TopColor = System.Drawing.Color.Black
        Me.txtExpensesgt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtExpensesgt.DataField = "TotalExpenses"
        Me.txtExpensesgt.Height = 0.2!
        Me.txtExpensesgt.Left = 6.125!
        Me.txtExpensesgt.Name = "txtExpensesgt"
        Me.txtExpensesgt.OutputFormat = resources.GetString("txtExpensesgt.OutputFormat")
        Me.txtExpensesgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtExpensesgt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtExpensesgt.Text = Nothing
        Me.txtExpensesgt.Top = 0.0!
        Me.txtExpensesgt.Width = 0.6875!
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
        Me.txtAmtInvoicedgt.Left = 5.4375!
        Me.txtAmtInvoicedgt.Name = "txtAmtInvoicedgt"
        Me.txtAmtInvoicedgt.OutputFormat = resources.GetString("txtAmtInvoicedgt.OutputFormat")
        Me.txtAmtInvoicedgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoicedgt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtAmtInvoicedgt.Text = Nothing
        Me.txtAmtInvoicedgt.Top = 0.0!
        Me.txtAmtInvoicedgt.Width = 0.6875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Label6, Me.txtConditions, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox19, Me.TextBox20, Me.TextBox21, Me.TextBox22})
        Me.PageHeader.Height = 0.6138889!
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
        Me.lblTask.Left = 3.0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.lblTask.Text = "Project"
        Me.lblTask.Top = 0.34375!
        Me.lblTask.Width = 0.875!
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
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
        Me.Label6.Text = "VALLELOR By Sales Manager"
        Me.Label6.Top = 0.0!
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
        Me.txtConditions.Left = 6.09375!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.03125!
        Me.txtConditions.Width = 3.8125!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Height = 0.25!
        Me.TextBox12.Left = 3.875!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox12.Text = "Comm Paid"
        Me.TextBox12.Top = 0.34375!
        Me.TextBox12.Width = 0.46875!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Height = 0.25!
        Me.TextBox13.Left = 4.34375!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox13.Text = "Perf Based"
        Me.TextBox13.Top = 0.34375!
        Me.TextBox13.Width = 0.40625!
        '
        'TextBox14
        '
        Me.TextBox14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Height = 0.25!
        Me.TextBox14.Left = 4.75!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox14.Text = "Print Savings"
        Me.TextBox14.Top = 0.34375!
        Me.TextBox14.Width = 0.6875!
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
        Me.TextBox15.Left = 5.4375!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox15.Text = "Amount Billed"
        Me.TextBox15.Top = 0.34375!
        Me.TextBox15.Width = 0.6875!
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
        Me.TextBox16.Left = 6.125!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox16.Text = "All Charges"
        Me.TextBox16.Top = 0.34375!
        Me.TextBox16.Width = 0.6875!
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
        Me.TextBox17.Left = 6.8125!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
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
        Me.TextBox18.Left = 7.5!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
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
        Me.TextBox19.Left = 8.25!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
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
        Me.TextBox20.Left = 9.125!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox20.Text = "Paid Date"
        Me.TextBox20.Top = 0.34375!
        Me.TextBox20.Width = 0.78125!
        '
        'TextBox21
        '
        Me.TextBox21.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.Height = 0.25!
        Me.TextBox21.Left = 0.25!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox21.Text = "Client"
        Me.TextBox21.Top = 0.34375!
        Me.TextBox21.Width = 2.75!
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
        Me.TextBox22.Left = 0.0!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
        Me.TextBox22.Text = "AM"
        Me.TextBox22.Top = 0.344!
        Me.TextBox22.Width = 0.25!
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
        Me.txtPageNumber.Left = 2.625!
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
        Me.txtPageCount.Left = 3.28125!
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
        Me.Label18.Left = 2.21875!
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
        Me.Label19.Left = 3.0625!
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
        Me.txtDatePrinted.Left = 7.0!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.03125!
        Me.txtDatePrinted.Width = 2.90625!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSalesManager})
        Me.GroupHeader1.DataField = "SalesManager"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtSalesManager
        '
        Me.txtSalesManager.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSalesManager.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesManager.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSalesManager.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesManager.Border.RightColor = System.Drawing.Color.Black
        Me.txtSalesManager.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesManager.Border.TopColor = System.Drawing.Color.Black
        Me.txtSalesManager.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSalesManager.DataField = "SalesManager"
        Me.txtSalesManager.Height = 0.1875!
        Me.txtSalesManager.Left = 0.0!
        Me.txtSalesManager.Name = "txtSalesManager"
        Me.txtSalesManager.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.txtSalesManager.Text = Nothing
        Me.txtSalesManager.Top = 0.0!
        Me.txtSalesManager.Width = 7.34375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAfterCommAGIgf1, Me.txtSalesCommgf1, Me.txtAGIgf1, Me.txtExpensesgf1, Me.txtAmtInvoicedgf1, Me.PrintSavegf1})
        Me.GroupFooter1.Height = 0.25!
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
        Me.txtAfterCommAGIgf1.Left = 8.25!
        Me.txtAfterCommAGIgf1.Name = "txtAfterCommAGIgf1"
        Me.txtAfterCommAGIgf1.OutputFormat = resources.GetString("txtAfterCommAGIgf1.OutputFormat")
        Me.txtAfterCommAGIgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommAGIgf1.Text = Nothing
        Me.txtAfterCommAGIgf1.Top = 0.0!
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
        Me.txtSalesCommgf1.Left = 7.5!
        Me.txtSalesCommgf1.Name = "txtSalesCommgf1"
        Me.txtSalesCommgf1.OutputFormat = resources.GetString("txtSalesCommgf1.OutputFormat")
        Me.txtSalesCommgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSalesCommgf1.Text = Nothing
        Me.txtSalesCommgf1.Top = 0.0!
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
        Me.txtAGIgf1.Left = 6.8125!
        Me.txtAGIgf1.Name = "txtAGIgf1"
        Me.txtAGIgf1.OutputFormat = resources.GetString("txtAGIgf1.OutputFormat")
        Me.txtAGIgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAGIgf1.Text = Nothing
        Me.txtAGIgf1.Top = 0.0!
        Me.txtAGIgf1.Width = 0.6875!
        '
        'txtExpensesgf1
        '
        Me.txtExpensesgf1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtExpensesgf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpensesgf1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtExpensesgf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpensesgf1.Border.RightColor = System.Drawing.Color.Black
        Me.txtExpensesgf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtExpensesgf1.Border.TopColor = System.Drawing.Color.Black
        Me.txtExpensesgf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtExpensesgf1.DataField = "TotalExpenses"
        Me.txtExpensesgf1.Height = 0.2!
        Me.txtExpensesgf1.Left = 6.125!
        Me.txtExpensesgf1.Name = "txtExpensesgf1"
        Me.txtExpensesgf1.OutputFormat = resources.GetString("txtExpensesgf1.OutputFormat")
        Me.txtExpensesgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtExpensesgf1.SummaryGroup = "GroupHeader1"
        Me.txtExpensesgf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtExpensesgf1.Text = Nothing
        Me.txtExpensesgf1.Top = 0.0!
        Me.txtExpensesgf1.Width = 0.6875!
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
        Me.txtAmtInvoicedgf1.Left = 5.4375!
        Me.txtAmtInvoicedgf1.Name = "txtAmtInvoicedgf1"
        Me.txtAmtInvoicedgf1.OutputFormat = resources.GetString("txtAmtInvoicedgf1.OutputFormat")
        Me.txtAmtInvoicedgf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmtInvoicedgf1.SummaryGroup = "GroupHeader1"
        Me.txtAmtInvoicedgf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtAmtInvoicedgf1.Text = Nothing
        Me.txtAmtInvoicedgf1.Top = 0.0!
        Me.txtAmtInvoicedgf1.Width = 0.6875!
        '
        'PrintSavegf1
        '
        Me.PrintSavegf1.Border.BottomColor = System.Drawing.Color.Black
        Me.PrintSavegf1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PrintSavegf1.Border.LeftColor = System.Drawing.Color.Black
        Me.PrintSavegf1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PrintSavegf1.Border.RightColor = System.Drawing.Color.Black
        Me.PrintSavegf1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PrintSavegf1.Border.TopColor = System.Drawing.Color.Black
        Me.PrintSavegf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.PrintSavegf1.DataField = "PrintSave"
        Me.PrintSavegf1.Height = 0.2!
        Me.PrintSavegf1.Left = 4.75!
        Me.PrintSavegf1.Name = "PrintSavegf1"
        Me.PrintSavegf1.OutputFormat = resources.GetString("PrintSavegf1.OutputFormat")
        Me.PrintSavegf1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.PrintSavegf1.SummaryGroup = "GroupHeader1"
        Me.PrintSavegf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.PrintSavegf1.Text = Nothing
        Me.PrintSavegf1.Top = 0.0!
        Me.PrintSavegf1.Width = 0.6875!
        '
        'rptSyteriaVALLELORSalesMgr
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCommPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPerfBased, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPrintSavings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPaidDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientName1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrintSavegt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpensesgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommAGIgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesCommgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAGIgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpensesgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoicedgf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrintSavegf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesManager As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCommPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPerfBased As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPrintSavings As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmtInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesComm As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAfterCommVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPaidDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private ClientName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAfterCommAGIgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesCommgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAGIgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtExpensesgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmtInvoicedgf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private PrintSavegf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private PrintSavegt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAfterCommAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesCommgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtExpensesgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmtInvoicedgt As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
