Imports GALTEVIO.Modules
Imports System.Data.OleDb
Imports System.Web.Mail
Imports GALTEVIO.Framework

Namespace Global.GALTEVIO
''' <summary>
''' No page logic of its own; Page_Load does nothing.
''' </summary>
Public Class Gateway
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

End Class
End Namespace
