Imports GALTEVIO.Framework.Controls

Namespace Calendar
Partial Public Class distribution_groups
    Inherits GALTEVIO.Framework.Page

    Private msSort As String = ""
    Protected miPersonal As Short
    Protected mdv As DataView

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage("", "")

        DualModeQS = True

        'Get sort from hidden element on page, set in commandbuttonclicked
        msSort = u.OverrideBlank(Request.Form("_sort"))
        AddField("_sort", msSort)

        'Default
        If IsPostBack = True Then
            miPersonal = u.OverrideBlank(Request.Form("Personal"), 0, "")
            Response.Redirect("distribution_group_detail.aspx?Personal=" & miPersonal)
        Else
            miPersonal = u.OverrideBlank(QS("Personal", False), 0, "")
        End If

        'Go get a list of data
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@UserKey", s.UserKey)
        mdv = d.ExecuteDataView("sptDistributionGroupGetList")
        mdv.RowFilter = "Personal = " & miPersonal

        'Set the data as the page listing datagrid's datasource and data bind
        PageList.Theme = mlTheme
        PageList.DataSource = mdv
        PageList.Sort = msSort
        PageList.DataBind()
        mlRecordCount = PageList.RecordCount

        ctlFormButtons.AddButton(" New ")

        mdv.Dispose()

        AddField("Personal", miPersonal)
    End Sub

    Protected Function Title() As String
        If miPersonal = 1 Then Return "Personal" Else Return "Global"
    End Function

End Class
End Namespace
