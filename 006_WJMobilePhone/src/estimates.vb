''' <summary>
''' A mobile page that adds no members of its own.
''' </summary>
Public Class estimates
    Inherits GALTEVIO.Framework.MobilePage


End Class
