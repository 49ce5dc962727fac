' Fills a reconciliation header report in one of two layouts chosen at ReportStart: a summary
' layout of totals, or a detail layout that also attaches four rptGLAcctRecDetail subreports
' listing cleared and uncleared items. Both paths read the same bound fields and reuse the shared
' views dvDecreases and dvIncreases. They filter those views first to cleared rows and then to
' uncleared rows up to EndDate, so the order of those steps matters. Cleared amounts added to
' StartBalance give the bank balance, and uncleared amounts added to that give the book balance.
' In the detail layout, rows whose amounts are zero are then hidden.
Imports System.Math
Imports GrapeCity.ActiveReports

Partial Public Class rptGLAcctRecHeader
    Inherits Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Controls for the other increase and decrease rows and the opening transaction rows; names
    ''' ending in Summary belong to the summary layout and the rest to the detail layout.
    ''' </summary>
    Private WithEvents lblOtherIncreasesTotal As SectionReportModel.Label
    Private WithEvents txtOtherIncreasesTotal As SectionReportModel.TextBox
    Private WithEvents lblOtherIncreases As SectionReportModel.Label
    Private WithEvents txtOtherIncreases As SectionReportModel.TextBox
    Private WithEvents txtOtherDecreases As SectionReportModel.TextBox
    Private WithEvents lblOtherDecreases As SectionReportModel.Label
    Private WithEvents txtClearedOpeningTransactionsSummary As SectionReportModel.TextBox
    Private WithEvents lblClearedOpeningTransactionsSummary As SectionReportModel.Label
    Private WithEvents lblUnclearedOpeningTransactionsSummary As SectionReportModel.Label
    Private WithEvents txtUnclearedOpeningTransactionsSummary As SectionReportModel.TextBox
    Private WithEvents lblClearedOpeningTransactions As SectionReportModel.Label
    Private WithEvents txtUnclearedOpeningTransactions As SectionReportModel.TextBox
    Private WithEvents txtClearedOpeningTransactions As SectionReportModel.TextBox
    Private WithEvents lblUnclearedOpeningTransactions As SectionReportModel.Label
    Private WithEvents lblRemainingOpeningTransactionsSummary As SectionReportModel.Label
    Private WithEvents txtRemainingOpeningTransactionsSummary As SectionReportModel.TextBox
    Private WithEvents lblRemainingOpeningTransactions As SectionReportModel.Label
    Private WithEvents txtRemainingOpeningTransactions As SectionReportModel.TextBox

    ''' <summary>
    ''' PrintFormat decides which sections are shown and which pair of fill and hide routines runs.
    ''' In summary mode Detail is collapsed to zero height so that only the summary header carries
    ''' figures.
    ''' </summary>
    Private Sub rptGLAcctRecSummary_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
        If glCompanyLogo.Length > 0 Then
            reportLogo = glCompanyLogo
        End If
        setLayout(Me, printName, 1, "", 1, ReportHeader, "")
        If PrintFormat = "summary" Then
            SummaryHeader.Visible = True
            PageHeader.Visible = False
            Detail.Height = 0.0F
            setSummaryFields()
            hideSummaryFields()
        Else
            Detail.Visible = True
            setDetailFields()
            hideDetailFieds()
        End If
    End Sub

    ''' <summary>
    ''' Decreases are negated and increases kept as read, so both sides add straight into the
    ''' totals. Each subreport gets its own rptGLAcctRecDetail instance.
    ''' </summary>
    Private Sub setDetailFields()
        Dim decreasesReport As New rptGLAcctRecDetail()
        Dim increasesReport As New rptGLAcctRecDetail()
        Dim unclearedDecreasesReport As New rptGLAcctRecDetail()
        Dim unclearedIncreasesReport As New rptGLAcctRecDetail()
        Dim unclearedDecreases As Decimal = 0
        Dim unclearedIncreases As Decimal = 0

        txtBeginningBalanceDetail.Value = OverrideBlank(Fields("StartBalance").Value, 0.0, "", 2)

        dvDecreases.RowFilter = "SaveCleared = 1"
        ' ToTable copies the rows that pass the current filter into a new table, so this subreport
        ' keeps the cleared rows after RowFilter is changed further down.
        decreasesReport.DataSource = dvDecreases.ToTable.DefaultView
        ' Count is read after the filter is set, so the item count matches the rows handed to the
        ' subreport.
        lblClearedDecreases.Text = localize("|35906|Checks and Payments - |") & dvDecreases.Count.ToString() & localize("|35907| items|")
        decreasesReport.TotalLabel = localize("|35908|Total Checks and Payments|")
        decreasesReport.ShowAsDebit = True
        subClearedDecreases.Report = decreasesReport

        dvIncreases.RowFilter = "SaveCleared = 1"
        lblClearedIncreases.Text = localize("|35909|Deposits and Credits - |") & dvIncreases.Count.ToString() & localize("|35907| items|")
        increasesReport.DataSource = dvIncreases.ToTable.DefaultView
        increasesReport.TotalLabel = localize("|35910|Total Deposits and Credits|")
        subClearedIncreases.Report = increasesReport

        Dim decreases As Decimal = OverrideBlank(Fields("Decreases").Value, 0.0, "", 2)
        Dim otherDecreases As Decimal = OverrideBlank(Fields("OtherDecrease").Value, 0.0, "", 2)
        Dim increases As Decimal = OverrideBlank(Fields("Increases").Value, 0.0, "", 2)
        Dim otherIncreases As Decimal = OverrideBlank(Fields("OtherIncrease").Value, 0.0, "", 2)

        txtOtherDecreases.Value = otherDecreases
        txtOtherIncreases.Value = otherIncreases

        ' Opening cleared is negated, while opening uncleared is kept with its sign as read.
        txtClearedOpeningTransactions.Value = OverrideBlank(Fields("OpeningCleared").Value, 0.0, "", 2) * (-1)
        txtUnclearedOpeningTransactions.Value = OverrideBlank(Fields("OpeningUncleared").Value, 0.0, "", 2)

        ' With Decreases 100, OtherDecrease 10, Increases 250, OtherIncrease 5, OpeningUncleared
        ' 20 and OpeningCleared 30, this is -110 + 255 + 20 - 30 = 135.
        txtClearedTotalDetail.Value = (decreases + otherDecreases) * (-1) + (increases + otherIncreases) + txtUnclearedOpeningTransactions.Value + txtClearedOpeningTransactions.Value

        ' With a StartBalance of 1000, the bank balance in that example is 1135.
        txtBankBalanceDetail.Value = txtBeginningBalanceDetail.Value + txtClearedTotalDetail.Value

        ' The negated opening total feeds only the uncleared total below, not the bank balance.
        txtRemainingOpeningTransactions.Value = OverrideBlank(Fields("OpeningAmountTotal").Value, 0.0, "", 2) * (-1)

        ' Only the decrease filter drops zero amounts. EndDate falls back to today when blank, and
        ' its text from getSQLDate is compared inside a quoted literal.
        dvDecreases.RowFilter = "SaveCleared = 0 AND Amount <> 0 AND TransactionDate <= '" & getSQLDate(OverrideBlank(Fields("EndDate").Value, Date.Today, ""), False) & "'"
        lblUnclearedDecreases.Text = localize("|35906|Checks and Payments - |") & dvDecreases.Count.ToString() & localize("|35907| items|")
        unclearedDecreasesReport.DataSource = dvDecreases.ToTable.DefaultView
        unclearedDecreasesReport.TotalLabel = localize("|35908|Total Checks and Payments|")
        unclearedDecreasesReport.ShowAsDebit = True
        subUnclearedDecreases.Report = unclearedDecreasesReport

        dvIncreases.RowFilter = "SaveCleared = 0 AND TransactionDate <= '" & getSQLDate(OverrideBlank(Fields("EndDate").Value, Date.Today, ""), False) & "'"
        lblUnclearedIncreases.Text = localize("|35909|Deposits and Credits - |") & dvIncreases.Count.ToString() & localize("|35907| items|")
        unclearedIncreasesReport.DataSource = dvIncreases.ToTable.DefaultView
        unclearedIncreasesReport.TotalLabel = localize("|35910|Total Deposits and Credits|")
        subUnclearedIncreases.Report = unclearedIncreasesReport

        ' These loops must follow the uncleared filters so that they sum only uncleared rows. A
        ' stored amount of 40 here adds -40.
        For Each dvData As DataRowView In dvDecreases
            unclearedDecreases = unclearedDecreases + OverrideBlank(dvData("amount"), 0.0, "", 2) * (-1)
        Next

        For Each dvData As DataRowView In dvIncreases
            unclearedIncreases = unclearedIncreases + OverrideBlank(dvData("amount"), 0.0, "", 2)
        Next

        ' Continuing the example, uncleared decreases of -40, uncleared increases of 15 and an
        ' OpeningAmountTotal of 5 give -40 + 15 - 5 = -30.
        txtUnclearedTotalDetail.Value = unclearedDecreases + unclearedIncreases + txtRemainingOpeningTransactions.Value

        ' The book balance is then 1135 - 30 = 1105.
        txtBookBalanceDetail.Value = txtBankBalanceDetail.Value + txtUnclearedTotalDetail.Value
    End Sub

    ''' <summary>
    ''' For each row hidden, adjustControlTops receives the greater Top of its label and textbox and
    ''' the smaller of their two heights.
    ''' </summary>
    Private Sub hideDetailFieds()
        Dim moveUp As Double = 0
        Dim startTop As Double = 0
        ' The two other rows are hidden together only when both values are zero; if either is
        ' non-zero, both stay visible.
        If txtOtherDecreases.Value = 0 And txtOtherIncreases.Value = 0 Then
            lblOtherDecreases.Visible = False
            txtOtherDecreases.Visible = False
            moveUp = IIf(lblOtherDecreases.Height < txtOtherDecreases.Height, lblOtherDecreases.Height, txtOtherDecreases.Height)
            startTop = IIf(lblOtherDecreases.Top > txtOtherDecreases.Top, lblOtherDecreases.Top, txtOtherDecreases.Top)
            adjustControlTops(startTop, moveUp, Detail)
            lblOtherIncreases.Visible = False
            txtOtherIncreases.Visible = False
            moveUp = IIf(lblOtherIncreases.Height < txtOtherIncreases.Height, lblOtherIncreases.Height, txtOtherIncreases.Height)
            startTop = IIf(lblOtherIncreases.Top > txtOtherIncreases.Top, lblOtherIncreases.Top, txtOtherIncreases.Top)
            adjustControlTops(startTop, moveUp, Detail)
        End If

        ' The test is on the signed value, so a negative amount counts as non-zero and keeps the
        ' row.
        If txtClearedOpeningTransactions.Value = 0 Then
            lblClearedOpeningTransactions.Visible = False
            txtClearedOpeningTransactions.Visible = False
            moveUp = IIf(lblClearedOpeningTransactions.Height < txtClearedOpeningTransactions.Height, lblClearedOpeningTransactions.Height, txtClearedOpeningTransactions.Height)
            startTop = IIf(lblClearedOpeningTransactions.Top > txtClearedOpeningTransactions.Top, lblClearedOpeningTransactions.Top, txtClearedOpeningTransactions.Top)
            adjustControlTops(startTop, moveUp, Detail)
        End If

        If txtUnclearedOpeningTransactions.Value = 0 Then
            lblUnclearedOpeningTransactions.Visible = False
            txtUnclearedOpeningTransactions.Visible = False
            moveUp = IIf(lblUnclearedOpeningTransactions.Height < txtUnclearedOpeningTransactions.Height, lblUnclearedOpeningTransactions.Height,
                         txtUnclearedOpeningTransactions.Height)
            startTop = IIf(lblUnclearedOpeningTransactions.Top > txtUnclearedOpeningTransactions.Top, lblUnclearedOpeningTransactions.Top, txtUnclearedOpeningTransactions.Top)
            adjustControlTops(startTop, moveUp, Detail)

        End If

        If txtRemainingOpeningTransactions.Value = 0 Then
            lblRemainingOpeningTransactions.Visible = False
            txtRemainingOpeningTransactions.Visible = False
            moveUp = IIf(lblRemainingOpeningTransactions.Height < txtRemainingOpeningTransactions.Height, lblRemainingOpeningTransactions.Height, txtRemainingOpeningTransactions.Height)
            startTop = IIf(lblRemainingOpeningTransactions.Top > txtRemainingOpeningTransactions.Top, lblRemainingOpeningTransactions.Top, txtRemainingOpeningTransactions.Top)
            adjustControlTops(startTop, moveUp, Detail)
        End If
    End Sub

    ''' <summary>
    ''' Does the same sums as the detail path but holds them in Double and shows the uncleared
    ''' totals in text boxes instead of subreports.
    ''' </summary>
    Private Sub setSummaryFields()
        Dim decreases As Double = 0.0
        Dim increases As Double = 0.0

        dvDecreases.RowFilter = "SaveCleared = 1"
        dvIncreases.RowFilter = "SaveCleared = 1"
        ' &= appends to the label's existing text, so the item suffix is added once for each call.
        Me.lblClearedDecreasesTotal.Text &= " - " & dvDecreases.Count.ToString() & localize("|35907| items|")
        Me.lblClearedIncreasesTotal.Text &= " - " & dvIncreases.Count.ToString() & localize("|35907| items|")
        txtBeginningBalanceSummary.Value = OverrideBlank(Fields("StartBalance").Value, 0.0, "", 2)

        ' Decrease totals are stored already negated, so the cleared total below sums the text
        ' boxes directly and matches the detail formula.
        txtClearedDecreasesTotal.Value = OverrideBlank(Fields("Decreases").Value, 0.0, "", 2) * -1
        txtOtherDecreasesTotal.Value = OverrideBlank(Fields("OtherDecrease").Value, 0.0, "", 2) * -1
        txtClearedIncreasesTotal.Value = OverrideBlank(Fields("Increases").Value, 0.0, "", 2)
        txtOtherIncreasesTotal.Value = OverrideBlank(Fields("OtherIncrease").Value, 0.0, "", 2)

        txtClearedOpeningTransactionsSummary.Value = OverrideBlank(Fields("OpeningCleared").Value, 0.0, "", 2) * -1
        txtUnclearedOpeningTransactionsSummary.Value = OverrideBlank(Fields("OpeningUncleared").Value, 0.0, "", 2)

        ' With the same inputs as the detail example, this is -100 - 10 + 250 + 5 + 20 - 30 = 135.
        txtClearedTotalSummary.Value = txtClearedDecreasesTotal.Value + txtOtherDecreasesTotal.Value + (txtClearedIncreasesTotal.Value + txtOtherIncreasesTotal.Value) + txtUnclearedOpeningTransactionsSummary.Value + txtClearedOpeningTransactionsSummary.Value
        txtBankBalanceSummary.Value = txtBeginningBalanceSummary.Value + txtClearedTotalSummary.Value

        txtRemainingOpeningTransactionsSummary.Value = OverrideBlank(Fields("OpeningAmountTotal").Value, 0.0, "", 2) * -1

        ' These are the same uncleared filters as the detail path. They replace the cleared
        ' filters set above, so the counts and loops below see only uncleared rows.
        dvDecreases.RowFilter = "SaveCleared = 0 AND Amount <> 0 AND TransactionDate <= '" & getSQLDate(OverrideBlank(Fields("EndDate").Value, Date.Today, ""), False) & "'"
        dvIncreases.RowFilter = "SaveCleared = 0 AND TransactionDate <= '" & getSQLDate(OverrideBlank(Fields("EndDate").Value, Date.Today, ""), False) & "'"
        Me.lblUnclearedDecreasesTotal.Text &= " - " & dvDecreases.Count.ToString() & localize("|35907| items|")
        Me.lblUnclearedIncreasesTotal.Text &= " - " & dvIncreases.Count.ToString() & localize("|35907| items|")
        For Each dvData As DataRowView In dvDecreases
            decreases = decreases + OverrideBlank(dvData("amount"), 0.0, "", 2) * -1
        Next
        For Each dvData As DataRowView In dvIncreases
            increases = increases + OverrideBlank(dvData("amount"), 0.0, "", 2)
        Next

        txtUnclearedDecreasesTotal.Value = decreases
        txtUnclearedIncreasesTotal.Value = increases
        ' The negated opening total joins the uncleared sums, and the result is added to the bank
        ' balance to give the book balance.
        txtUnclearedTotalSummary.Value = decreases + increases + txtRemainingOpeningTransactionsSummary.Value
        txtBookBalanceSummary.Value = txtBankBalanceSummary.Value + txtUnclearedTotalSummary.Value
    End Sub

End Class
