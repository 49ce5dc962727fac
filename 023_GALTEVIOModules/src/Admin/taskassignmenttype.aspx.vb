Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class taskassignmenttype
    Inherits GALTEVIO.Framework.Page

    ' The page member variables:
    Private msSort As String = ""
    Protected WithEvents PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#Region "Standard Page Code"

    'This code can probably be copy/pasted as-is.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' The page load event.  This code will be consistent in most GALTEVIO pages.
    ''' </summary>
    ''' -------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'The authority required by this page.  If the user does not have this authority
        'he/she will be redirected to the permissions error page.  An empty string for
        'msAuthority allows ANYONE to view this page.
        InitPage("adminsetup_globaloptions")

        ' The sort lives in the posted _sort field and is written back on every load, so it
        ' survives postbacks.
        msSort = u.OverrideBlank(Request.Form("_sort"))
        AddField("_sort", msSort)

        ' A postback with no post action can only come from the New button, which goes straight to
        ' the detail page without building the grid.
        If IsPostBack And msPostAction.Length = 0 Then
            Response.Redirect("taskassignmenttype_detail.aspx")
        End If
            
        '4) Add the query for the grid (the 'List Query')
        d.AddParameter("@CompanyKey", s.CompanyKey)
        PageList.Theme = mlTheme

        ' The sort is applied after the data source is set and before DataBind, so the rows render
        ' in that order.
        PageList.DataSource = d.ExecuteDataView("sptTaskAssignmentTypeGetList")

        '' Sort the dataview!
        PageList.Sort = msSort

        PageList.DataBind()

        '5) Remember to capture the record count...
        mlRecordCount = PageList.RecordCount

        'This call to the ctlFormTabs control, part of the Framework library adds much of this 
        'page's navigational elements: It's primary crumbs, the tabs and subtabs, and the
        'secondary crumbs
        With ctlFormTabs
            .CCSection = CCSection.Admin
            .AddCrumb("Assignment Types", "")
        End With

        ' This button is just a link... it's not really a submit button on the form
        With ctlFormButtons
            ' This is the button whose plain postback triggers the redirect above.
            .AddButton(" New ")
        End With


    End Sub
#End Region


End Class
End Namespace
