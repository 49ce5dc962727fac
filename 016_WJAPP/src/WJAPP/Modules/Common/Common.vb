' Serves remote requests for shared screens: print and add-people setup, duplicate merging, app
' pairing, and handing a task assignment from one user to another. Every public handler starts
' with initRequest and returns the bare response if it fails; otherwise it fills the shared data
' object and ends with setResponse. The handlers share the data-access object d, and each call on
' it is preceded by RemoveParameters and its own AddParameter lines, so parameter setup must sit
' directly before the call it feeds. App pairing stores a short-lived token and turns it into a
' claim link, QR image and local expiry time. Hand-off loads one assignment with its weekly hour
' buckets, and saves edited assignments back.
Imports System.Collections.Generic
Imports System.Web
Imports WJAPP
Imports WJAPP.Modules.Common.Common
Imports WJAPP.Modules.Projects
Imports WJAPP.Utils
Imports WJAPP.DataAccess
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports QRCoder
Imports nsoftware.InEBank
Imports nsoftware.IPWorksSSL

Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Lifetime of a pairing token: generateAppPairingToken sets its expiry to the current UTC
        ''' time plus this many minutes.
        ''' </summary>
        Private Const APP_PAIRING_EXPIRATION_MINUTES As Integer = 10
        Private Const CURRENT_VERSION = "beta1"
        Private versionString As String
        Dim publicSiteUrl As String = ""


