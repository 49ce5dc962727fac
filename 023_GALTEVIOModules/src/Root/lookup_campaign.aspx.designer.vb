Option Strict On
Option Explicit On


Namespace Root
Partial Public Class lookup_campaign
End Class
End Namespace
