Option Strict Off
Option Explicit On

Namespace ProjectReview
Partial Public Class view_item

End Class
End Namespace
