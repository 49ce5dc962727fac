Namespace DataExchange
Partial Public Class smartplus

End Class
End Namespace
