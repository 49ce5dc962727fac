' Imports a project schedule from a request that carries a header and a list of task lines. For an
' existing project it first checks that the caller may edit it. Under the task_desc_import
' customization, lines whose TaskID already exists in the project are updated in place and
' dropped, and only the rest go on to be created. The project header is then saved through update
' or addNewProject. The remaining lines then pass through one ImportScheduleMgr in fixed stages:
' add, summary links, predecessors, budget tracking, schedule flags, ordering, insert and
' schedule. Each stage runs only if no earlier stage failed, and all errors reach the caller
' through AppendError and setResponse.
Imports System.Web.Services
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Project
Partial Public Class ProjectSetup
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Reads parms "header" as the project fields and parms "lines" whose "insertedItems" holds the
    ''' task rows; the result is whatever setResponse builds from the errors appended along the way.
    ''' </summary>
    Public Function importProject(ByVal request As ASObject) As ASObject
        ' Set as soon as any scheduling stage fails; every later stage, the insert and the final
        ' reschedule check it, so one failure stops all further schedule writes.
        Dim blnSavingValue As Boolean
        Dim strSQL As String


        Dim objProjectASO As ASObject
        Dim objLinesASO As ASObject
        Dim aryTasks As Array

        ' request2 is reused for the project save and again for copying files after a new project
        ' is added, which is why clearParams runs before each use.
        Dim request2 As GALTEVIO.Framework.RemoteObjectRequest
        Dim response2 As ASObject

        Dim objSession As DBSession


        ' initRequest must succeed before parms, companyKey and userKey are read below; on failure
        ' the current response is returned as is.
        If Not initRequest(request, , False) Then Return response
        objProjectASO = parms("header")
        objLinesASO = parms("lines")
        aryTasks = objLinesASO("insertedItems")


        request2 = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        ' A blank ProjectKey becomes 0, which selects the new-project path later; any positive key
        ' means the import targets an existing project.
        Dim lngProjectKey As Long = OverrideBlank(objProjectASO("ProjectKey"), 0)

        objSession = New DBSession
        Dim errs As New ArrayList
        ' The loaded user session supplies the name and email sent with the save, plus the rights
        ' and customizations checked below.
        objSession.Load("user", userKey, False)

        request2.clearParams()
        request2.addParam("project", objProjectASO)
        request2.addParam("userName", objSession.UserName)
        request2.addParam("userEmail", objSession.UserEmail)

        ' Edit rights are checked only for an existing project, and only if the SELECT finds its
        ' row; with no row, the checks and the current-status parameters are skipped.
        If lngProjectKey > 0 Then

            Dim lngProjectStatusKey As Long
            Dim intProjectClosed As Short
            Dim lngScheduleLockedByKey As Long
            Dim intStatusLocked As Short
            Dim blnEditable As Boolean

            'Retrieve the current status and data lock
            strSQL = "SELECT p.ProjectStatusKey, p.Closed, p.ScheduleLockedByKey, ps.Locked AS StatusLocked FROM tProject p (nolock) LEFT JOIN tProjectStatus ps (nolock) ON p.ProjectStatusKey = ps.ProjectStatusKey WHERE p.ProjectKey = " & lngProjectKey.ToString
            gDBW.RemoveParameters(False)
            Dim row As DataRow = gDBW.ExecuteDataRow(CommandType.Text, strSQL)
            If gDBW.Populated Then
                ' Null columns become 0, so an unlocked schedule reads as lock owner 0 and a
                ' missing status row from the LEFT JOIN reads as not locked.
                lngScheduleLockedByKey = OverrideNull(row("ScheduleLockedByKey"), 0)
                intProjectClosed = OverrideNull(row("Closed"), 0)
                lngProjectStatusKey = OverrideNull(row("ProjectStatusKey"), 0)
                intStatusLocked = OverrideNull(row("StatusLocked"), 0)

                'Check employee status (if ID matches assigned to project, or user has been given edit rights)
                blnEditable = objSession.Right("prjEditTasks") And _
                 (objSession.Right("prjUnlockLocked") Or lngScheduleLockedByKey = 0 Or lngScheduleLockedByKey = Me.userKey)

                'If the project is closed, or the status is locked then
                'Make sure they have admin-level rights to edit
                If intProjectClosed = 1 Or (intStatusLocked = 1 And Not objSession.Right("prjEditLocked")) Then
                    ' A user with prjEditTasks needs prjUnlockLocked only when another user holds
                    ' the schedule lock. Closed = 1 blocks editing whatever rights are held, and a
                    ' locked status blocks it unless prjEditLocked is granted.
                    blnEditable = False
                End If

                If Not blnEditable Then
                    AppendError("You are not allowed to edit this project")
                    Return setResponse()
                End If

                ' The stored status and closed flag go to update together with the new header
                ' values.
                request2.addParam("currentStatusKey", lngProjectStatusKey)
                request2.addParam("currentClosed", intProjectClosed)

            End If

        End If


        If objSession.HasCustomization("task_desc_import") Then
            'call update task so we can import the comments bsn3686
            Dim rowIndex As Long = 0

            Dim taskIndex As Long = 0

            Dim strComments As String = ""
            Dim rowError As ASObject
            Dim strSQL2 As String = ""

            ' Update the existing tasks - these will remain unscheduled
            For Each objTaskDesc As ASObject In aryTasks
                'set comments for duplicate tasks
                rowIndex -= 1
                ' rowIndex counts down from -1, so the first line is reported as row -1, the
                ' second as -2. A positive result from ValidTaskID marks a line whose TaskID
                ' already exists.
                Dim lngTaskKeyTemp As Long = ValidTaskID(OverrideBlank(objProjectASO("ProjectKey"), 0), objTaskDesc("TaskID"))
                rowError = New ASObject

                If lngTaskKeyTemp > 0 Then
                    ' The SET list is built only from fields present on the line; a line with
                    ' DueBy and Comments but no Description gives "DueBy = ..., Comments = ...".
                    strComments = ""


                    If (objTaskDesc("DueBy") IsNot Nothing) Then
                        If strComments.Length > 0 Then strComments &= ", "
                        strComments = strComments & "DueBy = " & SQLValueSafe(objTaskDesc("DueBy"), True)
                    End If

                    If (objTaskDesc("Description") IsNot Nothing) Then
                        If strComments.Length > 0 Then strComments &= ", "
                        strComments = strComments & "Description = " & SQLValueSafe(objTaskDesc("Description"), True)
                    End If

                    If (objTaskDesc("Comments") IsNot Nothing) Then
                        If strComments.Length > 0 Then strComments &= ", "
                        strComments = strComments & "Comments = " & SQLValueSafe(objTaskDesc("Comments"), True)
                    End If
                    'note: can add more columns in the comments section here.

                    If strComments.Length > 0 Then
                        ' The matched key is numeric and concatenated directly, so the update
                        ' touches only that one task.
                        strSQL2 = "UPDATE tTask SET " & strComments & " WHERE TaskKey = " & lngTaskKeyTemp.ToString

                        Try
                            gDBW.RemoveParameters(False)
                            'use sql-server because the comments length can be more than 8000 bytes.
                            gDBW.ExecNonQuery(CommandType.Text, strSQL2, True)

                            'mark updated successfully 
                            objTaskDesc("Updated_Remove") = True
                        Catch ex As Exception
                            ' A failed update is still flagged Updated_Remove, so the line is not
                            ' re-created as a new task; the failure is kept in errs instead.
                            objTaskDesc("Updated_Remove") = True


                            rowError.Add("message", ex.Message)
                            rowError.Add("entity", "Task")
                            rowError.Add("rowIndex", rowIndex)
                            errs.Add(rowError)

                        End Try

                    Else
                        ' An existing TaskID without DueBy, Description or Comments is likewise
                        ' dropped from creation and reported.
                        objTaskDesc("Updated_Remove") = True

                        rowError.Add("message", "Task ID exists but no updateable fields found")
                        rowError.Add("entity", "Task")
                        rowError.Add("rowIndex", rowIndex)
                        errs.Add(rowError)

                    End If
                End If


                ' Any line with no recorded error is reported as "imported", including lines whose
                ' TaskID did not match and which are created later.
                If rowError.Count = 0 Then
                    rowError.Add("message", "imported")
                    rowError.Add("entity", "Task")
                    rowError.Add("rowIndex", rowIndex)
                    AppendError(rowError("message"), rowError("entity"), rowError("rowIndex"))
                End If


                ' Each line keeps the value ValidTaskID returned, so lines that did not match
                ' carry a TaskKey that is not positive until the add stage replaces it.
                objTaskDesc("TaskKey") = lngTaskKeyTemp
            Next

            'loop through again and select tasks which don't have updated_remove (which means they were new tasks...)
            Dim aryInsertedItems As ArrayList = New ArrayList
            For Each objLine As ASObject In aryTasks
                ' Lines never flagged have no Updated_Remove entry; only these count as new tasks.
                If Not objLine("Updated_Remove") Then
                    aryInsertedItems.Add(objLine)
                End If
            Next


            'set tasks to the new items that don't have the updated_remove flag
            aryTasks = aryInsertedItems.ToArray

            ' If every line matched an existing task, nothing is left to create. Collected errors
            ' are reported, or the errors entry is removed from the response, and the method
            ' returns before the project header is saved.
            If aryTasks.Length = 0 Then

                If errs.Count > 0 Then
                    AppendError("Some Tasks contained errors and could not be updated", "row")
                    For Each rowError In errs
                        AppendError(rowError("message"), rowError("entity"), rowError("rowIndex"))
                    Next
                Else
                    response.remove("errors")


                End If

                Return setResponse()
            End If

        End If

        'save project
        If lngProjectKey > 0 Then

            ' An existing project is saved through update; any error it reports stops the task
            ' stages through errorsExist.
            response2 = update(request2)
            'check for errors from the response
            If RemoteObjectRequest.responseErrorsExist(response2) Then
                AppendError(RemoteObjectRequest.getResponseErrorMessage(response2))
            End If

        Else


            ' New project
            request2.addParam("ClientLabel", objSession.LangS("Client"))
            request2.addParam("FromImportProcess", 1)
            ' FromImportProcess and the client label are sent only when a new project is created.
            response2 = addNewProject(request2)
            'check for errors from the response
            If RemoteObjectRequest.responseErrorsExist(response2) Then
                AppendError(RemoteObjectRequest.getResponseErrorMessage(response2))
            Else
                lngProjectKey = response("projectKey")

                ' When addNewProject returns copyData, request2 is cleared and reused to copy the
                ' project files.
                If response2("copyData") IsNot Nothing Then
                    request2.clearParams()
                    request2.addParam("copyData", response2("copyData"))
                    copyProjectFiles(request2)
                End If

            End If

        End If


        ' Task stages run only when neither the rights check nor the project save appended an
        ' error.
        If Not errorsExist Then


            'Call the new one
            Dim objScheduleMgr As New ImportScheduleMgr
            Dim lngNewTaskKey As Long = 0
            Dim lngLastTaskKey As Long
            Dim intAddResult As Short
            With objScheduleMgr
                ' The value from LoadProject seeds a counter that rises by one per line, while
                ' lngNewTaskKey counts down from -1 as a temporary key. With a seed of 10 and two
                ' lines, AddTask gets (-1, 11) and (-2, 12).
                lngLastTaskKey = .LoadProject(lngProjectKey)

                For Each objTaskSetup As ASObject In aryTasks
                    lngLastTaskKey += 1
                    lngNewTaskKey -= 1
                    intAddResult = .AddTask(lngNewTaskKey, lngLastTaskKey, 2, "", OverrideBlank(objTaskSetup("TaskID")), OverrideBlank(objTaskSetup("TaskName")))
                    ' Codes -1 to -3 map to TaskID, SummaryTaskID and predecessor messages, keyed
                    ' by the temporary negative key; any other negative code stops the import
                    ' without a message.
                    If intAddResult < 0 Then
                        blnSavingValue = True
                        Select Case intAddResult

                            Case -1
                                AppendError("The TaskID is invalid", "Task", lngNewTaskKey)
                            Case -2
                                AppendError("The SummaryTaskID is invalid", "Task", lngNewTaskKey)
                            Case -3
                                AppendError("At least one Predecessor TaskID is invalid", "Task", lngNewTaskKey)
                        End Select
                    Else
                        ' Successful lines store their temporary key and project key, which every
                        ' later stage reads back from TaskKey.
                        objTaskSetup("TaskKey") = lngNewTaskKey
                        objTaskSetup("ProjectKey") = lngProjectKey
                    End If
                Next

                If Not blnSavingValue Then
                    For Each objTaskSetup As ASObject In aryTasks
                        lngNewTaskKey = OverrideBlank(objTaskSetup("TaskKey"), 0)
                        ' Parents are found by resolving SummaryTaskID through GetTaskKey; a blank
                        ' TrackBudget counts as 0 and a blank ScheduleTask as 1.
                        If OverrideBlank(objTaskSetup("SummaryTaskID")).Length > 0 Then
                            If Not .SetSummaryTask(lngProjectKey, lngNewTaskKey, .GetTaskKey(OverrideBlank(objTaskSetup("SummaryTaskID"))), OverrideBlank(objTaskSetup("TrackBudget"), 0), OverrideBlank(objTaskSetup("ScheduleTask"), 1)) Then
                                blnSavingValue = True
                                AppendError(.ErrorString, "Task", lngNewTaskKey)
                            End If
                        End If
                        If blnSavingValue Then Exit For
                    Next

                End If

                If Not blnSavingValue Then
                    Dim colPredecessors As New Hashtable
                    For Each objTaskSetup As ASObject In aryTasks
                        lngNewTaskKey = OverrideBlank(objTaskSetup("TaskKey"), 0)

                        If OverrideBlank(objTaskSetup("Predecessors")).Length > 0 Then

                            ' One colPredecessors table is passed to every call; on failure each
                            ' of its entries is appended as an error against the current line.
                            If Not .ImportTaskPredecessors(lngProjectKey, lngNewTaskKey, OverrideBlank(objTaskSetup("Predecessors")), OverrideBlank(objTaskSetup("Lag"), 0), colPredecessors) Then
                                blnSavingValue = True

                                For Each entry As System.Collections.DictionaryEntry In colPredecessors
                                    AppendError(entry.Value.ToString, "Task", lngNewTaskKey)
                                Next
                            End If
                        End If
                        If blnSavingValue Then Exit For
                    Next

                End If

                If Not blnSavingValue Then
                    For Each objTaskSetup As ASObject In aryTasks
                        lngNewTaskKey = OverrideBlank(objTaskSetup("TaskKey"), 0)

                        ' Only lines with TrackBudget = 1 are passed to SetTrackBudget, with their
                        ' ScheduleTask value defaulting to 1.
                        If OverrideBlank(objTaskSetup("TrackBudget"), 0) = 1 Then
                            If Not .SetTrackBudget(lngProjectKey, lngNewTaskKey, 1, OverrideBlank(objTaskSetup("ScheduleTask"), 1)) Then
                                blnSavingValue = True
                                AppendError("The predecessors could not be imported", "Task", lngNewTaskKey)
                            End If

                        End If
                        If blnSavingValue Then Exit For
                    Next

                End If
                'check for schedule task
                If Not blnSavingValue Then
                    For Each objTaskSetup As ASObject In aryTasks
                        lngNewTaskKey = OverrideBlank(objTaskSetup("TaskKey"), 0)
                        ' Because ScheduleTask defaults to 1, a line without that field is still
                        ' flagged for scheduling.
                        If OverrideBlank(objTaskSetup("ScheduleTask"), 1) = 1 Then
                            If Not .SetScheduleTask(lngProjectKey, lngNewTaskKey, 1) Then
                                blnSavingValue = True
                                AppendError("The predecessors could not be imported", "Task", lngNewTaskKey)
                            End If

                        End If
                        If blnSavingValue Then Exit For
                    Next

                End If

                ' Ordering runs only after all per-line stages succeeded.
                If Not blnSavingValue Then .ImportSetProjectOrder()

            End With

            If Not blnSavingValue Then
                Dim colUniqueTasks As New Hashtable
                Dim strTaskKey As String

                'filter out duplicate task numbers, if listed more than once.
                For Each objTaskSetup As ASObject In aryTasks
                    ' Lines are keyed by TaskKey as text; the first line for a key is kept and any
                    ' later duplicates are dropped before InsertTasks.
                    strTaskKey = OverrideBlank(objTaskSetup("TaskKey"))
                    If Not colUniqueTasks.Contains(strTaskKey) Then
                        colUniqueTasks.Add(strTaskKey, objTaskSetup)
                    End If
                Next

                If Not objScheduleMgr.InsertTasks(lngProjectKey, colUniqueTasks) Then
                    blnSavingValue = True
                    AppendError("The tasks could not be inserted")
                End If
            End If

            'now schedule the tasks
            If Not blnSavingValue Then
                ' A fresh ImportScheduleMgr schedules the project once the tasks have been
                ' inserted.
                objScheduleMgr = New ImportScheduleMgr
                objScheduleMgr.ScheduleProject(lngProjectKey, Nothing)

            End If


        End If

        ' Errors from the in-place update pass are appended here, at the end, when new lines
        ' remained; the early return above reports them itself.
        If objSession.HasCustomization("task_desc_import") Then
            If errs.Count > 0 Then
                For Each rowError As ASObject In errs
                    AppendError(rowError("message"), rowError("entity"), rowError("rowIndex"))
                Next
            End If
        End If

        Return setResponse()

    End Function

End Class
End Namespace
