' Builds a read-only summary of one time sheet from keys in an encrypted link, along with a status
' message and a mobile link chosen by action code. Page_Load checks the keys and the user's
' company. It then calls GetData for the header, and binds three grids from stored procedures that
' share one parameter list.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Namespace Time
Partial Public Class emailtimesheet
    Inherits GALTEVIO.Framework.Page

    Protected mlTimeSheetKey As Long
    Protected mlUserKey As Long
    Protected mlCompanyKey As Long
    Protected miAction As Short
    Protected miLinkSource As Short
    Protected tblTime As System.Web.UI.HtmlControls.HtmlTable
    Protected PageList As DataGrid
    Protected ProjectList As DataGrid
    Protected DayList As DataGrid

    Protected msEditLink As String
    Protected msMessage As String
    Protected msTimeSheetHeader As String
    Protected msApprovalComments As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load( _
                           ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles MyBase.Load


        ' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
        ' keys are read from that link alone, never from a plain query string or a post.
        If IsPostBack Then Exit Sub
        DualModeQS = False
        ' Blank values become 0, so a missing key falls through to the check below.
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        miAction = CShort(u.OverrideBlank(QS("Action", False), 0, ""))
        mlTimeSheetKey = u.OverrideBlank(QS("TimeSheetKey", False), 0, "")

        ' Any zero key ends the load, leaving every field empty and no grid bound.
        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlTimeSheetKey = 0 Then Exit Sub

        s.Load("user", mlUserKey, False)
        ' A user from a different company than the link names gets the same empty page.
        If Not mlCompanyKey = s.CompanyKey Then Exit Sub

        ' Action 1 means sent for approval, 2 approved and 3 rejected. Any other code leaves
        ' msMessage and msEditLink empty, but the data still loads.
        Select Case miAction
            Case 1
                msMessage = "This time sheet has been sent for your approval"
                msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../approval/approve_time.aspx&TimeSheetKey=" & mlTimeSheetKey, False)
            Case 2
                msMessage = "This time sheet has been approved"
                msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/viewtimesheet.aspx", "TimeSheetKey=" & mlTimeSheetKey & "&LinkSource=1", False)
            Case 3
                msMessage = "This time sheet has been rejected"
                msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/singleentry.aspx", "TimeSheetKey=" & mlTimeSheetKey & "&LinkSource=1", False)
        End Select

        mlTheme = s.Theme
        msStyle = "../styles.aspx?CK=" & s.CompanyKey

        ' GetData clears the parameter list itself, so it must run before @TimeSheetKey is added
        ' for the grids.
        GetData()

        'Time Entry  list
        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        PageList.DataSource = d.ExecuteDataView("sptTimeGetList")
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.PageVariables.Add("LinkSource", miLinkSource)

        'Day summary
        DayList.DataSource = d.ExecuteDataView("sptTimeSheetDaySummary")
        DayList.s = s
        DayList.Theme = mlTheme


        'Project summary
        ProjectList.DataSource = d.ExecuteDataView("sptTimeSheetProjectSummary")
        ProjectList.s = s
        ProjectList.Theme = mlTheme

        ' Binds all three grids and the page's binding expressions in one pass, after every field
        ' above is set.
        Me.DataBind()


    End Sub


    ''' <summary>
    ''' Reads the time sheet row and fills msTimeSheetHeader and msApprovalComments. If no row is
    ''' returned, both stay empty. For example, a name of Ann with dates 1/1 and 1/7 gives "Time
    ''' Sheet for Ann  1/1 - 1/7", with two spaces before the dates.
    ''' </summary>
    Private Sub GetData()

        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", mlTimeSheetKey, 0, 0)

        row = d.ExecuteDataRow("sptTimeSheetGet")

        If d.Populated Then
            ' Null columns become empty text, so a missing date still yields a header with only
            ' the hyphen between blanks.
            Dim sName As String = u.OverrideNull(row("UserName"), "")
            Dim sStartDate As String = u.OverrideNull(row("StartDate"), "")
            Dim sEndDate As String = u.OverrideNull(row("EndDate"), "")
            msApprovalComments = u.OverrideNull(row("ApprovalComments"))

            msTimeSheetHeader = "Time Sheet for " & sName & "  " & sStartDate & " - " & sEndDate
        End If


    End Sub




End Class
End Namespace
