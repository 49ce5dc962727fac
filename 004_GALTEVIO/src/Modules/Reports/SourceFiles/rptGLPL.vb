' Lays out a profit and loss statement from rows that each carry an account name, an indent level,
' a minor group from 1 to 5, a major group, and period and year-to-date amounts. ReportStart
' records the designer geometry of the text boxes and clears the running totals. Detail_Format
' then indents each row from those saved positions and adds its amounts into mcTotal by minor
' group. Group footers read the group numbers that the last detail row left in lCurMinor and
' lCurMajor, and derive subtotals from mcTotal. The report footer combines all five groups into
' net income, with percentages taken against SalesRange1 for the period and SalesRange2 for year
' to date.
Imports GALTEVIO.Framework

Namespace Modules.Reports.SourceFiles

Partial Public Class rptGLPL
    Inherits GrapeCity.ActiveReports.SectionReport

#Region " Active Reports Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Designer defaults only; ReportStart overwrites these with the actual text box geometry
    ''' before any row is formatted.
    ''' </summary>
    Dim lWidth As Double = 4.5
    Dim lLeft As Double = 0.188
    Dim lAmtLeft As Double
    Dim lAmtWidth As Double
    Dim lYTDAmtLeft As Double
    Dim lYTDAmtWidth As Double

    ''' <summary>
    ''' When set, rollup rows show their rollup amounts, and indented rows also shift both amount
    ''' columns left.
    ''' </summary>
    Public SummarySubTotal As Boolean
    ''' <summary>
    ''' When set, widths and amount positions stay as designed, rollup rows keep their current font,
    ''' and rollup amounts feed the group totals.
    ''' </summary>
    Public HideSubaccounts As Boolean
    ''' <summary>
    ''' Bases for the period and year-to-date percentages; both stay 0 unless the caller sets them
    ''' before the report runs.
    ''' </summary>
    Public SalesRange1 As Double = 0
    Public SalesRange2 As Double = 0

    ''' <summary>
    ''' Group numbers of the most recent detail row, read by the group footers, which format after
    ''' the last row of their group.
    ''' </summary>
    Dim lCurMinor As Integer
    Dim lCurMajor As Integer

    ''' <summary>
    ''' Saving the starting geometry matters because Detail_Format overwrites Left and Width on
    ''' every row; computing from these saved values keeps indentation from compounding across rows.
    ''' </summary>
    Private Sub rptGLPL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        lWidth = txtAccountName.Width
        lLeft = txtAccountName.Left

        lAmtLeft = txtPeriodAmount.Left
        lAmtWidth = txtPeriodAmount.Width

        lYTDAmtLeft = txtYTDAmount.Left
        lYTDAmtWidth = txtYTDAmount.Width

        ' Only indices 1 to 5 and 1 to 2 are used, so index 0 of each dimension is left alone.
        mcTotal(1, 1) = 0 : mcTotal(1, 2) = 0
        mcTotal(2, 1) = 0 : mcTotal(2, 2) = 0
        mcTotal(3, 1) = 0 : mcTotal(3, 2) = 0
        mcTotal(4, 1) = 0 : mcTotal(4, 2) = 0
        mcTotal(5, 1) = 0 : mcTotal(5, 2) = 0

        lCurMinor = 0

    End Sub

    ''' <summary>
    ''' Running totals: the first index is the minor group (1 to 5), and the second is 1 for period
    ''' and 2 for year to date. A MinorGroup outside 0 to 5 raises an index error when its amounts
    ''' are added.
    ''' </summary>
    Dim mcTotal(5, 2) As Double
    Dim u As New GALTEVIO.Framework.Utilities
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Example: DisplayLevel 2 moves the name 0.4 right of lLeft. With SummarySubTotal the name
        ' also narrows by 0.8 and both amount columns move 0.4 left, so deeper rows sit inside
        ' their parents.
        txtAccountName.Left = lLeft + (Me.Fields("DisplayLevel").Value * 0.2)
        If Not HideSubaccounts Then
            If SummarySubTotal Then
                txtPeriodAmount.Left = lAmtLeft - (Me.Fields("DisplayLevel").Value * 0.2)
                txtYTDAmount.Left = lYTDAmtLeft - (Me.Fields("DisplayLevel").Value * 0.2)
                txtAccountName.Width = lWidth - (Me.Fields("DisplayLevel").Value * 0.4)
            Else
                txtAccountName.Width = lWidth - (Me.Fields("DisplayLevel").Value * 0.2)
            End If
        End If
        txtAccountName.Text = Me.Fields("AccountName").Value
        lCurMinor = Me.Fields("MinorGroup").Value
        lCurMajor = Me.Fields("MajorGroup").Value
        Detail.Visible = True
        ' Rows with Rollup = 1 use the PeriodAmountRollup and YTDAmountRollup fields in place of
        ' PeriodAmount and YTDAmount.
        If (Me.Fields("Rollup").Value = 1) Then
            ' Account Rollup Format
            If Not HideSubaccounts Then
                txtAccountName.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                txtPeriodAmount.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                txtYTDAmount.Font = New Font(txtAccountName.Font, FontStyle.Bold)
                txtDetailPecent1.Font = New Font(txtDetailPecent1.Font, FontStyle.Bold)
                txtDetailPecent2.Font = New Font(txtDetailPecent2.Font, FontStyle.Bold)
            End If

            If SummarySubTotal Then
                txtPeriodAmount.Value = Me.Fields("PeriodAmountRollup").Value
                txtYTDAmount.Value = Me.Fields("YTDAmountRollup").Value

                txtPeriodAmount.Visible = True
                txtYTDAmount.Visible = True

                txtDetailPecent1.Visible = True
                txtDetailPecent2.Visible = True
            Else
                txtPeriodAmount.Visible = False
                txtYTDAmount.Visible = False

                txtDetailPecent1.Visible = False
                txtDetailPecent2.Visible = False
            End If

            ' Rollup amounts join the totals only with HideSubaccounts, while non-rollup rows
            ' always do; with subaccounts shown, only non-rollup rows are summed.
            If HideSubaccounts Then
                mcTotal(lCurMinor, 1) += Me.Fields("PeriodAmountRollup").Value
                mcTotal(lCurMinor, 2) += Me.Fields("YTDAmountRollup").Value
            End If
            txtDetailPecent1.Text = u.PercentageString(Me.Fields("PeriodAmountRollup").Value, SalesRange1, 2, "")
            txtDetailPecent2.Text = u.PercentageString(Me.Fields("YTDAmountRollup").Value, SalesRange2, 2, "")

        Else
            ' Non-Rollup Account Format
            txtAccountName.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            ' Fonts and visibility are reset on each non-rollup row because the same controls are
            ' reused for every row, and an earlier rollup row may have left them bold or hidden.
            txtPeriodAmount.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            txtYTDAmount.Font = New Font(txtAccountName.Font, FontStyle.Regular)
            txtDetailPecent1.Font = New Font(txtDetailPecent1.Font, FontStyle.Regular)
            txtDetailPecent2.Font = New Font(txtDetailPecent2.Font, FontStyle.Regular)

            txtPeriodAmount.Visible = True
            txtYTDAmount.Visible = True

            txtDetailPecent1.Visible = True
            txtDetailPecent2.Visible = True

            txtDetailPecent1.Text = u.PercentageString(Me.Fields("PeriodAmount").Value, SalesRange1, 2, "")
            txtDetailPecent2.Text = u.PercentageString(Me.Fields("YTDAmount").Value, SalesRange2, 2, "")
            mcTotal(lCurMinor, 1) += Me.Fields("PeriodAmount").Value
            mcTotal(lCurMinor, 2) += Me.Fields("YTDAmount").Value
        End If

    End Sub


    ''' <summary>
    ''' Reads the group from the current record, which at header time is the first row of the new
    ''' group.
    ''' </summary>
    Private Sub MinorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupHeader.Format
        ' Minor Group Header (Revenues, Expenses, etc.)
        Select Case Me.Fields("MinorGroup").Value
        Case 1 : txtMinorHeaderLabel.Text = "Revenues"
        Case 2 : txtMinorHeaderLabel.Text = "Cost of Sales"
        Case 3 : txtMinorHeaderLabel.Text = "Expenses"
        Case 4 : txtMinorHeaderLabel.Text = "Other Income"
        Case 5 : txtMinorHeaderLabel.Text = "Other Expense"
        End Select
    End Sub

    Private Sub MinorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupFooter.Format
        ' Uses lCurMinor rather than Fields because the footer formats after the group's last
        ' detail row, which set it.
        Select Case lCurMinor
        Case 1 : txtMinorFooterLabel.Text = "Total Revenues"
        Case 2 : txtMinorFooterLabel.Text = "Total Cost of Sales"
        Case 3 : txtMinorFooterLabel.Text = "Total Expenses"
        Case 4 : txtMinorFooterLabel.Text = "Total Other Income"
        Case 5 : txtMinorFooterLabel.Text = "Total Other Expenses"
        End Select

        ' The minor footer shows the accumulated group total itself and that total's share of each
        ' sales base.
        txtMinorPercent1.Text = u.PercentageString(mcTotal(lCurMinor, 1), SalesRange1, 2, "")
        txtMinorPercent2.Text = u.PercentageString(mcTotal(lCurMinor, 2), SalesRange2, 2, "")
        txtMinorPeriodAmount.Value = mcTotal(lCurMinor, 1)
        txtMinorYTDAmount.Value = mcTotal(lCurMinor, 2)

    End Sub


    ''' <summary>
    ''' Major groups other than 1 and 3 suppress this header entirely.
    ''' </summary>
    Private Sub MajorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupHeader.Format
        Select Case Me.Fields("MajorGroup").Value
        Case 1
            txtMajorHeaderLabel.Text = "Ordinary Income/Expense"
            MajorGroupHeader.Visible = True
            txtMajorPeriodAmount.Text = FormatNumber(mcTotal(3, 2), 2, TriState.False, TriState.True)
        Case 3
            txtMajorHeaderLabel.Text = "Other Income/Expense"
            txtMajorPeriodAmount.Text = FormatNumber(mcTotal(3, 2), 2, TriState.False, TriState.True)
            MajorGroupHeader.Visible = True
        Case Else
            MajorGroupHeader.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Example: Revenues 1000 and Cost of Sales 400 give Gross Profit 600. With Expenses 300, Net
    ''' Ordinary Income is 300. Other Income 50 and Other Expense 20 give Net Other Income 30.
    ''' </summary>
    Private Sub MajorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupFooter.Format
        Select Case lCurMajor
        Case 1
            MajorGroupFooter.Visible = True
            txtMajorFooterLabel.Text = "Gross Profit"
            txtMajorPeriodAmount.Value = (mcTotal(1, 1) - mcTotal(2, 1))
            txtMajorYTDAmount.Value = (mcTotal(1, 2) - mcTotal(2, 2))
            txtMajorPercent1.Text = u.PercentageString(mcTotal(1, 1) - mcTotal(2, 1), SalesRange1, 2, "")
            txtMajorPercent2.Text = u.PercentageString(mcTotal(1, 2) - mcTotal(2, 2), SalesRange2, 2, "")
        Case 2
            MajorGroupFooter.Visible = True
            txtMajorFooterLabel.Text = "Net Ordinary Income"
            txtMajorPeriodAmount.Value = (mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1))
            txtMajorYTDAmount.Value = (mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2))
            txtMajorPercent1.Text = u.PercentageString(mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1), SalesRange1, 2, "")
            txtMajorPercent2.Text = u.PercentageString(mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2), SalesRange2, 2, "")
        Case 3
            MajorGroupFooter.Visible = True
            txtMajorFooterLabel.Text = "Net Other Income"
            txtMajorPeriodAmount.Value = (mcTotal(4, 1) - mcTotal(5, 1))
            txtMajorYTDAmount.Value = (mcTotal(4, 2) - mcTotal(5, 2))
            txtMajorPercent1.Text = u.PercentageString(mcTotal(4, 1) - mcTotal(5, 1), SalesRange1, 2, "")
            txtMajorPercent2.Text = u.PercentageString(mcTotal(4, 2) - mcTotal(5, 2), SalesRange2, 2, "")
        End Select
    End Sub

    ''' <summary>
    ''' With the example totals above, net income is 1000 - 400 - 300 + 50 - 20 = 330. The same
    ''' formula runs separately on the period totals (index 1) and the year-to-date totals (index
    ''' 2).
    ''' </summary>
    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        txtNIPeriod.Value = (mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1) + mcTotal(4, 1) - mcTotal(5, 1))
        txtNIYTD.Value = (mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2) + mcTotal(4, 2) - mcTotal(5, 2))
        txtGrandPercent1.Text = u.PercentageString((mcTotal(1, 1) - mcTotal(2, 1) - mcTotal(3, 1) + mcTotal(4, 1) - mcTotal(5, 1)), SalesRange1, 2, "")
        txtGrandPercent2.Text = u.PercentageString((mcTotal(1, 2) - mcTotal(2, 2) - mcTotal(3, 2) + mcTotal(4, 2) - mcTotal(5, 2)), SalesRange2, 2, "")
    End Sub

End Class

End Namespace
