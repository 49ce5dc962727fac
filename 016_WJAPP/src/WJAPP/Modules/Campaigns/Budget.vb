' Answers remote calls for campaign budget screens; each call takes and returns an ASObject. Every
' public function runs in the same order: initRequest, then checkAccess, then queries whose
' results are added to the response, then setResponse. A failed access check returns
' setResponseAccessDenied instead. getBudgetData and getBudgetAnalysisData fill the temp table
' #tCampaignProjects with campaign and project key pairs, then run sptLayoutProjectRollup with
' AutoCloseConnection turned off, because a # temp table lives only in the SQL Server session that
' created it. getBudgetAnalysisData then nests projects under segments, segments under campaigns
' and campaigns under client rows, and sums numeric fields up that tree through
' rollupCampaignValues and rollupFields.
Imports System.Text
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Campaigns
''' <summary>
''' The public functions are the remote entry points; safeKeyList, rollupCampaignValues and
''' rollupFields serve only getBudgetAnalysisData.
''' </summary>
Public Class Budget
    Inherits GALTEVIO.Framework.RemoteObjectHandler

	''' <summary>
	''' Returns one campaign's project rollup, segment rollup, campaign row and the user's saved
	''' column sets for grdCampaignBudgetsCols, provided the caller has the prjviewbudget right on
	''' that campaign.
	''' </summary>
	Public Function getBudgetData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		' CLng throws on a non-numeric campaignKey, so a bad key fails here before it reaches the
		' default of 0 below.
		If checkAccess("tCampaign", CLng(parms("campaignKey")), "prjviewbudget", True, False, False, "") Then
			Dim scopeKey As String = "adminUserSettings"
			Dim keys As String = ""
            Dim pCampaignKey As Long = u.OverrideNull(parms("campaignKey"), 0)

            ' The settings package is built only when loaded("loaded") is false.
            If Not loaded("loaded") Then packageSetup(data, "", scopeKey, keys, "campaignBudget", "")
            ' A campaign key of 0 or less skips all campaign data, but the column sets below are
            ' still returned.
            If pCampaignKey > 0 Then

                d.RemoveParameters(False)
                d.AutoCloseConnection = False

                ' Here the temp table holds only this campaign's projects; the project rollup
                ' after it is run with no parameters.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCampaignProjects (CampaignKey int null, ProjectKey int null)", True)
                d.ExecNonQuery(CommandType.Text, "INSERT #tCampaignProjects (CampaignKey, ProjectKey) SELECT CampaignKey, ProjectKey FROM tProject (nolock) WHERE CampaignKey = " & pCampaignKey, True)
                d.RemoveParameters(False)
                addTable(d.ExecuteDataTable("sptLayoutProjectRollup"), "projects", "")

                ' Unlike the project rollup, the segment rollup takes the campaign key as a
                ' parameter.
                d.AddParameter("@CampaignKey", pCampaignKey, 0, 0)
                addTable(d.ExecuteDataTable("sptLayoutSegmentRollup"), "segments", "")

                Dim campaign As ASObject = u.getASObjectFromDataRow(f.GetCampaignRow(pCampaignKey), False)
                data.Add("campaign", campaign)
            End If
            ' Parameters are cleared again because the branch above may have left @CampaignKey
            ' set.
            d.RemoveParameters(False)
            ' Saved column sets are looked up by grid name, company and user.
            d.AddParameter("@Entity", "grdCampaignBudgetsCols", 0, 0)
            d.AddParameter("@EntityKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("sptGridColSetGet"), "colSets", "")
        Else
            Return setResponseAccessDenied()
        End If
		Return setResponse()
	End Function

	''' <summary>
	''' Returns the settings package, with the UseBillingTitles key, and the campaign row for the
	''' detail screen; checkAccess names no right here, unlike in getBudgetData.
	''' </summary>
	Public Function getBudgetDetailInit(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If checkAccess("tCampaign", CLng(parms("campaignKey")), "", True, False, False, "") Then

			Dim scopeKey As String = "adminUserSettings"
			Dim keys As String = "UseBillingTitles"
			Dim pCampaignKey As Long = u.OverrideNull(parms("campaignKey"), 0)

            If Not loaded("loaded") Then packageSetup(data, "", scopeKey, keys, "campaignBudgetDetail", "")
            If pCampaignKey > 0 Then
                Dim campaign As ASObject = u.getASObjectFromDataRow(f.GetCampaignRow(pCampaignKey), False)
                data.Add("campaign", campaign)
            End If

		Else
			Return setResponseAccessDenied()
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Drill-down lookup that passes the entity, entity key and field name to sptCampaignBudgetDD,
	''' scoped by company.
	''' </summary>
	Public Function getDDInfo(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If checkAccess("tCampaign", CLng(parms("campaignKey")), "", True, False, False, "") Then

			Dim entity As String = u.OverrideBlank(parms("entity"), "")
            ' A missing entityKey becomes 0; a missing entity or fieldName becomes an empty
            ' string.
            Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0, "")
            Dim fieldName As String = u.OverrideBlank(parms("fieldName"), "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Entity", entity, 0, 0)
            d.AddParameter("@EntityKey", entityKey, 0, 0)
            d.AddParameter("@FieldName", fieldName, 0, 0)
            addTable(d.ExecuteDataTable("sptCampaignBudgetDD"), "ddInfo", "")
		Else
			Return setResponseAccessDenied()
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Returns detail rows for one entity within a layout, rolled up either by title or by item.
	''' </summary>
	Public Function getBudgetDetail(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If checkAccess("tCampaign", CLng(parms("campaignKey")), "", True, False, False, "") Then
			' A ByTitle of 1 picks sptLayoutProjectTitleRollup; any other value, including the
			' missing default of 0, picks sptLayoutProjectItemRollup.
			Dim byTitle As Long = u.OverrideBlank(parms("ByTitle"), 0, "")
			' When Entity is blank nothing is queried, and the response goes back with no
			' detailData table.
			If u.OverrideNull(parms("Entity")).Length > 0 Then

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@Entity", parms("Entity"), 0, 0)
				d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), 0, ""), 0, 0)
                d.AddParameter("@LayoutKey", u.OverrideBlank(parms("LayoutKey"), 0, ""), 0, 0)
                If byTitle = 1 Then
                    addTable(d.ExecuteDataTable("sptLayoutProjectTitleRollup"), "detailData", "")
                Else
                    addTable(d.ExecuteDataTable("sptLayoutProjectItemRollup"), "detailData", "")
                End If

			End If

		Else
			Return setResponseAccessDenied()
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Builds the budget analysis tree from report filters; checkAccess gets no table and a key of
	''' 0, so only the prjviewbudget right is checked.
	''' </summary>
	Public Function getBudgetAnalysisData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		If checkAccess("", 0, "prjviewbudget", True, False, False, "") Then

			Dim scopeKey As String = "adminUserSettings"
			Dim keys As String = ""

			If Not loaded("loaded") Then packageSetup(data, "", scopeKey, keys, "campaignBudgetAnalysis", "")

			' Each filter has a value meaning "not set": -1 for single keys, 0 for flags, and an
			' empty string for pipe-separated key lists. A filter left unset adds nothing to the
			' WHERE clause.
			Dim reportOptions As ASObject = parms("reportOptions")
			Dim glCompany As Long = u.OverrideBlank(reportOptions("GLCompanyKey"), -1, "")
			Dim offices As String = u.OverrideBlank(reportOptions("OfficeKeys"), "")
			Dim parentClientKey As Long = u.OverrideBlank(reportOptions("ParentClientKey"), -1, "")
			Dim projectType As String = u.OverrideBlank(reportOptions("ProjectTypeKey"), "")
			Dim projectStatus As String = u.OverrideBlank(reportOptions("ProjectStatusKeys"), "")
			Dim team As Long = u.OverrideBlank(reportOptions("TeamKey"), -1, "")
			Dim clientKey As Long = u.OverrideBlank(reportOptions("ClientKey"), -1, "")
			Dim billingMgr As Long = u.OverrideBlank(reportOptions("BillingManagerKey"), -1, "")
			Dim clients As String = u.OverrideBlank(reportOptions("ClientKeys"), "")
			Dim campaignKey As Long = u.OverrideBlank(reportOptions("CampaignKey"), -1, "")
			Dim activeCampaignOnly As Integer = u.OverrideBlank(reportOptions("ActiveCampaignsOnly"), 0, "")
			Dim clientDivision As Long = u.OverrideBlank(reportOptions("ClientDivisionKey"), -1, "")
			Dim clientProduct As Long = u.OverrideBlank(reportOptions("ClientProductKey"), -1, "")
			Dim accountExecutive As Long = u.OverrideBlank(reportOptions("AccountManagerKey"), -1, "")
			Dim accountExecutives As String = u.OverrideBlank(reportOptions("AccountManagerKeys"), "")
			Dim projectManager As Long = u.OverrideBlank(reportOptions("ProjectManagerKey"), -1, "")
			Dim projectManagers As String = u.OverrideBlank(reportOptions("ProjectManagerKeys"), "")
			Dim projectBillingStatus As String = u.OverrideBlank(reportOptions("ProjectBillingStatusKeys"), "")
			Dim active As Long = u.OverrideBlank(reportOptions("Active"), -1, "")
			Dim closed As Long = u.OverrideBlank(reportOptions("Closed"), -1, "")
            Dim notClosedBefore As String = u.OverrideBlank(reportOptions("NotClosedBefore"))
            Dim projectHasBudgetWarning As Integer = u.OverrideBlank(reportOptions("ProjectHasBudgetWarning"), 0, "")
            Dim currencyID As String = u.OverrideBlank(reportOptions("CurrencyID"), "")
            Dim multiCurrency As Long = u.OverrideNull(permissions.Pref("MultiCurrency"), 0)
            Dim limitProjectsOnActivty As Long = u.OverrideNull(reportOptions("LimitProjectsOnActivty"), 0)
            ' The RestrictToGLCompany preference applies only when no GL company filter is given.
            Dim restrictToGLCompany As Boolean = u.DBBool(u.OverrideNull(permissions.Pref("RestrictToGLCompany"), 0))
            Dim projectKey As Long = u.OverrideBlank(reportOptions("ProjectKey"), 0, "")
			Dim campaignPlanningProject As Long = u.OverrideBlank(reportOptions("PlanningProjectKey"), -1, "")

			d.RemoveParameters(False)
            d.AutoCloseConnection = False
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCampaignProjects (CampaignKey int null, ProjectKey int null)", True)

            ' The statement is kept in three builders so that filters further down can still add
            ' joins after the WHERE has been started; the three are joined as insert, joins,
            ' where.
            Dim insert As New StringBuilder("INSERT #tCampaignProjects (CampaignKey, ProjectKey) SELECT c.CampaignKey, p.ProjectKey ")
            Dim joins As New StringBuilder(" FROM tCampaign c (nolock)")
            Dim where As New StringBuilder(" WHERE c.CompanyKey = " & companyKey)

            ' The LEFT JOIN keeps campaigns that have no projects, giving a null ProjectKey,
            ' unless a later filter on p columns rules them out.
            joins.Append(" LEFT JOIN tProject p (nolock) ON c.CampaignKey = p.CampaignKey")
            joins.Append(" INNER JOIN tCompany cl (nolock) ON c.ClientKey = cl.CompanyKey ")

            ' Through isnull, a GL company of 0 matches campaigns whose GLCompanyKey is null or 0.
            If glCompany > -1 Then
                where.Append(" and isnull(c.GLCompanyKey, 0) = " & glCompany)
            Else
                If restrictToGLCompany Then
                    ' Limits campaigns to the GL companies that have a tUserGLCompanyAccess row
                    ' for the current user.
                    joins.Append(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON glcAcc.JoinGLCompanyKey = c.GLCompanyKey ")
                End If
            End If

            If billingMgr > -1 Then where.Append(" and isnull(p.BillingManagerKey, 0) = " & billingMgr)
            ' safeKeyList turns pipe-separated lists into comma lists of numbers, so "4|7" becomes
            ' "in (4,7)".
            If offices.Length > 0 Then where.Append(" and isnull(c.OfficeKey, 0) in (" & safeKeyList(offices) & ")")
            If projectType.Length > 0 Then where.Append(" and isnull(p.ProjectTypeKey, 0) in (" & safeKeyList(projectType) & ")")
            If projectStatus.Length > 0 Then where.Append(" and isnull(p.ProjectStatusKey, 0) in (" & safeKeyList(projectStatus) & ")")
            If team > -1 Then where.Append(" and isnull(p.TeamKey, 0) = " & team)
            If projectBillingStatus.Length > 0 Then where.Append(" and isnull(p.ProjectBillingStatusKey, 0) in (" & safeKeyList(projectBillingStatus) & ")")
            If active > -1 Then where.Append(" and p.Active = " & active)
            If closed > -1 Then where.Append(" and p.Closed = " & closed)
            If activeCampaignOnly = 1 Then where.Append(" and c.Active = 1")

            ' With a parent client set, the ClientKeys list is ignored and only ClientKey narrows
            ' further. A parent key of 0 matches clients with no parent, because isnull turns the
            ' missing pc row into 0.
            If parentClientKey > -1 Then
                joins.Append(" left outer join tCompany pc (nolock) on cl.ParentCompanyKey = pc.CompanyKey")
                where.Append(" and isnull(pc.CompanyKey, 0) = " & parentClientKey)

                If clientKey > -1 Then where.Append(" and isnull(cl.CompanyKey, 0) = " & clientKey)
            Else
                If clientKey > -1 Then where.Append(" and isnull(cl.CompanyKey, 0) = " & clientKey)
                If clients.Length > 0 Then
                    where.Append(" and isnull(cl.CompanyKey, 0) in (" & safeKeyList(clients) & ")")
                End If
            End If

            ' Matches the planning project itself or any project whose PlanningProjectKey points
            ' to it; the outer parentheses keep the OR inside the ANDed conditions.
            If campaignPlanningProject > -1 Then
                where.Append(" and (isnull(p.ProjectKey, 0) = " & campaignPlanningProject)
                where.Append(" or (p.ProjectKey in (select ProjectKey from tProject (Nolock) where PlanningProjectKey = " & campaignPlanningProject & " )))")
            End If

            ' The single account executive filter tests the campaign's AEKey, while the list
            ' filter below tests the project's AEKey.
            If accountExecutive > -1 Then where.Append(" and isnull(c.AEKey, 0) = " & accountExecutive)
            If accountExecutives.Length > 0 Then
                where.Append(" and isnull(p.AEKey, 0) in (" & safeKeyList(accountExecutives) & ")")
            End If
            If projectManager > -1 Then where.Append(" and isnull(p.PMKey, 0) = " & projectManager)
            If projectManagers.Length > 0 Then
                where.Append(" and isnull(p.PMKey, 0) in (" & safeKeyList(projectManagers) & ")")
            End If

            ' For project and campaign keys, 0 means "not set" rather than -1.
            If projectKey > 0 Then where.Append(" and isnull(p.ProjectKey, 0) = " & CStr(projectKey))

            If campaignKey > 0 Then where.Append(" and isnull(c.CampaignKey, 0) = " & CStr(campaignKey))

            ' The date is compared as a quoted literal. A null close date becomes '2079-1-1', so
            ' projects with no close date pass unless the given date is later than that.
            If notClosedBefore.Length > 0 Then
                'Remove any projects that closed before a certain date
                where.Append(" and isnull(p.ProjectCloseDate, '2079-1-1') >= '" & Replace(notClosedBefore, "'", "''") & "' ")
            End If

            ' Keeps projects that have spent at least 80% of their estimate. For example,
            ' estimated labor, expenses and approved change orders of 1000 give a threshold of
            ' 800, so gross actuals plus open orders of 850 pass and 700 do not. A project must
            ' also have at least one estimate whose status equals 4: the external status when an
            ' external approver is set, the internal status otherwise.
            If projectHasBudgetWarning = 1 Then
                joins.Append(" LEFT JOIN tProjectRollup pr (nolock) ON p.ProjectKey = pr.ProjectKey")
                where.Append(" and (ISNULL(pr.LaborGross, 0) + ISNULL(pr.MiscCostGross, 0) + ISNULL(pr.ExpReceiptGross, 0) + ISNULL(pr.VoucherGross, 0) + ISNULL(pr.OpenOrderGross, 0)) >= " &
                             "   ((p.EstLabor + p.ApprovedCOLabor + p.EstExpenses + p.ApprovedCOExpense) * 0.8) ")
                where.Append(" and " &
                             "   (SELECT COUNT(*) FROM tEstimate e (nolock) " &
                             "       WHERE((isnull(e.ExternalApprover, 0) > 0 And e.ExternalStatus = 4) Or (isnull(e.ExternalApprover, 0) = 0 And e.InternalStatus = 4)) " &
                             "       And e.ProjectKey = p.ProjectKey) > 0  ")
            End If

            ' The exact statement text is passed through u.Encrypt and stored in the response
            ' under "run".
            data("run") = u.Encrypt(insert.ToString & joins.ToString & where.ToString, True, False, False)

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, insert.ToString & joins.ToString & where.ToString, True)

            ' A negative ReturnValue ends the call with an error row, skipping the tree and the
            ' column sets.
            If d.ReturnValue < 0 Then
                appendError("The report could Not be run, Error: " & d.ReturnValue, "row", "", "")
                Return setResponse()
            End If

            d.RemoveParameters(False)
            ' Project rollup rows are fetched once into a DataView, then narrowed by RowFilter for
            ' each campaign and segment below instead of being queried again.
            Dim dvProjectRollup As DataView = d.ExecuteDataView("sptLayoutProjectRollup")
            ' Gives one row per distinct campaign in the temp table; a campaign without a client
            ' company gets the name ' No Client'.
            Dim dvCampaigns As DataView = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT tmp.CampaignKey, c.ClientKey, ISNULL(comp.CompanyName, ' No Client') AS ClientName, ISNULL(c.CampaignID, '') + '-' + ISNULL(c.CampaignName, '') AS DisplayName, c.MultipleSegments FROM #tCampaignProjects tmp INNER JOIN tCampaign c (nolock) ON tmp.CampaignKey = c.CampaignKey LEFT JOIN tCompany comp (nolock) ON c.ClientKey = comp.CompanyKey")
            ' Sorting by ClientName keeps each client's campaigns together, which the name-change
            ' test in the loop relies on to open one group row per client.
            dvCampaigns.Sort = "ClientName,DisplayName"

            Dim clientList As New ArrayList
            Dim clientName As String = ""
            Dim lastClientName As String = ""
            Dim rowClient As ASObject = Nothing
            Dim rowCampaign As ASObject
            Dim rowCampaignSegment As ASObject
            Dim segmentList As New ArrayList
            Dim segments As ArrayList
            Dim rowSegment As ASObject
            Dim campaignSegmentKey As Long
            Dim rowCampaignDefault As ASObject
            Dim campaignProjects As ArrayList
            Dim noSegmentProjects As ArrayList
            Dim rowProject As ASObject
            Dim campaigns As ArrayList = Nothing

            ' These lists start empty, are filled by rollupFields the first time each is used, and
            ' are then reused for every client, so the summed field names come from the first rows
            ' rolled up.
            Dim projectFieldList As New ArrayList
            Dim segmentFieldList As New ArrayList
            Dim campaignFieldList As New ArrayList

            For Each drClient As DataRowView In dvCampaigns
                segments = New ArrayList

                rowCampaign = u.getASObjectFromDataRow(drClient.Row, False)

                ' The campaignKey filter variable is reused here; its filter value was already
                ' written into the SQL above.
                campaignKey = u.OverrideBlank(rowCampaign("CampaignKey"), 0, "")
                If campaignKey > 0 Then ' Skip blank rows
                    clientName = u.OverrideBlank(rowCampaign("ClientName"))
                    ' Groups are opened by name, so two clients with the same name share one group
                    ' row, which carries the first one's ClientKey.
                    If clientName <> lastClientName Then
                        ' New client, rollup totals at previous client, if any
                        If Not rowClient Is Nothing Then rollupCampaignValues(rowClient, projectFieldList, segmentFieldList, campaignFieldList)

                        ' Add a ClientID grouping row
                        rowClient = New ASObject
                        rowClient("ClientKey") = u.OverrideBlank(rowCampaign("ClientKey"), 0, "")
                        rowClient("DisplayName") = clientName
                        rowClient("Entity") = "Client"

                        campaigns = New ArrayList
                        rowClient("campaigns") = campaigns

                        clientList.Add(rowClient)

                        lastClientName = clientName
                    End If

                    ' Only campaigns flagged with MultipleSegments = 1 get real segment rows; all
                    ' others fall through to the single [No Segments] row below.
                    If u.OverrideBlank(rowCampaign("MultipleSegments"), 0, "") = 1 Then

                        ' Get a list of segments for the Campaign
                        d.RemoveParameters(False)
                        d.AddParameter("@CampaignKey", campaignKey, 0, 0)
                        segmentList = d.ExecuteArrayList("sptLayoutSegmentRollup")

                        ' Add all Projects with no Campaign Segment to a [No Segments] row
                        dvProjectRollup.RowFilter = "CampaignKey = " & campaignKey & " AND ISNULL(CampaignSegmentKey, 0) <= 0"
                        If dvProjectRollup.Count > 0 Then
                            rowCampaignSegment = New ASObject
                            rowCampaignSegment.Item("CampaignKey") = campaignKey
                            rowCampaignSegment.Item("CampaignSegmentKey") = 0
                            rowCampaignSegment("DisplayName") = "[No Segments]"
                            noSegmentProjects = New ArrayList

                            For Each drProject As DataRowView In dvProjectRollup
                                rowProject = u.getASObjectFromDataRow(drProject.Row, False)
                                rowProject.Item("Entity") = "Project"

                                noSegmentProjects.Add(rowProject)
                            Next

                            rowCampaignSegment("projects") = noSegmentProjects

                            segments.Add(rowCampaignSegment)
                        End If

                        For Each rowSegment In segmentList
                            campaignSegmentKey = u.OverrideBlank(rowSegment("CampaignSegmentKey"), 0, "")

                            ' This filter matches on the segment key alone.
                            dvProjectRollup.RowFilter = "ISNULL(CampaignSegmentKey, 0) = " & campaignSegmentKey

                            campaignProjects = New ArrayList

                            For Each drProject As DataRowView In dvProjectRollup
                                rowProject = u.getASObjectFromDataRow(drProject.Row, False)
                                rowProject.Item("Entity") = "Project"

                                campaignProjects.Add(rowProject)
                            Next

                            rowSegment("projects") = campaignProjects

                            ' Segment rows with a key of 0 or below are not shown; their values
                            ' are passed with rowCampaign to mergeASObjects instead.
                            If campaignSegmentKey > 0 Then
                                ' Add Campaign Segment row
                                rowSegment.Item("Entity") = "CampaignSegment"
                                segments.Add(rowSegment)
                            Else
                                ' If the segment row is always present, we still want the totals that would have gone in 
                                ' it added to the Campaign totals.  
                                u.mergeASObjects(rowSegment, rowCampaign)
                            End If

                        Next

                    End If

                    ' Also reached when a multi-segment campaign returns no segment rows with a
                    ' positive key and has no unsegmented projects.
                    If segments.Count = 0 Then
                        ' If we have no Campaign Segments, then display all Campaign rows in a [No Segments] row
                        rowCampaignDefault = New ASObject
                        rowCampaignDefault.Item("CampaignKey") = campaignKey
                        rowCampaignDefault.Item("CampaignSegmentKey") = 0
                        rowCampaignDefault("DisplayName") = "[No Segments]"

                        ' Unlike the filter above, this one matches a segment key of exactly 0.
                        dvProjectRollup.RowFilter = "CampaignKey = " & campaignKey & " AND ISNULL(CampaignSegmentKey, 0) = 0"
                        noSegmentProjects = New ArrayList

                        For Each drProject As DataRowView In dvProjectRollup
                            rowProject = u.getASObjectFromDataRow(drProject.Row, False)
                            rowProject.Item("Entity") = "Project"

                            noSegmentProjects.Add(rowProject)
                        Next

                        rowCampaignDefault("projects") = noSegmentProjects

                        segments.Add(rowCampaignDefault)

                        'Get total values for that campaign for projects with no segments
                        d.RemoveParameters(False)
                        d.AddParameter("@CampaignKey", campaignKey, 0, 0)
                        Dim segmentResults As ArrayList = d.ExecuteArrayList("sptLayoutSegmentRollup")

                        'add the totals of projects with no segment to the campaign row
                        If segmentResults.Count > 0 Then

                            For Each item As ASObject In segmentResults
                                ' Only result rows with a negative CampaignSegmentKey are merged
                                ' into the campaign row; all other rows are ignored here.
                                If u.OverrideBlank(item("CampaignSegmentKey"), 0, "") < 0 Then
                                    u.mergeASObjects(item, rowCampaign)
                                End If
                            Next

                        End If

                    End If

                    rowCampaign("Entity") = "Campaign"
                    rowCampaign("segments") = segments
                End If

                ' A row with a blank key is still added, without Entity or segments;
                ' rollupCampaignValues then skips it because its segments are Nothing.
                campaigns.Add(rowCampaign)

            Next

            ' rollup totals at last client
            If Not rowClient Is Nothing Then rollupCampaignValues(rowClient, projectFieldList, segmentFieldList, campaignFieldList)

            ' Only client rows go into the response; campaigns, segments and projects are reached
            ' through their nested lists.
            data("campaigns") = clientList.ToArray

            ' The grid column sets are fetched the same way as in getBudgetData, but for the
            ' analysis grid.
            d.RemoveParameters(False)
            d.AddParameter("@Entity", "grdCampaignBudgetAnalysisCols", 0, 0)
            d.AddParameter("@EntityKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("sptGridColSetGet"), "colSets", "")

        Else
            Return setResponseAccessDenied()
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Keeps only the parts that parse as Long. For example, "3| x|12" gives "3,12", while an empty
    ''' string, or one with no numbers, gives "".
    ''' </summary>
    Private Function safeKeyList(ByVal keys As String) As String
        Dim result As New StringBuilder
        For Each part As String In keys.Split("|"c)
            Dim key As Long
            If Long.TryParse(part.Trim, key) Then
                If result.Length > 0 Then result.Append(",")
                result.Append(key)
            End If
        Next
        Return result.ToString
    End Function

    ''' <summary>
    ''' For each campaign, sums projects into their segment, segments into the campaign, and the
    ''' campaign into the client. Because values are added onto existing ones, totals already merged
    ''' into a campaign row stay in and are carried up to the client.
    ''' </summary>
    Private Sub rollupCampaignValues(ByVal rowClient As ASObject, ByVal projectFieldList As ArrayList, ByVal segmentFieldList As ArrayList, ByVal campaignFieldList As ArrayList)
        Dim clients As ArrayList = rowClient("campaigns")

        For Each rowCampaign As ASObject In clients
            Dim rowSegments As ArrayList = rowCampaign("segments")

            If Not rowSegments Is Nothing Then

                For Each rowSegment As ASObject In rowSegments
                    Dim rowProjects As ArrayList = rowSegment("projects")

                    If Not rowProjects Is Nothing Then

                        For Each rowProject As ASObject In rowProjects
                            ' Rollup to Segment
                            rollupFields(rowSegment, rowProject, projectFieldList)

                        Next

                    End If

                    ' Rollup to campaign
                    rollupFields(rowCampaign, rowSegment, segmentFieldList)

                Next

            End If
            ' Rollup to client
            rollupFields(rowClient, rowCampaign, campaignFieldList)

        Next
    End Sub

    ''' <summary>
    ''' Adds childRow's numeric values into parentRow. For example, with an empty fieldList and a
    ''' child of ProjectKey 5, Budget 100 and Name "x", only Budget is picked; the parent's Budget
    ''' starts at 0 and becomes 100, and a second child with Budget 50 brings it to 150.
    ''' </summary>
    Private Sub rollupFields(ByVal parentRow As ASObject, ByVal childRow As ASObject, ByVal fieldList As ArrayList)
        Dim key As String

        ' The field list is built only once, from the first child seen, and is then reused for
        ' every later parent sharing this list.
        If fieldList.Count = 0 Then
            For Each key In childRow.Keys
                ' A field is picked when its value is numeric, its name does not contain "Key"
                ' (case-sensitive), it is not MultipleSegments, and the parent lacks it, which
                ' keeps the parent's own values out of the sum.
                If IsNumeric(childRow.Item(key)) And key.IndexOf("Key") < 0 And key <> "MultipleSegments" Then
                    If parentRow.Item(key) Is Nothing Then fieldList.Add(key)
                End If
            Next
        End If

        For Each key In fieldList
            ' If this is the first time through, create a zero value
            If parentRow.Item(key) Is Nothing Then parentRow.Item(key) = CDbl(0)

            ' Sum the total
            parentRow.Item(key) += u.OverrideBlank(childRow.Item(key), CDbl(0), "", CShort(2))

        Next

    End Sub

End Class
End Namespace
