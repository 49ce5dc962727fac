' A naming container control carrying a text value from its constructor and a DataRowView set
' later; DataRow stays Nothing until a caller assigns it.
Option Strict On

Imports GALTEVIO.Modules
Imports System
Imports System.Web.UI
Imports System.Data

Namespace Global.GALTEVIO.Framework.Controls
Public Class ItemFooterTemplate
    Inherits Control
    Implements INamingContainer

    Private msDataText As String
    Private moRow As System.Data.DataRowView

    Public Sub New(ByVal DataText As String)
        msDataText = DataText
    End Sub

    Public Property DataText() As Object
        Get
            Return msDataText
        End Get
        Set(ByVal Value As Object)
            ' CStr turns numbers into text, so 5 becomes "5", but it throws for DBNull.Value.
            msDataText = CStr(Value)
        End Set
    End Property


    Public Property DataRow() As System.Data.DataRowView
        Get
            Return moRow
        End Get
        Set(ByVal value As DataRowView)
            moRow = value
        End Set
    End Property

End Class
End Namespace
