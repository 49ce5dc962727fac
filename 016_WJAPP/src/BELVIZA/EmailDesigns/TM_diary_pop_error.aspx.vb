' Sets a do-not-respond heading for an error email that names the database from emailData next to
' the page's companyKey.
Namespace WJAPP.EmailDesigns
Public Class TM_diary_pop_error
	Inherits EmailBase

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		emailHeading = "Do not respond to this email. (" & u.OverrideBlank(emailData("database")) & " - " & companyKey & ")"

	End Sub

#End Region

#Region "Page Functions"

#End Region

End Class
End Namespace
