Namespace Reports.StandardReports
Partial Public Class rptQuestRptToFinance
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'Required by the ActiveReports Designer
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuestRptToFinance))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        Me.txtLinks = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox47 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox48 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox49 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox50 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Field54 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field60 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox46 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinksGF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks2GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks3GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks4GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks5GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks6GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks7GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks8GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks9GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLinks10GF = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.txtLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox50, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field60, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinksGF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks2GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks3GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks4GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks5GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks6GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks7GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks8GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks9GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinks10GF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtActualHours, Me.txtLaborGross, Me.txtInvoiceNumber, Me.Field61, Me.TextBox17, Me.TextBox18, Me.TextBox19, Me.TextBox20, Me.TextBox21, Me.TextBox22, Me.TextBox23, Me.TextBox24, Me.TextBox25, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.txtLinks, Me.txtLinks2, Me.txtLinks3, Me.txtLinks4, Me.txtLinks5, Me.txtLinks6, Me.txtLinks7, Me.txtLinks8, Me.txtLinks9, Me.txtLinks10, Me.TextBox32, Me.TextBox36, Me.TextBox37, Me.TextBox38, Me.TextBox47, Me.TextBox48, Me.TextBox49, Me.TextBox50, Me.TextBox51, Me.TextBox52})
        Me.Detail.Height = 0.1623334!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.DataField = "InvoiceDate"
        Me.txtDetail.Height = 0.125!
        Me.txtDetail.Left = 4.062!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.OutputFormat = resources.GetString("txtDetail.OutputFormat")
        Me.txtDetail.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0!
        Me.txtDetail.Width = 0.84375!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.DataField = "VendorID"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 2.215!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0!
        Me.txtActualHours.Width = 0.875!
        '
        'txtLaborGross
        '
        Me.txtLaborGross.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLaborGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborGross.DataField = "LineTotalCost"
        Me.txtLaborGross.Height = 0.125!
        Me.txtLaborGross.Left = 10.864!
        Me.txtLaborGross.Name = "txtLaborGross"
        Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
        Me.txtLaborGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtLaborGross.Tag = "detail"
        Me.txtLaborGross.Text = Nothing
        Me.txtLaborGross.Top = 0!
        Me.txtLaborGross.Width = 0.8979998!
        '
        'txtInvoiceNumber
        '
        Me.txtInvoiceNumber.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtInvoiceNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoiceNumber.DataField = "InvoiceNumber"
        Me.txtInvoiceNumber.Height = 0.125!
        Me.txtInvoiceNumber.Left = 1.152!
        Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
        Me.txtInvoiceNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtInvoiceNumber.Tag = "detail"
        Me.txtInvoiceNumber.Text = Nothing
        Me.txtInvoiceNumber.Top = 0!
        Me.txtInvoiceNumber.Width = 1.063!
        '
        'Field61
        '
        Me.Field61.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.Field61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.DataField = "ApprovedByPOLimit"
        Me.Field61.Height = 0.125!
        Me.Field61.Left = 11.762!
        Me.Field61.Name = "Field61"
        Me.Field61.OutputFormat = resources.GetString("Field61.OutputFormat")
        Me.Field61.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field61.Tag = "detail"
        Me.Field61.Text = Nothing
        Me.Field61.Top = 0!
        Me.Field61.Width = 1.224999!
        '
        'TextBox17
        '
        Me.TextBox17.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TextBox17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.DataField = "VendorName"
        Me.TextBox17.Height = 0.125!
        Me.TextBox17.Left = 0!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox17.Tag = "detail"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0!
        Me.TextBox17.Width = 1.152!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.DataField = "InvoiceDescription"
        Me.TextBox18.Height = 0.125!
        Me.TextBox18.Left = 4.906!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.TextBox18.Tag = "detail"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 0!
        Me.TextBox18.Width = 1.898!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.DataField = "ShortDescription"
        Me.TextBox19.Height = 0.125!
        Me.TextBox19.Left = 6.804!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox19.Tag = "detail"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 0!
        Me.TextBox19.Width = 1.435001!
        '
        'TextBox20
        '
        Me.TextBox20.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.DataField = "ApprovedByName"
        Me.TextBox20.Height = 0.125!
        Me.TextBox20.Left = 12.987!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
        Me.TextBox20.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox20.Tag = "detail"
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 0!
        Me.TextBox20.Width = 0.875!
        '
        'TextBox21
        '
        Me.TextBox21.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TextBox21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.DataField = "ApprovedDate"
        Me.TextBox21.Height = 0.125!
        Me.TextBox21.Left = 14.769!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox21.Tag = "detail"
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0!
        Me.TextBox21.Width = 0.8660002!
        '
        'TextBox22
        '
        Me.TextBox22.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.DataField = "CFBusUnit"
        Me.TextBox22.Height = 0.125!
        Me.TextBox22.Left = 15.635!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.OutputFormat = resources.GetString("TextBox22.OutputFormat")
        Me.TextBox22.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox22.Tag = "detail"
        Me.TextBox22.Text = Nothing
        Me.TextBox22.Top = 0!
        Me.TextBox22.Width = 0.5490007!
        '
        'TextBox23
        '
        Me.TextBox23.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.DataField = "CFDeptID"
        Me.TextBox23.Height = 0.125!
        Me.TextBox23.Left = 16.184!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.OutputFormat = resources.GetString("TextBox23.OutputFormat")
        Me.TextBox23.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox23.Tag = "detail"
        Me.TextBox23.Text = Nothing
        Me.TextBox23.Top = 0!
        Me.TextBox23.Width = 0.5490007!
        '
        'TextBox24
        '
        Me.TextBox24.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.DataField = "CFSiteCode"
        Me.TextBox24.Height = 0.125!
        Me.TextBox24.Left = 16.733!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.OutputFormat = resources.GetString("TextBox24.OutputFormat")
        Me.TextBox24.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox24.Tag = "detail"
        Me.TextBox24.Text = Nothing
        Me.TextBox24.Top = 0!
        Me.TextBox24.Width = 0.5490007!
        '
        'TextBox25
        '
        Me.TextBox25.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.DataField = "CFRBU"
        Me.TextBox25.Height = 0.125!
        Me.TextBox25.Left = 17.282!
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.OutputFormat = resources.GetString("TextBox25.OutputFormat")
        Me.TextBox25.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox25.Tag = "detail"
        Me.TextBox25.Text = Nothing
        Me.TextBox25.Top = 0!
        Me.TextBox25.Width = 0.5490007!
        '
        'TextBox26
        '
        Me.TextBox26.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.DataField = "CFLOB"
        Me.TextBox26.Height = 0.125!
        Me.TextBox26.Left = 17.831!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.OutputFormat = resources.GetString("TextBox26.OutputFormat")
        Me.TextBox26.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox26.Tag = "detail"
        Me.TextBox26.Text = Nothing
        Me.TextBox26.Top = 0!
        Me.TextBox26.Width = 0.5490007!
        '
        'TextBox27
        '
        Me.TextBox27.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.DataField = "GLCode"
        Me.TextBox27.Height = 0.125!
        Me.TextBox27.Left = 18.38!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.OutputFormat = resources.GetString("TextBox27.OutputFormat")
        Me.TextBox27.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox27.Tag = "detail"
        Me.TextBox27.Text = Nothing
        Me.TextBox27.Top = 0!
        Me.TextBox27.Width = 0.5490007!
        '
        'TextBox28
        '
        Me.TextBox28.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.DataField = "ProjectNumber"
        Me.TextBox28.Height = 0.125!
        Me.TextBox28.Left = 18.929!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.OutputFormat = resources.GetString("TextBox28.OutputFormat")
        Me.TextBox28.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox28.Tag = "detail"
        Me.TextBox28.Text = Nothing
        Me.TextBox28.Top = 0!
        Me.TextBox28.Width = 0.8460007!
        '
        'TextBox29
        '
        Me.TextBox29.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.DataField = "CFFinanceProjCode"
        Me.TextBox29.Height = 0.125!
        Me.TextBox29.Left = 19.775!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.OutputFormat = resources.GetString("TextBox29.OutputFormat")
        Me.TextBox29.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox29.Tag = "detail"
        Me.TextBox29.Text = Nothing
        Me.TextBox29.Top = 0!
        Me.TextBox29.Width = 1.104001!
        '
        'TextBox30
        '
        Me.TextBox30.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox30.DataField = "ConcatenatedFields"
        Me.TextBox30.Height = 0.125!
        Me.TextBox30.Left = 20.879!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.OutputFormat = resources.GetString("TextBox30.OutputFormat")
        Me.TextBox30.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox30.Tag = "detail"
        Me.TextBox30.Text = Nothing
        Me.TextBox30.Top = 0!
        Me.TextBox30.Width = 2.219007!
        '
        'txtLinks
        '
        Me.txtLinks.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks.DataField = "URLLink"
        Me.txtLinks.Height = 0.125!
        Me.txtLinks.Left = 28.527!
        Me.txtLinks.Name = "txtLinks"
        Me.txtLinks.OutputFormat = resources.GetString("txtLinks.OutputFormat")
        Me.txtLinks.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks.Tag = "detail"
        Me.txtLinks.Text = Nothing
        Me.txtLinks.Top = 0.037!
        Me.txtLinks.Width = 0.9110012!
        '
        'txtLinks2
        '
        Me.txtLinks2.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks2.DataField = "URLLink"
        Me.txtLinks2.Height = 0.125!
        Me.txtLinks2.Left = 29.438!
        Me.txtLinks2.Name = "txtLinks2"
        Me.txtLinks2.OutputFormat = resources.GetString("txtLinks2.OutputFormat")
        Me.txtLinks2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks2.Tag = "detail"
        Me.txtLinks2.Text = Nothing
        Me.txtLinks2.Top = 0!
        Me.txtLinks2.Width = 1.081999!
        '
        'txtLinks3
        '
        Me.txtLinks3.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks3.DataField = "URLLink"
        Me.txtLinks3.Height = 0.125!
        Me.txtLinks3.Left = 30.52!
        Me.txtLinks3.Name = "txtLinks3"
        Me.txtLinks3.OutputFormat = resources.GetString("txtLinks3.OutputFormat")
        Me.txtLinks3.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks3.Tag = "detail"
        Me.txtLinks3.Text = Nothing
        Me.txtLinks3.Top = 0!
        Me.txtLinks3.Width = 0.8840014!
        '
        'txtLinks4
        '
        Me.txtLinks4.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks4.DataField = "URLLink"
        Me.txtLinks4.Height = 0.125!
        Me.txtLinks4.Left = 31.404!
        Me.txtLinks4.Name = "txtLinks4"
        Me.txtLinks4.OutputFormat = resources.GetString("txtLinks4.OutputFormat")
        Me.txtLinks4.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks4.Tag = "detail"
        Me.txtLinks4.Text = Nothing
        Me.txtLinks4.Top = 0!
        Me.txtLinks4.Width = 0.8840014!
        '
        'txtLinks5
        '
        Me.txtLinks5.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks5.DataField = "URLLink"
        Me.txtLinks5.Height = 0.125!
        Me.txtLinks5.Left = 32.288!
        Me.txtLinks5.Name = "txtLinks5"
        Me.txtLinks5.OutputFormat = resources.GetString("txtLinks5.OutputFormat")
        Me.txtLinks5.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks5.Tag = "detail"
        Me.txtLinks5.Text = Nothing
        Me.txtLinks5.Top = 0!
        Me.txtLinks5.Width = 0.8840014!
        '
        'txtLinks6
        '
        Me.txtLinks6.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks6.DataField = "URLLink"
        Me.txtLinks6.Height = 0.125!
        Me.txtLinks6.Left = 33.172!
        Me.txtLinks6.Name = "txtLinks6"
        Me.txtLinks6.OutputFormat = resources.GetString("txtLinks6.OutputFormat")
        Me.txtLinks6.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks6.Tag = "detail"
        Me.txtLinks6.Text = Nothing
        Me.txtLinks6.Top = 0!
        Me.txtLinks6.Width = 0.8840014!
        '
        'txtLinks7
        '
        Me.txtLinks7.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks7.DataField = "URLLink"
        Me.txtLinks7.Height = 0.125!
        Me.txtLinks7.Left = 34.05601!
        Me.txtLinks7.Name = "txtLinks7"
        Me.txtLinks7.OutputFormat = resources.GetString("txtLinks7.OutputFormat")
        Me.txtLinks7.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks7.Tag = "detail"
        Me.txtLinks7.Text = Nothing
        Me.txtLinks7.Top = 0!
        Me.txtLinks7.Width = 0.8840014!
        '
        'txtLinks8
        '
        Me.txtLinks8.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks8.DataField = "URLLink"
        Me.txtLinks8.Height = 0.125!
        Me.txtLinks8.Left = 34.94001!
        Me.txtLinks8.Name = "txtLinks8"
        Me.txtLinks8.OutputFormat = resources.GetString("txtLinks8.OutputFormat")
        Me.txtLinks8.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks8.Tag = "detail"
        Me.txtLinks8.Text = Nothing
        Me.txtLinks8.Top = 0!
        Me.txtLinks8.Width = 0.8840014!
        '
        'txtLinks9
        '
        Me.txtLinks9.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks9.DataField = "URLLink"
        Me.txtLinks9.Height = 0.125!
        Me.txtLinks9.Left = 35.82401!
        Me.txtLinks9.Name = "txtLinks9"
        Me.txtLinks9.OutputFormat = resources.GetString("txtLinks9.OutputFormat")
        Me.txtLinks9.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks9.Tag = "detail"
        Me.txtLinks9.Text = Nothing
        Me.txtLinks9.Top = 0!
        Me.txtLinks9.Width = 0.8840014!
        '
        'txtLinks10
        '
        Me.txtLinks10.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks10.DataField = "URLLink"
        Me.txtLinks10.Height = 0.125!
        Me.txtLinks10.Left = 36.70802!
        Me.txtLinks10.Name = "txtLinks10"
        Me.txtLinks10.OutputFormat = resources.GetString("txtLinks10.OutputFormat")
        Me.txtLinks10.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks10.Tag = "detail"
        Me.txtLinks10.Text = Nothing
        Me.txtLinks10.Top = 0!
        Me.txtLinks10.Width = 0.8840014!
        '
        'TextBox32
        '
        Me.TextBox32.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox32.DataField = "CFApprovedByID"
        Me.TextBox32.Height = 0.125!
        Me.TextBox32.Left = 13.862!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.OutputFormat = resources.GetString("TextBox32.OutputFormat")
        Me.TextBox32.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox32.Tag = "detail"
        Me.TextBox32.Text = Nothing
        Me.TextBox32.Top = 0!
        Me.TextBox32.Width = 0.875!
        '
        'TextBox36
        '
        Me.TextBox36.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.DataField = "TotalCost"
        Me.TextBox36.Height = 0.125!
        Me.TextBox36.Left = 8.239!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.OutputFormat = resources.GetString("TextBox36.OutputFormat")
        Me.TextBox36.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox36.Tag = "detail"
        Me.TextBox36.Text = Nothing
        Me.TextBox36.Top = 0!
        Me.TextBox36.Width = 0.875!
        '
        'TextBox37
        '
        Me.TextBox37.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.DataField = "Tax"
        Me.TextBox37.Height = 0.125!
        Me.TextBox37.Left = 9.114!
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.OutputFormat = resources.GetString("TextBox37.OutputFormat")
        Me.TextBox37.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox37.Tag = "detail"
        Me.TextBox37.Text = Nothing
        Me.TextBox37.Top = 0!
        Me.TextBox37.Width = 0.875!
        '
        'TextBox38
        '
        Me.TextBox38.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.DataField = "Freight"
        Me.TextBox38.Height = 0.125!
        Me.TextBox38.Left = 9.989!
        Me.TextBox38.Name = "TextBox38"
        Me.TextBox38.OutputFormat = resources.GetString("TextBox38.OutputFormat")
        Me.TextBox38.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox38.Tag = "detail"
        Me.TextBox38.Text = Nothing
        Me.TextBox38.Top = 0!
        Me.TextBox38.Width = 0.875!
        '
        'TextBox47
        '
        Me.TextBox47.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox47.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox47.DataField = "CFVendorAddress"
        Me.TextBox47.Height = 0.125!
        Me.TextBox47.Left = 3.09!
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.OutputFormat = resources.GetString("TextBox47.OutputFormat")
        Me.TextBox47.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox47.Tag = "detail"
        Me.TextBox47.Text = Nothing
        Me.TextBox47.Top = 0!
        Me.TextBox47.Width = 0.9720003!
        '
        'TextBox48
        '
        Me.TextBox48.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox48.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox48.DataField = "RemitAddress1"
        Me.TextBox48.Height = 0.125!
        Me.TextBox48.Left = 23.099!
        Me.TextBox48.Name = "TextBox48"
        Me.TextBox48.OutputFormat = resources.GetString("TextBox48.OutputFormat")
        Me.TextBox48.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox48.Tag = "detail"
        Me.TextBox48.Text = Nothing
        Me.TextBox48.Top = 0!
        Me.TextBox48.Width = 1.596999!
        '
        'TextBox49
        '
        Me.TextBox49.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox49.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox49.DataField = "RemitAddress2"
        Me.TextBox49.Height = 0.125!
        Me.TextBox49.Left = 24.696!
        Me.TextBox49.Name = "TextBox49"
        Me.TextBox49.OutputFormat = resources.GetString("TextBox49.OutputFormat")
        Me.TextBox49.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox49.Tag = "detail"
        Me.TextBox49.Text = Nothing
        Me.TextBox49.Top = 0!
        Me.TextBox49.Width = 1.314002!
        '
        'TextBox50
        '
        Me.TextBox50.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox50.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox50.DataField = "RemitCity"
        Me.TextBox50.Height = 0.125!
        Me.TextBox50.Left = 26.01!
        Me.TextBox50.Name = "TextBox50"
        Me.TextBox50.OutputFormat = resources.GetString("TextBox50.OutputFormat")
        Me.TextBox50.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox50.Tag = "detail"
        Me.TextBox50.Text = Nothing
        Me.TextBox50.Top = 0!
        Me.TextBox50.Width = 0.9889995!
        '
        'TextBox51
        '
        Me.TextBox51.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox51.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox51.DataField = "RemitState"
        Me.TextBox51.Height = 0.125!
        Me.TextBox51.Left = 26.999!
        Me.TextBox51.Name = "TextBox51"
        Me.TextBox51.OutputFormat = resources.GetString("TextBox51.OutputFormat")
        Me.TextBox51.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox51.Tag = "detail"
        Me.TextBox51.Text = Nothing
        Me.TextBox51.Top = 0!
        Me.TextBox51.Width = 0.7640009!
        '
        'TextBox52
        '
        Me.TextBox52.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox52.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox52.DataField = "RemitPostalCode"
        Me.TextBox52.Height = 0.125!
        Me.TextBox52.Left = 27.763!
        Me.TextBox52.Name = "TextBox52"
        Me.TextBox52.OutputFormat = resources.GetString("TextBox52.OutputFormat")
        Me.TextBox52.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox52.Tag = "detail"
        Me.TextBox52.Text = Nothing
        Me.TextBox52.Top = 0!
        Me.TextBox52.Width = 0.7640008!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field54, Me.Field55})
        Me.ReportFooter.Height = 0.34375!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Field54
        '
        Me.Field54.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field54.DataField = "LineTotalCost"
        Me.Field54.Height = 0.125!
        Me.Field54.Left = 10.864!
        Me.Field54.Name = "Field54"
        Me.Field54.OutputFormat = resources.GetString("Field54.OutputFormat")
        Me.Field54.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field54.SummaryGroup = "GroupHeader2"
        Me.Field54.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Field54.Text = Nothing
        Me.Field54.Top = 0.03!
        Me.Field54.Width = 0.8979998!
        '
        'Field55
        '
        Me.Field55.Height = 0.125!
        Me.Field55.Left = 0!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field55.Text = "Grand Total:"
        Me.Field55.Top = 0.03!
        Me.Field55.Width = 1.152!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.Field9, Me.Field56, Me.Field60, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox31, Me.TextBox33, Me.TextBox34, Me.TextBox35, Me.TextBox41, Me.TextBox42, Me.TextBox43, Me.TextBox44, Me.TextBox45, Me.TextBox46, Me.TextBox39})
        Me.PageHeader.Height = 0.2!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 4.062!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Invoice Date"
        Me.Field2.Top = 0!
        Me.Field2.Width = 0.84375!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 10.864!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Line Net Cost"
        Me.Field7.Top = 0!
        Me.Field7.Width = 0.8979998!
        '
        'Field9
        '
        Me.Field9.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Height = 0.15625!
        Me.Field9.Left = 2.215!
        Me.Field9.Name = "Field9"
        Me.Field9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field9.Tag = "heading"
        Me.Field9.Text = "Vendor ID"
        Me.Field9.Top = 0!
        Me.Field9.Width = 0.875!
        '
        'Field56
        '
        Me.Field56.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field56.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field56.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field56.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field56.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Height = 0.15625!
        Me.Field56.Left = 1.152!
        Me.Field56.Name = "Field56"
        Me.Field56.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field56.Tag = "heading"
        Me.Field56.Text = "Invoice Number"
        Me.Field56.Top = 0!
        Me.Field56.Width = 1.0625!
        '
        'Field60
        '
        Me.Field60.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field60.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field60.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field60.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field60.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Height = 0.15625!
        Me.Field60.Left = 11.762!
        Me.Field60.Name = "Field60"
        Me.Field60.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field60.Tag = "heading"
        Me.Field60.Text = "Max Approval Amount"
        Me.Field60.Top = 0!
        Me.Field60.Width = 1.225!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Vendor Name"
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 1.152!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 4.906!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Invoice Description"
        Me.TextBox2.Top = 0!
        Me.TextBox2.Width = 1.898!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 6.804!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Detail Description"
        Me.TextBox3.Top = 0!
        Me.TextBox3.Width = 1.435001!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 12.987!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Approver Name"
        Me.TextBox4.Top = 0!
        Me.TextBox4.Width = 0.891!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 14.769!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Date Approved"
        Me.TextBox5.Top = 0!
        Me.TextBox5.Width = 0.8660005!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 15.635!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "BU"
        Me.TextBox6.Top = 0!
        Me.TextBox6.Width = 0.5490003!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Height = 0.15625!
        Me.TextBox7.Left = 16.184!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox7.Tag = "heading"
        Me.TextBox7.Text = "Dept ID"
        Me.TextBox7.Top = 0!
        Me.TextBox7.Width = 0.5490003!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Height = 0.15625!
        Me.TextBox8.Left = 16.733!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox8.Tag = "heading"
        Me.TextBox8.Text = "Site Code"
        Me.TextBox8.Top = 0!
        Me.TextBox8.Width = 0.5490003!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 17.282!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox9.Tag = "heading"
        Me.TextBox9.Text = "RBU"
        Me.TextBox9.Top = 0!
        Me.TextBox9.Width = 0.5490003!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 17.831!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox10.Tag = "heading"
        Me.TextBox10.Text = "LOB" & vbCrLf
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 0.5490003!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 18.38!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox11.Tag = "heading"
        Me.TextBox11.Text = "GL Code"
        Me.TextBox11.Top = 0!
        Me.TextBox11.Width = 0.5490003!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 18.929!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox12.Tag = "heading"
        Me.TextBox12.Text = "Project Number"
        Me.TextBox12.Top = 0!
        Me.TextBox12.Width = 0.8459997!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 19.775!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "Finance Project Code"
        Me.TextBox13.Top = 0!
        Me.TextBox13.Width = 1.103999!
        '
        'TextBox14
        '
        Me.TextBox14.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 20.879!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "heading"
        Me.TextBox14.Text = "GL Coding"
        Me.TextBox14.Top = 0!
        Me.TextBox14.Width = 2.22!
        '
        'TextBox15
        '
        Me.TextBox15.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.Height = 0.15625!
        Me.TextBox15.Left = 28.527!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox15.Tag = "heading"
        Me.TextBox15.Text = "Invoice Link"
        Me.TextBox15.Top = 0!
        Me.TextBox15.Width = 0.911002!
        '
        'TextBox31
        '
        Me.TextBox31.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.Height = 0.15625!
        Me.TextBox31.Left = 13.878!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox31.Tag = "heading"
        Me.TextBox31.Text = "Employee ID"
        Me.TextBox31.Top = 0!
        Me.TextBox31.Width = 0.891!
        '
        'TextBox33
        '
        Me.TextBox33.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox33.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox33.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox33.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox33.Height = 0.15625!
        Me.TextBox33.Left = 8.239!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox33.Tag = "heading"
        Me.TextBox33.Text = "Line Cost"
        Me.TextBox33.Top = 0!
        Me.TextBox33.Width = 0.875!
        '
        'TextBox34
        '
        Me.TextBox34.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox34.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox34.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox34.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox34.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox34.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox34.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox34.Height = 0.15625!
        Me.TextBox34.Left = 9.114!
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox34.Tag = "heading"
        Me.TextBox34.Text = "Tax"
        Me.TextBox34.Top = 0!
        Me.TextBox34.Width = 0.875!
        '
        'TextBox35
        '
        Me.TextBox35.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox35.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox35.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox35.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox35.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox35.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox35.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox35.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox35.Height = 0.15625!
        Me.TextBox35.Left = 9.989!
        Me.TextBox35.Name = "TextBox35"
        Me.TextBox35.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox35.Tag = "heading"
        Me.TextBox35.Text = "Freight"
        Me.TextBox35.Top = 0!
        Me.TextBox35.Width = 0.875!
        '
        'TextBox41
        '
        Me.TextBox41.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Height = 0.15625!
        Me.TextBox41.Left = 3.09!
        Me.TextBox41.Name = "TextBox41"
        Me.TextBox41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox41.Tag = "heading"
        Me.TextBox41.Text = "Address Sequence"
        Me.TextBox41.Top = 0!
        Me.TextBox41.Width = 0.9720004!
        '
        'TextBox42
        '
        Me.TextBox42.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Height = 0.15625!
        Me.TextBox42.Left = 23.099!
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox42.Tag = "heading"
        Me.TextBox42.Text = "Remit Address 1"
        Me.TextBox42.Top = 0!
        Me.TextBox42.Width = 1.597001!
        '
        'TextBox43
        '
        Me.TextBox43.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Height = 0.15625!
        Me.TextBox43.Left = 24.696!
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox43.Tag = "heading"
        Me.TextBox43.Text = "Remit Address 2"
        Me.TextBox43.Top = 0!
        Me.TextBox43.Width = 1.314002!
        '
        'TextBox44
        '
        Me.TextBox44.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Height = 0.15625!
        Me.TextBox44.Left = 26.01!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox44.Tag = "heading"
        Me.TextBox44.Text = "Remit City"
        Me.TextBox44.Top = 0!
        Me.TextBox44.Width = 0.9890009!
        '
        'TextBox45
        '
        Me.TextBox45.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox45.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox45.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox45.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox45.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Height = 0.15625!
        Me.TextBox45.Left = 26.999!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox45.Tag = "heading"
        Me.TextBox45.Text = "Remit State"
        Me.TextBox45.Top = 0!
        Me.TextBox45.Width = 0.7640003!
        '
        'TextBox46
        '
        Me.TextBox46.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox46.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox46.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox46.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox46.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Height = 0.15625!
        Me.TextBox46.Left = 27.763!
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox46.Tag = "heading"
        Me.TextBox46.Text = "Remit Zip"
        Me.TextBox46.Top = 0!
        Me.TextBox46.Width = 0.764!
        '
        'TextBox39
        '
        Me.TextBox39.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Height = 0.15625!
        Me.TextBox39.Left = 29.438!
        Me.TextBox39.Name = "TextBox39"
        Me.TextBox39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox39.Tag = "heading"
        Me.TextBox39.Text = "Add'l Doc"
        Me.TextBox39.Top = 0!
        Me.TextBox39.Width = 1.082002!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.DataField = "InvoiceNumber"
        Me.GroupHeader1.Height = 0.15625!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 8.239!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field43, Me.TextBox16, Me.txtLinksGF, Me.txtLinks2GF, Me.txtLinks3GF, Me.txtLinks4GF, Me.txtLinks5GF, Me.txtLinks6GF, Me.txtLinks7GF, Me.txtLinks8GF, Me.txtLinks9GF, Me.txtLinks10GF})
        Me.GroupFooter1.Height = 0.185!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Field43
        '
        Me.Field43.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.Field43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.DataField = "LineTotalCost"
        Me.Field43.Height = 0.125!
        Me.Field43.Left = 10.864!
        Me.Field43.Name = "Field43"
        Me.Field43.OutputFormat = resources.GetString("Field43.OutputFormat")
        Me.Field43.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field43.SummaryGroup = "GroupHeader1"
        Me.Field43.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field43.Text = Nothing
        Me.Field43.Top = 0!
        Me.Field43.Width = 0.8979998!
        '
        'TextBox16
        '
        Me.TextBox16.Height = 0.125!
        Me.TextBox16.Left = 0!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox16.Text = "Total:"
        Me.TextBox16.Top = 0!
        Me.TextBox16.Width = 1.152!
        '
        'txtLinksGF
        '
        Me.txtLinksGF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinksGF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinksGF.DataField = "URLLink"
        Me.txtLinksGF.Height = 0.125!
        Me.txtLinksGF.Left = 28.527!
        Me.txtLinksGF.Name = "txtLinksGF"
        Me.txtLinksGF.OutputFormat = resources.GetString("txtLinksGF.OutputFormat")
        Me.txtLinksGF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinksGF.Tag = "detail"
        Me.txtLinksGF.Text = Nothing
        Me.txtLinksGF.Top = 0!
        Me.txtLinksGF.Width = 0.9110012!
        '
        'txtLinks2GF
        '
        Me.txtLinks2GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks2GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks2GF.DataField = "URLLink"
        Me.txtLinks2GF.Height = 0.125!
        Me.txtLinks2GF.Left = 29.438!
        Me.txtLinks2GF.Name = "txtLinks2GF"
        Me.txtLinks2GF.OutputFormat = resources.GetString("txtLinks2GF.OutputFormat")
        Me.txtLinks2GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks2GF.Tag = "detail"
        Me.txtLinks2GF.Text = Nothing
        Me.txtLinks2GF.Top = 0!
        Me.txtLinks2GF.Width = 1.081999!
        '
        'txtLinks3GF
        '
        Me.txtLinks3GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks3GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks3GF.DataField = "URLLink"
        Me.txtLinks3GF.Height = 0.125!
        Me.txtLinks3GF.Left = 30.52!
        Me.txtLinks3GF.Name = "txtLinks3GF"
        Me.txtLinks3GF.OutputFormat = resources.GetString("txtLinks3GF.OutputFormat")
        Me.txtLinks3GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks3GF.Tag = "detail"
        Me.txtLinks3GF.Text = Nothing
        Me.txtLinks3GF.Top = 0!
        Me.txtLinks3GF.Width = 0.8840014!
        '
        'txtLinks4GF
        '
        Me.txtLinks4GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks4GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks4GF.DataField = "URLLink"
        Me.txtLinks4GF.Height = 0.125!
        Me.txtLinks4GF.Left = 31.404!
        Me.txtLinks4GF.Name = "txtLinks4GF"
        Me.txtLinks4GF.OutputFormat = resources.GetString("txtLinks4GF.OutputFormat")
        Me.txtLinks4GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks4GF.Tag = "detail"
        Me.txtLinks4GF.Text = Nothing
        Me.txtLinks4GF.Top = 0!
        Me.txtLinks4GF.Width = 0.8840014!
        '
        'txtLinks5GF
        '
        Me.txtLinks5GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks5GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks5GF.DataField = "URLLink"
        Me.txtLinks5GF.Height = 0.125!
        Me.txtLinks5GF.Left = 32.288!
        Me.txtLinks5GF.Name = "txtLinks5GF"
        Me.txtLinks5GF.OutputFormat = resources.GetString("txtLinks5GF.OutputFormat")
        Me.txtLinks5GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks5GF.Tag = "detail"
        Me.txtLinks5GF.Text = Nothing
        Me.txtLinks5GF.Top = 0!
        Me.txtLinks5GF.Width = 0.8840014!
        '
        'txtLinks6GF
        '
        Me.txtLinks6GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks6GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks6GF.DataField = "URLLink"
        Me.txtLinks6GF.Height = 0.125!
        Me.txtLinks6GF.Left = 33.172!
        Me.txtLinks6GF.Name = "txtLinks6GF"
        Me.txtLinks6GF.OutputFormat = resources.GetString("txtLinks6GF.OutputFormat")
        Me.txtLinks6GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks6GF.Tag = "detail"
        Me.txtLinks6GF.Text = Nothing
        Me.txtLinks6GF.Top = 0!
        Me.txtLinks6GF.Width = 0.8840014!
        '
        'txtLinks7GF
        '
        Me.txtLinks7GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks7GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks7GF.DataField = "URLLink"
        Me.txtLinks7GF.Height = 0.125!
        Me.txtLinks7GF.Left = 34.056!
        Me.txtLinks7GF.Name = "txtLinks7GF"
        Me.txtLinks7GF.OutputFormat = resources.GetString("txtLinks7GF.OutputFormat")
        Me.txtLinks7GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks7GF.Tag = "detail"
        Me.txtLinks7GF.Text = Nothing
        Me.txtLinks7GF.Top = 0!
        Me.txtLinks7GF.Width = 0.8840014!
        '
        'txtLinks8GF
        '
        Me.txtLinks8GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks8GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks8GF.DataField = "URLLink"
        Me.txtLinks8GF.Height = 0.125!
        Me.txtLinks8GF.Left = 34.94!
        Me.txtLinks8GF.Name = "txtLinks8GF"
        Me.txtLinks8GF.OutputFormat = resources.GetString("txtLinks8GF.OutputFormat")
        Me.txtLinks8GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks8GF.Tag = "detail"
        Me.txtLinks8GF.Text = Nothing
        Me.txtLinks8GF.Top = 0!
        Me.txtLinks8GF.Width = 0.8840014!
        '
        'txtLinks9GF
        '
        Me.txtLinks9GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks9GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks9GF.DataField = "URLLink"
        Me.txtLinks9GF.Height = 0.125!
        Me.txtLinks9GF.Left = 35.851!
        Me.txtLinks9GF.Name = "txtLinks9GF"
        Me.txtLinks9GF.OutputFormat = resources.GetString("txtLinks9GF.OutputFormat")
        Me.txtLinks9GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks9GF.Tag = "detail"
        Me.txtLinks9GF.Text = Nothing
        Me.txtLinks9GF.Top = 0!
        Me.txtLinks9GF.Width = 0.8840014!
        '
        'txtLinks10GF
        '
        Me.txtLinks10GF.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLinks10GF.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLinks10GF.DataField = "URLLink"
        Me.txtLinks10GF.Height = 0.125!
        Me.txtLinks10GF.Left = 36.73499!
        Me.txtLinks10GF.Name = "txtLinks10GF"
        Me.txtLinks10GF.OutputFormat = resources.GetString("txtLinks10GF.OutputFormat")
        Me.txtLinks10GF.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLinks10GF.Tag = "detail"
        Me.txtLinks10GF.Text = Nothing
        Me.txtLinks10GF.Top = 8.940697E-08!
        Me.txtLinks10GF.Width = 0.8840014!
        '
        'rptQuestRptToFinance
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
        Me.PrintWidth = 36.87532!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.txtLinks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox50, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field60, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinksGF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks2GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks3GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks4GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks5GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks6GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks7GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks8GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks9GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinks10GF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
