Option Strict On
Option Explicit On


Namespace Forms
Partial Public Class form_otherinfo
End Class
End Namespace
