' Hands a ready-made body string from emailData to the email page; no heading is set here.
Namespace WJAPP.EmailDesigns
Public Class TM_import
	Inherits EmailBase

#Region "Variable Declarations"

#End Region


#Region "Page Attributes"

	Protected body As String = ""

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		' The body is passed through unchanged apart from u.OverrideBlank.
		body = u.OverrideBlank(emailData("body"))

	End Sub

#End Region

#Region "Page Functions"


#End Region

End Class
End Namespace
