' Reads single records and display values from the database by key, mostly through named stored
' procedures, and builds option lists for pickers. Most lookups create their own DAL, add one
' typed parameter and run a stored procedure. They then either return the DataRow as it comes or
' pick one column from it, falling back to a fixed text such as "Unknown" or to a zero key when
' dal.Populated is false. A second group works through d instead, calling
' d.RemoveParameters(False) before adding its parameters. GetGLCompanyKey combines the company
' preference row with the user row, and the dropdown builders feed a DataView from a list
' procedure through u's DD helpers.
Imports System.Web
Imports System.Math
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Twilio
Imports EWSoftware.PDI
Imports EWSoftware.PDI.Data
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports Twilio.Types
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports PreMailer.Net
Imports nsoftware.InPayWeb
Imports System.Drawing.Imaging
Imports ChilkatDotNet45
Imports ITHit.WebDAV.Client

Partial Public Class Functions

    Public Function GetWebDavProjectFolderRow(lProjectKey As Long) As DataRow
        Dim dal As DAL = New DAL

        If lProjectKey < 0 Then
            dal.AddParameter("@CampaignKey", SqlDbType.Int, -lProjectKey)
            Return dal.ExecuteDataRow("sptCampaignGetWebDavFolderNames")
        Else
            dal.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
            Return dal.ExecuteDataRow("sptProjectGetWebDavFolderNames")
        End If
    End Function

    ''' <summary>
    ''' The row is passed back straight from ExecuteDataRow with no Populated check, so callers deal
    ''' with an unknown key themselves. This AddParameter form also passes a size of 16 alongside
    ''' the Int type.
    ''' </summary>
    Public Function GetChangeRequestRow(ByVal lChangeKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ChangeKey", SqlDbType.Int, 16, lChangeKey)
        Return dal.ExecuteDataRow("sptChangeGet")
    End Function

    Public Function GetChangeRequestDefRow(lChangeDefKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, lChangeDefKey)
        Return dal.ExecuteDataRow("sptChangeDefGet")
    End Function

    ''' <summary>
    ''' Like the other Get...Row methods here, each call builds a fresh DAL, so no parameters carry
    ''' over from an earlier lookup.
    ''' </summary>
    Public Function GetActivityRow(ByVal lActivityKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ActivityKey", SqlDbType.Int, lActivityKey)
        Return dal.ExecuteDataRow("sptActivityGet")
    End Function

    ''' <summary>
    ''' Works through d rather than a new DAL, which is why the parameter list is cleared first. An
    ''' unknown activity gives an empty string here, not "Unknown".
    ''' </summary>
    Public Function GetActivitySubject(ByVal activityKey As Long) As String
        Dim row As DataRow

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey)
        row = d.ExecuteDataRow("sptActivityGet")
        If d.Populated Then
            Return u.OverrideNull(row("Subject"))
        Else
            Return ""
        End If
    End Function

    Public Function GetActivityStatusRow(ByVal lActivityStatusKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ActivityStatusKey", SqlDbType.Int, lActivityStatusKey)
        Return dal.ExecuteDataRow("sptActivityStatusGet")
    End Function

    Public Function GetActivityTypeRow(ByVal lActivityTypeKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ActivityTypeKey", SqlDbType.Int, lActivityTypeKey)
        Return dal.ExecuteDataRow("sptActivityTypeGet")
    End Function

    Public Function GetActivityStatusDefaultRow(ByVal lCompanyKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@CompanyKey", SqlDbType.Int, lCompanyKey)
        Return dal.ExecuteDataRow("sptActivityStatusDefaultGet")
    End Function

    Public Function GetMediaEstimateRow(ByVal lEstimateKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@MediaEstimateKey", SqlDbType.Int, lEstimateKey)
        Return dal.ExecuteDataRow("sptMediaEstimateGet")
    End Function

    Public Function GetMediaPlanRow(ByVal lMediaPlanKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@MediaPlanKey", SqlDbType.Int, lMediaPlanKey)
        Return dal.ExecuteDataRow("sptMediaPlanGet")
    End Function

    Public Function GetEstimateRow(ByVal lEstimateKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@EstimateKey", SqlDbType.Int, lEstimateKey)
        Return dal.ExecuteDataRow("sptEstimateGet")
    End Function

    ''' <summary>
    ''' Maps keys 1 to 5 to their labels, for example 3 gives "Labor Cost". Any other value,
    ''' including 0 and negatives, yields "???" rather than an empty string.
    ''' </summary>
    Public Function GetAllocatedByName(ByVal lAllocatedByKey As Long) As String
        Select Case lAllocatedByKey
            Case 1
                Return "VALLELOR"
            Case 2
                Return "Hours"
            Case 3
                Return "Labor Cost"
            Case 4
                Return "Total Bill"
            Case 5
                Return "None"
            Case Else
                Return "???"
        End Select
    End Function

    ''' <summary>
    ''' Reverse of GetAllocatedByName, compared case-insensitively. "VALLELOR" has no case here, so key 1
    ''' is never returned and "vallelor" gives -1 like any unknown text. A Nothing argument throws on
    ''' ToLower.
    ''' </summary>
    Public Function GetAllocateOHKey(ByVal sAllocateBy As String) As Long
        Select Case sAllocateBy.ToLower
            Case "hours"
                Return 2
            Case "labor cost"
                Return 3
            Case "total bill"
                Return 4
            Case "none"
                Return 5
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' The column value comes out as an Object and is converted to String on return, so the
    ''' OfficeName column must hold a value. A missing office gives "Unknown".
    ''' </summary>
    Public Function GetOfficeName(ByVal lOfficeKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@OfficeKey", SqlDbType.Int, lOfficeKey)
        row = dal.ExecuteDataRow("sptOfficeGet")
        If dal.Populated Then
            Return row("OfficeName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Uses the same procedure and fallback as GetOfficeName but returns the OfficeID column, so a
    ''' caller needing both names and IDs makes two database calls.
    ''' </summary>
    Public Function GetOfficeID(ByVal lOfficeKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@OfficeKey", SqlDbType.Int, lOfficeKey)
        row = dal.ExecuteDataRow("sptOfficeGet")
        If dal.Populated Then
            Return row("OfficeID")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetGLBudgetName(ByVal lGLBudgetKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@GLBudgetKey", lGLBudgetKey)
        row = dal.ExecuteDataRow("sptGLBudgetGet")
        If dal.Populated Then
            Return row("BudgetName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Finds a budget by company and exact name with an inline text command rather than a stored
    ''' procedure. It returns 0 when no row matches.
    ''' </summary>
    Public Function GetGLBudgetKeyByName(ByVal companyKey As Long, budgetName As String) As Long
        Dim dal As DAL = New DAL, row As DataRow

        ' Every single quote in the name is doubled so it stays inside the quoted literal. For
        ' example, Q1 Client's Plan is sent as 'Q1 Client''s Plan'.
        Dim cmd As String = "SELECT * from tGLBudget WHERE CompanyKey = " & companyKey.ToString & " and BudgetName = '" & Replace(budgetName, "'", "''") & "'"
        row = dal.ExecuteDataRow(CommandType.Text, cmd)
        If dal.Populated Then
            Return row("GLBudgetKey")
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Falls back to "Unknown" for a missing department, the same convention the other name lookups
    ''' use, so callers cannot tell a missing record from a record literally named Unknown.
    ''' </summary>
    Public Function GetDepartmentName(ByVal lDepartmentKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@DepartmentKey", SqlDbType.Int, lDepartmentKey)
        row = dal.ExecuteDataRow("sptDepartmentGet")
        If dal.Populated Then
            Return row("DepartmentName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetItemDepartmentRow(ByVal lItemKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
        Return dal.ExecuteDataRow("sptItemDepartmentGet")
    End Function

    ''' <summary>
    ''' Joins number and name with a spaced backslash, so number 1001 and name Website give "1001 \
    ''' Website".
    ''' </summary>
    Public Function GetProjectName(lProjectKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
        row = dal.ExecuteDataRow("sptProjectGetBasic")
        If dal.Populated Then
            Return row("ProjectNumber") & " \ " & row("ProjectName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Reads the same sptProjectGetBasic row as GetProjectName but returns only the number.
    ''' </summary>
    Public Function GetProjectNumber(lProjectKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
        row = dal.ExecuteDataRow("sptProjectGetBasic")
        If dal.Populated Then
            Return row("ProjectNumber")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Maps a Slack channel ID, scoped to one company, to a project key. The ID is sent as NVarChar
    ''' of size 20, and 0 means no project matched.
    ''' </summary>
    Public Function GetProjectKeyBySlackChannelID(CompanyKey As Long, slackChannelID As String) As Long
        Dim row As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
        dal.AddParameter("@SlackChannelID", SqlDbType.NVarChar, 20, slackChannelID)
        row = dal.ExecuteDataRow("sptProjectGetBySlackChannelID")
        If dal.Populated Then
            Return row("ProjectKey")
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Looks up an activity by Slack thread timestamp text alone, with no company scope. 0 means no
    ''' activity matched.
    ''' </summary>
    Public Function GetActivityKeyBySlackThreadTS(slackThreadTS As String) As Long
        Dim row As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@SlackThreadTS", SqlDbType.NVarChar, 20, slackThreadTS)
        row = dal.ExecuteDataRow("sptActivityGetBySlackThreadTS")
        If dal.Populated Then
            Return row("ActivityKey")
        Else
            Return 0
        End If
    End Function

    Public Function GetTeamName(ByVal lTeamKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TeamKey", SqlDbType.Int, lTeamKey)
        row = dal.ExecuteDataRow("sptTeamGet")
        If dal.Populated Then
            Return row("TeamName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' TaskID passes through u.OverrideNull with "" and is joined to TaskName with " - ", so ID T1
    ''' and name Design give "T1 - Design".
    ''' </summary>
    Public Function GetTaskName(lTaskKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TaskKey", SqlDbType.Int, lTaskKey)
        row = dal.ExecuteDataRow("sptTaskGet")
        If dal.Populated Then
            Return u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' The function is declared As String but produces numbers, so the not-found 0 reaches callers
    ''' as the text "0". The column value is converted to String the same way.
    ''' </summary>
    Public Function GetTaskPredecessorsComplete(lTaskKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TaskKey", SqlDbType.Int, lTaskKey)
        row = dal.ExecuteDataRow("sptTaskGet")
        If dal.Populated Then
            Return u.OverrideNull(row("PredecessorsComplete"), 0L)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Despite the name, this returns the whole mobile-detail row for one task-user key, with no
    ''' Populated check.
    ''' </summary>
    Public Function GetTaskUser(lTaskUserKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@TaskUserKey", SqlDbType.Int, lTaskUserKey)
        Return dal.ExecuteDataRow("sptTaskUserGetMobileDetail")
    End Function

    ''' <summary>
    ''' Reports whether any row in the task's assignment list has a UserKey above zero after
    ''' u.OverrideNull with 0L. The loop returns at the first such row.
    ''' </summary>
    Public Function GetTaskUserHasAssigned(lTaskKey As Long) As Boolean
        Dim dal As DAL = New DAL, dtAssigned As DataTable

        dal.AddParameter("@TaskKey", SqlDbType.Int, lTaskKey)
        dtAssigned = dal.ExecuteDataTable("sptTaskUserGetListForTask")
        ' An empty list and a list whose rows all fail the test both end in False, so the Count
        ' check does not change the result.
        If dtAssigned.Rows.Count > 0 Then
            For Each dr As DataRow In dtAssigned.Rows
                If u.OverrideNull(dr("UserKey"), 0L) > 0 Then Return True
            Next
            Return False
        Else
            Return False
        End If
    End Function

    Public Function GetTaskRow(ByVal lTaskKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@TaskKey", SqlDbType.Int, lTaskKey)
        Return dal.ExecuteDataRow("sptTaskGet")
    End Function

    ''' <summary>
    ''' The caller chooses the text returned for a missing item through sNotFound, while a found
    ''' item's name goes through u.OverrideNull with String.Empty.
    ''' </summary>
    Public Function GetItemName(ByVal lItemKey As Long, ByVal sNotFound As String) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
        row = dal.ExecuteDataRow("sptItemGet")
        If dal.Populated Then
            Return u.OverrideNull(row("ItemName"), String.Empty)
        Else
            Return sNotFound
        End If
    End Function

    ''' <summary>
    ''' Reads the same sptItemGet row as GetItemName. A missing item gives String.Empty rather than
    ''' "Unknown".
    ''' </summary>
    Public Function GetItemStandardDescription(ByVal lItemKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
        row = dal.ExecuteDataRow("sptItemGet")
        If dal.Populated Then
            Return u.OverrideNull(row("StandardDescription"), String.Empty)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' sNotFound is optional here and defaults to an empty string, unlike GetItemName and
    ''' GetTitleName, where callers must supply it.
    ''' </summary>
    Public Function GetServiceDescription(ByVal lServiceKey As Long, Optional ByVal sNotFound As String = "") As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ServiceKey", SqlDbType.Int, lServiceKey)
        row = dal.ExecuteDataRow("sptServiceGet")
        If dal.Populated Then
            Return u.OverrideNull(row("Description"), String.Empty)
        Else
            Return sNotFound
        End If
    End Function

    Public Function GetTitleName(ByVal lTitleKey As Long, ByVal sNotFound As String) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TitleKey", SqlDbType.Int, lTitleKey)
        row = dal.ExecuteDataRow("sptTitleGet")
        If dal.Populated Then
            Return u.OverrideNull(row("TitleName"), "")
        Else
            Return sNotFound
        End If
    End Function

    ''' <summary>
    ''' Returns the FormName column; GetFormDefRow below runs the same procedure and returns the
    ''' whole row.
    ''' </summary>
    Public Function GetFormDefName(lFormDefKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@FormDefKey", SqlDbType.Int, lFormDefKey)
        row = dal.ExecuteDataRow("sptFormDefGet")
        If dal.Populated Then
            Return row("FormName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetFormDefRow(ByVal lFormDefKey As Long) As DataRow
        Dim dal As DAL = New DAL

        dal.AddParameter("@FormDefKey", SqlDbType.Int, lFormDefKey)
        Return dal.ExecuteDataRow("sptFormDefGet")
    End Function

    ''' <summary>
    ''' Joins ClassID and ClassName with " - ", each through u.OverrideNull, so ID 100 and name
    ''' Marketing give "100 - Marketing".
    ''' </summary>
    Public Function GetClassName(ByVal lClassKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ClassKey", SqlDbType.Int, lClassKey)
        row = dal.ExecuteDataRow("sptClassGet")
        If dal.Populated Then
            Return u.OverrideNull(row("ClassID")) & " - " & u.OverrideNull(row("ClassName"))
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Reads the same sptClassGet row as GetClassName and keeps only the ID part.
    ''' </summary>
    Public Function GetClassID(ByVal lClassKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ClassKey", SqlDbType.Int, lClassKey)
        row = dal.ExecuteDataRow("sptClassGet")
        If dal.Populated Then
            Return u.OverrideNull(row("ClassID"))
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' GetStatusName and GetProjectStatus both query sptProjectStatusGet. This one returns
    ''' ProjectStatus without the u.OverrideNull call that GetProjectStatus applies.
    ''' </summary>
    Public Function GetStatusName(ByVal lProjectStatusKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
        row = dal.ExecuteDataRow("sptProjectStatusGet")
        If dal.Populated Then
            Return row("ProjectStatus")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetBillingStatusName(ByVal lProjectBillingStatusKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, lProjectBillingStatusKey)
        row = dal.ExecuteDataRow("sptProjectBillingStatusGet")
        If dal.Populated Then
            Return row("ProjectBillingStatus")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' The three rate sheet lookups each read a RateSheetName column, but from different
    ''' procedures, so the key must match the kind of sheet being named.
    ''' </summary>
    Public Function GetTimeRateSheetName(ByVal lTimeRateSheetKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TimeRateSheetKey", SqlDbType.Int, lTimeRateSheetKey)
        row = dal.ExecuteDataRow("sptTimeRateSheetGet")
        If dal.Populated Then
            Return row("RateSheetName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetItemRateSheetName(ByVal lItemRateSheetKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ItemRateSheetKey", SqlDbType.Int, lItemRateSheetKey)
        row = dal.ExecuteDataRow("sptItemRateSheetGet")
        If dal.Populated Then
            Return row("RateSheetName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetTitleRateSheetName(ByVal lTitleRateSheetKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@TitleRateSheetKey", SqlDbType.Int, lTitleRateSheetKey)
        row = dal.ExecuteDataRow("sptTitleRateSheetGet")
        If dal.Populated Then
            Return row("RateSheetName")
        Else
            Return "Unknown"
        End If
    End Function


    ''' <summary>
    ''' Decides which GL company applies to a user from the company's preferences. Nothing is chosen
    ''' unless UseGLCompany is set. When RestrictToGLCompany is also set, the user's own
    ''' GLCompanyKey wins if it is above zero, otherwise the preference default is used. Without the
    ''' restriction, only the default is used.
    ''' </summary>
    Public Function GetGLCompanyKey(ByVal CompanyKey As Long, ByVal UserKey As Long) As Long
        Dim GLCompanyKey As Long
        Dim DefaultGLCompanyKey As Long
        Dim RestrictToGLCompany As Long
        Dim UseGLCompany As Long
        Dim drPreferences, drUser As DataRow

        ' The preference row is indexed without a Nothing check, so GetPreferenceRow must return a
        ' row for CompanyKey.
        drPreferences = GetPreferenceRow(CompanyKey)
        DefaultGLCompanyKey = u.OverrideBlank(drPreferences("DefaultGLCompanyKey"), 0L, "")
        UseGLCompany = u.OverrideBlank(drPreferences("UseGLCompany"), 0L, "")
        RestrictToGLCompany = u.OverrideBlank(drPreferences("RestrictToGLCompany"), 0L, "")

        drUser = Nothing
        ' The user row is read only when both flags are set. For example, with Use 1, Restrict 1,
        ' a user GLCompanyKey of 7 and a default of 3, the result is 7. A user key of 0 gives 3,
        ' and Use 0 gives 0 whatever the default.
        If (UseGLCompany And RestrictToGLCompany) Then
            drUser = GetUserRow(UserKey)
        End If
        ' If on a Long tests for nonzero, so any nonzero preference value switches the rule on.
        If UseGLCompany Then
            If RestrictToGLCompany Then
                If (Not drUser Is Nothing) Then
                    If u.OverrideNull(drUser("GLCompanyKey")) > 0 Then
                        GLCompanyKey = u.OverrideNull(drUser("GLCompanyKey"))
                    ElseIf DefaultGLCompanyKey > 0 Then
                        GLCompanyKey = DefaultGLCompanyKey
                    End If
                ElseIf DefaultGLCompanyKey > 0 Then
                    GLCompanyKey = DefaultGLCompanyKey
                End If
            ElseIf DefaultGLCompanyKey > 0 Then
                GLCompanyKey = DefaultGLCompanyKey
            End If
        End If
        ' GLCompanyKey keeps its Long default of 0 until a branch assigns it, so 0 reaches this
        ' return whenever no rule applies or the default is not above zero.
        Return u.OverrideBlank(GLCompanyKey, 0L, "")
    End Function

    Public Function GetGLCompanyName(ByVal GLCompanyKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@GLCompanyKey", SqlDbType.Int, GLCompanyKey)
        row = dal.ExecuteDataRow("sptGLCompanyGet")
        If dal.Populated Then
            Return u.OverrideNull(row("GLCompanyName"))
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Works through d and passes back ExecuteDataRow's result with no Populated check, unlike
    ''' GetGLCompanyName, which runs the same procedure and falls back to "Unknown".
    ''' </summary>
    Public Function GetGLCompanyRow(ByVal GLCompanyKey As Long) As DataRow
        Dim row As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, GLCompanyKey)
        row = d.ExecuteDataRow("sptGLCompanyGet")
        Return row
    End Function
    Public Function GetGLAccountRec(GLAccountRecKey As Long) As DataRow
        Dim row As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountRecKey", GLAccountRecKey)
        row = d.ExecuteDataRow("sptGLAccountRecGet")
        Return row
    End Function
    Public Function GetLeadRow(LeadKey As Long) As DataRow
        Dim row As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@LeadKey", SqlDbType.Int, LeadKey)
        row = d.ExecuteDataRow("sptLeadGet")
        Return row
    End Function
    ''' <summary>
    ''' Runs the same sptLeadGet as GetLeadRow through d. A missing lead gives an empty string, not
    ''' "Unknown".
    ''' </summary>
    Public Function GetLeadSubject(LeadKey As Long) As String
        Dim row As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@LeadKey", LeadKey)
        row = d.ExecuteDataRow("sptLeadGet")
        If d.Populated Then
            Return u.OverrideNull(row("Subject"))
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns the Name column through u.OverrideNull, with "Unknown" only when no row comes back.
    ''' </summary>
    Public Function GetCompanyMediaName(ByVal CompanyMediaKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@CompanyMediaKey", SqlDbType.Int, CompanyMediaKey)
        row = dal.ExecuteDataRow("sptCompanyMediaGet")
        If dal.Populated Then
            Return u.OverrideNull(row("Name"))
        Else
            Return "Unknown"
        End If
    End Function
    Public Function GetMediaMarketName(ByVal MediaMarketKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@MediaMarketKey", SqlDbType.Int, MediaMarketKey)
        row = dal.ExecuteDataRow("sptMediaMarketGet")
        If dal.Populated Then
            Return u.OverrideNull(row("MarketName"))
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Reads the same sptMediaMarketGet row as GetMediaMarketName and returns MarketID instead.
    ''' </summary>
    Public Function GetMediaMarketID(ByVal MediaMarketKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@MediaMarketKey", SqlDbType.Int, MediaMarketKey)
        row = dal.ExecuteDataRow("sptMediaMarketGet")
        If dal.Populated Then
            Return u.OverrideNull(row("MarketID"))
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetSalesTaxName(ByVal lSalesTaxKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@SalesTaxKey", SqlDbType.Int, lSalesTaxKey)
        row = dal.ExecuteDataRow("sptSalesTaxGet")
        If dal.Populated Then
            Return row("SalesTaxName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetLeadStatusName(lLeadStatusKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@LeadStatusKey", SqlDbType.Int, lLeadStatusKey)
        row = dal.ExecuteDataRow("sptLeadStatusGet")
        If dal.Populated Then
            Return row("LeadStatusName")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetBillingGroupCode(ByVal lBillingGroupKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@BillingGroupKey", SqlDbType.Int, lBillingGroupKey)
        row = dal.ExecuteDataRow("sptBillingGroupGet")
        If dal.Populated Then
            Return row("BillingGroupCode")
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetProjectTypeName(ByVal lProjectTypeKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectTypeKey", SqlDbType.Int, lProjectTypeKey)
        row = dal.ExecuteDataRow("sptProjectTypeGet")
        If dal.Populated Then
            Return row("ProjectTypeName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' The procedure name is passed in square brackets, the SQL Server form for a delimited
    ''' identifier.
    ''' </summary>
    Public Function GetDivisionName(lClientDivisionKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ClientDivisionKey", SqlDbType.Int, lClientDivisionKey)
        row = dal.ExecuteDataRow("[sptClientDivisionGet]")
        If dal.Populated Then
            Return row("DivisionName")
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' includeID appends the ID after a hyphen with no spaces, so status Open with ID OP gives
    ''' "Open-OP". Without it, only the status text is returned.
    ''' </summary>
    Public Function GetProjectStatus(ByVal projectStatusKey As Long, Optional includeID As Boolean = False) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@ProjectStatusKey", SqlDbType.Int, projectStatusKey)
        row = dal.ExecuteDataRow("sptProjectStatusGet")
        If dal.Populated Then
            If includeID Then
                Return u.OverrideNull(row("ProjectStatus")) & "-" & u.OverrideNull(row("ProjectStatusID"))
            Else
                Return u.OverrideNull(row("ProjectStatus"))
            End If
        Else
            Return "Unknown"
        End If
    End Function

    Public Function GetSkillName(ByVal skillKey As Long) As String
        Dim dal As DAL = New DAL, row As DataRow

        dal.AddParameter("@SkillKey", SqlDbType.Int, skillKey)
        row = dal.ExecuteDataRow("sptSkillGet")
        If dal.Populated Then
            Return u.OverrideNull(row("SkillName"))
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Builds the address picker for a company, optionally narrowed by entity, entity name and
    ''' entity key. With bShowDefaultOption, the build call also passes the text "Default from
    ''' Company" with value "0"; otherwise False goes in that position.
    ''' </summary>
    Public Function GetAddressDD(ByVal lAddressKey As Long, ByVal lCompanyKey As Long, _
            Optional ByVal sEntity As String = "", Optional ByVal sEntityName As String = "", Optional ByVal lEntityKey As Long = 0, Optional ByVal bShowDefaultOption As Boolean = True) As String
        Dim dv As DataView, sDropDown As String

        d.RemoveParameters(False)
        ' Only @AddressKey goes through u.DBValue with 0L; the other keys are passed as they are.
        d.AddParameter("@AddressKey", u.DBValue(lAddressKey, 0L))
        d.AddParameter("@CompanyKey", lCompanyKey)
        d.AddParameter("@Entity", u.DBValue(sEntity))
        d.AddParameter("@EntityName", sEntityName)
        d.AddParameter("@EntityKey", lEntityKey)
        dv = d.ExecuteDataView("sptAddressGetDDList")
        If bShowDefaultOption = True Then
            sDropDown = u.DDBuildDropDown(dv, "DDAddressName", "AddressKey", "Default from Company", "0")
        Else
            sDropDown = u.DDBuildDropDown(dv, "DDAddressName", "AddressKey", False)
        End If
        ' The selection step runs only for keys above zero, so 0, which is also the value given to
        ' the default option, is never passed to DDSetSelected here.
        If lAddressKey > 0 Then
            sDropDown = u.DDSetSelected(sDropDown, CStr(lAddressKey))
        End If

        Return sDropDown
    End Function

    ''' <summary>
    ''' Sends the current SalesTaxKey to the list procedure along with the Active flag. Unlike
    ''' GetAddressDD, it calls DDSetSelected even when the key is 0.
    ''' </summary>
    Public Function GetSalesTaxDD(ByVal CompanyKey As Long, ByVal Active As Long, Optional ByVal PromptText As String = "", Optional SalesTaxKey As Long = 0) As String
        Dim dv As DataView, sDropDown As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@Active", Active)
        d.AddParameter("@SalesTaxKey", SalesTaxKey)
        dv = d.ExecuteDataView("sptSalesTaxGetList")
        sDropDown = u.DDBuildDropDown(dv, "FormattedName", "SalesTaxKey", PromptText)
        sDropDown = u.DDSetSelected(sDropDown, CStr(SalesTaxKey))
        Return sDropDown
    End Function
    ''' <summary>
    ''' Company and user come from the DBSession. The Integer Active is widened with CLng before it
    ''' becomes a parameter, matching the Long used by the other pickers.
    ''' </summary>
    Public Function GetGLCompanyDD(ByVal s As DBSession, Optional ByVal Active As Integer = 1, Optional ByVal PromptText As String = "", Optional GLCompanyKey As Long = 0,
                    Optional bAddAllCompanies As Boolean = False) As String
        Dim dv As DataView, sDropDown As String = ""

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@UserKey", s.UserKey)
        d.AddParameter("@Active", CLng(Active))
        d.AddParameter("@GLCompanyKey", GLCompanyKey)
        ' Both branches run the same list procedure with the same parameters and differ only in
        ' the options built from it.
        If bAddAllCompanies Then
            dv = d.ExecuteDataView("sptGLCompanyGetList")
            ' This branch passes CStr(0) as an extra argument that the other branch leaves out.
            sDropDown = u.DDBuildDropDown(dv, "GLCompanyName", "GLCompanyKey", PromptText, CStr(0))
            sDropDown = u.DDSetSelected(sDropDown, CStr(GLCompanyKey))
            ' The "All" option with value -1 is added in front after DDSetSelected has run, so it
            ' is not in the string at that step and is never the one marked selected there.
            sDropDown = "<option value=-1>All</option>" & sDropDown
        Else
            dv = d.ExecuteDataView("sptGLCompanyGetList")
            sDropDown = u.DDBuildDropDown(dv, "GLCompanyName", "GLCompanyKey", PromptText)
            sDropDown = u.DDSetSelected(sDropDown, CStr(GLCompanyKey))
        End If
        Return sDropDown
    End Function
    ''' <summary>
    ''' The class picker sends only the company key, so there is no active filter. ClassKey is used
    ''' only to choose the selected option.
    ''' </summary>
    Public Function GetClassDD(ByVal CompanyKey As Long, Optional ByVal PromptText As String = "", Optional ClassKey As Long = 0) As String
        Dim dv As DataView, sDropDown As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        dv = d.ExecuteDataView("sptClassGetList")
        sDropDown = u.DDBuildDropDown(dv, "ClassName", "ClassKey", PromptText)
        sDropDown = u.DDSetSelected(sDropDown, CStr(ClassKey))
        Return sDropDown
    End Function
    ''' <summary>
    ''' Like GetSalesTaxDD, the office picker sends the current OfficeKey to the list procedure
    ''' along with the company and the widened Active flag.
    ''' </summary>
    Public Function GetOfficeDD(ByVal CompanyKey As Long, Optional ByVal Active As Integer = 1, Optional ByVal PromptText As String = "", Optional OfficeKey As Long = 0) As String
        Dim dv As DataView, sDropDown As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@Active", CLng(Active))
        d.AddParameter("@OfficeKey", OfficeKey)
        dv = d.ExecuteDataView("sptOfficeGetList")
        sDropDown = u.DDBuildDropDown(dv, "OfficeName", "OfficeKey", PromptText)
        sDropDown = u.DDSetSelected(sDropDown, CStr(OfficeKey))
        Return sDropDown
    End Function
End Class
