' Prints a GL account reconciliation. Each detail record nets its increases and decreases against
' the beginning balance and compares the result with the statement balance. It then attaches two
' detail subreports that list the reconciliation's increase and decrease items. GLAccountRecKey
' must be set before the report runs, because every detail pass sends it to both list procedures.
Namespace Reports.StandardReports
Public Class rptGLAccountRec

	Private cTotal As Double
	Public GLAccountRecKey As Long

	Public Sub New()
		InitializeComponent()
		loadLanguage("{'txtOtherIncrease':{},'Field54':{},'txtStatementBal':{},'txtDifference':{},'S_35902':{'text':'Decreases','DE':'Verringert','stringKey':35902,'ES':'Disminuye','FR':'Diminue'},'StatusText':{},'txtBeginningBal':{},'txtOtherDecrease':{},'txtSelectedBalance':{},'txtAccountNumber':{},'txtSelectedTotal':{},'Field58':{},'S_35901':{'text':'Increases','DE':'Erhöht','stringKey':35901,'ES':'Aumenta','FR':'Augmente'},'S_35900':{'text':'GL Account Reconciliation','DE':'GL-Kontoabstimmung','stringKey':35900,'ES':'Conciliación de cuentas gl','FR':'Rapprochement des comptes GL'}}")
	End Sub

	Private Sub rptGLAccountRec_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
		setLayout(Me, localize("|35900|GL Account Reconciliation|"), 1, "", 1, Nothing, "")
	End Sub

	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
		dim subString as string = ""
		dim thisCompany as long
		
		'get company key
		thisCompany = m.OverrideNull(Me.Fields("GLCompanyKey").Value, 0L)
		' A null or zero company key leaves the filter empty, so the subreports show every
		' returned row.
		if thisCompany > 0 then subString =  "GLCompanyKey = " & thisCompany

		txtAccountNumber.Text = Me.Fields("AccountNumber").Value.ToString.Trim & " - " & Me.Fields("AccountName").Value.ToString.Trim
		
		dim beginBal as double = txtBeginningBal.Value

		' Null amounts count as zero. Example: increases 100, other increases 20, decreases 30 and
		' other decreases 10 give 80. A 500 beginning balance then gives 580, and a 600 statement
		' balance gives a difference of 20.
		txtSelectedTotal.Value = m.OverrideNull(Me.Fields("Increases").Value, 0, 2) + m.OverrideNull(Me.Fields("OtherIncrease").Value, 0, 2) - m.OverrideNull(Me.Fields("Decreases").value, 0, 2) - m.OverrideNull(Me.Fields("OtherDecrease").Value, 0, 2)
		txtSelectedBalance.Value = beginBal + txtSelectedTotal.Value
		txtDifference.Value = txtStatementBal.Value - txtSelectedBalance.Value
		' The subreports' selection checkboxes show only when Completed is not 1.
		dim completed as boolean = if(Me.Fields("Completed").Value = 1, false, true)

		'Increases
		dim DAL as new GALTEVIO.Framework.DAL
		dim rv as DataView
		DAL.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
		rv = DAL.ExecuteDataView("sptGLAccountRecIncreaseList")
		' When the call returns nothing, the filter and sort are skipped, but the view is still
		' given to the subreport.
		if DAL.Populated then
			if len(subString) > 0 then rv.RowFilter = subString
			rv.Sort = "Reference"
		End If
		
		'assign sub reports
		dim rptObject as new rptGLAccountRecDetail
		rptObject.chkSelected.Visible = completed
		rptObject.DataSource = rv
		rptObject.txtHeader.Text = localize("|35901|Increases|")
		subIncreases.Report = rptObject
		
		'Decreases
		dim rv1 as DataView
		' This reuses the same DAL, so the key parameter added above is not added again.
		rv1 = DAL.ExecuteDataView("sptGLAccountRecDecreaseList")
		if DAL.Populated then
			if len(subString) > 0 then rv1.RowFilter = subString
			rv1.Sort = "Reference"
		End If
		
		'assign sub reports
		dim rptObject1 as new rptGLAccountRecDetail
		rptObject1.chkSelected.Visible = completed
		rptObject1.DataSource = rv1
		rptObject1.txtHeader.Text = localize("|35902|Decreases|")
		subDecreases.Report = rptObject1
	End Sub
End Class
End Namespace
