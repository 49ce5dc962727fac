Namespace Admin
Partial Public Class invoicetemplate_layout
End Class
End Namespace
