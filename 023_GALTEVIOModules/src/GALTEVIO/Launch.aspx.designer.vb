Option Strict On
Option Explicit On


Imports GALTEVIO.Modules
Namespace Global.GALTEVIO
Partial Public Class launch

End Class
End Namespace
