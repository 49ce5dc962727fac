Imports System.Web.UI.WebControls
Imports WJFramework
Imports GALTEVIO.Framework
Namespace Project
Partial Class task_forms
    Inherits Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected mlTaskKey As Long
    Protected msProjectNumber As String
    Protected msTaskID As String
    Protected miFlash As Integer

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DualModeQS = True
        Me.InitPage("", "")
        mlTaskKey = u.OverrideBlank(QS("TaskKey", False), 0, "")
        ' The close script is added, but the page still runs and the list is queried with TaskKey
        ' 0.
        If mlTaskKey = 0 Then
            AddScript("close", f.CloseScript("Form1"))
        End If

        row = f.GetTaskRow(mlTaskKey)
        ' For an unknown task the project number and task ID stay empty.
        If Not IsNothing(row) Then
            msProjectNumber = CType(row.Item("ProjectNumber"), String)
            msTaskID = u.OverrideNull(row.Item("TaskID"), "")
        End If

        miFlash = u.OverrideBlank(QS("Flash", False), 0, "")


        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
        ' The list is per user, and its HasAccess column decides which rows get an edit link.
        d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)

        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = d.ExecuteDataView("sptFormTaskGetList")
        PageList.DataBind()


    End Sub

    'Format the linkable fields in the listing
    Protected Function FormatEditForm(ByVal row As DataRowView) As Object
        Dim mlLinks As String = ""

        ' Rows without access return an empty string, so they show no link.
        If row("HasAccess") = 1 Then
            mlLinks = mlLinks & "<a href=""javascript:OpenForm('" & row("FormDefKey") & "','" & row("FormKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If

        Return mlLinks
    End Function

    ''' <summary>
    ''' Active form definitions for this company and user, with nothing preselected.
    ''' </summary>
    Protected Function FormDefDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptFormDefGetActiveList"), "FormName", "FormDefKey", "Select a form to add")
    End Function
End Class
End Namespace
