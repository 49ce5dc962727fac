Option Strict On
Option Explicit On

Namespace Root
  Partial Public Class demologin
  End Class
End Namespace
