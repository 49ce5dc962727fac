Namespace DataExchange
Public Class _default
    Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitPage("dataexchange", "")

        With ctlFormTabs
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
            .AddCrumb("Data Exchange", "")
        End With

    End Sub

End Class
End Namespace
