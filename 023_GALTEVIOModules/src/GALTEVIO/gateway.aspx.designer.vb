Option Strict On
Option Explicit On


Imports GALTEVIO.Modules
Namespace Global.GALTEVIO
Partial Public Class Gateway
End Class
End Namespace
