Namespace Mobile
Partial Public Class GoogleCalDAV
End Class
End Namespace
