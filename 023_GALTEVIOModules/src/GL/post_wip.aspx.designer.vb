Option Strict On
Option Explicit On

Namespace GL
Partial Public Class post_wip
End Class
End Namespace
