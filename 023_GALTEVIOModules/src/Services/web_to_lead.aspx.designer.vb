Option Strict On
Option Explicit On


Namespace Services
Partial Public Class web_to_lead
End Class
End Namespace
