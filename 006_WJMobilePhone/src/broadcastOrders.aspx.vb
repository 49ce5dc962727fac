' Page whose Load handler is empty, so this class adds no request handling of its own.
Imports Microsoft.VisualBasic
Imports GALTEVIO.BSD
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Public Class broadcastOrders
    Inherits GALTEVIO.Framework.MobilePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
