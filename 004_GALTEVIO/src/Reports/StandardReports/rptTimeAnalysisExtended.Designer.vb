Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptTimeAnalysisExtended
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(rptTimeAnalysisExtended))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNonBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercNonBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtGrandTotalPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalCostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalPercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalNonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalPercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalGrossAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalPercBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalNonBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalPercNonBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalGrossAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        Me.txtDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF1PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1CostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1GrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1BillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1NonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1GrossAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1BillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PercBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1NonBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PercNonBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1GrossAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TotalHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF2PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2CostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2GrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2BillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2NonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2GrossAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2BillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PercBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2NonBillableHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PercNonBillable3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2GrossAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TotalHours3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercNonBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalCostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalNonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalGrossAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalNonBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalPercNonBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalGrossAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.txtDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1CostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1BillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1NonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1BillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1NonBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PercNonBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TotalHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2CostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2BillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2NonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2BillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2NonBillableHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PercNonBillable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPercNonBillable, Me.txtDetail, Me.txtNonBillableHours, Me.txtBillableHours, Me.txtPercBillable, Me.txtActualHours, Me.txtCostAmount, Me.txtGrossAmount, Me.txtBillableHours2, Me.txtPercBillable2, Me.txtNonBillableHours2, Me.txtPercNonBillable2, Me.txtGrossAmount2, Me.txtBillableHours3, Me.txtPercBillable3, Me.txtNonBillableHours3, Me.txtPercNonBillable3, Me.txtGrossAmount3, Me.txtActualHours2, Me.txtActualHours3})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'txtPercNonBillable
        '
        Me.txtPercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercNonBillable.Height = 0.125!
        Me.txtPercNonBillable.Left = 3.85!
        Me.txtPercNonBillable.Name = "txtPercNonBillable"
        Me.txtPercNonBillable.OutputFormat = resources.GetString("txtPercNonBillable.OutputFormat")
        Me.txtPercNonBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercNonBillable.Tag = "detail"
        Me.txtPercNonBillable.Text = Nothing
        Me.txtPercNonBillable.Top = 0!
        Me.txtPercNonBillable.Width = 0.375!
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.Height = 0.125!
        Me.txtDetail.Left = 0!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 5pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0!
        Me.txtDetail.Width = 1.225!
        '
        'txtNonBillableHours
        '
        Me.txtNonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonBillableHours.DataField = "NonBillableHours"
        Me.txtNonBillableHours.Height = 0.125!
        Me.txtNonBillableHours.Left = 3.1!
        Me.txtNonBillableHours.Name = "txtNonBillableHours"
        Me.txtNonBillableHours.OutputFormat = resources.GetString("txtNonBillableHours.OutputFormat")
        Me.txtNonBillableHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonBillableHours.Tag = "detail"
        Me.txtNonBillableHours.Text = Nothing
        Me.txtNonBillableHours.Top = 0!
        Me.txtNonBillableHours.Width = 0.75!
        '
        'txtBillableHours
        '
        Me.txtBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillableHours.DataField = "BillableHours"
        Me.txtBillableHours.Height = 0.125!
        Me.txtBillableHours.Left = 1.975!
        Me.txtBillableHours.Name = "txtBillableHours"
        Me.txtBillableHours.OutputFormat = resources.GetString("txtBillableHours.OutputFormat")
        Me.txtBillableHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtBillableHours.Tag = "detail"
        Me.txtBillableHours.Text = Nothing
        Me.txtBillableHours.Top = 0!
        Me.txtBillableHours.Width = 0.75!
        '
        'txtPercBillable
        '
        Me.txtPercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercBillable.Height = 0.125!
        Me.txtPercBillable.Left = 2.725!
        Me.txtPercBillable.Name = "txtPercBillable"
        Me.txtPercBillable.OutputFormat = resources.GetString("txtPercBillable.OutputFormat")
        Me.txtPercBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercBillable.Tag = "detail"
        Me.txtPercBillable.Text = Nothing
        Me.txtPercBillable.Top = 0!
        Me.txtPercBillable.Width = 0.375!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.DataField = "ActualHours"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 1.225!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0!
        Me.txtActualHours.Width = 0.75!
        '
        'txtCostAmount
        '
        Me.txtCostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCostAmount.DataField = "TotalCost"
        Me.txtCostAmount.Height = 0.125!
        Me.txtCostAmount.Left = 5.1!
        Me.txtCostAmount.Name = "txtCostAmount"
        Me.txtCostAmount.OutputFormat = resources.GetString("txtCostAmount.OutputFormat")
        Me.txtCostAmount.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtCostAmount.Tag = "detail"
        Me.txtCostAmount.Text = Nothing
        Me.txtCostAmount.Top = 0!
        Me.txtCostAmount.Width = 0.75!
        '
        'txtGrossAmount
        '
        Me.txtGrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrossAmount.DataField = "BillableAmount"
        Me.txtGrossAmount.Height = 0.125!
        Me.txtGrossAmount.Left = 4.225!
        Me.txtGrossAmount.Name = "txtGrossAmount"
        Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
        Me.txtGrossAmount.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtGrossAmount.Tag = "detail"
        Me.txtGrossAmount.Text = Nothing
        Me.txtGrossAmount.Top = 0!
        Me.txtGrossAmount.Width = 0.875!
        '
        'txtBillableHours2
        '
        Me.txtBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillableHours2.DataField = "BillableHours2"
        Me.txtBillableHours2.Height = 0.125!
        Me.txtBillableHours2.Left = 5.865!
        Me.txtBillableHours2.Name = "txtBillableHours2"
        Me.txtBillableHours2.OutputFormat = resources.GetString("txtBillableHours2.OutputFormat")
        Me.txtBillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtBillableHours2.Tag = "detail"
        Me.txtBillableHours2.Text = Nothing
        Me.txtBillableHours2.Top = 0!
        Me.txtBillableHours2.Width = 0.625!
        '
        'txtPercBillable2
        '
        Me.txtPercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercBillable2.Height = 0.125!
        Me.txtPercBillable2.Left = 6.49!
        Me.txtPercBillable2.Name = "txtPercBillable2"
        Me.txtPercBillable2.OutputFormat = resources.GetString("txtPercBillable2.OutputFormat")
        Me.txtPercBillable2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercBillable2.Tag = "detail"
        Me.txtPercBillable2.Text = Nothing
        Me.txtPercBillable2.Top = 0!
        Me.txtPercBillable2.Width = 0.325!
        '
        'txtNonBillableHours2
        '
        Me.txtNonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonBillableHours2.DataField = "NonBillableHours2"
        Me.txtNonBillableHours2.Height = 0.125!
        Me.txtNonBillableHours2.Left = 6.815001!
        Me.txtNonBillableHours2.Name = "txtNonBillableHours2"
        Me.txtNonBillableHours2.OutputFormat = resources.GetString("txtNonBillableHours2.OutputFormat")
        Me.txtNonBillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonBillableHours2.Tag = "detail"
        Me.txtNonBillableHours2.Text = Nothing
        Me.txtNonBillableHours2.Top = 0!
        Me.txtNonBillableHours2.Width = 0.567!
        '
        'txtPercNonBillable2
        '
        Me.txtPercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercNonBillable2.Height = 0.125!
        Me.txtPercNonBillable2.Left = 7.382!
        Me.txtPercNonBillable2.Name = "txtPercNonBillable2"
        Me.txtPercNonBillable2.OutputFormat = resources.GetString("txtPercNonBillable2.OutputFormat")
        Me.txtPercNonBillable2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercNonBillable2.Tag = "detail"
        Me.txtPercNonBillable2.Text = Nothing
        Me.txtPercNonBillable2.Top = 0!
        Me.txtPercNonBillable2.Width = 0.325!
        '
        'txtGrossAmount2
        '
        Me.txtGrossAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGrossAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrossAmount2.DataField = "BillableAmount2"
        Me.txtGrossAmount2.Height = 0.125!
        Me.txtGrossAmount2.Left = 7.707!
        Me.txtGrossAmount2.Name = "txtGrossAmount2"
        Me.txtGrossAmount2.OutputFormat = resources.GetString("txtGrossAmount2.OutputFormat")
        Me.txtGrossAmount2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtGrossAmount2.Tag = "detail"
        Me.txtGrossAmount2.Text = Nothing
        Me.txtGrossAmount2.Top = 0!
        Me.txtGrossAmount2.Width = 0.7580004!
        '
        'txtBillableHours3
        '
        Me.txtBillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillableHours3.DataField = "BillableHours3"
        Me.txtBillableHours3.Height = 0.125!
        Me.txtBillableHours3.Left = 8.465!
        Me.txtBillableHours3.Name = "txtBillableHours3"
        Me.txtBillableHours3.OutputFormat = resources.GetString("txtBillableHours3.OutputFormat")
        Me.txtBillableHours3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtBillableHours3.Tag = "detail"
        Me.txtBillableHours3.Text = Nothing
        Me.txtBillableHours3.Top = 0!
        Me.txtBillableHours3.Width = 0.625!
        '
        'txtPercBillable3
        '
        Me.txtPercBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercBillable3.Height = 0.125!
        Me.txtPercBillable3.Left = 9.09!
        Me.txtPercBillable3.Name = "txtPercBillable3"
        Me.txtPercBillable3.OutputFormat = resources.GetString("txtPercBillable3.OutputFormat")
        Me.txtPercBillable3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercBillable3.Tag = "detail"
        Me.txtPercBillable3.Text = Nothing
        Me.txtPercBillable3.Top = 0!
        Me.txtPercBillable3.Width = 0.325!
        '
        'txtNonBillableHours3
        '
        Me.txtNonBillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNonBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonBillableHours3.DataField = "NonBillableHours3"
        Me.txtNonBillableHours3.Height = 0.125!
        Me.txtNonBillableHours3.Left = 9.415001!
        Me.txtNonBillableHours3.Name = "txtNonBillableHours3"
        Me.txtNonBillableHours3.OutputFormat = resources.GetString("txtNonBillableHours3.OutputFormat")
        Me.txtNonBillableHours3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonBillableHours3.Tag = "detail"
        Me.txtNonBillableHours3.Text = Nothing
        Me.txtNonBillableHours3.Top = 0!
        Me.txtNonBillableHours3.Width = 0.567!
        '
        'txtPercNonBillable3
        '
        Me.txtPercNonBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPercNonBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPercNonBillable3.Height = 0.125!
        Me.txtPercNonBillable3.Left = 9.982!
        Me.txtPercNonBillable3.Name = "txtPercNonBillable3"
        Me.txtPercNonBillable3.OutputFormat = resources.GetString("txtPercNonBillable3.OutputFormat")
        Me.txtPercNonBillable3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtPercNonBillable3.Tag = "detail"
        Me.txtPercNonBillable3.Text = Nothing
        Me.txtPercNonBillable3.Top = 0!
        Me.txtPercNonBillable3.Width = 0.3249984!
        '
        'txtGrossAmount3
        '
        Me.txtGrossAmount3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGrossAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrossAmount3.DataField = "BillableAmount3"
        Me.txtGrossAmount3.Height = 0.125!
        Me.txtGrossAmount3.Left = 10.307!
        Me.txtGrossAmount3.Name = "txtGrossAmount3"
        Me.txtGrossAmount3.OutputFormat = resources.GetString("txtGrossAmount3.OutputFormat")
        Me.txtGrossAmount3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtGrossAmount3.Tag = "detail"
        Me.txtGrossAmount3.Text = Nothing
        Me.txtGrossAmount3.Top = 0!
        Me.txtGrossAmount3.Width = 0.7580007!
        '
        'txtActualHours2
        '
        Me.txtActualHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtActualHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours2.DataField = "ActualHours2"
        Me.txtActualHours2.Height = 0.125!
        Me.txtActualHours2.Left = 0!
        Me.txtActualHours2.Name = "txtActualHours2"
        Me.txtActualHours2.OutputFormat = resources.GetString("txtActualHours2.OutputFormat")
        Me.txtActualHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtActualHours2.Tag = "detail"
        Me.txtActualHours2.Text = Nothing
        Me.txtActualHours2.Top = 0!
        Me.txtActualHours2.Visible = False
        Me.txtActualHours2.Width = 0.75!
        '
        'txtActualHours3
        '
        Me.txtActualHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtActualHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours3.DataField = "ActualHours3"
        Me.txtActualHours3.Height = 0.125!
        Me.txtActualHours3.Left = 0!
        Me.txtActualHours3.Name = "txtActualHours3"
        Me.txtActualHours3.OutputFormat = resources.GetString("txtActualHours3.OutputFormat")
        Me.txtActualHours3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtActualHours3.Tag = "detail"
        Me.txtActualHours3.Text = Nothing
        Me.txtActualHours3.Top = 0!
        Me.txtActualHours3.Visible = False
        Me.txtActualHours3.Width = 0.75!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrandTotalPercNonBillable, Me.txtGrandTotalNonBillableHours, Me.txtGrandTotalBillableHours, Me.txtGrandTotalPercBillable, Me.txtGrandTotalHours, Me.txtGrandTotalCostAmount, Me.txtGrandTotalGrossAmount, Me.txtGrandTotalPercBillable2, Me.txtGrandTotalBillableHours2, Me.txtGrandTotalNonBillableHours2, Me.txtGrandTotalPercNonBillable2, Me.txtGrandTotalGrossAmount2, Me.txtGrandTotalBillableHours3, Me.txtGrandTotalPercBillable3, Me.txtGrandTotalNonBillableHours3, Me.txtGrandTotalPercNonBillable3, Me.txtGrandTotalGrossAmount3, Me.txtGrandTotalHours2, Me.txtGrandTotalHours3})
        Me.ReportFooter.Height = 0.1663333!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtGrandTotalPercNonBillable
        '
        Me.txtGrandTotalPercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercNonBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercNonBillable.Height = 0.125!
        Me.txtGrandTotalPercNonBillable.Left = 3.85!
        Me.txtGrandTotalPercNonBillable.Name = "txtGrandTotalPercNonBillable"
        Me.txtGrandTotalPercNonBillable.OutputFormat = resources.GetString("txtGrandTotalPercNonBillable.OutputFormat")
        Me.txtGrandTotalPercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalPercNonBillable.Text = Nothing
        Me.txtGrandTotalPercNonBillable.Top = 0!
        Me.txtGrandTotalPercNonBillable.Width = 0.375!
        '
        'txtGrandTotalNonBillableHours
        '
        Me.txtGrandTotalNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalNonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalNonBillableHours.DataField = "NonBillableHours"
        Me.txtGrandTotalNonBillableHours.Height = 0.125!
        Me.txtGrandTotalNonBillableHours.Left = 3.1!
        Me.txtGrandTotalNonBillableHours.Name = "txtGrandTotalNonBillableHours"
        Me.txtGrandTotalNonBillableHours.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours.OutputFormat")
        Me.txtGrandTotalNonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalNonBillableHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalNonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalNonBillableHours.Text = Nothing
        Me.txtGrandTotalNonBillableHours.Top = 0!
        Me.txtGrandTotalNonBillableHours.Width = 0.75!
        '
        'txtGrandTotalBillableHours
        '
        Me.txtGrandTotalBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalBillableHours.DataField = "BillableHours"
        Me.txtGrandTotalBillableHours.Height = 0.125!
        Me.txtGrandTotalBillableHours.Left = 1.975!
        Me.txtGrandTotalBillableHours.Name = "txtGrandTotalBillableHours"
        Me.txtGrandTotalBillableHours.OutputFormat = resources.GetString("txtGrandTotalBillableHours.OutputFormat")
        Me.txtGrandTotalBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalBillableHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalBillableHours.Text = Nothing
        Me.txtGrandTotalBillableHours.Top = 0!
        Me.txtGrandTotalBillableHours.Width = 0.75!
        '
        'txtGrandTotalPercBillable
        '
        Me.txtGrandTotalPercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercBillable.Height = 0.125!
        Me.txtGrandTotalPercBillable.Left = 2.725!
        Me.txtGrandTotalPercBillable.MultiLine = False
        Me.txtGrandTotalPercBillable.Name = "txtGrandTotalPercBillable"
        Me.txtGrandTotalPercBillable.OutputFormat = resources.GetString("txtGrandTotalPercBillable.OutputFormat")
        Me.txtGrandTotalPercBillable.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
        Me.txtGrandTotalPercBillable.Text = Nothing
        Me.txtGrandTotalPercBillable.Top = 0!
        Me.txtGrandTotalPercBillable.Width = 0.375!
        '
        'txtGrandTotalHours
        '
        Me.txtGrandTotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalHours.DataField = "ActualHours"
        Me.txtGrandTotalHours.Height = 0.125!
        Me.txtGrandTotalHours.Left = 1.225!
        Me.txtGrandTotalHours.Name = "txtGrandTotalHours"
        Me.txtGrandTotalHours.OutputFormat = resources.GetString("txtGrandTotalHours.OutputFormat")
        Me.txtGrandTotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalHours.Text = Nothing
        Me.txtGrandTotalHours.Top = 0!
        Me.txtGrandTotalHours.Width = 0.75!
        '
        'txtGrandTotalCostAmount
        '
        Me.txtGrandTotalCostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalCostAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalCostAmount.DataField = "TotalCost"
        Me.txtGrandTotalCostAmount.Height = 0.125!
        Me.txtGrandTotalCostAmount.Left = 5.1!
        Me.txtGrandTotalCostAmount.Name = "txtGrandTotalCostAmount"
        Me.txtGrandTotalCostAmount.OutputFormat = resources.GetString("txtGrandTotalCostAmount.OutputFormat")
        Me.txtGrandTotalCostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalCostAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalCostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalCostAmount.Text = Nothing
        Me.txtGrandTotalCostAmount.Top = 0!
        Me.txtGrandTotalCostAmount.Width = 0.75!
        '
        'txtGrandTotalGrossAmount
        '
        Me.txtGrandTotalGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalGrossAmount.DataField = "BillableAmount"
        Me.txtGrandTotalGrossAmount.Height = 0.125!
        Me.txtGrandTotalGrossAmount.Left = 4.225!
        Me.txtGrandTotalGrossAmount.Name = "txtGrandTotalGrossAmount"
        Me.txtGrandTotalGrossAmount.OutputFormat = resources.GetString("txtGrandTotalGrossAmount.OutputFormat")
        Me.txtGrandTotalGrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalGrossAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalGrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalGrossAmount.Text = Nothing
        Me.txtGrandTotalGrossAmount.Top = 0!
        Me.txtGrandTotalGrossAmount.Width = 0.875!
        '
        'txtGrandTotalPercBillable2
        '
        Me.txtGrandTotalPercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercBillable2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercBillable2.Height = 0.125!
        Me.txtGrandTotalPercBillable2.Left = 6.49!
        Me.txtGrandTotalPercBillable2.MultiLine = False
        Me.txtGrandTotalPercBillable2.Name = "txtGrandTotalPercBillable2"
        Me.txtGrandTotalPercBillable2.OutputFormat = resources.GetString("txtGrandTotalPercBillable2.OutputFormat")
        Me.txtGrandTotalPercBillable2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
        Me.txtGrandTotalPercBillable2.Text = Nothing
        Me.txtGrandTotalPercBillable2.Top = 0!
        Me.txtGrandTotalPercBillable2.Width = 0.325!
        '
        'txtGrandTotalBillableHours2
        '
        Me.txtGrandTotalBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalBillableHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalBillableHours2.DataField = "BillableHours2"
        Me.txtGrandTotalBillableHours2.Height = 0.125!
        Me.txtGrandTotalBillableHours2.Left = 5.865!
        Me.txtGrandTotalBillableHours2.Name = "txtGrandTotalBillableHours2"
        Me.txtGrandTotalBillableHours2.OutputFormat = resources.GetString("txtGrandTotalBillableHours2.OutputFormat")
        Me.txtGrandTotalBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalBillableHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalBillableHours2.Text = Nothing
        Me.txtGrandTotalBillableHours2.Top = 0!
        Me.txtGrandTotalBillableHours2.Width = 0.625!
        '
        'txtGrandTotalNonBillableHours2
        '
        Me.txtGrandTotalNonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalNonBillableHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalNonBillableHours2.DataField = "NonBillableHours2"
        Me.txtGrandTotalNonBillableHours2.Height = 0.125!
        Me.txtGrandTotalNonBillableHours2.Left = 6.815001!
        Me.txtGrandTotalNonBillableHours2.Name = "txtGrandTotalNonBillableHours2"
        Me.txtGrandTotalNonBillableHours2.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours2.OutputFormat")
        Me.txtGrandTotalNonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalNonBillableHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalNonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalNonBillableHours2.Text = Nothing
        Me.txtGrandTotalNonBillableHours2.Top = 0!
        Me.txtGrandTotalNonBillableHours2.Width = 0.567!
        '
        'txtGrandTotalPercNonBillable2
        '
        Me.txtGrandTotalPercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercNonBillable2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercNonBillable2.Height = 0.125!
        Me.txtGrandTotalPercNonBillable2.Left = 7.382!
        Me.txtGrandTotalPercNonBillable2.Name = "txtGrandTotalPercNonBillable2"
        Me.txtGrandTotalPercNonBillable2.OutputFormat = resources.GetString("txtGrandTotalPercNonBillable2.OutputFormat")
        Me.txtGrandTotalPercNonBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalPercNonBillable2.Text = Nothing
        Me.txtGrandTotalPercNonBillable2.Top = 0!
        Me.txtGrandTotalPercNonBillable2.Width = 0.325!
        '
        'txtGrandTotalGrossAmount2
        '
        Me.txtGrandTotalGrossAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalGrossAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalGrossAmount2.DataField = "BillableAmount2"
        Me.txtGrandTotalGrossAmount2.Height = 0.125!
        Me.txtGrandTotalGrossAmount2.Left = 7.707!
        Me.txtGrandTotalGrossAmount2.Name = "txtGrandTotalGrossAmount2"
        Me.txtGrandTotalGrossAmount2.OutputFormat = resources.GetString("txtGrandTotalGrossAmount2.OutputFormat")
        Me.txtGrandTotalGrossAmount2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalGrossAmount2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalGrossAmount2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalGrossAmount2.Text = Nothing
        Me.txtGrandTotalGrossAmount2.Top = 0!
        Me.txtGrandTotalGrossAmount2.Width = 0.7580004!
        '
        'txtGrandTotalBillableHours3
        '
        Me.txtGrandTotalBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalBillableHours3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalBillableHours3.DataField = "BillableHours3"
        Me.txtGrandTotalBillableHours3.Height = 0.125!
        Me.txtGrandTotalBillableHours3.Left = 8.465!
        Me.txtGrandTotalBillableHours3.Name = "txtGrandTotalBillableHours3"
        Me.txtGrandTotalBillableHours3.OutputFormat = resources.GetString("txtGrandTotalBillableHours3.OutputFormat")
        Me.txtGrandTotalBillableHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalBillableHours3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalBillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalBillableHours3.Text = Nothing
        Me.txtGrandTotalBillableHours3.Top = 0!
        Me.txtGrandTotalBillableHours3.Width = 0.625!
        '
        'txtGrandTotalPercBillable3
        '
        Me.txtGrandTotalPercBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercBillable3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercBillable3.Height = 0.125!
        Me.txtGrandTotalPercBillable3.Left = 9.09!
        Me.txtGrandTotalPercBillable3.MultiLine = False
        Me.txtGrandTotalPercBillable3.Name = "txtGrandTotalPercBillable3"
        Me.txtGrandTotalPercBillable3.OutputFormat = resources.GetString("txtGrandTotalPercBillable3.OutputFormat")
        Me.txtGrandTotalPercBillable3.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
        Me.txtGrandTotalPercBillable3.Text = Nothing
        Me.txtGrandTotalPercBillable3.Top = 0!
        Me.txtGrandTotalPercBillable3.Width = 0.325!
        '
        'txtGrandTotalNonBillableHours3
        '
        Me.txtGrandTotalNonBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalNonBillableHours3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalNonBillableHours3.DataField = "NonBillableHours3"
        Me.txtGrandTotalNonBillableHours3.Height = 0.125!
        Me.txtGrandTotalNonBillableHours3.Left = 9.415001!
        Me.txtGrandTotalNonBillableHours3.Name = "txtGrandTotalNonBillableHours3"
        Me.txtGrandTotalNonBillableHours3.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours3.OutputFormat")
        Me.txtGrandTotalNonBillableHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalNonBillableHours3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalNonBillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalNonBillableHours3.Text = Nothing
        Me.txtGrandTotalNonBillableHours3.Top = 0!
        Me.txtGrandTotalNonBillableHours3.Width = 0.567!
        '
        'txtGrandTotalPercNonBillable3
        '
        Me.txtGrandTotalPercNonBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalPercNonBillable3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalPercNonBillable3.Height = 0.125!
        Me.txtGrandTotalPercNonBillable3.Left = 9.982!
        Me.txtGrandTotalPercNonBillable3.Name = "txtGrandTotalPercNonBillable3"
        Me.txtGrandTotalPercNonBillable3.OutputFormat = resources.GetString("txtGrandTotalPercNonBillable3.OutputFormat")
        Me.txtGrandTotalPercNonBillable3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalPercNonBillable3.Text = Nothing
        Me.txtGrandTotalPercNonBillable3.Top = 0!
        Me.txtGrandTotalPercNonBillable3.Width = 0.325!
        '
        'txtGrandTotalGrossAmount3
        '
        Me.txtGrandTotalGrossAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalGrossAmount3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalGrossAmount3.DataField = "BillableAmount3"
        Me.txtGrandTotalGrossAmount3.Height = 0.125!
        Me.txtGrandTotalGrossAmount3.Left = 10.307!
        Me.txtGrandTotalGrossAmount3.Name = "txtGrandTotalGrossAmount3"
        Me.txtGrandTotalGrossAmount3.OutputFormat = resources.GetString("txtGrandTotalGrossAmount3.OutputFormat")
        Me.txtGrandTotalGrossAmount3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalGrossAmount3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalGrossAmount3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalGrossAmount3.Text = Nothing
        Me.txtGrandTotalGrossAmount3.Top = 0!
        Me.txtGrandTotalGrossAmount3.Width = 0.7580007!
        '
        'txtGrandTotalHours2
        '
        Me.txtGrandTotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalHours2.DataField = "ActualHours2"
        Me.txtGrandTotalHours2.Height = 0.125!
        Me.txtGrandTotalHours2.Left = 0!
        Me.txtGrandTotalHours2.Name = "txtGrandTotalHours2"
        Me.txtGrandTotalHours2.OutputFormat = resources.GetString("txtGrandTotalHours2.OutputFormat")
        Me.txtGrandTotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalHours2.Text = Nothing
        Me.txtGrandTotalHours2.Top = 0!
        Me.txtGrandTotalHours2.Visible = False
        Me.txtGrandTotalHours2.Width = 0.75!
        '
        'txtGrandTotalHours3
        '
        Me.txtGrandTotalHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGrandTotalHours3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalHours3.DataField = "ActualHours3"
        Me.txtGrandTotalHours3.Height = 0.125!
        Me.txtGrandTotalHours3.Left = 0!
        Me.txtGrandTotalHours3.Name = "txtGrandTotalHours3"
        Me.txtGrandTotalHours3.OutputFormat = resources.GetString("txtGrandTotalHours3.OutputFormat")
        Me.txtGrandTotalHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalHours3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtGrandTotalHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalHours3.Text = Nothing
        Me.txtGrandTotalHours3.Top = 0!
        Me.txtGrandTotalHours3.Visible = False
        Me.txtGrandTotalHours3.Width = 0.75!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Field6, Me.Field7, Me.Field13, Me.Field14, Me.Field15, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.txtDate1, Me.txtDate2, Me.txtDate3})
        Me.PageHeader.Height = 0.626!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 1.225!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Total"
        Me.Field2.Top = 0.4385!
        Me.Field2.Width = 0.75!
        '
        'Field3
        '
        Me.Field3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 1.975!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field3.Tag = "heading"
        Me.Field3.Text = "Billable"
        Me.Field3.Top = 0.4385!
        Me.Field3.Width = 0.75!
        '
        'Field4
        '
        Me.Field4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 2.725!
        Me.Field4.Name = "Field4"
        Me.Field4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field4.Tag = "heading"
        Me.Field4.Text = "%"
        Me.Field4.Top = 0.4385!
        Me.Field4.Width = 0.375!
        '
        'Field5
        '
        Me.Field5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 3.85!
        Me.Field5.Name = "Field5"
        Me.Field5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field5.Tag = "heading"
        Me.Field5.Text = "%"
        Me.Field5.Top = 0.4385!
        Me.Field5.Width = 0.375!
        '
        'Field6
        '
        Me.Field6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 3.1!
        Me.Field6.Name = "Field6"
        Me.Field6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field6.Tag = "heading"
        Me.Field6.Text = "Non Billable"
        Me.Field6.Top = 0.4385!
        Me.Field6.Width = 0.75!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.1875!
        Me.Field7.Left = 1.225!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Hours"
        Me.Field7.Top = 0.251!
        Me.Field7.Width = 3.0!
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Height = 0.1875!
        Me.Field13.Left = 5.1!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Cost"
        Me.Field13.Top = 0.4385!
        Me.Field13.Width = 0.75!
        '
        'Field14
        '
        Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Height = 0.1875!
        Me.Field14.Left = 4.225!
        Me.Field14.Name = "Field14"
        Me.Field14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field14.Tag = "heading"
        Me.Field14.Text = "Gross"
        Me.Field14.Top = 0.4385!
        Me.Field14.Width = 0.875!
        '
        'Field15
        '
        Me.Field15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Height = 0.1875!
        Me.Field15.Left = 4.225!
        Me.Field15.Name = "Field15"
        Me.Field15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field15.Tag = "heading"
        Me.Field15.Top = 0.251!
        Me.Field15.Width = 1.625!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 5.865!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Billable"
        Me.TextBox1.Top = 0.438!
        Me.TextBox1.Width = 0.625!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 6.49!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "%"
        Me.TextBox2.Top = 0.438!
        Me.TextBox2.Width = 0.325!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 6.815001!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Non Billable"
        Me.TextBox3.Top = 0.437!
        Me.TextBox3.Width = 0.567!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 7.382!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "%"
        Me.TextBox4.Top = 0.438!
        Me.TextBox4.Width = 0.325!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 8.474!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Billable"
        Me.TextBox5.Top = 0.437!
        Me.TextBox5.Width = 0.625!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.1875!
        Me.TextBox6.Left = 9.09!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "%"
        Me.TextBox6.Top = 0.437!
        Me.TextBox6.Width = 0.325!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.Height = 0.1875!
        Me.TextBox7.Left = 9.415001!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox7.Tag = "heading"
        Me.TextBox7.Text = "Non Billable"
        Me.TextBox7.Top = 0.437!
        Me.TextBox7.Width = 0.5669994!
        '
        'TextBox8
        '
        Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.Height = 0.1875!
        Me.TextBox8.Left = 9.982!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox8.Tag = "heading"
        Me.TextBox8.Text = "%"
        Me.TextBox8.Top = 0.437!
        Me.TextBox8.Width = 0.3249998!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Height = 0.1875!
        Me.TextBox9.Left = 5.865!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox9.Tag = "heading"
        Me.TextBox9.Text = "Hours"
        Me.TextBox9.Top = 0.251!
        Me.TextBox9.Width = 1.842!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Height = 0.1875!
        Me.TextBox10.Left = 7.707!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox10.Tag = "heading"
        Me.TextBox10.Text = "Gross"
        Me.TextBox10.Top = 0.437!
        Me.TextBox10.Width = 0.7579989!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.1875!
        Me.TextBox11.Left = 7.707!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox11.Tag = "heading"
        Me.TextBox11.Top = 0.251!
        Me.TextBox11.Width = 0.7579989!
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
        Me.TextBox12.Height = 0.1875!
        Me.TextBox12.Left = 10.307!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox12.Tag = "heading"
        Me.TextBox12.Text = "Gross"
        Me.TextBox12.Top = 0.437!
        Me.TextBox12.Width = 0.7579994!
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
        Me.TextBox13.Height = 0.1875!
        Me.TextBox13.Left = 8.474!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "Hours"
        Me.TextBox13.Top = 0.251!
        Me.TextBox13.Width = 1.833!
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
        Me.TextBox14.Height = 0.1875!
        Me.TextBox14.Left = 10.307!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "heading"
        Me.TextBox14.Top = 0.25!
        Me.TextBox14.Width = 0.7579994!
        '
        'txtDate1
        '
        Me.txtDate1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ExtraThickSolid
        Me.txtDate1.Height = 0.1875!
        Me.txtDate1.Left = 1.225!
        Me.txtDate1.Name = "txtDate1"
        Me.txtDate1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtDate1.Tag = "heading"
        Me.txtDate1.Text = Nothing
        Me.txtDate1.Top = 0.064!
        Me.txtDate1.Width = 4.625!
        '
        'txtDate2
        '
        Me.txtDate2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ExtraThickSolid
        Me.txtDate2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate2.Height = 0.1875!
        Me.txtDate2.Left = 5.865!
        Me.txtDate2.Name = "txtDate2"
        Me.txtDate2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtDate2.Tag = "heading"
        Me.txtDate2.Text = Nothing
        Me.txtDate2.Top = 0.062!
        Me.txtDate2.Width = 2.6!
        '
        'txtDate3
        '
        Me.txtDate3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ExtraThickSolid
        Me.txtDate3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDate3.Height = 0.1875!
        Me.txtDate3.Left = 8.474!
        Me.txtDate3.Name = "txtDate3"
        Me.txtDate3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtDate3.Tag = "heading"
        Me.txtDate3.Text = Nothing
        Me.txtDate3.Top = 0.064!
        Me.txtDate3.Width = 2.591001!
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
        Me.GroupHeader1.Height = 0.15625!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.125!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 7.625!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1PercNonBillable, Me.txtGF1NonBillableHours, Me.txtGF1BillableHours, Me.txtGF1PercBillable, Me.txtGF1TotalHours, Me.txtGF1CostAmount, Me.txtGF1GrossAmount, Me.txtGF1BillableHours2, Me.txtGF1PercBillable2, Me.txtGF1NonBillableHours2, Me.txtGF1PercNonBillable2, Me.txtGF1GrossAmount2, Me.txtGF1BillableHours3, Me.txtGF1PercBillable3, Me.txtGF1NonBillableHours3, Me.txtGF1PercNonBillable3, Me.txtGF1GrossAmount3, Me.txtGF1TotalHours2, Me.txtGF1TotalHours3})
        Me.GroupFooter1.Height = 0.1979167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtGF1PercNonBillable
        '
        Me.txtGF1PercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercNonBillable.Height = 0.125!
        Me.txtGF1PercNonBillable.Left = 3.85!
        Me.txtGF1PercNonBillable.Name = "txtGF1PercNonBillable"
        Me.txtGF1PercNonBillable.OutputFormat = resources.GetString("txtGF1PercNonBillable.OutputFormat")
        Me.txtGF1PercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercNonBillable.Text = Nothing
        Me.txtGF1PercNonBillable.Top = 0!
        Me.txtGF1PercNonBillable.Width = 0.375!
        '
        'txtGF1NonBillableHours
        '
        Me.txtGF1NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1NonBillableHours.DataField = "NonBillableHours"
        Me.txtGF1NonBillableHours.Height = 0.125!
        Me.txtGF1NonBillableHours.Left = 3.1!
        Me.txtGF1NonBillableHours.Name = "txtGF1NonBillableHours"
        Me.txtGF1NonBillableHours.OutputFormat = resources.GetString("txtGF1NonBillableHours.OutputFormat")
        Me.txtGF1NonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1NonBillableHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1NonBillableHours.Text = Nothing
        Me.txtGF1NonBillableHours.Top = 0!
        Me.txtGF1NonBillableHours.Width = 0.75!
        '
        'txtGF1BillableHours
        '
        Me.txtGF1BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1BillableHours.DataField = "BillableHours"
        Me.txtGF1BillableHours.Height = 0.125!
        Me.txtGF1BillableHours.Left = 1.975!
        Me.txtGF1BillableHours.Name = "txtGF1BillableHours"
        Me.txtGF1BillableHours.OutputFormat = resources.GetString("txtGF1BillableHours.OutputFormat")
        Me.txtGF1BillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1BillableHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1BillableHours.Text = Nothing
        Me.txtGF1BillableHours.Top = 0!
        Me.txtGF1BillableHours.Width = 0.75!
        '
        'txtGF1PercBillable
        '
        Me.txtGF1PercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercBillable.Height = 0.125!
        Me.txtGF1PercBillable.Left = 2.725!
        Me.txtGF1PercBillable.Name = "txtGF1PercBillable"
        Me.txtGF1PercBillable.OutputFormat = resources.GetString("txtGF1PercBillable.OutputFormat")
        Me.txtGF1PercBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercBillable.Text = Nothing
        Me.txtGF1PercBillable.Top = 0!
        Me.txtGF1PercBillable.Width = 0.375!
        '
        'txtGF1TotalHours
        '
        Me.txtGF1TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TotalHours.DataField = "ActualHours"
        Me.txtGF1TotalHours.Height = 0.125!
        Me.txtGF1TotalHours.Left = 1.225!
        Me.txtGF1TotalHours.Name = "txtGF1TotalHours"
        Me.txtGF1TotalHours.OutputFormat = resources.GetString("txtGF1TotalHours.OutputFormat")
        Me.txtGF1TotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1TotalHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TotalHours.Text = Nothing
        Me.txtGF1TotalHours.Top = 0!
        Me.txtGF1TotalHours.Width = 0.75!
        '
        'txtGF1CostAmount
        '
        Me.txtGF1CostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1CostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1CostAmount.DataField = "TotalCost"
        Me.txtGF1CostAmount.Height = 0.125!
        Me.txtGF1CostAmount.Left = 5.1!
        Me.txtGF1CostAmount.Name = "txtGF1CostAmount"
        Me.txtGF1CostAmount.OutputFormat = resources.GetString("txtGF1CostAmount.OutputFormat")
        Me.txtGF1CostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1CostAmount.SummaryGroup = "GroupHeader1"
        Me.txtGF1CostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1CostAmount.Text = Nothing
        Me.txtGF1CostAmount.Top = 0!
        Me.txtGF1CostAmount.Width = 0.75!
        '
        'txtGF1GrossAmount
        '
        Me.txtGF1GrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1GrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossAmount.DataField = "BillableAmount"
        Me.txtGF1GrossAmount.Height = 0.125!
        Me.txtGF1GrossAmount.Left = 4.225!
        Me.txtGF1GrossAmount.Name = "txtGF1GrossAmount"
        Me.txtGF1GrossAmount.OutputFormat = resources.GetString("txtGF1GrossAmount.OutputFormat")
        Me.txtGF1GrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1GrossAmount.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossAmount.Text = Nothing
        Me.txtGF1GrossAmount.Top = 0!
        Me.txtGF1GrossAmount.Width = 0.875!
        '
        'txtGF1BillableHours2
        '
        Me.txtGF1BillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1BillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1BillableHours2.DataField = "BillableHours2"
        Me.txtGF1BillableHours2.Height = 0.125!
        Me.txtGF1BillableHours2.Left = 5.865!
        Me.txtGF1BillableHours2.Name = "txtGF1BillableHours2"
        Me.txtGF1BillableHours2.OutputFormat = resources.GetString("txtGF1BillableHours2.OutputFormat")
        Me.txtGF1BillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: top; ddo-char-set: 1"
        Me.txtGF1BillableHours2.SummaryGroup = "GroupHeader1"
        Me.txtGF1BillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1BillableHours2.Tag = ""
        Me.txtGF1BillableHours2.Text = Nothing
        Me.txtGF1BillableHours2.Top = 0!
        Me.txtGF1BillableHours2.Width = 0.625!
        '
        'txtGF1PercBillable2
        '
        Me.txtGF1PercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercBillable2.Height = 0.125!
        Me.txtGF1PercBillable2.Left = 6.49!
        Me.txtGF1PercBillable2.Name = "txtGF1PercBillable2"
        Me.txtGF1PercBillable2.OutputFormat = resources.GetString("txtGF1PercBillable2.OutputFormat")
        Me.txtGF1PercBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercBillable2.Text = Nothing
        Me.txtGF1PercBillable2.Top = 0!
        Me.txtGF1PercBillable2.Width = 0.325!
        '
        'txtGF1NonBillableHours2
        '
        Me.txtGF1NonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1NonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1NonBillableHours2.DataField = "NonBillableHours2"
        Me.txtGF1NonBillableHours2.Height = 0.125!
        Me.txtGF1NonBillableHours2.Left = 6.815001!
        Me.txtGF1NonBillableHours2.Name = "txtGF1NonBillableHours2"
        Me.txtGF1NonBillableHours2.OutputFormat = resources.GetString("txtGF1NonBillableHours2.OutputFormat")
        Me.txtGF1NonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1NonBillableHours2.SummaryGroup = "GroupHeader1"
        Me.txtGF1NonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1NonBillableHours2.Text = Nothing
        Me.txtGF1NonBillableHours2.Top = 0!
        Me.txtGF1NonBillableHours2.Width = 0.567!
        '
        'txtGF1PercNonBillable2
        '
        Me.txtGF1PercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercNonBillable2.Height = 0.125!
        Me.txtGF1PercNonBillable2.Left = 7.382!
        Me.txtGF1PercNonBillable2.Name = "txtGF1PercNonBillable2"
        Me.txtGF1PercNonBillable2.OutputFormat = resources.GetString("txtGF1PercNonBillable2.OutputFormat")
        Me.txtGF1PercNonBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercNonBillable2.Text = Nothing
        Me.txtGF1PercNonBillable2.Top = 0!
        Me.txtGF1PercNonBillable2.Width = 0.325!
        '
        'txtGF1GrossAmount2
        '
        Me.txtGF1GrossAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1GrossAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossAmount2.DataField = "BillableAmount2"
        Me.txtGF1GrossAmount2.Height = 0.125!
        Me.txtGF1GrossAmount2.Left = 7.716001!
        Me.txtGF1GrossAmount2.Name = "txtGF1GrossAmount2"
        Me.txtGF1GrossAmount2.OutputFormat = resources.GetString("txtGF1GrossAmount2.OutputFormat")
        Me.txtGF1GrossAmount2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1GrossAmount2.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossAmount2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossAmount2.Text = Nothing
        Me.txtGF1GrossAmount2.Top = 0!
        Me.txtGF1GrossAmount2.Width = 0.7580004!
        '
        'txtGF1BillableHours3
        '
        Me.txtGF1BillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1BillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1BillableHours3.DataField = "BillableHours3"
        Me.txtGF1BillableHours3.Height = 0.125!
        Me.txtGF1BillableHours3.Left = 8.465!
        Me.txtGF1BillableHours3.Name = "txtGF1BillableHours3"
        Me.txtGF1BillableHours3.OutputFormat = resources.GetString("txtGF1BillableHours3.OutputFormat")
        Me.txtGF1BillableHours3.Style = "font-size: 7pt; text-align: right; vertical-align: top; ddo-char-set: 1"
        Me.txtGF1BillableHours3.SummaryGroup = "GroupHeader1"
        Me.txtGF1BillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1BillableHours3.Tag = ""
        Me.txtGF1BillableHours3.Text = Nothing
        Me.txtGF1BillableHours3.Top = 0!
        Me.txtGF1BillableHours3.Width = 0.625!
        '
        'txtGF1PercBillable3
        '
        Me.txtGF1PercBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercBillable3.Height = 0.125!
        Me.txtGF1PercBillable3.Left = 9.09!
        Me.txtGF1PercBillable3.Name = "txtGF1PercBillable3"
        Me.txtGF1PercBillable3.OutputFormat = resources.GetString("txtGF1PercBillable3.OutputFormat")
        Me.txtGF1PercBillable3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercBillable3.Text = Nothing
        Me.txtGF1PercBillable3.Top = 0!
        Me.txtGF1PercBillable3.Width = 0.325!
        '
        'txtGF1NonBillableHours3
        '
        Me.txtGF1NonBillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1NonBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1NonBillableHours3.DataField = "NonBillableHours3"
        Me.txtGF1NonBillableHours3.Height = 0.125!
        Me.txtGF1NonBillableHours3.Left = 9.415001!
        Me.txtGF1NonBillableHours3.Name = "txtGF1NonBillableHours3"
        Me.txtGF1NonBillableHours3.OutputFormat = resources.GetString("txtGF1NonBillableHours3.OutputFormat")
        Me.txtGF1NonBillableHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1NonBillableHours3.SummaryGroup = "GroupHeader1"
        Me.txtGF1NonBillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1NonBillableHours3.Text = Nothing
        Me.txtGF1NonBillableHours3.Top = 0!
        Me.txtGF1NonBillableHours3.Width = 0.567!
        '
        'txtGF1PercNonBillable3
        '
        Me.txtGF1PercNonBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1PercNonBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PercNonBillable3.Height = 0.125!
        Me.txtGF1PercNonBillable3.Left = 9.982!
        Me.txtGF1PercNonBillable3.Name = "txtGF1PercNonBillable3"
        Me.txtGF1PercNonBillable3.OutputFormat = resources.GetString("txtGF1PercNonBillable3.OutputFormat")
        Me.txtGF1PercNonBillable3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1PercNonBillable3.Text = Nothing
        Me.txtGF1PercNonBillable3.Top = 0!
        Me.txtGF1PercNonBillable3.Width = 0.325!
        '
        'txtGF1GrossAmount3
        '
        Me.txtGF1GrossAmount3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1GrossAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossAmount3.DataField = "BillableAmount3"
        Me.txtGF1GrossAmount3.Height = 0.125!
        Me.txtGF1GrossAmount3.Left = 10.307!
        Me.txtGF1GrossAmount3.Name = "txtGF1GrossAmount3"
        Me.txtGF1GrossAmount3.OutputFormat = resources.GetString("txtGF1GrossAmount3.OutputFormat")
        Me.txtGF1GrossAmount3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1GrossAmount3.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossAmount3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossAmount3.Text = Nothing
        Me.txtGF1GrossAmount3.Top = 0!
        Me.txtGF1GrossAmount3.Width = 0.7580007!
        '
        'txtGF1TotalHours2
        '
        Me.txtGF1TotalHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1TotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TotalHours2.DataField = "ActualHours2"
        Me.txtGF1TotalHours2.Height = 0.125!
        Me.txtGF1TotalHours2.Left = 0!
        Me.txtGF1TotalHours2.Name = "txtGF1TotalHours2"
        Me.txtGF1TotalHours2.OutputFormat = resources.GetString("txtGF1TotalHours2.OutputFormat")
        Me.txtGF1TotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1TotalHours2.SummaryGroup = "GroupHeader1"
        Me.txtGF1TotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TotalHours2.Text = Nothing
        Me.txtGF1TotalHours2.Top = 0!
        Me.txtGF1TotalHours2.Visible = False
        Me.txtGF1TotalHours2.Width = 0.75!
        '
        'txtGF1TotalHours3
        '
        Me.txtGF1TotalHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF1TotalHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TotalHours3.DataField = "ActualHours3"
        Me.txtGF1TotalHours3.Height = 0.125!
        Me.txtGF1TotalHours3.Left = 0!
        Me.txtGF1TotalHours3.Name = "txtGF1TotalHours3"
        Me.txtGF1TotalHours3.OutputFormat = resources.GetString("txtGF1TotalHours3.OutputFormat")
        Me.txtGF1TotalHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1TotalHours3.SummaryGroup = "GroupHeader1"
        Me.txtGF1TotalHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TotalHours3.Text = Nothing
        Me.txtGF1TotalHours3.Top = 0!
        Me.txtGF1TotalHours3.Visible = False
        Me.txtGF1TotalHours3.Width = 0.75!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.125!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0!
        Me.txtHeader2.Width = 7.625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2PercNonBillable, Me.txtGF2NonBillableHours, Me.txtGF2BillableHours, Me.txtGF2PercBillable, Me.txtGF2TotalHours, Me.txtGF2CostAmount, Me.txtGF2GrossAmount, Me.txtGF2BillableHours2, Me.txtGF2PercBillable2, Me.txtGF2NonBillableHours2, Me.txtGF2PercNonBillable2, Me.txtGF2GrossAmount2, Me.txtGF2BillableHours3, Me.txtGF2PercBillable3, Me.txtGF2NonBillableHours3, Me.txtGF2PercNonBillable3, Me.txtGF2GrossAmount3, Me.txtGF2TotalHours2, Me.txtGF2TotalHours3})
        Me.GroupFooter2.Height = 0.1979167!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtGF2PercNonBillable
        '
        Me.txtGF2PercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercNonBillable.Height = 0.125!
        Me.txtGF2PercNonBillable.Left = 3.85!
        Me.txtGF2PercNonBillable.Name = "txtGF2PercNonBillable"
        Me.txtGF2PercNonBillable.OutputFormat = resources.GetString("txtGF2PercNonBillable.OutputFormat")
        Me.txtGF2PercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercNonBillable.Text = Nothing
        Me.txtGF2PercNonBillable.Top = 0!
        Me.txtGF2PercNonBillable.Width = 0.375!
        '
        'txtGF2NonBillableHours
        '
        Me.txtGF2NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2NonBillableHours.DataField = "NonBillableHours"
        Me.txtGF2NonBillableHours.Height = 0.125!
        Me.txtGF2NonBillableHours.Left = 3.1!
        Me.txtGF2NonBillableHours.Name = "txtGF2NonBillableHours"
        Me.txtGF2NonBillableHours.OutputFormat = resources.GetString("txtGF2NonBillableHours.OutputFormat")
        Me.txtGF2NonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2NonBillableHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2NonBillableHours.Text = Nothing
        Me.txtGF2NonBillableHours.Top = 0!
        Me.txtGF2NonBillableHours.Width = 0.75!
        '
        'txtGF2BillableHours
        '
        Me.txtGF2BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2BillableHours.DataField = "BillableHours"
        Me.txtGF2BillableHours.Height = 0.125!
        Me.txtGF2BillableHours.Left = 1.975!
        Me.txtGF2BillableHours.Name = "txtGF2BillableHours"
        Me.txtGF2BillableHours.OutputFormat = resources.GetString("txtGF2BillableHours.OutputFormat")
        Me.txtGF2BillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2BillableHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2BillableHours.Text = Nothing
        Me.txtGF2BillableHours.Top = 0!
        Me.txtGF2BillableHours.Width = 0.75!
        '
        'txtGF2PercBillable
        '
        Me.txtGF2PercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercBillable.Height = 0.125!
        Me.txtGF2PercBillable.Left = 2.725!
        Me.txtGF2PercBillable.Name = "txtGF2PercBillable"
        Me.txtGF2PercBillable.OutputFormat = resources.GetString("txtGF2PercBillable.OutputFormat")
        Me.txtGF2PercBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercBillable.Text = Nothing
        Me.txtGF2PercBillable.Top = 0!
        Me.txtGF2PercBillable.Width = 0.375!
        '
        'txtGF2TotalHours
        '
        Me.txtGF2TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TotalHours.DataField = "ActualHours"
        Me.txtGF2TotalHours.Height = 0.125!
        Me.txtGF2TotalHours.Left = 1.225!
        Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
        Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
        Me.txtGF2TotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours.Text = Nothing
        Me.txtGF2TotalHours.Top = 0!
        Me.txtGF2TotalHours.Width = 0.75!
        '
        'txtGF2CostAmount
        '
        Me.txtGF2CostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2CostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2CostAmount.DataField = "TotalCost"
        Me.txtGF2CostAmount.Height = 0.125!
        Me.txtGF2CostAmount.Left = 5.1!
        Me.txtGF2CostAmount.Name = "txtGF2CostAmount"
        Me.txtGF2CostAmount.OutputFormat = resources.GetString("txtGF2CostAmount.OutputFormat")
        Me.txtGF2CostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2CostAmount.SummaryGroup = "GroupHeader2"
        Me.txtGF2CostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2CostAmount.Text = Nothing
        Me.txtGF2CostAmount.Top = 0!
        Me.txtGF2CostAmount.Width = 0.75!
        '
        'txtGF2GrossAmount
        '
        Me.txtGF2GrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2GrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossAmount.DataField = "BillableAmount"
        Me.txtGF2GrossAmount.Height = 0.125!
        Me.txtGF2GrossAmount.Left = 4.225!
        Me.txtGF2GrossAmount.Name = "txtGF2GrossAmount"
        Me.txtGF2GrossAmount.OutputFormat = resources.GetString("txtGF2GrossAmount.OutputFormat")
        Me.txtGF2GrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossAmount.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossAmount.Text = Nothing
        Me.txtGF2GrossAmount.Top = 0!
        Me.txtGF2GrossAmount.Width = 0.875!
        '
        'txtGF2BillableHours2
        '
        Me.txtGF2BillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2BillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2BillableHours2.DataField = "BillableHours2"
        Me.txtGF2BillableHours2.Height = 0.125!
        Me.txtGF2BillableHours2.Left = 5.865!
        Me.txtGF2BillableHours2.Name = "txtGF2BillableHours2"
        Me.txtGF2BillableHours2.OutputFormat = resources.GetString("txtGF2BillableHours2.OutputFormat")
        Me.txtGF2BillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: top; ddo-char-set: 1"
        Me.txtGF2BillableHours2.SummaryGroup = "GroupHeader2"
        Me.txtGF2BillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2BillableHours2.Tag = ""
        Me.txtGF2BillableHours2.Text = Nothing
        Me.txtGF2BillableHours2.Top = 0!
        Me.txtGF2BillableHours2.Width = 0.625!
        '
        'txtGF2PercBillable2
        '
        Me.txtGF2PercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercBillable2.Height = 0.125!
        Me.txtGF2PercBillable2.Left = 6.49!
        Me.txtGF2PercBillable2.Name = "txtGF2PercBillable2"
        Me.txtGF2PercBillable2.OutputFormat = resources.GetString("txtGF2PercBillable2.OutputFormat")
        Me.txtGF2PercBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercBillable2.Text = Nothing
        Me.txtGF2PercBillable2.Top = 0!
        Me.txtGF2PercBillable2.Width = 0.325!
        '
        'txtGF2NonBillableHours2
        '
        Me.txtGF2NonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2NonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2NonBillableHours2.DataField = "NonBillableHours2"
        Me.txtGF2NonBillableHours2.Height = 0.125!
        Me.txtGF2NonBillableHours2.Left = 6.815001!
        Me.txtGF2NonBillableHours2.Name = "txtGF2NonBillableHours2"
        Me.txtGF2NonBillableHours2.OutputFormat = resources.GetString("txtGF2NonBillableHours2.OutputFormat")
        Me.txtGF2NonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2NonBillableHours2.SummaryGroup = "GroupHeader2"
        Me.txtGF2NonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2NonBillableHours2.Text = Nothing
        Me.txtGF2NonBillableHours2.Top = 0!
        Me.txtGF2NonBillableHours2.Width = 0.567!
        '
        'txtGF2PercNonBillable2
        '
        Me.txtGF2PercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercNonBillable2.Height = 0.125!
        Me.txtGF2PercNonBillable2.Left = 7.382!
        Me.txtGF2PercNonBillable2.Name = "txtGF2PercNonBillable2"
        Me.txtGF2PercNonBillable2.OutputFormat = resources.GetString("txtGF2PercNonBillable2.OutputFormat")
        Me.txtGF2PercNonBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercNonBillable2.Text = Nothing
        Me.txtGF2PercNonBillable2.Top = 0!
        Me.txtGF2PercNonBillable2.Width = 0.325!
        '
        'txtGF2GrossAmount2
        '
        Me.txtGF2GrossAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2GrossAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossAmount2.DataField = "BillableAmount2"
        Me.txtGF2GrossAmount2.Height = 0.125!
        Me.txtGF2GrossAmount2.Left = 7.716001!
        Me.txtGF2GrossAmount2.Name = "txtGF2GrossAmount2"
        Me.txtGF2GrossAmount2.OutputFormat = resources.GetString("txtGF2GrossAmount2.OutputFormat")
        Me.txtGF2GrossAmount2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossAmount2.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossAmount2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossAmount2.Text = Nothing
        Me.txtGF2GrossAmount2.Top = 0!
        Me.txtGF2GrossAmount2.Width = 0.7580004!
        '
        'txtGF2BillableHours3
        '
        Me.txtGF2BillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2BillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2BillableHours3.DataField = "BillableHours3"
        Me.txtGF2BillableHours3.Height = 0.125!
        Me.txtGF2BillableHours3.Left = 8.465!
        Me.txtGF2BillableHours3.Name = "txtGF2BillableHours3"
        Me.txtGF2BillableHours3.OutputFormat = resources.GetString("txtGF2BillableHours3.OutputFormat")
        Me.txtGF2BillableHours3.Style = "font-size: 7pt; text-align: right; vertical-align: top; ddo-char-set: 1"
        Me.txtGF2BillableHours3.SummaryGroup = "GroupHeader2"
        Me.txtGF2BillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2BillableHours3.Tag = ""
        Me.txtGF2BillableHours3.Text = Nothing
        Me.txtGF2BillableHours3.Top = 0!
        Me.txtGF2BillableHours3.Width = 0.625!
        '
        'txtGF2PercBillable3
        '
        Me.txtGF2PercBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercBillable3.Height = 0.125!
        Me.txtGF2PercBillable3.Left = 9.09!
        Me.txtGF2PercBillable3.Name = "txtGF2PercBillable3"
        Me.txtGF2PercBillable3.OutputFormat = resources.GetString("txtGF2PercBillable3.OutputFormat")
        Me.txtGF2PercBillable3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercBillable3.Text = Nothing
        Me.txtGF2PercBillable3.Top = 0!
        Me.txtGF2PercBillable3.Width = 0.325!
        '
        'txtGF2NonBillableHours3
        '
        Me.txtGF2NonBillableHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2NonBillableHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2NonBillableHours3.DataField = "NonBillableHours3"
        Me.txtGF2NonBillableHours3.Height = 0.125!
        Me.txtGF2NonBillableHours3.Left = 9.415001!
        Me.txtGF2NonBillableHours3.Name = "txtGF2NonBillableHours3"
        Me.txtGF2NonBillableHours3.OutputFormat = resources.GetString("txtGF2NonBillableHours3.OutputFormat")
        Me.txtGF2NonBillableHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2NonBillableHours3.SummaryGroup = "GroupHeader2"
        Me.txtGF2NonBillableHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2NonBillableHours3.Text = Nothing
        Me.txtGF2NonBillableHours3.Top = 0!
        Me.txtGF2NonBillableHours3.Width = 0.567!
        '
        'txtGF2PercNonBillable3
        '
        Me.txtGF2PercNonBillable3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2PercNonBillable3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PercNonBillable3.Height = 0.125!
        Me.txtGF2PercNonBillable3.Left = 9.982!
        Me.txtGF2PercNonBillable3.Name = "txtGF2PercNonBillable3"
        Me.txtGF2PercNonBillable3.OutputFormat = resources.GetString("txtGF2PercNonBillable3.OutputFormat")
        Me.txtGF2PercNonBillable3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2PercNonBillable3.Text = Nothing
        Me.txtGF2PercNonBillable3.Top = 0!
        Me.txtGF2PercNonBillable3.Width = 0.325!
        '
        'txtGF2GrossAmount3
        '
        Me.txtGF2GrossAmount3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2GrossAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossAmount3.DataField = "BillableAmount3"
        Me.txtGF2GrossAmount3.Height = 0.125!
        Me.txtGF2GrossAmount3.Left = 10.307!
        Me.txtGF2GrossAmount3.Name = "txtGF2GrossAmount3"
        Me.txtGF2GrossAmount3.OutputFormat = resources.GetString("txtGF2GrossAmount3.OutputFormat")
        Me.txtGF2GrossAmount3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossAmount3.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossAmount3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossAmount3.Text = Nothing
        Me.txtGF2GrossAmount3.Top = 0!
        Me.txtGF2GrossAmount3.Width = 0.7580007!
        '
        'txtGF2TotalHours2
        '
        Me.txtGF2TotalHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2TotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TotalHours2.DataField = "ActualHours2"
        Me.txtGF2TotalHours2.Height = 0.125!
        Me.txtGF2TotalHours2.Left = 0!
        Me.txtGF2TotalHours2.Name = "txtGF2TotalHours2"
        Me.txtGF2TotalHours2.OutputFormat = resources.GetString("txtGF2TotalHours2.OutputFormat")
        Me.txtGF2TotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2TotalHours2.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours2.Text = Nothing
        Me.txtGF2TotalHours2.Top = 0!
        Me.txtGF2TotalHours2.Visible = False
        Me.txtGF2TotalHours2.Width = 0.75!
        '
        'txtGF2TotalHours3
        '
        Me.txtGF2TotalHours3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtGF2TotalHours3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TotalHours3.DataField = "ActualHours3"
        Me.txtGF2TotalHours3.Height = 0.125!
        Me.txtGF2TotalHours3.Left = 0!
        Me.txtGF2TotalHours3.Name = "txtGF2TotalHours3"
        Me.txtGF2TotalHours3.OutputFormat = resources.GetString("txtGF2TotalHours3.OutputFormat")
        Me.txtGF2TotalHours3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2TotalHours3.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours3.Text = Nothing
        Me.txtGF2TotalHours3.Top = 0!
        Me.txtGF2TotalHours3.Visible = False
        Me.txtGF2TotalHours3.Width = 0.75!
        '
        'rptTimeAnalysisExtended
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.116!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCostAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercNonBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalCostAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalNonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalGrossAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalNonBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalPercNonBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalGrossAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.txtDate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1CostAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1BillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1NonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1BillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1NonBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PercNonBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TotalHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2CostAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2BillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2NonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2BillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2NonBillableHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PercNonBillable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
