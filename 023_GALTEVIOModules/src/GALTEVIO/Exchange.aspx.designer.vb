Option Strict On
Option Explicit On


Imports GALTEVIO.Modules
Namespace Global.GALTEVIO
Partial Public Class Exchange
End Class
End Namespace
