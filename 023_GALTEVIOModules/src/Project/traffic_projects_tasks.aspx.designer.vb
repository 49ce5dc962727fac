Option Strict On
Option Explicit On

Namespace Project
Partial Public Class traffic_projects_tasks

End Class
End Namespace
