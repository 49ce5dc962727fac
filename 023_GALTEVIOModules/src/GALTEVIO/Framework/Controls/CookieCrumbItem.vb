' Holds one breadcrumb's caption and optional target URL for FormTabs.
Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Framework.Controls
Public Class CookieCrumbItem
    Public Caption As String
    Public URL As String
End Class
End Namespace
