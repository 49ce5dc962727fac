' Builds the data for a project-setup email: the load handler reads user, company, project and
' status values from the query string, loads the session for that user, and stops early unless
' both the user and company keys are non-zero. GetData then fills the project header fields and
' dashboard link, and GetList fills three views (tasks, predecessors, assignments) for the same
' project. The protected helpers format one task row and turn the predecessor and assignment views
' into comma-joined text, so they give meaningful output only after GetList has run.
Imports FCL = com.TheSilentGroup.Fluorine

Namespace WJAPP.Emails
Public Class ProjectSetup
	Inherits WJAPP.Framework.MobilePage
	Protected mlUserKey As Long
	Protected mlCompanyKey As Long
	Protected mlProjectKey As Long
	Protected mlAction As Long
	Protected mlOldStatusKey As Long
	Protected msOldStatusName As String
	Protected msStatusName As String
	''' <summary>
	''' Picks which project column GetData reads as the status name; it stays "ProjectStatus" unless
	''' the query string supplies a non-empty StatusType.
	''' </summary>
	Protected msStatusType As String = "ProjectStatus"
	Protected msProjectNumber As String
	Protected msProjectName As String
	Protected msProjectStartDate As String
	Protected msProjectCompleteDate As String
	Protected msStatusNotes As String
	Protected msDetailNotes As String
	Protected mdvTasks As DataView
	Protected mdvPred As DataView
	Protected mdvAssign As DataView
	''' <summary>
	''' Both flags are captured right after their own query, because d is reused for each query and
	''' its state reflects only the last call.
	''' </summary>
	Protected mbHasAssigned As Boolean
	Protected mbHasPred As Boolean

	Protected msSubject As String
    Protected msMessageType As String
    Private rStep As DataRowView
    Private arrDeliverables As Array
    Public s As GALTEVIO.Framework.DBSession = New GALTEVIO.Framework.DBSession
    Protected allPages As FCL.ASObject
	Protected mlApprovalStepKey As Long
	Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
	Protected mbCancel As Boolean = False
	Protected dr As DataRowView
    Protected comments As DataView
    Private qsHash As New Hashtable
    Protected msRoundStatus As String = ""
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    Protected sendBundleEmail As Boolean = False
    Protected notifyUserKey As Long
    Protected msErrors As String
    Protected dueDate As String
    Protected projectLink As String = "#"

    ''' <summary>
    ''' s.Load runs before the key check because GetData later formats dates with s.Culture; when
    ''' the check fails, the views stay Nothing and both flags stay False, so GetAssigned and
    ''' GetPredecessors return "".
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
        mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0)
        mlAction = u.OverrideBlank(QS("Action"), 0)
        mlOldStatusKey = u.OverrideBlank(QS("OldStatusKey"), 0)
        msOldStatusName = u.OverrideBlank(QS("OldStatusName"), "")
        ' Only a non-empty value replaces the default; an empty or missing StatusType keeps
        ' "ProjectStatus".
        If u.OverrideBlank(QS("StatusType"), "").Length > 0 Then
            msStatusType = u.OverrideBlank(QS("StatusType"), "")
        End If

        s.Load("user", mlUserKey)
        If mlUserKey = 0 Or mlCompanyKey = 0 Then Return
        msMessage = "[MESSAGE]"
        GetData()
        GetList()

    End Sub

    Private Sub GetData()

        Dim dr As DataRow = bi.GetProjectRow(mlProjectKey)
        Dim sWJURL As String
        ' The base address is chosen once here and reused for the dashboard link below.
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            sWJURL = "http://localhost/WJAPP/default.aspx"
        Else
            sWJURL = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx"
        End If


        ' projectLink keeps its "#" default unless the key is positive; for key 42 it becomes the
        ' base address plus "?aid=projects.dashboard.dash&k=42".
        If u.OverrideNull(mlProjectKey, 0) > 0 Then
            projectLink = sWJURL & "?aid=projects.dashboard.dash&k=" & mlProjectKey
        End If

        msProjectNumber = u.OverrideNull(dr("ProjectNumber"), String.Empty)
        msProjectName = u.OverrideNull(dr("ProjectName"), String.Empty)

        ' Dates are rendered in the culture of the session loaded in Page_Load.
        msProjectStartDate = u.ToLocalDate(u.OverrideBlank(dr("StartDate")), s.Culture)
        msProjectCompleteDate = u.ToLocalDate(u.OverrideBlank(dr("CompleteDate")), s.Culture)

        ' "ProjectBillingStatus" is the only value that switches columns; any other StatusType
        ' reads the ProjectStatus column.
        If msStatusType = "ProjectBillingStatus" Then
            msStatusName = u.OverrideBlank(dr("ProjectBillingStatus"), "")
        Else
            msStatusName = u.OverrideBlank(dr("ProjectStatus"), "")
        End If


        msStatusNotes = u.OverrideNull(dr("StatusNotes"), "")
        msDetailNotes = u.OverrideNull(dr("DetailedNotes"), "")
    End Sub
    Private Sub GetList()
        ' Parameters are cleared once, so the same @ProjectKey is sent to all three stored
        ' procedures below.
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        mdvTasks = d.ExecuteDataView("sptTaskGetList")
        mdvPred = d.ExecuteDataView("sptTaskGetProjectPredecessorList")
        mbHasPred = d.Populated
        mdvAssign = d.ExecuteDataView("sptTaskGetProjectAssignedList")
        mbHasAssigned = d.Populated
        ' Roll up the plan, actual and baseline dates to the summary tasks
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanStart", GALTEVIO.Framework.Utilities.DateDirection.Down)
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanComplete", GALTEVIO.Framework.Utilities.DateDirection.Up)
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "ActStart", GALTEVIO.Framework.Utilities.DateDirection.Down)
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "ActComplete", GALTEVIO.Framework.Utilities.DateDirection.Up)
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseStart", GALTEVIO.Framework.Utilities.DateDirection.Down)
        u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseComplete", GALTEVIO.Framework.Utilities.DateDirection.Up)
    End Sub
    ''' <summary>
    ''' Indents by 10 px per TaskLevel (level 3 gives margin-left:30px) and bolds rows whose
    ''' TaskType is 1; only TaskName is HTML-encoded, TaskID is inserted as it is.
    ''' </summary>
    Protected Function FormatTask(ByVal row As DataRow) As String
        If row("TaskType") = 1 Then
            Return "<div style=""font-family:arial;font-weight:bold;font-size:9px; margin-left:" & (10 * u.OverrideNull(row("TaskLevel"), 0)) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskName"), "")) & "</div>"
        Else
            Return "<div style=""font-family:arial;font-size:9px; margin-left:" & (10 * u.OverrideNull(row("TaskLevel"), 0)) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskName"), "")) & "</div>"
        End If
    End Function
    ''' <summary>
    ''' Filters the shared assignment view to one task and joins the initials with commas, e.g.
    ''' "AB,CD"; the filter stays on mdvAssign after the call, and taskKey is placed into the filter
    ''' expression unquoted, so it must be numeric text.
    ''' </summary>
    Protected Function GetAssigned(ByVal taskKey As String) As String
        Dim drv As DataRowView
        Dim res As String = Nothing
        If mbHasAssigned Then
            mdvAssign.RowFilter = "TaskKey = " & taskKey
            For Each drv In mdvAssign
                res = res & drv("Initials")
                res = res + ","
            Next
            ' Each initial is followed by a comma, so the last one is trimmed; with no matching
            ' rows res stays Nothing, Len gives 0 and "" is returned.
            If Len(res) > 0 Then
                Return Left(res, Len(res) - 1)
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Works like GetAssigned on the predecessor view, adding the lag in parentheses when it is
    ''' positive, so two predecessors give text such as "5(2),7".
    ''' </summary>
    Protected Function GetPredecessors(ByVal taskKey As String) As String
        Dim drv As DataRowView
        Dim res As String = Nothing
        If mbHasPred Then
            mdvPred.RowFilter = "TaskKey = " & taskKey
            For Each drv In mdvPred
                res = res + u.OverrideNull(drv("TaskID"), "")
                If drv("Lag") > 0 Then
                    res = res + "(" & drv("Lag") & ")"
                End If
                res = res + ","
            Next
            If Len(res) > 0 Then
                Return Left(res, Len(res) - 1)
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

End Class
End Namespace
