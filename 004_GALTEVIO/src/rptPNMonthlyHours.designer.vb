Partial Public Class rptPNMonthlyHours
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPNMonthlyHours))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth1_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOOP_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHours_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth12_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth3_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth11_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth10_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPieces_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTimeCost_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalEst_d = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientDivisionName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOOP = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPieces = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtMonth3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTimeCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalEst = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtMonth1_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth3_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth10_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth11_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHours_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOOP_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth12_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPieces_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTimeCost_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalEst_gf1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH3Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtMonth1_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth3_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth10_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth11_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth12_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHours_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOOP_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPieces_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF3Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTimeCost_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalEst_gf3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOOP_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHours_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPieces_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeCost_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalEst_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientDivisionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOOP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPieces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalEst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHours_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOOP_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPieces_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeCost_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalEst_gf1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH3Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHours_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOOP_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPieces_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeCost_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalEst_gf3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesCost, Me.txtMonth1_d, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.txtOOP_d, Me.TextBox10, Me.txtTotalHours_d, Me.txtMonth12_d, Me.txtMonth2_d, Me.txtMonth3_d, Me.txtMonth4_d, Me.txtMonth5_d, Me.txtMonth6_d, Me.txtMonth7_d, Me.txtMonth11_d, Me.txtMonth9_d, Me.txtMonth8_d, Me.txtMonth10_d, Me.txtPieces_d, Me.txtTimeCost_d, Me.txtTotalEst_d, Me.TextBox36, Me.TextBox40, Me.txtClientDivisionName})
        Me.Detail.Height = 0.13!
        Me.Detail.Name = "Detail"
        '
        'txtUnbilledExpensesCost
        '
        Me.txtUnbilledExpensesCost.DataField = "ClientDivision"
        Me.txtUnbilledExpensesCost.Height = 0.125!
        Me.txtUnbilledExpensesCost.Left = 5.519!
        Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
        Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
        Me.txtUnbilledExpensesCost.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtUnbilledExpensesCost.Text = Nothing
        Me.txtUnbilledExpensesCost.Top = 0!
        Me.txtUnbilledExpensesCost.Width = 0.9060001!
        '
        'txtMonth1_d
        '
        Me.txtMonth1_d.DataField = "Month1"
        Me.txtMonth1_d.Height = 0.125!
        Me.txtMonth1_d.Left = 8.102!
        Me.txtMonth1_d.Name = "txtMonth1_d"
        Me.txtMonth1_d.OutputFormat = resources.GetString("txtMonth1_d.OutputFormat")
        Me.txtMonth1_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1_d.Text = Nothing
        Me.txtMonth1_d.Top = 0.004999995!
        Me.txtMonth1_d.Width = 0.4375!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "Active"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 6.862!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0!
        Me.TextBox5.Width = 0.677!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "ABC"
        Me.TextBox6.Height = 0.125!
        Me.TextBox6.Left = 6.425!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.005!
        Me.TextBox6.Width = 0.4375!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "PrimaryContact"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 4.832!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.005!
        Me.TextBox7.Width = 0.6870003!
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "ProjectName"
        Me.TextBox8.Height = 0.125!
        Me.TextBox8.Left = 1.811!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0!
        Me.TextBox8.Width = 2.052!
        '
        'txtOOP_d
        '
        Me.txtOOP_d.DataField = "OOP"
        Me.txtOOP_d.Height = 0.125!
        Me.txtOOP_d.Left = 14.602!
        Me.txtOOP_d.Name = "txtOOP_d"
        Me.txtOOP_d.OutputFormat = resources.GetString("txtOOP_d.OutputFormat")
        Me.txtOOP_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtOOP_d.Text = Nothing
        Me.txtOOP_d.Top = 0!
        Me.txtOOP_d.Width = 0.625!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "ProjectNumber"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 1.061!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 0.75!
        '
        'txtTotalHours_d
        '
        Me.txtTotalHours_d.CanShrink = True
        Me.txtTotalHours_d.DataField = "ProjectTotal"
        Me.txtTotalHours_d.Height = 0.125!
        Me.txtTotalHours_d.Left = 13.352!
        Me.txtTotalHours_d.Name = "txtTotalHours_d"
        Me.txtTotalHours_d.OutputFormat = resources.GetString("txtTotalHours_d.OutputFormat")
        Me.txtTotalHours_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalHours_d.Text = Nothing
        Me.txtTotalHours_d.Top = 0.001!
        Me.txtTotalHours_d.Width = 0.625!
        '
        'txtMonth12_d
        '
        Me.txtMonth12_d.DataField = "Month12"
        Me.txtMonth12_d.Height = 0.125!
        Me.txtMonth12_d.Left = 12.915!
        Me.txtMonth12_d.Name = "txtMonth12_d"
        Me.txtMonth12_d.OutputFormat = resources.GetString("txtMonth12_d.OutputFormat")
        Me.txtMonth12_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12_d.Text = Nothing
        Me.txtMonth12_d.Top = 0!
        Me.txtMonth12_d.Width = 0.4375!
        '
        'txtMonth2_d
        '
        Me.txtMonth2_d.DataField = "Month2"
        Me.txtMonth2_d.Height = 0.125!
        Me.txtMonth2_d.Left = 8.539001!
        Me.txtMonth2_d.Name = "txtMonth2_d"
        Me.txtMonth2_d.OutputFormat = resources.GetString("txtMonth2_d.OutputFormat")
        Me.txtMonth2_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2_d.Text = Nothing
        Me.txtMonth2_d.Top = 0!
        Me.txtMonth2_d.Width = 0.4375!
        '
        'txtMonth3_d
        '
        Me.txtMonth3_d.DataField = "Month3"
        Me.txtMonth3_d.Height = 0.125!
        Me.txtMonth3_d.Left = 8.976999!
        Me.txtMonth3_d.Name = "txtMonth3_d"
        Me.txtMonth3_d.OutputFormat = resources.GetString("txtMonth3_d.OutputFormat")
        Me.txtMonth3_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3_d.Text = Nothing
        Me.txtMonth3_d.Top = 0!
        Me.txtMonth3_d.Width = 0.4375!
        '
        'txtMonth4_d
        '
        Me.txtMonth4_d.DataField = "Month4"
        Me.txtMonth4_d.Height = 0.125!
        Me.txtMonth4_d.Left = 9.414999!
        Me.txtMonth4_d.Name = "txtMonth4_d"
        Me.txtMonth4_d.OutputFormat = resources.GetString("txtMonth4_d.OutputFormat")
        Me.txtMonth4_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4_d.Text = Nothing
        Me.txtMonth4_d.Top = 0!
        Me.txtMonth4_d.Width = 0.4375!
        '
        'txtMonth5_d
        '
        Me.txtMonth5_d.DataField = "Month5"
        Me.txtMonth5_d.Height = 0.125!
        Me.txtMonth5_d.Left = 9.853001!
        Me.txtMonth5_d.Name = "txtMonth5_d"
        Me.txtMonth5_d.OutputFormat = resources.GetString("txtMonth5_d.OutputFormat")
        Me.txtMonth5_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5_d.Text = Nothing
        Me.txtMonth5_d.Top = 0!
        Me.txtMonth5_d.Width = 0.4375!
        '
        'txtMonth6_d
        '
        Me.txtMonth6_d.DataField = "Month6"
        Me.txtMonth6_d.Height = 0.125!
        Me.txtMonth6_d.Left = 10.29!
        Me.txtMonth6_d.Name = "txtMonth6_d"
        Me.txtMonth6_d.OutputFormat = resources.GetString("txtMonth6_d.OutputFormat")
        Me.txtMonth6_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6_d.Text = Nothing
        Me.txtMonth6_d.Top = 0!
        Me.txtMonth6_d.Width = 0.4375!
        '
        'txtMonth7_d
        '
        Me.txtMonth7_d.DataField = "Month7"
        Me.txtMonth7_d.Height = 0.125!
        Me.txtMonth7_d.Left = 10.728!
        Me.txtMonth7_d.Name = "txtMonth7_d"
        Me.txtMonth7_d.OutputFormat = resources.GetString("txtMonth7_d.OutputFormat")
        Me.txtMonth7_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7_d.Text = Nothing
        Me.txtMonth7_d.Top = 0!
        Me.txtMonth7_d.Width = 0.4375!
        '
        'txtMonth11_d
        '
        Me.txtMonth11_d.DataField = "Month11"
        Me.txtMonth11_d.Height = 0.125!
        Me.txtMonth11_d.Left = 12.477!
        Me.txtMonth11_d.Name = "txtMonth11_d"
        Me.txtMonth11_d.OutputFormat = resources.GetString("txtMonth11_d.OutputFormat")
        Me.txtMonth11_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11_d.Text = Nothing
        Me.txtMonth11_d.Top = 0!
        Me.txtMonth11_d.Width = 0.4375!
        '
        'txtMonth9_d
        '
        Me.txtMonth9_d.DataField = "Month9"
        Me.txtMonth9_d.Height = 0.125!
        Me.txtMonth9_d.Left = 11.602!
        Me.txtMonth9_d.Name = "txtMonth9_d"
        Me.txtMonth9_d.OutputFormat = resources.GetString("txtMonth9_d.OutputFormat")
        Me.txtMonth9_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9_d.Text = Nothing
        Me.txtMonth9_d.Top = 0!
        Me.txtMonth9_d.Width = 0.4375!
        '
        'txtMonth8_d
        '
        Me.txtMonth8_d.DataField = "Month8"
        Me.txtMonth8_d.Height = 0.125!
        Me.txtMonth8_d.Left = 11.165!
        Me.txtMonth8_d.Name = "txtMonth8_d"
        Me.txtMonth8_d.OutputFormat = resources.GetString("txtMonth8_d.OutputFormat")
        Me.txtMonth8_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8_d.Text = Nothing
        Me.txtMonth8_d.Top = 0!
        Me.txtMonth8_d.Width = 0.4370003!
        '
        'txtMonth10_d
        '
        Me.txtMonth10_d.DataField = "Month10"
        Me.txtMonth10_d.Height = 0.125!
        Me.txtMonth10_d.Left = 12.04!
        Me.txtMonth10_d.Name = "txtMonth10_d"
        Me.txtMonth10_d.OutputFormat = resources.GetString("txtMonth10_d.OutputFormat")
        Me.txtMonth10_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10_d.Text = Nothing
        Me.txtMonth10_d.Top = 0!
        Me.txtMonth10_d.Width = 0.4375!
        '
        'txtPieces_d
        '
        Me.txtPieces_d.DataField = "Pieces"
        Me.txtPieces_d.Height = 0.125!
        Me.txtPieces_d.Left = 7.54!
        Me.txtPieces_d.Name = "txtPieces_d"
        Me.txtPieces_d.OutputFormat = resources.GetString("txtPieces_d.OutputFormat")
        Me.txtPieces_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPieces_d.Text = Nothing
        Me.txtPieces_d.Top = 0!
        Me.txtPieces_d.Width = 0.5625!
        '
        'txtTimeCost_d
        '
        Me.txtTimeCost_d.DataField = "LaborGross"
        Me.txtTimeCost_d.Height = 0.125!
        Me.txtTimeCost_d.Left = 13.977!
        Me.txtTimeCost_d.Name = "txtTimeCost_d"
        Me.txtTimeCost_d.OutputFormat = resources.GetString("txtTimeCost_d.OutputFormat")
        Me.txtTimeCost_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTimeCost_d.Text = Nothing
        Me.txtTimeCost_d.Top = 0!
        Me.txtTimeCost_d.Width = 0.625!
        '
        'txtTotalEst_d
        '
        Me.txtTotalEst_d.DataField = "TotalEstimate"
        Me.txtTotalEst_d.Height = 0.125!
        Me.txtTotalEst_d.Left = 15.227!
        Me.txtTotalEst_d.Name = "txtTotalEst_d"
        Me.txtTotalEst_d.OutputFormat = resources.GetString("txtTotalEst_d.OutputFormat")
        Me.txtTotalEst_d.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalEst_d.Text = Nothing
        Me.txtTotalEst_d.Top = 0!
        Me.txtTotalEst_d.Width = 0.625!
        '
        'TextBox36
        '
        Me.TextBox36.DataField = "ClientProjectNumber"
        Me.TextBox36.Height = 0.125!
        Me.TextBox36.Left = 3.863!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.OutputFormat = resources.GetString("TextBox36.OutputFormat")
        Me.TextBox36.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox36.Text = Nothing
        Me.TextBox36.Top = 0.004500002!
        Me.TextBox36.Width = 0.96875!
        '
        'TextBox40
        '
        Me.TextBox40.DataField = "ProductName"
        Me.TextBox40.Height = 0.125!
        Me.TextBox40.Left = 0.151!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.OutputFormat = resources.GetString("TextBox40.OutputFormat")
        Me.TextBox40.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox40.Text = Nothing
        Me.TextBox40.Top = 0!
        Me.TextBox40.Width = 0.91!
        '
        'txtClientDivisionName
        '
        Me.txtClientDivisionName.DataField = "ClientDivisionName"
        Me.txtClientDivisionName.Height = 0.125!
        Me.txtClientDivisionName.Left = 15.863!
        Me.txtClientDivisionName.Name = "txtClientDivisionName"
        Me.txtClientDivisionName.OutputFormat = resources.GetString("txtClientDivisionName.OutputFormat")
        Me.txtClientDivisionName.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1; ddo-wrap-" &
    "mode: nowrap"
        Me.txtClientDivisionName.Text = Nothing
        Me.txtClientDivisionName.Top = 0.001!
        Me.txtClientDivisionName.Width = 2.288!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.01041669!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.txtConditions, Me.TextBox9, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.txtMonth1, Me.txtMonth2, Me.txtMonth4, Me.txtMonth5, Me.txtMonth6, Me.txtMonth7, Me.txtMonth8, Me.txtMonth9, Me.txtMonth10, Me.txtMonth11, Me.txtMonth12, Me.txtTotalHours, Me.txtOOP, Me.TextBox32, Me.txtPieces, Me.Line1, Me.txtMonth3, Me.txtTimeCost, Me.txtTotalEst, Me.TextBox42, Me.TextBox43, Me.TextBox44})
        Me.PageHeader.Height = 0.6586111!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label1
        '
        Me.Label1.Height = 0.21875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.1507492!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 12pt; font-weight: bold"
        Me.Label1.Text = ""
        Me.Label1.Top = 0!
        Me.Label1.Width = 15.712!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.09375!
        Me.txtConditions.Left = 0.1507492!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.25!
        Me.txtConditions.Width = 15.712!
        '
        'TextBox9
        '
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 5.51877!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox9.Text = "Division"
        Me.TextBox9.Top = 0.4365!
        Me.TextBox9.Width = 0.90625!
        '
        'TextBox11
        '
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 1.061!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox11.Text = "Project #"
        Me.TextBox11.Top = 0.437!
        Me.TextBox11.Width = 0.75!
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 1.811!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox12.Text = "Project Name"
        Me.TextBox12.Top = 0.437!
        Me.TextBox12.Width = 2.052!
        '
        'TextBox13
        '
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 4.831765!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox13.Text = "Contact"
        Me.TextBox13.Top = 0.4365!
        Me.TextBox13.Width = 0.6875!
        '
        'TextBox14
        '
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 6.862771!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox14.Text = "Open/Close"
        Me.TextBox14.Top = 0.4365!
        Me.TextBox14.Width = 0.677!
        '
        'txtMonth1
        '
        Me.txtMonth1.Height = 0.15625!
        Me.txtMonth1.Left = 8.102!
        Me.txtMonth1.Name = "txtMonth1"
        Me.txtMonth1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth1.Text = "Jan"
        Me.txtMonth1.Top = 0.441!
        Me.txtMonth1.Width = 0.4375!
        '
        'txtMonth2
        '
        Me.txtMonth2.Height = 0.15625!
        Me.txtMonth2.Left = 8.539749!
        Me.txtMonth2.Name = "txtMonth2"
        Me.txtMonth2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth2.Text = "Jan"
        Me.txtMonth2.Top = 0.436!
        Me.txtMonth2.Width = 0.4375!
        '
        'txtMonth4
        '
        Me.txtMonth4.Height = 0.15625!
        Me.txtMonth4.Left = 9.415749!
        Me.txtMonth4.Name = "txtMonth4"
        Me.txtMonth4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth4.Text = "Jan"
        Me.txtMonth4.Top = 0.436!
        Me.txtMonth4.Width = 0.4375!
        '
        'txtMonth5
        '
        Me.txtMonth5.Height = 0.15625!
        Me.txtMonth5.Left = 9.853749!
        Me.txtMonth5.Name = "txtMonth5"
        Me.txtMonth5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth5.Text = "Jan"
        Me.txtMonth5.Top = 0.436!
        Me.txtMonth5.Width = 0.4375!
        '
        'txtMonth6
        '
        Me.txtMonth6.Height = 0.15625!
        Me.txtMonth6.Left = 10.29075!
        Me.txtMonth6.Name = "txtMonth6"
        Me.txtMonth6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth6.Text = "Jan"
        Me.txtMonth6.Top = 0.436!
        Me.txtMonth6.Width = 0.4375!
        '
        'txtMonth7
        '
        Me.txtMonth7.Height = 0.15625!
        Me.txtMonth7.Left = 10.72875!
        Me.txtMonth7.Name = "txtMonth7"
        Me.txtMonth7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth7.Text = "Jan"
        Me.txtMonth7.Top = 0.436!
        Me.txtMonth7.Width = 0.4375!
        '
        'txtMonth8
        '
        Me.txtMonth8.Height = 0.15625!
        Me.txtMonth8.Left = 11.16575!
        Me.txtMonth8.Name = "txtMonth8"
        Me.txtMonth8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth8.Text = "Jan"
        Me.txtMonth8.Top = 0.436!
        Me.txtMonth8.Width = 0.4375!
        '
        'txtMonth9
        '
        Me.txtMonth9.Height = 0.15625!
        Me.txtMonth9.Left = 11.60275!
        Me.txtMonth9.Name = "txtMonth9"
        Me.txtMonth9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth9.Text = "Jan"
        Me.txtMonth9.Top = 0.436!
        Me.txtMonth9.Width = 0.4375!
        '
        'txtMonth10
        '
        Me.txtMonth10.Height = 0.15625!
        Me.txtMonth10.Left = 12.04075!
        Me.txtMonth10.Name = "txtMonth10"
        Me.txtMonth10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth10.Text = "Jan"
        Me.txtMonth10.Top = 0.436!
        Me.txtMonth10.Width = 0.4375!
        '
        'txtMonth11
        '
        Me.txtMonth11.Height = 0.15625!
        Me.txtMonth11.Left = 12.47775!
        Me.txtMonth11.Name = "txtMonth11"
        Me.txtMonth11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth11.Text = "Jan"
        Me.txtMonth11.Top = 0.436!
        Me.txtMonth11.Width = 0.4375!
        '
        'txtMonth12
        '
        Me.txtMonth12.Height = 0.15625!
        Me.txtMonth12.Left = 12.91575!
        Me.txtMonth12.Name = "txtMonth12"
        Me.txtMonth12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth12.Text = "Jan"
        Me.txtMonth12.Top = 0.436!
        Me.txtMonth12.Width = 0.4375!
        '
        'txtTotalHours
        '
        Me.txtTotalHours.CanShrink = True
        Me.txtTotalHours.Height = 0.15625!
        Me.txtTotalHours.Left = 13.35275!
        Me.txtTotalHours.Name = "txtTotalHours"
        Me.txtTotalHours.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtTotalHours.Text = "Total Hrs"
        Me.txtTotalHours.Top = 0.436!
        Me.txtTotalHours.Width = 0.625!
        '
        'txtOOP
        '
        Me.txtOOP.Height = 0.15625!
        Me.txtOOP.Left = 14.61275!
        Me.txtOOP.Name = "txtOOP"
        Me.txtOOP.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtOOP.Text = "OOP"
        Me.txtOOP.Top = 0.436!
        Me.txtOOP.Width = 0.625!
        '
        'TextBox32
        '
        Me.TextBox32.Height = 0.15625!
        Me.TextBox32.Left = 6.424769!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox32.Text = "ABC"
        Me.TextBox32.Top = 0.4365!
        Me.TextBox32.Width = 0.4375!
        '
        'txtPieces
        '
        Me.txtPieces.Height = 0.15625!
        Me.txtPieces.Left = 7.54!
        Me.txtPieces.Name = "txtPieces"
        Me.txtPieces.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtPieces.Text = "Pieces"
        Me.txtPieces.Top = 0.436!
        Me.txtPieces.Width = 0.5625!
        '
        'Line1
        '
        Me.Line1.Height = 0!
        Me.Line1.Left = 0.1507492!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.61!
        Me.Line1.Width = 18.0!
        Me.Line1.X1 = 0.1507492!
        Me.Line1.X2 = 18.15075!
        Me.Line1.Y1 = 0.61!
        Me.Line1.Y2 = 0.61!
        '
        'txtMonth3
        '
        Me.txtMonth3.Height = 0.15625!
        Me.txtMonth3.Left = 8.977749!
        Me.txtMonth3.Name = "txtMonth3"
        Me.txtMonth3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth3.Text = "Jan"
        Me.txtMonth3.Top = 0.436!
        Me.txtMonth3.Width = 0.4375!
        '
        'txtTimeCost
        '
        Me.txtTimeCost.Height = 0.15625!
        Me.txtTimeCost.Left = 13.97775!
        Me.txtTimeCost.Name = "txtTimeCost"
        Me.txtTimeCost.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtTimeCost.Text = "Time Cost"
        Me.txtTimeCost.Top = 0.436!
        Me.txtTimeCost.Width = 0.625!
        '
        'txtTotalEst
        '
        Me.txtTotalEst.Height = 0.15625!
        Me.txtTotalEst.Left = 15.23775!
        Me.txtTotalEst.Name = "txtTotalEst"
        Me.txtTotalEst.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtTotalEst.Text = "Total Est"
        Me.txtTotalEst.Top = 0.436!
        Me.txtTotalEst.Width = 0.625!
        '
        'TextBox42
        '
        Me.TextBox42.Height = 0.15625!
        Me.TextBox42.Left = 3.863!
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox42.Text = "Client Project #"
        Me.TextBox42.Top = 0.441!
        Me.TextBox42.Width = 0.96875!
        '
        'TextBox43
        '
        Me.TextBox43.Height = 0.15625!
        Me.TextBox43.Left = 0.151!
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox43.Text = "Product"
        Me.TextBox43.Top = 0.441!
        Me.TextBox43.Width = 0.91!
        '
        'TextBox44
        '
        Me.TextBox44.Height = 0.15625!
        Me.TextBox44.Left = 15.86275!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox44.Text = "Division"
        Me.TextBox44.Top = 0.436!
        Me.TextBox44.Width = 2.299002!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH1Label})
        Me.GroupHeader1.DataField = "ClientName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGH1Label
        '
        Me.txtGH1Label.DataField = "ClientName"
        Me.txtGH1Label.Height = 0.125!
        Me.txtGH1Label.Left = 0!
        Me.txtGH1Label.Name = "txtGH1Label"
        Me.txtGH1Label.OutputFormat = resources.GetString("txtGH1Label.OutputFormat")
        Me.txtGH1Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGH1Label.Text = Nothing
        Me.txtGH1Label.Top = 0.03125!
        Me.txtGH1Label.Width = 15.863!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMonth1_gf1, Me.txtMonth2_gf1, Me.txtMonth3_gf1, Me.txtMonth4_gf1, Me.txtMonth5_gf1, Me.txtMonth6_gf1, Me.txtMonth7_gf1, Me.txtMonth8_gf1, Me.txtMonth9_gf1, Me.txtMonth10_gf1, Me.txtMonth11_gf1, Me.txtTotalHours_gf1, Me.txtOOP_gf1, Me.txtMonth12_gf1, Me.txtPieces_gf1, Me.txtGF1Label, Me.txtTimeCost_gf1, Me.txtTotalEst_gf1})
        Me.GroupFooter1.Height = 0.3645833!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtMonth1_gf1
        '
        Me.txtMonth1_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1_gf1.DataField = "Month1"
        Me.txtMonth1_gf1.Height = 0.125!
        Me.txtMonth1_gf1.Left = 8.113!
        Me.txtMonth1_gf1.Name = "txtMonth1_gf1"
        Me.txtMonth1_gf1.OutputFormat = resources.GetString("txtMonth1_gf1.OutputFormat")
        Me.txtMonth1_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth1_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth1_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth1_gf1.Text = Nothing
        Me.txtMonth1_gf1.Top = 0.09900001!
        Me.txtMonth1_gf1.Width = 0.4375!
        '
        'txtMonth2_gf1
        '
        Me.txtMonth2_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2_gf1.DataField = "Month2"
        Me.txtMonth2_gf1.Height = 0.125!
        Me.txtMonth2_gf1.Left = 8.550501!
        Me.txtMonth2_gf1.Name = "txtMonth2_gf1"
        Me.txtMonth2_gf1.OutputFormat = resources.GetString("txtMonth2_gf1.OutputFormat")
        Me.txtMonth2_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth2_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth2_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth2_gf1.Text = Nothing
        Me.txtMonth2_gf1.Top = 0.09900001!
        Me.txtMonth2_gf1.Width = 0.4375!
        '
        'txtMonth3_gf1
        '
        Me.txtMonth3_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3_gf1.DataField = "Month3"
        Me.txtMonth3_gf1.Height = 0.125!
        Me.txtMonth3_gf1.Left = 8.988001!
        Me.txtMonth3_gf1.Name = "txtMonth3_gf1"
        Me.txtMonth3_gf1.OutputFormat = resources.GetString("txtMonth3_gf1.OutputFormat")
        Me.txtMonth3_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth3_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth3_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth3_gf1.Text = Nothing
        Me.txtMonth3_gf1.Top = 0.09900001!
        Me.txtMonth3_gf1.Width = 0.4375!
        '
        'txtMonth4_gf1
        '
        Me.txtMonth4_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4_gf1.DataField = "Month4"
        Me.txtMonth4_gf1.Height = 0.125!
        Me.txtMonth4_gf1.Left = 9.425501!
        Me.txtMonth4_gf1.Name = "txtMonth4_gf1"
        Me.txtMonth4_gf1.OutputFormat = resources.GetString("txtMonth4_gf1.OutputFormat")
        Me.txtMonth4_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth4_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth4_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth4_gf1.Text = Nothing
        Me.txtMonth4_gf1.Top = 0.09900001!
        Me.txtMonth4_gf1.Width = 0.4375!
        '
        'txtMonth5_gf1
        '
        Me.txtMonth5_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5_gf1.DataField = "Month5"
        Me.txtMonth5_gf1.Height = 0.125!
        Me.txtMonth5_gf1.Left = 9.863001!
        Me.txtMonth5_gf1.Name = "txtMonth5_gf1"
        Me.txtMonth5_gf1.OutputFormat = resources.GetString("txtMonth5_gf1.OutputFormat")
        Me.txtMonth5_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth5_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth5_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth5_gf1.Text = Nothing
        Me.txtMonth5_gf1.Top = 0.09900001!
        Me.txtMonth5_gf1.Width = 0.4375!
        '
        'txtMonth6_gf1
        '
        Me.txtMonth6_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6_gf1.DataField = "Month6"
        Me.txtMonth6_gf1.Height = 0.125!
        Me.txtMonth6_gf1.Left = 10.3005!
        Me.txtMonth6_gf1.Name = "txtMonth6_gf1"
        Me.txtMonth6_gf1.OutputFormat = resources.GetString("txtMonth6_gf1.OutputFormat")
        Me.txtMonth6_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth6_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth6_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth6_gf1.Text = Nothing
        Me.txtMonth6_gf1.Top = 0.09900001!
        Me.txtMonth6_gf1.Width = 0.4375!
        '
        'txtMonth7_gf1
        '
        Me.txtMonth7_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7_gf1.DataField = "Month7"
        Me.txtMonth7_gf1.Height = 0.125!
        Me.txtMonth7_gf1.Left = 10.738!
        Me.txtMonth7_gf1.Name = "txtMonth7_gf1"
        Me.txtMonth7_gf1.OutputFormat = resources.GetString("txtMonth7_gf1.OutputFormat")
        Me.txtMonth7_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth7_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth7_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth7_gf1.Text = Nothing
        Me.txtMonth7_gf1.Top = 0.09900001!
        Me.txtMonth7_gf1.Width = 0.4375!
        '
        'txtMonth8_gf1
        '
        Me.txtMonth8_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8_gf1.DataField = "Month8"
        Me.txtMonth8_gf1.Height = 0.125!
        Me.txtMonth8_gf1.Left = 11.1755!
        Me.txtMonth8_gf1.Name = "txtMonth8_gf1"
        Me.txtMonth8_gf1.OutputFormat = resources.GetString("txtMonth8_gf1.OutputFormat")
        Me.txtMonth8_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth8_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth8_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth8_gf1.Text = Nothing
        Me.txtMonth8_gf1.Top = 0.09900001!
        Me.txtMonth8_gf1.Width = 0.4375!
        '
        'txtMonth9_gf1
        '
        Me.txtMonth9_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9_gf1.DataField = "Month9"
        Me.txtMonth9_gf1.Height = 0.125!
        Me.txtMonth9_gf1.Left = 11.613!
        Me.txtMonth9_gf1.Name = "txtMonth9_gf1"
        Me.txtMonth9_gf1.OutputFormat = resources.GetString("txtMonth9_gf1.OutputFormat")
        Me.txtMonth9_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth9_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth9_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth9_gf1.Text = Nothing
        Me.txtMonth9_gf1.Top = 0.09900001!
        Me.txtMonth9_gf1.Width = 0.4375!
        '
        'txtMonth10_gf1
        '
        Me.txtMonth10_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10_gf1.DataField = "Month10"
        Me.txtMonth10_gf1.Height = 0.125!
        Me.txtMonth10_gf1.Left = 12.0505!
        Me.txtMonth10_gf1.Name = "txtMonth10_gf1"
        Me.txtMonth10_gf1.OutputFormat = resources.GetString("txtMonth10_gf1.OutputFormat")
        Me.txtMonth10_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth10_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth10_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth10_gf1.Text = Nothing
        Me.txtMonth10_gf1.Top = 0.09900001!
        Me.txtMonth10_gf1.Width = 0.4375!
        '
        'txtMonth11_gf1
        '
        Me.txtMonth11_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11_gf1.DataField = "Month11"
        Me.txtMonth11_gf1.Height = 0.125!
        Me.txtMonth11_gf1.Left = 12.488!
        Me.txtMonth11_gf1.Name = "txtMonth11_gf1"
        Me.txtMonth11_gf1.OutputFormat = resources.GetString("txtMonth11_gf1.OutputFormat")
        Me.txtMonth11_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth11_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth11_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth11_gf1.Text = Nothing
        Me.txtMonth11_gf1.Top = 0.09900001!
        Me.txtMonth11_gf1.Width = 0.4375!
        '
        'txtTotalHours_gf1
        '
        Me.txtTotalHours_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalHours_gf1.CanShrink = True
        Me.txtTotalHours_gf1.DataField = "ProjectTotal"
        Me.txtTotalHours_gf1.Height = 0.125!
        Me.txtTotalHours_gf1.Left = 13.363!
        Me.txtTotalHours_gf1.Name = "txtTotalHours_gf1"
        Me.txtTotalHours_gf1.OutputFormat = resources.GetString("txtTotalHours_gf1.OutputFormat")
        Me.txtTotalHours_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalHours_gf1.SummaryGroup = "GroupHeader1"
        Me.txtTotalHours_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalHours_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalHours_gf1.Text = Nothing
        Me.txtTotalHours_gf1.Top = 0.09900001!
        Me.txtTotalHours_gf1.Width = 0.625!
        '
        'txtOOP_gf1
        '
        Me.txtOOP_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtOOP_gf1.DataField = "OOP"
        Me.txtOOP_gf1.Height = 0.125!
        Me.txtOOP_gf1.Left = 14.613!
        Me.txtOOP_gf1.Name = "txtOOP_gf1"
        Me.txtOOP_gf1.OutputFormat = resources.GetString("txtOOP_gf1.OutputFormat")
        Me.txtOOP_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtOOP_gf1.SummaryGroup = "GroupHeader1"
        Me.txtOOP_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtOOP_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtOOP_gf1.Text = Nothing
        Me.txtOOP_gf1.Top = 0.09900001!
        Me.txtOOP_gf1.Width = 0.625!
        '
        'txtMonth12_gf1
        '
        Me.txtMonth12_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12_gf1.DataField = "Month12"
        Me.txtMonth12_gf1.Height = 0.125!
        Me.txtMonth12_gf1.Left = 12.9255!
        Me.txtMonth12_gf1.Name = "txtMonth12_gf1"
        Me.txtMonth12_gf1.OutputFormat = resources.GetString("txtMonth12_gf1.OutputFormat")
        Me.txtMonth12_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12_gf1.SummaryGroup = "GroupHeader1"
        Me.txtMonth12_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth12_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth12_gf1.Text = Nothing
        Me.txtMonth12_gf1.Top = 0.09900001!
        Me.txtMonth12_gf1.Width = 0.4375!
        '
        'txtPieces_gf1
        '
        Me.txtPieces_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPieces_gf1.DataField = "Pieces"
        Me.txtPieces_gf1.Height = 0.125!
        Me.txtPieces_gf1.Left = 7.551001!
        Me.txtPieces_gf1.Name = "txtPieces_gf1"
        Me.txtPieces_gf1.OutputFormat = resources.GetString("txtPieces_gf1.OutputFormat")
        Me.txtPieces_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPieces_gf1.SummaryGroup = "GroupHeader1"
        Me.txtPieces_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtPieces_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtPieces_gf1.Text = Nothing
        Me.txtPieces_gf1.Top = 0.09900001!
        Me.txtPieces_gf1.Width = 0.5625!
        '
        'txtGF1Label
        '
        Me.txtGF1Label.DataField = "ClientName"
        Me.txtGF1Label.Height = 0.125!
        Me.txtGF1Label.Left = 0.151!
        Me.txtGF1Label.Name = "txtGF1Label"
        Me.txtGF1Label.OutputFormat = resources.GetString("txtGF1Label.OutputFormat")
        Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGF1Label.Text = Nothing
        Me.txtGF1Label.Top = 0.09900001!
        Me.txtGF1Label.Width = 7.411001!
        '
        'txtTimeCost_gf1
        '
        Me.txtTimeCost_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTimeCost_gf1.DataField = "LaborGross"
        Me.txtTimeCost_gf1.Height = 0.125!
        Me.txtTimeCost_gf1.Left = 13.988!
        Me.txtTimeCost_gf1.Name = "txtTimeCost_gf1"
        Me.txtTimeCost_gf1.OutputFormat = resources.GetString("txtTimeCost_gf1.OutputFormat")
        Me.txtTimeCost_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTimeCost_gf1.SummaryGroup = "GroupHeader1"
        Me.txtTimeCost_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTimeCost_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTimeCost_gf1.Text = Nothing
        Me.txtTimeCost_gf1.Top = 0.09900001!
        Me.txtTimeCost_gf1.Width = 0.625!
        '
        'txtTotalEst_gf1
        '
        Me.txtTotalEst_gf1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalEst_gf1.DataField = "TotalEstimate"
        Me.txtTotalEst_gf1.Height = 0.125!
        Me.txtTotalEst_gf1.Left = 15.238!
        Me.txtTotalEst_gf1.Name = "txtTotalEst_gf1"
        Me.txtTotalEst_gf1.OutputFormat = resources.GetString("txtTotalEst_gf1.OutputFormat")
        Me.txtTotalEst_gf1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalEst_gf1.SummaryGroup = "GroupHeader1"
        Me.txtTotalEst_gf1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalEst_gf1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalEst_gf1.Text = Nothing
        Me.txtTotalEst_gf1.Top = 0.09900001!
        Me.txtTotalEst_gf1.Width = 0.625!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.GroupHeader2.DataField = "RetainerTitle"
        Me.GroupHeader2.Height = 0.1979167!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "RetainerTitle"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.03125!
        Me.TextBox1.Width = 15.863!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH3Label})
        Me.GroupHeader3.DataField = "ProductName"
        Me.GroupHeader3.Height = 0.21875!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtGH3Label
        '
        Me.txtGH3Label.DataField = "ProductName"
        Me.txtGH3Label.Height = 0.125!
        Me.txtGH3Label.Left = 0.0!
        Me.txtGH3Label.Name = "txtGH3Label"
        Me.txtGH3Label.OutputFormat = resources.GetString("txtGH3Label.OutputFormat")
        Me.txtGH3Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGH3Label.Text = Nothing
        Me.txtGH3Label.Top = 0.03125!
        Me.txtGH3Label.Width = 15.863!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMonth1_gf3, Me.txtMonth2_gf3, Me.txtMonth3_gf3, Me.txtMonth4_gf3, Me.txtMonth5_gf3, Me.txtMonth6_gf3, Me.txtMonth7_gf3, Me.txtMonth8_gf3, Me.txtMonth9_gf3, Me.txtMonth10_gf3, Me.txtMonth11_gf3, Me.txtMonth12_gf3, Me.txtTotalHours_gf3, Me.txtOOP_gf3, Me.txtPieces_gf3, Me.txtGF3Label, Me.txtTimeCost_gf3, Me.txtTotalEst_gf3})
        Me.GroupFooter3.Height = 0.40625!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'txtMonth1_gf3
        '
        Me.txtMonth1_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1_gf3.DataField = "Month1"
        Me.txtMonth1_gf3.Height = 0.125!
        Me.txtMonth1_gf3.Left = 8.102!
        Me.txtMonth1_gf3.Name = "txtMonth1_gf3"
        Me.txtMonth1_gf3.OutputFormat = resources.GetString("txtMonth1_gf3.OutputFormat")
        Me.txtMonth1_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth1_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth1_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth1_gf3.Text = Nothing
        Me.txtMonth1_gf3.Top = 0.12!
        Me.txtMonth1_gf3.Width = 0.4375!
        '
        'txtMonth2_gf3
        '
        Me.txtMonth2_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2_gf3.DataField = "Month2"
        Me.txtMonth2_gf3.Height = 0.125!
        Me.txtMonth2_gf3.Left = 8.550501!
        Me.txtMonth2_gf3.Name = "txtMonth2_gf3"
        Me.txtMonth2_gf3.OutputFormat = resources.GetString("txtMonth2_gf3.OutputFormat")
        Me.txtMonth2_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth2_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth2_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth2_gf3.Text = Nothing
        Me.txtMonth2_gf3.Top = 0.12!
        Me.txtMonth2_gf3.Width = 0.4375!
        '
        'txtMonth3_gf3
        '
        Me.txtMonth3_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3_gf3.DataField = "Month3"
        Me.txtMonth3_gf3.Height = 0.125!
        Me.txtMonth3_gf3.Left = 8.988001!
        Me.txtMonth3_gf3.Name = "txtMonth3_gf3"
        Me.txtMonth3_gf3.OutputFormat = resources.GetString("txtMonth3_gf3.OutputFormat")
        Me.txtMonth3_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth3_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth3_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth3_gf3.Text = Nothing
        Me.txtMonth3_gf3.Top = 0.12!
        Me.txtMonth3_gf3.Width = 0.4375!
        '
        'txtMonth4_gf3
        '
        Me.txtMonth4_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4_gf3.DataField = "Month4"
        Me.txtMonth4_gf3.Height = 0.125!
        Me.txtMonth4_gf3.Left = 9.425501!
        Me.txtMonth4_gf3.Name = "txtMonth4_gf3"
        Me.txtMonth4_gf3.OutputFormat = resources.GetString("txtMonth4_gf3.OutputFormat")
        Me.txtMonth4_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth4_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth4_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth4_gf3.Text = Nothing
        Me.txtMonth4_gf3.Top = 0.12!
        Me.txtMonth4_gf3.Width = 0.4375!
        '
        'txtMonth5_gf3
        '
        Me.txtMonth5_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5_gf3.DataField = "Month5"
        Me.txtMonth5_gf3.Height = 0.125!
        Me.txtMonth5_gf3.Left = 9.863001!
        Me.txtMonth5_gf3.Name = "txtMonth5_gf3"
        Me.txtMonth5_gf3.OutputFormat = resources.GetString("txtMonth5_gf3.OutputFormat")
        Me.txtMonth5_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth5_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth5_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth5_gf3.Text = Nothing
        Me.txtMonth5_gf3.Top = 0.12!
        Me.txtMonth5_gf3.Width = 0.4375!
        '
        'txtMonth6_gf3
        '
        Me.txtMonth6_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6_gf3.DataField = "Month6"
        Me.txtMonth6_gf3.Height = 0.125!
        Me.txtMonth6_gf3.Left = 10.3005!
        Me.txtMonth6_gf3.Name = "txtMonth6_gf3"
        Me.txtMonth6_gf3.OutputFormat = resources.GetString("txtMonth6_gf3.OutputFormat")
        Me.txtMonth6_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth6_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth6_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth6_gf3.Text = Nothing
        Me.txtMonth6_gf3.Top = 0.12!
        Me.txtMonth6_gf3.Width = 0.4375!
        '
        'txtMonth7_gf3
        '
        Me.txtMonth7_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7_gf3.DataField = "Month7"
        Me.txtMonth7_gf3.Height = 0.125!
        Me.txtMonth7_gf3.Left = 10.738!
        Me.txtMonth7_gf3.Name = "txtMonth7_gf3"
        Me.txtMonth7_gf3.OutputFormat = resources.GetString("txtMonth7_gf3.OutputFormat")
        Me.txtMonth7_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth7_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth7_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth7_gf3.Text = Nothing
        Me.txtMonth7_gf3.Top = 0.12!
        Me.txtMonth7_gf3.Width = 0.4375!
        '
        'txtMonth8_gf3
        '
        Me.txtMonth8_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8_gf3.DataField = "Month8"
        Me.txtMonth8_gf3.Height = 0.125!
        Me.txtMonth8_gf3.Left = 11.1755!
        Me.txtMonth8_gf3.Name = "txtMonth8_gf3"
        Me.txtMonth8_gf3.OutputFormat = resources.GetString("txtMonth8_gf3.OutputFormat")
        Me.txtMonth8_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth8_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth8_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth8_gf3.Text = Nothing
        Me.txtMonth8_gf3.Top = 0.12!
        Me.txtMonth8_gf3.Width = 0.4375!
        '
        'txtMonth9_gf3
        '
        Me.txtMonth9_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9_gf3.DataField = "Month9"
        Me.txtMonth9_gf3.Height = 0.125!
        Me.txtMonth9_gf3.Left = 11.613!
        Me.txtMonth9_gf3.Name = "txtMonth9_gf3"
        Me.txtMonth9_gf3.OutputFormat = resources.GetString("txtMonth9_gf3.OutputFormat")
        Me.txtMonth9_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth9_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth9_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth9_gf3.Text = Nothing
        Me.txtMonth9_gf3.Top = 0.12!
        Me.txtMonth9_gf3.Width = 0.4375!
        '
        'txtMonth10_gf3
        '
        Me.txtMonth10_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10_gf3.DataField = "Month10"
        Me.txtMonth10_gf3.Height = 0.125!
        Me.txtMonth10_gf3.Left = 12.0505!
        Me.txtMonth10_gf3.Name = "txtMonth10_gf3"
        Me.txtMonth10_gf3.OutputFormat = resources.GetString("txtMonth10_gf3.OutputFormat")
        Me.txtMonth10_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth10_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth10_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth10_gf3.Text = Nothing
        Me.txtMonth10_gf3.Top = 0.12!
        Me.txtMonth10_gf3.Width = 0.4375!
        '
        'txtMonth11_gf3
        '
        Me.txtMonth11_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11_gf3.DataField = "Month11"
        Me.txtMonth11_gf3.Height = 0.125!
        Me.txtMonth11_gf3.Left = 12.488!
        Me.txtMonth11_gf3.Name = "txtMonth11_gf3"
        Me.txtMonth11_gf3.OutputFormat = resources.GetString("txtMonth11_gf3.OutputFormat")
        Me.txtMonth11_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth11_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth11_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth11_gf3.Text = Nothing
        Me.txtMonth11_gf3.Top = 0.12!
        Me.txtMonth11_gf3.Width = 0.4375!
        '
        'txtMonth12_gf3
        '
        Me.txtMonth12_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12_gf3.DataField = "Month12"
        Me.txtMonth12_gf3.Height = 0.125!
        Me.txtMonth12_gf3.Left = 12.9255!
        Me.txtMonth12_gf3.Name = "txtMonth12_gf3"
        Me.txtMonth12_gf3.OutputFormat = resources.GetString("txtMonth12_gf3.OutputFormat")
        Me.txtMonth12_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12_gf3.SummaryGroup = "GroupHeader3"
        Me.txtMonth12_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtMonth12_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth12_gf3.Text = Nothing
        Me.txtMonth12_gf3.Top = 0.12!
        Me.txtMonth12_gf3.Width = 0.4375!
        '
        'txtTotalHours_gf3
        '
        Me.txtTotalHours_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalHours_gf3.CanShrink = True
        Me.txtTotalHours_gf3.DataField = "ProjectTotal"
        Me.txtTotalHours_gf3.Height = 0.125!
        Me.txtTotalHours_gf3.Left = 13.363!
        Me.txtTotalHours_gf3.Name = "txtTotalHours_gf3"
        Me.txtTotalHours_gf3.OutputFormat = resources.GetString("txtTotalHours_gf3.OutputFormat")
        Me.txtTotalHours_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalHours_gf3.SummaryGroup = "GroupHeader3"
        Me.txtTotalHours_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalHours_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalHours_gf3.Text = Nothing
        Me.txtTotalHours_gf3.Top = 0.12!
        Me.txtTotalHours_gf3.Width = 0.625!
        '
        'txtOOP_gf3
        '
        Me.txtOOP_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtOOP_gf3.DataField = "OOP"
        Me.txtOOP_gf3.Height = 0.125!
        Me.txtOOP_gf3.Left = 14.613!
        Me.txtOOP_gf3.Name = "txtOOP_gf3"
        Me.txtOOP_gf3.OutputFormat = resources.GetString("txtOOP_gf3.OutputFormat")
        Me.txtOOP_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtOOP_gf3.SummaryGroup = "GroupHeader3"
        Me.txtOOP_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtOOP_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtOOP_gf3.Text = Nothing
        Me.txtOOP_gf3.Top = 0.12!
        Me.txtOOP_gf3.Width = 0.625!
        '
        'txtPieces_gf3
        '
        Me.txtPieces_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPieces_gf3.DataField = "Pieces"
        Me.txtPieces_gf3.Height = 0.125!
        Me.txtPieces_gf3.Left = 7.54!
        Me.txtPieces_gf3.Name = "txtPieces_gf3"
        Me.txtPieces_gf3.OutputFormat = resources.GetString("txtPieces_gf3.OutputFormat")
        Me.txtPieces_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPieces_gf3.SummaryGroup = "GroupHeader3"
        Me.txtPieces_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtPieces_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtPieces_gf3.Text = Nothing
        Me.txtPieces_gf3.Top = 0.12!
        Me.txtPieces_gf3.Width = 0.5625!
        '
        'txtGF3Label
        '
        Me.txtGF3Label.DataField = "ProductName"
        Me.txtGF3Label.Height = 0.125!
        Me.txtGF3Label.Left = 0.14!
        Me.txtGF3Label.Name = "txtGF3Label"
        Me.txtGF3Label.OutputFormat = resources.GetString("txtGF3Label.OutputFormat")
        Me.txtGF3Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGF3Label.Text = Nothing
        Me.txtGF3Label.Top = 0.12!
        Me.txtGF3Label.Width = 7.411001!
        '
        'txtTimeCost_gf3
        '
        Me.txtTimeCost_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTimeCost_gf3.DataField = "LaborGross"
        Me.txtTimeCost_gf3.Height = 0.125!
        Me.txtTimeCost_gf3.Left = 13.988!
        Me.txtTimeCost_gf3.Name = "txtTimeCost_gf3"
        Me.txtTimeCost_gf3.OutputFormat = resources.GetString("txtTimeCost_gf3.OutputFormat")
        Me.txtTimeCost_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTimeCost_gf3.SummaryGroup = "GroupHeader3"
        Me.txtTimeCost_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTimeCost_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTimeCost_gf3.Text = Nothing
        Me.txtTimeCost_gf3.Top = 0.12!
        Me.txtTimeCost_gf3.Width = 0.625!
        '
        'txtTotalEst_gf3
        '
        Me.txtTotalEst_gf3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalEst_gf3.DataField = "TotalEstimate"
        Me.txtTotalEst_gf3.Height = 0.125!
        Me.txtTotalEst_gf3.Left = 15.238!
        Me.txtTotalEst_gf3.Name = "txtTotalEst_gf3"
        Me.txtTotalEst_gf3.OutputFormat = resources.GetString("txtTotalEst_gf3.OutputFormat")
        Me.txtTotalEst_gf3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalEst_gf3.SummaryGroup = "GroupHeader3"
        Me.txtTotalEst_gf3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalEst_gf3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalEst_gf3.Text = Nothing
        Me.txtTotalEst_gf3.Top = 0.12!
        Me.txtTotalEst_gf3.Width = 0.625!
        '
        'rptPNMonthlyHours
        '
        Me.MasterReport = False
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 14.0!
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.Legal
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 18.3125!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
                    "old; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: " &
                    "bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
                    "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOOP_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHours_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPieces_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeCost_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalEst_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientDivisionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOOP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPieces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalEst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHours_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOOP_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPieces_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeCost_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalEst_gf1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH3Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHours_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOOP_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPieces_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeCost_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalEst_gf3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
