' Handles a JSON-style API posted as the raw request body. Page_Load reads and deserializes the
' body into oParm, checks the "auth" value, and then picks one handler from the lower-cased
' "method" value. Each handler reads its inputs from oParm("params") and uses the page-level bErr
' flag to decide whether to add "success" true or false to oResponse. It then logs any errors and
' writes the serialized response. Every log line goes through writeToLog, tagged with a
' per-request GUID and guarded by a shared lock so that concurrent requests can share one log
' file.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web
Imports System
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Data
Imports System.Web.Compilation

Namespace Services
Public Class Staplegun
    Inherits Framework.MobilePage

    ''' <summary>
    ''' Starts as an empty ASObject and is replaced by the deserialized request; the handlers index
    ''' it by "auth", "method" and "params".
    ''' </summary>
    Private oParm As Object = New ASObject
    ''' <summary>
    ''' Shared by all handlers within one request: a stage sets it True when it fails or before it
    ''' validates, and later stages run only while it is False.
    ''' </summary>
    Private bErr As Boolean = False

    ''' <summary>
    ''' Created once per page instance, so every line this request logs carries the same
    ''' 32-hex-digit tag (format "N" drops the hyphens); lines from concurrent requests that
    ''' interleave in the file can be grouped by it.
    ''' </summary>
    Private apiGUID As String = System.Guid.NewGuid.ToString("N")

    ''' <summary>
    ''' Shared across all page instances in the app domain, because every request appends to the
    ''' same log file.
    ''' </summary>
    Private Shared ReadOnly logLock As New Object

#Region "Page Controls"

#End Region

#Region "Page Events"

    'PURPOSE:           To Set Mandatory Page Variables and to establish Web Form Events
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The request body is read as text; the method ends early with an error response if it is
        ' blank, cannot be deserialized, or fails authentication.
        Dim sRequestObject As String = String.Empty

        ' Only created when not already set, so the handlers below always have an object to add
        ' "success" and errors to.
        If oResponse Is Nothing Then oResponse = New ASObject

        ' An empty message writes an unprefixed blank line, which separates this request's block
        ' from the previous one in the log.
        writeToLog("")
        writeToLog("---------> Begin Staplegun API <---------")

        'Retrieve the Raw submission stream
        Request.InputStream.Position = 0
        ' The stream position is reset first, so the whole body is read even if something earlier
        ' in the pipeline already consumed part of it.
        Dim sr As New System.IO.StreamReader(Request.InputStream)
        sRequestObject = u.OverrideBlank(sr.ReadToEnd())

        ' A blank body gets an error response instead of a deserialization exception.
        If sRequestObject = "" Then
            invalidRequestObject()
            Exit Sub
        End If

        writeToLog("Request Object in: " & sRequestObject.Length.ToString & " characters")

        Try
            ' Any exception here becomes a "success" false response carrying the exception
            ' message, instead of an unhandled page error.
            oParm = DeserializeObject(sRequestObject)
        Catch ex As Exception
            deserializeError(ex.Message)
            Exit Sub
        End Try

        ' The outcome is read from userKey, which the check below relies on being set by this
        ' call.
        readAuthentication(oParm("auth"))

        ' A negative userKey means the auth value was rejected; no method runs in that case.
        If userKey < 0 Then
            invalidCredentials()
            Exit Sub
        End If

        ' Matching is case-insensitive, so "AddProject" and "addproject" both reach addProject;
        ' any other name falls through to invalidMethod.
        Select Case oParm("method").ToString.ToLower
            Case "getnames"
                getNames()
            Case "addproject"
                addProject()
            Case "addtask"
                addTask()
            Case "addcontact"
                addContact()
            Case "updateprojectname"
                updateProjectName()
            Case "addteam"
                addTeam()
            Case Else
                invalidMethod()
        End Select
    End Sub

    ''' <summary>
    ''' Returns a sample request body for the named method, matched case-insensitively; an unknown
    ''' name returns an empty string. Page_Load never calls it.
    ''' </summary>
    Public Function debugAPI(ByVal apiCall As String) As String
        Dim sAPICall As String = String.Empty

        Select Case apiCall.ToLower
            Case "getnames"
                sAPICall = "{""method"":""getNames"",""auth"":""YOUR_API_AUTH_TOKEN"",""params"":{""team"":""fdfdfdf""}}"
            Case "addproject"
                sAPICall = "{""method"":""addProject"", ""auth"":""YOUR_API_AUTH_TOKEN"", ""params"":{""ClientID"":""SAMPLECLIENT"", ""Name"":""Project 021001"", ""Description"":""Project Created thru API"", ""AccountMgr"":""sampleuser"", ""Template"":""021001""}}"
            Case "addtask"
                sAPICall = "{""method"":""addTask"",""auth"":""YOUR_API_AUTH_TOKEN"",""params"":{""ProjectKey"":""021001"",""Subject"":""Task added via API"",""Description"":""API Test"",""DueDate"":""11/01/2013""}}"
            Case "addcontact"
                sAPICall = "{""method"":""addContact"",""auth"":""YOUR_API_AUTH_TOKEN"",""params"":{""firstName"":""Sample"",""lastName"":""Contact"",""email"":""contact@mail.example"",""userID"":""samplecontact"",""password"":""SAMPLE_PASSWORD"",""securityGroup"":""Managers"",""clientID"":""SAMPLECLIENT""}}"
            Case "updateprojectname"
                sAPICall = "{""method"":""updateProjectName"",""auth"":""YOUR_API_AUTH_TOKEN"",""params"":{""projectNumber"":""04-0004"",""newName"":""Renamed Project""}}"

            Case "addteam"
                sAPICall = "{""method"":""addTeam"",""auth"":""YOUR_API_AUTH_TOKEN"",""params"":{""projectNumber"":""021001"",""users"":""sampleuser, sampleuser2, sampleuser3""}}"
        End Select

        Return sAPICall
    End Function

    ''' <summary>
    ''' Like the other failure responders below, it records an error, logs the response's error
    ''' list, marks "success" false, and writes the serialized response as the only output.
    ''' </summary>
    Public Sub invalidRequestObject()
        appendError("Request Object was empty", "", 0, "")

        ' Errors are logged before "success" is added, so the log gets the messages even though
        ' the client sees them only in the serialized response.
        writeResponseErrors(oResponse)

        oResponse.Add("success", "false")

        writeToLog("----> invalidRequestObject() completed")

        Response.Write(SerializeASObject(oResponse))
    End Sub

    Public Sub deserializeError(ByVal sExMsg As String)
        appendError("Error in DeserializeObject: " & sExMsg, "", 0, "")

        writeResponseErrors(oResponse)

        oResponse.Add("success", "false")

        writeToLog("----> DeserializeObject() completed")

        Response.Write(SerializeASObject(oResponse))
    End Sub

    Public Sub invalidCredentials()
        ' The rejected auth value is echoed back in the error message.
        appendError("Invalid Authorization string: " & oParm("auth"), "readAuthentication()", 0, "")

        writeResponseErrors(oResponse)

        oResponse.Add("success", "false")

        writeToLog("----> readAuthentication() completed")

        Response.Write(SerializeASObject(oResponse))
    End Sub

    Public Sub invalidMethod()
        ' The unmatched method name from the request is echoed back, so a caller can see exactly
        ' what was received.
        appendError("Invalid Method being invoked: " & oParm("method"), "invalidMethod()", 0, "")

        writeResponseErrors(oResponse)

        oResponse.Add("success", "false")

        writeToLog("----> " & oParm("method") & " completed")

        Response.Write(SerializeASObject(oResponse))
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, it writes a serialized table rather than oResponse, so the reply
    ''' has no "success" key.
    ''' </summary>
    Public Sub getNames()
        Dim oParams As ASObject = oParm("params")
        Dim dt As DataTable

        d.RemoveParameters(False)
        ' The team lookup is scoped to the authenticated company's key, so a team name is looked
        ' up only within that company.
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        d.AddParameter("@TeamName", SqlDbType.VarChar, 200, u.DBValue(oParams("team")), 0, 0)
        dt = d.ExecuteDataTable("sptStaplegunGetTeamUsers")

        writeToLog("----> " & oParm("method") & " completed")

        ' Only the UserKey, FirstName, LastName and Email columns are written to the response.
        Response.Write(SerializeDataTable(dt, "UserKey,FirstName,LastName,Email"))
    End Sub

    ''' <summary>
    ''' Creates a project by copying a template, in guarded stages: client, template, account
    ''' manager, copy defaults, then the insert through ProjectSetup.addNewProject. Each stage sets
    ''' bErr True and clears it only on success, so a failed stage skips all later ones. For
    ''' example, a valid client with a template row whose Template flag is 0 leaves bErr True, and
    ''' the account-manager lookup never runs. It always ends with one Response.Write, whether it
    ''' succeeds or fails.
    ''' </summary>
    Public Function addProject() As ASObject
        Dim oParams As ASObject = oParm("params")
        Dim oAddInfo As New ASObject
        Dim oProject As New ASObject
        Dim oData As New ASObject
        Dim oCopyDefaults As New ASObject
        Dim oInfo As New ASObject
        Dim azCFData As Array
        Dim lClientKey As Long = 0
        Dim lGLCompanyKey As Long = 0
        Dim sProjectName As String = String.Empty
        Dim sDescription As String = String.Empty
        Dim sClientName As String = String.Empty
        ' A zero-length array, passed later as "assignedUsers", so the new project gets no extra
        ' team members from this call.
        Dim azTeam(-1) As String
        Dim lAccountManagerKey As Long = 0
        Dim lTemplateKey As Long = 0
        Dim lProjectKey As Long = 0
        Dim oPSetup As New Modules.Project.ProjectSetup

        Dim rowAM As DataRow = Nothing
        Dim rowTH As DataRow = Nothing

        sProjectName = CType(oParams("Name"), String)
        sDescription = CType(oParams("Description"), String)

        ' Set before each validation so the stage counts as failed unless its check explicitly
        ' clears the flag.
        bErr = True

        ' A result of 0 means the ClientID did not match a client of this company.
        lClientKey = f.ValidClient(companyKey, CType(oParams("ClientID"), String), 1, 0)

        If lClientKey = 0 Then
            appendError("Client ID is invalid: " & oParams("ClientID"), "", 0, "")
        Else
            bErr = False

            sClientName = f.GetCompanyName(lClientKey)
        End If

        If bErr = False Then
            bErr = True

            ' The template is named by project number; the row's Template flag must equal 1,
            ' otherwise the request is rejected even when the number exists.
            lTemplateKey = f.ValidProjectNumber(companyKey, CType(oParams("Template"), String), 0)

            rowTH = f.GetProjectRow(lTemplateKey)

            If rowTH Is Nothing = False Then
                If u.OverrideNull(rowTH("Template"), 0) = 1 Then
                    bErr = False
                Else
                    appendError("Project is not a Template: " & oParams("Template"), "addProject()", 0, "")
                End If
            Else
                appendError("Project Template Number is invalid: " & oParams("Template"), "addProject()", 0, "")
            End If
        End If

        If bErr = False Then
            bErr = True

            d.RemoveParameters(False)
            ' UserKey is passed as 0 and UserID carries the caller's AccountMgr value, so
            ' sptUserGet looks the user up by login ID.
            d.AddParameter("@UserKey", SqlDbType.Int, 16, 0, 0, 0)
            d.AddParameter("@UserID", SqlDbType.VarChar, 100, u.DBValue(oParams("AccountMgr")), 0, 0)
            rowAM = d.ExecuteDataRow("sptUserGet")

            If rowAM Is Nothing = False Then
                ' Four nested conditions must all hold: the row exists, Active is 1,
                ' ClientVendorLogin is 0, and UserName is longer than one character; each failure
                ' adds its own error message.
                If u.OverrideNull(rowAM("Active"), 0) = 1 Then
                    If u.OverrideNull(rowAM("ClientVendorLogin"), 0) = 0 Then
                        If u.OverrideNull(rowAM("UserName")).ToString.Length > 1 Then
                            'Success - Account Manager is a valid GALTEVIO User
                            'Note that the only User Role check is the Client/Vendor flag        
                            bErr = False
                        Else
                            appendError("Account Manager is missing First/Last name: " & oParams("AccountMgr"), "addProject()", 0, "")
                        End If
                    Else
                        appendError("Account Manager must be tagged as a client/vendor: " & oParams("AccountMgr"), "addProject()", 0, "")
                    End If
                Else
                    appendError("Account Manager ID is not active: " & oParams("AccountMgr"), "addProject()", 0, "")
                End If
            Else
                appendError("Account Manager ID is not valid: " & oParams("AccountMgr"), "addProject()", 0, "")
            End If
        End If

        'Add Files\Copy CF Data defaults to addInfo object - ONLY valid if Copy Project is selected
        If bErr = False Then
            ' oAddInfo is built up across two stages: these keys feed getCopyProjectDefaults, and
            ' the user, client label, team, custom field and project keys are added afterwards for
            ' addNewProject.
            oAddInfo.Add("StaplegunAPI", "getCopyProjectDefaults")
            oAddInfo.Add("ProjectNumber", oParams("Template"))
            oAddInfo.Add("userKey", userKey)
            oAddInfo.Add("companyKey", companyKey)

            oCopyDefaults = oPSetup.getCopyProjectDefaults(oAddInfo)

            ' Errors from ProjectSetup are copied into oResponse under "errors", where
            ' writeResponseErrors later finds and logs them.
            If oCopyDefaults.ContainsKey("errors") = True Then
                bErr = True
                oResponse.Add("errors", oCopyDefaults("errors"))
            Else
                ' Loads the authenticated user's name and email, which are passed on as the
                ' creator details of the new project.
                s.LoadUser(userKey, False)

                oAddInfo.Add("userName", u.OverrideNull(s.UserName))
                oAddInfo.Add("userEmail", u.OverrideNull(s.UserEmail))
                oAddInfo.Add("clientLabel", s.LangS("Client"))
                oAddInfo.Add("assignedUsers", azTeam)

                ' The template's settings row supplies the schedule, status, type and workday
                ' values used for the new project below.
                oInfo = u.getASObjectFromDataRow(oCopyDefaults("data")("table"))

                ' Custom field values from the template are reshaped by genCFData into the single
                ' field set that addNewProject receives as "cfData".
                azCFData = u.getArrayFromDataTable(oCopyDefaults("data")("cf_project_data"))

                oAddInfo.Add("cfData", genCFData(azCFData))
            End If
        End If

        If bErr = False Then
            oProject.Add("TemplateProjectNumber", oParams("Template"))
            oProject.Add("ProjectName", oParams("Name"))
            oProject.Add("Description", oParams("Description"))
            ' rowAM comes from the account-manager stage, which is guaranteed to have found a row
            ' whenever bErr is still False here.
            oProject.Add("AccountManager", rowAM("UserKey"))
            oProject.Add("AccountManagerUserName", u.OverrideNull(rowAM("UserName")))
            oProject.Add("ClientID", oParams("ClientID"))
            ' The client name "Unknown" is sent as an empty string.
            oProject.Add("ClientName", IIf(sClientName = "Unknown", "", sClientName))
            oProject.Add("ClientKey", lClientKey)
            oProject.Add("CopyTasksFrom", 2)
            ' The new project starts on today's date.
            oProject.Add("StartDate", u.DBDateValue(Now.ToShortDateString, False))
            oProject.Add("ProjectColor", u.RandomWebColor)

            lGLCompanyKey = u.OverrideNull(f.GetPreference(companyKey, "DefaultGLCompanyKey"), 0)

            ' GLCompanyKey is set in one of three ways or left out. Restricted user: the account
            ' manager's GL company is used when above 0, otherwise the company default.
            ' Unrestricted user: the default is used only when the UseGLCompany preference is
            ' nonzero. For example, restricted, account manager key 0 and default 5 gives 5;
            ' unrestricted with UseGLCompany 0 adds no key at all.
            If f.restrictToGLCompany(userKey) = True Then
                If u.OverrideNull(rowAM("GLCompanyKey"), 0) > 0 Then
                    oProject.Add("GLCompanyKey", rowAM("GLCompanyKey"))
                Else
                    If lGLCompanyKey > 0 Then
                        oProject.Add("GLCompanyKey", lGLCompanyKey)
                    End If
                End If
            Else
                If u.OverrideNull(f.GetPreference(companyKey, "UseGLCompany"), 0) <> 0 Then
                    If lGLCompanyKey > 0 Then
                        oProject.Add("GLCompanyKey", lGLCompanyKey)
                    End If
                End If
            End If

            oProject.Add("CopyEstimate", 1)
            oProject.Add("CopyFiles", 1)
            oProject.Add("RequestKey", 0)
            oProject.Add("AddRequesterToProject", 0)
            oProject.Add("RequesterKey", 0)
            oProject.Add("LeadKey", 0)
            oProject.Add("HasEstimates", 0)
            oProject.Add("LayoutKey", 0)
            oProject.Add("LayoutName", "")
            oProject.Add("CampaignID", "")
            oProject.Add("CampaignKey", 0)
            oProject.Add("CampaignSegmentKey", 0)
            oProject.Add("SegmentName", "")
            oProject.Add("ConvertEntity", 0)
            oProject.Add("ConvertEntityKey", 0)
            oProject.Add("BillingContact", 0)
            oProject.Add("TeamKey", 0)
            ' The remaining settings take the template's values; the fallbacks (1 for Monday to
            ' Friday and ScheduleDirection, 0 for weekends, company preferences for AutoIDTask and
            ' SimpleSchedule) apply when the template leaves a value empty.
            oProject.Add("ProjectStatusKey", u.OverrideNull(oInfo("ProjectStatusKey"), 0))
            oProject.Add("ScheduleDirection", u.OverrideNull(oInfo("ScheduleDirection"), 1))
            oProject.Add("AutoIDTask", u.OverrideNull(oInfo("AutoIDTask"), f.GetPreference(companyKey, "DefaultAutoIDTask")))
            oProject.Add("FlightInterval", u.OverrideNull(oInfo("FlightInterval"), 1))
            oProject.Add("SimpleSchedule", u.OverrideNull(oInfo("SimpleSchedule"), f.GetPreference(companyKey, "DefaultSimpleSchedule")))
            oProject.Add("ProjectTypeKey", u.OverrideNull(oInfo("ProjectTypeKey")))
            oProject.Add("WorkMon", u.OverrideNull(oInfo("WorkMon"), 1))
            oProject.Add("WorkTue", u.OverrideNull(oInfo("WorkTue"), 1))
            oProject.Add("WorkWed", u.OverrideNull(oInfo("WorkWed"), 1))
            oProject.Add("WorkThur", u.OverrideNull(oInfo("WorkThur"), 1))
            oProject.Add("WorkFri", u.OverrideNull(oInfo("WorkFri"), 1))
            oProject.Add("WorkSat", u.OverrideNull(oInfo("WorkSat"), 0))
            oProject.Add("WorkSun", u.OverrideNull(oInfo("WorkSun"), 0))

            oAddInfo.Add("project", oProject)

            oData = oPSetup.addNewProject(oAddInfo)

            If oData.ContainsKey("errors") = True Then
                bErr = True
                oResponse.Add("errors", oData("errors"))
            Else
                ' The key of the new project is returned to the caller as "ProjectKey" on success.
                lProjectKey = CType(oData("projectKey"), Long)
            End If
        End If

        ' Every stage funnels into this block, so the response always carries "success", and also
        ' "ProjectKey" when it is "true".
        If bErr = True Then
            oResponse.Add("success", "false")

            writeResponseErrors(oResponse)

            writeToLog("----> " & oParm("method") & " completed unsuccessfully")
        Else
            oResponse.Add("success", "true")
            oResponse.Add("ProjectKey", lProjectKey)

            writeToLog("----> " & oParm("method") & " completed")
        End If

        'Write Response Object.
        Response.Write(SerializeASObject(oResponse))
    End Function

    ''' <summary>
    ''' Renames a project by its number and, for companies using WebDAV, tells the WebDAV folders
    ''' about the change. An unknown project number, or a missing project row during the WebDAV
    ''' step, gives "success" false. An exception from the WebDAV update itself is only logged, so
    ''' the response still reports success.
    ''' </summary>
    Public Function updateProjectName() As ASObject
        Dim oParams As ASObject = oParm("params")
        Dim lProjectKey As Long = 0
        Dim sNewName As String = String.Empty
        Dim sProjectNumber As String = String.Empty
        Dim sWebDavProjectName As String = String.Empty
        Dim sWebDavProjectNumber As String = String.Empty
        Dim lWebDavOfficeKey As Long = 0
        Dim lClientKey As Long = 0
        Dim bArchived As Boolean = False
        Dim sClientID As String = String.Empty
        Dim sClientName As String = String.Empty

        Dim rowProject As DataRow = Nothing
        Dim rowClient As DataRow = Nothing
        Dim rowSafe As DataRow = Nothing

        sNewName = CType(oParams("newName"), String)
        sProjectNumber = CType(oParams("projectNumber"), String)

        ' Returns 0 or less for a number not found in this company; only a positive key reaches
        ' the rename.
        lProjectKey = f.ValidProjectNumber(companyKey, sProjectNumber)

        If lProjectKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.OverrideNull(lProjectKey, 0))
            d.AddParameter("@ProjectName", SqlDbType.VarChar, 100, u.DBValue(sNewName))
            d.ExecNonQuery("sptStaplegunUpdateProjectName")

            ' The folder update is skipped when the name is unchanged, so WebDAV is only contacted
            ' after a real rename.
            If d.ReturnValue = 2 Then
                'Successful execute, but no change
                writeToLog("Current and New Project name are already the same: " & sNewName)
            Else
                'Perform WebDAV updates
                If f.usingWebDAV(companyKey) = True Then
                    rowProject = f.GetProjectRow(lProjectKey)

                    If rowProject Is Nothing = False Then
                        ' The stored WebDAV number and name describe the folder as it is now; they
                        ' go to the WebDAV constructor, while WJPNum and WJPName below are the
                        ' target values.
                        sWebDavProjectNumber = u.OverrideNull(rowProject("WebDavProjectNumber"))
                        sWebDavProjectName = u.OverrideNull(rowProject("WebDavProjectName"))
                        lClientKey = u.OverrideNull(rowProject("ClientKey"), 0)
                        ' OfficeKey selects which WebDAV server options are used, and
                        ' FilesArchived is passed through as the archived flag.
                        lWebDavOfficeKey = u.OverrideBlank(rowProject("OfficeKey"), 0)
                        bArchived = u.OverrideBlank(rowProject("FilesArchived"), 0)

                        d.RemoveParameters()
                        d.AddParameter("@ProjectKey", lProjectKey)
                        rowSafe = d.ExecuteDataRow("sptProjectWebDavSafeFolders")

                        'Assume No Record Found - set SAFE Project Number and Name from original
                        Dim WJPNum As String = sProjectNumber
                        ' Default target values, which apply when sptProjectWebDavSafeFolders
                        ' returns no row.
                        Dim WJPName As String = sNewName

                        If rowSafe Is Nothing = False Then
                            'Set SAFE Number and Name variables from folder
                            WJPName = u.OverrideNull(rowSafe("WebDavProjectName"))
                            ' When a row is found, its WebDAV-specific name and number replace the
                            ' request's values as the target passed to projectChanged.
                            WJPNum = u.OverrideNull(rowSafe("WebDavProjectNumber"))
                        End If

                        'Next - To keep from 'pausing to get user info - set variables manually
                        'We know that the user is the one that is making the changes.
                        rowClient = f.GetCompanyRow(lClientKey)

                        ' Placeholder client values, sent to WebDAV when the project has no client
                        ' row.
                        sClientID = "None"
                        sClientName = "No Client"

                        If rowClient Is Nothing = False Then
                            ' The WebDAV-specific client ID and name are passed first, with
                            ' CustomerID and CompanyName given as the alternates.
                            sClientID = u.OverrideNull(rowClient("WebDavClientID"), u.OverrideNull(rowClient("CustomerID")))
                            sClientName = u.OverrideNull(rowClient("WebDavCompanyName"), u.OverrideNull(rowClient("CompanyName")))
                        End If

                        ' A WebDAV failure is written to the log only and does not set bErr, so
                        ' the rename still counts as successful.
                        Try
                            Dim wd As New Framework.WebDAV(userKey, companyKey, Server, Nothing, lProjectKey, sWebDavProjectNumber, sWebDavProjectName, sClientID, sClientName, f.GetWebDAVServerOptions(companyKey, lWebDavOfficeKey).optionsString, bArchived)
                            wd.projectChanged(WJPNum, WJPName)
                        Catch ex As Exception
                            writeToLog("WebDav Folder Update Error: " & ex.Message)
                        End Try
                    Else
                        ' The rename has already run at this point; this error only reports that
                        ' the folder update could not be attempted.
                        bErr = True
                        appendError("Unable to perform WebDav updates for: " & oParams("projectNumber"), "updateProjectName()")
                    End If
                End If
            End If
        Else
            bErr = True
            appendError("Project Number is invalid: " & oParams("projectNumber"), "updateProjectName()")
        End If

        If bErr = True Then
            oResponse.Add("success", "false")

            writeResponseErrors(oResponse)

            writeToLog("----> " & oParm("method") & " completed unsuccessfully")
        Else
            oResponse.Add("success", "true")
            oResponse.Add("ProjectKey", lProjectKey)

            writeToLog("----> " & oParm("method") & " completed")
        End If

        'Write Response Object.
        Response.Write(SerializeASObject(oResponse))
    End Function

    ''' <summary>
    ''' Adds a single task through Schedule.quickTaskAdd, without checking the inputs here.
    ''' ProjectKey, DueDate, Subject and Description are passed through unchanged, and any problem
    ''' comes back in the "errors" key of the result.
    ''' </summary>
    Public Function addTask() As ASObject
        Dim oParams As ASObject = oParm("params")
        Dim oAddInfo As New ASObject
        Dim oInfo As New ASObject
        Dim oData As New ASObject
        Dim azTeam(-1) As String
        Dim oSchedule As New Modules.Project.Schedule
        Dim lTaskKey As Long = 0

        oAddInfo.Add("StaplegunAPI", "quickTaskAdd")
        oAddInfo.Add("userKey", userKey)
        oAddInfo.Add("companyKey", companyKey)

        oInfo.Add("ProjectKey", oParams("ProjectKey"))
        ' The caller's DueDate becomes the task's PlanComplete date, and Subject becomes
        ' NewTaskName.
        oInfo.Add("PlanComplete", oParams("DueDate"))
        oInfo.Add("NewTaskName", oParams("Subject"))
        oInfo.Add("Description", oParams("Description"))
        oInfo.Add("Details", 0)
        oInfo.Add("PlanDuration", 0)
        oInfo.Add("TaskConstraint", 2)
        ' An empty TaskKey goes with the new-task request; the created key comes back as "taskKey"
        ' in the result.
        oInfo.Add("TaskKey", "")
        oInfo.Add("Priority", 2)

        oAddInfo.Add("task", oInfo)
        ' An empty user array, so this call assigns no users to the task.
        oAddInfo.Add("users", azTeam)

        oData = oSchedule.quickTaskAdd(oAddInfo)

        ' This method does not use bErr; success or failure depends only on whether quickTaskAdd
        ' returned errors.
        If oData.ContainsKey("errors") = True Then
            oResponse.Add("success", "false")

            oResponse.Add("errors", oData("errors"))

            writeResponseErrors(oResponse)

            writeToLog("----> " & oParm("method") & " completed unsuccessfully")
        Else
            lTaskKey = CType(oData("taskKey"), Long)

            oResponse.Add("success", "true")
            oResponse.Add("TaskKey", lTaskKey)

            writeToLog("----> " & oParm("method") & " completed")
        End If

        'Write Response Object.
        Response.Write(SerializeASObject(oResponse))
    End Function

    ''' <summary>
    ''' Creates a contact and then a client/vendor login for it, in order: security group check,
    ''' client check, contact insert through Contact.updateMultiAdd, then sptUserContactUpdateLogin.
    ''' A failed check skips everything after it, and the response carries "UserKey" only when every
    ''' step succeeds.
    ''' </summary>
    Public Function addContact() As ASObject
        Dim oParams As ASObject = oParm("params")
        Dim oData As New ASObject
        Dim oInfo As New ASObject
        Dim oAddContact As New ASObject
        Dim lClientKey As Long = 0
        Dim lSecurityError As Long = 0
        Dim contactObj As New Modules.Sales.Contact
        Dim lContactKey As Long = 0

        ' Reset explicitly, because the flag is a page field shared with the other handlers.
        bErr = False

        ' Despite its name, a nonzero result is the security group's key; it is passed as
        ' @SecurityGroupKey below, and 0 means the group name was not found.
        lSecurityError = f.validSecurityGroup(companyKey, oParams("securityGroup").ToString, 0)
        If lSecurityError = 0 Then
            bErr = True
            appendError("Security Group is invalid: " & oParams("securityGroup"), "addContact()", 0, "")
        End If

        If bErr = False Then
            lClientKey = f.ValidClient(companyKey, CType(oParams("clientID"), String), 1, 0)

            If lClientKey = 0 Then
                bErr = True
                appendError("Client ID is invalid: " & oParams("clientID"), "addContact()", 0, "")
            End If
        End If

        If bErr = False Then
            oAddContact.Add("StaplegunAPI", "updateMultiAdd")
            oAddContact.Add("userKey", userKey)
            oAddContact.Add("companyKey", companyKey)

            oInfo.Add("LinkedCompanyKey", lClientKey)
            oInfo.Add("FirstName", oParams("firstName"))
            oInfo.Add("LastName", oParams("lastName"))
            oInfo.Add("Email", oParams("email"))
            oInfo.Add("AddContact", 1)
            oInfo.Add("UnawareOpportunity", 0)
            oInfo.Add("AddAddress", 0)
            oInfo.Add("AddOpportunity", 0)
            oInfo.Add("AddActivity", 0)
            oInfo.Add("ContactPhone", "")
            oInfo.Add("ContactCell", "")
            oInfo.Add("Title", "")
            oInfo.Add("ContactCMFolderKey", 0)

            oAddContact.Add("crmInfo", oInfo)

            oData = contactObj.updateMultiAdd(oAddContact)

            ' The login step runs only after the contact exists, because the contact's key becomes
            ' the @UserKey of the login.
            If oData.ContainsKey("errors") = True Then
                bErr = True
                oResponse.Add("errors", oData("errors"))
            Else
                lContactKey = CType(oData("contactKey"), Long)

                'Create Security Login for new contact
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.OverrideNull(lContactKey, 0), 0, 0)
                d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.OverrideNull(lSecurityError, 0), 0, 0)
                d.AddParameter("@UserID", SqlDbType.VarChar, 100, u.DBValue(oParams("userID")), 0, 0)
                ' The password from the request goes through u.Encrypt before it is passed as a
                ' parameter.
                d.AddParameter("@Password", SqlDbType.VarChar, 100, u.DBValue(u.Encrypt(CStr(oParams("password")), True, False, False)), 0, 0)
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)
                ' The new login is flagged as a client/vendor login and set active immediately.
                d.AddParameter("@ClientVendorLogin", SqlDbType.TinyInt, 16, 1, 0, 0)
                d.AddParameter("@MaxUserCount", SqlDbType.Int, 16, u.DBValue(HttpContext.Current.Application("MaxUserCount")), 0, 0)
                d.ExecNonQuery("sptUserContactUpdateLogin")

                ' Return value -1 is reported as a duplicate user ID and any other negative value
                ' as a generic database error. The contact created above is reported as an error
                ' but is not removed in this method.
                If d.ReturnValue < 0 Then
                    bErr = True

                    If d.ReturnValue = -1 Then
                        appendError("A User ID already exists for: " & oParams("userID"), "addContact()", 0, "")
                    Else
                        appendError("A Database error occurred attempting to add: " & oParams("userID"), "addContact()", 0, "")
                    End If
                End If
            End If
        End If

        If bErr = True Then
            oResponse.Add("success", "false")

            writeResponseErrors(oResponse)

            writeToLog("----> " & oParm("method") & " completed unsuccessfully")
        Else
            oResponse.Add("success", "true")
            oResponse.Add("UserKey", lContactKey)

            writeToLog("----> " & oParm("method") & " completed")
        End If

        'Write Response Object.
        Response.Write(SerializeASObject(oResponse))
    End Function

    ''' <summary>
    ''' Assigns several users to one project. The "users" value is split on commas and each name is
    ''' handled on its own, so one bad name does not stop the rest. For example, with "a,b,x" where
    ''' only x is invalid, a and b are inserted, but the response is "success" false with no "users"
    ''' list.
    ''' </summary>
    Public Sub addTeam()
        Dim oParams As ASObject = oParm("params")
        Dim oUser As ASObject
        Dim azUsers As ArrayList = New ArrayList
        ' Split keeps the text between commas exactly as sent, so "a, b" yields "a" and " b" with
        ' its leading space, and each piece goes to validUserID as it is.
        Dim azUserNames As String() = Split(oParams("users"), ",")
        Dim lProjectKey As Long = 0
        Dim lUserKey As Long = 0

        'Validate Project Number
        bErr = False

        ' A key of 0 rejects the whole request before any user is looked up.
        lProjectKey = f.ValidProjectNumber(companyKey, oParams("projectNumber").ToString, 0)

        If lProjectKey = 0 Then
            bErr = True
            appendError("Project Number is invalid: " & oParams("projectNumber"), "addTeam()", 0, "")
        Else
            For Each sUsername As String In azUserNames
                lUserKey = f.validUserID(companyKey, sUsername, 0)

                If lUserKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.OverrideNull(lProjectKey, 0), 0, 0)
                    d.AddParameter("@UserKey", SqlDbType.Int, 16, u.OverrideNull(lUserKey, 0), 0, 0)
                    ' The HourlyRate parameter is sent as a database null rather than a number.
                    d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                    d.ExecNonQuery("sptAssignmentInsert")

                    If d.ReturnValue < 0 Then
                        bErr = True
                        appendError("Database Error occurred during insert of User: " & sUsername, "addTeam()", 0, "")
                    Else
                        oUser = New ASObject
                        oUser.Add("userID", sUsername)
                        oUser.Add("userKey", lUserKey)
                        ' Only users that were both valid and inserted are collected, and the list
                        ' is returned only when no name failed.
                        azUsers.Add(oUser)
                    End If
                Else
                    bErr = True
                    appendError("User ID is invalid for: " & sUsername, "addTeam()", 0, "")
                End If
            Next
        End If

        If bErr = True Then
            oResponse.Add("success", "false")

            writeResponseErrors(oResponse)

            writeToLog("----> " & oParm("method") & " completed unsuccessfully")
        Else
            oResponse.Add("success", "true")
            oResponse.Add("users", azUsers)

            writeToLog("----> " & oParm("method") & " completed")
        End If

        'Write Response Object.
        Response.Write(SerializeASObject(oResponse))
    End Sub

