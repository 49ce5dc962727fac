Option Strict Off
Option Explicit On

Namespace Modules.Reports.SourceFiles
Partial Class rptGLPL
   Inherits GrapeCity.ActiveReports.SectionReport

   Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing

   Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing

   Private WithEvents MajorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing

   Private WithEvents MinorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing

   Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing

   Private WithEvents MinorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing

   Private WithEvents MajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing

   Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

   Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

   Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

   Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Field61 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Field62 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtDetailPecent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtDetailPecent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMinorPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtMajorPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

   Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

   Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtNIYTD As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtNIPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Field63 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtGrandPercent1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private txtGrandPercent2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

   Private Sub InitializeComponent()
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLPL))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetailPecent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetailPecent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtNIYTD = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNIPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field63 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.MajorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtMajorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.MajorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtMajorYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMajorPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMajorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMajorPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMajorPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.MinorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtMinorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.MinorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtMinorYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMinorPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMinorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMinorPercent1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMinorPercent2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetailPecent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailPecent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNIYTD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNIPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorPercent1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorPercent2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetailPecent1, Me.txtAccountName, Me.txtPeriodAmount, Me.txtYTDAmount, Me.txtDetailPecent2})
        Me.Detail.Height = 0.1979167!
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
        Me.txtDetailPecent1.Left = 4.84375!
        Me.txtDetailPecent1.Name = "txtDetailPecent1"
        Me.txtDetailPecent1.OutputFormat = resources.GetString("txtDetailPecent1.OutputFormat")
        Me.txtDetailPecent1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtDetailPecent1.Text = Nothing
        Me.txtDetailPecent1.Top = 0.015625!
        Me.txtDetailPecent1.Width = 0.6822917!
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
        Me.txtAccountName.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; white-space: nowrap; vertical-" &
    "align: middle; "
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.015625!
        Me.txtAccountName.Width = 3.296875!
        '
        'txtPeriodAmount
        '
        Me.txtPeriodAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPeriodAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPeriodAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPeriodAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPeriodAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPeriodAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPeriodAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPeriodAmount.DataField = "PeriodAmount"
        Me.txtPeriodAmount.Height = 0.15625!
        Me.txtPeriodAmount.Left = 3.604167!
        Me.txtPeriodAmount.Name = "txtPeriodAmount"
        Me.txtPeriodAmount.OutputFormat = resources.GetString("txtPeriodAmount.OutputFormat")
        Me.txtPeriodAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtPeriodAmount.Text = Nothing
        Me.txtPeriodAmount.Top = 0.015625!
        Me.txtPeriodAmount.Width = 1.21875!
        '
        'txtYTDAmount
        '
        Me.txtYTDAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtYTDAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtYTDAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtYTDAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtYTDAmount.DataField = "YTDAmount"
        Me.txtYTDAmount.Height = 0.15625!
        Me.txtYTDAmount.Left = 5.552084!
        Me.txtYTDAmount.Name = "txtYTDAmount"
        Me.txtYTDAmount.OutputFormat = resources.GetString("txtYTDAmount.OutputFormat")
        Me.txtYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtYTDAmount.Text = Nothing
        Me.txtYTDAmount.Top = 0.015625!
        Me.txtYTDAmount.Width = 1.21875!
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
        Me.txtDetailPecent2.Left = 6.802083!
        Me.txtDetailPecent2.Name = "txtDetailPecent2"
        Me.txtDetailPecent2.OutputFormat = resources.GetString("txtDetailPecent2.OutputFormat")
        Me.txtDetailPecent2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtDetailPecent2.Text = Nothing
        Me.txtDetailPecent2.Top = 0.015625!
        Me.txtDetailPecent2.Width = 0.6822917!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtNIYTD, Me.txtNIPeriod, Me.Field63, Me.txtGrandPercent1, Me.txtGrandPercent2})
        Me.ReportFooter.Height = 0.3020833!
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
        Me.txtNIYTD.Left = 5.552084!
        Me.txtNIYTD.Name = "txtNIYTD"
        Me.txtNIYTD.OutputFormat = resources.GetString("txtNIYTD.OutputFormat")
        Me.txtNIYTD.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtNIYTD.Text = Nothing
        Me.txtNIYTD.Top = 0.0625!
        Me.txtNIYTD.Width = 1.21875!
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
        Me.txtNIPeriod.Left = 3.604167!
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
        Me.Field63.Left = 0.0!
        Me.Field63.MultiLine = False
        Me.Field63.Name = "Field63"
        Me.Field63.Style = "font-weight: bold; vertical-align: middle; "
        Me.Field63.Text = "Net Income"
        Me.Field63.Top = 0.0625!
        Me.Field63.Width = 3.53125!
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
        Me.txtGrandPercent1.Left = 4.84375!
        Me.txtGrandPercent1.Name = "txtGrandPercent1"
        Me.txtGrandPercent1.OutputFormat = resources.GetString("txtGrandPercent1.OutputFormat")
        Me.txtGrandPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtGrandPercent1.Text = Nothing
        Me.txtGrandPercent1.Top = 0.0625!
        Me.txtGrandPercent1.Width = 0.6822917!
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
        Me.txtGrandPercent2.Left = 6.791667!
        Me.txtGrandPercent2.Name = "txtGrandPercent2"
        Me.txtGrandPercent2.OutputFormat = resources.GetString("txtGrandPercent2.OutputFormat")
        Me.txtGrandPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtGrandPercent2.Text = Nothing
        Me.txtGrandPercent2.Top = 0.0625!
        Me.txtGrandPercent2.Width = 0.6822917!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.Field38, Me.Field61, Me.Field62, Me.TextBox1, Me.TextBox2, Me.txtCompanyName})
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
        Me.lblTopLabel.Left = 0.0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
        Me.lblTopLabel.Text = "YTD Comparative Income Statement"
        Me.lblTopLabel.Top = 0.2291667!
        Me.lblTopLabel.Width = 3.421875!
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
        Me.txtConditions.Left = 3.578125!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.2291667!
        Me.txtConditions.Width = 3.859375!
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 3.604167!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field38.Text = "Period"
        Me.Field38.Top = 0.5729166!
        Me.Field38.Width = 1.21875!
        '
        'Field61
        '
        Me.Field61.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Height = 0.15625!
        Me.Field61.Left = 5.552084!
        Me.Field61.Name = "Field61"
        Me.Field61.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field61.Text = "YTD"
        Me.Field61.Top = 0.5729166!
        Me.Field61.Width = 1.21875!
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
        Me.Field62.Left = 0.0!
        Me.Field62.Name = "Field62"
        Me.Field62.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field62.Text = "Account"
        Me.Field62.Top = 0.5729166!
        Me.Field62.Width = 3.583333!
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
        Me.TextBox1.Left = 4.84375!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox1.Text = "%"
        Me.TextBox1.Top = 0.5729166!
        Me.TextBox1.Width = 0.6822917!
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
        Me.TextBox2.Left = 6.791667!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox2.Text = "%"
        Me.TextBox2.Top = 0.5729166!
        Me.TextBox2.Width = 0.6822917!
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
        Me.txtCompanyName.Left = 0.0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.0!
        Me.txtCompanyName.Width = 7.447917!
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
        Me.txtMajorHeaderLabel.Left = 0.0!
        Me.txtMajorHeaderLabel.Name = "txtMajorHeaderLabel"
        Me.txtMajorHeaderLabel.Style = "font-weight: bold; "
        Me.txtMajorHeaderLabel.Text = Nothing
        Me.txtMajorHeaderLabel.Top = 0.078125!
        Me.txtMajorHeaderLabel.Width = 3.578125!
        '
        'MajorGroupFooter
        '
        Me.MajorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorYTDAmount, Me.txtMajorPeriodAmount, Me.txtMajorFooterLabel, Me.txtMajorPercent1, Me.txtMajorPercent2})
        Me.MajorGroupFooter.Height = 0.2076389!
        Me.MajorGroupFooter.Name = "MajorGroupFooter"
        '
        'txtMajorYTDAmount
        '
        Me.txtMajorYTDAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorYTDAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorYTDAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorYTDAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorYTDAmount.Height = 0.15625!
        Me.txtMajorYTDAmount.Left = 5.552084!
        Me.txtMajorYTDAmount.Name = "txtMajorYTDAmount"
        Me.txtMajorYTDAmount.OutputFormat = resources.GetString("txtMajorYTDAmount.OutputFormat")
        Me.txtMajorYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorYTDAmount.Text = Nothing
        Me.txtMajorYTDAmount.Top = 0.03125!
        Me.txtMajorYTDAmount.Width = 1.21875!
        '
        'txtMajorPeriodAmount
        '
        Me.txtMajorPeriodAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMajorPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMajorPeriodAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMajorPeriodAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPeriodAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtMajorPeriodAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPeriodAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtMajorPeriodAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMajorPeriodAmount.Height = 0.15625!
        Me.txtMajorPeriodAmount.Left = 3.604167!
        Me.txtMajorPeriodAmount.Name = "txtMajorPeriodAmount"
        Me.txtMajorPeriodAmount.OutputFormat = resources.GetString("txtMajorPeriodAmount.OutputFormat")
        Me.txtMajorPeriodAmount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorPeriodAmount.Text = Nothing
        Me.txtMajorPeriodAmount.Top = 0.03125!
        Me.txtMajorPeriodAmount.Width = 1.21875!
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
        Me.txtMajorFooterLabel.Left = 0.0!
        Me.txtMajorFooterLabel.Name = "txtMajorFooterLabel"
        Me.txtMajorFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.txtMajorFooterLabel.Text = Nothing
        Me.txtMajorFooterLabel.Top = 0.03125!
        Me.txtMajorFooterLabel.Width = 3.526042!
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
        Me.txtMajorPercent1.Left = 4.84375!
        Me.txtMajorPercent1.Name = "txtMajorPercent1"
        Me.txtMajorPercent1.OutputFormat = resources.GetString("txtMajorPercent1.OutputFormat")
        Me.txtMajorPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorPercent1.Text = Nothing
        Me.txtMajorPercent1.Top = 0.03125!
        Me.txtMajorPercent1.Width = 0.6822917!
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
        Me.txtMajorPercent2.Left = 6.791667!
        Me.txtMajorPercent2.Name = "txtMajorPercent2"
        Me.txtMajorPercent2.OutputFormat = resources.GetString("txtMajorPercent2.OutputFormat")
        Me.txtMajorPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMajorPercent2.Text = Nothing
        Me.txtMajorPercent2.Top = 0.03125!
        Me.txtMajorPercent2.Width = 0.6822917!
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
        Me.txtMinorHeaderLabel.Width = 3.484375!
        '
        'MinorGroupFooter
        '
        Me.MinorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorYTDAmount, Me.txtMinorPeriodAmount, Me.txtMinorFooterLabel, Me.txtMinorPercent1, Me.txtMinorPercent2})
        Me.MinorGroupFooter.Height = 0.2076389!
        Me.MinorGroupFooter.Name = "MinorGroupFooter"
        '
        'txtMinorYTDAmount
        '
        Me.txtMinorYTDAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorYTDAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorYTDAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorYTDAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorYTDAmount.Height = 0.15625!
        Me.txtMinorYTDAmount.Left = 5.552084!
        Me.txtMinorYTDAmount.Name = "txtMinorYTDAmount"
        Me.txtMinorYTDAmount.OutputFormat = resources.GetString("txtMinorYTDAmount.OutputFormat")
        Me.txtMinorYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorYTDAmount.Text = Nothing
        Me.txtMinorYTDAmount.Top = 0.03125!
        Me.txtMinorYTDAmount.Width = 1.21875!
        '
        'txtMinorPeriodAmount
        '
        Me.txtMinorPeriodAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinorPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinorPeriodAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMinorPeriodAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPeriodAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtMinorPeriodAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPeriodAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtMinorPeriodAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMinorPeriodAmount.Height = 0.15625!
        Me.txtMinorPeriodAmount.Left = 3.604167!
        Me.txtMinorPeriodAmount.Name = "txtMinorPeriodAmount"
        Me.txtMinorPeriodAmount.OutputFormat = resources.GetString("txtMinorPeriodAmount.OutputFormat")
        Me.txtMinorPeriodAmount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorPeriodAmount.Text = Nothing
        Me.txtMinorPeriodAmount.Top = 0.03125!
        Me.txtMinorPeriodAmount.Width = 1.21875!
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
        Me.txtMinorFooterLabel.Width = 3.432292!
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
        Me.txtMinorPercent1.Left = 4.84375!
        Me.txtMinorPercent1.Name = "txtMinorPercent1"
        Me.txtMinorPercent1.OutputFormat = resources.GetString("txtMinorPercent1.OutputFormat")
        Me.txtMinorPercent1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorPercent1.SummaryGroup = "MinorGroupHeader"
        Me.txtMinorPercent1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMinorPercent1.Text = Nothing
        Me.txtMinorPercent1.Top = 0.03125!
        Me.txtMinorPercent1.Width = 0.6822917!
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
        Me.txtMinorPercent2.Left = 6.791667!
        Me.txtMinorPercent2.Name = "txtMinorPercent2"
        Me.txtMinorPercent2.OutputFormat = resources.GetString("txtMinorPercent2.OutputFormat")
        Me.txtMinorPercent2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.txtMinorPercent2.SummaryGroup = "MinorGroupHeader"
        Me.txtMinorPercent2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMinorPercent2.Text = Nothing
        Me.txtMinorPercent2.Top = 0.03125!
        Me.txtMinorPercent2.Width = 0.6822917!
        '
        'rptGLPL
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetailPecent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailPecent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNIYTD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNIPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorPercent1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorPercent2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
