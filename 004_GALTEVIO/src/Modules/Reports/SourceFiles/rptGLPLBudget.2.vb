' Builds a budget-versus-actual profit and loss report, showing month-to-date and year-to-date
' actual, budget, variance and percentage-of-sales columns. ReportStart records the designer
' layout and clears the running totals. FetchData copies each record into class-level fields, and
' Detail_Format then lays out and fills that row and adds its amounts to mcTotal. The group
' footers and the report footer derive their subtotals and net figures from mcTotal, so FetchData
' must run before Detail_Format for each record, and the footers rely on lCurMinor and lCurMajor
' left by the last detail row.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports
Namespace Modules.Reports.SourceFiles
Partial Public Class rptGLPLBudget
    Inherits GrapeCity.ActiveReports.SectionReport

    ' used to calculate pop-down fields for some subclasses ' Frequently Budget variations will not provide sales data, so this allows user to substitute a value for use in the Percentage of Sales field


    Private Sub rptGLPL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The designer width and left of the account name are kept so that each row's indent is
        ' measured from the same baseline rather than adding to the previous row's change.
        lWidth = txtAccountName.Width
        lLeft = txtAccountName.Left
        ' Designer left positions are keyed by control name so Detail_Format can shift each amount
        ' box from its baseline in summary-subtotal mode.
        txtLeft.Add("MTDActual", MTDActual.Left)
        txtLeft.Add("MTDBud", MTDBud.Left)
        txtLeft.Add("MTDPerc", MTDPerc.Left)
        txtLeft.Add("MTDVar", MTDVar.Left)
        txtLeft.Add("MTDBudPerc", MTDBudPerc.Left)
        txtLeft.Add("YTDActual", YTDActual.Left)
        txtLeft.Add("YTDBud", YTDBud.Left)
        txtLeft.Add("YTDPerc", YTDPerc.Left)
        txtLeft.Add("YTDVar", YTDVar.Left)
        txtLeft.Add("YTDBudPerc", YTDBudPerc.Left)
        txtWidth.Add("MTDActual", MTDActual.Width)
        txtWidth.Add("MTDBud", MTDBud.Width)
        txtWidth.Add("MTDPerc", MTDPerc.Width)
        txtWidth.Add("MTDVar", MTDVar.Width)
        txtWidth.Add("MTDBudPerc", MTDBudPerc.Left)
        txtWidth.Add("YTDActual", YTDActual.Width)
        txtWidth.Add("YTDBud", YTDBud.Width)
        txtWidth.Add("YTDPerc", YTDPerc.Width)
        txtWidth.Add("YTDVar", YTDVar.Width)
        txtWidth.Add("YTDBudPerc", YTDBudPerc.Left)

        lCurMinor = 0

        txtMTDLabel.Text = "Month of " & BudgetMonth
        ' For example, MonthNumber 3 gives "Month3", the same column name FetchData reads for the
        ' month budget.
        BudgetMonthCol = "Month" & CStr(MonthNumber)


        Dim i As Short
        Dim j As Short
        ' Totals must start at zero for each run. The first index is the minor group (1 to 5); by
        ' how the code uses it, the second is 1 MTD actual, 2 MTD budget, 3 YTD actual, 4 YTD
        ' budget.
        For i = 1 To 5 '1: Revenue, 2: CGS, 3: Expenses, 4: Other Income, 5: Other expense
            For j = 1 To 4  '1: MTD Budget, 2: MTD Actual, 3: YTD Budget,  4: YTD Actual
                mcTotal(i, j) = 0
            Next
        Next
    End Sub

    Private Sub rptGLPLBudget_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        mdMTDActual = u.OverrideNull(Fields.Item("MonthAmount").Value, 0, 2)
        ' The month budget comes from the column named by the month number, so MonthNumber 7 reads
        ' "Month7".
        mdMTDBud = u.OverrideNull(Fields.Item("Month" & MonthNumber).Value, 0, 2)
        mdYTDActual = u.OverrideNull(Fields.Item("YearAmount").Value, 0, 2)
        ' The year-to-date budget is read from the "Month0" column.
        mdYTDBud = u.OverrideNull(Fields.Item("Month0").Value, 0, 2)
        ' The Summary fields hold roll-up amounts, which Detail_Format shows instead of the
        ' account's own amounts when Rollup is 1.
        mdMTDActualRU = u.OverrideNull(Fields.Item("SummaryMTDActual").Value, 0, 2)
        mdMTDBudRU = u.OverrideNull(Fields.Item("SummaryMTDBud").Value, 0, 2)
        mdYTDActualRU = u.OverrideNull(Fields.Item("SummaryYTDActual").Value, 0, 2)
        mdYTDBudRU = u.OverrideNull(Fields.Item("SummaryYTDBud").Value, 0, 2)

        iLevel = u.OverrideNull(Fields.Item("DisplayLevel").Value, 0, 2)
        ' These two values pick the header and footer labels and the mcTotal row that this record
        ' adds to.
        lReadMinor = CInt(Fields.Item("MinorGroup").Value)
        lReadMajor = CInt(Fields.Item("MajorGroup").Value)
        sAccountName = u.OverrideNull(Fields.Item("AccountName").Value)
        ' The Rollup value decides in Detail_Format whether the row shows roll-up or own amounts.
        miRollup = Fields.Item("Rollup").Value
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Each display level indents by 0.2, so level 2 sits 0.4 right of the stored left.
        txtAccountName.Left = lLeft + (Fields.Item("DisplayLevel").Value * 0.2) ' 0 = no indent, 1 = indent.2, 2 = indent .4, etc
        txtAccountName.Text = sAccountName


        ' Controls are reused from row to row. When subaccounts are hidden, widths and positions
        ' keep whatever they were last given.
        If HideSubaccounts = False Then
            ' In summary-subtotal mode each amount column moves 0.2 left per level. The name loses
            ' 0.4 per level: 0.2 for its indent and 0.2 for the columns moving in. At level 2 the
            ' width is lWidth minus 0.8.
            If SummarySubTotal Then
                ' .2 units left is one indent of full roll up sheet
                MTDActual.Left = txtLeft("MTDActual") - (iLevel * 0.2)
                MTDBud.Left = txtLeft("MTDBud") - (iLevel * 0.2)
                MTDPerc.Left = txtLeft("MTDPerc") - (iLevel * 0.2)
                MTDVar.Left = txtLeft("MTDVar") - (iLevel * 0.2)
                MTDBudPerc.Left = txtLeft("MTDBudPerc") - (iLevel * 0.2)
                YTDActual.Left = txtLeft("YTDActual") - (iLevel * 0.2)
                YTDBud.Left = txtLeft("YTDBud") - (iLevel * 0.2)
                YTDPerc.Left = txtLeft("YTDPerc") - (iLevel * 0.2)
                YTDVar.Left = txtLeft("YTDVar") - (iLevel * 0.2)
                YTDBudPerc.Left = txtLeft("YTDBudPerc") - (iLevel * 0.2)

                txtAccountName.Width = lWidth - (iLevel * 0.4)


            Else
                ' Otherwise the name only shrinks by its own indent, so its right edge stays put.
                txtAccountName.Width = lWidth - (iLevel * 0.2)
            End If

        End If
        Detail.Visible = True
        ' Roll-up rows are bolded only when subaccounts are shown.
        If miRollup = 1 Then
            If HideSubaccounts = False Then
                ' Each amount font is built from the account-name font just set, so every box
                ' takes its family and size.
                txtAccountName.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                MTDActual.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                MTDBud.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                MTDPerc.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                MTDVar.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                MTDBudPerc.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                YTDActual.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                YTDBud.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                YTDPerc.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                YTDVar.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                YTDBudPerc.Font = New Font(txtAccountName.Font, FontStyle.Bold)
            End If

            ' Without summary subtotals or hidden subaccounts, a roll-up row shows only its name;
            ' its amounts stay hidden.
            If SummarySubTotal Or HideSubaccounts = True Then

                MTDActual.Visible = True
                MTDBud.Visible = True
                MTDPerc.Visible = True
                MTDVar.Visible = True
                MTDBudPerc.Visible = True
                YTDActual.Visible = True
                YTDBud.Visible = True
                YTDPerc.Visible = True
                YTDVar.Visible = True
                YTDBudPerc.Visible = True

            Else

                MTDActual.Visible = False
                MTDBud.Visible = False
                MTDPerc.Visible = False
                MTDVar.Visible = False
                MTDBudPerc.Visible = False
                YTDActual.Visible = False
                YTDBud.Visible = False
                YTDPerc.Visible = False
                YTDVar.Visible = False
                YTDBudPerc.Visible = False
            End If

            ' Values are assigned even when the boxes are hidden.
            MTDActual.Value = mdMTDActualRU
            MTDBud.Value = mdMTDBudRU
            MTDVar.Value = mdMTDActualRU - mdMTDBudRU
            MTDBudPerc.Text = u.PercentageString(mdMTDBudRU, MTDBudgetSales, 0, "")
            MTDPerc.Text = u.PercentageString(mdMTDActualRU, MTDActualSales, 0, "")

            YTDActual.Value = mdYTDActualRU
            YTDBud.Value = mdYTDBudRU
            YTDVar.Value = mdYTDActualRU - mdYTDBudRU
            YTDBudPerc.Text = u.PercentageString(mdYTDBudRU, YTDBudgetSales, 0, "")
            YTDPerc.Text = u.PercentageString(mdYTDActualRU, YTDActualSales, 0, "")

            ' With subaccounts hidden, the roll-up amounts replace the row's own amounts so they
            ' are what gets added to mcTotal below. When subaccounts are shown, a roll-up row adds
            ' its own fetched amounts instead.
            If HideSubaccounts Then
                mdMTDActual = mdMTDActualRU
                mdMTDBud = mdMTDBudRU
                mdYTDActual = mdYTDActualRU
                mdYTDBud = mdYTDBudRU
            End If

        Else 'Not miRollup = 1 
            ' Font and visibility must be reset here, because a previous roll-up row would
            ' otherwise leave these reused controls bold or hidden.
            txtAccountName.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDActual.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDBud.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDPerc.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDVar.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDBudPerc.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            YTDActual.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            YTDBud.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            YTDPerc.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            YTDVar.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            YTDBudPerc.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            MTDActual.Visible = True
            MTDBud.Visible = True
            MTDPerc.Visible = True
            MTDBudPerc.Visible = True
            MTDVar.Visible = True
            YTDActual.Visible = True
            YTDBud.Visible = True
            YTDPerc.Visible = True
            YTDVar.Visible = True
            YTDBudPerc.Visible = True

            MTDActual.Value = mdMTDActual
            MTDBud.Value = mdMTDBud
            MTDVar.Value = mdMTDActual - mdMTDBud
            MTDBudPerc.Text = u.PercentageString(mdMTDBud, MTDBudgetSales, 0, "")
            MTDPerc.Text = u.PercentageString(mdMTDActual, MTDActualSales, 0, "")
            YTDActual.Value = mdYTDActual
            YTDBud.Value = mdYTDBud
            YTDVar.Value = mdYTDActual - mdYTDBud
            YTDBudPerc.Text = u.PercentageString(mdYTDBud, YTDBudgetSales, 0, "")
            YTDPerc.Text = u.PercentageString(mdYTDActual, YTDActualSales, 0, "")
        End If

        ' The current group is updated after the row is formatted, so the footers, which format
        ' after a group's last row, see the group just finished.
        lCurMinor = lReadMinor
        lCurMajor = lReadMajor
        ' For example, two rows in minor group 3 with MTD actual 100 and 250 leave mcTotal(3, 1)
        ' at 350.
        mcTotal(lCurMinor, 1) = mcTotal(lCurMinor, 1) + mdMTDActual
        mcTotal(lCurMinor, 2) = mcTotal(lCurMinor, 2) + mdMTDBud
        mcTotal(lCurMinor, 3) = mcTotal(lCurMinor, 3) + mdYTDActual
        mcTotal(lCurMinor, 4) = mcTotal(lCurMinor, 4) + mdYTDBud

    End Sub

    ''' <summary>
    ''' lReadMinor already holds the first record of the new group, set by FetchData.
    ''' </summary>
    Private Sub MinorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupHeader.Format
        Select Case lReadMinor
            Case 1
                txtMinorHeaderLabel.Text = "Revenues"
            Case 2
                txtMinorHeaderLabel.Text = "Cost of Sales"
            Case 3
                txtMinorHeaderLabel.Text = "Expenses"
            Case 4
                txtMinorHeaderLabel.Text = "Other Income"
            Case 5
                txtMinorHeaderLabel.Text = "Other Expense"



        End Select
    End Sub

    Private Sub MajorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupHeader.Format
        ' Only major groups 1 and 3 get a header; any other value, such as 2, hides it.
        Select Case Fields.Item("MajorGroup").Value
            Case 1
                txtMajorHeaderLabel.Text = "Ordinary Income/Expense"
                MajorGroupHeader.Visible = True
            Case 3
                txtMajorHeaderLabel.Text = "Other Income/Expense"
                MajorGroupHeader.Visible = True
            Case Else
                MajorGroupHeader.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' mcTotal is not cleared between groups, so each minor number's totals accumulate over the
    ''' whole run.
    ''' </summary>
    Private Sub MinorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupFooter.Format
        Select Case lCurMinor
            Case 1
                txtMinorFooterLabel.Text = "Total Revenues"
            Case 2
                txtMinorFooterLabel.Text = "Total Cost of Sales"
            Case 3
                txtMinorFooterLabel.Text = "Total Expenses"
            Case 4
                txtMinorFooterLabel.Text = "Total Other Income"
            Case 5
                txtMinorFooterLabel.Text = "Total Other Expenses"
        End Select

        MTDActualMI.Value = mcTotal(lCurMinor, 1)

        MTDBudMI.Value = mcTotal(lCurMinor, 2)
        MTDVarMI.Value = mcTotal(lCurMinor, 1) - mcTotal(lCurMinor, 2)
        ' Percentages are set through Text, matching the note against using Value on calculated
        ' fields.
        MTDPercMI.Text = u.PercentageString(mcTotal(lCurMinor, 1), MTDActualSales, 0, "") 'Please don't use .Value on Calculated fields.
        MTDBudPercMI.Text = u.PercentageString(mcTotal(lCurMinor, 2), MTDBudgetSales, 0, "")

        YTDActualMI.Value = mcTotal(lCurMinor, 3)
        YTDBudMI.Value = mcTotal(lCurMinor, 4)
        YTDVarMI.Value = mcTotal(lCurMinor, 3) - mcTotal(lCurMinor, 4)
        YTDPercMI.Text = u.PercentageString(mcTotal(lCurMinor, 3), YTDActualSales, 0, "")
        YTDBudPercMI.Text = u.PercentageString(mcTotal(lCurMinor, 4), YTDBudgetSales, 0, "")

    End Sub

    Private Sub MajorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupFooter.Format
        ' Subtotals by lCurMajor: 1 lCurMajor = Gross Profit = (Revenues - CGS).
        '                            2 lCurMajor = Net Ordinary Income = (Revenues - CGS - Expenses)
        '                            3 lCurMajor = Net Other Income = (OtherIncome - OtherExpense


        Dim cMajor(4) As Double ' used to temporarily store balance for Major Group (Gross Profit or Net Ordinary Income

        ' For example, with MTD revenue 1000 and cost of sales 400, case 1 gives Gross Profit 600;
        ' with expenses of 300, case 2 gives 300. Any other lCurMajor leaves cMajor at zero and
        ' the footer's visibility as it was before.
        Select Case lCurMajor
            Case 1
                MajorGroupFooter.Visible = True
                cMajor(1) = mcTotal(1, 1) - mcTotal(2, 1)
                cMajor(2) = mcTotal(1, 2) - mcTotal(2, 2)
                cMajor(3) = mcTotal(1, 3) - mcTotal(2, 3)
                cMajor(4) = mcTotal(1, 4) - mcTotal(2, 4)
                txtMajorFooterLabel.Text = "Gross Profit"
            Case 2
                MajorGroupFooter.Visible = True
                txtMajorFooterLabel.Text = "Net Ordinary Income"
                cMajor(1) = mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1)
                cMajor(2) = mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2)
                cMajor(3) = mcTotal(1, 3) - mcTotal(2, 3) - mcTotal(3, 3)
                cMajor(4) = mcTotal(1, 4) - mcTotal(2, 4) - mcTotal(3, 4)
            Case 3
                MajorGroupFooter.Visible = True
                txtMajorFooterLabel.Text = "Net Other Income"
                cMajor(1) = mcTotal(4, 1) - mcTotal(5, 1)
                cMajor(2) = mcTotal(4, 2) - mcTotal(5, 2)
                cMajor(3) = mcTotal(4, 3) - mcTotal(5, 3)
                cMajor(4) = mcTotal(4, 4) - mcTotal(5, 4)
        End Select

        ' cMajor uses the same column order as mcTotal: 1 MTD actual, 2 MTD budget, 3 YTD actual,
        ' 4 YTD budget.
        MTDActualMJ.Value = cMajor(1)
        MTDBudMJ.Value = cMajor(2)
        MTDVarMJ.Value = cMajor(1) - cMajor(2)
        MTDBudPercMJ.Text = u.PercentageString(cMajor(2), MTDBudgetSales, 0, "")
        MTDPercMJ.Text = u.PercentageString(cMajor(1), MTDActualSales, 0, "")
        YTDActualMJ.Value = cMajor(3)
        YTDBudMJ.Value = cMajor(4)
        YTDVarMJ.Value = cMajor(3) - cMajor(4)
        YTDPercMJ.Text = u.PercentageString(cMajor(3), YTDActualSales, 0, "")
        YTDBudPercMJ.Text = u.PercentageString(cMajor(4), YTDBudgetSales, 0, "")
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' Net income is revenues less cost of sales and expenses, plus other income, less other
        ' expense. For example, 1000 − 400 − 300 + 50 − 20 = 330.
        MTDActualGT.Value = mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1) + mcTotal(4, 1) - mcTotal(5, 1)

        MTDBudGT.Value = mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2) + mcTotal(4, 2) - mcTotal(5, 2)
        ' The variance is taken from the grand totals just assigned, so those must be set first.
        MTDVarGT.Value = MTDActualGT.Value - MTDBudGT.Value
        MTDBudPercGT.Text = u.PercentageString(MTDBudGT.Value, MTDBudgetSales, 0, "")
        MTDPercGT.Text = u.PercentageString(MTDActualGT.Value, MTDActualSales, 0, "")
        YTDActualGT.Value = mcTotal(1, 3) - mcTotal(2, 3) - mcTotal(3, 3) + mcTotal(4, 3) - mcTotal(5, 3)
        YTDBudGT.Value = mcTotal(1, 4) - mcTotal(2, 4) - mcTotal(3, 4) + mcTotal(4, 4) - mcTotal(5, 4)
        YTDVarGT.Value = YTDActualGT.Value - YTDBudGT.Value
        YTDBudPercGT.Text = u.PercentageString(YTDBudGT.Value, YTDBudgetSales, 0, "")
        YTDPercGT.Text = u.PercentageString(YTDActualGT.Value, YTDActualSales, 0, "")

    End Sub
End Class
End Namespace
