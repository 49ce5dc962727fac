' A naming container control that carries one text value, given in its constructor or through
' DataText; the setter takes any Object and keeps it as a String via CStr.
Option Strict On

Imports GALTEVIO.Modules
Imports System
Imports System.Web.UI

Namespace Global.GALTEVIO.Framework.Controls
Public Class GridHeaderTemplate
    Inherits Control
    Implements INamingContainer

    Private msDataText As String

    Public Sub New(ByVal DataText As String)
        msDataText = DataText

    End Sub

    Public Property DataText() As Object
        Get
            Return msDataText
        End Get
        Set(ByVal Value As Object)
            msDataText = CStr(Value)
        End Set
    End Property

End Class
End Namespace
