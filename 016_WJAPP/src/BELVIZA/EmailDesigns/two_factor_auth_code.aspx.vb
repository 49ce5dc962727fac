' Prepares a two-factor code email. The code arrives encrypted in io, is decrypted into a
' protected field, and a fixed heading is set.
Namespace WJAPP.EmailDesigns
Public Class two_factor_auth_code
	Inherits EmailBase

#Region "Variable Declarations"

#End Region


#Region "Page Attributes"
	Protected code As String = ""
#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		' The code is decrypted here with u.Decrypt, so io carries only the encrypted form.
		code = u.Decrypt(u.OverrideBlank(io("code")), True)

		emailHeading = "|46233|Your Two Factor Authorization Code from Evrebex|"
	End Sub

#End Region

#Region "Page Functions"


#End Region


End Class
End Namespace
