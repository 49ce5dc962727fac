Imports System.Web.UI

Namespace WJAPP.Modules.Emails
    Public Class styles
        Inherits System.Web.UI.Page

        Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '  This file gets dynamically included and replaced  '
            '        via the Send Email Module                   '
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''

        End Sub

    End Class
End Namespace
