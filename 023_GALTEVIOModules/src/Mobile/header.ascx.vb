Namespace Mobile

    ''' <summary>
    ''' The header user control of the mobile pages: each page hands it its session (MobileHeader.s = s)
    ''' and may hide it.
    ''' </summary>
    Partial Public Class header
        Inherits System.Web.UI.UserControl

        Public s As GALTEVIO.Framework.DBSession

    End Class

End Namespace
