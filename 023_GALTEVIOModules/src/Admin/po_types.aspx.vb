Namespace Admin
Public Class po_types
    Inherits GALTEVIO.Framework.Page

    Private msSort As String = ""

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage("adminsetup_purchasing")

        msSort = u.OverrideBlank(Request.Form("_sort"))
        AddField("_sort", msSort)

        If IsPostBack And msPostAction.Length = 0 Then
            Response.Redirect("po_types_detail.aspx")
        End If


        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@Active", SqlDbType.TinyInt, System.DBNull.Value)

        PageList.Theme = mlTheme
        PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderTypeGetList")
        PageList.Sort = msSort
        PageList.DataBind()
        mlRecordCount = PageList.RecordCount

		'Build the tabs
		With ctlFormTabs
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Purchase Order Types")
		End With

		With ctlFormButtons
			.AddButton(" New ")
		End With

    End Sub


End Class
End Namespace
