Option Strict On
Option Explicit On

Namespace Admin
Partial Public Class company_files
End Class
End Namespace
