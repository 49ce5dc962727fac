Option Strict On
Option Explicit On


Namespace Requests
Partial Public Class email_request
End Class
End Namespace
