Namespace Forms
Partial Public Class form_detail
End Class
End Namespace
