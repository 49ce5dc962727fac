' Report detail layout that, for each record, overwrites the estimated hours and labor boxes with
' budget plus change-order totals, formatted to two decimals.
Namespace Reports.StandardReports
Public Class rptBillingWorksheetFFService

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		loadLanguage("{'txtRemaining':{},'txtEstLabor':{},'txtActHrs':{},'txtPercentage':{},'txtAmount':{},'txtService':{},'txtEstHrs':{},'txtActLabor':{},'txtBilled':{}}")
	End Sub

	Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format

		' Both sums are local and recomputed on every detail format, so no total carries over from
		' the previous record.
		Dim TotalHrs As Double = m.OverrideNull(Fields("BudgetHrs").Value, 0, 2) + m.OverrideNull(Fields("COHrs").Value, 0, 2)
		Dim TotalAmt As Double = m.OverrideNull(Fields("BudgetAmt").Value, 0, 2) + m.OverrideNull(Fields("COAmt").Value, 0, 2)

		' Replaces the bound BudgetHrs/BudgetAmt text so estimates include change orders, e.g. 10
		' budget plus 2 CO hours shows 12.
		txtEstHrs.Text = m.FormatNumber(TotalHrs, culture, 2)
		txtEstLabor.Text = m.FormatNumber(TotalAmt, culture, 2)


	End Sub


End Class
End Namespace
