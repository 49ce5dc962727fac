Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

    Partial Public Class rptBillingWorksheet
        Inherits ActiveReportBase


        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheet))
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.srCosts = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNetCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.l1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
            Me.txtGrandTotalQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalBillableCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalAmountBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalUnbilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalUnbilledLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrandTotalLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtTotalQuanitity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalBillableCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalAmountBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalUnbilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalUnbilledLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ProjectHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtProjectStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCustomerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtAccountManagerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCurrency = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ProjectFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.ProjectHeaderSummary = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
            Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.txtCurrencySummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ProjectFooterSummary = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtGroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtTotalQuanitity2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalCost2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalBillableCost2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalAmountBilled2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalUnbilledAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalLabel2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalUnbilledLabel2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.l1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalBillableCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalAmountBilled, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalUnbilledAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalUnbilledLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalQuanitity, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalBillableCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalAmountBilled, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalUnbilledAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalUnbilledLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjectStatus, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAccountManagerName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCurrencySummary, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGroupHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalQuanitity2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalCost2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalBillableCost2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalAmountBilled2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalUnbilledAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalLabel2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalUnbilledLabel2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srCosts})
            Me.Detail.Height = 1.385417!
            Me.Detail.Name = "Detail"
            '
            'srCosts
            '
            Me.srCosts.CloseBorder = False
            Me.srCosts.Height = 0.125!
            Me.srCosts.Left = 0!
            Me.srCosts.Name = "srCosts"
            Me.srCosts.Report = Nothing
            Me.srCosts.Tag = "detail"
            Me.srCosts.Top = 0!
            Me.srCosts.Width = 10.5!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtStatus, Me.l2, Me.l3, Me.l4, Me.l5, Me.txtNetCost, Me.l7, Me.txtBilled, Me.l9, Me.l1, Me.TextBox40})
            Me.PageHeader.Height = 0.2854167!
            Me.PageHeader.Name = "PageHeader"
            '
            'txtStatus
            '
            Me.txtStatus.Height = 0.15625!
            Me.txtStatus.Left = 9.0!
            Me.txtStatus.Name = "txtStatus"
            Me.txtStatus.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.txtStatus.Tag = "detail"
            Me.txtStatus.Text = "Status"
            Me.txtStatus.Top = 0.031!
            Me.txtStatus.Width = 0.8!
            '
            'l2
            '
            Me.l2.Height = 0.15625!
            Me.l2.Left = 0.55!
            Me.l2.Name = "l2"
            Me.l2.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l2.Tag = "detail"
            Me.l2.Text = "Type"
            Me.l2.Top = 0.031!
            Me.l2.Width = 0.8!
            '
            'l3
            '
            Me.l3.Height = 0.156!
            Me.l3.Left = 2.15!
            Me.l3.Name = "l3"
            Me.l3.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l3.Tag = "detail"
            Me.l3.Text = "Date"
            Me.l3.Top = 0.031!
            Me.l3.Width = 0.8!
            '
            'l4
            '
            Me.l4.Height = 0.15625!
            Me.l4.Left = 2.95!
            Me.l4.Name = "l4"
            Me.l4.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l4.Tag = "detail"
            Me.l4.Text = "Description"
            Me.l4.Top = 0.031!
            Me.l4.Width = 1.7!
            '
            'l5
            '
            Me.l5.Height = 0.15625!
            Me.l5.Left = 4.65!
            Me.l5.Name = "l5"
            Me.l5.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l5.Tag = "detail"
            Me.l5.Text = "Quantity"
            Me.l5.Top = 0.031!
            Me.l5.Width = 0.8!
            '
            'txtNetCost
            '
            Me.txtNetCost.Height = 0.15625!
            Me.txtNetCost.Left = 5.45!
            Me.txtNetCost.Name = "txtNetCost"
            Me.txtNetCost.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.txtNetCost.Tag = "detail"
            Me.txtNetCost.Text = "Net Cost"
            Me.txtNetCost.Top = 0.031!
            Me.txtNetCost.Width = 0.8!
            '
            'l7
            '
            Me.l7.Height = 0.15625!
            Me.l7.Left = 6.25!
            Me.l7.Name = "l7"
            Me.l7.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l7.Tag = "detail"
            Me.l7.Text = "Gross Amount"
            Me.l7.Top = 0.031!
            Me.l7.Width = 0.8!
            '
            'txtBilled
            '
            Me.txtBilled.Height = 0.15625!
            Me.txtBilled.Left = 7.05!
            Me.txtBilled.Name = "txtBilled"
            Me.txtBilled.Style = "font-size: 7pt; text-align: center; vertical-align: middle; white-space: nowrap;" & _
                " ddo-char-set: 1; ddo-wrap-mode: nowrap"
            Me.txtBilled.Tag = "detail"
            Me.txtBilled.Text = "Billed"
            Me.txtBilled.Top = 0.031!
            Me.txtBilled.Width = 0.8!
            '
            'l9
            '
            Me.l9.Height = 0.15625!
            Me.l9.Left = 8.0!
            Me.l9.Name = "l9"
            Me.l9.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l9.Tag = "detail"
            Me.l9.Text = "Invoice Number"
            Me.l9.Top = 0.031!
            Me.l9.Width = 1.0!
            '
            'l1
            '
            Me.l1.Height = 0.15625!
            Me.l1.Left = 0!
            Me.l1.Name = "l1"
            Me.l1.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.l1.Tag = "detail"
            Me.l1.Text = "Task ID"
            Me.l1.Top = 0.031!
            Me.l1.Width = 0.55!
            '
            'TextBox40
            '
            Me.TextBox40.Height = 0.15625!
            Me.TextBox40.Left = 1.35!
            Me.TextBox40.Name = "TextBox40"
            Me.TextBox40.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
            Me.TextBox40.Tag = "detail"
            Me.TextBox40.Text = "Unique Auto Number"
            Me.TextBox40.Top = 0.031!
            Me.TextBox40.Width = 0.8!
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrandTotalQuantity, Me.txtGrandTotalCost, Me.txtGrandTotalBillableCost, Me.txtGrandTotalAmountBilled, Me.txtGrandTotalUnbilledAmount, Me.txtGrandTotalUnbilledLabel, Me.txtGrandTotalLabel, Me.Line3})
            Me.ReportFooter.Height = 1.0!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'txtGrandTotalQuantity
            '
            Me.txtGrandTotalQuantity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalQuantity.CanShrink = True
            Me.txtGrandTotalQuantity.DataField = ""
            Me.txtGrandTotalQuantity.DistinctField = ""
            Me.txtGrandTotalQuantity.Height = 0.18!
            Me.txtGrandTotalQuantity.Left = 4.65!
            Me.txtGrandTotalQuantity.Name = "txtGrandTotalQuantity"
            Me.txtGrandTotalQuantity.OutputFormat = "n"
            Me.txtGrandTotalQuantity.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtGrandTotalQuantity.SummaryGroup = "GroupHeader1"
            Me.txtGrandTotalQuantity.Text = Nothing
            Me.txtGrandTotalQuantity.Top = 0.024!
            Me.txtGrandTotalQuantity.Width = 0.8!
            '
            'txtGrandTotalCost
            '
            Me.txtGrandTotalCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalCost.CanShrink = True
            Me.txtGrandTotalCost.DataField = ""
            Me.txtGrandTotalCost.DistinctField = ""
            Me.txtGrandTotalCost.Height = 0.18!
            Me.txtGrandTotalCost.Left = 5.45!
            Me.txtGrandTotalCost.Name = "txtGrandTotalCost"
            Me.txtGrandTotalCost.OutputFormat = "n"
            Me.txtGrandTotalCost.Style = "font-family: Arial; font-size: 7pt; text-align: right; white-space: nowrap; ddo-w" & _
                "rap-mode: nowrap"
            Me.txtGrandTotalCost.SummaryGroup = "GroupHeader1"
            Me.txtGrandTotalCost.Text = Nothing
            Me.txtGrandTotalCost.Top = 0.024!
            Me.txtGrandTotalCost.Width = 0.8!
            '
            'txtGrandTotalBillableCost
            '
            Me.txtGrandTotalBillableCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalBillableCost.CanShrink = True
            Me.txtGrandTotalBillableCost.DataField = ""
            Me.txtGrandTotalBillableCost.DistinctField = ""
            Me.txtGrandTotalBillableCost.Height = 0.18!
            Me.txtGrandTotalBillableCost.Left = 6.25!
            Me.txtGrandTotalBillableCost.Name = "txtGrandTotalBillableCost"
            Me.txtGrandTotalBillableCost.OutputFormat = "n"
            Me.txtGrandTotalBillableCost.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtGrandTotalBillableCost.SummaryGroup = "GroupHeader1"
            Me.txtGrandTotalBillableCost.Text = Nothing
            Me.txtGrandTotalBillableCost.Top = 0.024!
            Me.txtGrandTotalBillableCost.Width = 0.8!
            '
            'txtGrandTotalAmountBilled
            '
            Me.txtGrandTotalAmountBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalAmountBilled.CanShrink = True
            Me.txtGrandTotalAmountBilled.DataField = ""
            Me.txtGrandTotalAmountBilled.DistinctField = ""
            Me.txtGrandTotalAmountBilled.Height = 0.18!
            Me.txtGrandTotalAmountBilled.Left = 7.05!
            Me.txtGrandTotalAmountBilled.Name = "txtGrandTotalAmountBilled"
            Me.txtGrandTotalAmountBilled.OutputFormat = "n"
            Me.txtGrandTotalAmountBilled.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtGrandTotalAmountBilled.SummaryGroup = "GroupHeader1"
            Me.txtGrandTotalAmountBilled.Text = Nothing
            Me.txtGrandTotalAmountBilled.Top = 0.024!
            Me.txtGrandTotalAmountBilled.Width = 0.8!
            '
            'txtGrandTotalUnbilledAmount
            '
            Me.txtGrandTotalUnbilledAmount.CanShrink = True
            Me.txtGrandTotalUnbilledAmount.DataField = ""
            Me.txtGrandTotalUnbilledAmount.DistinctField = ""
            Me.txtGrandTotalUnbilledAmount.Height = 0.18!
            Me.txtGrandTotalUnbilledAmount.Left = 7.05!
            Me.txtGrandTotalUnbilledAmount.Name = "txtGrandTotalUnbilledAmount"
            Me.txtGrandTotalUnbilledAmount.OutputFormat = "n"
            Me.txtGrandTotalUnbilledAmount.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtGrandTotalUnbilledAmount.SummaryGroup = "GroupHeader1"
            Me.txtGrandTotalUnbilledAmount.Text = Nothing
            Me.txtGrandTotalUnbilledAmount.Top = 0.263!
            Me.txtGrandTotalUnbilledAmount.Width = 0.8!
            '
            'txtGrandTotalUnbilledLabel
            '
            Me.txtGrandTotalUnbilledLabel.CanShrink = True
            Me.txtGrandTotalUnbilledLabel.DataField = ""
            Me.txtGrandTotalUnbilledLabel.DistinctField = ""
            Me.txtGrandTotalUnbilledLabel.Height = 0.18!
            Me.txtGrandTotalUnbilledLabel.Left = 4.65!
            Me.txtGrandTotalUnbilledLabel.Name = "txtGrandTotalUnbilledLabel"
            Me.txtGrandTotalUnbilledLabel.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtGrandTotalUnbilledLabel.Style = "font-size: 7pt; text-align: right"
            Me.txtGrandTotalUnbilledLabel.SummaryGroup = ""
            Me.txtGrandTotalUnbilledLabel.Text = "Grand Total Unbilled Amount:"
            Me.txtGrandTotalUnbilledLabel.Top = 0.263!
            Me.txtGrandTotalUnbilledLabel.Width = 2.4!
            '
            'txtGrandTotalLabel
            '
            Me.txtGrandTotalLabel.CanShrink = True
            Me.txtGrandTotalLabel.DataField = ""
            Me.txtGrandTotalLabel.DistinctField = ""
            Me.txtGrandTotalLabel.Height = 0.18!
            Me.txtGrandTotalLabel.Left = 4.768372E-07!
            Me.txtGrandTotalLabel.Name = "txtGrandTotalLabel"
            Me.txtGrandTotalLabel.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtGrandTotalLabel.Style = "font-size: 7pt; text-align: right"
            Me.txtGrandTotalLabel.SummaryGroup = ""
            Me.txtGrandTotalLabel.Text = "Grand Total"
            Me.txtGrandTotalLabel.Top = 0.024!
            Me.txtGrandTotalLabel.Width = 4.65!
            '
            'Line3
            '
            Me.Line3.Height = 0!
            Me.Line3.Left = 0!
            Me.Line3.LineWeight = 1.0!
            Me.Line3.Name = "Line3"
            Me.Line3.Top = 0!
            Me.Line3.Width = 10.5!
            Me.Line3.X1 = 0!
            Me.Line3.X2 = 10.5!
            Me.Line3.Y1 = 0!
            Me.Line3.Y2 = 0!
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0!
            Me.PageFooter.Name = "PageFooter"
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader, Me.Line2})
            Me.GroupHeader1.Height = 0.2708333!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'txtGroupHeader
            '
            Me.txtGroupHeader.Height = 0.15625!
            Me.txtGroupHeader.Left = 0!
            Me.txtGroupHeader.Name = "txtGroupHeader"
            Me.txtGroupHeader.OutputFormat = " "
            Me.txtGroupHeader.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtGroupHeader.Text = Nothing
            Me.txtGroupHeader.Top = 0.0625!
            Me.txtGroupHeader.Width = 10.5!
            '
            'Line2
            '
            Me.Line2.Height = 0!
            Me.Line2.Left = 0!
            Me.Line2.LineWeight = 1.0!
            Me.Line2.Name = "Line2"
            Me.Line2.Top = 0!
            Me.Line2.Width = 10.5!
            Me.Line2.X1 = 0!
            Me.Line2.X2 = 10.5!
            Me.Line2.Y1 = 0!
            Me.Line2.Y2 = 0!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.CanShrink = True
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalQuanitity, Me.txtTotalCost, Me.txtTotalBillableCost, Me.txtTotalAmountBilled, Me.txtTotalUnbilledAmount, Me.txtTotalLabel, Me.txtTotalUnbilledLabel})
            Me.GroupFooter1.Height = 0.448!
            Me.GroupFooter1.KeepTogether = True
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'txtTotalQuanitity
            '
            Me.txtTotalQuanitity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalQuanitity.CanShrink = True
            Me.txtTotalQuanitity.Height = 0.18!
            Me.txtTotalQuanitity.Left = 4.65!
            Me.txtTotalQuanitity.Name = "txtTotalQuanitity"
            Me.txtTotalQuanitity.OutputFormat = "n"
            Me.txtTotalQuanitity.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalQuanitity.SummaryGroup = "GroupHeader1"
            Me.txtTotalQuanitity.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalQuanitity.Text = Nothing
            Me.txtTotalQuanitity.Top = 0!
            Me.txtTotalQuanitity.Width = 0.8!
            '
            'txtTotalCost
            '
            Me.txtTotalCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalCost.CanShrink = True
            Me.txtTotalCost.Height = 0.18!
            Me.txtTotalCost.Left = 5.45!
            Me.txtTotalCost.Name = "txtTotalCost"
            Me.txtTotalCost.OutputFormat = "n"
            Me.txtTotalCost.Style = "font-family: Arial; font-size: 7pt; text-align: right; white-space: nowrap; ddo-w" & _
                "rap-mode: nowrap"
            Me.txtTotalCost.SummaryGroup = "GroupHeader1"
            Me.txtTotalCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalCost.Text = Nothing
            Me.txtTotalCost.Top = 0!
            Me.txtTotalCost.Width = 0.8!
            '
            'txtTotalBillableCost
            '
            Me.txtTotalBillableCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalBillableCost.CanShrink = True
            Me.txtTotalBillableCost.Height = 0.18!
            Me.txtTotalBillableCost.Left = 6.25!
            Me.txtTotalBillableCost.Name = "txtTotalBillableCost"
            Me.txtTotalBillableCost.OutputFormat = "n"
            Me.txtTotalBillableCost.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalBillableCost.SummaryGroup = "GroupHeader1"
            Me.txtTotalBillableCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalBillableCost.Text = Nothing
            Me.txtTotalBillableCost.Top = 0!
            Me.txtTotalBillableCost.Width = 0.8!
            '
            'txtTotalAmountBilled
            '
            Me.txtTotalAmountBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalAmountBilled.CanShrink = True
            Me.txtTotalAmountBilled.Height = 0.18!
            Me.txtTotalAmountBilled.Left = 7.05!
            Me.txtTotalAmountBilled.Name = "txtTotalAmountBilled"
            Me.txtTotalAmountBilled.OutputFormat = "n"
            Me.txtTotalAmountBilled.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalAmountBilled.SummaryGroup = "GroupHeader1"
            Me.txtTotalAmountBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalAmountBilled.Text = Nothing
            Me.txtTotalAmountBilled.Top = 0!
            Me.txtTotalAmountBilled.Width = 0.8!
            '
            'txtTotalUnbilledAmount
            '
            Me.txtTotalUnbilledAmount.CanShrink = True
            Me.txtTotalUnbilledAmount.Height = 0.18!
            Me.txtTotalUnbilledAmount.Left = 7.05!
            Me.txtTotalUnbilledAmount.Name = "txtTotalUnbilledAmount"
            Me.txtTotalUnbilledAmount.OutputFormat = "n"
            Me.txtTotalUnbilledAmount.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalUnbilledAmount.SummaryGroup = "GroupHeader1"
            Me.txtTotalUnbilledAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalUnbilledAmount.Text = Nothing
            Me.txtTotalUnbilledAmount.Top = 0.239!
            Me.txtTotalUnbilledAmount.Width = 0.8!
            '
            'txtTotalLabel
            '
            Me.txtTotalLabel.CanShrink = True
            Me.txtTotalLabel.DataField = ""
            Me.txtTotalLabel.DistinctField = ""
            Me.txtTotalLabel.Height = 0.18!
            Me.txtTotalLabel.Left = 0!
            Me.txtTotalLabel.Name = "txtTotalLabel"
            Me.txtTotalLabel.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtTotalLabel.Style = "font-size: 7pt; text-align: right"
            Me.txtTotalLabel.SummaryGroup = ""
            Me.txtTotalLabel.Text = Nothing
            Me.txtTotalLabel.Top = 0!
            Me.txtTotalLabel.Width = 4.65!
            '
            'txtTotalUnbilledLabel
            '
            Me.txtTotalUnbilledLabel.CanShrink = True
            Me.txtTotalUnbilledLabel.DataField = ""
            Me.txtTotalUnbilledLabel.DistinctField = ""
            Me.txtTotalUnbilledLabel.Height = 0.18!
            Me.txtTotalUnbilledLabel.Left = 4.65!
            Me.txtTotalUnbilledLabel.Name = "txtTotalUnbilledLabel"
            Me.txtTotalUnbilledLabel.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtTotalUnbilledLabel.Style = "font-size: 7pt; text-align: right"
            Me.txtTotalUnbilledLabel.SummaryGroup = ""
            Me.txtTotalUnbilledLabel.Text = "Total Unbilled Amount:"
            Me.txtTotalUnbilledLabel.Top = 0.239!
            Me.txtTotalUnbilledLabel.Width = 2.4!
            '
            'ProjectHeader
            '
            Me.ProjectHeader.CanShrink = True
            Me.ProjectHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.txtProjectStatus, Me.txtCustomerName, Me.txtAccountManagerName, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.txtCurrency})
            Me.ProjectHeader.DataField = "ProjectNumber"
            Me.ProjectHeader.Height = 0.18!
            Me.ProjectHeader.Name = "ProjectHeader"
            Me.ProjectHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            '
            'txtProjectName
            '
            Me.txtProjectName.DataField = "ProjectFullName"
            Me.txtProjectName.Height = 0.18!
            Me.txtProjectName.Left = 2.95!
            Me.txtProjectName.Name = "txtProjectName"
            Me.txtProjectName.OutputFormat = "#,##0.00"
            Me.txtProjectName.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtProjectName.Text = Nothing
            Me.txtProjectName.Top = 0!
            Me.txtProjectName.Width = 1.7!
            '
            'txtProjectStatus
            '
            Me.txtProjectStatus.CanGrow = False
            Me.txtProjectStatus.DataField = "ProjectStatus"
            Me.txtProjectStatus.Height = 0.18!
            Me.txtProjectStatus.Left = 8.0!
            Me.txtProjectStatus.Name = "txtProjectStatus"
            Me.txtProjectStatus.OutputFormat = "#,##0.00"
            Me.txtProjectStatus.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtProjectStatus.Text = Nothing
            Me.txtProjectStatus.Top = 0!
            Me.txtProjectStatus.Width = 1.825!
            '
            'txtCustomerName
            '
            Me.txtCustomerName.DataField = "CustomerFullName"
            Me.txtCustomerName.Height = 0.18!
            Me.txtCustomerName.Left = 0.55!
            Me.txtCustomerName.Name = "txtCustomerName"
            Me.txtCustomerName.OutputFormat = " "
            Me.txtCustomerName.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtCustomerName.Text = Nothing
            Me.txtCustomerName.Top = 0!
            Me.txtCustomerName.Width = 1.6!
            '
            'txtAccountManagerName
            '
            Me.txtAccountManagerName.DataField = "AccountManagerName"
            Me.txtAccountManagerName.Height = 0.18!
            Me.txtAccountManagerName.Left = 5.45!
            Me.txtAccountManagerName.Name = "txtAccountManagerName"
            Me.txtAccountManagerName.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtAccountManagerName.Text = Nothing
            Me.txtAccountManagerName.Top = 0!
            Me.txtAccountManagerName.Width = 1.595!
            '
            'TextBox1
            '
            Me.TextBox1.Height = 0.18!
            Me.TextBox1.Left = 7.05!
            Me.TextBox1.Name = "TextBox1"
            Me.TextBox1.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox1.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox1.Tag = "DoNotChange"
            Me.TextBox1.Text = "Project Status:"
            Me.TextBox1.Top = 0!
            Me.TextBox1.Width = 0.9499998!
            '
            'TextBox2
            '
            Me.TextBox2.Height = 0.18!
            Me.TextBox2.Left = 4.65!
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox2.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox2.Tag = "DoNotChange"
            Me.TextBox2.Text = "AE:"
            Me.TextBox2.Top = 0!
            Me.TextBox2.Width = 0.8!
            '
            'TextBox3
            '
            Me.TextBox3.Height = 0.18!
            Me.TextBox3.Left = 2.15!
            Me.TextBox3.Name = "TextBox3"
            Me.TextBox3.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox3.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox3.Tag = "DoNotChange"
            Me.TextBox3.Text = "Project :"
            Me.TextBox3.Top = 0!
            Me.TextBox3.Width = 0.8000001!
            '
            'TextBox4
            '
            Me.TextBox4.Height = 0.18!
            Me.TextBox4.Left = 0!
            Me.TextBox4.Name = "TextBox4"
            Me.TextBox4.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox4.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox4.Tag = "DoNotChange"
            Me.TextBox4.Text = "Client :"
            Me.TextBox4.Top = 0!
            Me.TextBox4.Width = 0.55!
            '
            'txtCurrency
            '
            Me.txtCurrency.CanGrow = False
            Me.txtCurrency.DataField = "CurrencyID"
            Me.txtCurrency.Height = 0.18!
            Me.txtCurrency.Left = 10.0!
            Me.txtCurrency.Name = "txtCurrency"
            Me.txtCurrency.Style = "font-size: 7pt; font-weight: bold; ddo-char-set: 1"
            Me.txtCurrency.Text = Nothing
            Me.txtCurrency.Top = 0!
            Me.txtCurrency.Visible = False
            Me.txtCurrency.Width = 0.5!
            '
            'ProjectFooter
            '
            Me.ProjectFooter.CanShrink = True
            Me.ProjectFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label})
            Me.ProjectFooter.Height = 0.2291667!
            Me.ProjectFooter.Name = "ProjectFooter"
            '
            'Label
            '
            Me.Label.Height = 0.1875!
            Me.Label.HyperLink = Nothing
            Me.Label.Left = 0!
            Me.Label.Name = "Label"
            Me.Label.Style = ""
            Me.Label.Text = ""
            Me.Label.Top = 0!
            Me.Label.Width = 3.99!
            '
            'ProjectHeaderSummary
            '
            Me.ProjectHeaderSummary.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox5, Me.TextBox6, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox7, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox19, Me.TextBox20, Me.TextBox21, Me.TextBox22, Me.TextBox23, Me.TextBox24, Me.TextBox25, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.TextBox31, Me.TextBox32, Me.TextBox33, Me.TextBox34, Me.TextBox35, Me.TextBox36, Me.TextBox37, Me.TextBox38, Me.TextBox39, Me.Line1, Me.txtCurrencySummary, Me.TextBox41, Me.TextBox42})
            Me.ProjectHeaderSummary.DataField = "ProjectNumber"
            Me.ProjectHeaderSummary.Height = 0.9711945!
            Me.ProjectHeaderSummary.Name = "ProjectHeaderSummary"
            '
            'TextBox5
            '
            Me.TextBox5.Height = 0.18!
            Me.TextBox5.Left = 0!
            Me.TextBox5.Name = "TextBox5"
            Me.TextBox5.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox5.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox5.Tag = "DoNotChange"
            Me.TextBox5.Text = "Client :"
            Me.TextBox5.Top = 0!
            Me.TextBox5.Width = 0.55!
            '
            'TextBox6
            '
            Me.TextBox6.DataField = "ProjectFullName"
            Me.TextBox6.Height = 0.18!
            Me.TextBox6.Left = 0.55!
            Me.TextBox6.Name = "TextBox6"
            Me.TextBox6.OutputFormat = "#,##0.00"
            Me.TextBox6.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.TextBox6.Text = Nothing
            Me.TextBox6.Top = 0.181!
            Me.TextBox6.Width = 2.4!
            '
            'TextBox8
            '
            Me.TextBox8.Height = 0.18!
            Me.TextBox8.Left = 0!
            Me.TextBox8.Name = "TextBox8"
            Me.TextBox8.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox8.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox8.Tag = "DoNotChange"
            Me.TextBox8.Text = "Status:"
            Me.TextBox8.Top = 0.552!
            Me.TextBox8.Width = 0.55!
            '
            'TextBox9
            '
            Me.TextBox9.DataField = "AccountManagerName"
            Me.TextBox9.Height = 0.18!
            Me.TextBox9.Left = 0.55!
            Me.TextBox9.Name = "TextBox9"
            Me.TextBox9.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.TextBox9.Text = Nothing
            Me.TextBox9.Top = 0.372!
            Me.TextBox9.Width = 2.4!
            '
            'TextBox10
            '
            Me.TextBox10.Height = 0.18!
            Me.TextBox10.Left = 0!
            Me.TextBox10.Name = "TextBox10"
            Me.TextBox10.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox10.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox10.Tag = "DoNotChange"
            Me.TextBox10.Text = "Project :"
            Me.TextBox10.Top = 0.181!
            Me.TextBox10.Width = 0.55!
            '
            'TextBox11
            '
            Me.TextBox11.Height = 0.18!
            Me.TextBox11.Left = 0!
            Me.TextBox11.Name = "TextBox11"
            Me.TextBox11.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox11.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox11.Tag = "DoNotChange"
            Me.TextBox11.Text = "AE:"
            Me.TextBox11.Top = 0.372!
            Me.TextBox11.Width = 0.55!
            '
            'TextBox12
            '
            Me.TextBox12.CanGrow = False
            Me.TextBox12.DataField = "CustomerFullName"
            Me.TextBox12.Height = 0.18!
            Me.TextBox12.Left = 0.55!
            Me.TextBox12.Name = "TextBox12"
            Me.TextBox12.OutputFormat = " "
            Me.TextBox12.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.TextBox12.Text = Nothing
            Me.TextBox12.Top = 0!
            Me.TextBox12.Width = 2.4!
            '
            'TextBox7
            '
            Me.TextBox7.DataField = "ProjectStatus"
            Me.TextBox7.Height = 0.18!
            Me.TextBox7.Left = 0.55!
            Me.TextBox7.Name = "TextBox7"
            Me.TextBox7.OutputFormat = "#,##0.00"
            Me.TextBox7.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.TextBox7.Text = Nothing
            Me.TextBox7.Top = 0.552!
            Me.TextBox7.Width = 2.4!
            '
            'TextBox13
            '
            Me.TextBox13.Height = 0.18!
            Me.TextBox13.Left = 2.95!
            Me.TextBox13.Name = "TextBox13"
            Me.TextBox13.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox13.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox13.Tag = "DoNotChange"
            Me.TextBox13.Text = "Labor:"
            Me.TextBox13.Top = 0.181!
            Me.TextBox13.Width = 0.9000001!
            '
            'TextBox14
            '
            Me.TextBox14.Height = 0.18!
            Me.TextBox14.Left = 2.95!
            Me.TextBox14.Name = "TextBox14"
            Me.TextBox14.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox14.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox14.Tag = "DoNotChange"
            Me.TextBox14.Text = "Expense:"
            Me.TextBox14.Top = 0.372!
            Me.TextBox14.Width = 0.9000001!
            '
            'TextBox15
            '
            Me.TextBox15.Height = 0.18!
            Me.TextBox15.Left = 2.95!
            Me.TextBox15.Name = "TextBox15"
            Me.TextBox15.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.TextBox15.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox15.Tag = "DoNotChange"
            Me.TextBox15.Text = "Total:"
            Me.TextBox15.Top = 0.552!
            Me.TextBox15.Width = 0.9000001!
            '
            'TextBox16
            '
            Me.TextBox16.Height = 0.18!
            Me.TextBox16.Left = 3.85!
            Me.TextBox16.Name = "TextBox16"
            Me.TextBox16.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox16.Tag = "DoNotChange"
            Me.TextBox16.Text = "Budget"
            Me.TextBox16.Top = 0.011!
            Me.TextBox16.Width = 0.8!
            '
            'TextBox17
            '
            Me.TextBox17.DataField = "LaborBudget"
            Me.TextBox17.Height = 0.18!
            Me.TextBox17.Left = 3.85!
            Me.TextBox17.MultiLine = False
            Me.TextBox17.Name = "TextBox17"
            Me.TextBox17.OutputFormat = "#,##0.00"
            Me.TextBox17.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox17.Tag = "DoNotBold"
            Me.TextBox17.Text = Nothing
            Me.TextBox17.Top = 0.181!
            Me.TextBox17.Width = 0.8!
            '
            'TextBox18
            '
            Me.TextBox18.DataField = "ExpenseBudget"
            Me.TextBox18.Height = 0.18!
            Me.TextBox18.Left = 3.85!
            Me.TextBox18.MultiLine = False
            Me.TextBox18.Name = "TextBox18"
            Me.TextBox18.OutputFormat = "#,##0.00"
            Me.TextBox18.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox18.Tag = "DoNotBold"
            Me.TextBox18.Text = Nothing
            Me.TextBox18.Top = 0.372!
            Me.TextBox18.Width = 0.8!
            '
            'TextBox19
            '
            Me.TextBox19.DataField = "TotalBudget"
            Me.TextBox19.Height = 0.18!
            Me.TextBox19.Left = 3.85!
            Me.TextBox19.MultiLine = False
            Me.TextBox19.Name = "TextBox19"
            Me.TextBox19.OutputFormat = "#,##0.00"
            Me.TextBox19.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox19.Tag = "DoNotBold"
            Me.TextBox19.Text = Nothing
            Me.TextBox19.Top = 0.552!
            Me.TextBox19.Width = 0.8!
            '
            'TextBox20
            '
            Me.TextBox20.Height = 0.18!
            Me.TextBox20.Left = 4.65!
            Me.TextBox20.Name = "TextBox20"
            Me.TextBox20.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox20.Tag = "DoNotChange"
            Me.TextBox20.Text = "Actual"
            Me.TextBox20.Top = 0.011!
            Me.TextBox20.Width = 0.8000002!
            '
            'TextBox21
            '
            Me.TextBox21.DataField = "LaborGross"
            Me.TextBox21.Height = 0.18!
            Me.TextBox21.Left = 4.65!
            Me.TextBox21.MultiLine = False
            Me.TextBox21.Name = "TextBox21"
            Me.TextBox21.OutputFormat = "#,##0.00"
            Me.TextBox21.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox21.Tag = "DoNotBold"
            Me.TextBox21.Text = Nothing
            Me.TextBox21.Top = 0.181!
            Me.TextBox21.Width = 0.8000002!
            '
            'TextBox22
            '
            Me.TextBox22.DataField = "ExpenseGross"
            Me.TextBox22.Height = 0.18!
            Me.TextBox22.Left = 4.65!
            Me.TextBox22.MultiLine = False
            Me.TextBox22.Name = "TextBox22"
            Me.TextBox22.OutputFormat = "#,##0.00"
            Me.TextBox22.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox22.Tag = "DoNotBold"
            Me.TextBox22.Text = Nothing
            Me.TextBox22.Top = 0.372!
            Me.TextBox22.Width = 0.8000002!
            '
            'TextBox23
            '
            Me.TextBox23.DataField = "TotalGross"
            Me.TextBox23.Height = 0.18!
            Me.TextBox23.Left = 4.65!
            Me.TextBox23.MultiLine = False
            Me.TextBox23.Name = "TextBox23"
            Me.TextBox23.OutputFormat = "#,##0.00"
            Me.TextBox23.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox23.Tag = "DoNotBold"
            Me.TextBox23.Text = Nothing
            Me.TextBox23.Top = 0.552!
            Me.TextBox23.Width = 0.8000002!
            '
            'TextBox24
            '
            Me.TextBox24.Height = 0.18!
            Me.TextBox24.Left = 5.45!
            Me.TextBox24.Name = "TextBox24"
            Me.TextBox24.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox24.Tag = "DoNotChange"
            Me.TextBox24.Text = "Remaining"
            Me.TextBox24.Top = 0.011!
            Me.TextBox24.Width = 0.8!
            '
            'TextBox25
            '
            Me.TextBox25.DataField = "ExpenseRemaining"
            Me.TextBox25.Height = 0.18!
            Me.TextBox25.Left = 5.45!
            Me.TextBox25.MultiLine = False
            Me.TextBox25.Name = "TextBox25"
            Me.TextBox25.OutputFormat = "#,##0.00"
            Me.TextBox25.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox25.Tag = "DoNotBold"
            Me.TextBox25.Text = Nothing
            Me.TextBox25.Top = 0.372!
            Me.TextBox25.Width = 0.8!
            '
            'TextBox26
            '
            Me.TextBox26.DataField = "LaborRemaining"
            Me.TextBox26.Height = 0.18!
            Me.TextBox26.Left = 5.45!
            Me.TextBox26.MultiLine = False
            Me.TextBox26.Name = "TextBox26"
            Me.TextBox26.OutputFormat = "#,##0.00"
            Me.TextBox26.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox26.Tag = "DoNotBold"
            Me.TextBox26.Text = Nothing
            Me.TextBox26.Top = 0.181!
            Me.TextBox26.Width = 0.8!
            '
            'TextBox27
            '
            Me.TextBox27.DataField = "TotalRemaining"
            Me.TextBox27.Height = 0.18!
            Me.TextBox27.Left = 5.45!
            Me.TextBox27.MultiLine = False
            Me.TextBox27.Name = "TextBox27"
            Me.TextBox27.OutputFormat = "#,##0.00"
            Me.TextBox27.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox27.Tag = "DoNotBold"
            Me.TextBox27.Text = Nothing
            Me.TextBox27.Top = 0.552!
            Me.TextBox27.Width = 0.8!
            '
            'TextBox28
            '
            Me.TextBox28.Height = 0.18!
            Me.TextBox28.Left = 6.25!
            Me.TextBox28.Name = "TextBox28"
            Me.TextBox28.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox28.Tag = "DoNotChange"
            Me.TextBox28.Text = "Unbilled"
            Me.TextBox28.Top = 0.011!
            Me.TextBox28.Width = 0.8!
            '
            'TextBox29
            '
            Me.TextBox29.DataField = "LaborUnbilled"
            Me.TextBox29.Height = 0.18!
            Me.TextBox29.Left = 6.25!
            Me.TextBox29.MultiLine = False
            Me.TextBox29.Name = "TextBox29"
            Me.TextBox29.OutputFormat = "#,##0.00"
            Me.TextBox29.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox29.Tag = "DoNotBold"
            Me.TextBox29.Text = Nothing
            Me.TextBox29.Top = 0.181!
            Me.TextBox29.Width = 0.8!
            '
            'TextBox30
            '
            Me.TextBox30.DataField = "ExpenseUnbilled"
            Me.TextBox30.Height = 0.18!
            Me.TextBox30.Left = 6.25!
            Me.TextBox30.MultiLine = False
            Me.TextBox30.Name = "TextBox30"
            Me.TextBox30.OutputFormat = "#,##0.00"
            Me.TextBox30.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox30.Tag = "DoNotBold"
            Me.TextBox30.Text = Nothing
            Me.TextBox30.Top = 0.372!
            Me.TextBox30.Width = 0.8!
            '
            'TextBox31
            '
            Me.TextBox31.DataField = "TotalUnbilled"
            Me.TextBox31.Height = 0.18!
            Me.TextBox31.Left = 6.25!
            Me.TextBox31.MultiLine = False
            Me.TextBox31.Name = "TextBox31"
            Me.TextBox31.OutputFormat = "#,##0.00"
            Me.TextBox31.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox31.Tag = "DoNotBold"
            Me.TextBox31.Text = Nothing
            Me.TextBox31.Top = 0.552!
            Me.TextBox31.Width = 0.8!
            '
            'TextBox32
            '
            Me.TextBox32.Height = 0.18!
            Me.TextBox32.Left = 8.0!
            Me.TextBox32.Name = "TextBox32"
            Me.TextBox32.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox32.Tag = "DoNotChange"
            Me.TextBox32.Text = "Open Orders Gross:"
            Me.TextBox32.Top = 0!
            Me.TextBox32.Width = 1.5!
            '
            'TextBox33
            '
            Me.TextBox33.Height = 0.18!
            Me.TextBox33.Left = 8.0!
            Me.TextBox33.Name = "TextBox33"
            Me.TextBox33.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox33.Tag = "DoNotChange"
            Me.TextBox33.Text = "Amount Billed:"
            Me.TextBox33.Top = 0.181!
            Me.TextBox33.Width = 1.5!
            '
            'TextBox34
            '
            Me.TextBox34.Height = 0.18!
            Me.TextBox34.Left = 8.0!
            Me.TextBox34.Name = "TextBox34"
            Me.TextBox34.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox34.Tag = "DoNotChange"
            Me.TextBox34.Text = "Advance Billed:"
            Me.TextBox34.Top = 0.372!
            Me.TextBox34.Width = 1.5!
            '
            'TextBox35
            '
            Me.TextBox35.Height = 0.18!
            Me.TextBox35.Left = 8.0!
            Me.TextBox35.Name = "TextBox35"
            Me.TextBox35.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox35.Tag = "DoNotChange"
            Me.TextBox35.Text = "Advance Billed Open:"
            Me.TextBox35.Top = 0.552!
            Me.TextBox35.Width = 1.5!
            '
            'TextBox36
            '
            Me.TextBox36.DataField = "OpenOrderGross"
            Me.TextBox36.Height = 0.18!
            Me.TextBox36.Left = 9.5!
            Me.TextBox36.MultiLine = False
            Me.TextBox36.Name = "TextBox36"
            Me.TextBox36.OutputFormat = "#,##0.00"
            Me.TextBox36.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox36.Tag = "DoNotBold"
            Me.TextBox36.Text = Nothing
            Me.TextBox36.Top = 0!
            Me.TextBox36.Width = 1.0!
            '
            'TextBox37
            '
            Me.TextBox37.DataField = "BilledAmount"
            Me.TextBox37.Height = 0.18!
            Me.TextBox37.Left = 9.5!
            Me.TextBox37.MultiLine = False
            Me.TextBox37.Name = "TextBox37"
            Me.TextBox37.OutputFormat = "#,##0.00"
            Me.TextBox37.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox37.Tag = "DoNotBold"
            Me.TextBox37.Text = Nothing
            Me.TextBox37.Top = 0.181!
            Me.TextBox37.Width = 1.0!
            '
            'TextBox38
            '
            Me.TextBox38.DataField = "AdvanceBilled"
            Me.TextBox38.Height = 0.18!
            Me.TextBox38.Left = 9.5!
            Me.TextBox38.MultiLine = False
            Me.TextBox38.Name = "TextBox38"
            Me.TextBox38.OutputFormat = "#,##0.00"
            Me.TextBox38.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox38.Tag = "DoNotBold"
            Me.TextBox38.Text = Nothing
            Me.TextBox38.Top = 0.372!
            Me.TextBox38.Width = 1.0!
            '
            'TextBox39
            '
            Me.TextBox39.DataField = "AdvanceBilledOpen"
            Me.TextBox39.Height = 0.18!
            Me.TextBox39.Left = 9.5!
            Me.TextBox39.MultiLine = False
            Me.TextBox39.Name = "TextBox39"
            Me.TextBox39.OutputFormat = "#,##0.00"
            Me.TextBox39.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox39.Tag = "DoNotBold"
            Me.TextBox39.Text = Nothing
            Me.TextBox39.Top = 0.552!
            Me.TextBox39.Width = 1.0!
            '
            'Line1
            '
            Me.Line1.Height = 0.004000127!
            Me.Line1.Left = 0!
            Me.Line1.LineWeight = 1.0!
            Me.Line1.Name = "Line1"
            Me.Line1.Top = 0.923!
            Me.Line1.Width = 10.5!
            Me.Line1.X1 = 0!
            Me.Line1.X2 = 10.5!
            Me.Line1.Y1 = 0.923!
            Me.Line1.Y2 = 0.9270001!
            '
            'txtCurrencySummary
            '
            Me.txtCurrencySummary.CanGrow = False
            Me.txtCurrencySummary.DataField = "CurrencyID"
            Me.txtCurrencySummary.Height = 0.18!
            Me.txtCurrencySummary.Left = 2.95!
            Me.txtCurrencySummary.Name = "txtCurrencySummary"
            Me.txtCurrencySummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtCurrencySummary.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtCurrencySummary.Text = Nothing
            Me.txtCurrencySummary.Top = -2.328306E-10!
            Me.txtCurrencySummary.Visible = False
            Me.txtCurrencySummary.Width = 0.9000001!
            '
            'TextBox41
            '
            Me.TextBox41.Height = 0.18!
            Me.TextBox41.Left = 8.0!
            Me.TextBox41.Name = "TextBox41"
            Me.TextBox41.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; vertical-align: top; ddo-" & _
                "char-set: 0"
            Me.TextBox41.Tag = "DoNotChange"
            Me.TextBox41.Text = "Write Offs:"
            Me.TextBox41.Top = 0.7429999!
            Me.TextBox41.Width = 1.5!
            '
            'TextBox42
            '
            Me.TextBox42.DataField = "WriteOffs"
            Me.TextBox42.Height = 0.18!
            Me.TextBox42.Left = 9.5!
            Me.TextBox42.MultiLine = False
            Me.TextBox42.Name = "TextBox42"
            Me.TextBox42.OutputFormat = "#,##0.00"
            Me.TextBox42.Style = "font-size: 8.25pt; font-weight: normal; text-align: right; white-space: nowrap; dd" & _
                "o-char-set: 0; ddo-wrap-mode: nowrap"
            Me.TextBox42.Tag = "DoNotBold"
            Me.TextBox42.Text = Nothing
            Me.TextBox42.Top = 0.743!
            Me.TextBox42.Width = 1.0!
            '
            'ProjectFooterSummary
            '
            Me.ProjectFooterSummary.CanShrink = True
            Me.ProjectFooterSummary.Height = 0.03125!
            Me.ProjectFooterSummary.Name = "ProjectFooterSummary"
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader2})
            Me.GroupHeader2.Height = 0.271!
            Me.GroupHeader2.Name = "GroupHeader2"
            '
            'txtGroupHeader2
            '
            Me.txtGroupHeader2.DataField = ""
            Me.txtGroupHeader2.DistinctField = ""
            Me.txtGroupHeader2.Height = 0.15625!
            Me.txtGroupHeader2.Left = 0!
            Me.txtGroupHeader2.Name = "txtGroupHeader2"
            Me.txtGroupHeader2.OutputFormat = " "
            Me.txtGroupHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.txtGroupHeader2.SummaryGroup = ""
            Me.txtGroupHeader2.Tag = ""
            Me.txtGroupHeader2.Text = Nothing
            Me.txtGroupHeader2.Top = 0.063!
            Me.txtGroupHeader2.Width = 10.5!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalQuanitity2, Me.txtTotalCost2, Me.txtTotalBillableCost2, Me.txtTotalAmountBilled2, Me.txtTotalUnbilledAmount2, Me.txtTotalLabel2, Me.txtTotalUnbilledLabel2})
            Me.GroupFooter2.Height = 0.448!
            Me.GroupFooter2.Name = "GroupFooter2"
            '
            'txtTotalQuanitity2
            '
            Me.txtTotalQuanitity2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalQuanitity2.CanShrink = True
            Me.txtTotalQuanitity2.DataField = ""
            Me.txtTotalQuanitity2.DistinctField = ""
            Me.txtTotalQuanitity2.Height = 0.18!
            Me.txtTotalQuanitity2.Left = 4.65!
            Me.txtTotalQuanitity2.Name = "txtTotalQuanitity2"
            Me.txtTotalQuanitity2.OutputFormat = "n"
            Me.txtTotalQuanitity2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalQuanitity2.SummaryGroup = "GroupHeader2"
            Me.txtTotalQuanitity2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalQuanitity2.Text = Nothing
            Me.txtTotalQuanitity2.Top = 0!
            Me.txtTotalQuanitity2.Width = 0.8!
            '
            'txtTotalCost2
            '
            Me.txtTotalCost2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalCost2.CanShrink = True
            Me.txtTotalCost2.DataField = ""
            Me.txtTotalCost2.DistinctField = ""
            Me.txtTotalCost2.Height = 0.18!
            Me.txtTotalCost2.Left = 5.45!
            Me.txtTotalCost2.Name = "txtTotalCost2"
            Me.txtTotalCost2.OutputFormat = "n"
            Me.txtTotalCost2.Style = "font-family: Arial; font-size: 7pt; text-align: right; white-space: nowrap; ddo-w" & _
                "rap-mode: nowrap"
            Me.txtTotalCost2.SummaryGroup = "GroupHeader2"
            Me.txtTotalCost2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalCost2.Text = Nothing
            Me.txtTotalCost2.Top = 0!
            Me.txtTotalCost2.Width = 0.8!
            '
            'txtTotalBillableCost2
            '
            Me.txtTotalBillableCost2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalBillableCost2.CanShrink = True
            Me.txtTotalBillableCost2.DataField = ""
            Me.txtTotalBillableCost2.DistinctField = ""
            Me.txtTotalBillableCost2.Height = 0.18!
            Me.txtTotalBillableCost2.Left = 6.25!
            Me.txtTotalBillableCost2.Name = "txtTotalBillableCost2"
            Me.txtTotalBillableCost2.OutputFormat = "n"
            Me.txtTotalBillableCost2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalBillableCost2.SummaryGroup = "GroupHeader2"
            Me.txtTotalBillableCost2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalBillableCost2.Text = Nothing
            Me.txtTotalBillableCost2.Top = 0!
            Me.txtTotalBillableCost2.Width = 0.8!
            '
            'txtTotalAmountBilled2
            '
            Me.txtTotalAmountBilled2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalAmountBilled2.CanShrink = True
            Me.txtTotalAmountBilled2.DataField = ""
            Me.txtTotalAmountBilled2.DistinctField = ""
            Me.txtTotalAmountBilled2.Height = 0.18!
            Me.txtTotalAmountBilled2.Left = 7.05!
            Me.txtTotalAmountBilled2.Name = "txtTotalAmountBilled2"
            Me.txtTotalAmountBilled2.OutputFormat = "n"
            Me.txtTotalAmountBilled2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalAmountBilled2.SummaryGroup = "GroupHeader2"
            Me.txtTotalAmountBilled2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalAmountBilled2.Text = Nothing
            Me.txtTotalAmountBilled2.Top = 0!
            Me.txtTotalAmountBilled2.Width = 0.8!
            '
            'txtTotalUnbilledAmount2
            '
            Me.txtTotalUnbilledAmount2.CanShrink = True
            Me.txtTotalUnbilledAmount2.DataField = ""
            Me.txtTotalUnbilledAmount2.DistinctField = ""
            Me.txtTotalUnbilledAmount2.Height = 0.18!
            Me.txtTotalUnbilledAmount2.Left = 7.05!
            Me.txtTotalUnbilledAmount2.Name = "txtTotalUnbilledAmount2"
            Me.txtTotalUnbilledAmount2.OutputFormat = "n"
            Me.txtTotalUnbilledAmount2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-wrap-mode: nowrap"
            Me.txtTotalUnbilledAmount2.SummaryGroup = "GroupHeader2"
            Me.txtTotalUnbilledAmount2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalUnbilledAmount2.Text = Nothing
            Me.txtTotalUnbilledAmount2.Top = 0.239!
            Me.txtTotalUnbilledAmount2.Width = 0.8!
            '
            'txtTotalLabel2
            '
            Me.txtTotalLabel2.CanShrink = True
            Me.txtTotalLabel2.DataField = ""
            Me.txtTotalLabel2.DistinctField = ""
            Me.txtTotalLabel2.Height = 0.18!
            Me.txtTotalLabel2.Left = 0!
            Me.txtTotalLabel2.Name = "txtTotalLabel2"
            Me.txtTotalLabel2.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtTotalLabel2.Style = "font-size: 7pt; text-align: right"
            Me.txtTotalLabel2.SummaryGroup = ""
            Me.txtTotalLabel2.Text = Nothing
            Me.txtTotalLabel2.Top = 0!
            Me.txtTotalLabel2.Width = 4.65!
            '
            'txtTotalUnbilledLabel2
            '
            Me.txtTotalUnbilledLabel2.CanShrink = True
            Me.txtTotalUnbilledLabel2.DataField = ""
            Me.txtTotalUnbilledLabel2.DistinctField = ""
            Me.txtTotalUnbilledLabel2.Height = 0.18!
            Me.txtTotalUnbilledLabel2.Left = 4.65!
            Me.txtTotalUnbilledLabel2.Name = "txtTotalUnbilledLabel2"
            Me.txtTotalUnbilledLabel2.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
            Me.txtTotalUnbilledLabel2.Style = "font-size: 7pt; text-align: right"
            Me.txtTotalUnbilledLabel2.SummaryGroup = ""
            Me.txtTotalUnbilledLabel2.Text = "Total Unbilled Amount:"
            Me.txtTotalUnbilledLabel2.Top = 0.239!
            Me.txtTotalUnbilledLabel2.Width = 2.4!
            '
            'rptBillingWorksheet
            '
            oleDBDataSource1.ConnectionString = ""
            oleDBDataSource1.SQL = ""
            Me.DataSource = oleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 10.5!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.GroupHeader2)
            Me.Sections.Add(Me.ProjectHeader)
            Me.Sections.Add(Me.ProjectHeaderSummary)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.ProjectFooterSummary)
            Me.Sections.Add(Me.ProjectFooter)
            Me.Sections.Add(Me.GroupFooter2)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                        "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                        " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                        "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.l1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalQuantity, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalBillableCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalAmountBilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalUnbilledAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalUnbilledLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalQuanitity, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalBillableCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalAmountBilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalUnbilledAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalUnbilledLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjectStatus, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAccountManagerName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCurrency, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCurrencySummary, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGroupHeader2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalQuanitity2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalCost2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalBillableCost2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalAmountBilled2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalUnbilledAmount2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalLabel2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalUnbilledLabel2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

    End Class

End Namespace
