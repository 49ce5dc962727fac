Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace Admin
    ''' <summary>
    ''' Lists the company's project request definitions. The list is only built on first load, and
    ''' every postback goes to the detail page.
    ''' </summary>
    Public Class requestdef
        Inherits GALTEVIO.Framework.Page

        Dim msSort As String = ""
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            '
            ' CODEGEN: This method call is required by the Web Form Designer
            ' Do not modify it using the code editor.
            '
            InitializeComponent()
        End Sub

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            'Put user code to initialize the page here

            'Initialize page. This always goes first in Load event.
            InitPage("adminsetup_projrequest")

            ' The sort order is posted back and written out again, so it survives each round trip.
            msSort = u.OverrideBlank(Request.Form("_sort"))
            AddField("_sort", msSort)

            If Not IsPostBack Then

                d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)

                'send the dataview to the grid object
                PageList.DataSource = d.ExecuteDataView("sptRequestDefGetList")
                DataBind()
                mlRecordCount = PageList.RecordCount

            Else
                ' Server.Transfer ends this page's processing, so the tabs and buttons below are
                ' only set up on first load.
                Server.Transfer("requestdef_detail.aspx")
            End If

            With ctlFormTabs
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
                'Setup Bread Crumb Trail
                .AddCrumb("Project Request Definitions", "")
            End With

            With ctlFormButtons
                .AddButton(" New ")
            End With
        End Sub

    End Class
End Namespace
