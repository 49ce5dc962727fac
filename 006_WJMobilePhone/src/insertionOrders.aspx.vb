''' <summary>
''' A mobile page whose load handler is empty, adding no work.
''' </summary>
Public Class insertionOrders
    Inherits GALTEVIO.Framework.MobilePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub



End Class
