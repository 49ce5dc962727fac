' Turns a sales opportunity into either a project or a campaign, and copies related files
' afterwards, through three remote-callable handlers on the opportunity handler.
' createProjectOrCampaign reads the opportunity from the request parameters. It either assembles a
' project record and hands it to Projects.Setup.addNewProject, or runs the
' sptLeadConvertToCampaign stored procedure. It returns copyData and copyAttData descriptors in
' the response. The client is expected to send those descriptors back in later calls to
' copyProjectFiles and copyProjectAttFiles, which forward them to Projects.Setup. Each handler
' starts with initRequest, which fills parms, and ends with setResponse, which packages data and
' any appended errors.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework

Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' CreateType 1 (also the default when blank) builds a project, and any other value builds a
    ''' campaign. On success the new key is returned in data as projectKey or campaignKey.
    ''' </summary>
    Public Function createProjectOrCampaign(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it prepared is returned untouched and nothing is
        ' created.
        If initRequest(request, True, False) Then
            Dim theOpportunity As ASObject = parms("opportunity")
            Dim leadKey As Long = u.OverrideBlank(theOpportunity("LeadKey"), 0)
            Dim teamKey As Long = u.OverrideBlank(theOpportunity("TeamKey"), 0)
            Dim projectKey As Long = u.OverrideBlank(theOpportunity("ProjectKey"), 0)
            ' OverrideBlank substitutes the second argument for a blank value, so a request
            ' without CreateType creates a project.
            Dim createType As Long = u.OverrideBlank(theOpportunity("CreateType"), 1)

            Dim contactCompanyKey As Long = u.OverrideBlank(theOpportunity("ContactCompanyKey"), 0)
            Dim campaignName As String = u.OverrideBlank(theOpportunity("Subject"), "")
            Dim oppID As String = u.OverrideBlank(theOpportunity("LeadID"), "")
            Dim defaultStatusKey As Long = u.OverrideBlank(theOpportunity("ProjectStatusKey"), 0)
            Dim planningProject As Short = u.OverrideBlank(theOpportunity("PlanningProject"), 0)

            ' The lead access check runs before either branch, so a denied user creates neither a
            ' project nor a campaign.
            If Not checkAccess("tLead", leadKey) Then
                Return setResponseAccessDenied()
            End If
            If createType = 1 Then 'Create project
                ' Duplicate guard, applied only when a lead is given. Any tProject row for this
                ' lead with Opportunity = 1 means a project was already created from it, and the
                ' call returns with a row-level error.
                If leadKey > 0 Then
                    'Check if project already exists titled same as this oppty
                    Dim sql1 As String = "select ProjectKey from tProject (nolock) " & vbCrLf
                    sql1 &= " where LeadKey = " & leadKey & vbCrLf
                    sql1 &= " and Opportunity = 1 "
                    ' Clears parameters left on db by earlier commands, since the text query takes
                    ' none. The same reset precedes every db call below.
                    db.RemoveParameters()
                    Dim dv1 As DataView = db.ExecuteDataView(CommandType.Text, sql1)
                    If dv1.Count > 0 Then
                        appendError("This opportunity already has advanced features enabled.", "row")
                        Return setResponse()
                    End If
                End If

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ActiveOnly", 1)
                ' The first active status flagged IsDefault is remembered. With rows A (IsDefault
                ' 0) and B (IsDefault 1), selRow is B.
                Dim dv As DataView = db.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
                Dim selRow As DataRowView = Nothing
                For Each row In dv
                    If u.OverrideBlank(row("IsDefault"), 0) > 0 Then
                        selRow = row
                        Exit For
                    End If
                Next
                ' A status key sent by the client wins. Otherwise the flagged default is used, and
                ' if no row is flagged, the first status in the list.
                If defaultStatusKey = 0 Then 'Get default status
                    If selRow IsNot Nothing Then
                        defaultStatusKey = u.OverrideNull(selRow("ProjectStatusKey"), 0)
                    Else
                        defaultStatusKey = u.OverrideNull(dv(0)("ProjectStatusKey"), 0)
                    End If
                End If

                Dim p As New Projects.Setup
                Dim rorProject As New RemoteObjectRequest(companyKey, userKey)
                Dim proj As New ASObject
                Dim projData As New ASObject

                ' The subject becomes the project name, capped at 100 characters; a 130-character
                ' subject keeps its first 100.
                If Len(campaignName) > 100 Then
                    campaignName = campaignName.Substring(0, 100)
                End If

                projData("TemplateProjectNumber") = u.OverrideBlank(theOpportunity("ProjectNumber"), "")
                Dim myPrefs As ASObject = u.getASObjectFromDataRow([get].GetPreferenceRow(companyKey))
                Dim projNumSep As Object = myPrefs("ProjectNumSep")
                projData("NonBillable") = u.OverrideNull(myPrefs("OppProjectNonBillable"), 1)
                ' The number is wrapped in single-quote characters. With separator "-" and LeadID
                ' 1234 it becomes 'Oppty-1234', quotes included.
                projData("ProjectNumber") = "'Oppty" & projNumSep & u.OverrideBlank(theOpportunity("LeadID"), "") & "'"
                projData("ProjectNumberPrefix") = ""
                projData("ProjectName") = campaignName
                projData("ProjectStatusKey") = defaultStatusKey
                projData("LeadKey") = leadKey
                projData("GLCompanyKey") = u.OverrideBlank(theOpportunity("GLCompanyKey"), 0)
                projData("ProjectTypeKey") = u.OverrideBlank(theOpportunity("ProjectTypeKey"), 0)
                ' Opportunity = 1 is the flag the duplicate guard above searches for, so a second
                ' call for the same lead is refused.
                projData("Opportunity") = 1
                projData("DoNotPostWIP") = 1
                projData("ClientKey") = contactCompanyKey
                projData("AccountManager") = u.OverrideBlank(theOpportunity("AccountManagerKey"), 0)
                projData("BillingContact") = u.OverrideBlank(theOpportunity("ContactKey"), 0)
                projData("Description") = u.OverrideBlank(theOpportunity("Comments"), "")
                projData("ClientDivisionKey") = u.OverrideBlank(theOpportunity("ClientDivisionKey"), 0)
                projData("ClientProductKey") = u.OverrideBlank(theOpportunity("ClientProductKey"), 0)
                ' The estimated close date becomes the start date; a blank one falls back to
                ' today.
                If u.OverrideBlank(theOpportunity("EstCloseDate"), "").Length > 0 Then
                    projData("StartDate") = theOpportunity("EstCloseDate")
                Else
                    projData("StartDate") = Today
                End If
                ' Billing defaults from company preferences are applied only when the client
                ' company is not flagged as a billable client.
                If contactCompanyKey > 0 Then
                    Dim rowComp As DataRow = [get].GetCompanyRow(contactCompanyKey)
                    If u.OverrideNull(rowComp("BillableClient"), 0) = 0 Then
                        projData("DefaultBillingMethod") = u.OverrideNull(myPrefs("DefaultBillingMethod"), 0)
                        projData("ExpensesNotIncluded") = u.OverrideNull(myPrefs("DefaultExpensesNotIncluded"), 0)
                    End If
                End If

                ' Planning projects copy with CopyTasksFrom 1 and skip estimate and file copies,
                ' taking CompleteDate from the opportunity or today. Other projects use
                ' CopyTasksFrom 2 and copy both estimate and files.
                If planningProject = 1 Then
                    projData("CopyTasksFrom") = 1
                    projData("PlanningProject") = planningProject
                    projData("PlanningBillOption") = u.OverrideBlank(theOpportunity("PlanningBillOption"), 1)
                    If u.OverrideBlank(theOpportunity("CompleteDate"), "").Length > 0 Then
                        projData("CompleteDate") = theOpportunity("CompleteDate")
                    Else
                        projData("CompleteDate") = Today
                    End If
                    projData("CopyEstimate") = 0
                    projData("CopyFiles") = 0
                Else
                    projData("CopyTasksFrom") = 2
                    projData("CopyEstimate") = 1
                    projData("CopyFiles") = 1
                End If

                'cust fields
                Dim cf As New CFManager
                Dim cfKey As Long
                ' With a source project key, its basic row supplies work days, schedule, office,
                ' class and key people. Work days default to Monday–Friday when null. Nothing is
                ' copied when db.Populated reports no row.
                If projectKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("ProjectKey", projectKey)
                    db.AddParameter("@GetLockCompany", 0)
                    Dim projRow As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetBasic")
                    If db.Populated Then
                        projData("WorkMon") = u.OverrideNull(projRow("WorkMon"), 1)
                        projData("WorkTue") = u.OverrideNull(projRow("WorkTue"), 1)
                        projData("WorkWed") = u.OverrideNull(projRow("WorkWed"), 1)
                        projData("WorkThur") = u.OverrideNull(projRow("WorkThur"), 1)
                        projData("WorkFri") = u.OverrideNull(projRow("WorkFri"), 1)
                        projData("WorkSat") = u.OverrideNull(projRow("WorkSat"), 0)
                        projData("WorkSun") = u.OverrideNull(projRow("WorkSun"), 0)
                        ' The source project's description replaces the opportunity comments only
                        ' when it is non-empty.
                        If u.OverrideNull(projRow("Description"), "").Length > 0 Then
                            projData("Description") = u.OverrideNull(projRow("Description"))
                        End If

                        projData("ProjectTypeKey") = u.OverrideNull(projRow("ProjectTypeKey"), 0)
                        projData("ScheduleDirection") = 1
                        projData("SimpleSchedule") = u.OverrideNull(projRow("SimpleSchedule"), 0)
                        projData("OfficeKey") = u.OverrideNull(projRow("OfficeKey"), 0)
                        projData("ClassKey") = u.OverrideNull(projRow("ClassKey"), 0)
                        projData("AutoIDTask") = u.OverrideNull(projRow("AutoIDTask"), 0)
                        projData("FlightInterval") = 1
                        projData("KeyPeople1") = u.OverrideNull(projRow("KeyPeople1"), 0)
                        projData("KeyPeople2") = u.OverrideNull(projRow("KeyPeople2"), 0)
                        projData("KeyPeople3") = u.OverrideNull(projRow("KeyPeople3"), 0)
                        projData("KeyPeople4") = u.OverrideNull(projRow("KeyPeople4"), 0)
                        projData("KeyPeople5") = u.OverrideNull(projRow("KeyPeople5"), 0)
                        projData("KeyPeople6") = u.OverrideNull(projRow("KeyPeople6"), 0)
                        ' Custom field values are loaded for the project field set, preselecting
                        ' the source project's CustomFieldKey.
                        Dim selectedCFKey As Long = u.OverrideNull(projRow("CustomFieldKey"), 0)
                        cfKey = cf.getFieldSetKey("Project", companyKey)
                        projData("CF") = cf.loadCF(cfKey, selectedCFKey, False, userKey)
                    End If
                Else
                    ' Without a source project, a Monday–Friday week and preference defaults are
                    ' used, and custom fields load with no preselected key.
                    projData("WorkMon") = 1
                    projData("WorkTue") = 1
                    projData("WorkWed") = 1
                    projData("WorkThur") = 1
                    projData("WorkFri") = 1
                    projData("WorkSat") = 0
                    projData("WorkSun") = 0
                    projData("ScheduleDirection") = 1
                    Dim group As ASObject = getGroupSettings("projectAdd")
                    Dim defOfficeFromUser As Boolean = False
                    If group IsNot Nothing Then
                        defOfficeFromUser = u.DBBool(u.OverrideBlank(group("projectAdd")("DefaultOfficeFromUser"), 0))
                    End If
                    ' The office comes from the current user when preferences both use and
                    ' restrict to GL companies, or when the projectAdd group setting asks for it
                    ' and offices are in use. Otherwise it is 0.
                    If (u.OverrideBlank(myPrefs("UseGLCompany"), 0) And u.OverrideBlank(myPrefs("RestrictToGLCompany"), 0)) Or (defOfficeFromUser And u.OverrideBlank(myPrefs("UseOffice"), 0)) Then
                        Dim rowUser As DataRow = [get].GetUserRow(userKey)
                        projData("OfficeKey") = u.OverrideNull(rowUser("OfficeKey"), 0)
                    Else
                        projData("OfficeKey") = 0
                    End If
                    projData("SimpleSchedule") = u.OverrideNull(myPrefs("DefaultSimpleSchedule"), 0)
                    projData("AutoIDTask") = u.OverrideNull(myPrefs("DefaultAutoIDTask"), 0)
                    projData("FlightInterval") = 1

                    cfKey = cf.getFieldSetKey("Project", companyKey)
                    projData("CF") = cf.loadCF(cfKey, 0, False, userKey)
                End If


                ' A client company's OfficeKey and BillingManagerKey overwrite any office set
                ' above, even one taken from a source project. Its DefaultTeamKey is used only
                ' when no team was sent.
                projData("TeamKey") = teamKey
                If contactCompanyKey > 0 Then
                    Dim rowCompany As DataRow = [get].GetCompanyRow(contactCompanyKey)
                    If teamKey = 0 Then
                        projData("TeamKey") = u.OverrideBlank(rowCompany("DefaultTeamKey"), 0)
                    End If
                    projData("OfficeKey") = u.OverrideBlank(rowCompany("OfficeKey"), 0)
                    projData("BillingManagerKey") = u.OverrideBlank(rowCompany("BillingManagerKey"), 0)
                End If

                rorProject.clearParams()
                rorProject.addParam("project", projData)
                ' addNewProject receives the record under the "project" parameter. Its copyData,
                ' copyAttData and full name are passed straight through, so the client can call
                ' the copy handlers next.
                proj = p.addNewProject(rorProject)
                response("copyData") = proj("copyData")
                response("copyAttData") = proj("copyAttData")
                response("projectFullName") = proj("projectFullName")
                Dim newProjectKey As Long = u.OverrideBlank(proj("projectKey"), 0)
                ' projectKey is placed in data even when the nested call reported an error, in
                ' which case it is whatever the result held, or 0.
                data("projectKey") = newProjectKey

                ' Errors from the nested call are merged into this response. The log entry and the
                ' projectAdded automation event happen only when there is no error.
                Dim msg As String = getResponseErrorMessage(proj)
                If msg.Length > 0 Then
                    appendError(msg)
                Else
                    [get].LogEvent(companyKey, userKey, "Opportunity", leadKey, "Created project from opportunity", newProjectKey, "Advanced features enabled: Project created from opportunity " & oppID, oppID)
                    addAutomationEvent("project", "projectAdded", newProjectKey)
                End If
            Else 'Create campaign
                ' The campaign ID mirrors the project numbering as Oppty- plus LeadID, without
                ' quotes. A negative return value is an error code, appended as its text.
                db.RemoveParameters()
                db.AddParameter("@LeadKey", leadKey)
                db.AddParameter("@CampaignID", "Oppty-" & u.OverrideBlank(theOpportunity("LeadID"), ""))
                db.AddParameter("@CampaignName", campaignName)
                db.AddParameter("@CustomerID", DBNull.Value)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@LiveCampaign", 0)
                db.ExecNonQuery("sptLeadConvertToCampaign")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue.ToString)
                Else
                    ' A non-negative return value is the new campaign key. It drives the
                    ' notification, the log entry and the spec copy from the lead.
                    data("campaignKey") = db.ReturnValue
                    CommonObjects.Notifications.notifyNewCampaign(companyKey, userKey, userEmail, data("campaignKey"))
                    [get].LogEvent(companyKey, userKey, "Opportunity", leadKey, "Created campaign from opportunity", 0, "Advanced features enabled: Campaign created from opportunity " & oppID, oppID, "", db.ReturnValue)

                    Dim p As New Campaigns.Production
                    p.copySpecsToCampaign("Lead", leadKey, data("campaignKey"))

                    Dim copyAttData As New ASObject
                    ' copyAttData carries the campaign key negated, for example 57 becomes -57,
                    ' plus the lead key. This is the same shape copyProjectAttFiles expects from
                    ' the project branch. campaignFullName reads like "Oppty-1234 - Name".
                    If data("campaignKey") > 0 Then
                        copyAttData("projectKey") = data("campaignKey") * -1
                        copyAttData("leadKey") = leadKey
                        response("copyAttData") = copyAttData
                        data("campaignFullName") = "Oppty-" & u.OverrideBlank(theOpportunity("LeadID"), "") & " - " & campaignName
                    End If
                End If
            End If

            ' Returns data and any errors appended in either branch.
            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Second step after a project is created. It forwards the client's copyData to Projects.Setup
    ''' and merges any error message into this response.
    ''' </summary>
    Public Function copyProjectFiles(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) Then
            Dim fnc As New GALTEVIO.Framework.Functions
            Dim copyData As ASObject = parms("copyData")
            ' With no copyData, for example after a campaign was created, the call succeeds
            ' without doing anything.
            If copyData Is Nothing Then
                Return setResponse()
            End If

            Dim p As New Projects.Setup
            Dim ror As New RemoteObjectRequest(companyKey, userKey)
            Dim theResults As New ASObject
            ror.addParam("copyData", copyData)
            theResults = p.copyProjectFiles(ror)
            Dim msg As String = getResponseErrorMessage(theResults)
            If msg.Length > 0 Then
                appendError(msg)
            End If

            Return setResponse()
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Forwards copyAttData from either branch of createProjectOrCampaign to Projects.Setup. A
    ''' missing descriptor returns an empty success, and any nested error is merged.
    ''' </summary>
    Public Function copyProjectAttFiles(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) Then
            Dim copyAttData As ASObject = parms("copyAttData")
            If copyAttData Is Nothing Then
                Return setResponse()
            End If

            Dim p As New Projects.Setup
            Dim ror As New RemoteObjectRequest(companyKey, userKey)
            Dim theResults As New ASObject
            ror.addParam("copyAttData", copyAttData)
            theResults = p.copyProjectAttFiles(ror)
            Dim msg As String = getResponseErrorMessage(theResults)
            If msg.Length > 0 Then
                appendError(msg)
            End If

            Return setResponse()
        Else
            Return response
        End If
    End Function

End Class
End Namespace
