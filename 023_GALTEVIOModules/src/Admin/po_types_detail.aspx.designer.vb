Option Strict On
Option Explicit On


Namespace Admin
Partial Public Class po_types_detail
    
End Class
End Namespace
