' Shows a project budget drill-down grid for the logged-in user. On a postback the filters come
' from the form, and on a first load they come from session values. The filters are written back
' to the session on every load, so the next first visit starts with them. For client-vendor
' logins, the client comes from the session, and the hour and cost columns are dropped unless the
' client_hours right is held. When no error was recorded, LoadGrid builds an SQL query over
' vProjectBudgetSummary that is limited to the user's assigned projects and, if
' restrictToGLCompany says so, to the user's GL companies, and binds the result to PageList.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Reports
Public Class proj_projectsummary
    Inherits GALTEVIO.Framework.ReportPage

    ''' <summary>
    ''' The status codes are -1 for active only, -2 for inactive only, and -3 for all projects. Any
    ''' positive value selects a single project status, as handled in LoadGrid.
    ''' </summary>
    Protected mlProjectStatusKey As Long
    Protected msClientID As String
    Protected mlClientKey As Long = 0
    Protected mlClientDivisionKey As Long
    Protected mlClientProductKey As Long
    Protected mlOfficeKey As Long
    Protected mlAccountManagerKey As Long
    Protected mbViewHours As Boolean

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        InitPage("legacy_proj_projectsummary", "")

        If IsPostBack Then
            mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), 0, "")
            msClientID = u.OverrideBlank(Request.Form("ClientID"))
            mlAccountManagerKey = u.OverrideBlank(Request.Form("AccountManagerKey"), 0, "")
            mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), 0, "")
            mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), 0, "")
            mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0, "")
        Else
            ' A first load restores status, client ID, account manager and office from the
            ' session. Division and product are never saved there, so they restart at 0.
            mlProjectStatusKey = u.OverrideBlank(s.Session("rpt_ProjectStatusKey"), 0, "")
            msClientID = u.OverrideBlank(s.Session("rpt_ClientID"))
            mlAccountManagerKey = u.OverrideBlank(s.Session("rpt_AccountManagerKey"), 0, "")
            mlOfficeKey = u.OverrideBlank(s.Session("rpt_OfficeKey"), 0, "")
            mlClientDivisionKey = 0
            mlClientProductKey = 0

        End If

        'Validate client
        If s.ClientVendorLogin = False Then

            ' For staff logins, an entered client ID must resolve to a nonzero key. Otherwise an
            ' error is recorded and LoadGrid is skipped.
            If Len(msClientID) > 0 Then

                mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)

                If mlClientKey = 0 Then
                    u.ErrorAdd("The " & s.LangS("Client") & " ID specified is invalid")
                End If

            End If
        Else 'Client vendor logged on
            ' A client-vendor login takes its client key from the ClientVendorKey session value
            ' rather than from the form, and the client ID row is hidden.
            mlClientKey = s.Session("ClientVendorKey", 0L)
            trClientID.Visible = False
        End If


        With ctlFormTabs
            .AddCrumb("Project Budget Drill Down", "")
            .CCSection = CCSection.Staff
            .Theme = mlTheme
        End With

        With s
            ' These values are saved on every load, including when validation fails, so the last
            ' filters return on the next first visit. Division and product are not saved.
            .SetValue("rpt_ProjectStatusKey", mlProjectStatusKey, False)
            .SetValue("rpt_ClientID", msClientID, False)
            .SetValue("rpt_AccountManagerKey", mlAccountManagerKey, False)
            .SetValue("rpt_OfficeKey", mlOfficeKey, False)
            .Save()
        End With

        ' Staff logins always see hours. Client-vendor logins see them only when s.Right returns
        ' True for client_hours.
        mbViewHours = True
        If s.ClientVendorLogin = True Then
            mbViewHours = s.Right("client_hours")
        End If

        If Not mbViewHours Then
            ' Items are removed from the highest index down, so each call still targets the column
            ' named in its comment even if a removal shifts the later positions.
            PageList.RemoveItem(4)  'Total Gross
            PageList.RemoveItem(3)  'Extra Costs
            PageList.RemoveItem(2)  'Total Time
        End If


        ' An invalid client ID leaves the grid unbound, while the filter form is still rendered.
        If u.ErrorCount = 0 Then
            LoadGrid()
        End If

        With ctlFormButtons
            .AddButton("Run Report")
        End With

    End Sub

    Private Sub LoadGrid()

        Dim bRestricToGLCompany As Boolean

        ' This is read before the query is built because it decides whether the GL company
        ' subquery is appended.
        bRestricToGLCompany = restrictToGLCompany()

        Dim msSQL As String

        msSQL = "SELECT vp.*, ISNULL(vp.ProjectTypeKey, 0) as NoProjectTypeKey"

        ' NULL amounts count as 0 in these totals. For example, EstHours 40, ApprovedCOHours 10
        ' and ActHours 35 give BudgetHours 50 and RemainingHours 15.
        msSQL &= ", ISNULL(EstHours, 0) + ISNULL(ApprovedCOHours, 0) as BudgetHours"
        msSQL &= ", ISNULL(EstHours, 0) + ISNULL(ApprovedCOHours, 0) - ISNULL(ActHours, 0) as RemainingHours"
        msSQL &= ", ISNULL(EstLabor, 0) + ISNULL(EstExpenses, 0) + ISNULL(ApprovedCOLabor, 0) + ISNULL(ApprovedCOExpense, 0) as TotalBudget"
        msSQL &= ", ISNULL(ActualLabor, 0) + ISNULL(ExpReceiptAmt, 0) + ISNULL(MiscCostAmt, 0) + ISNULL(VoucherAmt, 0) + ISNULL(PreBilledPOAmt, 0) as TotalGross2"
        ' ActualRemaining is TotalBudget minus TotalGross2. For example, a budget of 1000 with 600
        ' of labor and 150 of expense receipts leaves 250.
        msSQL &= ", (ISNULL(EstLabor, 0) + ISNULL(EstExpenses, 0) + ISNULL(ApprovedCOLabor, 0) + ISNULL(ApprovedCOExpense, 0)) - (ISNULL(ActualLabor, 0) + ISNULL(ExpReceiptAmt, 0) + ISNULL(MiscCostAmt, 0) + ISNULL(VoucherAmt, 0) + ISNULL(PreBilledPOAmt, 0)) as ActualRemaining"


        ' Joining tAssignment on the user key keeps only projects to which the current user is
        ' assigned.
        msSQL &= " FROM vProjectBudgetSummary vp (nolock), tAssignment a (nolock)"

        msSQL &= " WHERE vp.ProjectKey = a.ProjectKey and vp.CompanyKey = " & s.CompanyKey
        msSQL &= " AND a.UserKey = " & s.UserKey

        ' A status key of -3 or 0 adds no status condition, so every project that passes the other
        ' filters is listed.
        If mlProjectStatusKey = -1 Then 'if active...
            msSQL &= " AND vp.Active = 1"
        Else
            If mlProjectStatusKey = -2 Then 'Inactive
                msSQL &= " AND vp.Active = 0"
            Else  'All or only matching selection..
                If mlProjectStatusKey > 0 Then
                    msSQL &= " AND vp.ProjectStatusKey = " & mlProjectStatusKey
                End If
            End If
        End If

        ' Keeps only projects whose GL company appears for this user in tUserGLCompanyAccess.
        If bRestricToGLCompany = True Then
            msSQL &= " and vp.GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & s.UserKey & ") "
        End If

        ' A client filter also matches companies whose ParentCompanyKey is that client. For
        ' example, client 10 also brings in company 25 when company 25's parent is 10.
        If mlClientKey > 0 Then
            msSQL &= " AND ( vp.ClientKey = " & mlClientKey
            msSQL &= " Or vp.ClientKey IN (SELECT CompanyKey FROM tCompany (NOLOCK) WHERE ParentCompanyKey = " & mlClientKey
            msSQL &= " )) "
        End If

        ' Division, product, account manager and office each filter only for a positive key, and 0
        ' adds no condition.
        If mlClientDivisionKey > 0 Then
            msSQL &= " AND vp.ClientDivisionKey = " & mlClientDivisionKey
        End If

        If mlClientProductKey > 0 Then
            msSQL &= " AND vp.ClientProductKey = " & mlClientProductKey
        End If

        If mlAccountManagerKey > 0 Then
            msSQL &= " AND vp.AccountManager = " & mlAccountManagerKey
        End If

        If mlOfficeKey > 0 Then
            msSQL &= " AND vp.OfficeKey = " & mlOfficeKey
        End If


        ' Sorting by CustomerID, then ProjectNumber, groups each client's projects together in the
        ' grid.
        msSQL &= " Order By CustomerID, ProjectNumber"

        ' The data source, session object and theme are all set before DataBind runs.
        PageList.DataSource = d.ExecuteDataView(CommandType.Text, msSQL)
        PageList.s = s
        PageList.Theme = mlTheme

        PageList.DataBind()


    End Sub

    Protected Function ClientDivisionDD() As String
        With d
            .RemoveParameters(False)
            .AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
            .AddParameter("@ClientDivisionKey", mlClientDivisionKey, 0, 0)
            Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey", ""), mlClientDivisionKey)
        End With
    End Function

    Protected Function ClientProductDD() As String

        With d
            .RemoveParameters(False)
            .AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
            If mlClientDivisionKey = 0 Then
                Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)
            Else
                .AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
                Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)

            End If
        End With

    End Function

    ''' <summary>
    ''' The fixed entries -1, -2 and -3 come before the company's own statuses, and their values are
    ''' the codes that LoadGrid checks.
    ''' </summary>
    Function ProjectStatusDD() As String
        Dim msOut As String

        With d
            .RemoveParameters(False)
            .AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            msOut = "<option value='-1'>All Active Projects</option>"
            msOut &= "<option value='-2'>All Inactive Projects</option>"
            msOut &= "<option value='-3'>All Projects</option>"
            msOut &= u.DDBuildDropDown(.ExecuteDataView("sptProjectStatusGetList"), "ProjectStatus", "ProjectStatusKey", True)
            Return u.DDSetSelected(msOut, mlProjectStatusKey)
        End With

    End Function

    Protected Function AccountManagerDD() As String

        ' The account manager list comes fully built from ActiveUserList, and the current account
        ' manager key is selected in it.
        Return u.DDSetSelected(f.ActiveUserList(s.CompanyKey, "", "", 0, 0), mlAccountManagerKey)
    End Function

    Protected Function OfficeDD() As String

        With d
            .RemoveParameters(False)
            .AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            .AddParameter("@OfficeKey", mlOfficeKey, 0, 0)

            ' The current office key is sent to sptOfficeGetList along with the company key, and
            ' the same key is then selected.
            Return u.DDSetSelected(u.DDBuildDropDown(.ExecuteDataView("sptOfficeGetList"), "OfficeName", "OfficeKey", "", ""), mlOfficeKey)
        End With

    End Function

    ''' <summary>
    ''' Returns True only when the scalar is exactly 1. That scalar is the RestrictToGLCompany
    ''' preference of the user's OwnerCompanyKey, or of the user's own CompanyKey when
    ''' OwnerCompanyKey is NULL, and a NULL preference reads as 0.
    ''' </summary>
    Protected Function restrictToGLCompany() As Boolean
        Dim msSQL As String

        msSQL = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        msSQL &= " from tUser u (nolock) "
        msSQL &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        msSQL &= " Where u.UserKey = " & s.UserKey

        With d
            .RemoveParameters(False)
            Dim iDoGracePeriod As Integer = CInt(.ExecScalar(CommandType.Text, msSQL))
            If iDoGracePeriod = 1 Then
                Return True
            Else
                Return False
            End If

        End With
    End Function


End Class
End Namespace
