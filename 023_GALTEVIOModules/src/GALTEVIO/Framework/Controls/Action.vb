' Holds one action link's label, target and click script for FormTabs.
Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Framework.Controls
Public Class Action
    Public Label As String
    Public HRef As String
    Public OnClick As String
End Class
End Namespace
