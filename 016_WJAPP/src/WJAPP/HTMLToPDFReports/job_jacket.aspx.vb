' Produces a project job jacket, or the same layout for a campaign or opportunity. Page_Load
' checks access and reads the print options, then loads the jacket data and key-people labels.
' When the viewer may see them, it also loads schedule tasks and their assignees. It picks the
' header record from the sign of the key and the entity, then fetches the requested spec sheets.
' The shared d command object is cleared with RemoveParameters before each new call, so parameters
' meant for one procedure do not reach the next. getAssignedInitals works per task and depends on
' dvAssigned being filled here.
Imports MELVOTRO.u
Imports MELVOTRO.f

Namespace WJAPP.HTMLToPDFReports
    Public Class job_jacket
        Inherits WJAPP.Framework.HTMLToPDFReportBase

		Protected companyName As String = ""
        Protected keyPeopleLabels As com.TheSilentGroup.Fluorine.ASObject
        Protected showKeyPeople As Boolean = False
        Protected i As Integer
        Protected tasks As Array
        Protected taskItem As com.TheSilentGroup.Fluorine.ASObject
        Protected showSummaryTasksOnly, showEstHours As Boolean
		Protected showCF As Boolean = True
		Protected showDescription As Boolean = True
		Protected showSchedule As Boolean = True
		Protected showCreativeBrief As Boolean = True
        Protected dvAssigned As DataView
        Protected headerRow As com.TheSilentGroup.Fluorine.ASObject
        Protected campaignView As Boolean = False
        Protected opportunityView As Boolean = False
        Protected specList As Array
        Protected clientLabel As String
        Protected showProjectDates As Boolean
        Protected pageBreak As Boolean = True
        Protected printFormat As Boolean = False

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            If Not initRequest(True) Then setResponseAccessDenied()

            Dim projectKey As Long = u.OverrideBlank(QS("k", False), 0, "")
            ' A negative key names a campaign, so it is checked against tCampaign with its sign
            ' removed; a positive key is checked as a project.
            If (projectKey <> 0) And Not checkAccess(If(projectKey < 0, "tCampaign", "tProject"), If(projectKey < 0, projectKey * -1, projectKey), "", True, False, False, "") Then setResponseAccessDenied()
            showSummaryTasksOnly = u.DBBool(u.OverrideBlank(io("ShowSummaryTasksOnly"), 0, ""))
            ' Estimated hours need the client_hours right and are hidden for client logins.
            showEstHours = hasRight("client_hours", True) And Not clientLogin

            showCF = u.OverrideBlank(io("PrintCF"), True, "")
            showProjectDates = u.OverrideBlank(io("displayProjectDates"), True, "")

            showDescription = u.OverrideBlank(io("PrintDescription"), True, "")
            showSchedule = u.OverrideBlank(io("PrintSchedule"), True, "")

            showCreativeBrief = hasCustomization("legacycreativebrief")

            companyName = f.GetCompanyName(companyKey)
            pageBreak = u.OverrideBlank(io("SpecSheetPageBreak"), True, "")
            printFormat = u.OverrideBlank(io("PrintFormat"), False, "")


            If u.OverrideBlank(io("LargePrint"), 0, "") = 1 Then
                additionalHTMLClass = "mediumText"
            End If

            'get main project data
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@GetKeyPeopleLabels", 1, 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("spRptProjectGetJacket")
            row = u.getASObjectFromDataRow(ds.Tables(0).Rows(0), False)
            If row Is Nothing Then responseEnd()

            'determine if key people labels are present
            keyPeopleLabels = u.getASObjectFromDataRow(ds.Tables(1).Rows(0), False)
            ' Scans KeyPeople1Label through KeyPeople6Label in the second result table and stops
            ' at the first non-blank one.
            For i = 1 To 6
                If u.OverrideBlank(keyPeopleLabels("KeyPeople" & i.ToString & "Label")).Length > 0 Then
                    showKeyPeople = True
                    Exit For
                End If
            Next


            ' And binds tighter than Or, so tasks load for prjviewtasks, or for a client login
            ' that holds client_schedule.
            If (hasRight("prjviewtasks", True) Or clientLogin And hasRight("client_schedule", True)) Then
                d.RemoveParameters(False)
                Dim taskView As DataView
                taskView = d.ExecuteDataView(CommandType.Text, "Select * from vTaskSummary (nolock) Where ScheduleTask = 1 and ProjectKey = " & projectKey.ToString & " order by ProjectOrder")
                ' Runs before the summary-only filter, so RollupValues still sees every task row
                ' in the view.
                u.RollupValues(taskView, "TaskKey", "SummaryTaskKey", "EstHours", "EstHours", "MoneyTask = 1")

                If showSummaryTasksOnly Then
                    taskView.RowFilter = "TaskType = 1 Or SummaryTaskKey = 0 "
                End If


                tasks = u.getArrayFromDataTable(taskView.ToTable)

                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", projectKey, 0, 0)
                dvAssigned = d.ExecuteDataView("sptTaskGetProjectAssignedList")
            End If

            ' Without the rights above, tasks stays Nothing; an empty array lets the page iterate
            ' it without a null check.
            If tasks Is Nothing Then tasks = New ArrayList().ToArray

            Dim entity As String = u.OverrideBlank(io("entity"), "Project")

            '---------------------------------------------------------------------------------------------
            ' campaign view
            Dim campaignKey As Long
            Dim leadKey As Long
            ' Example: key -42 gives campaign 42 and sptCampaignGet; key 42 with entity Lead gives
            ' sptLeadGet; key 42 otherwise gives sptProjectGetBasic.
            If projectKey < 0 Then
                campaignKey = projectKey * -1
            Else
                If entity = "Lead" Then
                    leadKey = projectKey
                End If

            End If

            d.RemoveParameters(False)
            If campaignKey > 0 Then
                campaignView = True
                d.AddParameter("@CampaignKey", campaignKey, 0, 0)

                headerRow = d.ExecuteASObject("sptCampaignGet")

            Else
                If leadKey > 0 Then
                    opportunityView = True
                    d.AddParameter("@LeadKey", leadKey, 0, 0)

                    headerRow = d.ExecuteASObject("sptLeadGet")
                Else
                    d.AddParameter("@ProjectKey", projectKey, 0, 0)

                    headerRow = d.ExecuteASObject("sptProjectGetBasic")
                End If

            End If

            '---------------------------------------------------------------------------------------------

            d.RemoveParameters(False)
            ' SpecSheetKey carries the list of spec sheet keys to print and is passed as one value
            ' to the key-list procedure.
            d.AddParameter("@KeyList", u.OverrideBlank(io("SpecSheetKey")), 0, 0)
            specList = d.ExecuteArrayList("sptSpecSheetGetFromKeyList").ToArray

            clientLabel = u.OverrideBlank(io("clientLabel"), "Client")

        End Sub
        ''' <summary>
        ''' Builds a comma-separated list of assignee initials for one task: AB and CD give "AB,CD"
        ''' once the trailing comma is cut. It relies on dvAssigned, which is filled only when the
        ''' task rights check passed. It also leaves the TaskKey filter set on that shared view.
        ''' </summary>
        Protected Function getAssignedInitals(ByVal taskKey As Long) As String


            Dim initials As String = ""
            dvAssigned.RowFilter = "TaskKey = " & taskKey
            For Each drv As DataRowView In dvAssigned
                initials &= u.OverrideNull(drv("Initials")) & ","
            Next
            If Len(initials) > 0 Then
                Return Left(initials, Len(initials) - 1)
            Else
                Return ""
            End If

        End Function
    End Class
End Namespace
