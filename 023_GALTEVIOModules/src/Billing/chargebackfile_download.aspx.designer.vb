Option Strict On
Option Explicit On


Namespace Billing
Partial Public Class chargebackfile_download
End Class
End Namespace
