Partial Class rptSyteriaVALLELORAcctMgrClientSub
    Inherits GrapeCity.ActiveReports.SectionReport

    'NOTE: The following procedure is required by ActiveReports, it can be modified using ActiveReports Designer.
    'ActiveReports Designer can be used to modify this procedure.
    'Do not modify it using the code editor.
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmtInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPOExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSalesComm As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAfterCommVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private ProjectType As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMiscExp As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Estimategt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAfterCommAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSalesCommgt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAGIgt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPOExpensegt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmtInvoicedgt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMiscExpgt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSyteriaVALLELORAcctMgrClientSub))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAmtInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesComm = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMiscExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Estimategt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAfterCommAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesCommgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAGIgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOExpensegt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmtInvoicedgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMiscExpgt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMiscExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Estimategt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOExpensegt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMiscExpgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmtInvoiced, Me.txtPOExpense, Me.txtVALLELOR, Me.txtSalesComm, Me.txtAfterCommVALLELOR, Me.ProjectType, Me.txtEstimate, Me.txtMiscExp})
        Me.Detail.Height = 0.21875!
        Me.Detail.Name = "Detail"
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
        Me.txtAmtInvoiced.Top = 0.0!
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
        Me.txtPOExpense.Top = 0.0!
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
        Me.txtSalesComm.Left = 7.375!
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
        Me.txtAfterCommVALLELOR.Left = 8.125!
        Me.txtAfterCommVALLELOR.Name = "txtAfterCommVALLELOR"
        Me.txtAfterCommVALLELOR.OutputFormat = resources.GetString("txtAfterCommVALLELOR.OutputFormat")
        Me.txtAfterCommVALLELOR.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAfterCommVALLELOR.Text = Nothing
        Me.txtAfterCommVALLELOR.Top = 0.0!
        Me.txtAfterCommVALLELOR.Width = 0.875!
        '
        'ProjectType
        '
        Me.ProjectType.Border.BottomColor = System.Drawing.Color.Black
        Me.ProjectType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectType.Border.LeftColor = System.Drawing.Color.Black
        Me.ProjectType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectType.Border.RightColor = System.Drawing.Color.Black
        Me.ProjectType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectType.Border.TopColor = System.Drawing.Color.Black
        Me.ProjectType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ProjectType.DataField = "ProjectTypeName"
        Me.ProjectType.Height = 0.2!
        Me.ProjectType.Left = 0.0!
        Me.ProjectType.Name = "ProjectType"
        Me.ProjectType.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.ProjectType.Text = Nothing
        Me.ProjectType.Top = 0.0!
        Me.ProjectType.Width = 3.75!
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
        Me.txtEstimate.Top = 0.0!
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
        Me.txtMiscExp.Top = 0.0!
        Me.txtMiscExp.Width = 0.6875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.TextBox22, Me.TextBox24, Me.TextBox15, Me.TextBox25, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox19})
        Me.ReportHeader.Height = 0.8229167!
        Me.ReportHeader.Name = "ReportHeader"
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
        Me.Label6.Text = "Project Type Summary"
        Me.Label6.Top = 0.0625!
        Me.Label6.Width = 3.5!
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
        Me.TextBox22.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; vertical-align: middle; "
        Me.TextBox22.Text = "Project Type"
        Me.TextBox22.Top = 0.5625!
        Me.TextBox22.Width = 3.75!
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
        Me.TextBox24.Top = 0.5625!
        Me.TextBox24.Width = 0.6875!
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
        Me.TextBox15.Top = 0.5625!
        Me.TextBox15.Width = 0.75!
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
        Me.TextBox25.Top = 0.5625!
        Me.TextBox25.Width = 0.6875!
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
        Me.TextBox16.Top = 0.5625!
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
        Me.TextBox17.Top = 0.5625!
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
        Me.TextBox18.Top = 0.5625!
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
        Me.TextBox19.Top = 0.5625!
        Me.TextBox19.Width = 0.875!
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Estimategt, Me.txtAfterCommAGIgt, Me.txtSalesCommgt, Me.txtAGIgt, Me.txtPOExpensegt, Me.txtAmtInvoicedgt, Me.txtMiscExpgt})
        Me.ReportFooter.Height = 0.2388889!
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
        Me.Estimategt.Top = 0.0!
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
        Me.txtSalesCommgt.Left = 7.375!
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
        Me.txtAGIgt.Left = 6.6875!
        Me.txtAGIgt.Name = "txtAGIgt"
        Me.txtAGIgt.OutputFormat = resources.GetString("txtAGIgt.OutputFormat")
        Me.txtAGIgt.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAGIgt.Text = Nothing
        Me.txtAGIgt.Top = 0.0!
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
        Me.txtPOExpensegt.Top = 0.0!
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
        Me.txtAmtInvoicedgt.Top = 0.0!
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
        Me.txtMiscExpgt.Top = 0.0!
        Me.txtMiscExpgt.Width = 0.6875!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptSyteriaVALLELORAcctMgrClientSub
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
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.txtAmtInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesComm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMiscExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Estimategt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterCommAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesCommgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAGIgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOExpensegt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmtInvoicedgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMiscExpgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
