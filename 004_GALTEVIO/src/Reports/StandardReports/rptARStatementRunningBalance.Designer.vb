Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

Partial Public Class rptARStatementRunningBalance
    Inherits ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptARStatementRunningBalance))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTranAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjCamp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.InvoiceHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillingAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblInvoiceHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.InvoiceFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtFooterComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFirstPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSecondPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtThirdPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFourthPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAging1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAging2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAging3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAging4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAsOfDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAsOfDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTranAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjCamp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAging1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAging2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAging3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAging4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAsOfDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAsOfDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.txtTranAmt, Me.txtBalance, Me.TextBox16, Me.txtProjCamp})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'TextBox11
        '
        Me.TextBox11.ClassName = "DetailLine"
        Me.TextBox11.DataField = "TranDate"
        Me.TextBox11.Height = 0.1875!
        Me.TextBox11.Left = 0.0!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = "d"
        Me.TextBox11.Style = "text-align: center; vertical-align: middle"
        Me.TextBox11.Text = " "
        Me.TextBox11.Top = 0.0!
        Me.TextBox11.Width = 0.8!
        '
        'TextBox12
        '
        Me.TextBox12.ClassName = "DetailLine"
        Me.TextBox12.DataField = "TranType"
        Me.TextBox12.Height = 0.1875!
        Me.TextBox12.Left = 0.8!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = "g"
        Me.TextBox12.Style = "text-align: center; vertical-align: middle"
        Me.TextBox12.Text = " "
        Me.TextBox12.Top = 0.0!
        Me.TextBox12.Width = 0.759!
        '
        'TextBox13
        '
        Me.TextBox13.ClassName = "DetailLine"
        Me.TextBox13.DataField = "TranRef"
        Me.TextBox13.Height = 0.1875!
        Me.TextBox13.Left = 1.559!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "text-align: left; vertical-align: middle"
        Me.TextBox13.Text = " "
        Me.TextBox13.Top = 0.0!
        Me.TextBox13.Width = 1.0!
        '
        'txtTranAmt
        '
        Me.txtTranAmt.ClassName = "DetailLine"
        Me.txtTranAmt.DataField = "TranAmt"
        Me.txtTranAmt.Height = 0.1875!
        Me.txtTranAmt.Left = 5.515!
        Me.txtTranAmt.Name = "txtTranAmt"
        Me.txtTranAmt.OutputFormat = "c"
        Me.txtTranAmt.Style = "text-align: right; vertical-align: middle"
        Me.txtTranAmt.Text = " "
        Me.txtTranAmt.Top = 0.0!
        Me.txtTranAmt.Width = 0.9850001!
        '
        'txtBalance
        '
        Me.txtBalance.ClassName = "DetailLine"
        Me.txtBalance.Height = 0.1875!
        Me.txtBalance.Left = 6.500001!
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.OutputFormat = "c"
        Me.txtBalance.Style = "text-align: right; vertical-align: middle"
        Me.txtBalance.Text = " "
        Me.txtBalance.Top = 0.0!
        Me.txtBalance.Width = 1.0!
        '
        'TextBox16
        '
        Me.TextBox16.ClassName = "DetailLine"
        Me.TextBox16.DataField = "DueDate"
        Me.TextBox16.Height = 0.1875!
        Me.TextBox16.Left = 2.559!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = "d"
        Me.TextBox16.Style = "text-align: center; vertical-align: middle"
        Me.TextBox16.Text = " "
        Me.TextBox16.Top = 0.0!
        Me.TextBox16.Width = 0.8125!
        '
        'txtProjCamp
        '
        Me.txtProjCamp.ClassName = "DetailLine"
        Me.txtProjCamp.DataField = "ProjCamp"
        Me.txtProjCamp.DistinctField = ""
        Me.txtProjCamp.Height = 0.1875!
        Me.txtProjCamp.Left = 3.359!
        Me.txtProjCamp.Name = "txtProjCamp"
        Me.txtProjCamp.Style = "color: #000000; text-align: center; vertical-align: middle"
        Me.txtProjCamp.SummaryGroup = ""
        Me.txtProjCamp.Text = " "
        Me.txtProjCamp.Top = 0.0!
        Me.txtProjCamp.Width = 2.156!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.CanShrink = True
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
        Me.PageFooter.Height = 0.2291667!
        Me.PageFooter.Name = "PageFooter"
        '
        'lblPage2
        '
        Me.lblPage2.Height = 0.156!
        Me.lblPage2.Left = 0.382!
        Me.lblPage2.Name = "lblPage2"
        Me.lblPage2.Style = "font-size: 8pt; text-align: left; vertical-align: bottom"
        Me.lblPage2.SummaryGroup = "InvoiceHeader"
        Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage2.Text = "#"
        Me.lblPage2.Top = 0.031!
        Me.lblPage2.Width = 0.241!
        '
        'lblPage4
        '
        Me.lblPage4.Height = 0.156!
        Me.lblPage4.Left = 0.755!
        Me.lblPage4.Name = "lblPage4"
        Me.lblPage4.Style = "font-size: 8pt"
        Me.lblPage4.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Count
        Me.lblPage4.SummaryGroup = "InvoiceHeader"
        Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage4.Text = "m"
        Me.lblPage4.Top = 0.031!
        Me.lblPage4.Width = 0.241!
        '
        'lblPage1
        '
        Me.lblPage1.Height = 0.15625!
        Me.lblPage1.HyperLink = Nothing
        Me.lblPage1.Left = 0.0!
        Me.lblPage1.Name = "lblPage1"
        Me.lblPage1.Style = "font-size: 8pt"
        Me.lblPage1.Text = "Page:"
        Me.lblPage1.Top = 0.031!
        Me.lblPage1.Width = 0.375!
        '
        'lblPage3
        '
        Me.lblPage3.Height = 0.156!
        Me.lblPage3.HyperLink = Nothing
        Me.lblPage3.Left = 0.623!
        Me.lblPage3.Name = "lblPage3"
        Me.lblPage3.Style = "font-size: 8pt"
        Me.lblPage3.Text = "of"
        Me.lblPage3.Top = 0.031!
        Me.lblPage3.Width = 0.132!
        '
        'InvoiceHeader
        '
        Me.InvoiceHeader.CanShrink = True
        Me.InvoiceHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAddress, Me.txtBillingAddress, Me.Image1, Me.lblInvoiceHeading})
        Me.InvoiceHeader.DataField = "ClientKey"
        Me.InvoiceHeader.Height = 2.28125!
        Me.InvoiceHeader.Name = "InvoiceHeader"
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = True
        Me.txtAddress.ClassName = "Address"
        Me.txtAddress.Height = 0.875!
        Me.txtAddress.Left = 4.938!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.8750001!
        Me.txtAddress.Width = 2.5625!
        '
        'txtBillingAddress
        '
        Me.txtBillingAddress.CanShrink = True
        Me.txtBillingAddress.ClassName = "Address"
        Me.txtBillingAddress.Height = 0.96875!
        Me.txtBillingAddress.Left = 0.0!
        Me.txtBillingAddress.Name = "txtBillingAddress"
        Me.txtBillingAddress.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 5)
        Me.txtBillingAddress.Text = Nothing
        Me.txtBillingAddress.Top = 1.28125!
        Me.txtBillingAddress.Width = 3.34375!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageBytes = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblInvoiceHeading
        '
        Me.lblInvoiceHeading.Height = 0.3125!
        Me.lblInvoiceHeading.Left = 4.9375!
        Me.lblInvoiceHeading.Name = "lblInvoiceHeading"
        Me.lblInvoiceHeading.Style = "background-color: rgb(255,255,255); font-size: 14pt; font-weight: bold; text-alig" & _
    "n: left"
        Me.lblInvoiceHeading.Text = "Statement"
        Me.lblInvoiceHeading.Top = 0.015625!
        Me.lblInvoiceHeading.Width = 2.5625!
        '
        'InvoiceFooter
        '
        Me.InvoiceFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooterComment, Me.txtFirstPeriod, Me.txtSecondPeriod, Me.txtThirdPeriod, Me.txtFourthPeriod, Me.txtAging1, Me.txtAging2, Me.txtAging3, Me.txtAging4, Me.lblAsOfDate, Me.txtAsOfDate})
        Me.InvoiceFooter.Height = 1.197222!
        Me.InvoiceFooter.KeepTogether = True
        Me.InvoiceFooter.Name = "InvoiceFooter"
        Me.InvoiceFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        Me.InvoiceFooter.PrintAtBottom = True
        '
        'txtFooterComment
        '
        Me.txtFooterComment.CanShrink = True
        Me.txtFooterComment.ClassName = "Footer"
        Me.txtFooterComment.Height = 0.1875!
        Me.txtFooterComment.Left = 0.0!
        Me.txtFooterComment.Name = "txtFooterComment"
        Me.txtFooterComment.Text = "Field8"
        Me.txtFooterComment.Top = 0.953125!
        Me.txtFooterComment.Width = 6.359375!
        '
        'txtFirstPeriod
        '
        Me.txtFirstPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.ClassName = "Footer"
        Me.txtFirstPeriod.Height = 0.25!
        Me.txtFirstPeriod.Left = 0.5!
        Me.txtFirstPeriod.Name = "txtFirstPeriod"
        Me.txtFirstPeriod.Style = "text-align: center; vertical-align: middle"
        Me.txtFirstPeriod.Text = Nothing
        Me.txtFirstPeriod.Top = 0.359375!
        Me.txtFirstPeriod.Width = 1.59375!
        '
        'txtSecondPeriod
        '
        Me.txtSecondPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.ClassName = "Footer"
        Me.txtSecondPeriod.Height = 0.25!
        Me.txtSecondPeriod.Left = 2.094!
        Me.txtSecondPeriod.Name = "txtSecondPeriod"
        Me.txtSecondPeriod.Style = "text-align: center; vertical-align: middle"
        Me.txtSecondPeriod.Text = Nothing
        Me.txtSecondPeriod.Top = 0.359!
        Me.txtSecondPeriod.Width = 1.59375!
        '
        'txtThirdPeriod
        '
        Me.txtThirdPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.ClassName = "Footer"
        Me.txtThirdPeriod.Height = 0.25!
        Me.txtThirdPeriod.Left = 3.687!
        Me.txtThirdPeriod.Name = "txtThirdPeriod"
        Me.txtThirdPeriod.Style = "text-align: center; vertical-align: middle"
        Me.txtThirdPeriod.Text = Nothing
        Me.txtThirdPeriod.Top = 0.359!
        Me.txtThirdPeriod.Width = 1.59375!
        '
        'txtFourthPeriod
        '
        Me.txtFourthPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.ClassName = "Footer"
        Me.txtFourthPeriod.Height = 0.25!
        Me.txtFourthPeriod.Left = 5.281!
        Me.txtFourthPeriod.Name = "txtFourthPeriod"
        Me.txtFourthPeriod.Style = "text-align: center; vertical-align: middle"
        Me.txtFourthPeriod.Text = Nothing
        Me.txtFourthPeriod.Top = 0.359!
        Me.txtFourthPeriod.Width = 1.59375!
        '
        'txtAging1
        '
        Me.txtAging1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging1.ClassName = "Footer"
        Me.txtAging1.Height = 0.25!
        Me.txtAging1.Left = 0.5!
        Me.txtAging1.Name = "txtAging1"
        Me.txtAging1.OutputFormat = "c"
        Me.txtAging1.Style = "text-align: center; vertical-align: middle"
        Me.txtAging1.Text = Nothing
        Me.txtAging1.Top = 0.609375!
        Me.txtAging1.Width = 1.59375!
        '
        'txtAging2
        '
        Me.txtAging2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging2.ClassName = "Footer"
        Me.txtAging2.Height = 0.25!
        Me.txtAging2.Left = 2.09375!
        Me.txtAging2.Name = "txtAging2"
        Me.txtAging2.OutputFormat = "c"
        Me.txtAging2.Style = "text-align: center; vertical-align: middle"
        Me.txtAging2.Text = Nothing
        Me.txtAging2.Top = 0.609375!
        Me.txtAging2.Width = 1.59375!
        '
        'txtAging3
        '
        Me.txtAging3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging3.ClassName = "Footer"
        Me.txtAging3.Height = 0.25!
        Me.txtAging3.Left = 3.6875!
        Me.txtAging3.Name = "txtAging3"
        Me.txtAging3.OutputFormat = "c"
        Me.txtAging3.Style = "text-align: center; vertical-align: middle"
        Me.txtAging3.Text = Nothing
        Me.txtAging3.Top = 0.609375!
        Me.txtAging3.Width = 1.59375!
        '
        'txtAging4
        '
        Me.txtAging4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAging4.ClassName = "Footer"
        Me.txtAging4.Height = 0.25!
        Me.txtAging4.Left = 5.28125!
        Me.txtAging4.Name = "txtAging4"
        Me.txtAging4.OutputFormat = "c"
        Me.txtAging4.Style = "text-align: center; vertical-align: middle"
        Me.txtAging4.Text = Nothing
        Me.txtAging4.Top = 0.609375!
        Me.txtAging4.Width = 1.59375!
        '
        'lblAsOfDate
        '
        Me.lblAsOfDate.ClassName = "Footer"
        Me.lblAsOfDate.Height = 0.1875!
        Me.lblAsOfDate.Left = 0.5!
        Me.lblAsOfDate.Name = "lblAsOfDate"
        Me.lblAsOfDate.Style = "font-size: 8pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.lblAsOfDate.Text = "As of"
        Me.lblAsOfDate.Top = 0.09375!
        Me.lblAsOfDate.Width = 0.3!
        '
        'txtAsOfDate
        '
        Me.txtAsOfDate.ClassName = "Footer"
        Me.txtAsOfDate.Height = 0.1875!
        Me.txtAsOfDate.Left = 0.8!
        Me.txtAsOfDate.Name = "txtAsOfDate"
        Me.txtAsOfDate.OutputFormat = "d"
        Me.txtAsOfDate.Style = "font-size: 8pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtAsOfDate.Text = Nothing
        Me.txtAsOfDate.Top = 0.094!
        Me.txtAsOfDate.Width = 1.87475!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox5, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox19, Me.TextBox20})
        Me.GroupHeader1.DataField = "ClientKey"
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.ClassName = "DetailsHeader"
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 0.0!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "text-align: center; vertical-align: middle"
        Me.TextBox5.Text = "Date"
        Me.TextBox5.Top = 0.0625!
        Me.TextBox5.Width = 0.8!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.ClassName = "DetailsHeader"
        Me.TextBox7.Height = 0.1875!
        Me.TextBox7.Left = 1.559!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "text-align: center; vertical-align: middle"
        Me.TextBox7.Text = "Tran Ref #"
        Me.TextBox7.Top = 0.0625!
        Me.TextBox7.Width = 1.0!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.ClassName = "DetailsHeader"
        Me.TextBox8.Height = 0.1875!
        Me.TextBox8.Left = 5.515!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "text-align: center; vertical-align: middle"
        Me.TextBox8.Text = "Amount"
        Me.TextBox8.Top = 0.062!
        Me.TextBox8.Width = 0.9850001!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.ClassName = "DetailsHeader"
        Me.TextBox9.Height = 0.1875!
        Me.TextBox9.Left = 6.500001!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "text-align: center; vertical-align: middle"
        Me.TextBox9.Text = "Balance"
        Me.TextBox9.Top = 0.062!
        Me.TextBox9.Width = 1.0!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.ClassName = "DetailsHeader"
        Me.TextBox10.Height = 0.1875!
        Me.TextBox10.Left = 2.559!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "text-align: center; vertical-align: middle"
        Me.TextBox10.Text = "Due Date"
        Me.TextBox10.Top = 0.0625!
        Me.TextBox10.Width = 0.8!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.ClassName = "DetailsHeader"
        Me.TextBox19.Height = 0.1875!
        Me.TextBox19.Left = 3.359!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "text-align: center; vertical-align: middle"
        Me.TextBox19.Text = "Project/Campaign"
        Me.TextBox19.Top = 0.062!
        Me.TextBox19.Width = 2.156!
        '
        'TextBox20
        '
        Me.TextBox20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.ClassName = "DetailsHeader"
        Me.TextBox20.Height = 0.1875!
        Me.TextBox20.Left = 0.8!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "text-align: center; vertical-align: middle"
        Me.TextBox20.Text = "Tran Type"
        Me.TextBox20.Top = 0.0625!
        Me.TextBox20.Width = 0.759!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox18})
        Me.GroupFooter1.Height = 0.3847222!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'TextBox18
        '
        Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.ClassName = "DetailLine"
        Me.TextBox18.DataField = "TranAmt"
        Me.TextBox18.Height = 0.1875!
        Me.TextBox18.Left = 6.500001!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = "c"
        Me.TextBox18.Style = "text-align: right; vertical-align: middle"
        Me.TextBox18.SummaryGroup = "GroupHeader1"
        Me.TextBox18.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox18.Text = " "
        Me.TextBox18.Top = 0.0625!
        Me.TextBox18.Width = 1.0!
        '
        'rptARStatementRunningBalance
        '
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.InvoiceHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.InvoiceFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" & _
            "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: middle", "InvHeading", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: middle", "InvDetail", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet1"), "Footer", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet2"), "DetailLine"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet3"), "DetailsHeader"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet4"), "Address"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet5"), "Header"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet6"), "Label"))
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTranAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjCamp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAging1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAging2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAging3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAging4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAsOfDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAsOfDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Public WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private WithEvents lblInvoiceHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private f As New GALTEVIO.Framework.Functions
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents InvoiceHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents InvoiceFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBillingAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTranAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjCamp As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtFooterComment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAging1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAging2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAging3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAging4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblAsOfDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAsOfDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label
End Class
End Namespace
