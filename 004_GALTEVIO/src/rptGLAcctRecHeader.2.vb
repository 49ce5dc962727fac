' Hides label and value pairs in the summary header whose totals are zero and closes the gap they
' leave by moving the controls below them upward. hideSummaryFields decides which pairs to hide,
' and adjustControlTops does the moving within the SummaryHeader section. Each hide shifts the
' section's controls before the next pair is measured, so the order of the checks matters.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Partial Public Class rptGLAcctRecHeader
    Inherits Reports.Framework.ActiveReportBase

    Private Sub hideSummaryFields()

        Dim dblNewHeight As Double = 0
        Dim dblNewTop As Double = 0

        ' The two "other" totals are hidden together, and only when both are zero; if either is
        ' nonzero, both rows stay.
        If txtOtherDecreasesTotal.Value = 0 And txtOtherIncreasesTotal.Value = 0 Then
            lblOtherDecreasesTotal.Visible = False
            txtOtherDecreasesTotal.Visible = False
            ' The gap equals the smaller of the two heights, and the threshold is the larger of
            ' the two Tops. For example, a label at Top 1.0 with height 0.2 and a textbox at Top
            ' 1.05 with height 0.25 give threshold 1.05 and shift 0.2, so a control at 1.3 moves
            ' to 1.1.
            dblNewHeight = IIf(lblOtherDecreasesTotal.Height < txtOtherDecreasesTotal.Height, lblOtherDecreasesTotal.Height, txtOtherDecreasesTotal.Height)
            dblNewTop = IIf(lblOtherDecreasesTotal.Top > txtOtherDecreasesTotal.Top, lblOtherDecreasesTotal.Top, txtOtherDecreasesTotal.Top)

            adjustControlTops(dblNewTop, dblNewHeight, SummaryHeader)

            lblOtherIncreasesTotal.Visible = False
            txtOtherIncreasesTotal.Visible = False
            dblNewHeight = IIf(lblOtherIncreasesTotal.Height < txtOtherIncreasesTotal.Height, lblOtherIncreasesTotal.Height, txtOtherIncreasesTotal.Height)
            dblNewTop = IIf(lblOtherIncreasesTotal.Top > txtOtherIncreasesTotal.Top, lblOtherIncreasesTotal.Top, txtOtherIncreasesTotal.Top)

            adjustControlTops(dblNewTop, dblNewHeight, SummaryHeader)

        End If
        ' This pair's Top is read after any earlier shifts, so the threshold reflects the
        ' already-compacted layout.
        If txtClearedOpeningTransactionsSummary.Value = 0 Then
            lblClearedOpeningTransactionsSummary.Visible = False
            txtClearedOpeningTransactionsSummary.Visible = False
            dblNewHeight = IIf(lblClearedOpeningTransactionsSummary.Height < txtClearedOpeningTransactionsSummary.Height, lblClearedOpeningTransactionsSummary.Height, txtClearedOpeningTransactionsSummary.Height)
            dblNewTop = IIf(lblClearedOpeningTransactionsSummary.Top > txtClearedOpeningTransactionsSummary.Top, lblClearedOpeningTransactionsSummary.Top, txtClearedOpeningTransactionsSummary.Top)

            adjustControlTops(dblNewTop, dblNewHeight, SummaryHeader)

        End If
        If txtUnclearedOpeningTransactionsSummary.Value = 0 Then
            lblUnclearedOpeningTransactionsSummary.Visible = False
            txtUnclearedOpeningTransactionsSummary.Visible = False
            dblNewHeight = IIf(lblUnclearedOpeningTransactionsSummary.Height < txtUnclearedOpeningTransactionsSummary.Height, lblUnclearedOpeningTransactionsSummary.Height, txtUnclearedOpeningTransactionsSummary.Height)
            dblNewTop = IIf(lblUnclearedOpeningTransactionsSummary.Top > txtUnclearedOpeningTransactionsSummary.Top, lblUnclearedOpeningTransactionsSummary.Top, txtUnclearedOpeningTransactionsSummary.Top)

            adjustControlTops(dblNewTop, dblNewHeight, SummaryHeader)

        End If
        If txtRemainingOpeningTransactionsSummary.Value = 0 Then
            lblRemainingOpeningTransactionsSummary.Visible = False
            txtRemainingOpeningTransactionsSummary.Visible = False
            dblNewHeight = IIf(lblRemainingOpeningTransactionsSummary.Height < txtRemainingOpeningTransactionsSummary.Height, lblRemainingOpeningTransactionsSummary.Height, txtRemainingOpeningTransactionsSummary.Height)
            dblNewTop = IIf(lblRemainingOpeningTransactionsSummary.Top > txtRemainingOpeningTransactionsSummary.Top, lblRemainingOpeningTransactionsSummary.Top, txtRemainingOpeningTransactionsSummary.Top)

            adjustControlTops(dblNewTop, dblNewHeight, SummaryHeader)

        End If

    End Sub

    ''' <summary>
    ''' Moves every control in the section whose Top is strictly above the threshold up by the
    ''' adjustment; controls at or above the threshold position, including the hidden pair itself,
    ''' stay where they are.
    ''' </summary>
    Private Sub adjustControlTops(ByVal threshold As Double, ByVal adjustment As Double, ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section)

        For Each control In section.Controls
            If control.Top > threshold Then
                control.Top = control.Top - adjustment
            End If
        Next

    End Sub

End Class
