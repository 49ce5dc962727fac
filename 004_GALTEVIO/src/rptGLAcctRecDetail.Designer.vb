<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptGLAcctRecDetail
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'Report overrides Dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptGLAcctRecDetail))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEntity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTransactionDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtReference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMemo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtAmountTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtBalanceTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEntity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTransactionDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmountTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalanceTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.txtEntity, Me.txtTransactionDate, Me.txtReference, Me.txtMemo, Me.txtBalance})
        Me.Detail1.Height = 0.24!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtAmount
        '
        Me.txtAmount.DataField = "Amount"
        Me.txtAmount.Height = 0.2!
        Me.txtAmount.Left = 4.95!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "font-size: 8.25pt; text-align: right"
        Me.txtAmount.Text = "Amount"
        Me.txtAmount.Top = 0.04!
        Me.txtAmount.Width = 1.1!
        '
        'txtEntity
        '
        Me.txtEntity.DataField = "Entity"
        Me.txtEntity.Height = 0.2!
        Me.txtEntity.Left = 0.13!
        Me.txtEntity.Name = "txtEntity"
        Me.txtEntity.Style = "font-size: 8.25pt"
        Me.txtEntity.Text = "Entity"
        Me.txtEntity.Top = 0.04!
        Me.txtEntity.Width = 0.75!
        '
        'txtTransactionDate
        '
        Me.txtTransactionDate.DataField = "TransactionDate"
        Me.txtTransactionDate.Height = 0.2!
        Me.txtTransactionDate.Left = 0.93!
        Me.txtTransactionDate.Name = "txtTransactionDate"
        Me.txtTransactionDate.OutputFormat = resources.GetString("txtTransactionDate.OutputFormat")
        Me.txtTransactionDate.Style = "font-size: 8.25pt; text-align: center"
        Me.txtTransactionDate.Text = "TransactionDate"
        Me.txtTransactionDate.Top = 0.04!
        Me.txtTransactionDate.Width = 0.75!
        '
        'txtReference
        '
        Me.txtReference.DataField = "Reference"
        Me.txtReference.Height = 0.2!
        Me.txtReference.Left = 1.73!
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Style = "font-size: 8.25pt"
        Me.txtReference.Text = "Reference"
        Me.txtReference.Top = 0.04!
        Me.txtReference.Width = 1.6!
        '
        'txtMemo
        '
        Me.txtMemo.DataField = "Memo"
        Me.txtMemo.Height = 0.2!
        Me.txtMemo.Left = 3.39!
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.Style = "font-size: 8.25pt"
        Me.txtMemo.Text = "Memo"
        Me.txtMemo.Top = 0.04!
        Me.txtMemo.Width = 1.5!
        '
        'txtBalance
        '
        Me.txtBalance.DataField = "Amount"
        Me.txtBalance.Height = 0.2!
        Me.txtBalance.Left = 6.1!
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.OutputFormat = resources.GetString("txtBalance.OutputFormat")
        Me.txtBalance.Style = "font-size: 8.25pt; text-align: right"
        Me.txtBalance.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBalance.Text = "Balance"
        Me.txtBalance.Top = 0.04!
        Me.txtBalance.Width = 1.1!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmountTotal, Me.Line1, Me.Line2, Me.txtBalanceTotal, Me.txtTotal})
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'txtAmountTotal
        '
        Me.txtAmountTotal.DataField = "Amount"
        Me.txtAmountTotal.Height = 0.2!
        Me.txtAmountTotal.Left = 4.95!
        Me.txtAmountTotal.Name = "txtAmountTotal"
        Me.txtAmountTotal.OutputFormat = resources.GetString("txtAmountTotal.OutputFormat")
        Me.txtAmountTotal.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtAmountTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtAmountTotal.Text = "Amount"
        Me.txtAmountTotal.Top = 0.05!
        Me.txtAmountTotal.Width = 1.1!
        '
        'Line1
        '
        Me.Line1.Height = 3.725291E-09!
        Me.Line1.Left = 4.95!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.0!
        Me.Line1.Width = 1.1!
        Me.Line1.X1 = 4.95!
        Me.Line1.X2 = 6.05!
        Me.Line1.Y1 = 0.0!
        Me.Line1.Y2 = 3.725291E-09!
        '
        'Line2
        '
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 6.12!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.0!
        Me.Line2.Width = 1.1!
        Me.Line2.X1 = 6.12!
        Me.Line2.X2 = 7.22!
        Me.Line2.Y1 = 0.0!
        Me.Line2.Y2 = 0.0!
        '
        'txtBalanceTotal
        '
        Me.txtBalanceTotal.DataField = "Amount"
        Me.txtBalanceTotal.Height = 0.2!
        Me.txtBalanceTotal.Left = 6.1!
        Me.txtBalanceTotal.Name = "txtBalanceTotal"
        Me.txtBalanceTotal.OutputFormat = resources.GetString("txtBalanceTotal.OutputFormat")
        Me.txtBalanceTotal.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtBalanceTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBalanceTotal.Text = "Balance"
        Me.txtBalanceTotal.Top = 0.05!
        Me.txtBalanceTotal.Width = 1.1!
        '
        'txtTotal
        '
        Me.txtTotal.Height = 0.2!
        Me.txtTotal.Left = 0.114!
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.txtTotal.Style = "font-size: 8.25pt"
        Me.txtTotal.Text = "Total"
        Me.txtTotal.Top = 0.05!
        Me.txtTotal.Width = 3.59!
        '
        'rptGLAcctRecDetail
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.25!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
                    "l; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEntity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTransactionDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmountTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalanceTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEntity As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTransactionDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtReference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMemo As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents txtAmountTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtBalanceTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
