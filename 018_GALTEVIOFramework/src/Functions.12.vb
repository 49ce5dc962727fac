' Builds and sends plain-text or HTML notification emails about task assignments, task updates and
' newly added clients and vendors. Each sender loads rows through the shared d data helper and
' formats text with u. It then fills an SMTP object, or one per recipient for assignments, and
' calls SendMail. The d parameter list is shared, so every query first clears it with
' RemoveParameters and then adds its own parameters. SendAssignmentNotificationComplete drives the
' private SendAssignmentNotificationCompleteFormat once per task row, and the caller's
' hAlreadySent table can carry task keys across calls so a task is not mailed twice.
Partial Public Class Functions

#Region "Send Notifications..."
    ''' <summary>
    ''' Sends one email per valid assignee of lTaskKey, each with the same task summary and
    ''' "Assigned To" list. With sendPlatinumAssignmentEmail the email is HTML and carries a
    ''' per-assignee link. dvUsers, when given, only replaces the source of the displayed names;
    ''' recipients always come from dv.
    ''' </summary>
    Private Sub SendAssignmentNotificationCompleteFormat(lTaskKey As Long, dv As DataView, sSubject As String, sMessage As String,
                                                lLoggedUserKey As Long, sLoggedUserEmail As String, iCulture As Integer, companyKey As Long, sendPlatinumAssignmentEmail As Boolean,
                                                Optional dvUsers As DataView = Nothing)
        Dim smtpX As SMTP
        Dim sName As String = String.Empty  'Name of the person
        Dim sList As String = String.Empty
        Dim sMsg As String = String.Empty
        Dim drv As DataRowView = Nothing
        Dim sBy As String = String.Empty
        Dim ht As New Hashtable
        Dim sHTMLLink As String = String.Empty

        ' The filter and sort stay on the caller's view, so each call must set its own filter. For
        ' lTaskKey = 42 the filter becomes "TaskKey = 42", and a task with no rows sends nothing.
        dv.RowFilter = "TaskKey = " & lTaskKey
        If dv.Count = 0 Then Exit Sub
        dv.Sort = "FirstName"
        'Build recipient list
        If dvUsers Is Nothing Then
            For Each drv In dv
                sName = u.OverrideNull(drv.Item("FirstName"), "") & " " & u.OverrideNull(drv.Item("LastName"), "")
                ' sName is first name, a space, then last name, so a row with both names blank has
                ' length 1 and is left out. "Ann" with no last name gives "Ann " and is kept.
                If Len(sName) > 1 Then sList = sList & "   " & sName & vbCrLf
                If u.ValidateEMail(u.OverrideNull(drv.Item("Email")), "") Then
                    ' Hashtable.Add throws on a duplicate key, so each TaskUserKey may appear only
                    ' once among the filtered rows. Keying by TaskUserKey lets the link below
                    ' point at that user's own assignment.
                    ht.Add(drv.Item("TaskUserKey"), drv.Item("Email")) 'we'll send a custom email to each user assigned to the task
                End If
            Next drv
        Else
            ' These names are listed under "Assigned To", while the email addresses still come
            ' from dv in the loop below.
            For Each r In dvUsers
                sName = u.OverrideNull(r("FirstName"), "") & " " & u.OverrideNull(r("LastName"), "")
                If Len(sName) > 1 Then sList = sList & "   " & sName & vbCrLf
            Next

            For Each drv In dv
                If u.ValidateEMail(u.OverrideNull(drv.Item("Email")), "") Then
                    ht.Add(drv.Item("TaskUserKey"), drv.Item("Email")) 'we'll send a custom email to each user assigned to the task
                End If
            Next drv
        End If

        'Prepare From 
        sBy = u.OverrideBlank(sLoggedUserEmail, "")
        ' A missing or invalid sender address falls back to a fixed system sender.
        If Not u.ValidateEMail(sBy, "") Then sBy = "system@notifications.example"

        'Use the row from the loop to finish building the message
        sMsg = sMessage & vbCrLf & vbCrLf
        ' drv still holds the last row visited by the For Each over dv, which is the last by
        ' FirstName. The rows are filtered to one TaskKey, so this is expected to give the task's
        ' project and task details.
        sMsg &= u.OverrideNull(drv.Item("ProjectNumber"), "") & " - " & u.OverrideNull(drv.Item("ProjectName"), "") & vbCrLf
        If Len(u.OverrideNull(drv.Item("TaskID"), "")) > 0 Then
            sMsg &= u.OverrideNull(drv.Item("TaskID"), "") & " - " & u.OverrideNull(drv.Item("TaskName"), "") & vbCrLf
        Else
            sMsg &= u.OverrideNull(drv.Item("TaskName"), "") & vbCrLf
        End If
        sMsg &= "Due : " & u.ToLocalDate(u.OverrideNull(drv.Item("PlanComplete"), ""), iCulture) & "   " & u.OverrideNull(drv.Item("DueBy")) & vbCrLf
        If Len(u.OverrideNull(drv.Item("Description"), "")) > 0 Then
            ' Converting CRLF to LF and then every LF to CRLF makes line endings uniform without
            ' doubling them. For example, "a\r\nb\nc" becomes "a\nb\nc" and then "a\r\nb\r\nc".
            sMsg &= vbCrLf & u.OverrideNull(drv.Item("Description"), "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) & vbCrLf & vbCrLf
        End If
        sMsg &= "Assigned To " & vbCrLf & sList

        'Send the email
        For Each r As DictionaryEntry In ht
            sHTMLLink = String.Empty
            If sendPlatinumAssignmentEmail Then
                ' The query string carries this recipient's TaskUserKey and is encrypted before it
                ' is appended as QS, so each email gets a different link.
                Dim encVal As String = u.Encrypt("aid=projects.production.assignment&k=" & r.Key, True, False, False)
                sHTMLLink = "<a href='"
                sHTMLLink &= u.AppUrl() & "?QS=" & encVal
                sHTMLLink &= "'>" & "Click here to view your assignment" & "</a><br><br>"
            End If
            ' A fresh SMTP object per recipient means each email has a single To address, and no
            ' assignee sees the others' addresses.
            smtpX = New SMTP(companyKey)
            smtpX.Subject = sSubject
            smtpX.From = sBy
            smtpX.AddTo(CStr(r.Value), "")
            If sendPlatinumAssignmentEmail Then
                'Prepare body
                Dim sHTMLMsg As String = System.Net.WebUtility.HtmlEncode(sMsg).Replace(vbCrLf, "<br>")
                smtpX.SetHTMLBody(sHTMLMsg + sHTMLLink)
            Else
                smtpX.Body = sMsg + sHTMLLink
            End If
            smtpX.SendMail("", "", 0, False, 0, True, True)
        Next
    End Sub

    ''' <summary>
    ''' Gets task rows from the late-bound oSched.GetNotificationDV and sends one assignment email
    ''' per row through SendAssignmentNotificationCompleteFormat. With both successor keys zero,
    ''' dv_users holds every task user in the project, and hAlreadySent, when given, skips task keys
    ''' already mailed. Otherwise dv_users is narrowed to one task and user, dv_successor supplies
    ''' the names listed, and no de-duplication is applied.
    ''' </summary>
    Public Sub SendAssignmentNotificationComplete(lProjectKey As Long, lTaskKey As Long, sSubject As String, sMessage As String, lLoggedUserKey As Long, sLoggedUserEmail As String, iCulture As Integer, companyKey As Long, ByRef oSched As Object, Optional ByRef hAlreadySent As Hashtable = Nothing, Optional sendPlatinumAssignmentEmail As Boolean = False, Optional lSuccessorTaskKey As Long = 0, Optional lSuccessorTaskUserKey As Long = 0)
        Dim dv As DataView
        Dim drv As DataRowView
        Dim dv_users As DataView
        Dim dv_successor As DataView = Nothing
        Dim sSQLFinal As String = String.Empty
        Dim lgTaskKey As Long
        Dim bUseUsersDV As Boolean = False

        dv = oSched.GetNotificationDV(lProjectKey, lTaskKey)
        If dv Is Nothing Then Exit Sub
        d.RemoveParameters(False)

        ' The successor branch is taken when either key is nonzero. lSuccessorTaskKey = 7 with
        ' lSuccessorTaskUserKey = 0 queries TaskKey = 7 and UserKey = 0.
        If lSuccessorTaskKey = 0 And lSuccessorTaskUserKey = 0 Then
            sSQLFinal = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & lProjectKey
            bUseUsersDV = False
        Else
            sSQLFinal = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & lProjectKey & " and TaskKey = " & lSuccessorTaskKey & " and UserKey = " & lSuccessorTaskUserKey
            Dim sSQLSuccessor As String = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & lProjectKey & " and TaskKey = " & lSuccessorTaskKey
            dv_successor = d.ExecuteDataView(CommandType.Text, sSQLSuccessor)
            bUseUsersDV = True
        End If

        dv_users = d.ExecuteDataView(CommandType.Text, sSQLFinal)
        ' Nothing is sent unless d.Populated is set after the user query. The successor query's
        ' result is not checked separately.
        If d.Populated Then
            For Each drv In dv
                lgTaskKey = u.OverrideNull(drv.Item("TaskKey"), 0)
                ' In successor mode the callee filters dv_users by lgTaskKey. Any dv row whose
                ' TaskKey is not the successor task therefore matches no rows and sends nothing.
                If (bUseUsersDV) Then
                    SendAssignmentNotificationCompleteFormat(lgTaskKey, dv_users, sSubject, sMessage, lLoggedUserKey, sLoggedUserEmail, iCulture, companyKey, sendPlatinumAssignmentEmail, dv_successor)
                Else
                    If Not hAlreadySent Is Nothing Then
                        If Not hAlreadySent.ContainsKey(lgTaskKey) Then
                            SendAssignmentNotificationCompleteFormat(lgTaskKey, dv_users, sSubject, sMessage, lLoggedUserKey, sLoggedUserEmail, iCulture, companyKey, sendPlatinumAssignmentEmail, Nothing)
                            ' The table is passed ByRef and filled here, so a caller reusing it
                            ' across calls prevents repeat emails for the same task key.
                            hAlreadySent.Add(lgTaskKey, lgTaskKey)
                        End If
                    Else
                        SendAssignmentNotificationCompleteFormat(lgTaskKey, dv_users, sSubject, sMessage, lLoggedUserKey, sLoggedUserEmail, iCulture, companyKey, sendPlatinumAssignmentEmail, Nothing)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sends one email to every valid address on the task's notify list, with the task's dates,
    ''' percent complete, description and comments. It stops if either query comes back without
    ''' d.Populated set.
    ''' </summary>
    Public Sub SendAssignmentNotificationService(lProjectKey As Long, lTaskKey As Long, sSubject As String, sMessage As String, lLoggedUserKey As Long, sLoggedUserEmail As String, iCulture As Integer, companyKey As Long, Optional bOnlyIfComplete As Boolean = False)
        'fetch users that have already been assigned a notify flag of 1 for an item
        'fetch the details of the task to add to the message body
        Dim dv As DataView
        Dim drv As DataRowView
        Dim dr As DataRow
        Dim bHasNames As Boolean
        Dim smtpX As SMTP
        Dim sBy As String
        Dim sMsg As String

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        d.AddParameter("@TaskKey", lTaskKey, 0, 0)
        dv = d.ExecuteDataView("sptTaskAssignmentGetNotifyList")
        If d.Populated = False Then Exit Sub

        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", lTaskKey, 0, 0)
        ' Only the first returned row is used for the message.
        dr = d.ExecuteDataRow("sptTaskGet")
        If d.Populated = False Then Exit Sub

        'it returns with 1 row we hope
        If bOnlyIfComplete Then
            ' Only an exact value of 100 passes. For example, 99.5 or a null value, which becomes
            ' 0, stops the send.
            If Not u.OverrideNull(dr.Item("PercComp"), 0) = 100 Then Exit Sub
        End If

        smtpX = New SMTP(companyKey)

        'build recipient list
        For Each drv In dv
            If u.ValidateEMail(u.OverrideNull(drv.Item("Email")), "") Then
                smtpX.AddTo(u.OverrideNull(drv.Item("Email")), "")
                bHasNames = True
            End If
        Next drv
        ' bHasNames starts False, so a list with no valid address sends nothing.
        If bHasNames = False Then Exit Sub

        'Prepare subject
        smtpX.Subject = sSubject
        'Prepare From 
        sBy = u.OverrideBlank(sLoggedUserEmail, "")
        If Not u.ValidateEMail(sBy, "") Then sBy = "system@notifications.example"
        smtpX.From = sBy
        'Prepare body
        sMsg = sMessage & vbCrLf & vbCrLf
        sMsg &= u.OverrideNull(dr.Item("ProjectNumber"), "") & " - " & u.OverrideNull(dr.Item("ProjectName"), "") & vbCrLf
        If Len(u.OverrideNull(dr.Item("TaskID"), "")) > 0 Then
            sMsg &= u.OverrideNull(dr.Item("TaskID"), "") & " - " & u.OverrideNull(dr.Item("TaskName"), "") & vbCrLf
        Else
            sMsg &= u.OverrideNull(dr.Item("TaskName"), "") & vbCrLf
        End If
        sMsg &= "Plan Start Date      : " & u.ToLocalDate(dr.Item("PlanStart"), iCulture) & vbCrLf
        sMsg &= "Plan Complete Date   : " & u.ToLocalDate(dr.Item("PlanComplete"), iCulture) & vbCrLf
        sMsg &= "Actual Start Date    : " & u.ToLocalDate(dr.Item("ActStart"), iCulture) & vbCrLf
        sMsg &= "Actual Complete Date : " & u.ToLocalDate(dr.Item("ActComplete"), iCulture) & vbCrLf
        sMsg &= "% Complete           : " & u.OverrideNull(dr.Item("PercComp"), 0) & "%" & vbCrLf
        If Len(u.OverrideNull(dr.Item("Description"), "")) > 0 Then
            sMsg &= u.OverrideNull(dr.Item("Description"), "") & vbCrLf
        End If
        sMsg &= vbCrLf & u.OverrideNull(dr.Item("Comments")) & vbCrLf
        smtpX.Body = sMsg
        'Send the email
        smtpX.SendMail("", "", 0, False, 0, True, True)
    End Sub

    ''' <summary>
    ''' Can send two separate emails for one task change. The first goes to company TASKUPDATE
    ''' notification subscribers chosen by their rule value, and the second goes to the task's
    ''' assignment notify list. Both bodies use the culture from the company's "style" session for
    ''' dates.
    ''' </summary>
    Public Sub SendTaskChangeNotification(projectKey As Long, taskKey As Long, userEmail As String, userName As String, companyKey As Long)

        Dim smtpX As New SMTP(companyKey)
        Dim row As DataRow
        Dim NOTIF As DataTable
        Dim notifyRow As DataRow
        Dim comments As String
        Dim sDate As String
        Dim styleSession As New DBSession

        ' The culture loaded here is used for every date formatted in both emails.
        styleSession.Load("style", companyKey, False)
        Dim culture = styleSession.Culture

        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", SqlDbType.Int, taskKey)
        row = d.ExecuteDataRow("spNotifyTaskDetails")
        If d.Populated Then
            comments = "The following task was updated by " & userName & " on " & u.ToLocalDate(Now.ToShortDateString, culture) & vbCrLf
            comments &= "Project              : " & row("ProjectNumber") & " - " & row("ProjectName") & vbCrLf
            If Len(u.OverrideNull(row("TaskID"), "")) > 0 Then
                comments &= "Task                 : " & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & vbCrLf
            Else
                comments &= "Task                 : " & row("TaskName") & vbCrLf
            End If
            sDate = u.OverrideNull(row("PlanStart"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Plan Start Date      : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("PlanComplete"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Plan Complete Date   : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("ActStart"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Actual Start Date    : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("ActComplete"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Actual Complete Date : " & sDate & vbCrLf
            comments &= "% Complete           : " & u.OverrideNull(row("PercComp"), 0) & "%" & vbCrLf
            ' The tag lets a reader tell which of the two emails this text came from.
            comments &= "Sent From: Functions Update 1" & vbCrLf
            comments &= vbCrLf & u.OverrideNull(row("Comments")) & vbCrLf

            ' Retrieve notification ID's
            d.RemoveParameters(False)
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "TASKUPDATE", 0, 0)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
            NOTIF = d.ExecuteDataTable("sptNotificationIDCompanyList")
            If d.Populated Then
                For Each notifyRow In NOTIF.Rows
                    ' Value selects the rule: 1 sends when AssignedToProject is 1, 2 sends to the
                    ' account or project manager, and 3 sends to users in the task's office. Any
                    ' other value adds no recipient.
                    Select Case u.OverrideNull(notifyRow("Value"), 0)
                        Case 1 'notify assigned to task
                            If notifyRow("AssignedToProject") = 1 Then
                                smtpX.AddTo(u.OverrideNull(notifyRow("Email")), "")
                            End If
                        Case 2 'notify account manager or project manager
                            ' Null keys default to -1 on the subscriber side and 0 on the task
                            ' side, so a missing UserKey never matches a missing manager.
                            If u.OverrideNull(notifyRow("UserKey"), -1) = u.OverrideNull(row("AccountManager"), 0) Or u.OverrideNull(notifyRow("UserKey"), -1) = u.OverrideNull(row("ProjectManager"), 0) Then
                                smtpX.AddTo(u.OverrideNull(notifyRow("Email")), "")
                            End If
                        Case 3 'notify all users in an office
                            ' The positive OfficeKey test keeps a task and subscriber that both
                            ' have no office, or office 0, from matching.
                            If u.OverrideNull(notifyRow("OfficeKey"), -1) = u.OverrideNull(row("OfficeKey"), 0) And u.OverrideNull(notifyRow("OfficeKey"), 0) > 0 Then
                                smtpX.AddTo(u.OverrideNull(notifyRow("Email")), "")
                            End If
                    End Select
                Next
            End If
            ' If no rule added a recipient, this first email is skipped, but the assignee email
            ' below is still tried.
            If smtpX.Recipients.Count > 0 Then
                With smtpX
                    .Subject = "Task Update: " & row("ProjectNumber") & " - " & row("ProjectName")
                    .Body = comments
                    .From = userEmail
                    .SendMail("", "", 0, False, 0, True, True)
                End With
            End If
        End If

        'Notify assigned users
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        NOTIF = d.ExecuteDataTable("sptTaskAssignmentGetNotifyList")
        If d.Populated Then
            ' Replacing the object drops the first email's recipients and body so they do not
            ' carry into this second message.
            smtpX = New SMTP(companyKey) 'clear out object
            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", SqlDbType.Int, taskKey)

            row = d.ExecuteDataRow("sptTaskGet")
            ' Leaving here returns from the whole method. The first email has already been sent by
            ' this point.
            If Not d.Populated Then Exit Sub
            comments = "The following task was updated by " & userName & " on " & u.ToLocalDate(Now.ToShortDateString, culture) & vbCrLf

            comments &= "Project              : " & row("ProjectNumber") & " - " & row("ProjectName") & vbCrLf
            If Len(u.OverrideNull(row("TaskID"), "")) > 0 Then
                comments &= "Task                 : " & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & vbCrLf
            Else
                comments &= "Task                 : " & row("TaskName") & vbCrLf
            End If
            sDate = u.OverrideNull(row("PlanStart"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Plan Start Date      : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("PlanComplete"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Plan Complete Date   : " & sDate & vbCrLf
            ' DueBy is shown as stored, without the culture formatting used for the other dates.
            sDate = u.OverrideNull(row("DueBy"), "")
            comments &= "Due By               : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("ActStart"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Actual Start Date    : " & sDate & vbCrLf
            sDate = u.OverrideNull(row("ActComplete"), "")
            sDate = u.ToLocalDate(sDate, culture)
            comments &= "Actual Complete Date : " & sDate & vbCrLf
            comments &= "% Complete           : " & u.OverrideNull(row("PercComp"), 0) & "%" & vbCrLf
            comments &= "Sent From: Functions Update 2" & vbCrLf
            If u.OverrideNull(row("Description")).Length > 0 Then
                comments &= vbCrLf & u.OverrideNull(row("Description")) & vbCrLf
            End If
            comments &= vbCrLf & u.OverrideNull(row("Comments")) & vbCrLf

            ' Every row is added without address validation, unlike
            ' SendAssignmentNotificationService.
            For Each notifyRow In NOTIF.Rows
                smtpX.AddTo(u.OverrideNull(notifyRow("Email")), "")
            Next

            'send
            If smtpX.Recipients.Count > 0 Then
                With smtpX
                    .Subject = "Task Update"
                    .Body = comments
                    .From = userEmail
                    .SendMail("", "", 0, False, 0, True, True)
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Emails NEWCLIENT subscribers that a client was added, as an HTML body with every
    ''' user-supplied value HTML-encoded. ClientLabel is lowercased in the text, so the default
    ''' "Client" reads "The following client was added…".
    ''' </summary>
    Public Sub NotifyNewClient(CompanyKey As Long, UserEmail As String, UserName As String, ClientName As String, ClientID As String, ClientKey As Long, Optional ClientLabel As String = "Client", Optional CultureIndex As Integer = 1033)
        Dim dv As DataView
        Dim dr As DataRowView
        Dim smtpX As SMTP
        Dim sMsg As String
        d.RemoveParameters(False)
        d.AddParameter("@NotificationID", "NEWCLIENT", 0, 0)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@EntityKey", ClientKey, 0, 0)
        dv = d.ExecuteDataView("sptNotificationIDCompanyList")
        If d.Populated = False Then Exit Sub
        sMsg = "The following " & System.Net.WebUtility.HtmlEncode(LCase(ClientLabel)) & " was added by " & System.Net.WebUtility.HtmlEncode(UserName) & " on " & System.Net.WebUtility.HtmlEncode(u.ToLocalDate(Now.ToShortDateString, CultureIndex)) & "<br />"
        sMsg = sMsg & "Name         : " & System.Net.WebUtility.HtmlEncode(ClientName) & "<br />"
        sMsg = sMsg & System.Net.WebUtility.HtmlEncode(LCase(ClientLabel)) & " ID    : " & System.Net.WebUtility.HtmlEncode(ClientID) & "<br />"
        smtpX = New SMTP(CompanyKey)
        'build recipient list
        With smtpX
            .From = UserEmail
            ' The subject goes into a header rather than HTML, so it is built without encoding.
            .Subject = "A new " & LCase(ClientLabel) & " has been added"
            .Body = sMsg
            ' The same HTML-encoded text is set as both the plain body and the HTML body.
            .SetHTMLBody(sMsg)

            For Each dr In dv
                .AddTo(u.OverrideBlank(dr.Item("Email")), "")
            Next dr

            ' Unlike the task emails, this send passes "newItems" as the first SendMail argument.
            .SendMail("newItems", "", 0, False, 0, True, True)
        End With

        smtpX = Nothing
    End Sub

    ''' <summary>
    ''' Mirrors NotifyNewClient with a fixed "vendor" label and the NEWVENDOR notification ID. Every
    ''' subscriber row becomes a To address on one HTML email, and a result without d.Populated set
    ''' sends nothing.
    ''' </summary>
    Public Sub NotifyNewVendor(CompanyKey As Long, UserEmail As String, UserName As String, VendorName As String, VendorID As String, VendorKey As Long, Optional CultureIndex As Integer = 1033)
        Dim dv As DataView
        Dim dr As DataRowView
        Dim smtpX As SMTP
        Dim sMsg As String
        d.RemoveParameters(False)
        d.AddParameter("@NotificationID", "NEWVENDOR", 0, 0)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@EntityKey", VendorKey, 0, 0)
        dv = d.ExecuteDataView("sptNotificationIDCompanyList")
        If d.Populated = False Then Exit Sub
        sMsg = "The following vendor was added by " & System.Net.WebUtility.HtmlEncode(UserName) & " on " & System.Net.WebUtility.HtmlEncode(u.ToLocalDate(Now.ToShortDateString, CultureIndex)) & "<br />"
        sMsg = sMsg & "Name         : " & System.Net.WebUtility.HtmlEncode(VendorName) & "<br />"
        ' VendorID is HTML-encoded like the other values, so characters such as < or & display
        ' literally.
        sMsg = sMsg & "Vendor ID    : " & System.Net.WebUtility.HtmlEncode(VendorID) & "<br />"
        smtpX = New SMTP(CompanyKey)
        'build recipient list
        With smtpX
            .From = UserEmail
            .Subject = "A new vendor has been added"
            .Body = sMsg
            .SetHTMLBody(sMsg)

            For Each dr In dv
                .AddTo(u.OverrideBlank(dr.Item("Email")), "")
            Next dr

            .SendMail("newItems", "", 0, False, 0, True, True)
        End With

        smtpX = Nothing
    End Sub

#End Region

End Class
