' Handles remote calls for tracking forms: loading the dashboard and the add and edit screens,
' inserting, updating and deleting forms, and maintaining each form's subscriber list. Each public
' method first calls initRequest and returns the existing response if it fails, then checks
' rights, fills data or response, and ends with setResponse. Parameters on d are cleared before
' each stored procedure call because the same object is reused for several calls within one
' method. updateEditForm works out whether a form is being closed or reopened by comparing the
' client's Completed flag with the stored DateClosed. It saves the fields, emails recipients, and
' then hands off to CloseForm or OpenForm, which change the state, log it and may email the
' author.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.User
Public Class Forms
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Dashboard Level methods"

    ''' <summary>
    ''' Requires the formuse right, returns the list under "forms", and returns saved views unless
    ''' the request carries excludeViews.
    ''' </summary>
    Public Function loadDashboard(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        If Not hasRight("formuse") Then Return setResponseAccessDenied()

        ' Package setup runs only when the client has not flagged "loaded", so later calls skip
        ' sending the setup payload again.
        If Not loaded("loaded") Then packageSetup(data,, "formadd")


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        addTable(d.ExecuteDataTable("sptFormDefGetActiveList"), "forms")

		' Only the presence of excludeViews is tested, so any non-Nothing value, even False, skips
		' loading the views.
		If parms("excludeViews") Is Nothing Then
			Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
			' Wraps the incoming request so the reporting call receives it along with the two
			' parameters added below.
			Dim rmRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
			rmRequest.addParam("reportID", "TrackingForms")
			rmRequest.addParam("hideStandard", True)
			Dim rmResponse As ASObject = rm.getViews(rmRequest)
			' Only the views part of the reporting response is copied into this response.
			data("views") = rmResponse("data")("views")
		End If

		Return setResponse()
    End Function

    ''' <summary>
    ''' Builds an unsaved form from a definition so the client can fill it in before updateAddForm
    ''' inserts it.
    ''' </summary>
    Public Function initAdd(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        If Not checkAccess("", 0, "formadd") Then Return setResponseAccessDenied()
        If Not loaded("loaded") Then packageSetup(data,, "formadd")

        ' A missing or blank formDefKey becomes 0 and is still passed to the procedure.
        Dim formDefKey As Long = OverrideBlank(parms("formDefKey"), 0)

        'build dataset
        d.RemoveParameters()
        d.AddParameter("@FormDefKey", formDefKey)
        d.AddParameter("@UserKey", userKey)
        Dim f As ASObject = d.ExecuteASObject("sptFormDefGetDetails")

        ' New forms start at priority 2, shown as Medium, which overwrites any priority the
        ' definition query returned.
        f("Priority") = 2
        f("PriorityName") = "Medium"
        Dim CFkey As Long = OverrideBlank(f("FieldSetKey"), 0)

        data("form") = f
        ' CF defaults are loaded only when the definition has a field set; with FieldSetKey blank
        ' or 0 the form carries no CF entry.
        If CFkey > 0 Then
            'initialize defaults
            Dim CFm As New CFManager
            data("form")("CF") = CFm.loadCF(CFkey, data("form")("CustomFieldKey"), False, userKey)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads an existing form, its definition, its CF values and its subscribers for the edit
    ''' screen.
    ''' </summary>
    Public Function initEdit(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim formKey As Long = OverrideBlank(parms("FormKey"), 0)
        ' Access is checked against this specific form row, and any one of the listed rights is
        ' enough.
        If Not checkAccess("tForm", formKey, "formuse,formviewall,nonauthorformdelete,formdelete") Then Return setResponseAccessDenied()

        Dim administrator As Integer = 0
        Dim param As String = "formuse,formadd,formdelete,formviewall"
        Dim secondParam As String = ""
        Dim bIsAuthor As Boolean = False

        ' WebDAV setup happens together with package setup, only on a first load.
        If Not loaded("loaded") Then
            packageSetup(data,, param, secondParam)
            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
        End If

        Dim r As New Rights(userKey, companyKey)
        r.loadPreferences(companyKey)
        ' Administrator is sent as the integer 1 or 0, not as a boolean.
        If r.Admin Then administrator = 1
        data.Add("Administrator", administrator)
        d.RemoveParameters()
        d.AddParameter("@FormKey", SqlDbType.Int, formKey)

        Dim form As ASObject = d.ExecuteASObject("sptFormGet")
        ' A blank Author becomes 0 before it is compared with the current user.
        If OverrideBlank(form("Author"), 0) = userKey Then bIsAuthor = True
        ' Completed is derived from DateClosed: null means open (0) and any date means closed (1).
        ' updateEditForm later compares this flag against DateClosed to detect a close or reopen.
        If IsDBNull(form("DateClosed")) Then
            form("Completed") = 0
        Else
            form("Completed") = 1
        End If
        ' For example, a prefix of "TF" and a number of 12 give "TF - 12".
        form("FormID") = form("FormPrefix") + " - " + form("FormNumber").ToString()

        data("IsAuthor") = bIsAuthor
        data("form") = form

        ' The definition key is read from the loaded form, so the definition fetched always
        ' matches this form's own type.
        Dim formDefKey As Long = OverrideBlank(data("form")("FormDefKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@FormDefKey", formDefKey)
        d.AddParameter("@UserKey", userKey)
        Dim formDef As ASObject = d.ExecuteASObject("sptFormDefGetDetails")
        Dim CFkey As Long = OverrideBlank(formDef("FieldSetKey"), 0)

        Dim CFm As New CFManager
        ' Unlike in initAdd, loadCF is called even when CFkey is 0, and a blank CustomFieldKey is
        ' turned into 0.
        data("form")("CF") = CFm.loadCF(CFkey, OverrideBlank(data("form")("CustomFieldKey"), 0), False, userKey)

        data("formDef") = formDef

        'now notifiers
        d.RemoveParameters()
        d.AddParameter("@FormKey", formKey)
        ' The subscribers are returned as the "notify" table.
        addTable(d.ExecuteDataTable("sptFormGetSubscriptions"), "notify")

        Return setResponse()
    End Function

#End Region

#Region "Form-Level methods"

    ''' <summary>
    ''' Inserts a new form after CF validation, logs the creation, saves the CF values and notifies
    ''' the assignee. If validation fails, only the CF errors are returned and response formKey
    ''' stays 0.
    ''' </summary>
    Public Function updateAddForm(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        If Not checkAccess("", 0, "formadd") Then Return setResponseAccessDenied()
        Dim f As ASObject = parms("form")
        Dim formKey As Long

        'Validate CF
        Dim CFm As New CFManager
        If CFm.validate(f("CF")) Then
            d.RemoveParameters()
            d.AddParameter("@FormDefKey", f("FormDefKey"))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", DBValue(f("ProjectKey"), 0))
            d.AddParameter("@TaskKey", DBValue(f("TaskKey"), 0))
            d.AddParameter("@Author", userKey)
            d.AddParameter("@AssignedTo", DBValue(f("AssignedUserKey")))
            d.AddParameter("@Subject", DBValue(f("Subject")))
            d.AddParameter("@DueDate", DBValue(f("DueDate")))
            d.AddParameter("@Priority", DBValue(f("Priority")))
            d.AddParameter("@ContactCompanyKey", DBValue(f("ContactCompanyKey")))
            ' This output parameter receives the new form's key, which is read only after the
            ' insert succeeds.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("sptFormInsert")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then 'account is closed - non-admin attempt to save
                        appendError("-1", "row")
                        Return setResponse()
                    End If
                End If
            End If
            ' Any remaining failure, whether a database error or another negative return, is
            ' reported with the return value as the error text. The method returns before logging
            ' or saving the CF values.
            If d.ErrorCount > 0 OrElse d.ReturnValue < 0 Then
                appendError(d.ReturnValue.ToString(), "row")
                Return setResponse()
            End If

            formKey = d.GetParameterValue("@oIdentity")

            d.RemoveParameters()
            d.AddParameter("@FormKey", SqlDbType.Int, formKey)
            ' The form is read again to get the FormNumber assigned during the insert; a prefix of
            ' "TF" and a number of 7 give a log ID of "TF-7".
            Dim r As DataRow = d.ExecuteDataRow("sptFormGet")
            Dim formID As String = f("FormPrefix") + "-" + r("FormNumber").ToString
            Dim description As String = "A tracking form " + OverrideBlank(f("Subject"), "") + " was created."
            LogEvent(companyKey, userKey, "Tracking Form", formKey, "Created", 0, description, formID)
            ' The CF values are saved only after the insert, because saving needs the new formKey.
            CFm.save(f("CF"), "Forms", formKey, userKey)
            ' The notification count and API notification are sent only when a positive assignee
            ' key was supplied.
            If OverrideBlank(f("AssignedUserKey"), 0) > 0 Then
                notificationCountUpdate(companyKey, userKey, NotificationType.Forms, formKey, f("AssignedUserKey"))
                publishAPINotification(companyKey, userKey, NotificationType.Forms, formKey, f("AssignedUserKey"))
            End If
        Else
            For Each e As ASObject In CFm.errors
                appendError(e("message"), "row")
            Next
        End If

        response("formKey") = formKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves edits to a form, emails subscribers, the assignee and the author according to the
    ''' definition's flags, and then closes or reopens the form if the Completed flag changed.
    ''' </summary>
    Public Function updateEditForm(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        Dim f As ASObject = parms("form")
        Dim formDef As ASObject = parms("formDef")
        Dim formKey As Long = f("FormKey")

        ' Only the form key is checked here, with no list of rights.
        If Not checkAccess("tForm", formKey) Then Return setResponseAccessDenied()
        Dim bClose As Boolean = False
        Dim bOpen As Boolean = False
        Dim bNotifyClose As Boolean = False
        Dim bNotifyUpdate As Boolean = False
        Dim bNotifyReassigned As Boolean = False

        Dim assignedTo As Long = OverrideBlank(f("AssignedTo"), 0)
        Dim author As Long = OverrideBlank(f("Author"), 0)
        ' The three notification flags come from the formDef the client sent back, and each is set
        ' only by an exact value of 1.
        If formDef("NotifyAssignee") = 1 Then
            bNotifyReassigned = True
        End If
        If formDef("NotifyAuthorOnClose") = 1 Then
            bNotifyClose = True
        End If
        If formDef("NotifyAuthorOnUpdate") = 1 Then
            bNotifyUpdate = True
        End If

        Dim uRow As DataRow = Nothing
        Dim uRow0 As DataRow = Nothing

        ' User rows are fetched only for positive keys and otherwise stay Nothing. Every later
        ' read of these rows is guarded by the same key > 0 test.
        If author > 0 Then
            uRow = GetUserRow(author)
        End If
        If assignedTo > 0 Then
            uRow0 = GetUserRow(assignedTo)
        End If

        'check Form Closed state
        d.RemoveParameters()
        d.AddParameter("@FormKey", SqlDbType.Int, formKey)
        Dim form As ASObject = d.ExecuteASObject("sptFormGet")

        ' The stored state is read before the update runs. For example, Completed=1 with a null
        ' DateClosed sets bClose, and Completed=0 with a DateClosed set sets bOpen; matching
        ' states set neither.
        If OverrideBlank(f("Completed"), 0) = 1 Then
            'we are closing
            If IsDBNull(form("DateClosed")) Then
                bClose = True
            End If
        Else
            'we are opening
            If Not IsDBNull(form("DateClosed")) Then
                bOpen = True
            End If
        End If

        'Validate CF
        Dim CFm As New CFManager
        If CFm.validate(f("CF")) Then
            d.RemoveParameters()
            d.AddParameter("@FormKey", SqlDbType.Int, DBValue(formKey))
            d.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(f("ProjectKey"), 0))
            d.AddParameter("@TaskKey", SqlDbType.Int, DBValue(f("TaskKey")))
            d.AddParameter("@AssignedTo", SqlDbType.Int, DBValue(f("AssignedTo"), 0))
            d.AddParameter("@ContactCompanyKey", SqlDbType.Int, DBValue(f("ContactCompanyKey"), 0))
            ' The subject is passed as VarChar 150.
            d.AddParameter("@Subject", SqlDbType.VarChar, 150, DBValue(f("Subject")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, DBValue(f("DueDate")))
            d.AddParameter("@Priority", SqlDbType.SmallInt, DBValue(f("Priority")))

            d.ExecNonQuery("sptFormUpdate")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    ' A return of -1 stops the method before logging, the CF save, the emails and
                    ' any close or reopen.
                    If d.ReturnValue = -1 Then 'account is closed - non-admin attempt to save
                        appendError("-1", "row")
                        Return setResponse()
                    End If
                End If
            End If

            Dim description As String = "A tracking form " + OverrideBlank(f("Subject"), "") + " was updated."
            LogEvent(companyKey, userKey, "Tracking Form", formKey, "Updated", 0, description, f("FormID"))
            CFm.save(f("CF"), "Forms", formKey, userKey)
            If OverrideBlank(f("AssignedTo"), 0) > 0 Then
                notificationCountUpdate(companyKey, userKey, NotificationType.Forms, formKey, f("AssignedTo"))
                publishAPINotification(companyKey, userKey, NotificationType.Forms, formKey, f("AssignedTo"))
            End If

            'now notifiers and author
            Dim subscriptions As DataView
            Dim assignedName As String = ""
            d.RemoveParameters()
            d.AddParameter("@FormKey", SqlDbType.Int, formKey)
            ' Subscribers are read after the update, so the recipient list reflects the current
            ' subscriptions.
            subscriptions = d.ExecuteDataView("sptFormGetSubscriptions")

            Dim e As New EmailV2(companyKey, userKey)
            With e
                ' Populated is checked right after the subscriptions query, so it decides which
                ' branch builds the recipient list.
                If d.Populated Then
                    'track who gets emailed.  Start with notification list
                    Dim assigned As Boolean = False
                    Dim creator As Boolean = False

                    ' Each subscriber with a valid email is added. The loop also records whether
                    ' the assignee or the author is already a subscriber, so they are not added
                    ' twice below.
                    For Each row In subscriptions
                        If ValidateEMail(OverrideNull(row("Email")), "") Then
                            .addTo(row("Email"))
                        End If
                        If assignedTo > 0 Then
                            If OverrideBlank(row("UserKey"), 0) = assignedTo Then
                                assigned = True
                            End If
                        End If
                        If author > 0 Then
                            If OverrideBlank(row("UserKey"), 0) = author Then
                                creator = True
                            End If
                        End If
                    Next

                    If assignedTo > 0 And bNotifyReassigned And Not assigned Then
                        If ValidateEMail(OverrideNull(uRow0("Email")), "") Then
                            .addTo(uRow0("Email"))
                        End If
                    End If

                    ' The author is not added to the update email when the form is being closed;
                    ' author notice on closing goes through CloseForm and its own flag.
                    If author > 0 And bNotifyUpdate And Not creator And Not bClose Then
                        If ValidateEMail(OverrideNull(uRow("Email")), "") Then
                            .addTo(uRow("Email"))
                        End If
                    End If
                Else

                    ' With no subscribers, the same assignee and author rules apply without any
                    ' duplicate check.
                    If assignedTo > 0 And bNotifyReassigned Then
                        If ValidateEMail(OverrideNull(uRow0("Email")), "") Then
                            .addTo(uRow0("Email"))
                        End If
                    End If

                    If author > 0 And bNotifyUpdate And Not bClose Then
                        If ValidateEMail(OverrideNull(uRow("Email")), "") Then
                            .addTo(uRow("Email"))
                        End If
                    End If
                End If

                Dim eParms As New ASObject
                ' Within this file, mode 2 is used for updates, mode 1 for closing and mode 3 for
                ' reopening.
                eParms("mode") = 2
                Dim count As Integer = e.processEmailPage(EmailV2.EmailType.Form, formKey, eParms)
                ' Mail is sent only when processEmailPage returns a positive count. The subject
                ' puts FormID between the two localized pieces.
                If count > 0 Then
                    .subject = .localizeSubject("|36886|The tracking form |") & f("FormID") & .localizeSubject("|36887| was updated|")
                    .from = userEmail
                    .sendMail()
                End If
            End With
        Else
            For Each e As ASObject In CFm.errors
                appendError(e("message"), "row")
            Next
            ' When CF validation fails, close and reopen are cancelled so the form's state does
            ' not change while its fields stay unsaved.
            bClose = False
            bOpen = False
        End If

        ' The close or reopen runs after the update and its email, so the update notice is sent
        ' before the close or reopen notice.
        If bClose Then
            CloseForm(formKey, bNotifyClose, OverrideBlank(f("FormID"), ""))
        End If
        If bOpen Then
            ' A reopen notifies the author according to the update flag, not the close flag.
            OpenForm(formKey, bNotifyUpdate, OverrideBlank(f("FormID"), ""))
        End If
        response("formKey") = formKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Replaces the whole subscriber list: all existing subscriptions are deleted, then each user
    ''' sent is inserted. An empty array leaves the form with no subscribers.
    ''' </summary>
    Public Function updateFormNotifications(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim formKey = OverrideBlank(parms("formKey"), 0)
        If Not checkAccess("tForm", formKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@FormKey", formKey)
        d.ExecNonQuery(CommandType.StoredProcedure, "sptFormDeleteSubscriptions")

        Dim notifyUsers As Array = parms("notifyUsers")
        If notifyUsers.Length > 0 Then
            For x As Long = 0 To notifyUsers.Length - 1
                Dim notify As ASObject = notifyUsers(x)

                d.RemoveParameters()
                d.AddParameter("@FormKey", formKey)
                ' A blank UserKey is inserted as 0.
                d.AddParameter("@UserKey", OverrideBlank(notify("UserKey"), 0))
                d.ExecNonQuery(CommandType.StoredProcedure, "sptFormInsertSubscriptions")
            Next
        End If

        response("formKey") = formKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes one user's subscription and returns the procedure's return value to the client as
    ''' formReturn, along with the keys it received.
    ''' </summary>
    Public Function removeFormNotifications(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim formKey = parms("formKey")
        Dim oldUserKey = parms("currentUserKey")

        If Not checkAccess("tForm", formKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@FormKey", formKey)
        d.AddParameter("@UserKey", oldUserKey)
        d.ExecNonQuery("sptFormSubscription")

        response("formReturn") = d.ReturnValue
        response("formKey") = formKey
        response("oldUserKey") = oldUserKey

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a form; formID and subject come from the client and are used only in the log entry.
    ''' </summary>
    Public Function deleteEditForm(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim formKey As Long = OverrideBlank(parms("formKey"), 0)
        Dim formID As String = OverrideBlank(parms("formID"), "")
        Dim subject As String = OverrideBlank(parms("subject"), "")
        If Not checkAccess("tForm", formKey) Then Return setResponseAccessDenied()
        'delete form record

        d.RemoveParameters()
        d.AddParameter("@FormKey", SqlDbType.Int, formKey)
        d.ExecNonQuery("sptFormDelete")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                ' A return of -1 is recorded through ErrorAdd. Other negative values add no error
                ' here but still skip the log below.
                If d.ReturnValue = -1 Then _
                    ErrorAdd("-1")
            End If
        End If
        ' The deletion is logged only when there were no errors and the return value was not
        ' negative.
        If d.ErrorCount = 0 AndAlso d.ReturnValue >= 0 Then
            Dim description As String = "A tracking form " + subject + " was deleted."
            LogEvent(companyKey, userKey, "Tracking Form", formKey, "Deleted", 0, description, formID)
        End If
        response("formKey") = formKey

        Return setResponse()
    End Function

#End Region

#Region "Form-Level helper methods"
    ''' <summary>
    ''' Marks the form closed, reads it again so the log uses the stored subject, and, when
    ''' notifyAuthor is set, emails the stored author.
    ''' </summary>
    Private Sub CloseForm(ByVal formKey As Long, ByVal notifyAuthor As Boolean, ByVal formID As String)
        d.RemoveParameters()
        d.AddParameter("@FormKey", formKey)
        d.ExecNonQuery("sptFormCloseForm")

        d.RemoveParameters()
        d.AddParameter("@FormKey", SqlDbType.Int, formKey)
        Dim form As ASObject = d.ExecuteASObject("sptFormGet")

        Dim description As String = "A tracking form " + OverrideBlank(form("Subject"), "") + " was Closed."
        LogEvent(companyKey, userKey, "Tracking Form", formKey, "Closed", 0, description, formID)

        Dim eParms As New ASObject
        If notifyAuthor Then
            Dim uRow As DataRow
            ' The author comes from the database row, not from the client's form data.
            uRow = GetUserRow(form("Author"))
            Dim e As New EmailV2(companyKey, userKey)
            With e
                ' processEmailPage and sending are reached only when the author's email passes
                ' validation.
                If ValidateEMail(OverrideNull(uRow("Email")), "") Then
                    .addTo(uRow("Email"))

                    eParms("mode") = 1
                    Dim count As Integer = e.processEmailPage(EmailV2.EmailType.Form, formKey, eParms)
                    If count > 0 Then
                        .subject = .localizeSubject("|36886|The tracking form |") + formID + .localizeSubject("|36888| was Closed|")
                        .from = userEmail
                        .sendMail()
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CloseForm for reopening a form, using mode 3 and the reopened subject text.
    ''' </summary>
    Private Sub OpenForm(ByVal formKey As Long, ByVal notifyAuthor As Boolean, ByVal formID As String)
        d.RemoveParameters()
        d.AddParameter("@FormKey", formKey)
        d.ExecNonQuery("sptFormReopen")

        d.RemoveParameters()
        d.AddParameter("@FormKey", SqlDbType.Int, formKey)
        Dim form As ASObject = d.ExecuteASObject("sptFormGet")

        Dim description As String = "A tracking form " + OverrideBlank(form("Subject"), "") + " was reopened."
        LogEvent(companyKey, userKey, "Tracking Form", formKey, "Reopened", 0, description, formID)

        Dim eParms As New ASObject
        If notifyAuthor Then
            Dim uRow As DataRow
            ' As in CloseForm, the author is taken from the stored row.
            uRow = GetUserRow(form("Author"))
            Dim e As New EmailV2(companyKey, userKey)
            With e
                If ValidateEMail(OverrideNull(uRow("Email")), "") Then
                    .addTo(uRow("Email"))

                    eParms("mode") = 3
                    Dim count As Integer = e.processEmailPage(EmailV2.EmailType.Form, formKey, eParms)
                    ' The reopen mail is sent only when processEmailPage reports a positive count.
                    If count > 0 Then
                        .subject = .localizeSubject("|36886|The tracking form |") + formID + .localizeSubject("|36889| was reopened|")
                        .from = userEmail
                        .sendMail()
                    End If
                End If
            End With
        End If
    End Sub


#End Region

End Class
End Namespace
