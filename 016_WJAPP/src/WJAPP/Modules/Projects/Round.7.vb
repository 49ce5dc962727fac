' Handles the Comments tab of a review round: it saves a comment and sends its notifications,
' deletes comments and attachments, turns a comment into a to-do activity, and moves a comment
' thread's status forward. Each public entry point first calls initRequest and returns response at
' once when that fails. It then reads its inputs from parms, writes its results into data and ends
' with setResponse. saveComment needs the session field to hold the current user before it calls
' the notification helpers. Stored-procedure return values (the saved comment key and the activity
' key) drive the steps that follow each write.
Imports System.Web
Imports GALTEVIO.Framework.Common
Imports WJAPP.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects

  Partial Public Class Round
    Inherits GALTEVIO.Framework.TransactionEntryBase

    ''' <summary>
    ''' Kept on this instance; saveComment loads it for userKey only while it has no user, then
    ''' hands it to the notification calls.
    ''' </summary>
    Private session As GALTEVIO.Framework.DBSession

#Region " Comments Tab "

    ''' <summary>
    ''' Inserts or updates the comment in parms("comment"). Only when that write reports no errors
    ''' does it log the event, refresh the deliverable, push a real-time update and notify users.
    ''' data("ReviewCommentKey") is filled with the return value even when the write failed.
    ''' </summary>
    Public Function saveComment(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      Dim comment As ASObject = parms("comment")
      ' A comment must belong to a round file; without ReviewRoundFileKey it appends error -13 for
      ' that row and saves nothing.
      If OverrideBlank(comment("ReviewRoundFileKey"), 0, "") = 0 Then
        appendError(-13, "row", comment("ReviewCommentKey"), "round")
        Return setResponse()
      End If
      Dim setInactive As Integer = OverrideBlank(parms("setInactive"), 0, "")
      Dim parentActivityKey As Long = OverrideBlank(parms("parentActivityKey"), 0, "")
      Dim sendEmailsToList As Array = parms("sendEmailsToList")
      Dim sendNotificationToCommentCreator As Boolean = False
      Dim sql As String = ""


      ' A missing round key returns without saving and without appending an error.
      If OverrideBlank(comment("ReviewRoundKey"), 0, "") = 0 Then Return setResponse()

      db.RemoveParameters()
      db.AddParameter("@ReviewCommentKey", System.Data.SqlDbType.Int, 16, DBValue(comment("ReviewCommentKey")))
      db.AddParameter("@ReviewRoundKey", System.Data.SqlDbType.VarChar, 100, DBValue(comment("ReviewRoundKey")))
      db.AddParameter("@ApprovalStepKey", System.Data.SqlDbType.Int, 16, DBValue(comment("ApprovalStepKey")))
      ' A top-level comment passes its own key as parent: ParentCommentKey 0 with ReviewCommentKey
      ' 57 sends 57, while a reply with ParentCommentKey 40 sends 40.
      db.AddParameter("@ParentCommentKey", System.Data.SqlDbType.Int, 16, DBValue(IIf(comment("ParentCommentKey") = 0, comment("ReviewCommentKey"), comment("ParentCommentKey"))))
      db.AddParameter("@UserKey", System.Data.SqlDbType.Int, 16, userKey)
      db.AddParameter("@Page", System.Data.SqlDbType.Int, 16, DBValue(comment("Page")))
      db.AddParameter("@UserName", DBValue(comment("UserName")))
      db.AddParameter("@Comment", DBValue(comment("Comment")))
      db.AddParameter("@Position", DBValue(OverrideBlank(comment("Position"), 0, "", 2)))
      db.AddParameter("@ReviewRoundFileKey", System.Data.SqlDbType.Int, 16, DBValue(comment("ReviewRoundFileKey")))
      db.AddParameter("@MarkupData", DBValue(comment("MarkupData")))
      db.AddParameter("@URL", System.Data.SqlDbType.VarChar, 2000, DBValue(comment("URL")))
      db.AddParameter("@ReviewCommentStatus", System.Data.SqlDbType.TinyInt, 16, OverrideBlank(comment("ReviewCommentStatus"), 0, ""))
      db.ExecNonQuery("sptReviewCommentUpdate")
      ' This return value is used as the saved comment's key for the mentions, emails, real-time
      ' payload and soft delete below.
      Dim key As Long = db.ReturnValue
      Dim rtnCommentKey As Long = 0
      Dim ActivityKey As Long = 0
      data.Add("ReviewCommentKey", key)
      If db.ErrorCount = 0 Then
        If session.UserKey = 0 And userKey > 0 Then
          session.Load("user", userKey)
        End If
        ' The round row supplies the deliverable key, project key and project number for the event
        ' log and the deliverable refresh.
        Dim roundRow As DataRow = f.GetRound(comment("ReviewRoundKey"))
        LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), "Round Comment Added", OverrideBlank(roundRow("ProjectKey"), 0, ""), "Round " & comment("RoundName") & " had this comment added " & comment("Comment"), OverrideBlank(roundRow("ProjectNumber"), ""))
        deliverableUpdatedRTN(OverrideBlank(roundRow("ReviewDeliverableKey"), 0, ""), False)
        Dim realTimeData As New ASObject
        realTimeData("reviewCommentKey") = key
        realTimeData("reviewRoundKey") = OverrideBlank(comment("ReviewRoundKey"), 0, "")
        realTimeNotification(companyKey, loggedUserKey, "reviewCommentUpdated", realTimeData)
        Dim aco As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
        Dim reviewRoundRow As DataRow = getReviewRound(DBValue(comment("ReviewRoundKey")))
        Dim subject As String = ""
        subject = getSubject(DBValue(comment("ReviewRoundKey")), "comment", aco)
        Dim savePageInfo As Long = 0
        ' Only a true reply notifies the parent comment's author: key 57 with parent 40 qualifies,
        ' but parent 57 does not. savePageInfo keeps that author's key, and later this changes how
        ' the mention emails are filtered.
        If OverrideBlank(comment("ParentCommentKey"), 0, "") > 0 And Not OverrideBlank(comment("ReviewCommentKey"), 0, "") = OverrideBlank(comment("ParentCommentKey"), 0, "") Then
          sendNotificationToCommentCreator = True
          rtnCommentKey = key
          sql = "Select UserKey"
          sql &= " from tReviewComment (NOLOCK) "
          sql &= " where ReviewCommentKey = " & SQLKey(comment("ParentCommentKey"))
          db.RemoveParameters()
          Dim uRow As DataRow = db.ExecuteDataRow(CommandType.Text, sql)
          If Not uRow Is Nothing Then
            savePageInfo = OverrideBlank(uRow("UserKey"), 0, "")
            callNotifyApprovers(aco, "tReviewRound", comment("ReviewRoundKey"), "comment", session, "", subject, False, uRow.Item("UserKey"), sendNotificationToCommentCreator, rtnCommentKey)
          End If
        End If

        ' When the company preference SendAllComments is 1, every notify user of the round is told
        ' and sendEmailsToList is not used; otherwise the mention list is rebuilt and mailed.
        If OverrideBlank(getPreference(companyKey, "SendAllComments"), 0, "") = 1 Then
          aco.LoadNotifyUsers(comment("ReviewRoundKey"), "tReviewRound")
          aco.NotifyNotifyUsers("tReviewRound", comment("ReviewRoundKey"), "comment", session, "", subject, False, 0, comment("Page"), 0, sendNotificationToCommentCreator, key)
        Else
          ' The comment's existing user mentions are removed first, so that after the inserts
          ' below the stored mentions match sendEmailsToList.
          db.RemoveParameters()
          db.AddParameter("@CompanyKey", companyKey)
          db.AddParameter("@EntityKey", key)
          db.AddParameter("@Entity", "tReviewComment")
          db.AddParameter("@TargetType", "User")
          db.ExecNonQuery("sptMentionDelete")
          For i As Integer = 0 To sendEmailsToList.Length - 1
            Dim userItem As ASObject = sendEmailsToList(i)
            Dim targetUserKey As Long = OverrideBlank(userItem("UserKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@EntityKey", key)
            db.AddParameter("@Entity", "tReviewComment")
            db.AddParameter("@TargetKey", targetUserKey)
            db.AddParameter("@TargetType", "User")
            db.AddParameter("@UniqueEntry", 1)
            db.ExecNonQuery("sptMentionInsert")
          Next
          ' Any exception while mailing ends this loop without failing the request, so recipients
          ' after the failing one get no email.
          Try
            For i As Integer = 0 To sendEmailsToList.Length - 1
              Dim userItem As ASObject = sendEmailsToList(i)
              ' After the parent author was notified above, recipients already in
              ' aco.NotifierSendList are skipped so that the same user is not mailed twice.
              If savePageInfo > 0 Then
                If Not aco.NotifierSendList.ContainsKey(Integer.Parse(userItem("UserKey"))) Then
                  aco.sendReviewEmail(companyKey, userKey, userEmail, OverrideBlank(userItem("UserKey"), 0, ""), userItem("Email"), "comment", 0, OverrideBlank(reviewRoundRow("ReviewRoundKey"), 0, "").ToString, comment("Page"), ActivityKey, , OverrideBlank(subject, "Deliverable Update"), "", , , key)
                End If
              Else
                aco.sendReviewEmail(companyKey, userKey, userEmail, OverrideBlank(userItem("UserKey"), 0, ""), userItem("Email"), "comment", 0, OverrideBlank(reviewRoundRow("ReviewRoundKey"), 0, "").ToString, comment("Page"), ActivityKey, , OverrideBlank(subject, "Deliverable Update"), "", , , key)
              End If
            Next
          Catch ex As Exception
          End Try
        End If
        ' With setInactive = 1, the comment is saved and then at once marked Deleted and its
        ' attachments are removed, after the notifications have already gone out.
        If setInactive = 1 Then
          sql = "Update tReviewComment Set  Deleted = 1 Where ReviewCommentKey = " & DBValue(key).ToString
          db.ExecNonQuery(CommandType.Text, sql, True)
          DeleteAttachments("tReviewComment", key, companyKey, userKey)
        End If
        ' The comment text is also posted as a conversation reply under parentActivityKey; a
        ' negative return value is logged and returned as an error.
        If parentActivityKey > 0 Then
          db.RemoveParameters()
          db.AddParameter("@ParentActivityKey", OverrideBlank(parentActivityKey, 0, ""))
          db.AddParameter("@UserKey", OverrideBlank(comment("UserKey"), userKey, ""))
          db.AddParameter("@Notes", DBValue(comment("Comment")))
          db.ExecNonQuery("sptActivityReply")
          Dim replyActivityKey As Long = db.ReturnValue
          If replyActivityKey < 0 Then
            logError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & OverrideBlank(parentActivityKey, 0, ""))
            appendError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & OverrideBlank(parentActivityKey, 0, ""))
            Return setResponse()
          End If
        End If
      End If
      Return setResponse()
    End Function

    ''' <summary>
    ''' Stores one markup item for a comment: its name, type, X0/Y0 and X1/Y1 coordinates, styles
    ''' and raw data. LineWidth goes through OverrideBlank with 1 as its override.
    ''' </summary>
    Private Sub InsertMarkup(ByVal item As ASObject, ByVal ReviewCommentKey As Long)
      db.RemoveParameters()
      db.AddParameter("@ReviewCommentKey", ReviewCommentKey)
      db.AddParameter("@Name", DBValue(item("Name")))
      db.AddParameter("@Type", DBValue(item("Type")))
      db.AddParameter("@X0", DBValue(item("X0")))
      db.AddParameter("@Y0", DBValue(item("Y0")))
      db.AddParameter("@X1", DBValue(item("X1")))
      db.AddParameter("@Y1", DBValue(item("Y1")))
      db.AddParameter("@LineWidth", DBValue(OverrideBlank(item("LineWidth"), 1, "")))
      db.AddParameter("@StrokeStyle", DBValue(item("StrokeStyle")))
      db.AddParameter("@FillStyle", DBValue(item("FillStyle")))
      db.AddParameter("@Style", DBValue(item("Style")))
      db.AddParameter("@MarkupData", DBValue(item("MarkupData")))
      db.ExecNonQuery("sptReviewCommentMarkupInsert")
    End Sub

    ''' <summary>
    ''' Calls sptReviewCommentDelete and then removes the comment's attachments; a missing or zero
    ''' key does nothing and still returns a normal response.
    ''' </summary>
    Public Function deleteComment(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      Dim ReviewCommentKey As Long = OverrideBlank(parms("ReviewCommentKey"), 0, "")
      If ReviewCommentKey > 0 Then
        db.RemoveParameters()
        db.AddParameter("ReviewCommentKey", ReviewCommentKey)
        db.ExecNonQuery("sptReviewCommentDelete")
        DeleteAttachments("tReviewComment", parms("ReviewCommentKey"), companyKey, userKey)
      Else
      End If
      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the requested key and wasDeleted. wasDeleted only records that the key was positive
    ''' and a delete was requested, not that a row was found.
    ''' </summary>
    Public Function deleteAttachment(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      Dim ReviewCommentFileKey As Long = OverrideBlank(parms("attachmentKey"), 0, "")
      Dim wasDeleted As Boolean = False
      If ReviewCommentFileKey > 0 Then
        f.DeleteAttachment(ReviewCommentFileKey, companyKey, userKey)
        wasDeleted = True
      End If
      data("attachmentKey") = ReviewCommentFileKey
      data("wasDeleted") = wasDeleted
      Return setResponse()
    End Function

    ''' <summary>
    ''' Calls sptReviewCommentFixThis, whose return value is taken as the activity key. It then logs
    ''' a to-do added or completed event, refreshes task-user notifications and posts the supplied
    ''' replies under that activity.
    ''' </summary>
    Public Function fixThis(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      Dim reviewCommentKey As Long = OverrideBlank(parms("ReviewCommentKey"), 0, "")
      Dim activityStatusKey As Long = OverrideBlank(parms("ActivityStatusKey"), 0, "")
      Dim activityKey As Long = 0
      Dim activityComplete As Integer = OverrideBlank(parms("activityComplete"), 0, "")
      Dim sendNotifications As Integer = OverrideBlank(parms("sendNotifications"), 0, "")
      Dim replies As Array = parms("replies")
      If reviewCommentKey > 0 Then
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ReviewCommentKey", reviewCommentKey)
        db.AddParameter("@ActivityCompleted", activityComplete)
        db.AddParameter("@ActivityStatusKey", activityStatusKey)
        db.ExecNonQuery("sptReviewCommentFixThis")
        activityKey = db.ReturnValue
        ' One row joins the comment through its round and deliverable to the project, giving the
        ' log text and the round's TaskKey. When no row comes back, logging and notifications are
        ' skipped, but replies are still posted if an activity key came back.
        Dim sql As String = "Select rd.ProjectKey, rc.Comment, p.ProjectNumber, rc.FixedDate, rr.TaskKey " & _
                            "From tReviewComment rc (nolock) " & _
                            "inner join tReviewRound rr (nolock) On rc.ReviewRoundKey = rr.ReviewRoundKey " & _
                            "inner join tReviewDeliverable rd (nolock) On rr.ReviewDeliverableKey = rd.ReviewDeliverableKey " & _
                            "inner join tProject p (nolock) On rd.ProjectKey = p.ProjectKey " & _
                            "Where rc.ReviewCommentKey = " & reviewCommentKey
        db.RemoveParameters()
        Dim cRow As DataRow = db.ExecuteDataRow(CommandType.Text, sql)
        If Not cRow Is Nothing Then
          ' activityComplete = 0 logs an addition. Any other value logs a completion and also adds
          ' the comment's FixedDate, converted with culture, to the response.
          If activityComplete = 0 Then
            LogEvent(userKey, "Activity", activityKey, "ToDo Added", OverrideNull(cRow("ProjectKey"), 0), "To Do added: """ & OverrideNull(cRow("Comment")) & """", OverrideNull(cRow("ProjectNumber")))
          Else
            response.Add("FixedDate", ToLocalTime(cRow("FixedDate"), culture))
            LogEvent(userKey, "Activity", activityKey, "ToDo Completed", OverrideNull(cRow("ProjectKey"), 0), "To Do completed: """ & OverrideNull(cRow("Comment")) & """", OverrideNull(cRow("ProjectNumber")))
          End If
          ' Notifications are refreshed only when the round has a task with at least one user.
          ' sendNotifications = 1 passes True; otherwise the helper's default applies.
          If OverrideBlank(cRow("TaskKey"), 0, "") > 0 Then
            db.RemoveParameters()
            db.AddParameter("@TaskKey", cRow("TaskKey"))
            Dim aList As Array = getArrayFromDataTable(db.ExecuteDataTable("sptTaskUserGetListForTask"))
            If aList.Length > 0 Then
              If sendNotifications = 1 Then
                updateDeliverableToDoNotifications(activityKey, aList, True)
              Else
                updateDeliverableToDoNotifications(activityKey, aList)
              End If
            End If
          End If
        End If
      Else
      End If
      ' Replies are posted only when a positive activity key came back, and each reply's UserKey
      ' goes through OverrideBlank with userKey as the override.
      If activityKey > 0 Then
        For Each reply In replies
          db.RemoveParameters()
          db.AddParameter("@ParentActivityKey", OverrideBlank(activityKey, 0, ""))
          db.AddParameter("@UserKey", OverrideBlank(reply("UserKey"), userKey, ""))
          db.AddParameter("@Notes", DBValue(reply("Comment")))
          db.ExecNonQuery("sptActivityReply")
        Next
        data("newActivityKey") = activityKey
      End If
      Return setResponse()
    End Function
    ''' <summary>
    ''' Moves a whole thread to its next status: 0 becomes 1, 1 becomes 2, 2 goes back to 1, and any
    ''' other value becomes 0. For example, a current status of 2 writes 1 to every row whose
    ''' ParentCommentKey is the given key. That set includes a top-level comment that saveComment
    ''' stored with its own key as parent.
    ''' </summary>
    Public Function commentStatusUpdate(ByVal request As ASObject) As ASObject
      If Not initRequest(request, True) Then Return response
      Dim parentReviewCommentKey As Long = OverrideBlank(parms("ReviewCommentKey"), 0, "")
      Dim CurrentReviewCommentStatus As Short = OverrideBlank(parms("CurrentReviewCommentStatus"), 0, "")
      If parentReviewCommentKey > 0 Then
        If CurrentReviewCommentStatus = 0 Then
          CurrentReviewCommentStatus = 1
        ElseIf CurrentReviewCommentStatus = 1 Then
          CurrentReviewCommentStatus = 2
        ElseIf CurrentReviewCommentStatus = 2 Then
          CurrentReviewCommentStatus = 1
        Else
          CurrentReviewCommentStatus = 0
        End If
        Dim sql As String = "Update tReviewComment set ReviewCommentStatus = " & CurrentReviewCommentStatus.ToString & " Where ParentCommentKey = " & parentReviewCommentKey
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sql, True)
        ' The status just written and the thread key are returned so the caller can show the new
        ' state.
        data("CurrentReviewCommentStatus") = CurrentReviewCommentStatus
        data("CurrentReviewCommentKey") = parentReviewCommentKey
      Else
      End If
      Return setResponse()

    End Function

#End Region


  End Class

End Namespace
