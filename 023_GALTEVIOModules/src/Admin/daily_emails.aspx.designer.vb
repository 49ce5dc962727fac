Option Strict On
Option Explicit On

Namespace Admin
Partial Public Class company_daily_emails
End Class
End Namespace
