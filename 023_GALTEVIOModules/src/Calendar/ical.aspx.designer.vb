Option Strict On
Option Explicit On

Namespace Calendar
Partial Public Class ical
End Class
End Namespace
