' Backs a general-purpose notification email whose heading, body and body-format flag all come
' straight from emailData.
Namespace WJAPP.EmailDesigns
Public Class TM_notifications
	Inherits EmailBase

#Region "Variable Declarations"

#End Region


#Region "Page Attributes"

	Protected body As String
	Protected bodyInEmailBaseFormat As Boolean = False

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		emailHeading = u.OverrideBlank(emailData("heading"))
		body = u.OverrideBlank(emailData("body"))
		' A blank flag falls back to False, so callers must set it explicitly when body is already
		' in the base email format.
		bodyInEmailBaseFormat = u.OverrideBlank(emailData("bodyInEmailBaseFormat"), False, "")

	End Sub

#End Region

#Region "Page Functions"


#End Region

End Class
End Namespace
