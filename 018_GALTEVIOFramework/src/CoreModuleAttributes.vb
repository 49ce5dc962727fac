' Declares two empty marker attributes, one for methods and one for classes, each usable once per
' target and inherited by derived members.
Imports System

<AttributeUsage(AttributeTargets.Method, AllowMultiple:=False, Inherited:=True)> _
Public NotInheritable Class AllowAnonymousAttribute
    Inherits Attribute

    Public Sub New()
    End Sub
End Class

<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class ServerOnlyAttribute
    Inherits Attribute

    Public Sub New()
    End Sub
End Class
