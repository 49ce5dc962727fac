Imports System
Imports GALTEVIO
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Controls
Imports System.Web.HttpContext

Namespace Requests

    Partial Class add_request
        Inherits GALTEVIO.Framework.Page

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
        ''' Client and vendor logins may also start requests here.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            ClientVendorAllowed = True
            InitPage("client_pradd|pr_addrequests")

            ' Lists only active request definitions for the company that the current user can
            ' access.
            With moDBLocal
                .AddParameter("@CompanyKey", mcSession.CompanyKey)
                .AddParameter("@Active", 1)
                .AddParameter("@UserKey", mcSession.UserKey)
                PageList.DataSource = .ExecuteDataView("sptRequestDefGetListAccess")
            End With

            PageList.s = mcSession
            PageList.Theme = mlTheme
            PageList.DataBind()

            'set up toolbar
            With ctlFormTabs
                ' Client and vendor logins get the Client section; staff get Project.
                If mcSession.ClientVendorLogin Then
                    .CCSection = CCSection.Client
                Else
                    .CCSection = CCSection.Project
                End If
                .Theme = mlTheme
                .AddCrumb("New Request", "")
            End With

        End Sub


    End Class

End Namespace
