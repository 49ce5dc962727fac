Option Strict On
Option Explicit On


Namespace Purchasing
Partial Public Class check_selectvoucher
End Class
End Namespace
