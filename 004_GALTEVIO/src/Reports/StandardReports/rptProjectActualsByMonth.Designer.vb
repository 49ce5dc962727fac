Namespace Reports.StandardReports
Partial Public Class rptProjectActualsByMonth
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectActualsByMonth))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBudget = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBudget_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemaining_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilled_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.txtBudgetGdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12GdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingGdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledGdTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblGdTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetGdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12GdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingGdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledGdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblGdTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetGdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12GdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingGdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledGdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblGdTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblBudget = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth9 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth10 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth11 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth12 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblRemaining = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtGroupTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtBudgetTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12Total_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledTotal_2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTotal2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth1Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth2Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth3Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth4Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth5Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth6Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth7Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth8Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth9Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth10Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth11Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMonth12Total_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBilledTotal_3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTotal3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudget_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetGdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12GdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingGdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledGdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGdTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetGdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12GdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingGdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledGdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGdTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetGdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12GdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingGdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledGdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGdTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12Total_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledTotal_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12Total_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledTotal_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProject, Me.txtBudget, Me.txtMonth1, Me.txtMonth2, Me.txtMonth3, Me.txtMonth4, Me.txtMonth5, Me.txtMonth6, Me.txtMonth7, Me.txtMonth8, Me.txtMonth9, Me.txtMonth10, Me.txtMonth11, Me.txtMonth12, Me.txtRemaining, Me.txtBilled, Me.txtBudget_2, Me.txtMonth1_2, Me.txtMonth2_2, Me.txtMonth3_2, Me.txtMonth4_2, Me.txtMonth5_2, Me.txtMonth6_2, Me.txtMonth7_2, Me.txtMonth8_2, Me.txtMonth9_2, Me.txtMonth10_2, Me.txtMonth11_2, Me.txtMonth12_2, Me.txtRemaining_2, Me.txtBilled_2, Me.Line1})
        Me.Detail.Height = 0.3013889!
        Me.Detail.Name = "Detail"
        '
        'txtProject
        '
        Me.txtProject.DataField = "ProjectTitle"
        Me.txtProject.Height = 0.125!
        Me.txtProject.Left = 0.022!
        Me.txtProject.Name = "txtProject"
        Me.txtProject.OutputFormat = resources.GetString("txtProject.OutputFormat")
        Me.txtProject.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProject.Tag = "detail"
        Me.txtProject.Text = "Project"
        Me.txtProject.Top = 0.0!
        Me.txtProject.Width = 1.799!
        '
        'txtBudget
        '
        Me.txtBudget.DataField = "Budget"
        Me.txtBudget.Height = 0.125!
        Me.txtBudget.Left = 1.874!
        Me.txtBudget.Name = "txtBudget"
        Me.txtBudget.OutputFormat = resources.GetString("txtBudget.OutputFormat")
        Me.txtBudget.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBudget.Tag = "detail"
        Me.txtBudget.Text = Nothing
        Me.txtBudget.Top = 0.0!
        Me.txtBudget.Width = 0.75!
        '
        'txtMonth1
        '
        Me.txtMonth1.DataField = "Month1"
        Me.txtMonth1.Height = 0.125!
        Me.txtMonth1.Left = 2.624!
        Me.txtMonth1.Name = "txtMonth1"
        Me.txtMonth1.OutputFormat = resources.GetString("txtMonth1.OutputFormat")
        Me.txtMonth1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1.Tag = "detail"
        Me.txtMonth1.Text = Nothing
        Me.txtMonth1.Top = 0.0!
        Me.txtMonth1.Width = 0.62!
        '
        'txtMonth2
        '
        Me.txtMonth2.DataField = "Month2"
        Me.txtMonth2.Height = 0.125!
        Me.txtMonth2.Left = 3.244!
        Me.txtMonth2.Name = "txtMonth2"
        Me.txtMonth2.OutputFormat = resources.GetString("txtMonth2.OutputFormat")
        Me.txtMonth2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2.Tag = "detail"
        Me.txtMonth2.Text = Nothing
        Me.txtMonth2.Top = 0.0!
        Me.txtMonth2.Width = 0.62!
        '
        'txtMonth3
        '
        Me.txtMonth3.DataField = "Month3"
        Me.txtMonth3.Height = 0.125!
        Me.txtMonth3.Left = 3.864!
        Me.txtMonth3.Name = "txtMonth3"
        Me.txtMonth3.OutputFormat = resources.GetString("txtMonth3.OutputFormat")
        Me.txtMonth3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3.Tag = "detail"
        Me.txtMonth3.Text = Nothing
        Me.txtMonth3.Top = 0.0!
        Me.txtMonth3.Width = 0.62!
        '
        'txtMonth4
        '
        Me.txtMonth4.DataField = "Month4"
        Me.txtMonth4.Height = 0.125!
        Me.txtMonth4.Left = 4.484!
        Me.txtMonth4.Name = "txtMonth4"
        Me.txtMonth4.OutputFormat = resources.GetString("txtMonth4.OutputFormat")
        Me.txtMonth4.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4.Tag = "detail"
        Me.txtMonth4.Text = Nothing
        Me.txtMonth4.Top = 0.0!
        Me.txtMonth4.Width = 0.62!
        '
        'txtMonth5
        '
        Me.txtMonth5.DataField = "Month5"
        Me.txtMonth5.Height = 0.125!
        Me.txtMonth5.Left = 5.104!
        Me.txtMonth5.Name = "txtMonth5"
        Me.txtMonth5.OutputFormat = resources.GetString("txtMonth5.OutputFormat")
        Me.txtMonth5.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5.Tag = "detail"
        Me.txtMonth5.Text = Nothing
        Me.txtMonth5.Top = 0.0!
        Me.txtMonth5.Width = 0.62!
        '
        'txtMonth6
        '
        Me.txtMonth6.DataField = "Month6"
        Me.txtMonth6.Height = 0.125!
        Me.txtMonth6.Left = 5.724!
        Me.txtMonth6.Name = "txtMonth6"
        Me.txtMonth6.OutputFormat = resources.GetString("txtMonth6.OutputFormat")
        Me.txtMonth6.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6.Tag = "detail"
        Me.txtMonth6.Text = Nothing
        Me.txtMonth6.Top = 0.0!
        Me.txtMonth6.Width = 0.62!
        '
        'txtMonth7
        '
        Me.txtMonth7.DataField = "Month7"
        Me.txtMonth7.Height = 0.125!
        Me.txtMonth7.Left = 6.344!
        Me.txtMonth7.Name = "txtMonth7"
        Me.txtMonth7.OutputFormat = resources.GetString("txtMonth7.OutputFormat")
        Me.txtMonth7.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7.Tag = "detail"
        Me.txtMonth7.Text = Nothing
        Me.txtMonth7.Top = 0.0!
        Me.txtMonth7.Width = 0.62!
        '
        'txtMonth8
        '
        Me.txtMonth8.DataField = "Month8"
        Me.txtMonth8.Height = 0.125!
        Me.txtMonth8.Left = 6.964!
        Me.txtMonth8.Name = "txtMonth8"
        Me.txtMonth8.OutputFormat = resources.GetString("txtMonth8.OutputFormat")
        Me.txtMonth8.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8.Tag = "detail"
        Me.txtMonth8.Text = Nothing
        Me.txtMonth8.Top = 0.0!
        Me.txtMonth8.Width = 0.62!
        '
        'txtMonth9
        '
        Me.txtMonth9.DataField = "Month9"
        Me.txtMonth9.Height = 0.125!
        Me.txtMonth9.Left = 7.584001!
        Me.txtMonth9.Name = "txtMonth9"
        Me.txtMonth9.OutputFormat = resources.GetString("txtMonth9.OutputFormat")
        Me.txtMonth9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9.Tag = "detail"
        Me.txtMonth9.Text = Nothing
        Me.txtMonth9.Top = 0.0!
        Me.txtMonth9.Width = 0.62!
        '
        'txtMonth10
        '
        Me.txtMonth10.DataField = "Month10"
        Me.txtMonth10.Height = 0.125!
        Me.txtMonth10.Left = 8.204!
        Me.txtMonth10.Name = "txtMonth10"
        Me.txtMonth10.OutputFormat = resources.GetString("txtMonth10.OutputFormat")
        Me.txtMonth10.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10.Tag = "detail"
        Me.txtMonth10.Text = Nothing
        Me.txtMonth10.Top = 0.0!
        Me.txtMonth10.Width = 0.62!
        '
        'txtMonth11
        '
        Me.txtMonth11.DataField = "Month11"
        Me.txtMonth11.Height = 0.125!
        Me.txtMonth11.Left = 8.824!
        Me.txtMonth11.Name = "txtMonth11"
        Me.txtMonth11.OutputFormat = resources.GetString("txtMonth11.OutputFormat")
        Me.txtMonth11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11.Tag = "detail"
        Me.txtMonth11.Text = Nothing
        Me.txtMonth11.Top = 0.0!
        Me.txtMonth11.Width = 0.62!
        '
        'txtMonth12
        '
        Me.txtMonth12.DataField = "Month12"
        Me.txtMonth12.Height = 0.125!
        Me.txtMonth12.Left = 9.444!
        Me.txtMonth12.Name = "txtMonth12"
        Me.txtMonth12.OutputFormat = resources.GetString("txtMonth12.OutputFormat")
        Me.txtMonth12.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12.Tag = "detail"
        Me.txtMonth12.Text = Nothing
        Me.txtMonth12.Top = 0.0!
        Me.txtMonth12.Width = 0.62!
        '
        'txtRemaining
        '
        Me.txtRemaining.DataField = "Remaining"
        Me.txtRemaining.Height = 0.125!
        Me.txtRemaining.Left = 10.064!
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.OutputFormat = resources.GetString("txtRemaining.OutputFormat")
        Me.txtRemaining.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtRemaining.Tag = "detail"
        Me.txtRemaining.Text = Nothing
        Me.txtRemaining.Top = 0.0!
        Me.txtRemaining.Width = 0.749!
        '
        'txtBilled
        '
        Me.txtBilled.DataField = "Billed"
        Me.txtBilled.Height = 0.125!
        Me.txtBilled.Left = 10.813!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBilled.Tag = "detail"
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0.0!
        Me.txtBilled.Width = 0.624!
        '
        'txtBudget_2
        '
        Me.txtBudget_2.CanShrink = True
        Me.txtBudget_2.DataField = "Budget_2"
        Me.txtBudget_2.Height = 0.125!
        Me.txtBudget_2.Left = 1.874!
        Me.txtBudget_2.Name = "txtBudget_2"
        Me.txtBudget_2.OutputFormat = resources.GetString("txtBudget_2.OutputFormat")
        Me.txtBudget_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBudget_2.Tag = "detail"
        Me.txtBudget_2.Text = Nothing
        Me.txtBudget_2.Top = 0.146!
        Me.txtBudget_2.Visible = False
        Me.txtBudget_2.Width = 0.75!
        '
        'txtMonth1_2
        '
        Me.txtMonth1_2.CanShrink = True
        Me.txtMonth1_2.DataField = "Month1_2"
        Me.txtMonth1_2.Height = 0.125!
        Me.txtMonth1_2.Left = 2.624!
        Me.txtMonth1_2.Name = "txtMonth1_2"
        Me.txtMonth1_2.OutputFormat = resources.GetString("txtMonth1_2.OutputFormat")
        Me.txtMonth1_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1_2.Tag = "detail"
        Me.txtMonth1_2.Text = Nothing
        Me.txtMonth1_2.Top = 0.146!
        Me.txtMonth1_2.Visible = False
        Me.txtMonth1_2.Width = 0.62!
        '
        'txtMonth2_2
        '
        Me.txtMonth2_2.CanShrink = True
        Me.txtMonth2_2.DataField = "Month2_2"
        Me.txtMonth2_2.Height = 0.125!
        Me.txtMonth2_2.Left = 3.244!
        Me.txtMonth2_2.Name = "txtMonth2_2"
        Me.txtMonth2_2.OutputFormat = resources.GetString("txtMonth2_2.OutputFormat")
        Me.txtMonth2_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2_2.Tag = "detail"
        Me.txtMonth2_2.Text = Nothing
        Me.txtMonth2_2.Top = 0.146!
        Me.txtMonth2_2.Visible = False
        Me.txtMonth2_2.Width = 0.62!
        '
        'txtMonth3_2
        '
        Me.txtMonth3_2.CanShrink = True
        Me.txtMonth3_2.DataField = "Month3_2"
        Me.txtMonth3_2.Height = 0.125!
        Me.txtMonth3_2.Left = 3.864!
        Me.txtMonth3_2.Name = "txtMonth3_2"
        Me.txtMonth3_2.OutputFormat = resources.GetString("txtMonth3_2.OutputFormat")
        Me.txtMonth3_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3_2.Tag = "detail"
        Me.txtMonth3_2.Text = Nothing
        Me.txtMonth3_2.Top = 0.146!
        Me.txtMonth3_2.Visible = False
        Me.txtMonth3_2.Width = 0.6200001!
        '
        'txtMonth4_2
        '
        Me.txtMonth4_2.CanShrink = True
        Me.txtMonth4_2.DataField = "Month4_2"
        Me.txtMonth4_2.Height = 0.125!
        Me.txtMonth4_2.Left = 4.484!
        Me.txtMonth4_2.Name = "txtMonth4_2"
        Me.txtMonth4_2.OutputFormat = resources.GetString("txtMonth4_2.OutputFormat")
        Me.txtMonth4_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4_2.Tag = "detail"
        Me.txtMonth4_2.Text = Nothing
        Me.txtMonth4_2.Top = 0.146!
        Me.txtMonth4_2.Visible = False
        Me.txtMonth4_2.Width = 0.62!
        '
        'txtMonth5_2
        '
        Me.txtMonth5_2.CanShrink = True
        Me.txtMonth5_2.DataField = "Month5_2"
        Me.txtMonth5_2.Height = 0.125!
        Me.txtMonth5_2.Left = 5.104!
        Me.txtMonth5_2.Name = "txtMonth5_2"
        Me.txtMonth5_2.OutputFormat = resources.GetString("txtMonth5_2.OutputFormat")
        Me.txtMonth5_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5_2.Tag = "detail"
        Me.txtMonth5_2.Text = Nothing
        Me.txtMonth5_2.Top = 0.146!
        Me.txtMonth5_2.Visible = False
        Me.txtMonth5_2.Width = 0.62!
        '
        'txtMonth6_2
        '
        Me.txtMonth6_2.CanShrink = True
        Me.txtMonth6_2.DataField = "Month6_2"
        Me.txtMonth6_2.Height = 0.125!
        Me.txtMonth6_2.Left = 5.724!
        Me.txtMonth6_2.Name = "txtMonth6_2"
        Me.txtMonth6_2.OutputFormat = resources.GetString("txtMonth6_2.OutputFormat")
        Me.txtMonth6_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6_2.Tag = "detail"
        Me.txtMonth6_2.Text = Nothing
        Me.txtMonth6_2.Top = 0.146!
        Me.txtMonth6_2.Visible = False
        Me.txtMonth6_2.Width = 0.62!
        '
        'txtMonth7_2
        '
        Me.txtMonth7_2.CanShrink = True
        Me.txtMonth7_2.DataField = "Month7_2"
        Me.txtMonth7_2.Height = 0.125!
        Me.txtMonth7_2.Left = 6.344!
        Me.txtMonth7_2.Name = "txtMonth7_2"
        Me.txtMonth7_2.OutputFormat = resources.GetString("txtMonth7_2.OutputFormat")
        Me.txtMonth7_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7_2.Tag = "detail"
        Me.txtMonth7_2.Text = Nothing
        Me.txtMonth7_2.Top = 0.146!
        Me.txtMonth7_2.Visible = False
        Me.txtMonth7_2.Width = 0.62!
        '
        'txtMonth8_2
        '
        Me.txtMonth8_2.CanShrink = True
        Me.txtMonth8_2.DataField = "Month8_2"
        Me.txtMonth8_2.Height = 0.125!
        Me.txtMonth8_2.Left = 6.964!
        Me.txtMonth8_2.Name = "txtMonth8_2"
        Me.txtMonth8_2.OutputFormat = resources.GetString("txtMonth8_2.OutputFormat")
        Me.txtMonth8_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8_2.Tag = "detail"
        Me.txtMonth8_2.Text = Nothing
        Me.txtMonth8_2.Top = 0.146!
        Me.txtMonth8_2.Visible = False
        Me.txtMonth8_2.Width = 0.62!
        '
        'txtMonth9_2
        '
        Me.txtMonth9_2.CanShrink = True
        Me.txtMonth9_2.DataField = "Month9_2"
        Me.txtMonth9_2.Height = 0.125!
        Me.txtMonth9_2.Left = 7.584001!
        Me.txtMonth9_2.Name = "txtMonth9_2"
        Me.txtMonth9_2.OutputFormat = resources.GetString("txtMonth9_2.OutputFormat")
        Me.txtMonth9_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9_2.Tag = "detail"
        Me.txtMonth9_2.Text = Nothing
        Me.txtMonth9_2.Top = 0.146!
        Me.txtMonth9_2.Visible = False
        Me.txtMonth9_2.Width = 0.62!
        '
        'txtMonth10_2
        '
        Me.txtMonth10_2.CanShrink = True
        Me.txtMonth10_2.DataField = "Month10_2"
        Me.txtMonth10_2.Height = 0.125!
        Me.txtMonth10_2.Left = 8.204!
        Me.txtMonth10_2.Name = "txtMonth10_2"
        Me.txtMonth10_2.OutputFormat = resources.GetString("txtMonth10_2.OutputFormat")
        Me.txtMonth10_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10_2.Tag = "detail"
        Me.txtMonth10_2.Text = Nothing
        Me.txtMonth10_2.Top = 0.146!
        Me.txtMonth10_2.Visible = False
        Me.txtMonth10_2.Width = 0.62!
        '
        'txtMonth11_2
        '
        Me.txtMonth11_2.CanShrink = True
        Me.txtMonth11_2.DataField = "Month11_2"
        Me.txtMonth11_2.Height = 0.125!
        Me.txtMonth11_2.Left = 8.824!
        Me.txtMonth11_2.Name = "txtMonth11_2"
        Me.txtMonth11_2.OutputFormat = resources.GetString("txtMonth11_2.OutputFormat")
        Me.txtMonth11_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11_2.Tag = "detail"
        Me.txtMonth11_2.Text = Nothing
        Me.txtMonth11_2.Top = 0.146!
        Me.txtMonth11_2.Visible = False
        Me.txtMonth11_2.Width = 0.62!
        '
        'txtMonth12_2
        '
        Me.txtMonth12_2.CanShrink = True
        Me.txtMonth12_2.DataField = "Month12_2"
        Me.txtMonth12_2.Height = 0.125!
        Me.txtMonth12_2.Left = 9.444!
        Me.txtMonth12_2.Name = "txtMonth12_2"
        Me.txtMonth12_2.OutputFormat = resources.GetString("txtMonth12_2.OutputFormat")
        Me.txtMonth12_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12_2.Tag = "detail"
        Me.txtMonth12_2.Text = Nothing
        Me.txtMonth12_2.Top = 0.146!
        Me.txtMonth12_2.Visible = False
        Me.txtMonth12_2.Width = 0.62!
        '
        'txtRemaining_2
        '
        Me.txtRemaining_2.CanShrink = True
        Me.txtRemaining_2.DataField = "Remaining_2"
        Me.txtRemaining_2.Height = 0.125!
        Me.txtRemaining_2.Left = 10.064!
        Me.txtRemaining_2.Name = "txtRemaining_2"
        Me.txtRemaining_2.OutputFormat = resources.GetString("txtRemaining_2.OutputFormat")
        Me.txtRemaining_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtRemaining_2.Tag = "detail"
        Me.txtRemaining_2.Text = Nothing
        Me.txtRemaining_2.Top = 0.146!
        Me.txtRemaining_2.Visible = False
        Me.txtRemaining_2.Width = 0.749!
        '
        'txtBilled_2
        '
        Me.txtBilled_2.CanShrink = True
        Me.txtBilled_2.DataField = "Billed_2"
        Me.txtBilled_2.Height = 0.125!
        Me.txtBilled_2.Left = 10.813!
        Me.txtBilled_2.Name = "txtBilled_2"
        Me.txtBilled_2.OutputFormat = resources.GetString("txtBilled_2.OutputFormat")
        Me.txtBilled_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBilled_2.Tag = "detail"
        Me.txtBilled_2.Text = Nothing
        Me.txtBilled_2.Top = 0.146!
        Me.txtBilled_2.Visible = False
        Me.txtBilled_2.Width = 0.624!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 1.885!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.322!
        Me.Line1.Visible = False
        Me.Line1.Width = 7.90625!
        Me.Line1.X1 = 1.885!
        Me.Line1.X2 = 9.79125!
        Me.Line1.Y1 = 0.322!
        Me.Line1.Y2 = 0.322!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.25!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.CanShrink = True
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBudgetGdTotal, Me.txtMonth1GdTotal, Me.txtMonth2GdTotal, Me.txtMonth3GdTotal, Me.txtMonth4GdTotal, Me.txtMonth5GdTotal, Me.txtMonth6GdTotal, Me.txtMonth7GdTotal, Me.txtMonth8GdTotal, Me.txtMonth9GdTotal, Me.txtMonth10GdTotal, Me.txtMonth11GdTotal, Me.txtMonth12GdTotal, Me.txtRemainingGdTotal, Me.txtBilledGdTotal, Me.lblGdTotal, Me.txtBudgetGdTotal_2, Me.txtMonth1GdTotal_2, Me.txtMonth2GdTotal_2, Me.txtMonth3GdTotal_2, Me.txtMonth4GdTotal_2, Me.txtMonth5GdTotal_2, Me.txtMonth6GdTotal_2, Me.txtMonth7GdTotal_2, Me.txtMonth8GdTotal_2, Me.txtMonth9GdTotal_2, Me.txtMonth10GdTotal_2, Me.txtMonth11GdTotal_2, Me.txtMonth12GdTotal_2, Me.txtRemainingGdTotal_2, Me.txtBilledGdTotal_2, Me.lblGdTotal_2, Me.txtBudgetGdTotal_3, Me.txtMonth1GdTotal_3, Me.txtMonth2GdTotal_3, Me.txtMonth3GdTotal_3, Me.txtMonth4GdTotal_3, Me.txtMonth5GdTotal_3, Me.txtMonth6GdTotal_3, Me.txtMonth7GdTotal_3, Me.txtMonth8GdTotal_3, Me.txtMonth9GdTotal_3, Me.txtMonth10GdTotal_3, Me.txtMonth11GdTotal_3, Me.txtMonth12GdTotal_3, Me.txtRemainingGdTotal_3, Me.txtBilledGdTotal_3, Me.lblGdTotal_3})
        Me.ReportFooter.Height = 1.270833!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtBudgetGdTotal
        '
        Me.txtBudgetGdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetGdTotal.DataField = "Budget"
        Me.txtBudgetGdTotal.Height = 0.3!
        Me.txtBudgetGdTotal.Left = 1.874!
        Me.txtBudgetGdTotal.Name = "txtBudgetGdTotal"
        Me.txtBudgetGdTotal.OutputFormat = resources.GetString("txtBudgetGdTotal.OutputFormat")
        Me.txtBudgetGdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBudgetGdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBudgetGdTotal.Text = Nothing
        Me.txtBudgetGdTotal.Top = 0.17!
        Me.txtBudgetGdTotal.Width = 0.75!
        '
        'txtMonth1GdTotal
        '
        Me.txtMonth1GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1GdTotal.DataField = "Month1"
        Me.txtMonth1GdTotal.Height = 0.3!
        Me.txtMonth1GdTotal.Left = 2.624!
        Me.txtMonth1GdTotal.Name = "txtMonth1GdTotal"
        Me.txtMonth1GdTotal.OutputFormat = resources.GetString("txtMonth1GdTotal.OutputFormat")
        Me.txtMonth1GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth1GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth1GdTotal.Text = Nothing
        Me.txtMonth1GdTotal.Top = 0.17!
        Me.txtMonth1GdTotal.Width = 0.62!
        '
        'txtMonth2GdTotal
        '
        Me.txtMonth2GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2GdTotal.DataField = "Month2"
        Me.txtMonth2GdTotal.Height = 0.3!
        Me.txtMonth2GdTotal.Left = 3.244!
        Me.txtMonth2GdTotal.Name = "txtMonth2GdTotal"
        Me.txtMonth2GdTotal.OutputFormat = resources.GetString("txtMonth2GdTotal.OutputFormat")
        Me.txtMonth2GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth2GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth2GdTotal.Text = Nothing
        Me.txtMonth2GdTotal.Top = 0.17!
        Me.txtMonth2GdTotal.Width = 0.62!
        '
        'txtMonth3GdTotal
        '
        Me.txtMonth3GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3GdTotal.DataField = "Month3"
        Me.txtMonth3GdTotal.Height = 0.3!
        Me.txtMonth3GdTotal.Left = 3.864!
        Me.txtMonth3GdTotal.Name = "txtMonth3GdTotal"
        Me.txtMonth3GdTotal.OutputFormat = resources.GetString("txtMonth3GdTotal.OutputFormat")
        Me.txtMonth3GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth3GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth3GdTotal.Text = Nothing
        Me.txtMonth3GdTotal.Top = 0.17!
        Me.txtMonth3GdTotal.Width = 0.62!
        '
        'txtMonth4GdTotal
        '
        Me.txtMonth4GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4GdTotal.DataField = "Month4"
        Me.txtMonth4GdTotal.Height = 0.3!
        Me.txtMonth4GdTotal.Left = 4.484!
        Me.txtMonth4GdTotal.Name = "txtMonth4GdTotal"
        Me.txtMonth4GdTotal.OutputFormat = resources.GetString("txtMonth4GdTotal.OutputFormat")
        Me.txtMonth4GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth4GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth4GdTotal.Text = Nothing
        Me.txtMonth4GdTotal.Top = 0.17!
        Me.txtMonth4GdTotal.Width = 0.62!
        '
        'txtMonth5GdTotal
        '
        Me.txtMonth5GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5GdTotal.DataField = "Month5"
        Me.txtMonth5GdTotal.Height = 0.3!
        Me.txtMonth5GdTotal.Left = 5.104!
        Me.txtMonth5GdTotal.Name = "txtMonth5GdTotal"
        Me.txtMonth5GdTotal.OutputFormat = resources.GetString("txtMonth5GdTotal.OutputFormat")
        Me.txtMonth5GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth5GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth5GdTotal.Text = Nothing
        Me.txtMonth5GdTotal.Top = 0.17!
        Me.txtMonth5GdTotal.Width = 0.62!
        '
        'txtMonth6GdTotal
        '
        Me.txtMonth6GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6GdTotal.DataField = "Month6"
        Me.txtMonth6GdTotal.Height = 0.3!
        Me.txtMonth6GdTotal.Left = 5.724!
        Me.txtMonth6GdTotal.Name = "txtMonth6GdTotal"
        Me.txtMonth6GdTotal.OutputFormat = resources.GetString("txtMonth6GdTotal.OutputFormat")
        Me.txtMonth6GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth6GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth6GdTotal.Text = Nothing
        Me.txtMonth6GdTotal.Top = 0.17!
        Me.txtMonth6GdTotal.Width = 0.62!
        '
        'txtMonth7GdTotal
        '
        Me.txtMonth7GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7GdTotal.DataField = "Month7"
        Me.txtMonth7GdTotal.Height = 0.3!
        Me.txtMonth7GdTotal.Left = 6.344!
        Me.txtMonth7GdTotal.Name = "txtMonth7GdTotal"
        Me.txtMonth7GdTotal.OutputFormat = resources.GetString("txtMonth7GdTotal.OutputFormat")
        Me.txtMonth7GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth7GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth7GdTotal.Text = Nothing
        Me.txtMonth7GdTotal.Top = 0.17!
        Me.txtMonth7GdTotal.Width = 0.62!
        '
        'txtMonth8GdTotal
        '
        Me.txtMonth8GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8GdTotal.DataField = "Month8"
        Me.txtMonth8GdTotal.Height = 0.3!
        Me.txtMonth8GdTotal.Left = 6.964!
        Me.txtMonth8GdTotal.Name = "txtMonth8GdTotal"
        Me.txtMonth8GdTotal.OutputFormat = resources.GetString("txtMonth8GdTotal.OutputFormat")
        Me.txtMonth8GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth8GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth8GdTotal.Text = Nothing
        Me.txtMonth8GdTotal.Top = 0.17!
        Me.txtMonth8GdTotal.Width = 0.62!
        '
        'txtMonth9GdTotal
        '
        Me.txtMonth9GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9GdTotal.DataField = "Month9"
        Me.txtMonth9GdTotal.Height = 0.3!
        Me.txtMonth9GdTotal.Left = 7.584001!
        Me.txtMonth9GdTotal.Name = "txtMonth9GdTotal"
        Me.txtMonth9GdTotal.OutputFormat = resources.GetString("txtMonth9GdTotal.OutputFormat")
        Me.txtMonth9GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth9GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth9GdTotal.Text = Nothing
        Me.txtMonth9GdTotal.Top = 0.17!
        Me.txtMonth9GdTotal.Width = 0.62!
        '
        'txtMonth10GdTotal
        '
        Me.txtMonth10GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10GdTotal.DataField = "Month10"
        Me.txtMonth10GdTotal.Height = 0.3!
        Me.txtMonth10GdTotal.Left = 8.204!
        Me.txtMonth10GdTotal.Name = "txtMonth10GdTotal"
        Me.txtMonth10GdTotal.OutputFormat = resources.GetString("txtMonth10GdTotal.OutputFormat")
        Me.txtMonth10GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth10GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth10GdTotal.Text = Nothing
        Me.txtMonth10GdTotal.Top = 0.17!
        Me.txtMonth10GdTotal.Width = 0.62!
        '
        'txtMonth11GdTotal
        '
        Me.txtMonth11GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11GdTotal.DataField = "Month11"
        Me.txtMonth11GdTotal.Height = 0.3!
        Me.txtMonth11GdTotal.Left = 8.824!
        Me.txtMonth11GdTotal.Name = "txtMonth11GdTotal"
        Me.txtMonth11GdTotal.OutputFormat = resources.GetString("txtMonth11GdTotal.OutputFormat")
        Me.txtMonth11GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth11GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth11GdTotal.Text = Nothing
        Me.txtMonth11GdTotal.Top = 0.17!
        Me.txtMonth11GdTotal.Width = 0.62!
        '
        'txtMonth12GdTotal
        '
        Me.txtMonth12GdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12GdTotal.DataField = "Month12"
        Me.txtMonth12GdTotal.Height = 0.3!
        Me.txtMonth12GdTotal.Left = 9.444!
        Me.txtMonth12GdTotal.Name = "txtMonth12GdTotal"
        Me.txtMonth12GdTotal.OutputFormat = resources.GetString("txtMonth12GdTotal.OutputFormat")
        Me.txtMonth12GdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth12GdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth12GdTotal.Text = Nothing
        Me.txtMonth12GdTotal.Top = 0.17!
        Me.txtMonth12GdTotal.Width = 0.62!
        '
        'txtRemainingGdTotal
        '
        Me.txtRemainingGdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingGdTotal.DataField = "Remaining"
        Me.txtRemainingGdTotal.Height = 0.3!
        Me.txtRemainingGdTotal.Left = 10.064!
        Me.txtRemainingGdTotal.Name = "txtRemainingGdTotal"
        Me.txtRemainingGdTotal.OutputFormat = resources.GetString("txtRemainingGdTotal.OutputFormat")
        Me.txtRemainingGdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtRemainingGdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRemainingGdTotal.Text = Nothing
        Me.txtRemainingGdTotal.Top = 0.17!
        Me.txtRemainingGdTotal.Width = 0.749!
        '
        'txtBilledGdTotal
        '
        Me.txtBilledGdTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledGdTotal.DataField = "Billed"
        Me.txtBilledGdTotal.Height = 0.3!
        Me.txtBilledGdTotal.Left = 10.813!
        Me.txtBilledGdTotal.Name = "txtBilledGdTotal"
        Me.txtBilledGdTotal.OutputFormat = resources.GetString("txtBilledGdTotal.OutputFormat")
        Me.txtBilledGdTotal.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBilledGdTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBilledGdTotal.Text = Nothing
        Me.txtBilledGdTotal.Top = 0.17!
        Me.txtBilledGdTotal.Width = 0.624!
        '
        'lblGdTotal
        '
        Me.lblGdTotal.Height = 0.1583333!
        Me.lblGdTotal.HyperLink = Nothing
        Me.lblGdTotal.Left = 0.022!
        Me.lblGdTotal.Name = "lblGdTotal"
        Me.lblGdTotal.Style = "text-align: right"
        Me.lblGdTotal.Text = "Grand Total"
        Me.lblGdTotal.Top = 0.17!
        Me.lblGdTotal.Width = 1.799!
        '
        'txtBudgetGdTotal_2
        '
        Me.txtBudgetGdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetGdTotal_2.DataField = "Budget_2"
        Me.txtBudgetGdTotal_2.Height = 0.3!
        Me.txtBudgetGdTotal_2.Left = 1.885!
        Me.txtBudgetGdTotal_2.Name = "txtBudgetGdTotal_2"
        Me.txtBudgetGdTotal_2.OutputFormat = resources.GetString("txtBudgetGdTotal_2.OutputFormat")
        Me.txtBudgetGdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBudgetGdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBudgetGdTotal_2.Text = Nothing
        Me.txtBudgetGdTotal_2.Top = 0.48!
        Me.txtBudgetGdTotal_2.Visible = False
        Me.txtBudgetGdTotal_2.Width = 0.75!
        '
        'txtMonth1GdTotal_2
        '
        Me.txtMonth1GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1GdTotal_2.DataField = "Month1_2"
        Me.txtMonth1GdTotal_2.Height = 0.3!
        Me.txtMonth1GdTotal_2.Left = 2.624!
        Me.txtMonth1GdTotal_2.Name = "txtMonth1GdTotal_2"
        Me.txtMonth1GdTotal_2.OutputFormat = resources.GetString("txtMonth1GdTotal_2.OutputFormat")
        Me.txtMonth1GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth1GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth1GdTotal_2.Text = Nothing
        Me.txtMonth1GdTotal_2.Top = 0.48!
        Me.txtMonth1GdTotal_2.Visible = False
        Me.txtMonth1GdTotal_2.Width = 0.62!
        '
        'txtMonth2GdTotal_2
        '
        Me.txtMonth2GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2GdTotal_2.DataField = "Month2_2"
        Me.txtMonth2GdTotal_2.Height = 0.3!
        Me.txtMonth2GdTotal_2.Left = 3.244!
        Me.txtMonth2GdTotal_2.Name = "txtMonth2GdTotal_2"
        Me.txtMonth2GdTotal_2.OutputFormat = resources.GetString("txtMonth2GdTotal_2.OutputFormat")
        Me.txtMonth2GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth2GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth2GdTotal_2.Text = Nothing
        Me.txtMonth2GdTotal_2.Top = 0.48!
        Me.txtMonth2GdTotal_2.Visible = False
        Me.txtMonth2GdTotal_2.Width = 0.6200001!
        '
        'txtMonth3GdTotal_2
        '
        Me.txtMonth3GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3GdTotal_2.DataField = "Month3_2"
        Me.txtMonth3GdTotal_2.Height = 0.3!
        Me.txtMonth3GdTotal_2.Left = 3.864!
        Me.txtMonth3GdTotal_2.Name = "txtMonth3GdTotal_2"
        Me.txtMonth3GdTotal_2.OutputFormat = resources.GetString("txtMonth3GdTotal_2.OutputFormat")
        Me.txtMonth3GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth3GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth3GdTotal_2.Text = Nothing
        Me.txtMonth3GdTotal_2.Top = 0.48!
        Me.txtMonth3GdTotal_2.Visible = False
        Me.txtMonth3GdTotal_2.Width = 0.62!
        '
        'txtMonth4GdTotal_2
        '
        Me.txtMonth4GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4GdTotal_2.DataField = "Month4_2"
        Me.txtMonth4GdTotal_2.Height = 0.3!
        Me.txtMonth4GdTotal_2.Left = 4.484!
        Me.txtMonth4GdTotal_2.Name = "txtMonth4GdTotal_2"
        Me.txtMonth4GdTotal_2.OutputFormat = resources.GetString("txtMonth4GdTotal_2.OutputFormat")
        Me.txtMonth4GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth4GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth4GdTotal_2.Text = Nothing
        Me.txtMonth4GdTotal_2.Top = 0.48!
        Me.txtMonth4GdTotal_2.Visible = False
        Me.txtMonth4GdTotal_2.Width = 0.62!
        '
        'txtMonth5GdTotal_2
        '
        Me.txtMonth5GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5GdTotal_2.DataField = "Month5_2"
        Me.txtMonth5GdTotal_2.Height = 0.3!
        Me.txtMonth5GdTotal_2.Left = 5.104!
        Me.txtMonth5GdTotal_2.Name = "txtMonth5GdTotal_2"
        Me.txtMonth5GdTotal_2.OutputFormat = resources.GetString("txtMonth5GdTotal_2.OutputFormat")
        Me.txtMonth5GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth5GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth5GdTotal_2.Text = Nothing
        Me.txtMonth5GdTotal_2.Top = 0.48!
        Me.txtMonth5GdTotal_2.Visible = False
        Me.txtMonth5GdTotal_2.Width = 0.62!
        '
        'txtMonth6GdTotal_2
        '
        Me.txtMonth6GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6GdTotal_2.DataField = "Month6_2"
        Me.txtMonth6GdTotal_2.Height = 0.3!
        Me.txtMonth6GdTotal_2.Left = 5.724!
        Me.txtMonth6GdTotal_2.Name = "txtMonth6GdTotal_2"
        Me.txtMonth6GdTotal_2.OutputFormat = resources.GetString("txtMonth6GdTotal_2.OutputFormat")
        Me.txtMonth6GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth6GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth6GdTotal_2.Text = Nothing
        Me.txtMonth6GdTotal_2.Top = 0.48!
        Me.txtMonth6GdTotal_2.Visible = False
        Me.txtMonth6GdTotal_2.Width = 0.62!
        '
        'txtMonth7GdTotal_2
        '
        Me.txtMonth7GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7GdTotal_2.DataField = "Month7_2"
        Me.txtMonth7GdTotal_2.Height = 0.3!
        Me.txtMonth7GdTotal_2.Left = 6.344!
        Me.txtMonth7GdTotal_2.Name = "txtMonth7GdTotal_2"
        Me.txtMonth7GdTotal_2.OutputFormat = resources.GetString("txtMonth7GdTotal_2.OutputFormat")
        Me.txtMonth7GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth7GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth7GdTotal_2.Text = Nothing
        Me.txtMonth7GdTotal_2.Top = 0.48!
        Me.txtMonth7GdTotal_2.Visible = False
        Me.txtMonth7GdTotal_2.Width = 0.62!
        '
        'txtMonth8GdTotal_2
        '
        Me.txtMonth8GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8GdTotal_2.DataField = "Month8_2"
        Me.txtMonth8GdTotal_2.Height = 0.3!
        Me.txtMonth8GdTotal_2.Left = 6.964!
        Me.txtMonth8GdTotal_2.Name = "txtMonth8GdTotal_2"
        Me.txtMonth8GdTotal_2.OutputFormat = resources.GetString("txtMonth8GdTotal_2.OutputFormat")
        Me.txtMonth8GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth8GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth8GdTotal_2.Text = Nothing
        Me.txtMonth8GdTotal_2.Top = 0.48!
        Me.txtMonth8GdTotal_2.Visible = False
        Me.txtMonth8GdTotal_2.Width = 0.62!
        '
        'txtMonth9GdTotal_2
        '
        Me.txtMonth9GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9GdTotal_2.DataField = "Month9_2"
        Me.txtMonth9GdTotal_2.Height = 0.3!
        Me.txtMonth9GdTotal_2.Left = 7.584001!
        Me.txtMonth9GdTotal_2.Name = "txtMonth9GdTotal_2"
        Me.txtMonth9GdTotal_2.OutputFormat = resources.GetString("txtMonth9GdTotal_2.OutputFormat")
        Me.txtMonth9GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth9GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth9GdTotal_2.Text = Nothing
        Me.txtMonth9GdTotal_2.Top = 0.48!
        Me.txtMonth9GdTotal_2.Visible = False
        Me.txtMonth9GdTotal_2.Width = 0.62!
        '
        'txtMonth10GdTotal_2
        '
        Me.txtMonth10GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10GdTotal_2.DataField = "Month10_2"
        Me.txtMonth10GdTotal_2.Height = 0.3!
        Me.txtMonth10GdTotal_2.Left = 8.204!
        Me.txtMonth10GdTotal_2.Name = "txtMonth10GdTotal_2"
        Me.txtMonth10GdTotal_2.OutputFormat = resources.GetString("txtMonth10GdTotal_2.OutputFormat")
        Me.txtMonth10GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth10GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth10GdTotal_2.Text = Nothing
        Me.txtMonth10GdTotal_2.Top = 0.48!
        Me.txtMonth10GdTotal_2.Visible = False
        Me.txtMonth10GdTotal_2.Width = 0.62!
        '
        'txtMonth11GdTotal_2
        '
        Me.txtMonth11GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11GdTotal_2.DataField = "Month11_2"
        Me.txtMonth11GdTotal_2.Height = 0.3!
        Me.txtMonth11GdTotal_2.Left = 8.824!
        Me.txtMonth11GdTotal_2.Name = "txtMonth11GdTotal_2"
        Me.txtMonth11GdTotal_2.OutputFormat = resources.GetString("txtMonth11GdTotal_2.OutputFormat")
        Me.txtMonth11GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth11GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth11GdTotal_2.Text = Nothing
        Me.txtMonth11GdTotal_2.Top = 0.48!
        Me.txtMonth11GdTotal_2.Visible = False
        Me.txtMonth11GdTotal_2.Width = 0.62!
        '
        'txtMonth12GdTotal_2
        '
        Me.txtMonth12GdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12GdTotal_2.DataField = "Month12_2"
        Me.txtMonth12GdTotal_2.Height = 0.3!
        Me.txtMonth12GdTotal_2.Left = 9.444!
        Me.txtMonth12GdTotal_2.Name = "txtMonth12GdTotal_2"
        Me.txtMonth12GdTotal_2.OutputFormat = resources.GetString("txtMonth12GdTotal_2.OutputFormat")
        Me.txtMonth12GdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth12GdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMonth12GdTotal_2.Text = Nothing
        Me.txtMonth12GdTotal_2.Top = 0.48!
        Me.txtMonth12GdTotal_2.Visible = False
        Me.txtMonth12GdTotal_2.Width = 0.62!
        '
        'txtRemainingGdTotal_2
        '
        Me.txtRemainingGdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingGdTotal_2.DataField = "Remaining_2"
        Me.txtRemainingGdTotal_2.Height = 0.3!
        Me.txtRemainingGdTotal_2.Left = 10.064!
        Me.txtRemainingGdTotal_2.Name = "txtRemainingGdTotal_2"
        Me.txtRemainingGdTotal_2.OutputFormat = resources.GetString("txtRemainingGdTotal_2.OutputFormat")
        Me.txtRemainingGdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtRemainingGdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRemainingGdTotal_2.Text = Nothing
        Me.txtRemainingGdTotal_2.Top = 0.48!
        Me.txtRemainingGdTotal_2.Visible = False
        Me.txtRemainingGdTotal_2.Width = 0.749!
        '
        'txtBilledGdTotal_2
        '
        Me.txtBilledGdTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledGdTotal_2.DataField = "Billed_2"
        Me.txtBilledGdTotal_2.Height = 0.3!
        Me.txtBilledGdTotal_2.Left = 10.813!
        Me.txtBilledGdTotal_2.Name = "txtBilledGdTotal_2"
        Me.txtBilledGdTotal_2.OutputFormat = resources.GetString("txtBilledGdTotal_2.OutputFormat")
        Me.txtBilledGdTotal_2.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBilledGdTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtBilledGdTotal_2.Text = Nothing
        Me.txtBilledGdTotal_2.Top = 0.48!
        Me.txtBilledGdTotal_2.Visible = False
        Me.txtBilledGdTotal_2.Width = 0.624!
        '
        'lblGdTotal_2
        '
        Me.lblGdTotal_2.Height = 0.1583333!
        Me.lblGdTotal_2.HyperLink = Nothing
        Me.lblGdTotal_2.Left = 0.022!
        Me.lblGdTotal_2.Name = "lblGdTotal_2"
        Me.lblGdTotal_2.Style = "text-align: right"
        Me.lblGdTotal_2.Text = "Expense Grand Total"
        Me.lblGdTotal_2.Top = 0.48!
        Me.lblGdTotal_2.Visible = False
        Me.lblGdTotal_2.Width = 1.799!
        '
        'txtBudgetGdTotal_3
        '
        Me.txtBudgetGdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetGdTotal_3.Height = 0.3!
        Me.txtBudgetGdTotal_3.Left = 1.874!
        Me.txtBudgetGdTotal_3.Name = "txtBudgetGdTotal_3"
        Me.txtBudgetGdTotal_3.OutputFormat = resources.GetString("txtBudgetGdTotal_3.OutputFormat")
        Me.txtBudgetGdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBudgetGdTotal_3.Text = Nothing
        Me.txtBudgetGdTotal_3.Top = 0.78!
        Me.txtBudgetGdTotal_3.Visible = False
        Me.txtBudgetGdTotal_3.Width = 0.75!
        '
        'txtMonth1GdTotal_3
        '
        Me.txtMonth1GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1GdTotal_3.Height = 0.3!
        Me.txtMonth1GdTotal_3.Left = 2.624!
        Me.txtMonth1GdTotal_3.Name = "txtMonth1GdTotal_3"
        Me.txtMonth1GdTotal_3.OutputFormat = resources.GetString("txtMonth1GdTotal_3.OutputFormat")
        Me.txtMonth1GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth1GdTotal_3.Text = Nothing
        Me.txtMonth1GdTotal_3.Top = 0.78!
        Me.txtMonth1GdTotal_3.Visible = False
        Me.txtMonth1GdTotal_3.Width = 0.62!
        '
        'txtMonth2GdTotal_3
        '
        Me.txtMonth2GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2GdTotal_3.Height = 0.3!
        Me.txtMonth2GdTotal_3.Left = 3.244!
        Me.txtMonth2GdTotal_3.Name = "txtMonth2GdTotal_3"
        Me.txtMonth2GdTotal_3.OutputFormat = resources.GetString("txtMonth2GdTotal_3.OutputFormat")
        Me.txtMonth2GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth2GdTotal_3.Text = Nothing
        Me.txtMonth2GdTotal_3.Top = 0.78!
        Me.txtMonth2GdTotal_3.Visible = False
        Me.txtMonth2GdTotal_3.Width = 0.62!
        '
        'txtMonth3GdTotal_3
        '
        Me.txtMonth3GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3GdTotal_3.Height = 0.3!
        Me.txtMonth3GdTotal_3.Left = 3.864!
        Me.txtMonth3GdTotal_3.Name = "txtMonth3GdTotal_3"
        Me.txtMonth3GdTotal_3.OutputFormat = resources.GetString("txtMonth3GdTotal_3.OutputFormat")
        Me.txtMonth3GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth3GdTotal_3.Text = Nothing
        Me.txtMonth3GdTotal_3.Top = 0.78!
        Me.txtMonth3GdTotal_3.Visible = False
        Me.txtMonth3GdTotal_3.Width = 0.62!
        '
        'txtMonth4GdTotal_3
        '
        Me.txtMonth4GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4GdTotal_3.Height = 0.3!
        Me.txtMonth4GdTotal_3.Left = 4.484!
        Me.txtMonth4GdTotal_3.Name = "txtMonth4GdTotal_3"
        Me.txtMonth4GdTotal_3.OutputFormat = resources.GetString("txtMonth4GdTotal_3.OutputFormat")
        Me.txtMonth4GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth4GdTotal_3.Text = Nothing
        Me.txtMonth4GdTotal_3.Top = 0.78!
        Me.txtMonth4GdTotal_3.Visible = False
        Me.txtMonth4GdTotal_3.Width = 0.62!
        '
        'txtMonth5GdTotal_3
        '
        Me.txtMonth5GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5GdTotal_3.Height = 0.3!
        Me.txtMonth5GdTotal_3.Left = 5.104!
        Me.txtMonth5GdTotal_3.Name = "txtMonth5GdTotal_3"
        Me.txtMonth5GdTotal_3.OutputFormat = resources.GetString("txtMonth5GdTotal_3.OutputFormat")
        Me.txtMonth5GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth5GdTotal_3.Text = Nothing
        Me.txtMonth5GdTotal_3.Top = 0.78!
        Me.txtMonth5GdTotal_3.Visible = False
        Me.txtMonth5GdTotal_3.Width = 0.62!
        '
        'txtMonth6GdTotal_3
        '
        Me.txtMonth6GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6GdTotal_3.Height = 0.3!
        Me.txtMonth6GdTotal_3.Left = 5.724!
        Me.txtMonth6GdTotal_3.Name = "txtMonth6GdTotal_3"
        Me.txtMonth6GdTotal_3.OutputFormat = resources.GetString("txtMonth6GdTotal_3.OutputFormat")
        Me.txtMonth6GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth6GdTotal_3.Text = Nothing
        Me.txtMonth6GdTotal_3.Top = 0.78!
        Me.txtMonth6GdTotal_3.Visible = False
        Me.txtMonth6GdTotal_3.Width = 0.62!
        '
        'txtMonth7GdTotal_3
        '
        Me.txtMonth7GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7GdTotal_3.Height = 0.3!
        Me.txtMonth7GdTotal_3.Left = 6.344!
        Me.txtMonth7GdTotal_3.Name = "txtMonth7GdTotal_3"
        Me.txtMonth7GdTotal_3.OutputFormat = resources.GetString("txtMonth7GdTotal_3.OutputFormat")
        Me.txtMonth7GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth7GdTotal_3.Text = Nothing
        Me.txtMonth7GdTotal_3.Top = 0.78!
        Me.txtMonth7GdTotal_3.Visible = False
        Me.txtMonth7GdTotal_3.Width = 0.62!
        '
        'txtMonth8GdTotal_3
        '
        Me.txtMonth8GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8GdTotal_3.Height = 0.3!
        Me.txtMonth8GdTotal_3.Left = 6.964!
        Me.txtMonth8GdTotal_3.Name = "txtMonth8GdTotal_3"
        Me.txtMonth8GdTotal_3.OutputFormat = resources.GetString("txtMonth8GdTotal_3.OutputFormat")
        Me.txtMonth8GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth8GdTotal_3.Text = Nothing
        Me.txtMonth8GdTotal_3.Top = 0.78!
        Me.txtMonth8GdTotal_3.Visible = False
        Me.txtMonth8GdTotal_3.Width = 0.62!
        '
        'txtMonth9GdTotal_3
        '
        Me.txtMonth9GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9GdTotal_3.Height = 0.3!
        Me.txtMonth9GdTotal_3.Left = 7.584001!
        Me.txtMonth9GdTotal_3.Name = "txtMonth9GdTotal_3"
        Me.txtMonth9GdTotal_3.OutputFormat = resources.GetString("txtMonth9GdTotal_3.OutputFormat")
        Me.txtMonth9GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth9GdTotal_3.Text = Nothing
        Me.txtMonth9GdTotal_3.Top = 0.78!
        Me.txtMonth9GdTotal_3.Visible = False
        Me.txtMonth9GdTotal_3.Width = 0.62!
        '
        'txtMonth10GdTotal_3
        '
        Me.txtMonth10GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10GdTotal_3.Height = 0.3!
        Me.txtMonth10GdTotal_3.Left = 8.204!
        Me.txtMonth10GdTotal_3.Name = "txtMonth10GdTotal_3"
        Me.txtMonth10GdTotal_3.OutputFormat = resources.GetString("txtMonth10GdTotal_3.OutputFormat")
        Me.txtMonth10GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth10GdTotal_3.Text = Nothing
        Me.txtMonth10GdTotal_3.Top = 0.78!
        Me.txtMonth10GdTotal_3.Visible = False
        Me.txtMonth10GdTotal_3.Width = 0.62!
        '
        'txtMonth11GdTotal_3
        '
        Me.txtMonth11GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11GdTotal_3.Height = 0.3!
        Me.txtMonth11GdTotal_3.Left = 8.824!
        Me.txtMonth11GdTotal_3.Name = "txtMonth11GdTotal_3"
        Me.txtMonth11GdTotal_3.OutputFormat = resources.GetString("txtMonth11GdTotal_3.OutputFormat")
        Me.txtMonth11GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth11GdTotal_3.Text = Nothing
        Me.txtMonth11GdTotal_3.Top = 0.78!
        Me.txtMonth11GdTotal_3.Visible = False
        Me.txtMonth11GdTotal_3.Width = 0.62!
        '
        'txtMonth12GdTotal_3
        '
        Me.txtMonth12GdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12GdTotal_3.Height = 0.3!
        Me.txtMonth12GdTotal_3.Left = 9.444!
        Me.txtMonth12GdTotal_3.Name = "txtMonth12GdTotal_3"
        Me.txtMonth12GdTotal_3.OutputFormat = resources.GetString("txtMonth12GdTotal_3.OutputFormat")
        Me.txtMonth12GdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtMonth12GdTotal_3.Text = Nothing
        Me.txtMonth12GdTotal_3.Top = 0.78!
        Me.txtMonth12GdTotal_3.Visible = False
        Me.txtMonth12GdTotal_3.Width = 0.62!
        '
        'txtRemainingGdTotal_3
        '
        Me.txtRemainingGdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingGdTotal_3.Height = 0.3!
        Me.txtRemainingGdTotal_3.Left = 10.064!
        Me.txtRemainingGdTotal_3.Name = "txtRemainingGdTotal_3"
        Me.txtRemainingGdTotal_3.OutputFormat = resources.GetString("txtRemainingGdTotal_3.OutputFormat")
        Me.txtRemainingGdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtRemainingGdTotal_3.Text = Nothing
        Me.txtRemainingGdTotal_3.Top = 0.78!
        Me.txtRemainingGdTotal_3.Visible = False
        Me.txtRemainingGdTotal_3.Width = 0.749!
        '
        'txtBilledGdTotal_3
        '
        Me.txtBilledGdTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledGdTotal_3.Height = 0.3!
        Me.txtBilledGdTotal_3.Left = 10.813!
        Me.txtBilledGdTotal_3.Name = "txtBilledGdTotal_3"
        Me.txtBilledGdTotal_3.OutputFormat = resources.GetString("txtBilledGdTotal_3.OutputFormat")
        Me.txtBilledGdTotal_3.Style = "font-size: 7pt; text-align: right; white-space: inherit; ddo-char-set: 1"
        Me.txtBilledGdTotal_3.Text = Nothing
        Me.txtBilledGdTotal_3.Top = 0.78!
        Me.txtBilledGdTotal_3.Visible = False
        Me.txtBilledGdTotal_3.Width = 0.624!
        '
        'lblGdTotal_3
        '
        Me.lblGdTotal_3.Height = 0.1583333!
        Me.lblGdTotal_3.HyperLink = Nothing
        Me.lblGdTotal_3.Left = 0.022!
        Me.lblGdTotal_3.Name = "lblGdTotal_3"
        Me.lblGdTotal_3.Style = "text-align: right"
        Me.lblGdTotal_3.Text = "Grand Total"
        Me.lblGdTotal_3.Top = 0.78!
        Me.lblGdTotal_3.Visible = False
        Me.lblGdTotal_3.Width = 1.799!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblProject, Me.lblBudget, Me.lblMonth1, Me.lblMonth2, Me.lblMonth3, Me.lblMonth4, Me.lblMonth5, Me.lblMonth6, Me.lblMonth7, Me.lblMonth8, Me.lblMonth9, Me.lblMonth10, Me.lblMonth11, Me.lblMonth12, Me.lblRemaining, Me.lblBilled})
        Me.PageHeader.Height = 0.271!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblProject
        '
        Me.lblProject.Height = 0.2!
        Me.lblProject.HyperLink = Nothing
        Me.lblProject.Left = 0.022!
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Style = ""
        Me.lblProject.Tag = "header"
        Me.lblProject.Text = "Project"
        Me.lblProject.Top = 0.062!
        Me.lblProject.Width = 1.799!
        '
        'lblBudget
        '
        Me.lblBudget.Height = 0.2!
        Me.lblBudget.HyperLink = Nothing
        Me.lblBudget.Left = 1.874!
        Me.lblBudget.Name = "lblBudget"
        Me.lblBudget.Style = "text-align: right"
        Me.lblBudget.Tag = "header"
        Me.lblBudget.Text = "Budget"
        Me.lblBudget.Top = 0.062!
        Me.lblBudget.Width = 0.75!
        '
        'lblMonth1
        '
        Me.lblMonth1.Height = 0.2!
        Me.lblMonth1.HyperLink = Nothing
        Me.lblMonth1.Left = 2.624!
        Me.lblMonth1.Name = "lblMonth1"
        Me.lblMonth1.Style = "text-align: right"
        Me.lblMonth1.Tag = "header"
        Me.lblMonth1.Text = "Month1"
        Me.lblMonth1.Top = 0.062!
        Me.lblMonth1.Width = 0.62!
        '
        'lblMonth2
        '
        Me.lblMonth2.Height = 0.2!
        Me.lblMonth2.HyperLink = Nothing
        Me.lblMonth2.Left = 3.244!
        Me.lblMonth2.Name = "lblMonth2"
        Me.lblMonth2.Style = "text-align: right"
        Me.lblMonth2.Tag = "header"
        Me.lblMonth2.Text = "Month2"
        Me.lblMonth2.Top = 0.062!
        Me.lblMonth2.Width = 0.62!
        '
        'lblMonth3
        '
        Me.lblMonth3.Height = 0.2!
        Me.lblMonth3.HyperLink = Nothing
        Me.lblMonth3.Left = 3.864!
        Me.lblMonth3.Name = "lblMonth3"
        Me.lblMonth3.Style = "text-align: right"
        Me.lblMonth3.Tag = "header"
        Me.lblMonth3.Text = "Month3"
        Me.lblMonth3.Top = 0.062!
        Me.lblMonth3.Width = 0.62!
        '
        'lblMonth4
        '
        Me.lblMonth4.Height = 0.2!
        Me.lblMonth4.HyperLink = Nothing
        Me.lblMonth4.Left = 4.484!
        Me.lblMonth4.Name = "lblMonth4"
        Me.lblMonth4.Style = "text-align: right"
        Me.lblMonth4.Tag = "header"
        Me.lblMonth4.Text = "Month4"
        Me.lblMonth4.Top = 0.062!
        Me.lblMonth4.Width = 0.62!
        '
        'lblMonth5
        '
        Me.lblMonth5.Height = 0.2!
        Me.lblMonth5.HyperLink = Nothing
        Me.lblMonth5.Left = 5.104!
        Me.lblMonth5.Name = "lblMonth5"
        Me.lblMonth5.Style = "text-align: right"
        Me.lblMonth5.Tag = "header"
        Me.lblMonth5.Text = "Month5"
        Me.lblMonth5.Top = 0.062!
        Me.lblMonth5.Width = 0.62!
        '
        'lblMonth6
        '
        Me.lblMonth6.Height = 0.2!
        Me.lblMonth6.HyperLink = Nothing
        Me.lblMonth6.Left = 5.724!
        Me.lblMonth6.Name = "lblMonth6"
        Me.lblMonth6.Style = "text-align: right"
        Me.lblMonth6.Tag = "header"
        Me.lblMonth6.Text = "Month6"
        Me.lblMonth6.Top = 0.062!
        Me.lblMonth6.Width = 0.62!
        '
        'lblMonth7
        '
        Me.lblMonth7.Height = 0.2!
        Me.lblMonth7.HyperLink = Nothing
        Me.lblMonth7.Left = 6.344!
        Me.lblMonth7.Name = "lblMonth7"
        Me.lblMonth7.Style = "text-align: right"
        Me.lblMonth7.Tag = "header"
        Me.lblMonth7.Text = "Month7"
        Me.lblMonth7.Top = 0.062!
        Me.lblMonth7.Width = 0.62!
        '
        'lblMonth8
        '
        Me.lblMonth8.Height = 0.2!
        Me.lblMonth8.HyperLink = Nothing
        Me.lblMonth8.Left = 6.964!
        Me.lblMonth8.Name = "lblMonth8"
        Me.lblMonth8.Style = "text-align: right"
        Me.lblMonth8.Tag = "header"
        Me.lblMonth8.Text = "Month8"
        Me.lblMonth8.Top = 0.062!
        Me.lblMonth8.Width = 0.62!
        '
        'lblMonth9
        '
        Me.lblMonth9.Height = 0.2!
        Me.lblMonth9.HyperLink = Nothing
        Me.lblMonth9.Left = 7.584001!
        Me.lblMonth9.Name = "lblMonth9"
        Me.lblMonth9.Style = "text-align: right"
        Me.lblMonth9.Tag = "header"
        Me.lblMonth9.Text = "Month9"
        Me.lblMonth9.Top = 0.062!
        Me.lblMonth9.Width = 0.62!
        '
        'lblMonth10
        '
        Me.lblMonth10.Height = 0.2!
        Me.lblMonth10.HyperLink = Nothing
        Me.lblMonth10.Left = 8.204!
        Me.lblMonth10.Name = "lblMonth10"
        Me.lblMonth10.Style = "text-align: right"
        Me.lblMonth10.Tag = "header"
        Me.lblMonth10.Text = "Month10"
        Me.lblMonth10.Top = 0.062!
        Me.lblMonth10.Width = 0.62!
        '
        'lblMonth11
        '
        Me.lblMonth11.Height = 0.2!
        Me.lblMonth11.HyperLink = Nothing
        Me.lblMonth11.Left = 8.824!
        Me.lblMonth11.Name = "lblMonth11"
        Me.lblMonth11.Style = "text-align: right"
        Me.lblMonth11.Tag = "header"
        Me.lblMonth11.Text = "Month11"
        Me.lblMonth11.Top = 0.062!
        Me.lblMonth11.Width = 0.62!
        '
        'lblMonth12
        '
        Me.lblMonth12.Height = 0.2!
        Me.lblMonth12.HyperLink = Nothing
        Me.lblMonth12.Left = 9.444!
        Me.lblMonth12.Name = "lblMonth12"
        Me.lblMonth12.Style = "text-align: right"
        Me.lblMonth12.Tag = "header"
        Me.lblMonth12.Text = "Month12"
        Me.lblMonth12.Top = 0.062!
        Me.lblMonth12.Width = 0.62!
        '
        'lblRemaining
        '
        Me.lblRemaining.Height = 0.2!
        Me.lblRemaining.HyperLink = Nothing
        Me.lblRemaining.Left = 10.064!
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Style = "text-align: right"
        Me.lblRemaining.Tag = "header"
        Me.lblRemaining.Text = "Remaining"
        Me.lblRemaining.Top = 0.062!
        Me.lblRemaining.Width = 0.749!
        '
        'lblBilled
        '
        Me.lblBilled.Height = 0.2!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 10.813!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "text-align: right"
        Me.lblBilled.Tag = "header"
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0.062!
        Me.lblBilled.Width = 0.624!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader
        '
        Me.GroupHeader.CanShrink = True
        Me.GroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupTitle})
        Me.GroupHeader.DataField = "Client"
        Me.GroupHeader.Height = 0.2076389!
        Me.GroupHeader.Name = "GroupHeader"
        Me.GroupHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtGroupTitle
        '
        Me.txtGroupTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGroupTitle.DataField = "Client"
        Me.txtGroupTitle.Height = 0.15625!
        Me.txtGroupTitle.Left = 0.0!
        Me.txtGroupTitle.Name = "txtGroupTitle"
        Me.txtGroupTitle.OutputFormat = resources.GetString("txtGroupTitle.OutputFormat")
        Me.txtGroupTitle.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" & _
            "char-set: 1"
        Me.txtGroupTitle.Text = Nothing
        Me.txtGroupTitle.Top = 0.0!
        Me.txtGroupTitle.Width = 11.437!
        '
        'GroupFooter
        '
        Me.GroupFooter.CanShrink = True
        Me.GroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBudgetTotal, Me.txtMonth1Total, Me.txtMonth2Total, Me.txtMonth3Total, Me.txtMonth4Total, Me.txtMonth5Total, Me.txtMonth6Total, Me.txtMonth7Total, Me.txtMonth8Total, Me.txtMonth9Total, Me.txtMonth10Total, Me.txtMonth11Total, Me.txtMonth12Total, Me.txtRemainingTotal, Me.txtBilledTotal, Me.lblTotal, Me.txtBudgetTotal_2, Me.txtMonth1Total_2, Me.txtMonth2Total_2, Me.txtMonth3Total_2, Me.txtMonth4Total_2, Me.txtMonth5Total_2, Me.txtMonth6Total_2, Me.txtMonth7Total_2, Me.txtMonth8Total_2, Me.txtMonth9Total_2, Me.txtMonth10Total_2, Me.txtMonth11Total_2, Me.txtMonth12Total_2, Me.txtRemainingTotal_2, Me.txtBilledTotal_2, Me.lblTotal2, Me.txtBudgetTotal_3, Me.txtMonth1Total_3, Me.txtMonth2Total_3, Me.txtMonth3Total_3, Me.txtMonth4Total_3, Me.txtMonth5Total_3, Me.txtMonth6Total_3, Me.txtMonth7Total_3, Me.txtMonth8Total_3, Me.txtMonth9Total_3, Me.txtMonth10Total_3, Me.txtMonth11Total_3, Me.txtMonth12Total_3, Me.txtRemainingTotal_3, Me.txtBilledTotal_3, Me.lblTotal3})
        Me.GroupFooter.Height = 0.7708333!
        Me.GroupFooter.Name = "GroupFooter"
        '
        'txtBudgetTotal
        '
        Me.txtBudgetTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetTotal.DataField = "Budget"
        Me.txtBudgetTotal.Height = 0.125!
        Me.txtBudgetTotal.Left = 1.874!
        Me.txtBudgetTotal.Name = "txtBudgetTotal"
        Me.txtBudgetTotal.OutputFormat = resources.GetString("txtBudgetTotal.OutputFormat")
        Me.txtBudgetTotal.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBudgetTotal.SummaryGroup = "GroupHeader"
        Me.txtBudgetTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBudgetTotal.Text = Nothing
        Me.txtBudgetTotal.Top = 0.0!
        Me.txtBudgetTotal.Width = 0.75!
        '
        'txtMonth1Total
        '
        Me.txtMonth1Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1Total.DataField = "Month1"
        Me.txtMonth1Total.Height = 0.125!
        Me.txtMonth1Total.Left = 2.624!
        Me.txtMonth1Total.Name = "txtMonth1Total"
        Me.txtMonth1Total.OutputFormat = resources.GetString("txtMonth1Total.OutputFormat")
        Me.txtMonth1Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1Total.SummaryGroup = "GroupHeader"
        Me.txtMonth1Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth1Total.Text = Nothing
        Me.txtMonth1Total.Top = 0.0!
        Me.txtMonth1Total.Width = 0.62!
        '
        'txtMonth2Total
        '
        Me.txtMonth2Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2Total.DataField = "Month2"
        Me.txtMonth2Total.Height = 0.125!
        Me.txtMonth2Total.Left = 3.244!
        Me.txtMonth2Total.Name = "txtMonth2Total"
        Me.txtMonth2Total.OutputFormat = resources.GetString("txtMonth2Total.OutputFormat")
        Me.txtMonth2Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2Total.SummaryGroup = "GroupHeader"
        Me.txtMonth2Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth2Total.Text = Nothing
        Me.txtMonth2Total.Top = 0.0!
        Me.txtMonth2Total.Width = 0.62!
        '
        'txtMonth3Total
        '
        Me.txtMonth3Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3Total.DataField = "Month3"
        Me.txtMonth3Total.Height = 0.125!
        Me.txtMonth3Total.Left = 3.864!
        Me.txtMonth3Total.Name = "txtMonth3Total"
        Me.txtMonth3Total.OutputFormat = resources.GetString("txtMonth3Total.OutputFormat")
        Me.txtMonth3Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3Total.SummaryGroup = "GroupHeader"
        Me.txtMonth3Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth3Total.Text = Nothing
        Me.txtMonth3Total.Top = 0.0!
        Me.txtMonth3Total.Width = 0.62!
        '
        'txtMonth4Total
        '
        Me.txtMonth4Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4Total.DataField = "Month4"
        Me.txtMonth4Total.Height = 0.125!
        Me.txtMonth4Total.Left = 4.484!
        Me.txtMonth4Total.Name = "txtMonth4Total"
        Me.txtMonth4Total.OutputFormat = resources.GetString("txtMonth4Total.OutputFormat")
        Me.txtMonth4Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4Total.SummaryGroup = "GroupHeader"
        Me.txtMonth4Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth4Total.Text = Nothing
        Me.txtMonth4Total.Top = 0.0!
        Me.txtMonth4Total.Width = 0.62!
        '
        'txtMonth5Total
        '
        Me.txtMonth5Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5Total.DataField = "Month5"
        Me.txtMonth5Total.Height = 0.125!
        Me.txtMonth5Total.Left = 5.104!
        Me.txtMonth5Total.Name = "txtMonth5Total"
        Me.txtMonth5Total.OutputFormat = resources.GetString("txtMonth5Total.OutputFormat")
        Me.txtMonth5Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5Total.SummaryGroup = "GroupHeader"
        Me.txtMonth5Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth5Total.Text = Nothing
        Me.txtMonth5Total.Top = 0.0!
        Me.txtMonth5Total.Width = 0.62!
        '
        'txtMonth6Total
        '
        Me.txtMonth6Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6Total.DataField = "Month6"
        Me.txtMonth6Total.Height = 0.125!
        Me.txtMonth6Total.Left = 5.724!
        Me.txtMonth6Total.Name = "txtMonth6Total"
        Me.txtMonth6Total.OutputFormat = resources.GetString("txtMonth6Total.OutputFormat")
        Me.txtMonth6Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6Total.SummaryGroup = "GroupHeader"
        Me.txtMonth6Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth6Total.Text = Nothing
        Me.txtMonth6Total.Top = 0.0!
        Me.txtMonth6Total.Width = 0.62!
        '
        'txtMonth7Total
        '
        Me.txtMonth7Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7Total.DataField = "Month7"
        Me.txtMonth7Total.Height = 0.125!
        Me.txtMonth7Total.Left = 6.344!
        Me.txtMonth7Total.Name = "txtMonth7Total"
        Me.txtMonth7Total.OutputFormat = resources.GetString("txtMonth7Total.OutputFormat")
        Me.txtMonth7Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7Total.SummaryGroup = "GroupHeader"
        Me.txtMonth7Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth7Total.Text = Nothing
        Me.txtMonth7Total.Top = 0.0!
        Me.txtMonth7Total.Width = 0.62!
        '
        'txtMonth8Total
        '
        Me.txtMonth8Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8Total.DataField = "Month8"
        Me.txtMonth8Total.Height = 0.125!
        Me.txtMonth8Total.Left = 6.964!
        Me.txtMonth8Total.Name = "txtMonth8Total"
        Me.txtMonth8Total.OutputFormat = resources.GetString("txtMonth8Total.OutputFormat")
        Me.txtMonth8Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8Total.SummaryGroup = "GroupHeader"
        Me.txtMonth8Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth8Total.Text = Nothing
        Me.txtMonth8Total.Top = 0.0!
        Me.txtMonth8Total.Width = 0.62!
        '
        'txtMonth9Total
        '
        Me.txtMonth9Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9Total.DataField = "Month9"
        Me.txtMonth9Total.Height = 0.125!
        Me.txtMonth9Total.Left = 7.584001!
        Me.txtMonth9Total.Name = "txtMonth9Total"
        Me.txtMonth9Total.OutputFormat = resources.GetString("txtMonth9Total.OutputFormat")
        Me.txtMonth9Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9Total.SummaryGroup = "GroupHeader"
        Me.txtMonth9Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth9Total.Text = Nothing
        Me.txtMonth9Total.Top = 0.0!
        Me.txtMonth9Total.Width = 0.62!
        '
        'txtMonth10Total
        '
        Me.txtMonth10Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10Total.DataField = "Month10"
        Me.txtMonth10Total.Height = 0.125!
        Me.txtMonth10Total.Left = 8.204!
        Me.txtMonth10Total.Name = "txtMonth10Total"
        Me.txtMonth10Total.OutputFormat = resources.GetString("txtMonth10Total.OutputFormat")
        Me.txtMonth10Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10Total.SummaryGroup = "GroupHeader"
        Me.txtMonth10Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth10Total.Text = Nothing
        Me.txtMonth10Total.Top = 0.0!
        Me.txtMonth10Total.Width = 0.62!
        '
        'txtMonth11Total
        '
        Me.txtMonth11Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11Total.DataField = "Month11"
        Me.txtMonth11Total.Height = 0.125!
        Me.txtMonth11Total.Left = 8.824!
        Me.txtMonth11Total.Name = "txtMonth11Total"
        Me.txtMonth11Total.OutputFormat = resources.GetString("txtMonth11Total.OutputFormat")
        Me.txtMonth11Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11Total.SummaryGroup = "GroupHeader"
        Me.txtMonth11Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth11Total.Text = Nothing
        Me.txtMonth11Total.Top = 0.0!
        Me.txtMonth11Total.Width = 0.62!
        '
        'txtMonth12Total
        '
        Me.txtMonth12Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12Total.DataField = "Month12"
        Me.txtMonth12Total.Height = 0.125!
        Me.txtMonth12Total.Left = 9.444!
        Me.txtMonth12Total.Name = "txtMonth12Total"
        Me.txtMonth12Total.OutputFormat = resources.GetString("txtMonth12Total.OutputFormat")
        Me.txtMonth12Total.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12Total.SummaryGroup = "GroupHeader"
        Me.txtMonth12Total.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth12Total.Text = Nothing
        Me.txtMonth12Total.Top = 0.0!
        Me.txtMonth12Total.Width = 0.62!
        '
        'txtRemainingTotal
        '
        Me.txtRemainingTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingTotal.DataField = "Remaining"
        Me.txtRemainingTotal.Height = 0.125!
        Me.txtRemainingTotal.Left = 10.064!
        Me.txtRemainingTotal.Name = "txtRemainingTotal"
        Me.txtRemainingTotal.OutputFormat = resources.GetString("txtRemainingTotal.OutputFormat")
        Me.txtRemainingTotal.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtRemainingTotal.SummaryGroup = "GroupHeader"
        Me.txtRemainingTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtRemainingTotal.Text = Nothing
        Me.txtRemainingTotal.Top = 0.0!
        Me.txtRemainingTotal.Width = 0.749!
        '
        'txtBilledTotal
        '
        Me.txtBilledTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledTotal.DataField = "Billed"
        Me.txtBilledTotal.Height = 0.125!
        Me.txtBilledTotal.Left = 10.813!
        Me.txtBilledTotal.Name = "txtBilledTotal"
        Me.txtBilledTotal.OutputFormat = resources.GetString("txtBilledTotal.OutputFormat")
        Me.txtBilledTotal.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBilledTotal.SummaryGroup = "GroupHeader"
        Me.txtBilledTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBilledTotal.Text = Nothing
        Me.txtBilledTotal.Top = 0.0!
        Me.txtBilledTotal.Width = 0.624!
        '
        'lblTotal
        '
        Me.lblTotal.Height = 0.16875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 0.022!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: right"
        Me.lblTotal.Text = "Total"
        Me.lblTotal.Top = 0.0!
        Me.lblTotal.Width = 1.799!
        '
        'txtBudgetTotal_2
        '
        Me.txtBudgetTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetTotal_2.DataField = "Budget_2"
        Me.txtBudgetTotal_2.Height = 0.125!
        Me.txtBudgetTotal_2.Left = 1.874!
        Me.txtBudgetTotal_2.Name = "txtBudgetTotal_2"
        Me.txtBudgetTotal_2.OutputFormat = resources.GetString("txtBudgetTotal_2.OutputFormat")
        Me.txtBudgetTotal_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBudgetTotal_2.SummaryGroup = "GroupHeader"
        Me.txtBudgetTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBudgetTotal_2.Text = Nothing
        Me.txtBudgetTotal_2.Top = 0.196!
        Me.txtBudgetTotal_2.Visible = False
        Me.txtBudgetTotal_2.Width = 0.75!
        '
        'txtMonth1Total_2
        '
        Me.txtMonth1Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1Total_2.DataField = "Month1_2"
        Me.txtMonth1Total_2.Height = 0.125!
        Me.txtMonth1Total_2.Left = 2.624!
        Me.txtMonth1Total_2.Name = "txtMonth1Total_2"
        Me.txtMonth1Total_2.OutputFormat = resources.GetString("txtMonth1Total_2.OutputFormat")
        Me.txtMonth1Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth1Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth1Total_2.Text = Nothing
        Me.txtMonth1Total_2.Top = 0.196!
        Me.txtMonth1Total_2.Visible = False
        Me.txtMonth1Total_2.Width = 0.62!
        '
        'txtMonth2Total_2
        '
        Me.txtMonth2Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2Total_2.DataField = "Month2_2"
        Me.txtMonth2Total_2.Height = 0.125!
        Me.txtMonth2Total_2.Left = 3.244!
        Me.txtMonth2Total_2.Name = "txtMonth2Total_2"
        Me.txtMonth2Total_2.OutputFormat = resources.GetString("txtMonth2Total_2.OutputFormat")
        Me.txtMonth2Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth2Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth2Total_2.Text = Nothing
        Me.txtMonth2Total_2.Top = 0.196!
        Me.txtMonth2Total_2.Visible = False
        Me.txtMonth2Total_2.Width = 0.62!
        '
        'txtMonth3Total_2
        '
        Me.txtMonth3Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3Total_2.DataField = "Month3_2"
        Me.txtMonth3Total_2.Height = 0.125!
        Me.txtMonth3Total_2.Left = 3.864!
        Me.txtMonth3Total_2.Name = "txtMonth3Total_2"
        Me.txtMonth3Total_2.OutputFormat = resources.GetString("txtMonth3Total_2.OutputFormat")
        Me.txtMonth3Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth3Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth3Total_2.Text = Nothing
        Me.txtMonth3Total_2.Top = 0.196!
        Me.txtMonth3Total_2.Visible = False
        Me.txtMonth3Total_2.Width = 0.62!
        '
        'txtMonth4Total_2
        '
        Me.txtMonth4Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4Total_2.DataField = "Month4_2"
        Me.txtMonth4Total_2.Height = 0.125!
        Me.txtMonth4Total_2.Left = 4.484!
        Me.txtMonth4Total_2.Name = "txtMonth4Total_2"
        Me.txtMonth4Total_2.OutputFormat = resources.GetString("txtMonth4Total_2.OutputFormat")
        Me.txtMonth4Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth4Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth4Total_2.Text = Nothing
        Me.txtMonth4Total_2.Top = 0.196!
        Me.txtMonth4Total_2.Visible = False
        Me.txtMonth4Total_2.Width = 0.62!
        '
        'txtMonth5Total_2
        '
        Me.txtMonth5Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5Total_2.DataField = "Month5_2"
        Me.txtMonth5Total_2.Height = 0.125!
        Me.txtMonth5Total_2.Left = 5.104!
        Me.txtMonth5Total_2.Name = "txtMonth5Total_2"
        Me.txtMonth5Total_2.OutputFormat = resources.GetString("txtMonth5Total_2.OutputFormat")
        Me.txtMonth5Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth5Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth5Total_2.Text = Nothing
        Me.txtMonth5Total_2.Top = 0.196!
        Me.txtMonth5Total_2.Visible = False
        Me.txtMonth5Total_2.Width = 0.62!
        '
        'txtMonth6Total_2
        '
        Me.txtMonth6Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6Total_2.DataField = "Month6_2"
        Me.txtMonth6Total_2.Height = 0.125!
        Me.txtMonth6Total_2.Left = 5.724!
        Me.txtMonth6Total_2.Name = "txtMonth6Total_2"
        Me.txtMonth6Total_2.OutputFormat = resources.GetString("txtMonth6Total_2.OutputFormat")
        Me.txtMonth6Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth6Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth6Total_2.Text = Nothing
        Me.txtMonth6Total_2.Top = 0.196!
        Me.txtMonth6Total_2.Visible = False
        Me.txtMonth6Total_2.Width = 0.62!
        '
        'txtMonth7Total_2
        '
        Me.txtMonth7Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7Total_2.DataField = "Month7_2"
        Me.txtMonth7Total_2.Height = 0.125!
        Me.txtMonth7Total_2.Left = 6.344!
        Me.txtMonth7Total_2.Name = "txtMonth7Total_2"
        Me.txtMonth7Total_2.OutputFormat = resources.GetString("txtMonth7Total_2.OutputFormat")
        Me.txtMonth7Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth7Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth7Total_2.Text = Nothing
        Me.txtMonth7Total_2.Top = 0.196!
        Me.txtMonth7Total_2.Visible = False
        Me.txtMonth7Total_2.Width = 0.62!
        '
        'txtMonth8Total_2
        '
        Me.txtMonth8Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8Total_2.DataField = "Month8_2"
        Me.txtMonth8Total_2.Height = 0.125!
        Me.txtMonth8Total_2.Left = 6.964!
        Me.txtMonth8Total_2.Name = "txtMonth8Total_2"
        Me.txtMonth8Total_2.OutputFormat = resources.GetString("txtMonth8Total_2.OutputFormat")
        Me.txtMonth8Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth8Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth8Total_2.Text = Nothing
        Me.txtMonth8Total_2.Top = 0.196!
        Me.txtMonth8Total_2.Visible = False
        Me.txtMonth8Total_2.Width = 0.62!
        '
        'txtMonth9Total_2
        '
        Me.txtMonth9Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9Total_2.DataField = "Month9_2"
        Me.txtMonth9Total_2.Height = 0.125!
        Me.txtMonth9Total_2.Left = 7.584001!
        Me.txtMonth9Total_2.Name = "txtMonth9Total_2"
        Me.txtMonth9Total_2.OutputFormat = resources.GetString("txtMonth9Total_2.OutputFormat")
        Me.txtMonth9Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth9Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth9Total_2.Text = Nothing
        Me.txtMonth9Total_2.Top = 0.196!
        Me.txtMonth9Total_2.Visible = False
        Me.txtMonth9Total_2.Width = 0.62!
        '
        'txtMonth10Total_2
        '
        Me.txtMonth10Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10Total_2.DataField = "Month10_2"
        Me.txtMonth10Total_2.Height = 0.125!
        Me.txtMonth10Total_2.Left = 8.204!
        Me.txtMonth10Total_2.Name = "txtMonth10Total_2"
        Me.txtMonth10Total_2.OutputFormat = resources.GetString("txtMonth10Total_2.OutputFormat")
        Me.txtMonth10Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth10Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth10Total_2.Text = Nothing
        Me.txtMonth10Total_2.Top = 0.196!
        Me.txtMonth10Total_2.Visible = False
        Me.txtMonth10Total_2.Width = 0.62!
        '
        'txtMonth11Total_2
        '
        Me.txtMonth11Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11Total_2.DataField = "Month11_2"
        Me.txtMonth11Total_2.Height = 0.125!
        Me.txtMonth11Total_2.Left = 8.824!
        Me.txtMonth11Total_2.Name = "txtMonth11Total_2"
        Me.txtMonth11Total_2.OutputFormat = resources.GetString("txtMonth11Total_2.OutputFormat")
        Me.txtMonth11Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth11Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth11Total_2.Text = Nothing
        Me.txtMonth11Total_2.Top = 0.196!
        Me.txtMonth11Total_2.Visible = False
        Me.txtMonth11Total_2.Width = 0.62!
        '
        'txtMonth12Total_2
        '
        Me.txtMonth12Total_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12Total_2.DataField = "Month12_2"
        Me.txtMonth12Total_2.Height = 0.125!
        Me.txtMonth12Total_2.Left = 9.444!
        Me.txtMonth12Total_2.Name = "txtMonth12Total_2"
        Me.txtMonth12Total_2.OutputFormat = resources.GetString("txtMonth12Total_2.OutputFormat")
        Me.txtMonth12Total_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12Total_2.SummaryGroup = "GroupHeader"
        Me.txtMonth12Total_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtMonth12Total_2.Text = Nothing
        Me.txtMonth12Total_2.Top = 0.196!
        Me.txtMonth12Total_2.Visible = False
        Me.txtMonth12Total_2.Width = 0.62!
        '
        'txtRemainingTotal_2
        '
        Me.txtRemainingTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingTotal_2.DataField = "Remaining_2"
        Me.txtRemainingTotal_2.Height = 0.125!
        Me.txtRemainingTotal_2.Left = 10.064!
        Me.txtRemainingTotal_2.Name = "txtRemainingTotal_2"
        Me.txtRemainingTotal_2.OutputFormat = resources.GetString("txtRemainingTotal_2.OutputFormat")
        Me.txtRemainingTotal_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtRemainingTotal_2.SummaryGroup = "GroupHeader"
        Me.txtRemainingTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtRemainingTotal_2.Text = Nothing
        Me.txtRemainingTotal_2.Top = 0.196!
        Me.txtRemainingTotal_2.Visible = False
        Me.txtRemainingTotal_2.Width = 0.749!
        '
        'txtBilledTotal_2
        '
        Me.txtBilledTotal_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledTotal_2.DataField = "Billed_2"
        Me.txtBilledTotal_2.Height = 0.125!
        Me.txtBilledTotal_2.Left = 10.813!
        Me.txtBilledTotal_2.Name = "txtBilledTotal_2"
        Me.txtBilledTotal_2.OutputFormat = resources.GetString("txtBilledTotal_2.OutputFormat")
        Me.txtBilledTotal_2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBilledTotal_2.SummaryGroup = "GroupHeader"
        Me.txtBilledTotal_2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBilledTotal_2.Text = Nothing
        Me.txtBilledTotal_2.Top = 0.196!
        Me.txtBilledTotal_2.Visible = False
        Me.txtBilledTotal_2.Width = 0.624!
        '
        'lblTotal2
        '
        Me.lblTotal2.Height = 0.16875!
        Me.lblTotal2.HyperLink = Nothing
        Me.lblTotal2.Left = 0.02200001!
        Me.lblTotal2.Name = "lblTotal2"
        Me.lblTotal2.Style = "text-align: right"
        Me.lblTotal2.Text = "Expense Total"
        Me.lblTotal2.Top = 0.196!
        Me.lblTotal2.Visible = False
        Me.lblTotal2.Width = 1.799!
        '
        'txtBudgetTotal_3
        '
        Me.txtBudgetTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBudgetTotal_3.Height = 0.125!
        Me.txtBudgetTotal_3.Left = 1.874!
        Me.txtBudgetTotal_3.Name = "txtBudgetTotal_3"
        Me.txtBudgetTotal_3.OutputFormat = resources.GetString("txtBudgetTotal_3.OutputFormat")
        Me.txtBudgetTotal_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBudgetTotal_3.Text = Nothing
        Me.txtBudgetTotal_3.Top = 0.392!
        Me.txtBudgetTotal_3.Visible = False
        Me.txtBudgetTotal_3.Width = 0.75!
        '
        'txtMonth1Total_3
        '
        Me.txtMonth1Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth1Total_3.Height = 0.125!
        Me.txtMonth1Total_3.Left = 2.624!
        Me.txtMonth1Total_3.Name = "txtMonth1Total_3"
        Me.txtMonth1Total_3.OutputFormat = resources.GetString("txtMonth1Total_3.OutputFormat")
        Me.txtMonth1Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth1Total_3.Text = Nothing
        Me.txtMonth1Total_3.Top = 0.392!
        Me.txtMonth1Total_3.Visible = False
        Me.txtMonth1Total_3.Width = 0.62!
        '
        'txtMonth2Total_3
        '
        Me.txtMonth2Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth2Total_3.Height = 0.125!
        Me.txtMonth2Total_3.Left = 3.244!
        Me.txtMonth2Total_3.Name = "txtMonth2Total_3"
        Me.txtMonth2Total_3.OutputFormat = resources.GetString("txtMonth2Total_3.OutputFormat")
        Me.txtMonth2Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth2Total_3.Text = Nothing
        Me.txtMonth2Total_3.Top = 0.392!
        Me.txtMonth2Total_3.Visible = False
        Me.txtMonth2Total_3.Width = 0.62!
        '
        'txtMonth3Total_3
        '
        Me.txtMonth3Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth3Total_3.Height = 0.125!
        Me.txtMonth3Total_3.Left = 3.864!
        Me.txtMonth3Total_3.Name = "txtMonth3Total_3"
        Me.txtMonth3Total_3.OutputFormat = resources.GetString("txtMonth3Total_3.OutputFormat")
        Me.txtMonth3Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth3Total_3.Text = Nothing
        Me.txtMonth3Total_3.Top = 0.392!
        Me.txtMonth3Total_3.Visible = False
        Me.txtMonth3Total_3.Width = 0.62!
        '
        'txtMonth4Total_3
        '
        Me.txtMonth4Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth4Total_3.Height = 0.125!
        Me.txtMonth4Total_3.Left = 4.484!
        Me.txtMonth4Total_3.Name = "txtMonth4Total_3"
        Me.txtMonth4Total_3.OutputFormat = resources.GetString("txtMonth4Total_3.OutputFormat")
        Me.txtMonth4Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth4Total_3.Text = Nothing
        Me.txtMonth4Total_3.Top = 0.392!
        Me.txtMonth4Total_3.Visible = False
        Me.txtMonth4Total_3.Width = 0.62!
        '
        'txtMonth5Total_3
        '
        Me.txtMonth5Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth5Total_3.Height = 0.125!
        Me.txtMonth5Total_3.Left = 5.104!
        Me.txtMonth5Total_3.Name = "txtMonth5Total_3"
        Me.txtMonth5Total_3.OutputFormat = resources.GetString("txtMonth5Total_3.OutputFormat")
        Me.txtMonth5Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth5Total_3.Text = Nothing
        Me.txtMonth5Total_3.Top = 0.392!
        Me.txtMonth5Total_3.Visible = False
        Me.txtMonth5Total_3.Width = 0.62!
        '
        'txtMonth6Total_3
        '
        Me.txtMonth6Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth6Total_3.Height = 0.125!
        Me.txtMonth6Total_3.Left = 5.724!
        Me.txtMonth6Total_3.Name = "txtMonth6Total_3"
        Me.txtMonth6Total_3.OutputFormat = resources.GetString("txtMonth6Total_3.OutputFormat")
        Me.txtMonth6Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth6Total_3.Text = Nothing
        Me.txtMonth6Total_3.Top = 0.392!
        Me.txtMonth6Total_3.Visible = False
        Me.txtMonth6Total_3.Width = 0.62!
        '
        'txtMonth7Total_3
        '
        Me.txtMonth7Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth7Total_3.Height = 0.125!
        Me.txtMonth7Total_3.Left = 6.344!
        Me.txtMonth7Total_3.Name = "txtMonth7Total_3"
        Me.txtMonth7Total_3.OutputFormat = resources.GetString("txtMonth7Total_3.OutputFormat")
        Me.txtMonth7Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth7Total_3.Text = Nothing
        Me.txtMonth7Total_3.Top = 0.392!
        Me.txtMonth7Total_3.Visible = False
        Me.txtMonth7Total_3.Width = 0.62!
        '
        'txtMonth8Total_3
        '
        Me.txtMonth8Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth8Total_3.Height = 0.125!
        Me.txtMonth8Total_3.Left = 6.964!
        Me.txtMonth8Total_3.Name = "txtMonth8Total_3"
        Me.txtMonth8Total_3.OutputFormat = resources.GetString("txtMonth8Total_3.OutputFormat")
        Me.txtMonth8Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth8Total_3.Text = Nothing
        Me.txtMonth8Total_3.Top = 0.392!
        Me.txtMonth8Total_3.Visible = False
        Me.txtMonth8Total_3.Width = 0.62!
        '
        'txtMonth9Total_3
        '
        Me.txtMonth9Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth9Total_3.Height = 0.125!
        Me.txtMonth9Total_3.Left = 7.584001!
        Me.txtMonth9Total_3.Name = "txtMonth9Total_3"
        Me.txtMonth9Total_3.OutputFormat = resources.GetString("txtMonth9Total_3.OutputFormat")
        Me.txtMonth9Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth9Total_3.Text = Nothing
        Me.txtMonth9Total_3.Top = 0.392!
        Me.txtMonth9Total_3.Visible = False
        Me.txtMonth9Total_3.Width = 0.62!
        '
        'txtMonth10Total_3
        '
        Me.txtMonth10Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth10Total_3.Height = 0.125!
        Me.txtMonth10Total_3.Left = 8.204!
        Me.txtMonth10Total_3.Name = "txtMonth10Total_3"
        Me.txtMonth10Total_3.OutputFormat = resources.GetString("txtMonth10Total_3.OutputFormat")
        Me.txtMonth10Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth10Total_3.Text = Nothing
        Me.txtMonth10Total_3.Top = 0.392!
        Me.txtMonth10Total_3.Visible = False
        Me.txtMonth10Total_3.Width = 0.62!
        '
        'txtMonth11Total_3
        '
        Me.txtMonth11Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth11Total_3.Height = 0.125!
        Me.txtMonth11Total_3.Left = 8.824!
        Me.txtMonth11Total_3.Name = "txtMonth11Total_3"
        Me.txtMonth11Total_3.OutputFormat = resources.GetString("txtMonth11Total_3.OutputFormat")
        Me.txtMonth11Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth11Total_3.Text = Nothing
        Me.txtMonth11Total_3.Top = 0.392!
        Me.txtMonth11Total_3.Visible = False
        Me.txtMonth11Total_3.Width = 0.62!
        '
        'txtMonth12Total_3
        '
        Me.txtMonth12Total_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMonth12Total_3.Height = 0.125!
        Me.txtMonth12Total_3.Left = 9.444!
        Me.txtMonth12Total_3.Name = "txtMonth12Total_3"
        Me.txtMonth12Total_3.OutputFormat = resources.GetString("txtMonth12Total_3.OutputFormat")
        Me.txtMonth12Total_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMonth12Total_3.Text = Nothing
        Me.txtMonth12Total_3.Top = 0.392!
        Me.txtMonth12Total_3.Visible = False
        Me.txtMonth12Total_3.Width = 0.62!
        '
        'txtRemainingTotal_3
        '
        Me.txtRemainingTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemainingTotal_3.Height = 0.125!
        Me.txtRemainingTotal_3.Left = 10.064!
        Me.txtRemainingTotal_3.Name = "txtRemainingTotal_3"
        Me.txtRemainingTotal_3.OutputFormat = resources.GetString("txtRemainingTotal_3.OutputFormat")
        Me.txtRemainingTotal_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtRemainingTotal_3.Text = Nothing
        Me.txtRemainingTotal_3.Top = 0.392!
        Me.txtRemainingTotal_3.Visible = False
        Me.txtRemainingTotal_3.Width = 0.749!
        '
        'txtBilledTotal_3
        '
        Me.txtBilledTotal_3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledTotal_3.Height = 0.125!
        Me.txtBilledTotal_3.Left = 10.813!
        Me.txtBilledTotal_3.Name = "txtBilledTotal_3"
        Me.txtBilledTotal_3.OutputFormat = resources.GetString("txtBilledTotal_3.OutputFormat")
        Me.txtBilledTotal_3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBilledTotal_3.Text = Nothing
        Me.txtBilledTotal_3.Top = 0.392!
        Me.txtBilledTotal_3.Visible = False
        Me.txtBilledTotal_3.Width = 0.624!
        '
        'lblTotal3
        '
        Me.lblTotal3.Height = 0.16875!
        Me.lblTotal3.HyperLink = Nothing
        Me.lblTotal3.Left = 0.02200001!
        Me.lblTotal3.Name = "lblTotal3"
        Me.lblTotal3.Style = "text-align: right"
        Me.lblTotal3.Text = "Total"
        Me.lblTotal3.Top = 0.392!
        Me.lblTotal3.Visible = False
        Me.lblTotal3.Width = 1.799!
        '
        'rptProjectActualsByMonth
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
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.48958!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" & _
                    "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" & _
                    "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudget_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetGdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12GdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingGdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledGdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGdTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetGdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12GdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingGdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledGdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGdTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetGdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12GdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingGdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledGdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGdTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12Total_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledTotal_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12Total_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledTotal_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
