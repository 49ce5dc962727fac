' Creates and resolves stored, optionally expiring links, and emails users when a project's status
' or billing status changes. insertUrl and insertUrlForApiReports both store a row through
' sptUrlInsert and turn the positive return value into an encrypted key; getUrl later maps a key
' back to its destination or to the LinkExpired page. getCompanyEmailExpirationDaysDefault
' produces UTC expiry dates, which match the UTC comparison in getUrl. notifyProjectStatusUsers
' logs the change, builds one subject header, mails the recipients of the matching status
' notification and then the UPDATEPROJECTSETTING recipients; addChangeValue appends one change
' entry to a list. Every database call first runs RemoveParameters and then adds its own
' parameters.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports EWSoftware.PDI
Imports Google.GData
Imports System.Math
Imports Microsoft.VisualBasic

Imports log4net
Imports com.TheSilentGroup.Fluorine
Imports Newtonsoft

Partial Public Class Functions
    Public Function insertUrl(companyKey As Long, userKey As Long, destinationUrl As String, Optional dateExpires As DateTime = Nothing) As String
        Dim pref As DataRow = GetPreferenceRow(companyKey)
        If Not pref Is Nothing Then
            Dim ssoPrefix As String = u.OverrideNull(pref("SSOURLPrefix"))
            Dim nonSsoPrefix As String = u.OverrideBlank(u.GetAppSetting("NonSSOPrefix"))
            ' Both prefixes must be non-blank, so a missing setting leaves the URL unchanged
            ' rather than rewriting "//" alone.
            If ssoPrefix.Length > 0 And nonSsoPrefix.Length > 0 Then
                destinationUrl = destinationUrl.Replace("//" & nonSsoPrefix, "//" & ssoPrefix)
            End If
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@DestinationUrl", SqlDbType.VarChar, 8000, destinationUrl)
        ' A DateTime compared with Nothing is compared with DateTime.MinValue, so omitting the
        ' argument, or passing MinValue, leaves @DateExpires out of the call.
        If dateExpires <> Nothing Then d.AddParameter("@DateExpires", SqlDbType.DateTime, 16, u.DBDateValue(dateExpires))
        d.ExecuteDataTable("sptUrlInsert")
        ' Only a positive return value is treated as the new link key; zero or negative yields an
        ' empty string.
        If d.ReturnValue > 0 Then
            Dim returnValue As Integer = d.ReturnValue
            Return u.AppUrl() & "/launch.aspx?link=" & u.Encrypt(returnValue)
        Else 'Errors
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses the same procedure as insertUrl but with an empty destination plus report parameters
    ''' and the user's API token. It does no prefix rewriting and returns only the encrypted key,
    ''' using three extra True flags and no launch.aspx prefix, or String.Empty on failure.
    ''' </summary>
    Public Function insertUrlForApiReports(companyKey As Long, userKey As Long, rptParms As String, userAPIToken As String, Optional dateExpires As DateTime = Nothing) As String
        Dim returnUrl As String = String.Empty
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@DestinationUrl", SqlDbType.VarChar, 8000, String.Empty)
        d.AddParameter("@ReportParms", rptParms)
        d.AddParameter("@ReportUserToken", userAPIToken)
        If dateExpires <> Nothing Then d.AddParameter("@DateExpires", SqlDbType.DateTime, 16, u.DBDateValue(dateExpires))
        d.ExecuteDataTable("sptUrlInsert")
        If d.ReturnValue > 0 Then
            Dim returnValue As Integer = d.ReturnValue
            returnUrl = u.Encrypt(returnValue, True, True, True)
        End If
        Return returnUrl
    End Function
    ''' <summary>
    ''' Returns the stored DestinationURL for the key. A row with a null DateExpires never expires,
    ''' while a missing row or a past expiry returns the LinkExpired page under AppUrl.
    ''' </summary>
    Public Function getUrl(linkKey As String) As String
        d.RemoveParameters()
        d.AddParameter("@UrlKey", linkKey)
        Dim row As DataRow = d.ExecuteDataRow("sptUrlGet")
        If Not row Is Nothing Then
            If Not IsDBNull(row("DateExpires")) Then
                Dim dateExpires As Date = row("DateExpires")
                ' The comparison is strict and against UTC now, so a link whose expiry equals the
                ' current UTC instant already counts as expired.
                If dateExpires > Now.ToUniversalTime Then
                    Return row("DestinationURL")
                Else
                    Return u.AppUrl() & "/errorpages/LinkExpired.html"
                End If
            Else
                Return row("DestinationURL")
            End If
        Else
            Return u.AppUrl() & "/errorpages/LinkExpired.html"
        End If
    End Function
    ''' <summary>
    ''' Returns UTC now plus the company's EmailLinkExpirationDays when that value is positive.
    ''' ISNULL turns a null setting into 0, so null, zero, negative or no preference row all fall
    ''' back to 365 days. For example, 30 days gives UTC now + 30 days.
    ''' </summary>
    Public Function getCompanyEmailExpirationDaysDefault(companyKey As Long) As Date
        Dim qry As String = "Select ISNULL(p.EmailLinkExpirationDays, 0) As EmailLinkExpirationDays From tPreference p (NOLOCK) "
        qry &= "Where p.CompanyKey = " & companyKey
        d.RemoveParameters()
        Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, qry)
        ' AndAlso keeps a missing row from being indexed.
        If Not row Is Nothing AndAlso row("EmailLinkExpirationDays") > 0 Then
            Return Date.Now.ToUniversalTime().AddDays(row("EmailLinkExpirationDays"))
        Else
            Dim nextYear As Date = Date.Now.ToUniversalTime()
            nextYear = nextYear.AddDays(365)
            Return CDate(nextYear.ToString.ToString)
        End If
    End Function
    ''' <summary>
    ''' Exits at once when projectKey is 0 or the status key did not change. Otherwise it reads the
    ''' status names and project fields, then handles billing status or project status depending on
    ''' billingStatusUpdated. The UPDATEPROJECTSETTING notification at the end runs in both cases.
    ''' </summary>
    Public Sub notifyProjectStatusUsers(projectKey As Long, oldStatusKey As Long, newStatusKey As Long, companyKey As Long, userKey As Long, userEmail As String, Optional billingStatusUpdated As Boolean = False)
        If projectKey = 0 Or oldStatusKey = newStatusKey Then Exit Sub
        ' These locals shadow the class-level u and d, so all parameter handling in this method
        ' goes through fresh instances rather than the ones insertUrl and getUrl share.
        Dim u As New Utilities
        Dim d As New DAL
        Dim fn As New Functions
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@OldStatusKey", oldStatusKey)
        d.AddParameter("@NewStatusKey", newStatusKey)
        d.AddParameter("@BillingStatusUpdated", u.DBBoolValue(billingStatusUpdated))
        Dim oProject As ASObject = d.ExecuteASObject("sptProjectGetStatusChangeValues")
        ' With no status-change values, nothing is logged, added or mailed.
        If oProject Is Nothing Then
            Exit Sub
        End If
        Dim OldStatus As String = u.OverrideBlank(oProject("OldStatus"))
        Dim NewStatus As String = u.OverrideBlank(oProject("NewStatus"))
        Dim dv As DataView
        Dim subj As String = ""
        Dim Header As String = ""
        Dim BodyMessage As String = ""
        Dim arrChanges As New ArrayList

        Dim mail As New EmailV2(companyKey, userKey)

        If billingStatusUpdated Then
            ' Three cases depend on the keys. If old and new keys are both positive, the status
            ' changed. If the old key is positive and the new key is 0, the status was removed. If
            ' the old key is 0, the status was set. Each case applies only when the status names
            ' differ, so differing keys with equal names log nothing and leave Header empty.
            If OldStatus <> NewStatus And oldStatusKey > 0 Then
                If newStatusKey > 0 Then
                    Dim LogDescription1 As String = "Billing Status changed from '" & OldStatus & "' to '" & NewStatus & "'"
                    'record event
                    fn.LogEvent(companyKey, userKey, "Project", projectKey, "Billing Status Changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                    Call Me.addChangeValue(arrChanges, "Project Billing Status Changed", fn.GetUserName(userKey), LogDescription1)
                    ' The header is "ProjectNumber - ProjectName", or only ProjectNumber when the
                    ' name is blank, followed by the localized text and the new status. For
                    ' example, number "P100" and name "Roof" give "P100 - Roof" + text +
                    ' NewStatus.
                    Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|40610| Billing Status was changed to |", EmailV2.EmailType.ProjectStatus) & NewStatus
                Else
                    Dim LogDescription1 As String = "Billing Status '" & OldStatus & "' was removed"
                    'record event
                    fn.LogEvent(companyKey, userKey, "Project", projectKey, "Billing Status Changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                    Call Me.addChangeValue(arrChanges, "Project Billing Status Changed", fn.GetUserName(userKey), LogDescription1)
                    Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|41265| Billing Status |", EmailV2.EmailType.ProjectStatus) & "'" & OldStatus & "'" & mail.localizeSubject("|41266| was removed|", EmailV2.EmailType.ProjectStatus)
                End If
            End If

            ' This can follow the removal case above only when oldStatusKey is 0, so at most one
            ' of the three cases sets Header.
            If OldStatus <> NewStatus And oldStatusKey = 0 Then
                Dim LogDescription1 As String = "Billing Status was updated to '" & NewStatus & "'"
                'record event
                fn.LogEvent(companyKey, userKey, "Project", projectKey, "Billing Status changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                Call Me.addChangeValue(arrChanges, "Project Billing Status Changed", fn.GetUserName(userKey), LogDescription1)
                Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|40610| Billing Status was changed to |", EmailV2.EmailType.ProjectStatus) & NewStatus
            End If

            d.RemoveParameters()
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATEBILLINGSTATUS")
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@EntityKey", SqlDbType.Int, oProject("ProjectKey"))
            ' Recipients come from the UPDATEBILLINGSTATUS list for this company, keyed by the
            ' ProjectKey returned with the status values.
            dv = d.ExecuteDataView("sptNotificationIDCompanyList")
            If d.Populated() Then
                Dim hash As New ASObject


                ' mail is cleared at the start of each row, and processEmailPage and sendMail run
                ' inside the loop. Each row therefore produces its own message, and the same hash
                ' object is refilled every time.
                For Each drv As DataRowView In dv
                    With mail
                        .clearAll()
                        If u.ValidateEMail(u.OverrideNull(drv("Email")), "") Then
                            ' Value picks the rule for the row. 1 adds the address only when the
                            ' user is assigned to the project. 2 adds it when the user is the
                            ' account, project or billing manager. 3 adds it when the row's
                            ' positive OfficeKey matches the project's office. 4 always adds it.
                            ' Any other value adds nothing.
                            Select Case u.OverrideNull(drv("Value"), 0)
                                Case 1  'Assigned
                                    If u.OverrideNull(drv("AssignedToProject"), 0) = 1 Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 2  'Project User
                                    If u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("AccountManager"), 0, "") Or u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("ProjectManager"), 0, "") Or u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("BillingManagerKey"), 0, "") Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 3  'Office
                                    If u.OverrideNull(drv("OfficeKey"), 0) = u.OverrideBlank(oProject("OfficeKey"), 0, "") And u.OverrideNull(drv("OfficeKey"), 0) > 0 Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 4  'All Users
                                    .addTo(u.OverrideNull(drv("Email")),)
                                Case Else
                            End Select
                        End If

                        hash("oldStatusKey") = oldStatusKey
                        hash("newStatusKey") = newStatusKey
                        hash("billingStatusUpdated") = True

                        ' Subject and sender are set only when processEmailPage returns a positive
                        ' result; otherwise no mail is sent for this row.
                        If .processEmailPage(EmailV2.EmailType.ProjectStatus, projectKey, hash) > 0 Then

                            mail.subject = Header
                            mail.from = userEmail
                            .sendMail("", "", 0, "", 0, True, True)

                        End If
                    End With
                Next
            End If
        Else
            ' Mirrors the billing branch with project status wording, the UPDATESTATUS
            ' notification list and billingStatusUpdated = False in the page values.
            If OldStatus <> NewStatus And oldStatusKey > 0 Then
                If OldStatus <> NewStatus And oldStatusKey > 0 Then
                    If newStatusKey > 0 Then
                        Dim LogDescription1 As String = "Project Status changed from '" & OldStatus & "' to '" & NewStatus & "'"
                        'record event
                        fn.LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                        Call Me.addChangeValue(arrChanges, "Project Status Changed", fn.GetUserName(userKey), LogDescription1)
                        Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|40612| Project Status was changed to |", EmailV2.EmailType.ProjectStatus) & NewStatus
                    Else
                        Dim LogDescription1 As String = "Project Status '" & OldStatus & "' was removed"
                        'record event
                        fn.LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                        Call Me.addChangeValue(arrChanges, "Project Status Changed", fn.GetUserName(userKey), LogDescription1)
                        Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|41267| Project Status |", EmailV2.EmailType.ProjectStatus) & "'" & OldStatus & "'" & mail.localizeSubject("|41266| was removed|", EmailV2.EmailType.ProjectStatus)
                    End If
                End If
            End If
            If OldStatus <> NewStatus And oldStatusKey = 0 Then
                Dim LogDescription1 As String = "Project Status was updated to '" & NewStatus & "'"
                'record event
                fn.LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Changed", projectKey, LogDescription1, u.OverrideBlank(oProject("ProjectNumber")))
                Call Me.addChangeValue(arrChanges, "Project Status Changed", fn.GetUserName(userKey), LogDescription1)
                Header = IIf(u.OverrideBlank(oProject("ProjectName")).Length > 0, u.OverrideBlank(oProject("ProjectNumber")) & " - " & u.OverrideBlank(oProject("ProjectName")), u.OverrideBlank(oProject("ProjectNumber"))) & mail.localizeSubject("|40612| Project Status was changed to |", EmailV2.EmailType.ProjectStatus) & NewStatus
            End If
            d.RemoveParameters()
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATESTATUS")
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@EntityKey", SqlDbType.Int, oProject("ProjectKey"))
            dv = d.ExecuteDataView("sptNotificationIDCompanyList")
            If d.Populated() Then
                Dim hash1 As New ASObject
                With mail

                    ' Unlike the billing loop, mail is not cleared for each row here. Every
                    ' matching address goes onto one message, which is processed and sent once
                    ' after the loop.
                    For Each drv As DataRowView In dv
                        If u.ValidateEMail(u.OverrideNull(drv("Email")), "") Then
                            Select Case u.OverrideNull(drv("Value"), 0)
                                Case 1  'Assigned
                                    If u.OverrideNull(drv("AssignedToProject"), 0) = 1 Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 2  'Project User
                                    If u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("AccountManager"), 0, "") Or u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("ProjectManager"), 0, "") Or u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("BillingManagerKey"), 0, "") Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 3  'Office
                                    If u.OverrideNull(drv("OfficeKey"), 0) = u.OverrideBlank(oProject("OfficeKey"), 0, "") And u.OverrideNull(drv("OfficeKey"), 0) > 0 Then .addTo(u.OverrideNull(drv("Email")),)
                                Case 4  'All Users
                                    .addTo(u.OverrideNull(drv("Email")),)
                                Case Else
                            End Select
                        End If
                    Next

                    ' Skips processing and sending when no row produced a valid, matching address.
                    If .recipients.Count > 0 Then
                        hash1("oldStatusKey") = oldStatusKey
                        hash1("newStatusKey") = newStatusKey
                        hash1("billingStatusUpdated") = False
                        If .processEmailPage(EmailV2.EmailType.ProjectStatus, projectKey, hash1) > 0 Then

                            mail.subject = Header
                            mail.from = userEmail
                            .sendMail("", "", 0, "", 0, True, True)

                        End If
                    End If
                End With
            End If
        End If
        'Notify anyone that is able to
        d.RemoveParameters()
        ' Runs for both billing and project status changes and uses projectKey directly as the
        ' entity key. The subject is the Header built above, which is empty when no case set it.
        d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATEPROJECTSETTING")
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
        dv = d.ExecuteDataView("sptNotificationIDCompanyList")
        If d.Populated() Then
            Dim hash2 As New ASObject
            For Each drv As DataRowView In dv
                With mail
                    .clearAll()
                    If u.ValidateEMail(u.OverrideNull(drv("Email")), "") Then
                        ' Value has its own meaning in this list: 1 adds every valid address, 2
                        ' only the project manager, 3 only the account manager.
                        Select Case u.OverrideNull(drv("Value"), 0)
                            Case 1  'All
                                .addTo(u.OverrideNull(drv("Email")),)
                            Case 2  'Project Manager
                                If u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("ProjectManager"), 0, "") Then .addTo(u.OverrideNull(drv("Email")),)
                            Case 3  'Account Manager
                                If u.OverrideNull(drv("UserKey"), 0) = u.OverrideBlank(oProject("AccountManager"), 0, "") Then .addTo(u.OverrideNull(drv("Email")),)
                            Case Else
                        End Select
                    End If

                    hash2("oldStatusKey") = oldStatusKey
                    hash2("newStatusKey") = newStatusKey
                    ' Passes the caller's flag through, whereas the two earlier notifications fix
                    ' it to True or False.
                    hash2("billingStatusUpdated") = billingStatusUpdated


                    If .processEmailPage(EmailV2.EmailType.ProjectStatus, projectKey, hash2) > 0 Then

                        mail.subject = Header
                        mail.from = userEmail
                        .sendMail("", "", 0, "", 0, True, True)

                    End If
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Wraps the three values in an ASObject under the keys columnName, modifiedBy and message and
    ''' appends it to arr, which must already exist; repeated calls keep the order of the changes.
    ''' </summary>
    Public Sub addChangeValue(arr As ArrayList, columnName As String, modifiedBy As String, message As String)
        Dim hash As New ASObject
        hash("columnName") = columnName
        hash("modifiedBy") = modifiedBy
        hash("message") = message
        arr.Add(hash)
    End Sub

End Class
