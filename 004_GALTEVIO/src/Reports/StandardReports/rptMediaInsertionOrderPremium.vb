' Adjusts the premium insertion-order report's layout when it starts, using two public fields that
' must be set before ReportStart fires.
Namespace Reports.StandardReports
Public Class rptMediaInsertionOrderPremium
	Public premiumCount As Long = 0
	Public resizeControls As Boolean = False

	Private Sub rptMediaInsertionOrderPremium_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
		' With the default of 0, or a count of 1, the group footer stays hidden.
		If premiumCount > 1 Then
			GroupFooter1.Visible = True
		Else
			GroupFooter1.Visible = False
		End If

		If resizeControls = True Then
			txtPremiumID.Width = 3.46
			txtGrossAmount.Left = txtPremiumID.Left + txtPremiumID.Width
			txtNetAmount.Left = txtGrossAmount.Left + txtGrossAmount.Width

			' The group totals copy the shifted Left values so they stay under their columns.
			txtGrossAmountGroup.Left = txtGrossAmount.Left
			txtNetAmountGroup.Left = txtNetAmount.Left
		End If
	End Sub
End Class
End Namespace
