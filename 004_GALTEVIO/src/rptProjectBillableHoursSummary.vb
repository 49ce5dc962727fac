' Prints per-person billable and non-billable hours with percentages, with department and report
' totals, and can insert one benchmark label where the billable percent drops below BenchMarkPct.
' ReportStart measures two row positions and the section heights once. The detail and group footer
' handlers then move controls between those positions and resize sections to fit the label. Both
' handlers share bPrntBenchmark: a detail row that reaches the benchmark raises it, and whichever
' section next prints the label clears it.
Imports System.Math
Imports WjFramework.clsSQL
Imports System.Web.HttpUtility

Partial Public Class rptProjectBillableHoursSummary
    Inherits Reports.Framework.ActiveReportBase

	''' <summary>
	''' Rows normally sit at BenchmarkTop and move to FieldTop when the label shares their section.
	''' </summary>
	Public BenchmarkTop As Single = 0
	Public FieldTop As Single = 0
	''' <summary>
	''' Heights for a row only, a label only, and both; each is a control height plus 0.01.
	''' </summary>
	Public SectHgtDtl As Single = 0
	Public SectHgtSngl As Single = 0
	Public SectHgtBoth As Single = 0
	''' <summary>
	''' When False, the group header is hidden and the footer handler does nothing.
	''' </summary>
	Public bGhGfVisible As Boolean = True
	''' <summary>
	''' Raised by a row at or above the benchmark; cleared when the label prints.
	''' </summary>
	Public bPrntBenchmark As Boolean = False
	Public bUseBenchmark As Boolean = False
	''' <summary>
	''' Shown in the labels and converted with CInt for the per-row comparison.
	''' </summary>
	Public BenchMarkPct As String = String.Empty

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		loadLanguage("{'rfHoursNonBillable':{},'txtHoursNonBillable':{},'txtDepartmentName':{},'txtDeptTot':{},'txtTotalHours':{},'gfHoursNonBillable':{},'lblDesc':{'FR':'Personne','stringKey':34515,'text':'Person','ES':'Persona','DE':'Person'},'txtUserName':{},'txtHoursBillable':{},'rfTotalHours':{},'gfTotalHours':{},'rfPctHrsBillable':{},'txtDtlBenchMark':{'FR':'85% De référence','stringKey':34516,'text':'85% Benchmark','ES':'85% Benchmark','DE':'85% Benchmark'},'txtPctHrsNonBillable':{},'gfHoursBillable':{},'gfPctNoNBillable':{},'rfPctNonBillable':{},'txtPctHrsBillable':{},'txtFtBenchmark':{'stringKey':34516,'text':'85% Benchmark'},'rfHoursBillable':{},'gfPctHrsBillable':{}}")
	End Sub

	Private Sub rptProjectBillableHoursSummary_ReportStart( ByVal sender As Object, ByVal e As EventArgs ) Handles Me.ReportStart
		Call setLayout(Me, localize("|36030|Billable Hours Summary|"), 1, "", 1, Nothing, "")
		bPrntBenchmark = False
		' For example, a 0.2 user name box gives 0.21; with a 0.2 label, SectHgtBoth is 0.42.
		SectHgtDtl = txtUserName.Height + 0.01

		SectHgtSngl = txtDtlBenchMark.Height + 0.01
		SectHgtBoth = SectHgtDtl + SectHgtSngl

		FieldTop = txtUserName.Top
		BenchmarkTop = txtDtlBenchMark.Top
		txtDtlBenchMark.SendToBack()
		txtDtlBenchMark.Value = BenchMarkPct.ToString & localize("|36031|% BENCHMARK|")
		txtDtlBenchMark.Visible = False
		txtFtBenchmarkg1.SendToBack()
		txtFtBenchmarkg1.Value = BenchMarkPct.ToString & localize("|36031|% BENCHMARK|")
		txtFtBenchmarkg1.Visible = False

		' Sections start at single height; the handlers grow a section to SectHgtBoth only where
		' the label prints.
		Detail1.Height = SectHgtDtl
		GroupFooter1.Height = SectHgtSngl

		'add boxes and lines for summaries
		rfHoursBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfHoursBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfPctHrsBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfPctHrsBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfHoursNonBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfHoursNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfPctNonBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfPctNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfTotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		rfTotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

		'If no group header/footer then blank the benchmark Textbox and make the group header invisible
		If Not bGhGfVisible Then
			txtFtBenchmarkg1.Value = String.Empty
			GroupHeader1.Visible = False
		End If
		'-------- END REPORTSTART---------
	End Sub

	Private Sub GroupFooter1_Format( ByVal sender As Object, ByVal e As EventArgs ) Handles gfDept.Format
		If bGhGfVisible Then
			' Percent is the ratio of summed hours: 30 billable of 40 total gives 0.75, printed
			' "75.0%".
			Me.gfPctHrsBillable.Value = CDbl(SafeDiv(Me.gfHoursBillable.Value, Me.gfTotalHours.Value, 0.0)).ToString("##0.0%")
			Me.gfPctNoNBillable.Value = CDbl(SafeDiv(Me.gfHoursNonBillable.Value, Me.gfTotalHours.Value, 0.0)).ToString("##0.0%")
			' Restore the default layout first, since positions persist from the previous group.
			txtDeptTot.Top = BenchmarkTop
			gfHoursBillable.Top = BenchmarkTop
			gfPctHrsBillable.Top = BenchmarkTop
			gfHoursNonBillable.Top = BenchmarkTop
			gfPctNoNBillable.Top = BenchmarkTop
			gfTotalHours.Top = BenchmarkTop
			Label11.Top = BenchmarkTop
			Label5.Top = BenchmarkTop
			Label8.Top = BenchmarkTop
			txtFtBenchmarkg1.Visible = False
			GroupFooter1.Height = SectHgtSngl
			' A qualifying row has not yet had its label printed, so the footer prints it beside
			' the moved totals.
			If bPrntBenchmark And bUseBenchmark Then
				txtDeptTot.Top = FieldTop
				gfHoursBillable.Top = FieldTop
				gfPctHrsBillable.Top = FieldTop
				gfHoursNonBillable.Top = FieldTop
				gfPctNoNBillable.Top = FieldTop
				gfTotalHours.Top = FieldTop
				Label11.Top = FieldTop
				Label5.Top = FieldTop
				Label8.Top = FieldTop
				txtFtBenchmarkg1.Visible = True
				GroupFooter1.Height = SectHgtBoth
				bPrntBenchmark = False
			End If
		End If
	End Sub

	Private Sub Detail1_Format( ByVal sender As Object, ByVal e As EventArgs ) Handles Detail1.Format
		'Detail record hides benchmark and displays name and values
		'First track if benchmark is exceeded on summary, prior to alternate alignment of detail values

		If Me.Fields("HrsPctBillable").Value >= CInt(BenchMarkPct) Then
			bPrntBenchmark = True
		End If

		'Re-align variable field vertical positions to the fixed summary position
		txtUserName.Top = BenchmarkTop
		txtHoursBillable.Top = BenchmarkTop
		txtPctHrsBillable.Top = BenchmarkTop
		txtHoursNonBillable.Top = BenchmarkTop
		txtPctHrsNonBillable.Top = BenchmarkTop
		txtTotalHours.Top = BenchmarkTop
		Label7.Top = BenchmarkTop
		Label4.Top = BenchmarkTop
		Label10.Top = BenchmarkTop

		'Convert percent as object to text for print extensions for lower Detail level benchmark % calculations
		txtPctHrsBillable.Text = CDbl(txtPctHrsBillable.Value / 100).ToString("##0.0%")
		txtPctHrsNonBillable.Text = CDbl(txtPctHrsNonBillable.Value / 100).ToString("##0.0%")

		'Adjust detail section height for percent calc under heading row and hide the benchmark percent display
		txtDtlBenchMark.Visible = False
		Detail1.Height = SectHgtDtl
		' The label prints once per crossing: clearing the flag stops later low rows from
		' repeating it.
		If Me.Fields("HrsPctBillable").Value < CInt(BenchMarkPct) And bPrntBenchmark And bUseBenchmark Then
			'If lower than benchmark and benchmark was printed by detail above display benchmark and align fields for detail to display
			txtUserName.Top = FieldTop
			txtHoursBillable.Top = FieldTop
			txtPctHrsBillable.Top = FieldTop
			txtHoursNonBillable.Top = FieldTop
			txtPctHrsNonBillable.Top = FieldTop
			txtTotalHours.Top = FieldTop
			Label7.Top = FieldTop
			Label4.Top = FieldTop
			Label10.Top = FieldTop
			txtDtlBenchMark.Visible = True
			Detail1.Height = SectHgtBoth
			bPrntBenchmark = False
		End If
		'-------- END DETAIL FORMAT----------
	End Sub

	Private Sub ReportFooter_Format( ByVal sender As Object, ByVal e As EventArgs ) Handles ReportFooter.Format
		' Grand totals use the same ratio-of-sums method as the group footer.
		Me.rfPctHrsBillable.Value = CDbl(SafeDiv(Me.rfHoursBillable.Value, Me.rfTotalHours.Value, 0.0)).ToString("##0.0%")
		Me.rfPctNonBillable.Value = CDbl(SafeDiv(Me.rfHoursNonBillable.Value, Me.rfTotalHours.Value, 0.0)).ToString("##0.0%")
	End Sub
End Class
