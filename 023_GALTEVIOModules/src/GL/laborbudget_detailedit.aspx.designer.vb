Namespace GL
Partial Public Class laborbudget_detailedit
End Class
End Namespace
