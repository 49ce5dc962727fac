Namespace Billing

    Partial Public Class worksheet_editlabor
        Inherits GALTEVIO.Framework.Page
    End Class
End Namespace
