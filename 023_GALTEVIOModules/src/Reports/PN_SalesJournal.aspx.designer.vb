Option Strict On
Option Explicit On

Namespace Reports
Partial Public Class PN_SalesJournal
End Class
End Namespace