#Region " Init Methods "

        ''' <summary>
        ''' Reads the stored pairing settings for the current user and company;
        ''' canGenerateAppPairingToken decides from this row whether pairing is allowed.
        ''' </summary>
        Private Function getAppPairingRow() As DataRow
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            Return d.ExecuteDataRow("sptUserPreferenceAppPairingGet")
        End Function

        ''' <summary>
        ''' Pairing needs both API tokens to exist first: a missing row, or a blank PublicUserToken
        ''' or APIAccessToken, gives False.
        ''' </summary>
        Private Function canGenerateAppPairingToken(ByVal pairingRow As DataRow) As Boolean
            Return pairingRow IsNot Nothing AndAlso u.OverrideBlank(pairingRow("PublicUserToken")).Length > 0 AndAlso u.OverrideBlank(pairingRow("APIAccessToken")).Length > 0
        End Function

        ''' <summary>
        ''' Adds the claim URL, QR image and local expiry to target, or adds nothing at all. An
        ''' empty token returns at once; token must not be Nothing, because its Length is read
        ''' first.
        ''' </summary>
        Private Sub addAppPairingData(ByVal target As ASObject, ByVal token As String)
            If token.Length = 0 Then
                Exit Sub
            End If

            Dim claims As GALTEVIO.Framework.AuthTicket.Claims = Nothing
            ' A token that no longer parses as a pairing ticket is erased from the stored
            ' preferences, so an unusable token is never shown again, and target is left without
            ' pairing fields.
            If Not u.parseAuthTicket(token, claims, False, "pairing") Then
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@AppPairingToken", DBNull.Value)
                d.ExecNonQuery("sptUserPreferenceAppPairingTokenUpdate")
                Exit Sub
            End If

            ' Marks the claim's expiry as UTC without shifting its clock value, matching the UTC
            ' time it was generated from, so the conversion below treats it correctly.
            Dim expiresUtc As DateTime = DateTime.SpecifyKind(claims.ExpiresUtc, DateTimeKind.Utc)
            Dim baseUrl = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority)
            Dim appPath = HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c)
            If appPath <> "/" Then
                baseUrl &= appPath
            End If
            ' The token is URL-encoded because it is placed in a query string.
            Dim claimUrl = baseUrl & "/api/beta1/pairing/claim?token=" & HttpUtility.UrlEncode(token)
            ' Renders the claim URL as a PNG QR code at error-correction level Q, 8 pixels per
            ' module, with a quiet zone.
            Dim qrCodeBytes = PngByteQRCodeHelper.GetQRCode(claimUrl, QRCoder.QRCodeGenerator.ECCLevel.Q, 8, True)
            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)
            ' The expiry is shown in the current user's own time zone, taken from their Rights.
            Dim expiresAt = u.ToLocalTime(expiresUtc, rights.TimeZoneIndex)

            target("AppPairingClaimUrl") = claimUrl
            ' Embedded as a data URI so the client can display the image without a second request.
            target("AppPairingQRCodeImage") = "data:image/png;base64," & Convert.ToBase64String(qrCodeBytes)
            target("AppPairingExpiresAt") = expiresAt
        End Sub

        Public Function initPrint(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Return setResponse()
        End Function

        Public Function generateAppPairingToken(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim pairingRow As DataRow = getAppPairingRow()
            ' Refuses early with a user-facing error, so no token is stored when either API token
            ' is missing.
            If Not canGenerateAppPairingToken(pairingRow) Then
                appendError("The company API token and user API token must be generated before creating a pairing link.")
                Return setResponse()
            End If

            Dim expirationUtc As DateTime = DateTime.UtcNow.AddMinutes(APP_PAIRING_EXPIRATION_MINUTES)
            ' The token carries the user, company, expiry and the "pairing" purpose;
            ' addAppPairingData later checks it against that same purpose.
            Dim appPairingToken As String = u.getEncryptedAuthToken(userKey, companyKey, expirationUtc.ToString(), "", "pairing")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@AppPairingToken", appPairingToken)
            ' Saving replaces any earlier pairing token for this user and company, so only the
            ' newest link stays on record.
            d.ExecNonQuery("sptUserPreferenceAppPairingTokenUpdate")

            Dim pairingResponse As New ASObject
            ' Builds the pairing fields in a scratch object, then copies them to data under the
            ' client's shorter key names.
            addAppPairingData(pairingResponse, appPairingToken)

            data.Add("claimUrl", pairingResponse("AppPairingClaimUrl"))
            data.Add("qrCodeImage", pairingResponse("AppPairingQRCodeImage"))
            data.Add("expiresAt", pairingResponse("AppPairingExpiresAt"))

            Return setResponse()
        End Function

        Public Function initAddPeople(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim rights As New Rights(userKey, True)
            Dim record As DataRow
            Dim options As ASObject = parms("options")
            Dim listDataViews As String = "adminUserSettings"
            Dim lists As String = "UseGLCompany,ShowProjectManager,RestrictToGLCompany"
            Dim listFields As String = ""
            Dim isClient As Boolean = false
            ' Loads the screen's setup lists and the team, office and department tables before the
            ' specific lookups below.
            packageSetup(data,listFields,listDataViews, lists, "myAddPeople", "tTeam,tOffice,tDepartment")
            ' Client-login users are flagged so the client can tell them apart; the flag is
            ' returned as currentUserClient.
            If rights.ClientLogin Then
                isClient = True
            End If
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", 1)
            ' Only active teams of the company are returned.
            addTable(d.ExecuteDataTable("sptTeamGetList"), "teams", "")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim ds As DataSet = d.ExecuteDataset("sptOwnerCompanyGet")
            ' Only the first table of the owner-company result set is sent back.
            addTable(ds.Tables(0), "companyData", "")

            ' A blank or missing GLCompanyKey option becomes 0 and skips the lookup; the ID and
            ' name are added only when a row was found.
            If u.OverrideBlank(options("GLCompanyKey"),0,"")>0 Then
                record = f.GetGLCompanyRow(u.OverrideBlank(options("GLCompanyKey"),0,""))
                If d.Populated Then
                    data.Add("GLCompanyID", u.OverrideNull(record("GLCompanyID"), ""))
                    data.Add("GLCompanyName", u.OverrideNull(record("GLCompanyName"), ""))
                End If
            End If

            ' The office lookup follows the same rule: a key above 0 triggers it, and the fields
            ' are added only if the office row exists.
            If u.OverrideBlank(options("OfficeKey"),0,"")>0 Then
                d.RemoveParameters()
                d.AddParameter("@OfficeKey", u.OverrideBlank(options("OfficeKey"),0,""))

                record = d.ExecuteDataRow(CommandType.StoredProcedure, "sptOfficeGet")
                If d.Populated Then
                    data.Add("OfficeID", u.OverrideNull(record("OfficeID"), ""))
                    data.Add("OfficeName", u.OverrideNull(record("OfficeName"), ""))
                End If
            End If

            data("currentUserClient")=isClient

            Return setResponse()
        End Function

        Public Function initDuplicates(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' List names sent to packageSetup for the merge screen; the lists, fields and settings
            ' are set up only on the client's first load.
            Dim lists As String = "s" & ",mergeCompanies,mergeContacts,mergeLeads"
            Dim listFields As String = "UseCompanyFolders,UseContactFolders, UseLeadFolders"
            Dim properties As String = "mergeType" & ",mergeDirection"
            Dim kv As String = "duplicateHeaders"
            Dim asQuery As String = ""

            ' Setup lists are sent only until the client reports it has loaded them, which keeps
            ' later calls smaller.
            If Not loaded("loaded") Then
                packageSetup(data,properties,lists,listFields,kv,asQuery)
            End If

            Dim appSession As New AppSession()
            Dim groups As ASObject = appSession.getSettings(userKey, "duplicateHeaders")

            Return setResponse()
        End Function

        Public Function initHandOff(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' Blank parameters fall back to 0 or False, so a missing projectKey is checked for
            ' access as project 0.
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim loadBlockoutdays As Boolean = u.OverrideBlank(parms("loadBlockoutdays"), False, "")
            Dim selectedUserKey As Long = u.OverrideBlank(parms("selectedUserKey"), 0, "")
            Dim loadSelectedUser As Boolean = u.OverrideBlank(parms("loadSelectedUser"), False, "")

            ' Access to the project is checked before any hand-off data is loaded.
            If Not checkAccess("tProject", projectKey) Then
                Return setResponseAccessDenied()
            End If

            Dim listDataViews As String = ""
            Dim lists As String = ""
            Dim listFields As String = ""


            ' On first load the package lists and WebDAV settings are added to data once.
            If loaded("loaded") = False Then
                packageSetup(data, listFields, listDataViews, lists)
                GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            ' Blockout days come from the shared standard-list loader, asked for the single
            ' companyBlockoutDays list.
            If loadBlockoutdays Then
                Dim cmd As New RemoteObjectRequest(companyKey, userKey)
                cmd.clearParams()
                cmd.addParam("lists", "companyBlockoutDays")

                Dim list As New CommonFunctions.ListManager
                Dim results As ASObject = list.loadStandardLists(cmd)
                data("blockoutDays") = results("data")("companyBlockoutDays")
            End If

            ' The employee list is sent on every call, not only on first load.
            addEmployeeList()

            ' For a chosen user, sends their user record and their default task status values for
            ' the user entity.
            If loadSelectedUser Then
                Dim selectedUser As DataRow = f.GetUserRow(selectedUserKey)
                data("selectedUserData") = getASObjectFromDataRow(selectedUser)

                d.RemoveParameters(False)
                d.AddParameter("@EntityKey", selectedUserKey)
                d.AddParameter("@Entity", "user")
                d.AddParameter("@UserKey", selectedUserKey)
                d.AddParameter("@ReturnAll", 0)
                addTable(d.ExecuteDataTable("sptTaskUserStatusLoadDefaults"), "taskUserStatus")
            End If

            Return setResponse()
        End Function

        ' The company's employees as "employeeList", loaded as loadHandOff loads them.
        Private Sub addEmployeeList()
            d.RemoveParameters(False)
            d.AddParameter("@List", "tUser")
            d.AddParameter("@CheckTime", DBNull.Value)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            addTable(d.ExecuteDataTable("spInitLoad"), "employeeList", "")
        End Sub

        Public Function loadHandOff(ByVal request As ASObject) As ASObject
            ' Loads one task assignment for the hand-off screen: the assignment, its task, all of
            ' its hour buckets and those falling in the visible period.
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim taskUserKey As Long = u.OverrideBlank(parms("taskUserKey"), 0, "")
            Dim loadBuckets As Boolean = u.OverrideBlank(parms("loadBuckets"), False, "")

            Dim listDataViews As String = ""
            Dim lists As String = ""
            Dim listFields As String = ""

            ' Works out how many days back the Monday of the current week is; DayOfWeek counts
            ' Sunday as 0. For a Wednesday (3) this gives 2, and for a Sunday (0) it gives 6,
            ' reaching back to the Monday before.
            Dim firstOfWeek As Integer = 0
            Dim today As DateTime = Now()
            If Not today.DayOfWeek = DayOfWeek.Monday Then
                If today.DayOfWeek > DayOfWeek.Monday Then
                    firstOfWeek = today.DayOfWeek - 1
                Else
                    firstOfWeek = 6
                End If
            End If

            Dim periodStart As DateTime = DateAdd(DateInterval.Day, 0 - firstOfWeek, today)
            d.RemoveParameters(False)
            d.AddParameter("@TaskUserKey", u.OverrideBlank(parms("taskUserKey"), 0, ""))
            Dim assignment As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptTaskUserGetHandOff"))
            ' The task is found through the assignment, and access is checked on the task's own
            ' project.
            Dim taskData As ASObject = u.getASObjectFromDataRow(f.GetTaskRow(u.OverrideBlank(assignment("TaskKey"), 0L, "")))
            If Not checkAccess("tProject", u.OverrideBlank(taskData("ProjectKey"), 0L, "")) Then
                Return setResponseAccessDenied()
            End If

            Dim planStart As Date = taskData("PlanStart")
            Dim planComplete As Date = taskData("PlanComplete")
            ' When the task has not started yet, the visible period starts on the Monday of the
            ' planned start week instead. A Saturday (6) plan start gives 5 days back.
            If today < planStart Then
                firstOfWeek = 0
                If Not planStart.DayOfWeek = DayOfWeek.Monday Then
                    If planStart.DayOfWeek > DayOfWeek.Monday Then
                        firstOfWeek = planStart.DayOfWeek - 1
                    Else
                        firstOfWeek = 6
                    End If
                End If
                periodStart = DateAdd(DateInterval.Day, 0 - firstOfWeek, planStart)
            End If

            d.RemoveParameters(False)
            ' All hour buckets of the assignment, each with its project's planning and retainer
            ' fields and an empty RowLabel for display.
            Dim taskAssignmentBucket As DataView = d.ExecuteDataView(System.Data.CommandType.Text, "SELECT	v.*, p.PlanningProject, p.Retainer, p.RetainerKey, RowLabel = '', v.Hours as OriginalHours  FROM vTaskUserHour v INNER JOIN tProject p (nolock) ON v.ProjectKey = p.ProjectKey WHERE TaskUserKey = " & taskUserKey)

            d.RemoveParameters(False)
            ' The same buckets, limited to those whose BucketStart falls between the period start
            ' and the planned completion.
            Dim selectedTaskAssignmentBucket As DataView = d.ExecuteDataView(System.Data.CommandType.Text, "SELECT	v.*, p.PlanningProject, p.Retainer, p.RetainerKey, RowLabel = '', v.Hours as OriginalHours  FROM vTaskUserHour v INNER JOIN tProject p (nolock) ON v.ProjectKey = p.ProjectKey WHERE TaskUserKey = " & taskUserKey & " AND ( " & u.getSQLDateRange(periodStart, planComplete, "BucketStart") & ")")

            ' Labels each selected bucket with its seven-day span in month/day form; a bucket
            ' starting March 4 gets "3/4 - 3/10". The labels are written into the table that is
            ' returned below.
            For Each row As DataRowView In selectedTaskAssignmentBucket
                Dim startDate As Date = row("BucketStart")
                Dim planCompleteDate As Date = DateAdd(DateInterval.Day, 6, startDate)
                row("RowLabel") = "" & startDate.Month.ToString & "/" & startDate.Day.ToString & " - " & planCompleteDate.Month.ToString & "/" & planCompleteDate.Day.ToString

            Next

            ' The single assignment is wrapped in an array so the bucket loop and the client both
            ' handle a list of assignments.
            Dim assignments As New ArrayList
            assignments.Add(assignment)

            Dim assignmentArray As Array = assignments.ToArray()

            If loadBuckets Then

                ' Bucket loading needs the application name; without it the request fails with an
                ' exception rather than returning partial data.
                Dim application As String = u.OverrideBlank(parms("application"))
                If application.Length = 0 Then
                    Throw New Exception("Application parameter not set")
                End If

                ' Uses blockoutDays from the request and falls back to tempBlockoutDays when it is
                ' absent; the formatted result is echoed back to the client.
                Dim thisTUH = New GALTEVIO.Framework.TaskUserHour(application, companyKey, userKey, "", IIf(parms("blockoutDays") Is Nothing, parms("tempBlockoutDays"), parms("blockoutDays")))
                data("formattedBlockoutDays") = thisTUH.blockoutDays
                Dim tomorrow As Date = GALTEVIO.Framework.TaskUserHour.getCompanyToday(companyKey)
                For Each assignmentHash As ASObject In assignmentArray
                    GALTEVIO.Framework.TaskUserHour.loadForAssignment(assignmentHash, True, eom:=True, tomorrow:=tomorrow)
                    ' Hours are recalculated over the task's planned start, completion and
                    ' duration when the loader says so or when the assignment was adjusted by hand
                    ' (ManualAdjustment = 1).
                    If GALTEVIO.Framework.TaskUserHour.recalcRequired(assignmentHash) Or u.OverrideBlank(assignmentHash("ManualAdjustment"), 0, "") = 1 Then
                        thisTUH.recalcBucketRow(assignmentHash, taskData("PlanStart"), taskData("PlanComplete"), taskData("PlanDuration"), True)
                    End If
                Next

            End If
            ' Same employee list load as addEmployeeList.
            d.RemoveParameters(False)
            d.AddParameter("@List", "tUser")
            d.AddParameter("@CheckTime", DBNull.Value)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            addTable(d.ExecuteDataTable("spInitLoad"), "employeeList", "")


            data("taskData") = taskData
            data("assignments") = assignmentArray
            data("selectedAssignmentBuckets") = selectedTaskAssignmentBucket.Table
            data("assignmentBuckets") = taskAssignmentBucket.Table

            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the edited hand-off assignments for a task, but only for users allowed to edit
        ''' tasks on the project.
        ''' </summary>
        Public Function updateHandOff(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim assignments As Array = parms("assignments")
            Dim projectKey As Long = parms("projectKey")
            Dim taskKey As Long = parms("taskKey")
            Dim percCompSeparate As Integer = u.OverrideBlank(parms("percCompSeparate"), 0, "")
            Dim sendNotifications As Boolean = u.OverrideBlank(parms("sendNotifications"), False, "")

            If Not checkAccess("tProject", projectKey, "prjEditTasks") Then
                Return setResponseAccessDenied()
            End If


            Dim cmd As New RemoteObjectRequest(companyKey, userKey)

            ' With no assignments in the request nothing is saved, and only the plain response is
            ' returned.
            If assignments IsNot Nothing Then
                Dim application As String = u.OverrideBlank(parms("application"))
                If application.Length = 0 Then
                    Throw New Exception("Application parameter not set")
                End If
                Dim sched As New Schedule()
                sched.automationList = automationList
                ' Collects the key maps of every updated assignment, and the hour save below
                ' receives them.
                Dim keyMap As New ArrayList()
                For Each assignment As ASObject In assignments
                    ' Assignments flagged AssignmentsExist = False are skipped; a missing flag
                    ' counts as True.
                    If u.OverrideBlank(assignment("AssignmentsExist"), True, "") Then
                        ' A task marked complete forces the assignment to 100 percent complete
                        ' before it is saved.
                        If u.OverrideBlank(assignment("TaskComplete"), 0, "") = 1 Then
                            assignment("PercComplete") = 100
                        End If
                        ' The request object is reused for each assignment, so its parameters are
                        ' cleared first to stop values carrying over.
                        cmd.clearParams()
                        cmd.addParam("assignedUser", assignment)
                        cmd.addParam("taskKey", taskKey)
                        cmd.addParam("projectKey", projectKey)
                        cmd.addParam("percCompSeparate", percCompSeparate)
                        cmd.addParam("sendNotifications", sendNotifications)
                        Dim results As ASObject = sched.updateAssignment(cmd)
                        ' After the schedule update, PercAssigned is written straight to the
                        ' assignment row using the TaskUserKey that the update returned; a blank
                        ' value is stored as 0.
                        Dim sql As String = "Update tTaskUser set PercAssigned = " & u.OverrideBlank(assignment("PercAssigned"), 0, "").ToString() & " where TaskUserKey = " & u.SQLKey(results("data")("TaskUserKey"))
                        d.RemoveParameters(False)
                        d.ExecNonQuery(System.Data.CommandType.Text, sql)
                        keyMap.AddRange(results("keyMap"))
                    End If
                Next
                ' The combined key map goes back to the client and is also passed to the hour
                ' save, so it must be complete before tuh.save runs.
                response("keyMap") = keyMap.ToArray()
                Dim tuh As New GALTEVIO.Framework.TaskUserHour(application, assignments, companyKey, userKey)

                tuh.save(keyMap.ToArray())
            End If

            Return setResponse()

        End Function

        Public Function handOffUserValidate(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim validNewUser As Boolean = True

            Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0, "")
            ' This local userKey is the proposed new user; within this function it hides the
            ' current user's key.
            Dim userKey As Long = u.OverrideBlank(parms("newUserKey"), 0, "")
            Dim serviceKey As Long = u.OverrideBlank(parms("serviceKey"), 0, "")
            Dim assignedCount As DataRow

            d.RemoveParameters(False)
            ' Counts assignments the proposed user already has on this task for the same service;
            ' blank keys count as 0.
            assignedCount = d.ExecuteDataRow(System.Data.CommandType.Text, "Select Count(*) as AssignedCount from tTaskUser (nolock) Where TaskKey = " & taskKey & " AND UserKey = " & userKey & " AND ServiceKey = " & serviceKey)

            ' Any existing row makes the user invalid, because they would be assigned twice to the
            ' same task and service.
            If u.OverrideNull(assignedCount("AssignedCount"), 0) > 0 Then
                validNewUser = False
            End If

            data("validNewUser") = validNewUser

            Return setResponse()
        End Function

#End Region

    End Class

End Namespace
