Option Strict On
Option Explicit On

Namespace Reports
Partial Public Class proj_budgetsummary
End Class
End Namespace
