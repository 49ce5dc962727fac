Namespace WJAPP.Services
Partial Public Class SlackHandler

End Class
End Namespace
