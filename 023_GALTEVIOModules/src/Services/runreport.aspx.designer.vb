Namespace Services
Partial Public Class runreport
End Class
End Namespace
