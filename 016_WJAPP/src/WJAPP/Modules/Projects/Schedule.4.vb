' Server-side request handlers for a project schedule screen, each returning data tables or values
' keyed into one response. Every public handler starts with initRequest and returns its response
' early on failure; most then gate on checkAccess for the project before querying. Each query
' clears the parameter list with RemoveParameters, adds its parameters and runs one stored
' procedure or SQL text. The search and assignment handlers turn AutoCloseConnection off while
' they fill a #-prefixed temporary table, because such a table lives only in its SQL Server
' session, and turn it back on once the procedure after it has run. rowHasUpdates and
' createIgnoreList diff an edited row against its original to build a sparse change set.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Partial Public Class Schedule
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Splits ignoreFields on commas and maps each name to True, so callers test membership by
        ''' looking a name up and checking for Nothing. Names are not trimmed: "Notes, Hours" stores
        ''' the keys "Notes" and " Hours". A repeated name just sets True again.
        ''' </summary>
        Private Function createIgnoreList(ignoreFields As String) As ASObject
            Dim igFieldList As ASObject = New ASObject
            For Each field As String In ignoreFields.Split(","c)
                igFieldList(field) = True
            Next
            Return igFieldList
        End Function

        ''' <summary>
        ''' Returns Nothing when no compared field differs, otherwise a new ASObject holding only
        ''' the changed keys of newRow. For example, orig {Name:"A", Hours:5} against new {Name:"A",
        ''' Hours:6} gives {Hours:6}. Only keys present in newRow are visited, so a key that exists
        ''' only in origRow is never reported.
        ''' </summary>
        Private Function rowHasUpdates(origRow As ASObject, newRow As ASObject, igFieldList As ASObject) As ASObject

            ' Created lazily on the first change found, which is why every branch checks for
            ' Nothing before writing and why an unchanged row yields Nothing.
            Dim updateHash As ASObject

            For Each nVal As DictionaryEntry In newRow

                Try
                    ' See if field is on ignore list
                    If igFieldList(nVal.Key) Is Nothing Then
                        ' Check if object is an array or hashtable
                        If TypeOf newRow(nVal.Key) Is Array Then
                            ' An array with no original counterpart is neither compared nor
                            ' reported.
                            If origRow(nVal.Key) IsNot Nothing Then
                                Dim origGrid As Array = origRow(nVal.Key)
                                Dim newGrid As Array = newRow(nVal.Key)

                                ' If any of the inner elements have changed then render out the entire inner object
                                Dim gridUpdates As Boolean = False

                                ' Compare original counts against new counts
                                If origGrid.Length <> newGrid.Length Then gridUpdates = True

                                ' Elements are compared only up to the original length, so
                                ' appended elements are detected by the length check alone. With 3
                                ' original and 5 new rows, indexes 0 to 2 are diffed and the
                                ' length mismatch flags the grid.
                                For idx As Integer = 0 To newGrid.Length - 1
                                    ' Prevent _explicitType elements from getting added to the array if missing
                                    If origGrid.Length > idx Then
                                        ' Nested comparisons pass emptyIGFieldList instead of
                                        ' igFieldList, so the caller's ignore list applies to
                                        ' top-level fields only.
                                        If rowHasUpdates(origGrid(idx), newGrid(idx), emptyIGFieldList) IsNot Nothing Then gridUpdates = True
                                    End If
                                Next

                                If gridUpdates Then
                                    If updateHash Is Nothing Then updateHash = New ASObject
                                    ' The whole new array is stored, not just the changed
                                    ' elements, so the receiver gets the full grid.
                                    updateHash(nVal.Key) = newGrid
                                End If
                            End If
                        ElseIf TypeOf newRow(nVal.Key) Is ASObject Then
                            ' If this inner object is empty don't include it and
                            ' add the original value if this row is edited
                            If origRow(nVal.Key) IsNot Nothing Then
                                ' If any of the inner elements is different then render out the entire inner object
                                If rowHasUpdates(origRow(nVal.Key), newRow(nVal.Key), emptyIGFieldList) IsNot Nothing Then
                                    If updateHash Is Nothing Then updateHash = New ASObject
                                    ' As with arrays, the entire new inner object is stored once
                                    ' any inner field differs.
                                    updateHash(nVal.Key) = newRow(nVal.Key)
                                End If
                            End If
                        Else
                            ' See if a NULL was passed
                            If origRow.ContainsKey(nVal.Key) And IsDBNull(newRow(nVal.Key)) And origRow(nVal.Key) IsNot Nothing Then
                                If updateHash Is Nothing Then updateHash = New ASObject
                                updateHash(nVal.Key) = "#null#"
                            Else
                                ' A late-bound comparison; when it throws, as with incompatible
                                ' types, the Catch below decides whether the field counts as
                                ' changed.
                                If newRow(nVal.Key) <> origRow(nVal.Key) Then
                                    If updateHash Is Nothing Then updateHash = New ASObject
                                    updateHash(nVal.Key) = newRow(nVal.Key)
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A null new value with no original is unchanged; any other failed comparison counts as a change.
                    If Not IsDBNull(newRow(nVal.Key)) Then
                        If updateHash Is Nothing Then updateHash = New ASObject
                        updateHash(nVal.Key) = newRow(nVal.Key)
                    End If

                End Try

            Next

            ' Nothing here means "no updates", not an error.
            Return updateHash

        End Function
        ''' <summary>
        ''' Returns two tables from one procedure call: the first result set as retainerBuckets and
        ''' the second as retainerActuals, so the procedure's result order fixes which is which.
        ''' </summary>
        Public Function getRetainerBucketForAssignment(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            ' A blank project key becomes 0. The other three keys also default blanks to 0 but
            ' pass through DBValue before being added.
            d.AddParameter("@PlanningProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""), 0, 0)
            d.AddParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(parms("taskUserKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(parms("userKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(parms("serviceKey"), 0, ""), 0), 0, 0)

            Dim ds As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")

            data("retainerBuckets") = ds.Tables(0)
            data("retainerActuals") = ds.Tables(1)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Reschedules a whole project under a user key, using the session's userKey when none is
        ''' given.
        ''' </summary>
        Private Sub runProjectReschedule(projectKey As Int64, Optional localUserKey As Long = 0)
            ' If local user key was send pass it on to the project reschedule
            ' This is needed for mobile user interface
            If localUserKey = 0 Then localUserKey = userKey
            ' The automationList field is handed on with the project and user keys.
            f.RescheduleProject(projectKey, localUserKey, automationList, True)
        End Sub
        ''' <summary>
        ''' Empty search text reloads the whole schedule through loadSchedule; any text runs the
        ''' search overload with no prior keys and no new-task map, so its temporary table starts
        ''' empty.
        ''' </summary>
        Public Function taskSearch(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim searchText As String = u.OverrideBlank(parms("searchText"))

            If searchText.Length = 0 Then
                loadSchedule(projectKey, Nothing, True, True, False, False, False)
            Else
                taskSearch(projectKey, searchText, Nothing, Nothing)
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Fills #TaskKeys with keys the client already has and with newly created tasks, then runs
        ''' spProjectTaskSearch and adds its two result sets plus the project's task users and
        ''' predecessors.
        ''' </summary>
        Private Sub taskSearch(projectKey As Long, Optional searchText As String = "", Optional searchKeys As Array = Nothing, Optional newTaskMap As ASObject = Nothing)
            ' NOTE: Included for legacy compatibility
            ' This method only supports client<->server compatibility but not the deferred loading feature 

            d.AutoCloseConnection = False

            Dim cmd As String = "CREATE TABLE #TaskKeys (TaskKey int Not NULL," & _
                                                        "SummaryTaskKey int NULL," & _
                                                        "Processed tinyint Not NULL" & _
                                ")"
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, cmd, True)

            If searchKeys IsNot Nothing Then
                ' Keys the client already holds are inserted with Processed = 1; blank keys become
                ' 0.
                For Each sk As ASObject In searchKeys
                    cmd = "INSERT #TaskKeys (TaskKey, SummaryTaskKey, Processed) VALUES " & _
                                           "(@TaskKey, @SummaryTaskKey, 1)"
                    d.RemoveParameters(False)
                    d.AddParameter("@TaskKey", u.OverrideBlank(sk("TaskKey"), 0, ""), 0, 0)
                    d.AddParameter("@SummaryTaskKey", u.OverrideBlank(sk("SummaryTaskKey"), 0, ""), 0, 0)
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Next
            End If

            Dim rowValue As ASObject
            If newTaskMap IsNot Nothing Then
                ' Each map value must be an ASObject carrying newTaskKey. A blank key becomes 0.
                For Each mapRow As DictionaryEntry In newTaskMap
                    rowValue = mapRow.Value

                    Dim newTaskKey As Long = u.OverrideBlank(rowValue("newTaskKey"), 0, "")

                    ' Include summary task paren on new task
                    cmd = "INSERT #TaskKeys (TaskKey, SummaryTaskKey, Processed) " & _
                          "Select TaskKey, SummaryTaskKey, 0 " & _
                          "FROM tTask (nolock) " & _
                          "WHERE TaskKey = " & newTaskKey.ToString & " And TaskKey Not In (Select TaskKey FROM #TaskKeys)"
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, cmd, True)
                Next
            End If

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@SearchText", searchText, 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("spProjectTaskSearch")

            ' The first result set goes to the client as tasks, the second as searchKeys.
            addTable(ds.Tables(0), "tasks", "")
            addTable(ds.Tables(1), "searchKeys", "")

            d.AutoCloseConnection = True

            d.RemoveParameters(False)
            ' This uses the request's projectKey, not the projectKey argument. The parameter list
            ' is not cleared before the predecessor query, so both procedures receive the same
            ' @ProjectKey.
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""), 0, 0)
            addTable(d.ExecuteDataTable("spProjectLoadTaskUsers"), "projectTaskUserData", "")
            addTable(d.ExecuteDataTable("spProjectLoadTaskPredecessors"), "predecessorData", "")

        End Sub
        Public Function getPredecessors(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", parms("projectKey"), 0, 0)
            Dim results As DataTable
            results = d.ExecuteDataTable("spProjectLoadTaskPredecessors")
            addTable(results, "predecessorData", "")

            Return setResponse()
        End Function
        Public Function getAttachments(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", parms("projectKey"), 0, 0)
            Dim results As DataTable
            results = d.ExecuteDataTable("sptAttachmentGetProjectList")
            addTable(results, "attachments", "")

            Return setResponse()
        End Function
        Public Function getProjectTaskUsers(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", parms("projectKey"), 0, 0)
            Dim usersTable As DataTable = d.ExecuteDataTable("spProjectLoadTaskUsers")

            ' A taskKey above 0 narrows the list to that task's users; 0 or blank returns every
            ' user on the project.
            If u.OverrideBlank(parms("taskKey"), 0, "") > 0 Then
                ' Create clone for managed task users
                Dim filteredTable As New DataTable
                ' Clone copies only the schema, so the filtered table starts empty with the same
                ' columns.
                filteredTable = usersTable.Clone()

                ' Filter for active client task users
                Dim sel() As DataRow

                ' Select with "TaskKey = 12" returns only rows whose TaskKey is 12, which
                ' ImportRow then copies into the clone.
                sel = usersTable.Select("TaskKey = " & parms("taskKey"))

                For Each row As DataRow In sel
                    filteredTable.ImportRow(row)
                Next

                addTable(filteredTable, "projectTaskUserData", "")
            Else
                addTable(usersTable, "projectTaskUserData", "")
            End If

            Return setResponse()
        End Function
        Public Function getProjectDeliverables(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", parms("projectKey"), 0, 0)
            Dim results As DataTable
            results = d.ExecuteDataTable("spProjectLoadDeliverables")
            addTable(results, "projectDeliverables", "")

            Return setResponse()
        End Function
        Public Function getAssignmentEditData(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            ' Package setup runs only on the first load, signalled by the loaded flag.
            If Not loaded("loaded") Then packageSetup(data, "", "", "", "", "")

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim selectedKeys As String = u.OverrideBlank(parms("selectedKeys"))

            ' Kept False so #taskKeys survives until the procedure call after the inserts.
            d.AutoCloseConnection = False
            d.RemoveParameters(False)

            Dim cmd As String = "create table #taskKeys (TaskKey int null)"
            d.ExecNonQuery(CommandType.Text, cmd, True)

            ' A list such as "3,,7" inserts 3 and 7; empty entries fail the length check and are
            ' skipped.
            If selectedKeys.Length > 0 Then
                Dim keyList As Array = selectedKeys.Split(","c)
                For idx As Integer = 0 To keyList.Length - 1
                    If u.OverrideBlank(keyList(idx)).Length > 0 Then
                        cmd = "insert #taskKeys (TaskKey) "
                        cmd = cmd & " values (@TaskKey)"
                        d.RemoveParameters(False)
                        d.AddParameter("@TaskKey", u.OverrideBlank(keyList(idx), 0, ""), 0, 0)
                        d.ExecNonQuery(CommandType.Text, cmd, True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            ' This overload takes a SqlDbType, unlike the (value, 0, 0) form used elsewhere.
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            addTable(d.ExecuteDataTable("sptTaskAssignmentMulitipleGetList"), "selectedAssignmentsTask", "")

            d.AutoCloseConnection = True

            Return setResponse()
        End Function
        Public Function getAssignmntEditBudget(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            ' Passed through as received, with no blank default.
            Dim projectKey As Object = parms("projectKey")

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            addTable(d.ExecuteDataTable("sptTaskAssignmentGetProjectBudget"), "projectAssignmentBudget", "")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Loads the company's services and its employee list for the reassign dialog. Unlike the
        ''' other project handlers, it has no checkAccess step.
        ''' </summary>
        Public Function getReassignUsersServices(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not loaded("loaded") Then packageSetup(data, "", "prjEditTeam", "", "", "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            addTable(d.ExecuteDataTable("sptServiceGetCompanyList"), "companyServices", "")

            d.RemoveParameters(False)
            d.AddParameter("@List", "tUser", 0, 0)
            ' spInitLoad gets the list name "tUser", a DBNull check time, and the session's
            ' company and user keys.
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("spInitLoad"), "employeeList", "")

            Return setResponse()
        End Function
        Public Function getReassignEditData(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            If Not loaded("loaded") Then packageSetup(data, "", "prjEditTeam", "", "", "")

            Dim projectKey As Object = parms("projectKey")

            ' Default dialog state: reassign from the unassigned tasks to unassigned, with
            ' notification and removal from the project both off.
            Dim reassignData As ASObject = New ASObject
            reassignData("AssignedToKey") = 0
            reassignData("AssignedName") = "Unassigned Tasks"
            reassignData("ReassignToKey") = 0
            reassignData("ReassignedName") = "Unassigned"
            reassignData("SendNotification") = 0
            reassignData("RemoveFromProject") = 0
            ' Add, not indexer assignment, so this key is expected to be absent from data
            ' beforehand.
            data.Add("reassignSchedule", reassignData)

            d.RemoveParameters(False)
            d.AddParameter("ProjectKey", parms("projectKey"), 0, 0)
            addTable(d.ExecuteDataTable("spProjectLoadTasks"), "projectTasks", "")

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            addTable(d.ExecuteDataTable("spProjectLoadAssignedUsers"), "projectAssignedUsers", "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            addTable(d.ExecuteDataTable("sptServiceGetCompanyList"), "companyServices", "")

            d.RemoveParameters(False)
            d.AddParameter("@List", "tUser", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("spInitLoad"), "employeeList", "")

            Return setResponse()
        End Function
        Public Function getTemplateEditData(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Confirm access
            If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

            ' The three comma-separated names are passed to packageSetup on first load only.
            If Not loaded("loaded") Then packageSetup(data, "template_edit_projectkey,template_edit_projectname,template_edit_projectnumber", "prjEditTeam", "", "", "")

            Dim projectKey As Object = parms("projectKey")

            d.RemoveParameters(False)
            d.AddParameter("ProjectKey", projectKey, 0, 0)
            addTable(d.ExecuteDataTable("spProjectLoadTasks"), "projectTasks", "")

            ' Blank template target fields the client fills in before saving.
            Dim templateData As ASObject = New ASObject
            templateData("ProjectKey") = 0
            templateData("ProjectName") = ""
            templateData("ProjectNumber") = ""
            data.Add("templateData", templateData)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the predecessors, tasks and active task users of a project used as a template,
        ''' but only when it belongs to the session's company.
        ''' </summary>
        Public Function getProjectTemplate(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim projectKey As Long = parms("projectKey")

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            ' A project outside companyKey yields no row, and the handler returns a response with
            ' none of the template tables added.
            Dim projectRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select ProjectKey from tProject (nolock) where ProjectKey = @ProjectKey and CompanyKey = @CompanyKey")
            If projectRow Is Nothing Then Return setResponse()

            d.RemoveParameters(False)
            d.AddParameter("ProjectKey", projectKey, 0, 0)
            addTable(d.ExecuteDataTable("spProjectLoadTaskPredecessors"), "projectTemplateTaskPreds", "")

            ' Tasks are returned as an array, not a table, so formatRecurringTaskName can rewrite
            ' each TaskName before they go into data.
            Dim templateTasks As Array = d.ExecuteArrayList("spProjectLoadTasks").ToArray()
            formatRecurringTaskName(templateTasks, "TaskName", True)
            data("projectTemplateTasks") = templateTasks

            ' No RemoveParameters is called here, so this call receives both ProjectKey and
            ' @ActiveOnly = 1.
            d.AddParameter("@ActiveOnly", 1, 0, 0)
            addTable(d.ExecuteDataTable("spProjectLoadTaskUsers"), "projectTemplateTaskUsers", "")

            Return setResponse()
        End Function
        Public Function loadScheduleToDos(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

            ' Confirm access
            If Not checkAccess("tProject", projectKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            If parms("copyToDoList") IsNot Nothing Then copyToDos(projectKey, parms("copyToDoList"))

            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            addTable(d.ExecuteDataTable("sptProjectGetToDos"), "todos", "")

            Return setResponse()
        End Function
        Private Sub copyToDos(projectKey As Long, copyToDoList As Array)
            For Each copyRow As ASObject In copyToDoList
                d.RemoveParameters(False)
                d.AddParameter("@CopyProjectKey", 0, 0, 0)
                d.AddParameter("@CopyFromTaskKey", u.OverrideBlank(copyRow("FromTaskKey"), 0, ""), 0, 0)
                d.AddParameter("@NewProjectKey", projectKey, 0, 0)
                d.AddParameter("@NewTaskKey", u.OverrideBlank(copyRow("NewTaskKey"), 0, ""), 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.ExecNonQuery("sptActivityCopyFromTask")
            Next
        End Sub
    End Class
End Namespace
