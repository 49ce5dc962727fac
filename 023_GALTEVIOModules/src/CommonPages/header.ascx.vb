Namespace CommonPages
    Public Class header
    Inherits System.Web.UI.UserControl

        Public Section As String = ""
        Public PageID As String = ""
        Public Width As String = 85
        Public FlashPage As String = ""
        Private mlUserKey As Long
        Public mlProjectKey As Long
        Private msProjectNumber As String
        Public mlTheme As Long = 0
        Public s As GALTEVIO.Framework.DBSession
        Protected msBarExpStyle As String = "block"
        Protected msBarHideStyle As String = "none"
        Private mlIconHeight As Short
        Private mlIconPaddingRight As Short
        Private mlIconWidth As Short
        Protected msLogo As String
        Protected msMenuLink As String
        Public HelpPath As String = ""
        Protected msHelpLocation As String
        Protected msPortalLink As String

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As Object

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        End Sub

        Protected Function SelectedSetting(ByVal Area As Short) As String

        End Function

    End Class
End Namespace
