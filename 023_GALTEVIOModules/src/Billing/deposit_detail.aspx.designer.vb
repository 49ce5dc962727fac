Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class deposit_detail
End Class
End Namespace
