' Declares a mobile page with an empty load handler, which adds nothing to MobilePage.
Imports GALTEVIO.Framework
Imports WJMobile.Framework
Imports com.TheSilentGroup.Fluorine

Public Class quotes
    Inherits GALTEVIO.Framework.MobilePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
