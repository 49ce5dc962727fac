' Remote-callable handlers on Production that edit to-do activities and review deliverables. Each
' public function first calls initRequest and returns the bare response when it fails, then reads
' its inputs from parms. All database work goes through the shared db object, whose parameter list
' is cleared before each command, and results are added to data before setResponse builds the
' reply. updateToDoGrid saves one activity through a stored procedure, writes event entries, and
' for new activities also saves custom fields and passes email recipients through a temporary
' table. The other handlers batch-update order or completion, send a notification, or change a
' deliverable's owner or task, reading the deliverable before and after so the event text shows
' old and new values.
#Region "Imports"

Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports com.TheSilentGroup.Fluorine
Imports Telerik
Imports GALTEVIO.Framework
Imports u = GALTEVIO.Framework.Utils
Imports f = WJApp.Framework.WJAppUtils
Imports WJApp.Framework
Imports cf = GALTEVIO.Framework.CFManager
Imports MelvoTro
Imports Aspose.Pdf
Imports System.Drawing

#End Region

Namespace WJAPP.Modules.Projects

    Partial Public Class Production
        Inherits GALTEVIO.Framework.RemoteObjectHandler


        ''' <summary>
        ''' Adds or edits the single activity in parms("activity"); an ActivityKey of 0 or less
        ''' marks it as new. The procedure's return value becomes the key for every later step, so
        ''' the logging, custom-field and email steps must run after the ExecNonQuery call.
        ''' </summary>
        Public Function updateToDoGrid(request As ASObject) As ASObject

            ' request has key to the row of interest
            ' parms contains all the updated values of the row identified by key

            If Not initRequest(request) Then Return response

            Dim activity As ASObject = parms("activity")

            Dim taskCompleted As Integer = u.OverrideBlank(activity("TaskCompleted"), 0)
            Dim MarkedCompleted As Integer = u.OverrideBlank(activity("MarkedCompleted"), 0)
            Dim projectKey As Long = u.OverrideBlank(activity("ProjectKey"), 0)
            Dim taskKey As Long = u.OverrideBlank(activity("TaskKey"), 0)
            Dim assignedUserKey As Long = u.OverrideBlank(activity("AssignedUserKey"), 0)
            Dim isNew As Boolean = False 'updating or new?
            Dim projectNumber As String = ""
            Dim activityKey As Long = u.OverrideBlank(activity("ActivityKey"), 0)

            Dim Updated As Boolean = False
            Dim olddr As DataRow = Nothing

            ' VB's And evaluates both sides, so checkAccess is called even for key 0, but the
            ' result can only deny access when the key is positive; a new activity has no row to
            ' check.
            If activityKey > 0 And Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            If activityKey <= 0 Then
                isNew = True
            Else
                ' The stored row is read before the update so its status can be compared with the
                ' incoming one. For example, stored status 3 and incoming 5 set Updated, while
                ' equal keys leave it False. olddr also supplies the old StatusName for the log
                ' text.
                olddr = f.GetActivityRow(activityKey)
                If u.OverrideBlank(olddr("ActivityStatusKey"), 0) <> u.OverrideNull(activity("ActivityStatusKey"), 0) Then Updated = True
            End If

            ' projectNumber stays empty when there is no project, and that value is passed to
            ' every LogEvent call below.
            If projectKey > 0 Then projectNumber = f.GetProjectNumber(projectKey)

            ' SPROC ADD/EDIT ------------------------------------------------------

            db.RemoveParameters()

            ' Parameters left over from earlier commands on the shared db object were removed just
            ' above, so only this list reaches sptActivityUpdateToDo. The three key values go
            ' through u.DBValue with 0 as the second argument.
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
            db.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
            db.AddParameter("@AssignedUserKey", u.DBValue(assignedUserKey, 0))
            db.AddParameter("@Subject", u.DBValue(u.OverrideBlank(activity("Subject"))))
            db.AddParameter("@Notes", u.DBValue(u.OverrideBlank(activity("Notes"))))
            db.AddParameter("@ActivityDate", u.DBDateValue(activity("ActivityDate"), False))
            db.AddParameter("@Completed", u.OverrideBlank(activity("Completed"), 0))
            db.AddParameter("@TaskCompleted", taskCompleted)
            db.AddParameter("@RootActivityKey", u.OverrideBlank(activity("RootActivityKey"), 0))
            db.AddParameter("@ActivityTypeKey", u.OverrideBlank(activity("ActivityTypeKey"), 0))
            db.AddParameter("@VisibleToClient", u.OverrideBlank(activity("VisibleToClient"), 0))
            db.AddParameter("@ActivityStatusKey", u.DBValue(u.OverrideBlank(activity("ActivityStatusKey"), 0)))
            db.ExecNonQuery("sptActivityUpdateToDo")
            ' For a new to-do, activityKey was 0 until here; from now on it holds whatever key the
            ' procedure returned.
            activityKey = db.ReturnValue

            If isNew Then
                If taskKey > 0 Then
                    f.LogEvent(userKey, "Activity", activityKey, "ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber)
                Else
                    f.LogEvent(userKey, "Activity", activityKey, "Project ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber)
                End If
            End If


            ' Completion logging follows MarkedCompleted, which is separate from the Completed and
            ' TaskCompleted values sent to the procedure. A new to-do sent already marked produces
            ' both an added entry and a completed entry.
            If MarkedCompleted = 1 Then
                If taskKey > 0 Then
                    f.LogEvent(userKey, "Activity", activityKey, "ToDo Completed", projectKey, "To Do Completed Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber)
                Else
                    f.LogEvent(userKey, "Activity", activityKey, "Project ToDo Completed", projectKey, "Project To Do Completed Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber)
                End If
            End If

            ' Updated can only become True for an existing activity, so olddr is always set inside
            ' this block.
            If Updated = True Then
                Dim statusmsg As String = ""
                If u.OverrideBlank(activity("ActivityStatusKey"), 0) > 0 Then
                    ' The new name, " from " and the old name are joined first and then passed to
                    ' u.OverrideBlank with "None". The old name also gets its own "None" fallback.
                    statusmsg = "Status was changed to " & u.OverrideBlank(activity("StatusName") + " from " + u.OverrideBlank(olddr("StatusName"), "None"), "None")
                Else
                    ' A status key of 0 or less on the incoming row is treated as the status being
                    ' cleared, so only the old name appears in the message.
                    statusmsg = "Status was removed it was " & u.OverrideBlank(olddr("StatusName"), "None")
                End If
                f.LogEvent(userKey, "Activity", activityKey, "Status Change", projectKey, statusmsg, projectNumber)
            End If

            ' The key is returned on both response and data, so the client gets the newly assigned
            ' key for an added row.
            response!ActivityKey = activityKey
            data.Add("ActivityKey", activityKey)


            ' save custom fields ---------------------

            If isNew = True Then

                ' Custom fields and email recipients are handled only when the activity was just
                ' created. For an existing key, updateToDoCustomFields does the custom-field save.
                Dim cf As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager()

                ' means save and validate
                If activity.ContainsKey("CF") Then

                    ' If validation fails, the errors are put on response but the activity row has
                    ' already been saved, and the method still ends with setResponse.
                    If cf.validate(activity("CF")) Then
                        cf.save(activity("CF"), "Activity", activityKey, userKey)
                    Else
                        ' return errors
                        response("errors") = cf.errors.ToArray
                    End If

                End If

                ' EmailList is optional; when it is absent the temp-table work is skipped
                ' entirely.
                Dim EList As Array = activity("EmailList")

                If EList IsNot Nothing Then

                    ' Keeping the connection open lets #UserKeys survive between commands. A SQL
                    ' Server #temp table belongs to its connection session, and
                    ' sptActivityEmailUpdateFromToDo reads it on that same connection. The setting
                    ' is restored afterwards.
                    db.AutoCloseConnection = False
                    Dim sql As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, sql, True)

                    Dim i As Integer

                    ' With an empty list the table is still created, but the procedure is not
                    ' called.
                    If EList.Length > 0 Then
                        Dim o As ASObject
                        Dim usrtkey As Long

                        For i = 0 To EList.Length - 1
                            o = EList(i)

                            ' Entries whose UserKey is 0 or missing are skipped. usrtkey is a
                            ' Long, so only its digits are put into the INSERT text.
                            usrtkey = u.OverrideBlank(o("UserKey"), 0)
                            If usrtkey > 0 Then
                                sql = "INSERT #UserKeys (UserKey) VALUES (" & usrtkey & ")"
                                db.ExecNonQuery(CommandType.Text, sql, True)
                            End If


                        Next

                        ' Only @ActivityKey is passed; the recipient list reaches the procedure
                        ' through #UserKeys filled above.
                        db.RemoveParameters()
                        db.AddParameter("@ActivityKey", activityKey)
                        db.ExecNonQuery("sptActivityEmailUpdateFromToDo")

                    End If
                    db.AutoCloseConnection = True

                End If

            End If

            data.Add("AddedToDo", isNew)
            data.Add("toDoCompleted", u.DBBool(MarkedCompleted))

            Return setResponse()

        End Function


        ''' <summary>
        ''' Delegates to ActivityCore after giving it the session's user and company keys. A missing
        ''' activityKey is passed as 0 and the last argument is an empty string.
        ''' </summary>
        Public Function sendToDoEmailNotification(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim AC As New WJApp.Framework.CommonObjects.ActivityCore()
            AC.userKey = userKey
            AC.companyKey = companyKey

            AC.sendEmailNotification(u.OverrideBlank(parms("activityKey"), 0), u.OverrideBlank(parms("msg")), "")

            Return setResponse()

        End Function


        Public Function updateToDoCustomFields(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            ' Inside this method, New cf() resolves to the imported alias, so it creates a
            ' GALTEVIO.Framework.CFManager even though the local variable has the same name.
            Dim cf As New cf()
            Dim toDoData As ASObject = parms("toDoData")

            If cf.validate(toDoData("CF")) Then
                cf.save(toDoData("CF"), "Activity", toDoData("ActivityKey"), userKey)
            Else
                ' return errors
                response("errors") = cf.errors.ToArray
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets DisplayOrder for each entry in updatedToDos. When updateSelectedToDo is true, the
        ''' entry whose ActivityKey matches selectedToDo also takes selectedToDo's AssignedUserKey.
        ''' selectedToDo is read before the loop whatever the flag is, so the client must always
        ''' send it.
        ''' </summary>
        Public Function updateTodDoDisplayOrdersOLD(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim updateToDos As Array = parms("updatedToDos")
            Dim updateSelToDo As Boolean = u.OverrideBlank(parms("updateSelectedToDo"), False)
            Dim selectedToDo As ASObject = parms("selectedToDo")
            Dim asUserKey As Long = u.OverrideBlank(selectedToDo("AssignedUserKey"), 0)
            Dim upd_sql As String
            Dim todo As Long

            upd_sql = String.Empty

            For todo = 0 To updateToDos.Length - 1

                Dim updToDo As ASObject = updateToDos(todo)

                If updateSelToDo Then
                    If updToDo("ActivityKey") = selectedToDo("ActivityKey") Then
                        upd_sql = "Update tActivity set DisplayOrder = " & u.SQLNumber(updToDo("DisplayOrder")) & ", AssignedUserKey = " & asUserKey & " where ActivityKey = " & u.SQLKey(updToDo("ActivityKey"))
                    Else
                        upd_sql = "Update tActivity set DisplayOrder = " & u.SQLNumber(updToDo("DisplayOrder")) & " where ActivityKey = " & u.SQLKey(updToDo("ActivityKey"))
                    End If
                Else
                    upd_sql = "Update tActivity set DisplayOrder = " & u.SQLNumber(updToDo("DisplayOrder")) & " where ActivityKey = " & u.SQLKey(updToDo("ActivityKey"))
                End If

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                ' Appending the CompanyKey condition limits each statement to rows of the
                ' session's company, whatever key the client sent.
                db.ExecNonQuery(CommandType.Text, upd_sql & " AND CompanyKey = @CompanyKey", True)

            Next

            ' The inputs are echoed back unchanged so the client can reconcile its grid.
            data.Add("updateSelectToDo", updateSelToDo)
            data.Add("selectedToDo", selectedToDo)
            data.Add("updatedToDos", updateToDos)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Marks every listed activity Completed = 1 within the session's company and writes one
        ''' completion event per item that the update reports as changed.
        ''' </summary>
        Public Function markSelectedAsDone(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim updateArray As Array = parms("updatedToDos")
            Dim pkey, tkey As Long
            Dim projNumber As String = ""
            Dim todo As Long

            For todo = 0 To updateArray.Length - 1
                Dim updToDo As ASObject = updateArray(todo)

                pkey = u.OverrideBlank(updToDo("ProjectKey"), 0)
                ' The project number is reset on each pass so an item without a project does not
                ' inherit the previous item's number.
                If pkey > 0 Then
                    projNumber = f.GetProjectNumber(pkey)
                Else
                    projNumber = ""
                End If

                tkey = u.OverrideBlank(updToDo("TaskKey"), 0)

                Dim update_sql As String
                update_sql = "Update tActivity Set Completed = 1 where ActivityKey = " & u.SQLKey(updToDo("ActivityKey")) & " AND CompanyKey = @CompanyKey"

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)

                ' When ExecNonQuery returns 0 for an item, that item gets no event and the loop
                ' moves on.
                If db.ExecNonQuery(CommandType.Text, update_sql, True) = 0 Then
                    Continue For
                End If

                If tkey > 0 Then
                    f.LogEvent(userKey, "Activity", updToDo("ActivityKey"), "ToDo Completed", pkey, "To Do Completed Subject """ & u.OverrideBlank(updToDo("Subject")) & """", projNumber)
                Else
                    f.LogEvent(userKey, "Activity", updToDo("ActivityKey"), "Project ToDo Completed", pkey, "Project To Do Completed Subject """ & u.OverrideBlank(updToDo("Subject")) & """", projNumber)
                End If
            Next

            data.Add("updatedToDos", updateArray)

            Return setResponse()

        End Function


        ''' <summary>
        ''' Writes DisplayOrder, ActivityStatusKey and Completed for each item with fully
        ''' parameterised SQL scoped to the company. Each missing value is read with 0 as the
        ''' fallback passed to u.OverrideBlank, so an item sent with only ActivityKey and
        ''' DisplayOrder also gets status 0 and Completed 0. Unlike markSelectedAsDone, no events
        ''' are logged.
        ''' </summary>
        Public Function updateTodoDisplayOrders(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim item As Array = parms("item")

            For Each itm As ASObject In item

                Dim update_sql As String = String.Empty
                update_sql = "update tActivity set DisplayOrder = @DisplayOrder, ActivityStatusKey = @ActivityStatusKey, Completed = @Completed WHERE ActivityKey = @ActivityKey AND CompanyKey = @CompanyKey"
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@DisplayOrder", u.OverrideBlank(itm("DisplayOrder"), 0))
                db.AddParameter("@ActivityStatusKey", u.OverrideBlank(itm("ActivityStatusKey"), 0))
                db.AddParameter("@Completed", u.OverrideBlank(itm("Completed"), 0))
                db.AddParameter("@ActivityKey", u.OverrideBlank(itm("ActivityKey"), 0))
                db.ExecNonQuery(CommandType.Text, update_sql, True)

            Next

            Return setResponse()

        End Function


        ''' <summary>
        ''' On the production board, scrum meeting screen, allow them to 
        ''' change the deliverable design review OWNER which automatically
        ''' moves it to the PROJECT TEAM grid at the proper level.
        ''' </summary>
        ''' <param name="request"></param>
        ''' <returns></returns>
        Function updateDeliverableOwner(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim userSession As New GALTEVIO.Framework.DBSession()
            userSession.Load("user", userKey)

            Dim deliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
            Dim ownerKey As Long = u.OverrideBlank(parms("OwnerKey"), 0)

            ' As in updateToDoGrid, both sides of And are evaluated, but only a positive key can
            ' lead to a denial.
            If deliverableKey > 0 And Not checkAccess("tReviewDeliverable", deliverableKey) Then Return setResponseAccessDenied()
            Dim oldrdrow As DataRow = Nothing
            Dim newrdrow As DataRow = Nothing

            If deliverableKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                oldrdrow = db.ExecuteDataRow("sptReviewDeliverableGet")
            End If

            ' A key of 0 or a get that returns no row ends the call with a normal response and no
            ' change.
            If oldrdrow Is Nothing Then Return setResponse()

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", deliverableKey)
            db.AddParameter("@OwnerUserKey", ownerKey)
            db.ExecNonQuery("sptReviewDeliverableUpdateOwner")

            ' deliverableUpdatedRTN runs after the owner is written, and the row is read again
            ' afterwards so the log text can show the new OwnerName next to the old one.
            Deliverables.deliverableUpdatedRTN(companyKey, userKey, deliverableKey)

            If deliverableKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                newrdrow = db.ExecuteDataRow("sptReviewDeliverableGet")
            End If

            ' Project key 0 is passed here, and the last argument is the deliverable's ClientName,
            ' where the to-do handlers pass a project number.
            f.LogEvent(userKey, "ReviewDeliverable", deliverableKey, "Owner Changed", 0, "Deliverable: " & u.OverrideBlank(newrdrow("DeliverableName")) & " owner was changed to " & u.OverrideBlank(newrdrow("OwnerName"), "") & " from " & u.OverrideBlank(oldrdrow("OwnerName")), u.OverrideBlank(newrdrow("ClientName")))

            'send the new owner an email letting them know they are now the owner of X deliverable.
            If u.OverrideNull(oldrdrow!OwnerKey, 0) > 0 Then
                ' This block runs only when the deliverable already had an owner, and the
                ' recipient is looked up from ownerKey taken from the request.
                Dim user As ASObject = u.getASObjectFromDataRow(f.GetUserRow(ownerKey))
                Dim toEmail As String = u.OverrideNull(user!Email)
                ' No mail is built when the looked-up address fails u.ValidateEMail.
                If u.ValidateEMail(toEmail) Then
                    With New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                        .from = userEmail
                        .fromName = userName
                        ' The subject is the text returned by localizeSubject followed by the
                        ' deliverable's name.
                        .subject = .localizeSubject("|36868|A deliverable you owned has changed owners: |", GALTEVIO.Framework.EmailV2.EmailType.DocumentsExpired) & u.OverrideBlank(newrdrow("DeliverableName"))
                        .addTo(toEmail, u.OverrideNull(user!UserName))
                        ' sendMail is called only when processEmailPage returns a value above 0.
                        If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.DocumentsExpired, deliverableKey) > 0 Then
                            .sendMail()
                        End If
                    End With
                End If
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' On the production board, scrum meeting screen, allow them to 
        ''' change the deliverable task which automatically
        ''' moves it to the PROJECT TEAM grid and task based product grid 
        ''' at the proper level.
        ''' </summary>
        ''' <param name="request"></param>
        ''' <returns></returns>
        Function updateDeliverableTask(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim userSession As New GALTEVIO.Framework.DBSession()
            userSession.Load("user", userKey)

            Dim deliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
            Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)

            If deliverableKey > 0 And Not checkAccess("tReviewDeliverable", deliverableKey) Then Return setResponseAccessDenied()
            Dim oldrdrow As DataRow = Nothing
            Dim newrdrow As DataRow = Nothing

            If deliverableKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                oldrdrow = db.ExecuteDataRow("sptReviewDeliverableGet")
            End If

            If oldrdrow Is Nothing Then Return setResponse()

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", deliverableKey)
            db.AddParameter("@TaskKey", taskKey)
            ' Follows the same read, write, refresh and reread order as updateDeliverableOwner,
            ' but writes TaskKey through sptReviewDeliverableUpdateTask and sends no email.
            db.ExecNonQuery("sptReviewDeliverableUpdateTask")

            Deliverables.deliverableUpdatedRTN(companyKey, userKey, deliverableKey)

            If deliverableKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                newrdrow = db.ExecuteDataRow("sptReviewDeliverableGet")
            End If

            ' The old and new TaskName values come from the rows read before and after the update.
            f.LogEvent(userKey, "ReviewDeliverable", deliverableKey, "Task Changed", 0, "Deliverable: " & u.OverrideBlank(newrdrow("DeliverableName")) & " task was changed to " & u.OverrideBlank(newrdrow("TaskName"), "") & " from " & u.OverrideBlank(oldrdrow("TaskName")), u.OverrideBlank(newrdrow("ClientName")))

            Return setResponse()

        End Function

    End Class


End Namespace
