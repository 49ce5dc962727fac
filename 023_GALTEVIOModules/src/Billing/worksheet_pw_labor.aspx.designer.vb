Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class worksheet_pw_labor
End Class
End Namespace
