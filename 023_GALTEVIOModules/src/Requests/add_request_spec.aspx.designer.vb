Option Strict On
Option Explicit On


Namespace Requests
Partial Public Class add_request_spec
End Class
End Namespace
