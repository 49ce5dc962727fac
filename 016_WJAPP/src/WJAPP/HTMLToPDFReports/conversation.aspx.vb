' Builds the data for a printable conversation thread of one activity. The activity's project key
' is checked with checkAccess before anything is loaded; then the project's number, name and
' client name and a display preference are read, and the thread comes from Production.loadThread
' through the shared remote-object request.
Imports GALTEVIO.Reports
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.HTMLToPDFReports
Partial Public Class conversation
	Inherits HTMLToPDFReportBase

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then	'common initialization code for reports
			setResponseAccessDenied()
			Exit Sub
		End If
		Dim aK As Long = u.OverrideBlank(QS("k"), 0) 'get input values
		Dim dr As DataRow = f.GetActivityRow(aK)
		If Not dr Is Nothing Then
			Dim pK As Long = u.OverrideNull(dr("ProjectKey"), 0)
			Dim rt As String = ""
			' Client or vendor logins pass an empty right name, while other users also need
			' "prjnotes".
			If Not isClientVendorLogin Then rt = "prjnotes"
			If checkAccess("tProject", pK, rt, True, False, False, "") Then
				Dim pr As DataRow = f.GetProjectRow(pK)
				If Not pr Is Nothing Then
					projectNumberName = u.OverrideNull(pr("ProjectNumber")) & "-" & u.OverrideNull(pr("ProjectName"))
					clientName = u.OverrideNull(pr("CompanyName"))
				End If
				showOriginalPostLast = u.OverrideBlank(f.GetPreference(companyKey, "ShowOriginalPostLast"), 0) 'if "1" the show the post below replies
				Dim p As New WJAPP.Modules.Projects.Production
				' Clearing first means only the two parameters added below reach loadThread.
				ro.clearParams()
				ro.addParam("loaded", True)
				ro.addParam("ActivityKey", aK)
				Dim dResp As ASObject = p.loadThread(ro)
				If Not responseErrorsExist(dResp) Then
					thread = dResp("data")("thread")
				End If
			Else
				setResponseAccessDenied()
				Exit Sub
			End If
		End If
	End Sub

End Class
End Namespace
