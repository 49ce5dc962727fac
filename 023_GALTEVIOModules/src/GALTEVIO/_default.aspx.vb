' Login page. A GET shows the login UI, or redirects an already authenticated user to the review
' or deliverables page. A POST runs the login or guest action named by form field m and writes an
' ASObject reply that carries a redirect target. mlDeliverableKey and mlRoundKey come from the
' query string first, and posted values can replace them; renderUI decides whether setLogo runs.
Imports GALTEVIO.Modules
Imports System.Data.sqlClient
Imports com.TheSilentGroup.Fluorine
Imports EvreBex.Framework
Imports Evrebex.Framework.CommonFunctions

Namespace Global.GALTEVIO
	Public Class _Default
		Inherits Framework.MobilePage

		Public showGuestLogin As Boolean = False
		Public logo As String = "../phone/theme/img/login_logo.png"
		Public renderUI As Boolean = True
		Public mlDeliverableKey As Long
		Public mlRoundKey As Long

		Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
			' Blank or missing query values become 0.
			mlDeliverableKey = OverrideBlank(QS("deliverableKey", False), 0, "")
			mlRoundKey = OverrideBlank(QS("roundKey", False), 0, "")

			If Request.HttpMethod.ToUpper() = "POST" Then
				initRequest(False)
				
				
				' Any other value of m leaves oResponse as it was, and a response is still sent.
				Select Case Request.Form("m")
					Case "login"
						login()
					Case "guest"
						guest()
					Case Else
				End Select
					
				renderUI = False
				sendResponse()
			Else
				readAuthentication("")
				showGuestLogin = DBBool(OverrideBlank(QS("ShowGuestLogin", False), 0, ""))
				If userKey > 0 then
					renderUI = False
					' This redirect needs a round key; a deliverable key alone leads to
					' deliverables.aspx.
					If mlRoundKey > 0 Then
						Response.Redirect("roundReview.aspx?QS=" & Encrypt("deliverableKey=" & mlDeliverableKey & "&roundKey=" & mlRoundKey, True, False, False))
					Else
						Response.Redirect("deliverables.aspx")
					End If
				Else
					renderUI = True
				End If
			End If
			if renderUI then
				setLogo()
			End If
		End Sub

		''' <summary>
		''' All three refusals (a negative return value, no ApprovalStepKey, LoginRequired = 1) give
		''' the same ErrorCode 1001 message. Only a pass adds an Authentication token built from 0
		''' and the round's CompanyKey, plus a redirect. fullName is echoed back in every case.
		''' </summary>
		Private Sub guest()
			Dim guestData As New ASObject
			Dim fullName As String

			oResponse = New ASObject

			fullName = parms("FullName") 
			' Posted keys replace the query-string ones only when they are not blank.
			mlDeliverableKey = OverrideBlank(parms("deliverableKey"), mlDeliverableKey, "")
			mlRoundKey = OverrideBlank(parms("roundKey"), mlRoundKey, "")

			moDB.RemoveParameters(False)
			moDB.AddParameter("@ReviewDeliverableKey", DBValue(mlDeliverableKey, 0), 0, 0)
			moDB.AddParameter("@ReviewRoundKey", DBValue(mlRoundKey, 0), 0, 0)

			drCurrent = moDB.ExecuteDataRow("sptReviewRoundGetLogin")
			If moDB.ReturnValue < 0 Then 
				guestData.Add("ErrorCode", 1001)
				guestData.Add("ErrorMessage", "This link no longer allows guest logins")
			Else
				If OverrideNull(drCurrent("ApprovalStepKey"), 0) = 0 Then
					guestData.Add("ErrorCode", 1001)
					guestData.Add("ErrorMessage", "This link no longer allows guest logins")
				else
					If OverrideNull(drCurrent("LoginRequired"), 0) = 1 Then
						guestData.Add("ErrorCode", 1001)
						guestData.Add("ErrorMessage", "This link no longer allows guest logins")
					else
						guestData.Add("ErrorCode", 0)
						guestData.Add("Authentication", Encrypt("0|" & drCurrent("CompanyKey"), True, False, False)) 

						oResponse.Add("redirect", "roundReview.aspx?QS=" & Encrypt("deliverableKey=" & mlDeliverableKey & "&reviewRoundKey=" & mlRoundKey, True, False, False))
					End If
				End If
			End If

			guestData.Add("fullName", fullName)
			oResponse("data") = guestData

		End Sub

		Private Sub login()
			Dim userID As String
			Dim password As String

			oResponse = New ASObject

			userID = parms("UserID")
			password = parms("Password")
			' Unlike guest, blank posted keys reset to 0 instead of keeping the query-string
			' values. Example: deliverableKey=12 with no roundKey still redirects to roundReview,
			' since either key above 0 is enough.
			mlDeliverableKey = OverrideBlank(parms("deliverableKey"), 0, "")
			mlRoundKey = OverrideBlank(parms("roundKey"), 0, "")

			Dim oResult As ASObject = validateLogin(userID, Password)

			If oResult("data")("ErrorCode") = 0 Then
				If mlRoundKey > 0 or mlDeliverableKey > 0  Then
					oResponse.Add("redirect", "roundReview.aspx?QS=" & Encrypt("deliverableKey=" & mlDeliverableKey & "&reviewRoundKey=" & mlRoundKey, True, False, False))
				Else
					oResponse.Add("redirect", "deliverables.aspx")
				End If

				' The returned UserKey is encrypted, so it is decrypted before the display-name
				' lookup.
				oResult("data")("fullName") = goLogin.GetUserName(decrypt(oResult("data")("UserKey"), True, False))
			End If

			oResponse("data") = oResult("data")
		End Sub

		''' <summary>
		''' Wraps the credentials in the parameters/UserID/Password shape that LoginService.login
		''' reads, with the service built from the module version.
		''' </summary>
		Private Function validateLogin(ByVal userID As String, ByVal password As String) As ASObject
			Dim LoginService As New Framework.CommonFunctions.Login(Modules.About.getVersion)
			Dim credentials As New ASObject
			Dim requestParms As New ASObject

			credentials("UserID") = OverrideBlank(userID)
			credentials("Password") = OverrideBlank(password)
			
			requestParms("parameters") = credentials
			
			Return LoginService.login(requestParms)
		End Function

		Private Sub setLogo()
			Dim sLogo As String

			logo = "../phone/theme/img/login_logo.png"
		
			' The default logo stays unless the company has a non-empty LargeLogo preference.
			If companyKey > 0 Then
				sLogo = goLogin.GetPreference(companyKey, "LargeLogo")
				If sLogo.Length > 0 Then logo = "../logos/" & sLogo
			End If
				
		End Sub
		
	End Class
End Namespace