#End Region

#Region "Private Functions"

    'PURPOSE: Using a projectDataTable, load Custom Field Information for processing
    Private Function genCFData(ByVal arrCFData As System.Array) As ASObject
        ' Turns the template's custom field rows into one field set keyed "-1" with entityKey -1.
        ' Each row becomes an entry keyed by its FieldDefKey text, with inserted and dirty set.
        ' FieldSetKey and OwnerEntityKey come from the first row only, so all rows are taken to
        ' belong to that set.
        Dim oData As ASObject
        Dim oCFFields As New ASObject
        Dim oInfo As New ASObject
        Dim oCFData As New ASObject

        ' An empty input returns an empty object with no "-1" entry, which also keeps arrCFData(0)
        ' from being read when there are no rows.
        If arrCFData.Length = 0 Then Return oCFData

        For i As Integer = 0 To arrCFData.Length - 1
            oData = New ASObject
            oData.Add("fieldName", Nothing)
            oData.Add("fieldDefKey", u.OverrideBlank(arrCFData(i)("FieldDefKey"), 0, ""))
            oData.Add("fieldValue", u.OverrideBlank(arrCFData(i)("FieldValue")))
            ' The original value is set to the same value as the field value.
            oData.Add("originalFieldValue", u.OverrideBlank(arrCFData(i)("FieldValue")))
            oData.Add("valid", True)
            oData.Add("dirty", True)
            oData.Add("inserted", True)

            oCFFields.Add(u.OverrideBlank(arrCFData(i)("FieldDefKey"), 0, "").ToString, oData)
        Next

        oInfo.Add("deleted", False)
        oInfo.Add("entityKey", -1)
        oInfo.Add("fields", oCFFields)
        oInfo.Add("fieldSetKey", u.OverrideBlank(arrCFData(0)("FieldSetKey"), 0, ""))
        oInfo.Add("objectFieldSetKey", -1)
        oInfo.Add("ownerEntityKey", u.OverrideBlank(arrCFData(0)("OwnerEntityKey"), 0, ""))
        oInfo.Add("inserted", True)
        oInfo.Add("dirty", True)

        ' Both the key "-1" and entityKey -1 are used for the set, since it belongs to a project
        ' that has not been created yet.
        oCFData.Add("-1", oInfo)

        Return oCFData
    End Function

    'PURPOSE:           Write LineItem to log file    
    'PARAMETERS:        String
    'RETURNS:           nothing
    Private Sub writeToLog(ByVal apiMsg As String)
        ' The timestamp is taken before waiting on the lock, so a log line records when the call
        ' was made rather than when the lock was freed.
        Dim sNow As String = Now.ToString
        SyncLock logLock
            ' The file under the application's base folder is opened in append mode and closed on
            ' every call, so no handle stays open between requests.
            Dim sw As New StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\StaplegunAPI.txt", True)

            If apiMsg = "" Then
                sw.WriteLine(apiMsg)
            Else
                sw.WriteLine(apiGUID & ": " & sNow & ": " & apiMsg)
            End If

            sw.Close()
            sw = Nothing
        End SyncLock
    End Sub

    'PURPOSE:           Write Errors to Log File
    'PARAMETERS:        ASObject to be returned as Response Object for API
    'RETURNS:           nothing
    'NOTES:             Flourine may return an Array or an ArrayList object for this call
    Private Sub writeResponseErrors(ByVal response As ASObject)
        ' Stays Nothing when "errors" is neither an Array nor an ArrayList, and in that case
        ' nothing is logged.
        Dim oErrors As Array

        If TypeOf response("errors") Is Array Then
            oErrors = CType(response("errors"), Array)
        ElseIf TypeOf response("errors") Is ArrayList Then
            oErrors = CType(response("errors"), ArrayList).ToArray
        End If

        If oErrors Is Nothing = False Then
            For i As Integer = 0 To oErrors.Length - 1
                ' Only the "message" entry of each error is logged, each on its own line tagged
                ' with the request GUID.
                writeToLog(oErrors(i)("message"))
            Next
        End If
    End Sub

#End Region

End Class
End Namespace
