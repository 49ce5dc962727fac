' Builds a two-period profit-and-loss comparison on ActiveReports section events. ReportStart
' records the designed positions of the name and amount boxes and clears the running totals.
' FetchData reads each row's display level and rollup flag, and Detail_Format uses them to indent,
' style and fill the line while adding amounts into per-minor-group totals. The group footers and
' the report footer derive subtotals, gross profit, net ordinary income, net other income and net
' income from those shared totals. Callers set the range labels, the SalesRange divisors and the
' two display flags before the report runs.
Namespace Modules.Reports.SourceFiles
Public Class rptGLPLCompare
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' Both defaults are replaced in ReportStart by the designed geometry of txtAccountName.
    ''' </summary>
    Private lWidth As Double = 4.5
    Private lLeft As Double = 0.188
    Private lAmt1Left As Double
    Private lAmt1Width As Double
    Private lAmt2Left As Double
    Private lAmt2Width As Double
    Private lDiffLeft As Double
    Private lDiffWidth As Double
    ''' <summary>
    ''' Set per row in FetchData and read in Detail_Format for the width and amount-column offsets.
    ''' </summary>
    Private lDisplayLevel As Double
    Private lRollup As Short
    Public SummarySubTotal As Boolean
    Public HideSubaccounts As Boolean
    Public SalesRange1 As Double = 0
    Public SalesRange2 As Double = 0
    Private lCurMinor As Integer
    Private lCurMajor As Integer
    ''' <summary>
    ''' Indexed by minor group and period column (1 or 2); rows 1 to 5 hold totals, and a MinorGroup
    ''' above 5 raises an index exception when added.
    ''' </summary>
    Private mcTotal(5, 2) As Double
    Private u As New GALTEVIO.Framework.Utilities
    Public Range1 As String
    Public Range2 As String

    Private Sub rptGLPL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' Base geometry is captured once so each row's offsets are computed from the design values
        ' rather than compounding row after row.
        lWidth = txtAccountName.Width
        lLeft = txtAccountName.Left

        lAmt1Left = txtAmount1.Left
        lAmt1Width = txtAmount1.Width

        lAmt2Left = txtAmount2.Left
        lAmt2Width = txtAmount2.Width

        lDiffLeft = txtAmountDiff.Left
        lDiffWidth = txtAmountDiff.Width

        ' Clearing here restarts totals if the same instance is run again.
        mcTotal(1, 1) = 0
        mcTotal(1, 2) = 0
        mcTotal(2, 1) = 0
        mcTotal(2, 2) = 0
        mcTotal(3, 1) = 0
        mcTotal(3, 2) = 0
        mcTotal(4, 1) = 0
        mcTotal(4, 2) = 0
        mcTotal(5, 1) = 0
        mcTotal(5, 2) = 0

        lCurMinor = 0
        txtRangeHeader1.Text = Range1
        txtRangeHeader2.Text = Range2
    End Sub

    Private Sub rptGLPLCompare_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        lDisplayLevel = Fields("DisplayLevel").Value
        lRollup = Fields("Rollup").Value
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sDetail As String

        ' Each display level moves the name 0.2 right; with lLeft 0.188, level 2 gives 0.588.
        txtAccountName.Left = lLeft + (Fields("DisplayLevel").Value * 0.2)
        If HideSubaccounts <> True Then
            ' In subtotal mode the amount columns also shift 0.2 left per level, so the name
            ' narrows by 0.4 per level; level 3 narrows it by 1.2. Otherwise it narrows 0.2 per
            ' level, keeping its right edge fixed.
            If SummarySubTotal = True Then
                txtAmount1.Left = lAmt1Left - (lDisplayLevel * 0.2)
                txtAmount2.Left = lAmt2Left - (lDisplayLevel * 0.2)
                txtAmountDiff.Left = lDiffLeft - (lDisplayLevel * 0.2)
                txtAccountName.Width = lWidth - (lDisplayLevel * 0.4)
            Else
                txtAccountName.Width = lWidth - (lDisplayLevel * 0.2)
            End If
        End If
        ' Kept in fields because the group footers format after the group value has moved on, and
        ' they need the group just closed.
        lCurMinor = CInt(Fields("MinorGroup").Value)
        lCurMajor = CInt(Fields("MajorGroup").Value)
        txtAccountName.Text = Fields("AccountName").Value
        sDetail = Fields("AccountName").Value
        Detail.Visible = True
        ' With subaccounts hidden, rollup rows feed the totals with their rollup amounts. When
        ' subaccounts show, rollup rows are only bolded, and the totals come from the non-rollup
        ' rows below.
        If lRollup = 1 Then
            If HideSubaccounts = True Then
                mcTotal(lCurMinor, 1) = mcTotal(lCurMinor, 1) + Fields("Amount1Rollup").Value
                mcTotal(lCurMinor, 2) = mcTotal(lCurMinor, 2) + Fields("Amount2Rollup").Value
            Else
                txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                ' Each font derives from txtAccountName.Font after it was made bold, so all boxes
                ' share that family and size.
                txtAmount1.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                txtAmount2.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                txtAmountDiff.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                txtDetailPecent1.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
                txtDetailPecent2.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
            End If
            ' Without subtotal mode a rollup row prints only its name.
            If SummarySubTotal = True Then
                txtAmount1.Value = Fields("Amount1Rollup").Value
                txtAmount2.Value = Fields("Amount2Rollup").Value
                txtAmount1.Visible = True
                txtAmount2.Visible = True
                txtAmountDiff.Visible = True
                txtDetailPecent1.Visible = True
                txtDetailPecent2.Visible = True
                txtDetailPecent1.Text = u.PercentageString(Fields("Amount1Rollup").Value, SalesRange1, 2, "")
                txtDetailPecent2.Text = u.PercentageString(Fields("Amount2Rollup").Value, SalesRange2, 2, "")
                ' The difference is second period minus first: 1200 and 1500 give 300.
                txtAmountDiff.Value = Fields("Amount2Rollup").Value - Fields("Amount1Rollup").Value
            Else
                txtAmount1.Visible = False
                txtAmount2.Visible = False
                txtAmountDiff.Visible = False
                txtDetailPecent1.Visible = False
                txtDetailPecent2.Visible = False
            End If
        Else
            ' Controls keep their last formatting between rows, so ordinary rows must reset the
            ' bold that a preceding rollup row set.
            txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtAmount1.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtAmount2.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtAmountDiff.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtDetailPecent1.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtDetailPecent2.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)

            txtAmount1.Visible = True
            txtAmount2.Visible = True
            txtAmountDiff.Visible = True
            txtDetailPecent1.Visible = True
            txtDetailPecent2.Visible = True
            txtDetailPecent1.Text = u.PercentageString(Fields("Amount1").Value, SalesRange1, 2, "")
            txtDetailPecent2.Text = u.PercentageString(Fields("Amount2").Value, SalesRange2, 2, "")
            txtAmountDiff.Value = Fields("Amount2").Value - Fields("Amount1").Value
            ' Only these rows reach mcTotal when subaccounts show, which makes the footers'
            ' arithmetic rest on leaf amounts.
            mcTotal(lCurMinor, 1) = mcTotal(lCurMinor, 1) + Fields("Amount1").Value
            mcTotal(lCurMinor, 2) = mcTotal(lCurMinor, 2) + Fields("Amount2").Value
        End If
    End Sub

    Private Sub MinorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupHeader.Format
        ' A code outside 1 to 5 leaves the label text from the previous group.
        Select Case Fields("MinorGroup").Value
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

    Private Sub MinorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupFooter.Format
        ' lCurMinor still holds the last detail row's group, which is the group this footer
        ' closes.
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
        txtMinorAmount1.Value = mcTotal(lCurMinor, 1)
        txtMinorAmount2.Value = mcTotal(lCurMinor, 2)
        ' Subtotal percents pass the accumulated amount with its period's SalesRange, the same way
        ' detail rows do.
        txtMinorPercent1.Text = u.PercentageString(mcTotal(lCurMinor, 1), SalesRange1, 2, "")
        txtMinorPercent2.Text = u.PercentageString(mcTotal(lCurMinor, 2), SalesRange2, 2, "")
        txtMinorAmountDiff.Value = mcTotal(lCurMinor, 2) - mcTotal(lCurMinor, 1)
    End Sub

    Private Sub MajorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupHeader.Format
        ' Major group 2 has no header; only groups 1 and 3 print one.
        Select Case Fields("MajorGroup").Value
            Case 1
                txtMajorHeaderLabel.Text = "Ordinary Income/Expense"
                MajorGroupHeader.Visible = True
                txtMajorAmount1.Value = mcTotal(3, 2)
            Case 3
                txtMajorHeaderLabel.Text = "Other Income/Expense"
                txtMajorAmount1.Value = mcTotal(3, 2)
                MajorGroupHeader.Visible = True
            Case Else
                MajorGroupHeader.Visible = False
        End Select
    End Sub

    Private Sub MajorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupFooter.Format
        Dim lAmt1 As Double
        Dim lAMt2 As Double
        ' Gross Profit is revenues minus cost of sales: 10000 and 4000 give 6000. Net ordinary
        ' income also subtracts expenses, so 3000 of expenses gives 3000. Any other group code
        ' leaves both amounts at 0 and the label and visibility as last set.
        Select Case lCurMajor
            Case 1
                MajorGroupFooter.Visible = True
                lAmt1 = mcTotal(1, 1) - mcTotal(2, 1)
                lAMt2 = (mcTotal(1, 2) - mcTotal(2, 2))
                txtMajorFooterLabel.Text = "Gross Profit"
            Case 2
                MajorGroupFooter.Visible = True
                txtMajorFooterLabel.Text = "Net Ordinary Income"
                lAmt1 = mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1)
                lAMt2 = (mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2))
            Case 3
                MajorGroupFooter.Visible = True
                txtMajorFooterLabel.Text = "Net Other Income"
                ' Other income minus other expense, e.g. 500 and 200 give 300.
                lAmt1 = mcTotal(4, 1) - mcTotal(5, 1)
                lAMt2 = mcTotal(4, 2) - mcTotal(5, 2)
        End Select
        txtMajorAmount1.Value = lAmt1
        txtMajorAmount2.Value = lAMt2
        txtMajorPercent1.Text = u.PercentageString(lAmt1, SalesRange1, 2, "")
        txtMajorPercent2.Text = u.PercentageString(lAMt2, SalesRange2, 2, "")
        txtMajorAmountDiff.Value = lAMt2 - lAmt1
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        Dim lAmt1 As Double
        Dim lAMt2 As Double
        ' Net income combines all five groups: 10000 - 4000 - 3000 + 500 - 200 gives 3300. It
        ' relies on every detail row having been added into mcTotal before the footer formats.
        lAmt1 = mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1) + mcTotal(4, 1) - mcTotal(5, 1)
        lAMt2 = mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2) + mcTotal(4, 2) - mcTotal(5, 2)
        txtNIPeriod.Value = lAmt1
        txtNIYTD.Value = lAMt2
        txtGrandPercent1.Text = u.PercentageString(lAmt1, SalesRange1, 2, "")
        txtGrandPercent2.Text = u.PercentageString(lAMt2, SalesRange2, 2, "")
        ' As elsewhere, the difference column is second period minus first.
        txtTotalDiff.Value = lAMt2 - lAmt1
    End Sub

End Class
End Namespace
