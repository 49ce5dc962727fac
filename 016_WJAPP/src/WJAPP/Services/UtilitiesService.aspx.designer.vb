Namespace WJAPP.Services
Partial Public Class UtilitiesService

End Class
End Namespace
