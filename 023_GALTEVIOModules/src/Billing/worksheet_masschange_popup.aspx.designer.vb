Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class worksheet_masschange_popup
End Class
End Namespace
