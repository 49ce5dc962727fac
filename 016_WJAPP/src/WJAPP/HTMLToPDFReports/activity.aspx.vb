Option Strict Off
Imports GALTEVIO.Reports
Imports WJAPP.Framework

Namespace WJAPP.HTMLToPDFReports
Public Class activity
	Inherits HTMLToPDFReportBase

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then	'common initialization code for reports
			setResponseAccessDenied()
		End If
		Dim aK As Long = u.OverrideBlank(QS("k"), 0) 'get input values
		If Not hasRight("useActivities,editActivities", True) Then
			setResponseAccessDenied()
		End If
		' Record-level access is checked only for a positive key. With a missing or zero key,
		' spRptActivityPrint runs with 0.
		If aK > 0 And Not checkAccess("tActivity", aK, "", True, False, False, "") Then
			setResponseAccessDenied()
		End If
		d.AddParameter("@ActivityKey", aK)
		row = u.getASObjectFromDataRow(d.ExecuteDataRow("spRptActivityPrint")) 'move to a row
		If row Is Nothing Then responseEnd() 'display a no output message if there is no row
	End Sub

End Class
End Namespace
