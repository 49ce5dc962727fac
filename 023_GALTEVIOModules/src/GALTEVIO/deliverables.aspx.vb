' Review-deliverables list page with two modes. When the query string has m, it loads the user's
' list with CurrentList 0 and returns without setting logo or company name. Otherwise it redirects
' to default.aspx on a failed init or when there is no user, sets logo and companyName, and loads
' the list with CurrentList 1.
Imports GALTEVIO.Modules
Imports System.Data.sqlClient
Imports EvreBex.Framework

Namespace Global.GALTEVIO
	Public Class Deliverables
		Inherits Framework.MobilePage

		Public deliverable As DataRow
		Public dtCurrent As DataTable
		Public drCurrent As DataRow
		Public logo As String
		Public companyName as String
		Public projectKey As Long = 0
		
		Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		
			If OverrideBlank(Request.QueryString("m")).Length > 0 Then
				'This page should redirect
			
				If Not InitRequest(True) Then
					' Sets methodName to "nothing" and returns without a query when init fails or
					' no user is known.
					methodName = "nothing"
					return
				End If
				
				If userKey = 0 Then
					methodName = "nothing"
					return
				End If
				
				moDB.RemoveParameters(False)
				moDB.AddParameter("@UserKey", userKey, 0, 0)
				moDB.AddParameter("@CurrentList", 0, 0, 0)
				dtCurrent = moDB.ExecuteDataTable("sptReviewDeliverableGetPortalList")
				
				Return
				
			End If
		
			If Not InitRequest(True) Then
				Response.Redirect("default.aspx")
				Return
			end If
			
			If userKey = 0 Then
				Response.Redirect("default.aspx")
				Return
			End If

			Dim drPref As DataRow = goLogin.GetPreferenceRow(companyKey)

			' With no preference row, logo stays Nothing.
			If drPref IsNot Nothing Then
				If OverrideNull(drPref("LargeLogo"),"") = "" Then
					logo = "../images/brand.png"
				Else
					logo = "../logos/" & drPref("LargeLogo")
				End If
			End If

			' A blank company name falls back to a fixed default.
			companyName = OverrideBlank(goLogin.CompanyName(companyKey),"Evrebex")
			
			moDB.RemoveParameters(False)
			moDB.AddParameter("@UserKey", userKey, 0, 0)
			moDB.AddParameter("@CurrentList", 1, 0, 0)
			dtCurrent = moDB.ExecuteDataTable("sptReviewDeliverableGetPortalList")
		
		End Sub
	End Class
End Namespace
