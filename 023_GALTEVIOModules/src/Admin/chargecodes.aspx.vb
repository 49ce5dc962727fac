' Lists the session company's charge-back codes in a sortable grid and sends the user to the
' detail page to add a new one.
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class chargecodes
    Inherits GALTEVIO.Framework.Page

    Private msSort As String = ""

    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage()

        ' The sort column makes a round trip in the hidden _sort field, so it survives each
        ' postback.
        msSort = OverrideBlank(Request.Form("_sort"))
        AddField("_sort", msSort)


		' A postback with no post action, as from the New button, opens the detail page with no
		' key, which starts it in add mode.
		If IsPostBack And msPostAction.Length = 0 Then
			Response.Redirect("chargecodes_detail.aspx")
		End If

		d.AddParameter("@CompanyKey", s.CompanyKey)
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptCBCodeGetList")
		PageList.Sort = msSort
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

		With ctlFormTabs
			.CCSection = CCSection.Admin
			.AddCrumb("Charge Back Codes", "")
		End With

		With ctlFormButtons
			.AddButton(" New ")
		End With
    End Sub

End Class
End Namespace
