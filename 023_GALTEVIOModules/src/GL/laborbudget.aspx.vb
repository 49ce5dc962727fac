Namespace GL
Partial Class laborbudget
  Inherits Framework.Page

  Dim msSort As String = ""

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

#End Region

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    '
    ' CODEGEN: This method call is required by the Web Form Designer
    ' Do not modify it using the code editor.
    '
    InitializeComponent()
  End Sub

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Put user code to initialize the page here
    Call InitPage("laborbud_edit")

    ' Get the current sort so the detail page can return to it
    msSort = u.OverrideBlank(Request.Form("_sort"))
    Call AddField("_sort", msSort)

    If Not IsPostBack Then

      ' Put user code to initialize the page here
      Call d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
      PageList.DataSource = d.ExecuteDataView("sptLaborBudgetGetList")
      PageList.s = s
      PageList.Theme = mlTheme
      DataBind()

    Else
      Response.Redirect("laborbudget_detail.aspx")
    End If

    With ctlFormTabs
      .CCSection = Framework.Controls.CCSection.Accounting
      .AddCrumb("Labor Budgets", "")
    End With

    With ctlFormButtons
      .AddButton(" New ")
    End With

  End Sub

End Class
End Namespace
