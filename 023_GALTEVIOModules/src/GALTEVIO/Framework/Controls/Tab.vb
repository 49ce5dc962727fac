' Holds one tab's label, width, link target and selected flag for FormTabs.
Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Framework.Controls
Public Class Tab
    Public Label As String
    Public Width As Integer
    Public HRef As String
    Public Selected As Boolean
End Class
End Namespace
