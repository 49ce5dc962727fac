Imports System
Imports GALTEVIO
Imports GALTEVIO.Framework.Utility
Imports System.Web.HttpContext

Namespace Reports

    Partial Class report_print
        Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Taken from the ReportFileName query string. It is protected so the page markup can read
        ''' it.
        ''' </summary>
        Protected msFileName As String

#Region "Windows Form Designer generated code"
        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub
#End Region


        ''' <summary>
        ''' Only reads the file name. Client and vendor logins are allowed.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            ClientVendorAllowed = True
            InitPage()

            msFileName = QS("ReportFileName")

        End Sub

    End Class

End Namespace
