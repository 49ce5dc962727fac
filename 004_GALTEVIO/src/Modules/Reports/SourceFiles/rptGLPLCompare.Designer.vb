Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Namespace Modules.Reports.SourceFiles
Partial Public Class rptGLPLCompare
    Inherits GrapeCity.ActiveReports.SectionReport

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents MajorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents MinorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents MinorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents MajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Public lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRangeHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRangeHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field62 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDetailPecent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmountDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDetailPecent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorAmountDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorAmountDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNIYTD As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNIPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field63 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim dataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLPLCompare))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtDetailPecent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmountDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDetailPecent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.txtNIYTD = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNIPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field63 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRangeHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRangeHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MajorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtMajorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MajorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtMajorAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMajorAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMajorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMajorPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMajorAmountDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMajorPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MinorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtMinorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MinorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtMinorAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinorAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinorPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinorAmountDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinorPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtDetailPecent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmountDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailPecent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNIYTD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNIPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRangeHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRangeHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorAmountDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorAmountDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetailPecent1, Me.txtAccountName, Me.txtAmount1, Me.txtAmount2, Me.txtAmountDiff, Me.txtDetailPecent2})
        Me.Detail.Height = 0.375!
        Me.Detail.Name = "Detail"
        '
        'txtDetailPecent1
        '
        Me.txtDetailPecent1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDetailPecent1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetailPecent1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetailPecent1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent1.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetailPecent1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent1.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetailPecent1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent1.Height = 0.15625!
        Me.txtDetailPecent1.Left = 4.015625!
        Me.txtDetailPecent1.Name = "txtDetailPecent1"
        Me.txtDetailPecent1.OutputFormat = resources.GetString("txtDetailPecent1.OutputFormat")
        Me.txtDetailPecent1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtDetailPecent1.Text = Nothing
        Me.txtDetailPecent1.Top = 0.015625!
        Me.txtDetailPecent1.Width = 0.4635417!
        '
        'txtAccountName
        '
        Me.txtAccountName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Border.RightColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Border.TopColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Height = 0.156!
        Me.txtAccountName.Left = 0.1875!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; white-space: nowrap; vertical-" & _
            "align: middle; "
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.015625!
        Me.txtAccountName.Width = 2.520833!
        '
        'txtAmount1
        '
        Me.txtAmount1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount1.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount1.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount1.DataField = "Amount1"
        Me.txtAmount1.Height = 0.15625!
        Me.txtAmount1.Left = 2.755208!
        Me.txtAmount1.Name = "txtAmount1"
        Me.txtAmount1.OutputFormat = resources.GetString("txtAmount1.OutputFormat")
        Me.txtAmount1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmount1.Text = Nothing
        Me.txtAmount1.Top = 0.015625!
        Me.txtAmount1.Width = 1.21875!
        '
        'txtAmount2
        '
        Me.txtAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmount2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount2.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmount2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount2.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount2.DataField = "Amount2"
        Me.txtAmount2.Height = 0.15625!
        Me.txtAmount2.Left = 4.473958!
        Me.txtAmount2.Name = "txtAmount2"
        Me.txtAmount2.OutputFormat = resources.GetString("txtAmount2.OutputFormat")
        Me.txtAmount2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmount2.Text = Nothing
        Me.txtAmount2.Top = 0.015625!
        Me.txtAmount2.Width = 1.28125!
        '
        'txtAmountDiff
        '
        Me.txtAmountDiff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmountDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmountDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmountDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmountDiff.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmountDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmountDiff.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmountDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmountDiff.DataField = "Amount2"
        Me.txtAmountDiff.Height = 0.15625!
        Me.txtAmountDiff.Left = 6.276041!
        Me.txtAmountDiff.Name = "txtAmountDiff"
        Me.txtAmountDiff.OutputFormat = resources.GetString("txtAmountDiff.OutputFormat")
        Me.txtAmountDiff.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtAmountDiff.Text = Nothing
        Me.txtAmountDiff.Top = 0.015625!
        Me.txtAmountDiff.Width = 1.1875!
        '
        'txtDetailPecent2
        '
        Me.txtDetailPecent2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDetailPecent2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetailPecent2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetailPecent2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent2.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetailPecent2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent2.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetailPecent2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailPecent2.Height = 0.15625!
        Me.txtDetailPecent2.Left = 5.78125!
        Me.txtDetailPecent2.Name = "txtDetailPecent2"
        Me.txtDetailPecent2.OutputFormat = resources.GetString("txtDetailPecent2.OutputFormat")
        Me.txtDetailPecent2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtDetailPecent2.Text = Nothing
        Me.txtDetailPecent2.Top = 0.015625!
        Me.txtDetailPecent2.Width = 0.4635417!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtNIYTD, Me.txtNIPeriod, Me.Field63, Me.txtGrandPercent1, Me.txtTotalDiff, Me.txtGrandPercent2})
        Me.ReportFooter.Height = 0.3125!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtNIYTD
        '
        Me.txtNIYTD.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNIYTD.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtNIYTD.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNIYTD.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNIYTD.Border.RightColor = System.Drawing.Color.Black
        Me.txtNIYTD.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNIYTD.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNIYTD.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNIYTD.Height = 0.1875!
        Me.txtNIYTD.Left = 4.473958!
        Me.txtNIYTD.Name = "txtNIYTD"
        Me.txtNIYTD.OutputFormat = resources.GetString("txtNIYTD.OutputFormat")
        Me.txtNIYTD.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtNIYTD.Text = Nothing
        Me.txtNIYTD.Top = 0.0625!
        Me.txtNIYTD.Width = 1.28125!
        '
        'txtNIPeriod
        '
        Me.txtNIPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNIPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtNIPeriod.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNIPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNIPeriod.Border.RightColor = System.Drawing.Color.Black
        Me.txtNIPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNIPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNIPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNIPeriod.Height = 0.1875!
        Me.txtNIPeriod.Left = 2.755208!
        Me.txtNIPeriod.Name = "txtNIPeriod"
        Me.txtNIPeriod.OutputFormat = resources.GetString("txtNIPeriod.OutputFormat")
        Me.txtNIPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtNIPeriod.Text = Nothing
        Me.txtNIPeriod.Top = 0.0625!
        Me.txtNIPeriod.Width = 1.21875!
        '
        'Field63
        '
        Me.Field63.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Field63.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field63.Border.LeftColor = System.Drawing.Color.Black
        Me.Field63.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field63.Border.RightColor = System.Drawing.Color.Black
        Me.Field63.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field63.Border.TopColor = System.Drawing.Color.Black
        Me.Field63.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field63.Height = 0.1875!
        Me.Field63.Left = 0!
        Me.Field63.MultiLine = False
        Me.Field63.Name = "Field63"
        Me.Field63.Style = "font-weight: bold; vertical-align: middle; "
        Me.Field63.Text = "Net Income"
        Me.Field63.Top = 0.0625!
        Me.Field63.Width = 2.713542!
        '
        'txtGrandPercent1
        '
        Me.txtGrandPercent1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtGrandPercent1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtGrandPercent1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGrandPercent1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandPercent1.Border.RightColor = System.Drawing.Color.Black
        Me.txtGrandPercent1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandPercent1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtGrandPercent1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandPercent1.Height = 0.1875!
        Me.txtGrandPercent1.Left = 4.0!
        Me.txtGrandPercent1.Name = "txtGrandPercent1"
        Me.txtGrandPercent1.OutputFormat = resources.GetString("txtGrandPercent1.OutputFormat")
        Me.txtGrandPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtGrandPercent1.Text = Nothing
        Me.txtGrandPercent1.Top = 0.0625!
        Me.txtGrandPercent1.Width = 0.4635417!
        '
        'txtTotalDiff
        '
        Me.txtTotalDiff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTotalDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalDiff.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalDiff.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTotalDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalDiff.Height = 0.1875!
        Me.txtTotalDiff.Left = 6.260416!
        Me.txtTotalDiff.Name = "txtTotalDiff"
        Me.txtTotalDiff.OutputFormat = resources.GetString("txtTotalDiff.OutputFormat")
        Me.txtTotalDiff.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtTotalDiff.Text = Nothing
        Me.txtTotalDiff.Top = 0.0625!
        Me.txtTotalDiff.Width = 1.1875!
        '
        'txtGrandPercent2
        '
        Me.txtGrandPercent2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtGrandPercent2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtGrandPercent2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGrandPercent2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandPercent2.Border.RightColor = System.Drawing.Color.Black
        Me.txtGrandPercent2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandPercent2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtGrandPercent2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandPercent2.Height = 0.1875!
        Me.txtGrandPercent2.Left = 5.78125!
        Me.txtGrandPercent2.Name = "txtGrandPercent2"
        Me.txtGrandPercent2.OutputFormat = resources.GetString("txtGrandPercent2.OutputFormat")
        Me.txtGrandPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtGrandPercent2.Text = Nothing
        Me.txtGrandPercent2.Top = 0.0625!
        Me.txtGrandPercent2.Width = 0.4635417!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.txtRangeHeader1, Me.txtRangeHeader2, Me.Field62, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.txtCompanyName})
        Me.PageHeader.Height = 0.75!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Height = 0.21875!
        Me.lblTopLabel.Left = 0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
        Me.lblTopLabel.Text = "Comparative Income Statement"
        Me.lblTopLabel.Top = 0.2916667!
        Me.lblTopLabel.Width = 2.59375!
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
        Me.txtConditions.Left = 3.453125!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.3020833!
        Me.txtConditions.Width = 4.015625!
        '
        'txtRangeHeader1
        '
        Me.txtRangeHeader1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader1.Height = 0.15625!
        Me.txtRangeHeader1.Left = 2.776042!
        Me.txtRangeHeader1.Name = "txtRangeHeader1"
        Me.txtRangeHeader1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.txtRangeHeader1.Text = "Range 1"
        Me.txtRangeHeader1.Top = 0.5729166!
        Me.txtRangeHeader1.Width = 1.21875!
        '
        'txtRangeHeader2
        '
        Me.txtRangeHeader2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtRangeHeader2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRangeHeader2.Height = 0.15625!
        Me.txtRangeHeader2.Left = 4.505208!
        Me.txtRangeHeader2.Name = "txtRangeHeader2"
        Me.txtRangeHeader2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.txtRangeHeader2.Text = "Range 2"
        Me.txtRangeHeader2.Top = 0.5729166!
        Me.txtRangeHeader2.Width = 1.28125!
        '
        'Field62
        '
        Me.Field62.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Height = 0.15625!
        Me.Field62.Left = 0.02083333!
        Me.Field62.Name = "Field62"
        Me.Field62.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.Field62.Text = "Account"
        Me.Field62.Top = 0.5729166!
        Me.Field62.Width = 2.734375!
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
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 4.020833!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.TextBox1.Text = "%"
        Me.TextBox1.Top = 0.5729166!
        Me.TextBox1.Width = 0.4635417!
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
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 6.28125!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.TextBox2.Text = "Difference"
        Me.TextBox2.Top = 0.5729166!
        Me.TextBox2.Width = 1.1875!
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
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 5.802083!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
            "7pt; vertical-align: middle; "
        Me.TextBox3.Text = "%"
        Me.TextBox3.Top = 0.5729166!
        Me.TextBox3.Width = 0.4635417!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Height = 0.2!
        Me.txtCompanyName.Left = 0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.03125!
        Me.txtCompanyName.Width = 7.46875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.25!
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
        Me.txtPageNumber.Left = 3.3125!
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
        Me.txtPageCount.Left = 4.03125!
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
        Me.Label18.Left = 2.90625!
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
        Me.Label19.Left = 3.78125!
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
        Me.txtDatePrinted.Left = 5.296875!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.03125!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'MajorGroupHeader
        '
        Me.MajorGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorHeaderLabel})
        Me.MajorGroupHeader.DataField = "MajorGroup"
        Me.MajorGroupHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.MajorGroupHeader.Height = 0.2388889!
        Me.MajorGroupHeader.Name = "MajorGroupHeader"
        '
        'txtMajorHeaderLabel
        '
        Me.txtMajorHeaderLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMajorHeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorHeaderLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorHeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorHeaderLabel.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorHeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorHeaderLabel.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorHeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorHeaderLabel.Height = 0.15625!
        Me.txtMajorHeaderLabel.Left = 0!
        Me.txtMajorHeaderLabel.Name = "txtMajorHeaderLabel"
        Me.txtMajorHeaderLabel.Style = "font-weight: bold; "
        Me.txtMajorHeaderLabel.Text = Nothing
        Me.txtMajorHeaderLabel.Top = 0.078125!
        Me.txtMajorHeaderLabel.Width = 2.75!
        '
        'MajorGroupFooter
        '
        Me.MajorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorAmount2, Me.txtMajorAmount1, Me.txtMajorFooterLabel, Me.txtMajorPercent1, Me.txtMajorAmountDiff, Me.txtMajorPercent2})
        Me.MajorGroupFooter.Height = 0.2291667!
        Me.MajorGroupFooter.Name = "MajorGroupFooter"
        '
        'txtMajorAmount2
        '
        Me.txtMajorAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorAmount2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorAmount2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount2.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorAmount2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount2.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount2.Height = 0.15625!
        Me.txtMajorAmount2.Left = 4.473958!
        Me.txtMajorAmount2.Name = "txtMajorAmount2"
        Me.txtMajorAmount2.OutputFormat = resources.GetString("txtMajorAmount2.OutputFormat")
        Me.txtMajorAmount2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorAmount2.Text = Nothing
        Me.txtMajorAmount2.Top = 0.03125!
        Me.txtMajorAmount2.Width = 1.28125!
        '
        'txtMajorAmount1
        '
        Me.txtMajorAmount1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorAmount1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorAmount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount1.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorAmount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount1.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmount1.Height = 0.15625!
        Me.txtMajorAmount1.Left = 2.755208!
        Me.txtMajorAmount1.Name = "txtMajorAmount1"
        Me.txtMajorAmount1.OutputFormat = resources.GetString("txtMajorAmount1.OutputFormat")
        Me.txtMajorAmount1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorAmount1.Text = Nothing
        Me.txtMajorAmount1.Top = 0.03125!
        Me.txtMajorAmount1.Width = 1.21875!
        '
        'txtMajorFooterLabel
        '
        Me.txtMajorFooterLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtMajorFooterLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorFooterLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorFooterLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorFooterLabel.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorFooterLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorFooterLabel.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorFooterLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorFooterLabel.Height = 0.15625!
        Me.txtMajorFooterLabel.Left = 0!
        Me.txtMajorFooterLabel.Name = "txtMajorFooterLabel"
        Me.txtMajorFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.txtMajorFooterLabel.Text = Nothing
        Me.txtMajorFooterLabel.Top = 0.03125!
        Me.txtMajorFooterLabel.Width = 2.739583!
        '
        'txtMajorPercent1
        '
        Me.txtMajorPercent1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorPercent1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorPercent1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorPercent1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent1.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorPercent1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent1.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorPercent1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent1.Height = 0.15625!
        Me.txtMajorPercent1.Left = 4.0!
        Me.txtMajorPercent1.Name = "txtMajorPercent1"
        Me.txtMajorPercent1.OutputFormat = resources.GetString("txtMajorPercent1.OutputFormat")
        Me.txtMajorPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorPercent1.Text = Nothing
        Me.txtMajorPercent1.Top = 0.03125!
        Me.txtMajorPercent1.Width = 0.4635417!
        '
        'txtMajorAmountDiff
        '
        Me.txtMajorAmountDiff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorAmountDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorAmountDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorAmountDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmountDiff.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorAmountDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmountDiff.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorAmountDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorAmountDiff.Height = 0.15625!
        Me.txtMajorAmountDiff.Left = 6.260416!
        Me.txtMajorAmountDiff.Name = "txtMajorAmountDiff"
        Me.txtMajorAmountDiff.OutputFormat = resources.GetString("txtMajorAmountDiff.OutputFormat")
        Me.txtMajorAmountDiff.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorAmountDiff.Text = Nothing
        Me.txtMajorAmountDiff.Top = 0.03125!
        Me.txtMajorAmountDiff.Width = 1.1875!
        '
        'txtMajorPercent2
        '
        Me.txtMajorPercent2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorPercent2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorPercent2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorPercent2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent2.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorPercent2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent2.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorPercent2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPercent2.Height = 0.15625!
        Me.txtMajorPercent2.Left = 5.78125!
        Me.txtMajorPercent2.Name = "txtMajorPercent2"
        Me.txtMajorPercent2.OutputFormat = resources.GetString("txtMajorPercent2.OutputFormat")
        Me.txtMajorPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorPercent2.Text = Nothing
        Me.txtMajorPercent2.Top = 0.03125!
        Me.txtMajorPercent2.Width = 0.4635417!
        '
        'MinorGroupHeader
        '
        Me.MinorGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorHeaderLabel})
        Me.MinorGroupHeader.DataField = "MinorGroup"
        Me.MinorGroupHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.MinorGroupHeader.Height = 0.25!
        Me.MinorGroupHeader.Name = "MinorGroupHeader"
        '
        'txtMinorHeaderLabel
        '
        Me.txtMinorHeaderLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMinorHeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorHeaderLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorHeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorHeaderLabel.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorHeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorHeaderLabel.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorHeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorHeaderLabel.Height = 0.15625!
        Me.txtMinorHeaderLabel.Left = 0.09375!
        Me.txtMinorHeaderLabel.Name = "txtMinorHeaderLabel"
        Me.txtMinorHeaderLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.txtMinorHeaderLabel.Text = Nothing
        Me.txtMinorHeaderLabel.Top = 0.09375!
        Me.txtMinorHeaderLabel.Width = 2.677083!
        '
        'MinorGroupFooter
        '
        Me.MinorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorAmount2, Me.txtMinorAmount1, Me.txtMinorFooterLabel, Me.txtMinorPercent1, Me.txtMinorAmountDiff, Me.txtMinorPercent2})
        Me.MinorGroupFooter.Height = 0.3020833!
        Me.MinorGroupFooter.Name = "MinorGroupFooter"
        '
        'txtMinorAmount2
        '
        Me.txtMinorAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorAmount2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorAmount2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount2.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorAmount2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount2.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount2.DataField = "Amount2"
        Me.txtMinorAmount2.Height = 0.15625!
        Me.txtMinorAmount2.Left = 4.489583!
        Me.txtMinorAmount2.Name = "txtMinorAmount2"
        Me.txtMinorAmount2.OutputFormat = resources.GetString("txtMinorAmount2.OutputFormat")
        Me.txtMinorAmount2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorAmount2.Text = Nothing
        Me.txtMinorAmount2.Top = 0.03125!
        Me.txtMinorAmount2.Width = 1.28125!
        '
        'txtMinorAmount1
        '
        Me.txtMinorAmount1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorAmount1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorAmount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount1.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorAmount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount1.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmount1.DataField = "Amount1"
        Me.txtMinorAmount1.Height = 0.15625!
        Me.txtMinorAmount1.Left = 2.755208!
        Me.txtMinorAmount1.Name = "txtMinorAmount1"
        Me.txtMinorAmount1.OutputFormat = resources.GetString("txtMinorAmount1.OutputFormat")
        Me.txtMinorAmount1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorAmount1.Text = Nothing
        Me.txtMinorAmount1.Top = 0.03125!
        Me.txtMinorAmount1.Width = 1.21875!
        '
        'txtMinorFooterLabel
        '
        Me.txtMinorFooterLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtMinorFooterLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorFooterLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorFooterLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorFooterLabel.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorFooterLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorFooterLabel.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorFooterLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorFooterLabel.Height = 0.15625!
        Me.txtMinorFooterLabel.Left = 0.09375!
        Me.txtMinorFooterLabel.Name = "txtMinorFooterLabel"
        Me.txtMinorFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.txtMinorFooterLabel.Text = Nothing
        Me.txtMinorFooterLabel.Top = 0.03125!
        Me.txtMinorFooterLabel.Width = 2.635417!
        '
        'txtMinorPercent1
        '
        Me.txtMinorPercent1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorPercent1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorPercent1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorPercent1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent1.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorPercent1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent1.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorPercent1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent1.Height = 0.15625!
        Me.txtMinorPercent1.Left = 4.0!
        Me.txtMinorPercent1.Name = "txtMinorPercent1"
        Me.txtMinorPercent1.OutputFormat = resources.GetString("txtMinorPercent1.OutputFormat")
        Me.txtMinorPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorPercent1.SummaryGroup = "MinorGroupHeader"
        Me.txtMinorPercent1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMinorPercent1.Text = Nothing
        Me.txtMinorPercent1.Top = 0.03125!
        Me.txtMinorPercent1.Width = 0.4635417!
        '
        'txtMinorAmountDiff
        '
        Me.txtMinorAmountDiff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorAmountDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorAmountDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorAmountDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmountDiff.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorAmountDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmountDiff.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorAmountDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorAmountDiff.DataField = "Amount2"
        Me.txtMinorAmountDiff.Height = 0.15625!
        Me.txtMinorAmountDiff.Left = 6.260416!
        Me.txtMinorAmountDiff.Name = "txtMinorAmountDiff"
        Me.txtMinorAmountDiff.OutputFormat = resources.GetString("txtMinorAmountDiff.OutputFormat")
        Me.txtMinorAmountDiff.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorAmountDiff.SummaryGroup = "MinorGroupHeader"
        Me.txtMinorAmountDiff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMinorAmountDiff.Text = Nothing
        Me.txtMinorAmountDiff.Top = 0.03125!
        Me.txtMinorAmountDiff.Width = 1.1875!
        '
        'txtMinorPercent2
        '
        Me.txtMinorPercent2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorPercent2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorPercent2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorPercent2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent2.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorPercent2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent2.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorPercent2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPercent2.Height = 0.15625!
        Me.txtMinorPercent2.Left = 5.78125!
        Me.txtMinorPercent2.Name = "txtMinorPercent2"
        Me.txtMinorPercent2.OutputFormat = resources.GetString("txtMinorPercent2.OutputFormat")
        Me.txtMinorPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorPercent2.SummaryGroup = "MinorGroupHeader"
        Me.txtMinorPercent2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMinorPercent2.Text = Nothing
        Me.txtMinorPercent2.Top = 0.03125!
        Me.txtMinorPercent2.Width = 0.4635417!
        '
        'rptGLPLCompare
        '
        Me.MasterReport = False
        dataSource1.ConnectionString = ""
        dataSource1.SQL = ""
        Me.DataSource = dataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.489583!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.MajorGroupHeader)
        Me.Sections.Add(Me.MinorGroupHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.MinorGroupFooter)
        Me.Sections.Add(Me.MajorGroupFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" & _
                    " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetailPecent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmountDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailPecent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNIYTD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNIPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRangeHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRangeHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorAmountDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorAmountDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
