Namespace Admin
Partial Public Class requestdef_detail
End Class
End Namespace
