Option Strict On
Option Explicit On

Namespace WJAPP
Partial Public Class downloadDeliverableFile
End Class
End Namespace
