'''<summary>
'''Summary description for rptProjectReconciliationSummary.
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptProjectReconciliationSummary
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Designer
  Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
  Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
  'NOTE: The following procedure is required by the ActiveReports Designer
  'It can be modified using the ActiveReports Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptProjectReconciliationSummary))
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
    Me.txtBilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtBilledLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtBilledExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtClientNotes = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPrimaryContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtClientProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtReportDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtEstLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtLaborVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtExpensesVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtEstTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtVarianceTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Me.txtLaborTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtBilledAmountTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtExpenseTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtLaborPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtExpensePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtTotalPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtActualLaborVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtEstimateLaborVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActualExpenseVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtEstimateExpenseVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActualVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtEstimateVarTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label
    CType(Me.txtBilledAmount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBilledLabor, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBilledExpense, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtClientNotes, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPrimaryContactName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtClientProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtReportDate, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtLaborVariance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtExpensesVariance, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtVarianceTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtLaborTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBilledAmountTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtExpenseTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtLaborPct, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtExpensePct, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtTotalPct, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualLaborVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstimateLaborVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualExpenseVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstimateExpenseVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEstimateVarTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'PageHeader
    '
    Me.PageHeader.Height = 0!
    Me.PageHeader.Name = "PageHeader"
    '
    'Detail
    '
    Me.Detail.ColumnSpacing = 0!
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBilledAmount, Me.txtBilledLabor, Me.txtInvoiceNumber, Me.txtBilledExpense})
    Me.Detail.Height = 0.21!
    Me.Detail.Name = "Detail"
    '
    'txtBilledAmount
    '
    Me.txtBilledAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmount.DataField = "BilledAmount"
    Me.txtBilledAmount.Height = 0.2!
    Me.txtBilledAmount.Left = 5.990006!
    Me.txtBilledAmount.Name = "txtBilledAmount"
    Me.txtBilledAmount.OutputFormat = resources.GetString("txtBilledAmount.OutputFormat")
    Me.txtBilledAmount.Style = "text-align: right"
    Me.txtBilledAmount.Top = 0!
    Me.txtBilledAmount.Width = 1.812!
    '
    'txtBilledLabor
    '
    Me.txtBilledLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledLabor.DataField = "BilledLabor"
    Me.txtBilledLabor.Height = 0.2!
    Me.txtBilledLabor.Left = 2.99!
    Me.txtBilledLabor.Name = "txtBilledLabor"
    Me.txtBilledLabor.OutputFormat = resources.GetString("txtBilledLabor.OutputFormat")
    Me.txtBilledLabor.Style = "text-align: right"
    Me.txtBilledLabor.Top = 0!
    Me.txtBilledLabor.Width = 1.5!
    '
    'txtInvoiceNumber
    '
    Me.txtInvoiceNumber.Height = 0.2!
    Me.txtInvoiceNumber.Left = 0.05!
    Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
    Me.txtInvoiceNumber.Style = "font-weight: normal; text-align: right"
    Me.txtInvoiceNumber.Text = "InvoiceNumber"
    Me.txtInvoiceNumber.Top = 0!
    Me.txtInvoiceNumber.Width = 2.8!
    '
    'txtBilledExpense
    '
    Me.txtBilledExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledExpense.DataField = "BilledExpense"
    Me.txtBilledExpense.Height = 0.2!
    Me.txtBilledExpense.Left = 4.490006!
    Me.txtBilledExpense.Name = "txtBilledExpense"
    Me.txtBilledExpense.OutputFormat = resources.GetString("txtBilledExpense.OutputFormat")
    Me.txtBilledExpense.Style = "text-align: right"
    Me.txtBilledExpense.Top = 0!
    Me.txtBilledExpense.Width = 1.500001!
    '
    'PageFooter
    '
    Me.PageFooter.Height = 0!
    Me.PageFooter.Name = "PageFooter"
    '
    'ReportHeader
    '
    Me.ReportHeader.Height = 0!
    Me.ReportHeader.Name = "ReportHeader"
    '
    'ReportFooter
    '
    Me.ReportFooter.CanShrink = True
    Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label23, Me.txtClientNotes})
    Me.ReportFooter.Height = 1.135417!
    Me.ReportFooter.Name = "ReportFooter"
    '
    'Label23
    '
    Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label23.Height = 0.2!
    Me.Label23.HyperLink = Nothing
    Me.Label23.Left = 0.2!
    Me.Label23.Name = "Label23"
    Me.Label23.Style = ""
    Me.Label23.Text = "Notes:"
    Me.Label23.Top = 0.25!
    Me.Label23.Width = 7.0!
    '
    'txtClientNotes
    '
    Me.txtClientNotes.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtClientNotes.Height = 0.3150001!
    Me.txtClientNotes.Left = 0.2!
    Me.txtClientNotes.Name = "txtClientNotes"
    Me.txtClientNotes.Text = Nothing
    Me.txtClientNotes.Top = 0.5129999!
    Me.txtClientNotes.Width = 7.0!
    '
    'GroupHeader1
    '
    Me.GroupHeader1.CanShrink = True
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.txtProjectName, Me.txtPrimaryContactName, Me.txtClientProjectNumber, Me.txtReportDate, Me.Label6, Me.Label7, Me.Label8, Me.Label9, Me.Label11, Me.Label15, Me.txtEstLabor, Me.txtActLaborGross, Me.txtLaborVariance, Me.txtEstExpenses, Me.txtActExpenses, Me.txtExpensesVariance, Me.txtEstTotal, Me.txtActTotal, Me.txtVarianceTotal, Me.Label5})
    Me.GroupHeader1.DataField = "ProjectKey"
    Me.GroupHeader1.Height = 2.414917!
    Me.GroupHeader1.Name = "GroupHeader1"
    '
    'Label1
    '
    Me.Label1.Height = 0.2!
    Me.Label1.HyperLink = Nothing
    Me.Label1.Left = 0.05!
    Me.Label1.Name = "Label1"
    Me.Label1.Style = "text-align: right"
    Me.Label1.Text = "Project Name:"
    Me.Label1.Top = 0.2200002!
    Me.Label1.Width = 2.8!
    '
    'Label2
    '
    Me.Label2.Height = 0.2!
    Me.Label2.HyperLink = Nothing
    Me.Label2.Left = 0.05!
    Me.Label2.Name = "Label2"
    Me.Label2.Style = "text-align: right"
    Me.Label2.Text = "Client Lead:"
    Me.Label2.Top = 0.4200001!
    Me.Label2.Width = 2.8!
    '
    'Label3
    '
    Me.Label3.Height = 0.2!
    Me.Label3.HyperLink = Nothing
    Me.Label3.Left = 0.05!
    Me.Label3.Name = "Label3"
    Me.Label3.Style = "text-align: right"
    Me.Label3.Text = "PO #:"
    Me.Label3.Top = 0.62!
    Me.Label3.Width = 2.8!
    '
    'Label4
    '
    Me.Label4.Height = 0.2!
    Me.Label4.HyperLink = Nothing
    Me.Label4.Left = 0.05!
    Me.Label4.Name = "Label4"
    Me.Label4.Style = "text-align: right"
    Me.Label4.Text = "Date:"
    Me.Label4.Top = 0.81!
    Me.Label4.Width = 2.8!
    '
    'txtProjectName
    '
    Me.txtProjectName.DataField = "ProjectName"
    Me.txtProjectName.Height = 0.2!
    Me.txtProjectName.Left = 2.99!
    Me.txtProjectName.Name = "txtProjectName"
    Me.txtProjectName.Text = "ProjectName"
    Me.txtProjectName.Top = 0.2100002!
    Me.txtProjectName.Width = 4.812001!
    '
    'txtPrimaryContactName
    '
    Me.txtPrimaryContactName.DataField = "PrimaryContactName"
    Me.txtPrimaryContactName.Height = 0.2!
    Me.txtPrimaryContactName.Left = 2.99!
    Me.txtPrimaryContactName.Name = "txtPrimaryContactName"
    Me.txtPrimaryContactName.Text = "PrimaryContactName"
    Me.txtPrimaryContactName.Top = 0.4100001!
    Me.txtPrimaryContactName.Width = 4.812001!
    '
    'txtClientProjectNumber
    '
    Me.txtClientProjectNumber.DataField = "ClientProjectNumber"
    Me.txtClientProjectNumber.Height = 0.2!
    Me.txtClientProjectNumber.Left = 2.99!
    Me.txtClientProjectNumber.Name = "txtClientProjectNumber"
    Me.txtClientProjectNumber.Text = "ClientProjectNumber"
    Me.txtClientProjectNumber.Top = 0.61!
    Me.txtClientProjectNumber.Width = 4.812001!
    '
    'txtReportDate
    '
    Me.txtReportDate.Height = 0.2!
    Me.txtReportDate.Left = 2.99!
    Me.txtReportDate.Name = "txtReportDate"
    Me.txtReportDate.OutputFormat = resources.GetString("txtReportDate.OutputFormat")
    Me.txtReportDate.Text = "TodaysDate"
    Me.txtReportDate.Top = 0.8!
    Me.txtReportDate.Width = 4.812001!
    '
    'Label6
    '
    Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label6.Height = 0.1979167!
    Me.Label6.HyperLink = Nothing
    Me.Label6.Left = 0.05!
    Me.Label6.Name = "Label6"
    Me.Label6.Style = "font-weight: bold"
    Me.Label6.Text = "Original Estimate"
    Me.Label6.Top = 1.396!
    Me.Label6.Width = 2.8!
    '
    'Label7
    '
    Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label7.Height = 0.2!
    Me.Label7.HyperLink = Nothing
    Me.Label7.Left = 2.990001!
    Me.Label7.Name = "Label7"
    Me.Label7.Style = "font-weight: bold; text-align: center; ddo-char-set: 1"
    Me.Label7.Text = "Fee"
    Me.Label7.Top = 1.188417!
    Me.Label7.Width = 1.5!
    '
    'Label8
    '
    Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label8.Height = 0.2!
    Me.Label8.HyperLink = Nothing
    Me.Label8.Left = 4.490006!
    Me.Label8.Name = "Label8"
    Me.Label8.Style = "font-weight: bold; text-align: center; ddo-char-set: 1"
    Me.Label8.Text = "OOP"
    Me.Label8.Top = 1.188417!
    Me.Label8.Width = 1.5!
    '
    'Label9
    '
    Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label9.Height = 0.2!
    Me.Label9.HyperLink = Nothing
    Me.Label9.Left = 0.0499998!
    Me.Label9.Name = "Label9"
    Me.Label9.Style = "font-weight: bold; text-align: left; ddo-char-set: 1"
    Me.Label9.Text = "Actual Costs"
    Me.Label9.Top = 1.598!
    Me.Label9.Width = 2.8!
    '
    'Label11
    '
    Me.Label11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label11.Height = 0.1979167!
    Me.Label11.HyperLink = Nothing
    Me.Label11.Left = 0.05!
    Me.Label11.Name = "Label11"
    Me.Label11.Style = "font-weight: bold"
    Me.Label11.Text = "Variance (Over) /Under"
    Me.Label11.Top = 1.798!
    Me.Label11.Width = 2.8!
    '
    'Label15
    '
    Me.Label15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label15.Height = 0.1979167!
    Me.Label15.HyperLink = Nothing
    Me.Label15.Left = 5.990006!
    Me.Label15.Name = "Label15"
    Me.Label15.Style = "font-weight: bold; text-align: center; ddo-char-set: 1"
    Me.Label15.Text = "GRAND TOTAL PROJECT"
    Me.Label15.Top = 1.188!
    Me.Label15.Width = 1.812!
    '
    'txtEstLabor
    '
    Me.txtEstLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstLabor.DataField = "EstLabor"
    Me.txtEstLabor.Height = 0.2!
    Me.txtEstLabor.Left = 2.990001!
    Me.txtEstLabor.Name = "txtEstLabor"
    Me.txtEstLabor.OutputFormat = resources.GetString("txtEstLabor.OutputFormat")
    Me.txtEstLabor.Style = "text-align: right"
    Me.txtEstLabor.Text = "EstLabor"
    Me.txtEstLabor.Top = 1.388!
    Me.txtEstLabor.Width = 1.5!
    '
    'txtActLaborGross
    '
    Me.txtActLaborGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActLaborGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActLaborGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActLaborGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActLaborGross.DataField = "ActLaborGross"
    Me.txtActLaborGross.Height = 0.2!
    Me.txtActLaborGross.Left = 2.99!
    Me.txtActLaborGross.Name = "txtActLaborGross"
    Me.txtActLaborGross.OutputFormat = resources.GetString("txtActLaborGross.OutputFormat")
    Me.txtActLaborGross.Style = "text-align: right"
    Me.txtActLaborGross.Text = "ActLaborGross"
    Me.txtActLaborGross.Top = 1.588!
    Me.txtActLaborGross.Width = 1.5!
    '
    'txtLaborVariance
    '
    Me.txtLaborVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborVariance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborVariance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborVariance.DataField = "LaborVariance"
    Me.txtLaborVariance.Height = 0.2!
    Me.txtLaborVariance.Left = 2.99!
    Me.txtLaborVariance.Name = "txtLaborVariance"
    Me.txtLaborVariance.OutputFormat = resources.GetString("txtLaborVariance.OutputFormat")
    Me.txtLaborVariance.Style = "text-align: right"
    Me.txtLaborVariance.Text = "LaborVariance"
    Me.txtLaborVariance.Top = 1.788!
    Me.txtLaborVariance.Width = 1.5!
    '
    'txtEstExpenses
    '
    Me.txtEstExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstExpenses.DataField = "EstExpenses"
    Me.txtEstExpenses.Height = 0.2!
    Me.txtEstExpenses.Left = 4.490006!
    Me.txtEstExpenses.Name = "txtEstExpenses"
    Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
    Me.txtEstExpenses.Style = "text-align: right"
    Me.txtEstExpenses.Text = "EstExpenses"
    Me.txtEstExpenses.Top = 1.388!
    Me.txtEstExpenses.Width = 1.5!
    '
    'txtActExpenses
    '
    Me.txtActExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActExpenses.DataField = "ActExpenses"
    Me.txtActExpenses.Height = 0.2!
    Me.txtActExpenses.Left = 4.490006!
    Me.txtActExpenses.Name = "txtActExpenses"
    Me.txtActExpenses.OutputFormat = resources.GetString("txtActExpenses.OutputFormat")
    Me.txtActExpenses.Style = "text-align: right"
    Me.txtActExpenses.Text = "ActExpenses"
    Me.txtActExpenses.Top = 1.588!
    Me.txtActExpenses.Width = 1.5!
    '
    'txtExpensesVariance
    '
    Me.txtExpensesVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensesVariance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensesVariance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensesVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensesVariance.DataField = "ExpensesVariance"
    Me.txtExpensesVariance.Height = 0.2!
    Me.txtExpensesVariance.Left = 4.490006!
    Me.txtExpensesVariance.Name = "txtExpensesVariance"
    Me.txtExpensesVariance.OutputFormat = resources.GetString("txtExpensesVariance.OutputFormat")
    Me.txtExpensesVariance.Style = "text-align: right"
    Me.txtExpensesVariance.Text = "ExpensesVariance"
    Me.txtExpensesVariance.Top = 1.788!
    Me.txtExpensesVariance.Width = 1.5!
    '
    'txtEstTotal
    '
    Me.txtEstTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstTotal.Height = 0.2!
    Me.txtEstTotal.Left = 5.990006!
    Me.txtEstTotal.Name = "txtEstTotal"
    Me.txtEstTotal.OutputFormat = resources.GetString("txtEstTotal.OutputFormat")
    Me.txtEstTotal.Style = "text-align: right"
    Me.txtEstTotal.Text = "EstTotal"
    Me.txtEstTotal.Top = 1.384!
    Me.txtEstTotal.Width = 1.812!
    '
    'txtActTotal
    '
    Me.txtActTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActTotal.Height = 0.2!
    Me.txtActTotal.Left = 5.990006!
    Me.txtActTotal.Name = "txtActTotal"
    Me.txtActTotal.OutputFormat = resources.GetString("txtActTotal.OutputFormat")
    Me.txtActTotal.Style = "text-align: right"
    Me.txtActTotal.Text = "ActTotal"
    Me.txtActTotal.Top = 1.588!
    Me.txtActTotal.Width = 1.812!
    '
    'txtVarianceTotal
    '
    Me.txtVarianceTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtVarianceTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtVarianceTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtVarianceTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtVarianceTotal.Height = 0.2!
    Me.txtVarianceTotal.Left = 5.990006!
    Me.txtVarianceTotal.Name = "txtVarianceTotal"
    Me.txtVarianceTotal.OutputFormat = resources.GetString("txtVarianceTotal.OutputFormat")
    Me.txtVarianceTotal.Style = "text-align: right"
    Me.txtVarianceTotal.Text = "VarianceTotal"
    Me.txtVarianceTotal.Top = 1.788!
    Me.txtVarianceTotal.Width = 1.812001!
    '
    'Label5
    '
    Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label5.Height = 0.1979167!
    Me.Label5.HyperLink = Nothing
    Me.Label5.Left = 0.05!
    Me.Label5.Name = "Label5"
    Me.Label5.Style = "font-weight: bold"
    Me.Label5.Text = "Billing:"
    Me.Label5.Top = 2.217!
    Me.Label5.Width = 2.8!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.CanShrink = True
    Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLaborTotal, Me.txtBilledAmountTotal, Me.txtExpenseTotal, Me.txtLaborPct, Me.txtExpensePct, Me.txtTotalPct, Me.Label10, Me.Label12, Me.txtActualLaborVarTotal, Me.txtEstimateLaborVarTotal, Me.txtActualExpenseVarTotal, Me.txtEstimateExpenseVarTotal, Me.txtActualVarTotal, Me.txtEstimateVarTotal, Me.Label14, Me.Label16})
    Me.GroupFooter1.Height = 1.25!
    Me.GroupFooter1.Name = "GroupFooter1"
    '
    'txtLaborTotal
    '
    Me.txtLaborTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborTotal.DataField = "BilledLabor"
    Me.txtLaborTotal.Height = 0.2!
    Me.txtLaborTotal.Left = 2.99!
    Me.txtLaborTotal.Name = "txtLaborTotal"
    Me.txtLaborTotal.OutputFormat = resources.GetString("txtLaborTotal.OutputFormat")
    Me.txtLaborTotal.Style = "text-align: right"
    Me.txtLaborTotal.SummaryGroup = "GroupHeader1"
    Me.txtLaborTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtLaborTotal.Text = "BilledLaborTotal"
    Me.txtLaborTotal.Top = 0.24!
    Me.txtLaborTotal.Width = 1.5!
    '
    'txtBilledAmountTotal
    '
    Me.txtBilledAmountTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmountTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmountTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmountTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBilledAmountTotal.DataField = "BilledAmount"
    Me.txtBilledAmountTotal.Height = 0.2!
    Me.txtBilledAmountTotal.Left = 5.990006!
    Me.txtBilledAmountTotal.Name = "txtBilledAmountTotal"
    Me.txtBilledAmountTotal.OutputFormat = resources.GetString("txtBilledAmountTotal.OutputFormat")
    Me.txtBilledAmountTotal.Style = "text-align: right"
    Me.txtBilledAmountTotal.SummaryGroup = "GroupHeader1"
    Me.txtBilledAmountTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtBilledAmountTotal.Text = "BilledAmountTotal"
    Me.txtBilledAmountTotal.Top = 0.24!
    Me.txtBilledAmountTotal.Width = 1.812!
    '
    'txtExpenseTotal
    '
    Me.txtExpenseTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpenseTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpenseTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpenseTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpenseTotal.DataField = "BilledExpense"
    Me.txtExpenseTotal.Height = 0.2!
    Me.txtExpenseTotal.Left = 4.490006!
    Me.txtExpenseTotal.Name = "txtExpenseTotal"
    Me.txtExpenseTotal.OutputFormat = resources.GetString("txtExpenseTotal.OutputFormat")
    Me.txtExpenseTotal.Style = "text-align: right"
    Me.txtExpenseTotal.SummaryGroup = "GroupHeader1"
    Me.txtExpenseTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtExpenseTotal.Text = "BilledExpenseTotal"
    Me.txtExpenseTotal.Top = 0.24!
    Me.txtExpenseTotal.Width = 1.5!
    '
    'txtLaborPct
    '
    Me.txtLaborPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtLaborPct.Height = 0.2!
    Me.txtLaborPct.Left = 2.99!
    Me.txtLaborPct.Name = "txtLaborPct"
    Me.txtLaborPct.OutputFormat = resources.GetString("txtLaborPct.OutputFormat")
    Me.txtLaborPct.Style = "text-align: right"
    Me.txtLaborPct.Text = "% Labor"
    Me.txtLaborPct.Top = 0.4399999!
    Me.txtLaborPct.Width = 1.5!
    '
    'txtExpensePct
    '
    Me.txtExpensePct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensePct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensePct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensePct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtExpensePct.Height = 0.2!
    Me.txtExpensePct.Left = 4.49!
    Me.txtExpensePct.Name = "txtExpensePct"
    Me.txtExpensePct.OutputFormat = resources.GetString("txtExpensePct.OutputFormat")
    Me.txtExpensePct.Style = "text-align: right"
    Me.txtExpensePct.Text = "% Expense"
    Me.txtExpensePct.Top = 0.4399999!
    Me.txtExpensePct.Width = 1.5!
    '
    'txtTotalPct
    '
    Me.txtTotalPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtTotalPct.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtTotalPct.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtTotalPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtTotalPct.Height = 0.2!
    Me.txtTotalPct.Left = 5.99!
    Me.txtTotalPct.Name = "txtTotalPct"
    Me.txtTotalPct.OutputFormat = resources.GetString("txtTotalPct.OutputFormat")
    Me.txtTotalPct.Style = "text-align: right"
    Me.txtTotalPct.Text = "% Total"
    Me.txtTotalPct.Top = 0.4399999!
    Me.txtTotalPct.Width = 1.812!
    '
    'Label10
    '
    Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label10.Height = 0.2!
    Me.Label10.HyperLink = Nothing
    Me.Label10.Left = 0.05000024!
    Me.Label10.Name = "Label10"
    Me.Label10.Style = "font-weight: bold; text-align: left; ddo-char-set: 1"
    Me.Label10.Text = "Balance Remaining to Bill vs Actual Cost"
    Me.Label10.Top = 0.8429998!
    Me.Label10.Width = 2.8!
    '
    'Label12
    '
    Me.Label12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label12.Height = 0.2!
    Me.Label12.HyperLink = Nothing
    Me.Label12.Left = 0.05000024!
    Me.Label12.Name = "Label12"
    Me.Label12.Style = "font-weight: bold; text-align: left; ddo-char-set: 1"
    Me.Label12.Text = "Balance Remaining to Bill vs Estimate"
    Me.Label12.Top = 1.043!
    Me.Label12.Width = 2.8!
    '
    'txtActualLaborVarTotal
    '
    Me.txtActualLaborVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualLaborVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualLaborVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualLaborVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualLaborVarTotal.CanGrow = False
    Me.txtActualLaborVarTotal.Height = 0.2!
    Me.txtActualLaborVarTotal.Left = 2.99!
    Me.txtActualLaborVarTotal.Name = "txtActualLaborVarTotal"
    Me.txtActualLaborVarTotal.OutputFormat = resources.GetString("txtActualLaborVarTotal.OutputFormat")
    Me.txtActualLaborVarTotal.Style = "text-align: right"
    Me.txtActualLaborVarTotal.Text = "ActualLaborVarTotal"
    Me.txtActualLaborVarTotal.Top = 0.8429998!
    Me.txtActualLaborVarTotal.Width = 1.5!
    '
    'txtEstimateLaborVarTotal
    '
    Me.txtEstimateLaborVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateLaborVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateLaborVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateLaborVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateLaborVarTotal.CanGrow = False
    Me.txtEstimateLaborVarTotal.Height = 0.2!
    Me.txtEstimateLaborVarTotal.Left = 2.99!
    Me.txtEstimateLaborVarTotal.Name = "txtEstimateLaborVarTotal"
    Me.txtEstimateLaborVarTotal.OutputFormat = resources.GetString("txtEstimateLaborVarTotal.OutputFormat")
    Me.txtEstimateLaborVarTotal.Style = "text-align: right"
    Me.txtEstimateLaborVarTotal.Text = "EstimateLaborVarTotal"
    Me.txtEstimateLaborVarTotal.Top = 1.043!
    Me.txtEstimateLaborVarTotal.Width = 1.5!
    '
    'txtActualExpenseVarTotal
    '
    Me.txtActualExpenseVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualExpenseVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualExpenseVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualExpenseVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualExpenseVarTotal.CanGrow = False
    Me.txtActualExpenseVarTotal.Height = 0.2!
    Me.txtActualExpenseVarTotal.Left = 4.49!
    Me.txtActualExpenseVarTotal.Name = "txtActualExpenseVarTotal"
    Me.txtActualExpenseVarTotal.OutputFormat = resources.GetString("txtActualExpenseVarTotal.OutputFormat")
    Me.txtActualExpenseVarTotal.Style = "text-align: right"
    Me.txtActualExpenseVarTotal.Text = "ActualExpenseVarTotal"
    Me.txtActualExpenseVarTotal.Top = 0.8429998!
    Me.txtActualExpenseVarTotal.Width = 1.5!
    '
    'txtEstimateExpenseVarTotal
    '
    Me.txtEstimateExpenseVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateExpenseVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateExpenseVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateExpenseVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateExpenseVarTotal.CanGrow = False
    Me.txtEstimateExpenseVarTotal.Height = 0.2!
    Me.txtEstimateExpenseVarTotal.Left = 4.49!
    Me.txtEstimateExpenseVarTotal.Name = "txtEstimateExpenseVarTotal"
    Me.txtEstimateExpenseVarTotal.OutputFormat = resources.GetString("txtEstimateExpenseVarTotal.OutputFormat")
    Me.txtEstimateExpenseVarTotal.Style = "text-align: right"
    Me.txtEstimateExpenseVarTotal.Text = "EstimateExpenseVarTotal"
    Me.txtEstimateExpenseVarTotal.Top = 1.043!
    Me.txtEstimateExpenseVarTotal.Width = 1.5!
    '
    'txtActualVarTotal
    '
    Me.txtActualVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualVarTotal.CanGrow = False
    Me.txtActualVarTotal.Height = 0.2!
    Me.txtActualVarTotal.Left = 5.99!
    Me.txtActualVarTotal.Name = "txtActualVarTotal"
    Me.txtActualVarTotal.OutputFormat = resources.GetString("txtActualVarTotal.OutputFormat")
    Me.txtActualVarTotal.Style = "text-align: right"
    Me.txtActualVarTotal.Text = "ActualVarTotal"
    Me.txtActualVarTotal.Top = 0.8429998!
    Me.txtActualVarTotal.Width = 1.812!
    '
    'txtEstimateVarTotal
    '
    Me.txtEstimateVarTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateVarTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateVarTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateVarTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtEstimateVarTotal.CanGrow = False
    Me.txtEstimateVarTotal.Height = 0.2!
    Me.txtEstimateVarTotal.Left = 5.99!
    Me.txtEstimateVarTotal.Name = "txtEstimateVarTotal"
    Me.txtEstimateVarTotal.OutputFormat = resources.GetString("txtEstimateVarTotal.OutputFormat")
    Me.txtEstimateVarTotal.Style = "text-align: right"
    Me.txtEstimateVarTotal.Text = "EstimateVarTotal"
    Me.txtEstimateVarTotal.Top = 1.043!
    Me.txtEstimateVarTotal.Width = 1.812!
    '
    'Label14
    '
    Me.Label14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label14.Height = 0.1979167!
    Me.Label14.HyperLink = Nothing
    Me.Label14.Left = 0.05000019!
    Me.Label14.Name = "Label14"
    Me.Label14.Style = "font-weight: bold"
    Me.Label14.Text = "Total Billed"
    Me.Label14.Top = 0.24!
    Me.Label14.Width = 2.8!
    '
    'Label16
    '
    Me.Label16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label16.Height = 0.1979167!
    Me.Label16.HyperLink = Nothing
    Me.Label16.Left = 0.05000019!
    Me.Label16.Name = "Label16"
    Me.Label16.Style = "font-weight: bold"
    Me.Label16.Text = "% of Latest Budget Billed"
    Me.Label16.Top = 0.4419999!
    Me.Label16.Width = 2.8!
    '
    'rptProjectReconciliationSummary
    '
    Me.MasterReport = False
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 8.021!
    Me.Sections.Add(Me.ReportHeader)
    Me.Sections.Add(Me.PageHeader)
    Me.Sections.Add(Me.GroupHeader1)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.GroupFooter1)
    Me.Sections.Add(Me.PageFooter)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; " &
            "font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
    CType(Me.txtBilledAmount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBilledLabor, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBilledExpense, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtClientNotes, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPrimaryContactName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtClientProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtReportDate, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstLabor, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtLaborVariance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActExpenses, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtExpensesVariance, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtVarianceTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtLaborTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBilledAmountTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtExpenseTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtLaborPct, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtExpensePct, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtTotalPct, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualLaborVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstimateLaborVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualExpenseVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstimateExpenseVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEstimateVarTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub
  Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
  Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Private WithEvents txtBilledAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtBilledLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents txtClientNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
  Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtPrimaryContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtClientProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtReportDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents txtEstLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtActLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtLaborVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtActExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtExpensesVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtEstTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtActTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtVarianceTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
  Private WithEvents txtLaborTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtBilledAmountTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents txtBilledExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtExpenseTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtLaborPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtExpensePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtTotalPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents txtActualLaborVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtEstimateLaborVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtActualExpenseVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtEstimateExpenseVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtActualVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents txtEstimateVarTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private WithEvents Label16 As GrapeCity.ActiveReports.SectionReportModel.Label
End Class
