Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class voucher_po
End Class
End Namespace
