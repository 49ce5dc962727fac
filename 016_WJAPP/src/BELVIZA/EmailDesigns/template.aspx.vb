' Minimal email page that only initializes the request and sets an empty heading.
Namespace WJAPP.EmailDesigns
Public Class template
	Inherits EmailBase

#Region "Variable Declarations"

#End Region


#Region "Page Attributes"

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()
		emailHeading = ""
	End Sub

#End Region

#Region "Page Functions"


#End Region

End Class
End Namespace
