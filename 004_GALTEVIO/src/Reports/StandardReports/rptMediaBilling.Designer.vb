Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptMediaBilling
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer

    'It can be modified using the ActiveReports Designer.

    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOrderProgram = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUnbilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEstimateName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAcctMgr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblWorksheet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrderProgram = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAcctMgr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceDetails = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWorksheet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTNetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtCompanyName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblTopLabel,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtConditions,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblOrderNumber,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblLineNumber,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblStartDate,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblEndDate,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblOrderProgram,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblUnbilledAmount,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblEstimateName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblAcctMgr,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblWorksheet,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtOrderNumber,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtLineNumber,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtEstimateName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtStartDate,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtEndDate,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtOrderProgram,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtUnbilledAmount,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtAcctMgr,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtInvoiceDetails,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtWorksheet,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label18,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtPageNumber,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label19,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtPageCount,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtDatePrinted,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox18,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtGTNetInvoiced,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtHeader1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox15,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtFooter1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox17,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtHeader2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox13,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtFooter2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox16,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtHeader3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox19,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox21,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtFooter3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = true
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.lblTopLabel, Me.txtConditions, Me.lblOrderNumber, Me.lblLineNumber, Me.lblName, Me.lblStartDate, Me.lblEndDate, Me.lblOrderProgram, Me.lblUnbilledAmount, Me.lblEstimateName, Me.lblAcctMgr, Me.lblWorksheet, Me.Label1, Me.Label2})
        Me.PageHeader1.Height = 0.844!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2!
        Me.txtCompanyName.Left = 0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0!
        Me.txtCompanyName.Width = 10.389!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.21875!
        Me.lblTopLabel.Left = 0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-size: 12pt; font-weight: bold; vertical-align: middle"
        Me.lblTopLabel.Text = "Media Billing Report"
        Me.lblTopLabel.Top = 0.2291667!
        Me.lblTopLabel.Width = 3.421875!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = true
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 0!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: normal; text-align: left; vertical-align: middle; d"& _ 
    "do-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.48!
        Me.txtConditions.Width = 10.389!
        '
        'lblOrderNumber
        '
        Me.lblOrderNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Height = 0.15625!
        Me.lblOrderNumber.Left = 0!
        Me.lblOrderNumber.Name = "lblOrderNumber"
        Me.lblOrderNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblOrderNumber.Text = "Order #"
        Me.lblOrderNumber.Top = 0.647!
        Me.lblOrderNumber.Width = 0.738!
        '
        'lblLineNumber
        '
        Me.lblLineNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Height = 0.15625!
        Me.lblLineNumber.Left = 0.738!
        Me.lblLineNumber.Name = "lblLineNumber"
        Me.lblLineNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblLineNumber.Text = "Line #"
        Me.lblLineNumber.Top = 0.647!
        Me.lblLineNumber.Width = 0.4!
        '
        'lblName
        '
        Me.lblName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Height = 0.15625!
        Me.lblName.Left = 2.588!
        Me.lblName.Name = "lblName"
        Me.lblName.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblName.Text = "Pub/Station ID"
        Me.lblName.Top = 0.647!
        Me.lblName.Width = 1.45!
        '
        'lblStartDate
        '
        Me.lblStartDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblStartDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblStartDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblStartDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblStartDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Height = 0.15625!
        Me.lblStartDate.Left = 4.039001!
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblStartDate.Text = "Start Date"
        Me.lblStartDate.Top = 0.647!
        Me.lblStartDate.Width = 0.74!
        '
        'lblEndDate
        '
        Me.lblEndDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEndDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEndDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEndDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEndDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Height = 0.15625!
        Me.lblEndDate.Left = 4.775!
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblEndDate.Text = "End Date"
        Me.lblEndDate.Top = 0.647!
        Me.lblEndDate.Width = 0.74!
        '
        'lblOrderProgram
        '
        Me.lblOrderProgram.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderProgram.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderProgram.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderProgram.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderProgram.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderProgram.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderProgram.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblOrderProgram.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderProgram.Height = 0.15625!
        Me.lblOrderProgram.Left = 6.965!
        Me.lblOrderProgram.Name = "lblOrderProgram"
        Me.lblOrderProgram.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblOrderProgram.Text = "Program"
        Me.lblOrderProgram.Top = 0.647!
        Me.lblOrderProgram.Width = 0.9940007!
        '
        'lblUnbilledAmount
        '
        Me.lblUnbilledAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUnbilledAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUnbilledAmount.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUnbilledAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUnbilledAmount.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUnbilledAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUnbilledAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUnbilledAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUnbilledAmount.Height = 0.15625!
        Me.lblUnbilledAmount.Left = 9.422001!
        Me.lblUnbilledAmount.Name = "lblUnbilledAmount"
        Me.lblUnbilledAmount.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblUnbilledAmount.Text = "Unbilled Amount"
        Me.lblUnbilledAmount.Top = 0.647!
        Me.lblUnbilledAmount.Width = 0.9665001!
        '
        'lblEstimateName
        '
        Me.lblEstimateName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEstimateName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstimateName.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEstimateName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstimateName.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEstimateName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstimateName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblEstimateName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstimateName.Height = 0.15625!
        Me.lblEstimateName.Left = 1.138!
        Me.lblEstimateName.Name = "lblEstimateName"
        Me.lblEstimateName.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblEstimateName.Text = "Estimate"
        Me.lblEstimateName.Top = 0.647!
        Me.lblEstimateName.Width = 1.45!
        '
        'lblAcctMgr
        '
        Me.lblAcctMgr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblAcctMgr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAcctMgr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblAcctMgr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAcctMgr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblAcctMgr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAcctMgr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblAcctMgr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAcctMgr.Height = 0.15625!
        Me.lblAcctMgr.Left = 5.515!
        Me.lblAcctMgr.Name = "lblAcctMgr"
        Me.lblAcctMgr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblAcctMgr.Text = "Account Manager"
        Me.lblAcctMgr.Top = 0.647!
        Me.lblAcctMgr.Width = 1.45!
        '
        'lblWorksheet
        '
        Me.lblWorksheet.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblWorksheet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblWorksheet.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblWorksheet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblWorksheet.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblWorksheet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblWorksheet.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblWorksheet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblWorksheet.Height = 0.15625!
        Me.lblWorksheet.Left = 10.389!
        Me.lblWorksheet.Name = "lblWorksheet"
        Me.lblWorksheet.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.lblWorksheet.Text = "WS #"
        Me.lblWorksheet.Top = 0.647!
        Me.lblWorksheet.Visible = false
        Me.lblWorksheet.Width = 0.5510001!
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtOrderNumber, Me.txtLineNumber, Me.txtEstimateName, Me.txtName, Me.txtStartDate, Me.txtEndDate, Me.txtOrderProgram, Me.txtUnbilledAmount, Me.txtAcctMgr, Me.txtInvoiceDetails, Me.txtWorksheet, Me.TextBox1, Me.TextBox2})
        Me.Detail1.Height = 0.2611111!
        Me.Detail1.KeepTogether = true
        Me.Detail1.Name = "Detail1"
        '
        'txtOrderNumber
        '
        Me.txtOrderNumber.DataField = "PurchaseOrderNumber"
        Me.txtOrderNumber.Height = 0.2!
        Me.txtOrderNumber.Left = 0!
        Me.txtOrderNumber.Name = "txtOrderNumber"
        Me.txtOrderNumber.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtOrderNumber.Text = Nothing
        Me.txtOrderNumber.Top = 0!
        Me.txtOrderNumber.Width = 0.738!
        '
        'txtLineNumber
        '
        Me.txtLineNumber.DataField = "LineAdjustment"
        Me.txtLineNumber.Height = 0.2!
        Me.txtLineNumber.Left = 0.738!
        Me.txtLineNumber.Name = "txtLineNumber"
        Me.txtLineNumber.Style = "font-size: 8.25pt; text-align: center; ddo-char-set: 0"
        Me.txtLineNumber.Text = Nothing
        Me.txtLineNumber.Top = 0!
        Me.txtLineNumber.Width = 0.4000001!
        '
        'txtEstimateName
        '
        Me.txtEstimateName.DataField = "EstimateName"
        Me.txtEstimateName.Height = 0.2!
        Me.txtEstimateName.Left = 1.138!
        Me.txtEstimateName.Name = "txtEstimateName"
        Me.txtEstimateName.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtEstimateName.Text = Nothing
        Me.txtEstimateName.Top = 0!
        Me.txtEstimateName.Width = 1.45!
        '
        'txtName
        '
        Me.txtName.DataField = "MediaID"
        Me.txtName.Height = 0.2!
        Me.txtName.Left = 2.597!
        Me.txtName.Name = "txtName"
        Me.txtName.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0!
        Me.txtName.Width = 1.45!
        '
        'txtStartDate
        '
        Me.txtStartDate.DataField = "DetailOrderDate"
        Me.txtStartDate.Height = 0.2!
        Me.txtStartDate.Left = 4.047!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.OutputFormat = "d"
        Me.txtStartDate.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtStartDate.Text = Nothing
        Me.txtStartDate.Top = 0!
        Me.txtStartDate.Width = 0.74!
        '
        'txtEndDate
        '
        Me.txtEndDate.DataField = "DetailOrderEndDate"
        Me.txtEndDate.Height = 0.2!
        Me.txtEndDate.Left = 4.799!
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.OutputFormat = "d"
        Me.txtEndDate.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtEndDate.Text = Nothing
        Me.txtEndDate.Top = 0!
        Me.txtEndDate.Width = 0.74!
        '
        'txtOrderProgram
        '
        Me.txtOrderProgram.DataField = "OrderProgram"
        Me.txtOrderProgram.Height = 0.2!
        Me.txtOrderProgram.Left = 6.965!
        Me.txtOrderProgram.Name = "txtOrderProgram"
        Me.txtOrderProgram.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtOrderProgram.Text = Nothing
        Me.txtOrderProgram.Top = 0!
        Me.txtOrderProgram.Width = 0.9940007!
        '
        'txtUnbilledAmount
        '
        Me.txtUnbilledAmount.DataField = "UnbilledAmount"
        Me.txtUnbilledAmount.Height = 0.2!
        Me.txtUnbilledAmount.Left = 9.422001!
        Me.txtUnbilledAmount.Name = "txtUnbilledAmount"
        Me.txtUnbilledAmount.OutputFormat = "c"
        Me.txtUnbilledAmount.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.txtUnbilledAmount.Text = Nothing
        Me.txtUnbilledAmount.Top = 0!
        Me.txtUnbilledAmount.Width = 0.9670002!
        '
        'txtAcctMgr
        '
        Me.txtAcctMgr.DataField = "AccountManager"
        Me.txtAcctMgr.Height = 0.2!
        Me.txtAcctMgr.Left = 5.539!
        Me.txtAcctMgr.Name = "txtAcctMgr"
        Me.txtAcctMgr.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtAcctMgr.Text = Nothing
        Me.txtAcctMgr.Top = 0!
        Me.txtAcctMgr.Width = 1.45!
        '
        'txtInvoiceDetails
        '
        Me.txtInvoiceDetails.DataField = "InvoiceDetails"
        Me.txtInvoiceDetails.Height = 0.2!
        Me.txtInvoiceDetails.Left = 0.28!
        Me.txtInvoiceDetails.Name = "txtInvoiceDetails"
        Me.txtInvoiceDetails.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.txtInvoiceDetails.Text = Nothing
        Me.txtInvoiceDetails.Top = 0.2!
        Me.txtInvoiceDetails.Width = 2.588!
        '
        'txtWorksheet
        '
        Me.txtWorksheet.DataField = "WorksheetID"
        Me.txtWorksheet.Height = 0.2!
        Me.txtWorksheet.Left = 10.389!
        Me.txtWorksheet.Name = "txtWorksheet"
        Me.txtWorksheet.Style = "font-size: 8.25pt; text-align: center; ddo-char-set: 0"
        Me.txtWorksheet.Text = Nothing
        Me.txtWorksheet.Top = 0!
        Me.txtWorksheet.Visible = false
        Me.txtWorksheet.Width = 0.6080012!
        '
        'PageFooter1
        '
        Me.PageFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label18, Me.txtPageNumber, Me.Label19, Me.txtPageCount, Me.txtDatePrinted})
        Me.PageFooter1.Height = 0.1354167!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.922!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0!
        Me.Label18.Width = 0.375!
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 3.32825!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0!
        Me.txtPageNumber.Width = 0.40625!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.797!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0!
        Me.Label19.Width = 0.1875!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 4.047!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0!
        Me.txtPageCount.Width = 0.9375!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 7.781375!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox18, Me.txtGTNetInvoiced})
        Me.ReportFooter1.Height = 0.21875!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'TextBox18
        '
        Me.TextBox18.Height = 0.1765832!
        Me.TextBox18.Left = 7.854667!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 8.25pt; font-weight: bold; text-align: right; vertical-"& _ 
    "align: middle; ddo-char-set: 0"
        Me.TextBox18.Text = "Totals"
        Me.TextBox18.Top = 0.01041679!
        Me.TextBox18.Width = 0.9583333!
        '
        'txtGTNetInvoiced
        '
        Me.txtGTNetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTNetInvoiced.DataField = "UnbilledAmount"
        Me.txtGTNetInvoiced.Height = 0.1875!
        Me.txtGTNetInvoiced.Left = 9.422001!
        Me.txtGTNetInvoiced.Name = "txtGTNetInvoiced"
        Me.txtGTNetInvoiced.OutputFormat = "c"
        Me.txtGTNetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGTNetInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTNetInvoiced.Text = Nothing
        Me.txtGTNetInvoiced.Top = 0!
        Me.txtGTNetInvoiced.Width = 0.9669998!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.1770833!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.2!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 6.965!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox15, Me.txtFooter1, Me.TextBox17})
        Me.GroupFooter1.Height = 0.2083333!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'TextBox15
        '
        Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.DataField = "UnbilledAmount"
        Me.TextBox15.Height = 0.2!
        Me.TextBox15.Left = 9.422001!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = "c"
        Me.TextBox15.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.TextBox15.SummaryGroup = "GroupHeader1"
        Me.TextBox15.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox15.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0!
        Me.TextBox15.Width = 0.967!
        '
        'txtFooter1
        '
        Me.txtFooter1.Height = 0.2!
        Me.txtFooter1.Left = 1.598!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0!
        Me.txtFooter1.Width = 5.827!
        '
        'TextBox17
        '
        Me.TextBox17.Height = 0.2!
        Me.TextBox17.Left = 0.46!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.TextBox17.Text = "Subtotal for"
        Me.TextBox17.Top = 0!
        Me.TextBox17.Width = 1.138!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.2!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.2!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0!
        Me.txtHeader2.Width = 6.965!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox13, Me.txtFooter2, Me.TextBox16})
        Me.GroupFooter2.Height = 0.2125!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'TextBox13
        '
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.DataField = "UnbilledAmount"
        Me.TextBox13.Height = 0.2!
        Me.TextBox13.Left = 9.422001!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = "c"
        Me.TextBox13.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.TextBox13.SummaryGroup = "GroupHeader2"
        Me.TextBox13.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0!
        Me.TextBox13.Width = 0.967!
        '
        'txtFooter2
        '
        Me.txtFooter2.Height = 0.2!
        Me.txtFooter2.Left = 1.418!
        Me.txtFooter2.Name = "txtFooter2"
        Me.txtFooter2.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtFooter2.Text = Nothing
        Me.txtFooter2.Top = 0!
        Me.txtFooter2.Width = 5.827!
        '
        'TextBox16
        '
        Me.TextBox16.Height = 0.2!
        Me.TextBox16.Left = 0.28!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.TextBox16.Text = "Subtotal for"
        Me.TextBox16.Top = 9.313226E-10!
        Me.TextBox16.Width = 1.138!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.Height = 0.2!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.Height = 0.2!
        Me.txtHeader3.Left = 0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0!
        Me.txtHeader3.Width = 6.965!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox19, Me.TextBox21, Me.txtFooter3})
        Me.GroupFooter3.Height = 0.2079167!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'TextBox19
        '
        Me.TextBox19.Height = 0.2!
        Me.TextBox19.Left = 0.14!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.TextBox19.Text = "Subtotal for"
        Me.TextBox19.Top = 0!
        Me.TextBox19.Width = 1.138!
        '
        'TextBox21
        '
        Me.TextBox21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.DataField = "UnbilledAmount"
        Me.TextBox21.Height = 0.2!
        Me.TextBox21.Left = 9.422001!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = "c"
        Me.TextBox21.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.TextBox21.SummaryGroup = "GroupHeader3"
        Me.TextBox21.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0!
        Me.TextBox21.Width = 0.967!
        '
        'txtFooter3
        '
        Me.txtFooter3.Height = 0.2!
        Me.txtFooter3.Left = 1.278!
        Me.txtFooter3.Name = "txtFooter3"
        Me.txtFooter3.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtFooter3.Text = Nothing
        Me.txtFooter3.Top = 0!
        Me.txtFooter3.Width = 5.827!
        '
        'Label1
        '
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label1.Height = 0.15625!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 7.959001!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.Label1.Text = "Plan ID"
        Me.Label1.Top = 0.647!
        Me.Label1.Width = 0.5529985!
        '
        'Label2
        '
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Height = 0.15625!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 8.512!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al"& _ 
    "ign: middle; ddo-char-set: 1"
        Me.Label2.Text = "Plan Name"
        Me.Label2.Top = 0.647!
        Me.Label2.Width = 0.9099998!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "PlanID"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 7.959001!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8.25pt"
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 0.5529985!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "PlanName"
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 8.512!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 8.25pt"
        Me.TextBox2.Top = 0!
        Me.TextBox2.Width = 0.9099998!
        '
        'rptMediaBilling
        '
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.11263!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size:"& _ 
            " 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtCompanyName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblTopLabel,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtConditions,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblOrderNumber,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblLineNumber,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblStartDate,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblEndDate,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblOrderProgram,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblUnbilledAmount,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblEstimateName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblAcctMgr,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblWorksheet,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtOrderNumber,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtLineNumber,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtEstimateName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtStartDate,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtEndDate,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtOrderProgram,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtUnbilledAmount,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtAcctMgr,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtInvoiceDetails,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtWorksheet,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label18,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtPageNumber,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label19,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtPageCount,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtDatePrinted,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox18,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtGTNetInvoiced,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtHeader1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox15,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtFooter1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox17,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtHeader2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox13,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtFooter2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox16,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtHeader3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox19,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox21,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtFooter3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents txtOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblOrderProgram As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUnbilledAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblEstimateName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrderProgram As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUnbilledAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGTNetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblAcctMgr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAcctMgr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoiceDetails As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblWorksheet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWorksheet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
