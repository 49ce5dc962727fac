Namespace Modules.Reports.SourceFiles
Partial Public Class rptGLPLBudget
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLPLBudget))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.YTDVar = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBud = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBud = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDVar = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.Field63 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDVarGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDActualGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDActualGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDPercGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudPercGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDVarGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDPercGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudPercGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRangeHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMTDLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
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
        Me.txtMajorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDVarMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDActualMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDActualMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDPercMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudPercMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDVarMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDPercMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudPercMJ = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MinorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtMinorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MinorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtMinorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDVarMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDActualMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDActualMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDPercMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDBudPercMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MTDVarMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDPercMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.YTDBudPercMI = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.YTDVar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDActual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBud, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBud, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDVar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDVarGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDActualGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDActualGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDPercGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudPercGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDVarGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDPercGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudPercGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRangeHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMTDLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDVarMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDActualMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDActualMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDPercMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudPercMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDVarMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDPercMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudPercMJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDVarMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDActualMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDActualMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDPercMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDBudPercMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MTDVarMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDPercMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YTDBudPercMI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.YTDVar, Me.txtAccountName, Me.MTDActual, Me.YTDActual, Me.YTDBud, Me.MTDPerc, Me.MTDBud, Me.MTDBudPerc, Me.MTDVar, Me.YTDPerc, Me.YTDBudPerc})
        Me.Detail.Height = 0.2090278!
        Me.Detail.Name = "Detail"
        '
        'YTDVar
        '
        Me.YTDVar.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDVar.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDVar.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDVar.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVar.Border.RightColor = System.Drawing.Color.Black
        Me.YTDVar.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVar.Border.TopColor = System.Drawing.Color.Black
        Me.YTDVar.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVar.Height = 0.15625!
        Me.YTDVar.Left = 9.026042!
        Me.YTDVar.Name = "YTDVar"
        Me.YTDVar.OutputFormat = resources.GetString("YTDVar.OutputFormat")
        Me.YTDVar.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDVar.Text = Nothing
        Me.YTDVar.Top = 0.015625!
        Me.YTDVar.Visible = False
        Me.YTDVar.Width = 0.9166667!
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
        Me.txtAccountName.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; white-space: nowrap; verti" & _
            "cal-align: middle; "
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.015625!
        Me.txtAccountName.Width = 2.302083!
        '
        'MTDActual
        '
        Me.MTDActual.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDActual.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDActual.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActual.Border.RightColor = System.Drawing.Color.Black
        Me.MTDActual.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActual.Border.TopColor = System.Drawing.Color.Black
        Me.MTDActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActual.Height = 0.15625!
        Me.MTDActual.Left = 2.942708!
        Me.MTDActual.Name = "MTDActual"
        Me.MTDActual.OutputFormat = resources.GetString("MTDActual.OutputFormat")
        Me.MTDActual.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDActual.Text = Nothing
        Me.MTDActual.Top = 0.015625!
        Me.MTDActual.Visible = False
        Me.MTDActual.Width = 0.9166667!
        '
        'YTDActual
        '
        Me.YTDActual.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDActual.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDActual.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActual.Border.RightColor = System.Drawing.Color.Black
        Me.YTDActual.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActual.Border.TopColor = System.Drawing.Color.Black
        Me.YTDActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActual.Height = 0.15625!
        Me.YTDActual.Left = 6.442708!
        Me.YTDActual.Name = "YTDActual"
        Me.YTDActual.OutputFormat = resources.GetString("YTDActual.OutputFormat")
        Me.YTDActual.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDActual.Text = Nothing
        Me.YTDActual.Top = 0.015625!
        Me.YTDActual.Visible = False
        Me.YTDActual.Width = 0.9166667!
        '
        'YTDBud
        '
        Me.YTDBud.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBud.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBud.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBud.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBud.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBud.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBud.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBud.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBud.Height = 0.15625!
        Me.YTDBud.Left = 7.734375!
        Me.YTDBud.Name = "YTDBud"
        Me.YTDBud.OutputFormat = resources.GetString("YTDBud.OutputFormat")
        Me.YTDBud.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBud.Text = Nothing
        Me.YTDBud.Top = 0.015625!
        Me.YTDBud.Visible = False
        Me.YTDBud.Width = 0.9166667!
        '
        'MTDPerc
        '
        Me.MTDPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPerc.Border.RightColor = System.Drawing.Color.Black
        Me.MTDPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPerc.Border.TopColor = System.Drawing.Color.Black
        Me.MTDPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPerc.Height = 0.15625!
        Me.MTDPerc.Left = 3.859375!
        Me.MTDPerc.Name = "MTDPerc"
        Me.MTDPerc.OutputFormat = resources.GetString("MTDPerc.OutputFormat")
        Me.MTDPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDPerc.Text = Nothing
        Me.MTDPerc.Top = 0.015625!
        Me.MTDPerc.Visible = False
        Me.MTDPerc.Width = 0.3854167!
        '
        'MTDBud
        '
        Me.MTDBud.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBud.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBud.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBud.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBud.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBud.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBud.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBud.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBud.Height = 0.15625!
        Me.MTDBud.Left = 4.244792!
        Me.MTDBud.Name = "MTDBud"
        Me.MTDBud.OutputFormat = resources.GetString("MTDBud.OutputFormat")
        Me.MTDBud.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBud.Text = Nothing
        Me.MTDBud.Top = 0.015625!
        Me.MTDBud.Visible = False
        Me.MTDBud.Width = 0.8958333!
        '
        'MTDBudPerc
        '
        Me.MTDBudPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPerc.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPerc.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPerc.Height = 0.15625!
        Me.MTDBudPerc.Left = 5.151042!
        Me.MTDBudPerc.Name = "MTDBudPerc"
        Me.MTDBudPerc.OutputFormat = resources.GetString("MTDBudPerc.OutputFormat")
        Me.MTDBudPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudPerc.Text = Nothing
        Me.MTDBudPerc.Top = 0.015625!
        Me.MTDBudPerc.Visible = False
        Me.MTDBudPerc.Width = 0.3750001!
        '
        'MTDVar
        '
        Me.MTDVar.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDVar.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDVar.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDVar.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVar.Border.RightColor = System.Drawing.Color.Black
        Me.MTDVar.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVar.Border.TopColor = System.Drawing.Color.Black
        Me.MTDVar.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVar.Height = 0.15625!
        Me.MTDVar.Left = 5.526042!
        Me.MTDVar.Name = "MTDVar"
        Me.MTDVar.OutputFormat = resources.GetString("MTDVar.OutputFormat")
        Me.MTDVar.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDVar.Text = Nothing
        Me.MTDVar.Top = 0.015625!
        Me.MTDVar.Visible = False
        Me.MTDVar.Width = 0.9166667!
        '
        'YTDPerc
        '
        Me.YTDPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPerc.Border.RightColor = System.Drawing.Color.Black
        Me.YTDPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPerc.Border.TopColor = System.Drawing.Color.Black
        Me.YTDPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPerc.Height = 0.15625!
        Me.YTDPerc.Left = 7.359375!
        Me.YTDPerc.Name = "YTDPerc"
        Me.YTDPerc.OutputFormat = resources.GetString("YTDPerc.OutputFormat")
        Me.YTDPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDPerc.Text = Nothing
        Me.YTDPerc.Top = 0.015625!
        Me.YTDPerc.Visible = False
        Me.YTDPerc.Width = 0.3750001!
        '
        'YTDBudPerc
        '
        Me.YTDBudPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPerc.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPerc.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPerc.Height = 0.15625!
        Me.YTDBudPerc.Left = 8.651042!
        Me.YTDBudPerc.Name = "YTDBudPerc"
        Me.YTDBudPerc.OutputFormat = resources.GetString("YTDBudPerc.OutputFormat")
        Me.YTDBudPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudPerc.Text = Nothing
        Me.YTDBudPerc.Top = 0.015625!
        Me.YTDBudPerc.Visible = False
        Me.YTDBudPerc.Width = 0.3750001!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field63, Me.YTDVarGT, Me.MTDActualGT, Me.YTDActualGT, Me.YTDBudGT, Me.MTDPercGT, Me.MTDBudGT, Me.MTDBudPercGT, Me.MTDVarGT, Me.YTDPercGT, Me.YTDBudPercGT})
        Me.ReportFooter.Height = 0.34375!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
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
        Me.Field63.Left = 0.01041667!
        Me.Field63.MultiLine = False
        Me.Field63.Name = "Field63"
        Me.Field63.Style = "font-weight: bold; vertical-align: middle; "
        Me.Field63.Text = "Net Income"
        Me.Field63.Top = 0.01041667!
        Me.Field63.Width = 2.536458!
        '
        'YTDVarGT
        '
        Me.YTDVarGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDVarGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDVarGT.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDVarGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarGT.Border.RightColor = System.Drawing.Color.Black
        Me.YTDVarGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarGT.Border.TopColor = System.Drawing.Color.Black
        Me.YTDVarGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarGT.Height = 0.15625!
        Me.YTDVarGT.Left = 9.026042!
        Me.YTDVarGT.Name = "YTDVarGT"
        Me.YTDVarGT.OutputFormat = resources.GetString("YTDVarGT.OutputFormat")
        Me.YTDVarGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDVarGT.Text = Nothing
        Me.YTDVarGT.Top = 0.015625!
        Me.YTDVarGT.Width = 0.9166667!
        '
        'MTDActualGT
        '
        Me.MTDActualGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDActualGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDActualGT.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDActualGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualGT.Border.RightColor = System.Drawing.Color.Black
        Me.MTDActualGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualGT.Border.TopColor = System.Drawing.Color.Black
        Me.MTDActualGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualGT.Height = 0.15625!
        Me.MTDActualGT.Left = 2.942708!
        Me.MTDActualGT.Name = "MTDActualGT"
        Me.MTDActualGT.OutputFormat = resources.GetString("MTDActualGT.OutputFormat")
        Me.MTDActualGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDActualGT.Text = Nothing
        Me.MTDActualGT.Top = 0.015625!
        Me.MTDActualGT.Width = 0.9166667!
        '
        'YTDActualGT
        '
        Me.YTDActualGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDActualGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDActualGT.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDActualGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualGT.Border.RightColor = System.Drawing.Color.Black
        Me.YTDActualGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualGT.Border.TopColor = System.Drawing.Color.Black
        Me.YTDActualGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualGT.Height = 0.15625!
        Me.YTDActualGT.Left = 6.442708!
        Me.YTDActualGT.Name = "YTDActualGT"
        Me.YTDActualGT.OutputFormat = resources.GetString("YTDActualGT.OutputFormat")
        Me.YTDActualGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDActualGT.Text = Nothing
        Me.YTDActualGT.Top = 0.015625!
        Me.YTDActualGT.Width = 0.9166667!
        '
        'YTDBudGT
        '
        Me.YTDBudGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudGT.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudGT.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudGT.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudGT.Height = 0.15625!
        Me.YTDBudGT.Left = 7.734375!
        Me.YTDBudGT.Name = "YTDBudGT"
        Me.YTDBudGT.OutputFormat = resources.GetString("YTDBudGT.OutputFormat")
        Me.YTDBudGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudGT.Text = Nothing
        Me.YTDBudGT.Top = 0.015625!
        Me.YTDBudGT.Width = 0.9166667!
        '
        'MTDPercGT
        '
        Me.MTDPercGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDPercGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDPercGT.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDPercGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercGT.Border.RightColor = System.Drawing.Color.Black
        Me.MTDPercGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercGT.Border.TopColor = System.Drawing.Color.Black
        Me.MTDPercGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercGT.Height = 0.15625!
        Me.MTDPercGT.Left = 3.859375!
        Me.MTDPercGT.Name = "MTDPercGT"
        Me.MTDPercGT.OutputFormat = resources.GetString("MTDPercGT.OutputFormat")
        Me.MTDPercGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDPercGT.Text = Nothing
        Me.MTDPercGT.Top = 0.015625!
        Me.MTDPercGT.Width = 0.3854167!
        '
        'MTDBudGT
        '
        Me.MTDBudGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudGT.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudGT.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudGT.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudGT.Height = 0.15625!
        Me.MTDBudGT.Left = 4.244792!
        Me.MTDBudGT.Name = "MTDBudGT"
        Me.MTDBudGT.OutputFormat = resources.GetString("MTDBudGT.OutputFormat")
        Me.MTDBudGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudGT.Text = Nothing
        Me.MTDBudGT.Top = 0.015625!
        Me.MTDBudGT.Width = 0.8958333!
        '
        'MTDBudPercGT
        '
        Me.MTDBudPercGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudPercGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudPercGT.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudPercGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercGT.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudPercGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercGT.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudPercGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercGT.Height = 0.15625!
        Me.MTDBudPercGT.Left = 5.151042!
        Me.MTDBudPercGT.Name = "MTDBudPercGT"
        Me.MTDBudPercGT.OutputFormat = resources.GetString("MTDBudPercGT.OutputFormat")
        Me.MTDBudPercGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudPercGT.Text = Nothing
        Me.MTDBudPercGT.Top = 0.015625!
        Me.MTDBudPercGT.Width = 0.3750001!
        '
        'MTDVarGT
        '
        Me.MTDVarGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDVarGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDVarGT.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDVarGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarGT.Border.RightColor = System.Drawing.Color.Black
        Me.MTDVarGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarGT.Border.TopColor = System.Drawing.Color.Black
        Me.MTDVarGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarGT.Height = 0.15625!
        Me.MTDVarGT.Left = 5.526042!
        Me.MTDVarGT.Name = "MTDVarGT"
        Me.MTDVarGT.OutputFormat = resources.GetString("MTDVarGT.OutputFormat")
        Me.MTDVarGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDVarGT.Text = Nothing
        Me.MTDVarGT.Top = 0.015625!
        Me.MTDVarGT.Width = 0.9166667!
        '
        'YTDPercGT
        '
        Me.YTDPercGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDPercGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDPercGT.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDPercGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercGT.Border.RightColor = System.Drawing.Color.Black
        Me.YTDPercGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercGT.Border.TopColor = System.Drawing.Color.Black
        Me.YTDPercGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercGT.Height = 0.15625!
        Me.YTDPercGT.Left = 7.359375!
        Me.YTDPercGT.Name = "YTDPercGT"
        Me.YTDPercGT.OutputFormat = resources.GetString("YTDPercGT.OutputFormat")
        Me.YTDPercGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDPercGT.Text = Nothing
        Me.YTDPercGT.Top = 0.015625!
        Me.YTDPercGT.Width = 0.3750001!
        '
        'YTDBudPercGT
        '
        Me.YTDBudPercGT.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudPercGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudPercGT.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudPercGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercGT.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudPercGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercGT.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudPercGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercGT.Height = 0.15625!
        Me.YTDBudPercGT.Left = 8.651042!
        Me.YTDBudPercGT.Name = "YTDBudPercGT"
        Me.YTDBudPercGT.OutputFormat = resources.GetString("YTDBudPercGT.OutputFormat")
        Me.YTDBudPercGT.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudPercGT.Text = Nothing
        Me.YTDBudPercGT.Top = 0.015625!
        Me.YTDBudPercGT.Width = 0.3750001!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.txtRangeHeader1, Me.Field62, Me.TextBox4, Me.TextBox5, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.txtMTDLabel, Me.TextBox17, Me.txtCompanyName})
        Me.PageHeader.Height = 0.8944445!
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
        Me.lblTopLabel.Top = 0.2708333!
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
        Me.txtConditions.Left = 5.932292!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.28125!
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
        Me.txtRangeHeader1.Left = 2.942708!
        Me.txtRangeHeader1.Name = "txtRangeHeader1"
        Me.txtRangeHeader1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.txtRangeHeader1.Text = "Actual"
        Me.txtRangeHeader1.Top = 0.71875!
        Me.txtRangeHeader1.Width = 0.9166667!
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
        Me.Field62.Left = 0!
        Me.Field62.Name = "Field62"
        Me.Field62.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.Field62.Text = "Account"
        Me.Field62.Top = 0.71875!
        Me.Field62.Width = 2.942708!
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
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 4.244792!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox4.Text = "Budget"
        Me.TextBox4.Top = 0.71875!
        Me.TextBox4.Width = 0.8958333!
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
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 5.526042!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox5.Text = "Variance"
        Me.TextBox5.Top = 0.71875!
        Me.TextBox5.Width = 0.9166667!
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
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 3.859375!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox9.Text = "%"
        Me.TextBox9.Top = 0.71875!
        Me.TextBox9.Width = 0.3854167!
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
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 5.151042!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox10.Text = "%"
        Me.TextBox10.Top = 0.71875!
        Me.TextBox10.Width = 0.3750001!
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
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 6.442708!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox11.Text = "Actual"
        Me.TextBox11.Top = 0.71875!
        Me.TextBox11.Width = 0.9166667!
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
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 7.734375!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox12.Text = "Budget"
        Me.TextBox12.Top = 0.71875!
        Me.TextBox12.Width = 0.9166667!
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
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 9.026042!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox13.Text = "Variance"
        Me.TextBox13.Top = 0.71875!
        Me.TextBox13.Width = 0.9166667!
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
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 7.359375!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox14.Text = "%"
        Me.TextBox14.Top = 0.71875!
        Me.TextBox14.Width = 0.3750001!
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
        Me.TextBox15.Height = 0.15625!
        Me.TextBox15.Left = 8.651042!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox15.Text = "%"
        Me.TextBox15.Top = 0.71875!
        Me.TextBox15.Width = 0.3750001!
        '
        'txtMTDLabel
        '
        Me.txtMTDLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMTDLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMTDLabel.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMTDLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMTDLabel.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMTDLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMTDLabel.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMTDLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMTDLabel.Height = 0.15625!
        Me.txtMTDLabel.Left = 2.942708!
        Me.txtMTDLabel.Name = "txtMTDLabel"
        Me.txtMTDLabel.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.txtMTDLabel.Text = "Month to Date"
        Me.txtMTDLabel.Top = 0.5625!
        Me.txtMTDLabel.Width = 3.5!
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
        Me.TextBox17.Height = 0.15625!
        Me.TextBox17.Left = 6.442708!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.TextBox17.Text = "Year to Date"
        Me.TextBox17.Top = 0.5625!
        Me.TextBox17.Width = 3.5!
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
        Me.txtCompanyName.Width = 9.947917!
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
        Me.txtDatePrinted.Left = 7.682292!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.04166667!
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
        Me.txtMajorHeaderLabel.Width = 2.583333!
        '
        'MajorGroupFooter
        '
        Me.MajorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorFooterLabel, Me.YTDVarMJ, Me.MTDActualMJ, Me.YTDActualMJ, Me.YTDBudMJ, Me.MTDPercMJ, Me.MTDBudMJ, Me.MTDBudPercMJ, Me.MTDVarMJ, Me.YTDPercMJ, Me.YTDBudPercMJ})
        Me.MajorGroupFooter.Height = 0.2388889!
        Me.MajorGroupFooter.Name = "MajorGroupFooter"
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
        Me.txtMajorFooterLabel.Width = 2.583333!
        '
        'YTDVarMJ
        '
        Me.YTDVarMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDVarMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDVarMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDVarMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMJ.Border.RightColor = System.Drawing.Color.Black
        Me.YTDVarMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMJ.Border.TopColor = System.Drawing.Color.Black
        Me.YTDVarMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMJ.Height = 0.15625!
        Me.YTDVarMJ.Left = 9.026042!
        Me.YTDVarMJ.Name = "YTDVarMJ"
        Me.YTDVarMJ.OutputFormat = resources.GetString("YTDVarMJ.OutputFormat")
        Me.YTDVarMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDVarMJ.Text = Nothing
        Me.YTDVarMJ.Top = 0.015625!
        Me.YTDVarMJ.Width = 0.9166667!
        '
        'MTDActualMJ
        '
        Me.MTDActualMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDActualMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDActualMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDActualMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMJ.Border.RightColor = System.Drawing.Color.Black
        Me.MTDActualMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMJ.Border.TopColor = System.Drawing.Color.Black
        Me.MTDActualMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMJ.Height = 0.15625!
        Me.MTDActualMJ.Left = 2.942708!
        Me.MTDActualMJ.Name = "MTDActualMJ"
        Me.MTDActualMJ.OutputFormat = resources.GetString("MTDActualMJ.OutputFormat")
        Me.MTDActualMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDActualMJ.Text = Nothing
        Me.MTDActualMJ.Top = 0.015625!
        Me.MTDActualMJ.Width = 0.9166667!
        '
        'YTDActualMJ
        '
        Me.YTDActualMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDActualMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDActualMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDActualMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMJ.Border.RightColor = System.Drawing.Color.Black
        Me.YTDActualMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMJ.Border.TopColor = System.Drawing.Color.Black
        Me.YTDActualMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMJ.Height = 0.15625!
        Me.YTDActualMJ.Left = 6.442708!
        Me.YTDActualMJ.Name = "YTDActualMJ"
        Me.YTDActualMJ.OutputFormat = resources.GetString("YTDActualMJ.OutputFormat")
        Me.YTDActualMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDActualMJ.Text = Nothing
        Me.YTDActualMJ.Top = 0.015625!
        Me.YTDActualMJ.Width = 0.9166667!
        '
        'YTDBudMJ
        '
        Me.YTDBudMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMJ.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMJ.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMJ.Height = 0.15625!
        Me.YTDBudMJ.Left = 7.734375!
        Me.YTDBudMJ.Name = "YTDBudMJ"
        Me.YTDBudMJ.OutputFormat = resources.GetString("YTDBudMJ.OutputFormat")
        Me.YTDBudMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudMJ.Text = Nothing
        Me.YTDBudMJ.Top = 0.015625!
        Me.YTDBudMJ.Width = 0.9166667!
        '
        'MTDPercMJ
        '
        Me.MTDPercMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDPercMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDPercMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDPercMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMJ.Border.RightColor = System.Drawing.Color.Black
        Me.MTDPercMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMJ.Border.TopColor = System.Drawing.Color.Black
        Me.MTDPercMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMJ.Height = 0.15625!
        Me.MTDPercMJ.Left = 3.859375!
        Me.MTDPercMJ.Name = "MTDPercMJ"
        Me.MTDPercMJ.OutputFormat = resources.GetString("MTDPercMJ.OutputFormat")
        Me.MTDPercMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDPercMJ.Text = Nothing
        Me.MTDPercMJ.Top = 0.015625!
        Me.MTDPercMJ.Width = 0.3854167!
        '
        'MTDBudMJ
        '
        Me.MTDBudMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMJ.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMJ.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMJ.Height = 0.15625!
        Me.MTDBudMJ.Left = 4.244792!
        Me.MTDBudMJ.Name = "MTDBudMJ"
        Me.MTDBudMJ.OutputFormat = resources.GetString("MTDBudMJ.OutputFormat")
        Me.MTDBudMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudMJ.Text = Nothing
        Me.MTDBudMJ.Top = 0.015625!
        Me.MTDBudMJ.Width = 0.8958333!
        '
        'MTDBudPercMJ
        '
        Me.MTDBudPercMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudPercMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudPercMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudPercMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMJ.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudPercMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMJ.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudPercMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMJ.Height = 0.15625!
        Me.MTDBudPercMJ.Left = 5.151042!
        Me.MTDBudPercMJ.Name = "MTDBudPercMJ"
        Me.MTDBudPercMJ.OutputFormat = resources.GetString("MTDBudPercMJ.OutputFormat")
        Me.MTDBudPercMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudPercMJ.Text = Nothing
        Me.MTDBudPercMJ.Top = 0.015625!
        Me.MTDBudPercMJ.Width = 0.3750001!
        '
        'MTDVarMJ
        '
        Me.MTDVarMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDVarMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDVarMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDVarMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMJ.Border.RightColor = System.Drawing.Color.Black
        Me.MTDVarMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMJ.Border.TopColor = System.Drawing.Color.Black
        Me.MTDVarMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMJ.Height = 0.15625!
        Me.MTDVarMJ.Left = 5.526042!
        Me.MTDVarMJ.Name = "MTDVarMJ"
        Me.MTDVarMJ.OutputFormat = resources.GetString("MTDVarMJ.OutputFormat")
        Me.MTDVarMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDVarMJ.Text = Nothing
        Me.MTDVarMJ.Top = 0.015625!
        Me.MTDVarMJ.Width = 0.9166667!
        '
        'YTDPercMJ
        '
        Me.YTDPercMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDPercMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDPercMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDPercMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMJ.Border.RightColor = System.Drawing.Color.Black
        Me.YTDPercMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMJ.Border.TopColor = System.Drawing.Color.Black
        Me.YTDPercMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMJ.Height = 0.15625!
        Me.YTDPercMJ.Left = 7.359375!
        Me.YTDPercMJ.Name = "YTDPercMJ"
        Me.YTDPercMJ.OutputFormat = resources.GetString("YTDPercMJ.OutputFormat")
        Me.YTDPercMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDPercMJ.Text = Nothing
        Me.YTDPercMJ.Top = 0.015625!
        Me.YTDPercMJ.Width = 0.3750001!
        '
        'YTDBudPercMJ
        '
        Me.YTDBudPercMJ.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudPercMJ.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudPercMJ.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudPercMJ.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMJ.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudPercMJ.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMJ.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudPercMJ.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMJ.Height = 0.15625!
        Me.YTDBudPercMJ.Left = 8.651042!
        Me.YTDBudPercMJ.Name = "YTDBudPercMJ"
        Me.YTDBudPercMJ.OutputFormat = resources.GetString("YTDBudPercMJ.OutputFormat")
        Me.YTDBudPercMJ.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudPercMJ.Text = Nothing
        Me.YTDBudPercMJ.Top = 0.015625!
        Me.YTDBudPercMJ.Width = 0.3750001!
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
        Me.txtMinorHeaderLabel.Width = 2.489583!
        '
        'MinorGroupFooter
        '
        Me.MinorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorFooterLabel, Me.YTDVarMI, Me.MTDActualMI, Me.YTDActualMI, Me.YTDBudMI, Me.MTDPercMI, Me.MTDBudMI, Me.MTDBudPercMI, Me.MTDVarMI, Me.YTDPercMI, Me.YTDBudPercMI})
        Me.MinorGroupFooter.Height = 0.23125!
        Me.MinorGroupFooter.Name = "MinorGroupFooter"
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
        Me.txtMinorFooterLabel.Width = 2.489583!
        '
        'YTDVarMI
        '
        Me.YTDVarMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDVarMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDVarMI.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDVarMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMI.Border.RightColor = System.Drawing.Color.Black
        Me.YTDVarMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMI.Border.TopColor = System.Drawing.Color.Black
        Me.YTDVarMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDVarMI.Height = 0.15625!
        Me.YTDVarMI.Left = 9.026042!
        Me.YTDVarMI.Name = "YTDVarMI"
        Me.YTDVarMI.OutputFormat = resources.GetString("YTDVarMI.OutputFormat")
        Me.YTDVarMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDVarMI.Text = Nothing
        Me.YTDVarMI.Top = 0.015625!
        Me.YTDVarMI.Width = 0.9166667!
        '
        'MTDActualMI
        '
        Me.MTDActualMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDActualMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDActualMI.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDActualMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMI.Border.RightColor = System.Drawing.Color.Black
        Me.MTDActualMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMI.Border.TopColor = System.Drawing.Color.Black
        Me.MTDActualMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDActualMI.Height = 0.15625!
        Me.MTDActualMI.Left = 2.942708!
        Me.MTDActualMI.Name = "MTDActualMI"
        Me.MTDActualMI.OutputFormat = resources.GetString("MTDActualMI.OutputFormat")
        Me.MTDActualMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDActualMI.SummaryGroup = "MinorGroupHeader"
        Me.MTDActualMI.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.MTDActualMI.Text = Nothing
        Me.MTDActualMI.Top = 0.015625!
        Me.MTDActualMI.Width = 0.9166667!
        '
        'YTDActualMI
        '
        Me.YTDActualMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDActualMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDActualMI.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDActualMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMI.Border.RightColor = System.Drawing.Color.Black
        Me.YTDActualMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMI.Border.TopColor = System.Drawing.Color.Black
        Me.YTDActualMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDActualMI.Height = 0.15625!
        Me.YTDActualMI.Left = 6.442708!
        Me.YTDActualMI.Name = "YTDActualMI"
        Me.YTDActualMI.OutputFormat = resources.GetString("YTDActualMI.OutputFormat")
        Me.YTDActualMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDActualMI.Text = Nothing
        Me.YTDActualMI.Top = 0.015625!
        Me.YTDActualMI.Width = 0.9166667!
        '
        'YTDBudMI
        '
        Me.YTDBudMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudMI.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMI.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMI.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudMI.Height = 0.15625!
        Me.YTDBudMI.Left = 7.734375!
        Me.YTDBudMI.Name = "YTDBudMI"
        Me.YTDBudMI.OutputFormat = resources.GetString("YTDBudMI.OutputFormat")
        Me.YTDBudMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudMI.Text = Nothing
        Me.YTDBudMI.Top = 0.015625!
        Me.YTDBudMI.Width = 0.9166667!
        '
        'MTDPercMI
        '
        Me.MTDPercMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDPercMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDPercMI.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDPercMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMI.Border.RightColor = System.Drawing.Color.Black
        Me.MTDPercMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMI.Border.TopColor = System.Drawing.Color.Black
        Me.MTDPercMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDPercMI.Height = 0.15625!
        Me.MTDPercMI.Left = 3.859375!
        Me.MTDPercMI.Name = "MTDPercMI"
        Me.MTDPercMI.OutputFormat = resources.GetString("MTDPercMI.OutputFormat")
        Me.MTDPercMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDPercMI.Text = Nothing
        Me.MTDPercMI.Top = 0.015625!
        Me.MTDPercMI.Width = 0.3854167!
        '
        'MTDBudMI
        '
        Me.MTDBudMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudMI.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMI.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMI.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudMI.Height = 0.15625!
        Me.MTDBudMI.Left = 4.244792!
        Me.MTDBudMI.Name = "MTDBudMI"
        Me.MTDBudMI.OutputFormat = resources.GetString("MTDBudMI.OutputFormat")
        Me.MTDBudMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudMI.SummaryGroup = "MinorGroupHeader"
        Me.MTDBudMI.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.MTDBudMI.Text = Nothing
        Me.MTDBudMI.Top = 0.015625!
        Me.MTDBudMI.Width = 0.8958333!
        '
        'MTDBudPercMI
        '
        Me.MTDBudPercMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDBudPercMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDBudPercMI.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDBudPercMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMI.Border.RightColor = System.Drawing.Color.Black
        Me.MTDBudPercMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMI.Border.TopColor = System.Drawing.Color.Black
        Me.MTDBudPercMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDBudPercMI.Height = 0.15625!
        Me.MTDBudPercMI.Left = 5.151042!
        Me.MTDBudPercMI.Name = "MTDBudPercMI"
        Me.MTDBudPercMI.OutputFormat = resources.GetString("MTDBudPercMI.OutputFormat")
        Me.MTDBudPercMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDBudPercMI.Text = Nothing
        Me.MTDBudPercMI.Top = 0.015625!
        Me.MTDBudPercMI.Width = 0.3750001!
        '
        'MTDVarMI
        '
        Me.MTDVarMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MTDVarMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.MTDVarMI.Border.LeftColor = System.Drawing.Color.Black
        Me.MTDVarMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMI.Border.RightColor = System.Drawing.Color.Black
        Me.MTDVarMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMI.Border.TopColor = System.Drawing.Color.Black
        Me.MTDVarMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.MTDVarMI.Height = 0.15625!
        Me.MTDVarMI.Left = 5.526042!
        Me.MTDVarMI.Name = "MTDVarMI"
        Me.MTDVarMI.OutputFormat = resources.GetString("MTDVarMI.OutputFormat")
        Me.MTDVarMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.MTDVarMI.Text = Nothing
        Me.MTDVarMI.Top = 0.015625!
        Me.MTDVarMI.Width = 0.9166667!
        '
        'YTDPercMI
        '
        Me.YTDPercMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDPercMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDPercMI.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDPercMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMI.Border.RightColor = System.Drawing.Color.Black
        Me.YTDPercMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMI.Border.TopColor = System.Drawing.Color.Black
        Me.YTDPercMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDPercMI.Height = 0.15625!
        Me.YTDPercMI.Left = 7.359375!
        Me.YTDPercMI.Name = "YTDPercMI"
        Me.YTDPercMI.OutputFormat = resources.GetString("YTDPercMI.OutputFormat")
        Me.YTDPercMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDPercMI.Text = Nothing
        Me.YTDPercMI.Top = 0.015625!
        Me.YTDPercMI.Width = 0.3750001!
        '
        'YTDBudPercMI
        '
        Me.YTDBudPercMI.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.YTDBudPercMI.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.YTDBudPercMI.Border.LeftColor = System.Drawing.Color.Black
        Me.YTDBudPercMI.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMI.Border.RightColor = System.Drawing.Color.Black
        Me.YTDBudPercMI.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMI.Border.TopColor = System.Drawing.Color.Black
        Me.YTDBudPercMI.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.YTDBudPercMI.Height = 0.15625!
        Me.YTDBudPercMI.Left = 8.651042!
        Me.YTDBudPercMI.Name = "YTDBudPercMI"
        Me.YTDBudPercMI.OutputFormat = resources.GetString("YTDBudPercMI.OutputFormat")
        Me.YTDBudPercMI.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.YTDBudPercMI.Text = Nothing
        Me.YTDBudPercMI.Top = 0.015625!
        Me.YTDBudPercMI.Width = 0.3750001!
        '
        'rptGLPLBudget
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" & _
                    "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" & _
                    "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 12pt; font-size-ad" & _
                    "just: inherit; font-stretch: inherit; ", "Heading4", "Normal"))
        CType(Me.YTDVar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDActual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBud, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBud, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDVar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field63, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDVarGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDActualGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDActualGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDPercGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudPercGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDVarGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDPercGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudPercGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRangeHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMTDLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDVarMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDActualMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDActualMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDPercMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudPercMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDVarMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDPercMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudPercMJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDVarMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDActualMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDActualMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDPercMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDBudPercMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MTDVarMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDPercMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YTDBudPercMI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
