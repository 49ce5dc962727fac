Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class worksheet_print_popup
End Class
End Namespace
