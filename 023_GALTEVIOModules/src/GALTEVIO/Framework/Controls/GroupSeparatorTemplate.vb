' Same shape as GroupFooterTemplate: text, the current DataRowView and a lazily created subtotal
' Hashtable, exposed to content placed in a separator template.
Option Strict On

Imports GALTEVIO.Modules
Imports System
Imports System.Web.UI
Imports System.Collections

Namespace Global.GALTEVIO.Framework.Controls
Public Class GroupSeparatorTemplate
    Inherits System.Web.UI.Control
    Implements INamingContainer

    Private msDataText As String
    Private mhtSubTotals As Hashtable
    Private moRow As System.Data.DataRowView

    ''' <summary>
    ''' Takes no text, so DataText stays Nothing until it is set, unlike the other template classes,
    ''' which receive it in the constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property DataText() As Object
        Get
            Return msDataText
        End Get
        Set(ByVal Value As Object)
            msDataText = CStr(Value)
        End Set
    End Property

    Public Property SubTotals() As Hashtable
        Get
            ' A missing table is replaced by an empty one on read, so callers can add to SubTotals
            ' without a null check.
            If IsNothing(mhtSubTotals) Then
                mhtSubTotals = New Hashtable
            End If
            Return mhtSubTotals
        End Get
        Set(ByVal Value As Hashtable)
            mhtSubTotals = Value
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
