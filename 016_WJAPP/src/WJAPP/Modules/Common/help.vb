' Redirects the browser to the HelpLocation setting, or to a fixed public support page when that
' setting is blank.
Namespace WJAPP.Modules.Common
Public Class help
	Inherits System.Web.UI.Page

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim u As New GALTEVIO.Framework.Utilities
		Response.Redirect(u.OverrideBlank(u.GetAppSetting("HelpLocation"), "https://support.evrebex.example/hc/en-us"))
	End Sub

End Class
End Namespace
