' Creates a new project from a remote request. It first checks the client, the
' one-project-per-request preference and any source project. It then inserts the project by one of
' two stored procedures: a copy procedure, which also runs when nothing is copied, or an
' entity-conversion procedure. It reads back the identity key and applies the full set of
' submitted fields through sptProjectUpdate. Around that update it copies specs, lead activities
' and assignments, reschedules the project, realigns recurring tasks, logs history and adds
' default team members. Every database call shares the helper d, so its parameters are cleared
' before each call. Failures append to the shared response and return early.
Imports Infragistics.WebUI.UltraWebTab
Imports Infragistics.Documents.Excel
Imports GALTEVIO.Framework
Imports System.Collections
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports MELVOTRO.Admin
Imports MELVOTRO.Campaigns
Imports MELVOTRO.Projects
Imports GALTEVIO.Framework.IncomeType
Imports WJApp.Modules.Projects

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Operations"
#Region "Projects"
#Region "Add"
#Region "Add"
    ''' <summary>
    ''' Returns the shared response carrying projectKey, projectNumber, projectFullName and, when
    ''' they apply, copyData and copyAttData. It ends with setResponse() once the update path has
    ''' run. Validation failures and negative procedure return values return the response early,
    ''' with the error appended and no further writes.
    ''' </summary>
    Function addNewProject(ByVal request As ASObject) As ASObject
        ' When request initialization fails, the response is returned as it stands and nothing
        ' touches the database.
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim oCF As New CFManager
        ' All project fields come from the "project" object of the request. Each read goes through
        ' OverrideBlank with a default, so an absent key falls back to 0, an empty string, 1 or
        ' -1, depending on the field.
        Dim parms As ASObject = Me.parms("project")
        Dim projectNumber As String = ""
        Dim errorMsg As String = ""
        Dim lboAddAssignment As Boolean = False
        ' When the request asks for AddRequestProject, addTask is switched off. addTask is later
        ' passed to copySpecs for both request specs and copied project specs.
        Dim addAssignment As Boolean = OverrideBlank(parms.Item("AddRequestProject"), False)
        Dim addTask As Boolean = True
        ' These two flags start from the form but may be replaced by the copy source's values
        ' below. DoNotPostWIP defaults to 1 only for a template: Template = 1 with no DoNotPostWIP
        ' gives 1, otherwise 0.
        Dim chargetimeanyone As Int16 = OverrideBlank(parms.Item("AnyoneChargeTime"), 0)
        Dim donotpostwip As Int16 = OverrideBlank(parms.Item("DoNotPostWIP"), If(OverrideBlank(parms.Item("Template"), 0) = 1, 1, 0))
        Dim RequiredCommentsOnTime As Int16 = 0
        Dim lboRequireCommentsOnTime As Boolean = False
        If addAssignment Then
            addTask = False
        End If
        Dim ow As New Functions

        ' Fixed at "Client" and only passed on to the two notification calls.
        Dim copyFromOption As String = "Client"
        ' 0 and 2 both mean "copy from a project number": 2 reads the template number and is
        ' rewritten to 0 before the insert. 1 skips the lookup and keeps the form's settings. Any
        ' other value leaves nothing to copy.
        Dim copyFrom As Int16 = OverrideBlank(parms.Item("CopyTasksFrom"), 0)
        Dim lnEstimateApprover As Long = 0
        Dim copyFromKey As Long = 0
        ' gvalues only serves as a presence check. The two settings are read again through
        ' gsettings, and both stay False when the group has no projectAdd settings.
        Dim gsettings As ASObject = getGroupSettings("projectAdd")
        Dim gvalues As ASObject = gsettings.Item("projectAdd")
        Dim addprimarycontact As Boolean = False
        Dim copyspecsheets As Boolean = False
        ' The DORLEMEX-Private entries trace each step, including each procedure's return value.
        ow.LogEvent(userKey, "DORLEMEX-Private", 0, "addNewProject", 0, "", "", "", 0)

        ' The client is checked only when one is given and the project is not an opportunity. The
        ' client row must belong to the current company and have BillableClient and ActiveClient
        ' equal to 1. Failing any one of the three rejects it with the same message.
        If OverrideBlank(parms.Item("ClientKey"), 0) > 0 And OverrideBlank(parms.Item("Opportunity"), 0) = 0 Then
            Dim r As DataRow = ow.GetCompanyRow(parms.Item("ClientKey"))
            If r Is Nothing Then
                appendError("Please select a valid client.")
                Return response
            ElseIf OverrideBlank(r.Item("OwnerCompanyKey"), 0) <> companyKey _
                Or OverrideBlank(r.Item("BillableClient"), 0) <> 1 _
                Or OverrideBlank(r.Item("ActiveClient"), 0) <> 1 Then
                appendError("Please select a valid client.")
                Return response
            End If
        End If

        If Not gvalues Is Nothing Then
            ' When settings exist, AddPrimaryContact defaults to off and CopySpecSheets defaults
            ' to on.
            addprimarycontact = DBBool(OverrideBlank(gsettings.Item("projectAdd")("AddPrimaryContact"), 0))
            copyspecsheets = DBBool(OverrideBlank(gsettings.Item("projectAdd")("CopySpecSheets"), 1))
        End If

        ' With the OneProjectAllowedPerRequest preference set to 1 and a request key present, any
        ' existing project row for that request blocks the add before any insert.
        If OverrideBlank(ow.GetPreference(companyKey, "OneProjectAllowedPerRequest"), 0) = 1 _
        And OverrideBlank(parms.Item("RequestKey"), 0) > 0 Then
            With d
                .RemoveParameters(False)
                .AddParameter("@RequestKey", parms.Item("RequestKey"))
                Dim requestProjectDT As DataTable = .ExecuteDataTable("sptRequestGetProjectList")
                If requestProjectDT.Rows.Count > 0 Then
                    appendError("Only one project per project request Is allowed.")
                    Return response
                End If
            End With
        End If

        ' Only when this customization is present is the client's RequireCommentsOnTime value
        ' carried into the update. Otherwise 0 is sent.
        If hasCustomization("ObvilixRequireComments") Then
            lboRequireCommentsOnTime = True
        End If

        If copyFrom <> 1 Then
            Dim copyFromValue As String = ""
            Select Case copyFrom
                ' Copying from a project takes the account manager as internal estimate approver.
                Case 0
                    copyFromValue = OverrideBlank(parms.Item("CopyProjectNumber"))
                    lnEstimateApprover = OverrideBlank(parms.Item("AccountManager"), 0)
                ' A template copy resets copyFrom to 0 so the insert procedure sees a plain copy,
                ' and it takes the approver from transaction preferences instead of the form.
                Case 2
                    copyFromValue = OverrideBlank(parms.Item("TemplateProjectNumber"))
                    copyFrom = 0
                    lnEstimateApprover = getEstimateApproverFromTransPrefs()
            End Select
            If Len(copyFromValue) > 0 Then
                ' The number is first resolved among projects of any status. If that yields 0, it
                ' is retried as a template, which covers templates picked from the templates page.
                ' Only when both lookups return 0 is the add rejected.
                copyFromKey = ow.ValidProject(companyKey, copyFromValue, userKey, ProjectActiveStatus.All, 0, 0, 0)
                If copyFromKey = 0 Then
                    copyFromKey = ow.ValidProject(companyKey, copyFromValue, userKey, ProjectActiveStatus.Template, True, 1, 0) 'This supports template from templates page
                    If copyFromKey = 0 Then
                        appendError("The project number to copy Is invalid")
                        Return response
                    End If
                End If
                ' A copied project keeps the source's AnyoneChargeTime and DoNotPostWIP, replacing
                ' whatever the form sent. A missing source value becomes 0.
                If copyFromKey > 0 Then
                    Dim copyFromRow As DataRow = ow.GetProjectRow(copyFromKey)
                    If Not copyFromRow Is Nothing Then
                        chargetimeanyone = OverrideBlank(copyFromRow.Item("AnyoneChargeTime"), 0)
                        donotpostwip = OverrideBlank(copyFromRow.Item("DoNotPostWIP"), 0)
                    End If
                End If
            End If
        Else
            ' Here DoNotPostWIP defaults to 0 even for templates, so a template added this way
            ' without DoNotPostWIP gets 0, not the 1 computed at declaration.
            chargetimeanyone = OverrideBlank(parms.Item("AnyoneChargeTime"), 0)
            donotpostwip = OverrideBlank(parms.Item("DoNotPostWIP"), 0)
            lnEstimateApprover = OverrideBlank(parms.Item("AccountManager"), 0)
        End If

        Dim lnRequestKey As Long = OverrideBlank(parms.Item("RequestKey"), 0)
        ' The requester is assigned later only if a request key also exists. addprimarycontact
        ' alone also sets this flag.
        If OverrideBlank(parms.Item("AddRequesterToProject"), 0) = 1 Or addprimarycontact Then
            lboAddAssignment = True
        End If
        ' For campaign segment conversions the entity key is forced to CampaignSegmentKey. For
        ' example, ConvertEntityKey 5 with CampaignSegmentKey 9 becomes 9, so the entity path
        ' converts the segment actually chosen.
        If OverrideBlank(parms.Item("ConvertEntity")) = "tCampaignSegment" Then
            If OverrideBlank(parms.Item("ConvertEntityKey"), 0) <> OverrideBlank(parms.Item("CampaignSegmentKey"), 0) Then
                parms.Item("ConvertEntityKey") = OverrideBlank(parms.Item("CampaignSegmentKey"), 0)
            End If
        End If
        ' Without an entity to convert, sptProjectCopy performs the insert. It is called even for
        ' a brand-new project, with @CopyProjectKey 0. Any entity key sends the add through
        ' sptProjectCopyEntity instead.
        If OverrideBlank(parms.Item("ConvertEntityKey"), 0) = 0 Then
            With d
                .RemoveParameters(False)
                .AddParameter("@UserKey", SqlDbType.Int, userKey)
                .AddParameter("@ProjectName", OverrideBlank(parms.Item("ProjectName")))
                .AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, OverrideBlank(parms.Item("ProjectNumber")))
                .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                .AddParameter("@ProjectStatusKey", SqlDbType.Int, OverrideBlank(parms.Item("ProjectStatusKey"), 0))
                .AddParameter("@ProjectTypeKey", SqlDbType.Int, OverrideBlank(parms.Item("ProjectTypeKey"), 0))
                .AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientDivisionKey"), 0), 0))
                .AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientProductKey"), 0), 0))
                .AddParameter("@OfficeKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("OfficeKey"), 0), 0))
                .AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("GLCompanyKey"), 0), 0))
                .AddParameter("@ClassKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClassKey"), 0), 0))
                .AddParameter("@ClientKey", SqlDbType.Int, OverrideBlank(parms.Item("ClientKey"), 0))
                .AddParameter("@RequestKey", SqlDbType.Int, DBValue(lnRequestKey, 0))
                .AddParameter("@CopyProjectKey", SqlDbType.Int, copyFromKey)
                .AddParameter("@CopyEstimate", SqlDbType.Int, OverrideBlank(parms.Item("CopyEstimate"), 0))
                .AddParameter("@CopyFrom", SqlDbType.Int, 16, copyFrom)
                ' The approver was chosen by the copy branch above: account manager, transaction
                ' preference or form value.
                .AddParameter("@EstimateInternalApprover", DBValue(lnEstimateApprover, 0))
                .AddParameter("@AccountManager", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("AccountManager"), 0), 0))
                .AddParameter("@TeamKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("TeamKey"), 0), 0))
                .AddParameter("@LeadKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("LeadKey"), 0), 0))
                .AddParameter("@ProjectColor", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms.Item("ProjectColor"), "")))
                .AddParameter("@ModelYear", SqlDbType.VarChar, 10, OverrideBlank(parms.Item("ModelYear")))
                .AddParameter("@CampaignKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("CampaignKey"), 0), 0))
                .AddParameter("@DefaultRetainerKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("DefaultRetainerKey"), 0), 0))
                .AddParameter("@Template", SqlDbType.Int, OverrideBlank(parms.Item("Template"), 0))
                .AddParameter("@Opportunity", SqlDbType.Int, OverrideBlank(parms.Item("Opportunity"), 0))
                .AddParameter("@Retainer", SqlDbType.Int, OverrideBlank(parms.Item("Retainer"), 0))
                .AddParameter("@RetainerKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("RetainerKey"), 0), 0))
                .AddParameter("@IsLegacy", 0)
                .AddParameter("@ProjectManager", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ProjectManager"), 0), 0))
                .AddParameter("@DoNotCopyAssignments", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("DoNotCopyAssignments"), 0), 0))
                ' The new project's key comes back through this identity output. It is read with
                ' GetIdentity after either insert path.
                .AddIdentity("@oIdentity")
                ow.LogEvent(userKey, "DORLEMEX-Private", 0, "sptProjectCopy", 0, "", "", "", 0)
                ' API callers use ExecNonQueryForAPI with 10 as its third argument. The
                ' galbetroSave customization switches them to the _OneTransaction variant of the
                ' procedure.
                If _forAPI Then
                    If hasCustomization("galbetroSave") Then
                        .ExecNonQueryForAPI("sptProjectCopy_OneTransaction", , 10)
                    Else
                        .ExecNonQueryForAPI("sptProjectCopy", , 10)
                    End If
                Else
                    .ExecNonQuery("sptProjectCopy")
                End If
                ow.LogEvent(userKey, "DORLEMEX-Private", 0, "sptProjectCopy return " & .ReturnValue.ToString, 0, "", "", "", 0)

                ' Negative return codes become errors. -7 is shifted to -207; every other negative
                ' code passes unchanged, so -3 stays -3. The entity path subtracts 100 instead,
                ' and the update subtracts 200.
                If .ReturnValue < 0 Then
                    If .ReturnValue = -7 Then  '------This should address duplicate number adding
                        appendError(.ReturnValue - 200)
                    Else
                        appendError(.ReturnValue)
                    End If
                    Return response
                End If

            End With
        Else
            With d
                .RemoveParameters(False)
                .AddParameter("@UserKey", SqlDbType.Int, userKey)
                .AddParameter("@ProjectName", OverrideBlank(parms.Item("ProjectName")))
                .AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, OverrideBlank(parms.Item("ProjectNumber")))
                .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                .AddParameter("@ProjectStatusKey", SqlDbType.Int, OverrideBlank(parms.Item("ProjectStatusKey"), 0))
                .AddParameter("@ProjectTypeKey", SqlDbType.Int, OverrideBlank(parms.Item("ProjectTypeKey"), 0))
                .AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientDivisionKey"), 0), 0))
                .AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientProductKey"), 0), 0))
                .AddParameter("@OfficeKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("OfficeKey"), 0), 0))
                .AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("GLCompanyKey"), 0), 0))
                .AddParameter("@ClassKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClassKey"), 0), 0))
                .AddParameter("@ClientKey", SqlDbType.Int, OverrideBlank(parms.Item("ClientKey"), 0))
                .AddParameter("@RequestKey", SqlDbType.Int, DBValue(lnRequestKey, 0))
                .AddParameter("@CopyProjectKey", SqlDbType.Int, copyFromKey)
                .AddParameter("@CopyEstimate", SqlDbType.Int, OverrideBlank(parms.Item("CopyEstimate"), 0))
                .AddParameter("@CopyFrom", SqlDbType.Int, 16, copyFrom)
                .AddParameter("@EstimateInternalApprover", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("AccountManager"), 0), 0))
                .AddParameter("@TeamKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("TeamKey"), 0), 0))
                .AddParameter("@LeadKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("LeadKey"), 0), 0))
                .AddParameter("@Entity", SqlDbType.VarChar, 50, OverrideBlank(parms.Item("ConvertEntity")))
                .AddParameter("@EntityKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ConvertEntityKey"), 0), 0))
                .AddParameter("@ProjectColor", SqlDbType.VarChar, 50, OverrideBlank(parms.Item("ProjectColor")))
                .AddParameter("@ModelYear", SqlDbType.VarChar, 10, OverrideBlank(parms.Item("ModelYear")))
                .AddParameter("@CampaignKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("CampaignKey"), 0), 0))
                .AddIdentity("@oIdentity")
                ow.LogEvent(userKey, "DORLEMEX-Private", 0, "sptProjectCopyEntity", 0, "", "", "", 0)
                .ExecNonQuery("sptProjectCopyEntity")
                ow.LogEvent(userKey, "DORLEMEX-Private", 0, "sptProjectCopyEntity Return value " & .ReturnValue.ToString, 0, "", "", "", 0)
                ' Entity conversion errors are offset by 100: a return of -4 is reported as -104.
                If .ReturnValue < 0 Then
                    appendError(.ReturnValue - 100)
                    Return response
                End If
                ' Converting a lead also writes an Opportunity history entry. It names the lead
                ' subject, the new project name and the client company.
                If OverrideBlank(parms.Item("ConvertEntity")) = "tLead" Then
                    ow.LogEvent(userKey, "Opportunity", OverrideBlank(parms.Item("ConvertEntityKey"), 0), "Converted To Project", 0, "Opportunity Subject  " & OverrideBlank(parms.Item("LeadSubject")) & " was converted to project name: " & OverrideBlank(parms.Item("ProjectName")), ow.GetCompanyName(OverrideBlank(parms.Item("ClientKey"), 0)))
                End If
            End With
        End If
        ' Reaching here means the insert returned a non-negative value. The identity output is the
        ' key used by every later step.
        Dim projectKey As Long = d.GetIdentity("@oIdentity")

        ' With this customization, sptProjectWebDavSafeFolders runs for the new project with
        ' @SelectValues 0 and @ReplaceProjectNameSpace 1.
        If hasCustomization("draraLixClientFolder") Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, , 0)
            d.AddParameter("@SelectValues", 0, , 0)
            d.AddParameter("@ReplaceProjectNameSpace", 1, , 0)
            d.ExecNonQuery("sptProjectWebDavSafeFolders")
        End If

        ' The key is placed in the response now, so it is still returned if later steps append
        ' errors.
        response("projectKey") = projectKey

        Dim leadKey As Long = OverrideBlank(parms.Item("LeadKey"), 0)
        ' A lead hands its specs, custom work type text and non-private activities to the project.
        ' The update and the link insert both filter on LeadKey, which the update leaves
        ' unchanged. Both therefore act on the same set of activities, and those activities become
        ' Diary entries linked to the project.
        If leadKey > 0 Then
            copySpecs("Lead", leadKey, projectKey)
            Dim sql As String = ""
            sql = "INSERT tWorkTypeCustom (Entity, EntityKey, WorkTypeKey, Subject, Description)" & _
                " SELECT 'tProject', " & projectKey & ", WorkTypeKey, Subject, Description" & _
                " FROM tWorkTypeCustom (nolock) WHERE Entity = 'tLead' AND EntityKey = " & leadKey
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            sql = "UPDATE tActivity SET ProjectKey = " & projectKey.ToString() & ", ActivityEntity = 'Diary' WHERE ISNULL(Private, 0) = 0 AND LeadKey = " & leadKey.ToString()
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            sql = "INSERT tActivityLink (ActivityKey, Entity, EntityKey) SELECT ActivityKey, 'tProject', " & projectKey.ToString()
            sql = sql & " FROM tActivity (NOLOCK) WHERE ISNULL(Private, 0) = 0 AND LeadKey = " & leadKey.ToString()
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

        End If

        ' Request specs are copied with addTask, which is False when the request asked for
        ' AddRequestProject.
        If lnRequestKey > 0 Then
            copySpecs("ProjectRequest", lnRequestKey, projectKey, addTask)
        End If

        ' CustomFieldKey is written directly only when the form flags UpdateCustomFieldKey = 1.
        If OverrideBlank(parms.Item("UpdateCustomFieldKey"), 0) = 1 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.text, "Update tProject Set CustomFieldKey = " & SQLkey(parms.Item("CustomFieldKey")) & " Where ProjectKey = " & projectKey, True)
        End If

        If copyFromKey > 0 Then

            ' Specs are copied from the source project only when the company preference
            ' DoNotCopySpecs is not 1 and the group setting CopySpecSheets is on.
            If OverrideBlank(ow.GetPreference(companyKey, "DoNotCopySpecs"), 0) <> 1 Then
                If copyspecsheets Then
                    copySpecs("Project", copyFromKey, projectKey, addTask)
                End If

            End If

            ' Assignments are copied unless DoNotCopyAssignments is 1. The same flag was also
            ' passed to sptProjectCopy.
            If OverrideBlank(parms.Item("DoNotCopyAssignments"), 0) = 0 Then
                copyAssignments(copyFromKey, projectKey)
            End If
        End If

        Dim projectRow As DataRow
        ' The project is reloaded to learn the number and office the insert stored. The update
        ' below sends that number back with the prefix, and the office becomes the copy
        ' destination.
        projectRow = ow.GetProjectRow(projectKey)
        Dim officeKey As Long = 0
        If Not projectRow Is Nothing Then
            projectNumber = OverrideNull(projectRow.Item("ProjectNumber")).Trim
            officeKey = OverrideNull(projectRow.Item("OfficeKey"), 0)
            response("projectNumber") = projectNumber
            ' For example, a project named "Brochure" stored as "1042" is returned as "Brochure -
            ' 1042".
            response("projectFullName") = projectRow.Item("ProjectName") + " - " + projectNumber
        End If


        ' This becomes the default NonBillable when the form sends none. A client whose
        ' DefaultProjectsNonBillable is 1 gives 1. A value of 0, or no client row, gives -1.
        Dim businessRelationship As Int16

        Dim companyRow As DataRow
        companyRow = ow.GetCompanyRow(OverrideBlank(parms.Item("ClientKey"), 0))
        If Not IsNothing(companyRow) Then
            businessRelationship = OverrideBlank(companyRow.Item("DefaultProjectsNonBillable"), 0)
            If businessRelationship = 0 Then
                businessRelationship = -1
            End If
        Else
            businessRelationship = -1
        End If

        ' No files are copied here; only the source, destination office and new project keys are
        ' returned in copyData. With WebDAV in use, copyData is set only when the source project's
        ' folder listing is non-empty. Without WebDAV it is always set.
        If copyFromKey > 0 And OverrideBlank(parms.Item("CopyFiles"), 0) = 1 Then 'Dev 2660
            Dim itm As GALTEVIO.Framework.WebDAV
            Dim folderList As Array

            Dim copyFiles As ASObject = New ASObject
            If ow.usingWebDAV(companyKey) Then
                itm = New GALTEVIO.Framework.WebDAV(userKey, _
                                                    companyKey, _
                                                    HttpContext.Current.Server, Nothing, _
                                                    copyFromKey, , _
                                                    0)
                folderList = itm.getFolderItems(, , True)
                If folderList.Length > 0 Then
                    copyFiles("copyProjectKey") = copyFromKey
                    copyFiles("destOfficeKey") = officeKey
                    copyFiles("projectKey") = projectKey
                    response("copyData") = copyFiles

                End If
            Else
                copyFiles("copyProjectKey") = copyFromKey
                copyFiles("destOfficeKey") = officeKey
                copyFiles("projectKey") = projectKey
                response("copyData") = copyFiles
            End If
        End If

        ' Errors appended by the copy helpers stop the add before the update, leaving the inserted
        ' project and its key in the response.
        If errorsExist() Then
            Return response
        End If


        Dim customertype As Integer = 0
        Dim forecastForceToFF As Long = 0
        ' Only a client selection brings in ForecastForceToFF and, under the customization above,
        ' RequireCommentsOnTime. Without a client both stay 0.
        If OverrideBlank(parms.Item("ClientKey"), 0) > 0 Then
            Dim client As DataRow = ow.GetCompanyRow(OverrideBlank(parms.Item("ClientKey"), 0))
            forecastForceToFF = OverrideBlank(client.Item("ForecastForceToFF"), 0)
            If lboRequireCommentsOnTime Then
                RequiredCommentsOnTime = OverrideBlank(client.Item("RequireCommentsOnTime"), 0)
            End If
        End If
        With d
            .RemoveParameters(False)
            .AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            .AddParameter("@ProjectName", OverrideBlank(parms.Item("ProjectName")))
            ' The stored number is resent with the form's prefix in front: prefix "AB-" and stored
            ' "1042" give "AB-1042".
            .AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, OverrideBlank(parms.Item("ProjectNumberPrefix")) & projectNumber)
            .AddParameter("@ProjectTypeKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ProjectTypeKey"), 0), 0))
            .AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientDivisionKey"), 0), 0))
            .AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientProductKey"), 0), 0))
            .AddParameter("@ClientKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClientKey"), 0), 0))
            .AddParameter("@CampaignKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("CampaignKey"), 0), 0))
            .AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, DBValue(OverrideBlank(parms.Item("ClientProjectNumber"))))
            .AddParameter("@RequestKey", SqlDbType.Int, DBValue(lnRequestKey, 0))
            ' The billing contact falls back to the request's RequestedByKey when none is given.
            .AddParameter("@BillingContact", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("BillingContact"), OverrideBlank(parms.Item("RequestedByKey"), 0)), 0))
            .AddParameter("@BillingManagerKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("BillingManagerKey"), 0), 0))
            .AddParameter("@CustomFieldKey", SqlDbType.Int, OverrideBlank(parms.Item("CustomFieldKey"), 0))
            .AddParameter("@OfficeKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("OfficeKey"), 0), 0))
            .AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("GLCompanyKey"), 0), 0))
            .AddParameter("@ClassKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ClassKey"), 0), 0))
            .AddParameter("@AccountManager", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("AccountManager"), 0), 0))
            .AddParameter("@Closed", OverrideBlank(parms.Item("Closed"), 0))
            .AddParameter("@ProjectStatusKey", SqlDbType.Int, OverrideBlank(parms.Item("ProjectStatusKey"), 0))
            .AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBValue(OverrideBlank(parms.Item("ProjectBillingStatusKey"), 0), 0))
            .AddParameter("@StatusNotes", DBValue(OverrideBlank(parms.Item("StatusNotes"))))
            .AddParameter("@DetailedNotes", DBValue(OverrideBlank(parms.Item("DetailedNotes"))))
            .AddParameter("@ClientNotes", DBValue(OverrideBlank(parms.Item("ClientNotes"))))
            .AddParameter("@Description", DBValue(OverrideBlank(parms.Item("Description"))))
            .AddParameter("@ImageFolderKey", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ImageFolderKey"), 0), 0))
            .AddParameter("@KeyPeople1", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople1"), 0))
            .AddParameter("@KeyPeople2", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople2"), 0))
            .AddParameter("@KeyPeople3", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople3"), 0))
            .AddParameter("@KeyPeople4", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople4"), 0))
            .AddParameter("@KeyPeople5", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople5"), 0))
            .AddParameter("@KeyPeople6", SqlDbType.Int, OverrideBlank(parms.Item("KeyPeople6"), 0))
            .AddParameter("@StartDate", SqlDbType.SmallDateTime, , DBDateValue(OverrideBlank(parms.Item("StartDate"))))
            .AddParameter("@CompleteDate", SqlDbType.SmallDateTime, , DBDateValue(OverrideBlank(parms.Item("CompleteDate"))))
            ' Working days default to Monday through Friday on and Saturday and Sunday off when
            ' the form omits them.
            .AddParameter("@WorkMon", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkMon"), 1)))
            .AddParameter("@WorkTue", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkTue"), 1)))
            .AddParameter("@WorkWed", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkWed"), 1)))
            .AddParameter("@WorkThur", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkThur"), 1)))
            .AddParameter("@WorkFri", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkFri"), 1)))
            .AddParameter("@WorkSat", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkSat"), 0)))
            .AddParameter("@WorkSun", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("WorkSun"), 0)))
            .AddParameter("@ScheduleDirection", SqlDbType.TinyInt, , OverrideBlank(parms.Item("ScheduleDirection"), 1))
            .AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, , DBDateValue(OverrideBlank(parms.Item("FlightStartDate"))))
            .AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, , DBDateValue(OverrideBlank(parms.Item("FlightEndDate"))))
            .AddParameter("@FlightInterval", SqlDbType.TinyInt, , DBValue(OverrideBlank(parms.Item("FlightInterval"), 0)))
            .AddParameter("@ProjectColor", SqlDbType.VarChar, 10, OverrideBlank(parms.Item("ProjectColor")))
            .AddParameter("@CampaignBudgetKey", OverrideBlank(parms.Item("CampaignBudgetKey"), 0))
            .AddParameter("@TeamKey", DBValue(OverrideBlank(parms.Item("TeamKey"), 0), 0))
            .AddParameter("@LeadKey", DBValue(OverrideBlank(parms.Item("LeadKey"), 0), 0))
            ' AutoIDTask falls back to the value the insert stored on the reloaded project row.
            .AddParameter("@AutoIDTask", OverrideBlank(parms.Item("AutoIDTask"), OverrideBlank(projectRow.Item("AutoIDTask"), 0)))
            .AddParameter("@SimpleSchedule", OverrideBlank(parms.Item("SimpleSchedule"), 0))
            .AddParameter("@CampaignSegmentKey", DBValue(OverrideBlank(parms.Item("CampaignSegmentKey"), 0), 0))
            .AddParameter("@NonBillable", OverrideBlank(parms.Item("NonBillable"), businessRelationship))
            .AddParameter("@BillingGroupKey", SqlDbType.Int, 16, DBValue(OverrideBlank(parms.Item("BillingGroupKey"), 0), 0))
            .AddParameter("@ModelYear", SqlDbType.VarChar, 10, OverrideBlank(parms.Item("ModelYear")))
            ' Template, ItemRateSheetKey, TitleRateSheetKey, TimeRateSheetKey and RetainerKey
            ' default to -1 rather than 0 when absent.
            .AddParameter("@Template", OverrideBlank(parms.Item("Template"), -1))
            ' A positive DefaultBillingMethod takes precedence over BillingMethod.
            If parms.Item("DefaultBillingMethod") > 0 Then
                .AddParameter("@BillingMethod", DBValue(parms.Item("DefaultBillingMethod")))
            Else
                .AddParameter("@BillingMethod", DBValue(parms.Item("BillingMethod")))
            End If
            .AddParameter("@LayoutKey", DBValue(parms.Item("LayoutKey")))
            .AddParameter("@GetMarkupFrom", DBValue(parms.Item("GetMarkupFrom")))
            .AddParameter("@GetRateFrom", DBValue(parms.Item("GetRateFrom")))
            .AddParameter("@ItemRateSheetKey", OverrideBlank(parms.Item("ItemRateSheetKey"), -1))
            .AddParameter("@DoNotPostWIP", donotpostwip)
            .AddParameter("@AnyoneChargeTime", chargetimeanyone)
            .AddParameter("@TitleRateSheetKey", OverrideBlank(parms.Item("TitleRateSheetKey"), -1))
            .AddParameter("@TimeRateSheetKey", OverrideBlank(parms.Item("TimeRateSheetKey"), -1))

            .AddParameter("@CurrencyID", DBValue(parms.Item("CurrencyID")))
            .AddParameter("@HourlyRate", DBValue(parms.Item("HourlyRate")))
            .AddParameter("@ExpensesNotIncluded", DBValue(parms.Item("ExpensesNotIncluded")))
            .AddParameter("@RetainerKey", OverrideBlank(parms.Item("RetainerKey"), -1))

            .AddParameter("@PlanningProject", OverrideBlank(parms.Item("PlanningProject"), 0))
            .AddParameter("@PlanningProjectKey", DBValue(OverrideBlank(parms.Item("PlanningProjectKey"), 0), 0))
            .AddParameter("@PlanningBillOption", DBValue(OverrideBlank(parms.Item("PlanningBillOption"), 0), 0))

            .AddParameter("@ProjectManager", SqlDbType.Int, DBValue(OverrideBlank(parms.Item("ProjectManager"), 0), 0))
            .AddParameter("@ForecastForceToFF", forecastForceToFF)
            .AddParameter("@RequireCommentsOnTimePj", RequiredCommentsOnTime)

            .AddParameter("@AvalaraTaxCodeKey", DBValue(OverrideBlank(parms.Item("AvalaraTaxCodeKey"), 0), 0))

            ' Only SQL errors about row size are caught and turned into a readable message. Every
            ' other exception is rethrown and ends the request.
            Try
                If _forAPI Then
                    .ExecNonQueryForAPI("sptProjectUpdate", , 10)
                Else
                    .ExecNonQuery("sptProjectUpdate")
                End If
            Catch ex As System.Exception
                errorMsg = ex.Message
                If InStr(errorMsg, "Cannot create a row of size") > 0 Then
                    errorMsg = "The information entered under the Status section is too large<br>"
                    errorMsg = errorMsg & "Please reduce the text in Comments & Notes and or " & OverrideBlank(Me.parms.Item("ClientLabel")) & " Status"
                Else
                    Throw ex
                End If

            End Try

            ' A caught row-size error is reported as -299. Otherwise negative update codes are
            ' offset by 200, so -5 becomes -205. Either way the follow-up steps in the Else branch
            ' are skipped.
            If .ReturnValue < 0 Or Len(errorMsg) > 0 Then
                If (Len(errorMsg) > 0) Then
                    appendError("-299")
                Else
                    appendError(.ReturnValue - 200)
                End If
            Else

                .RemoveParameters(False)
                ' Every estimate on the new project gets its PrimaryContactKey set from
                ' BillingContact. This covers estimates copied by the insert.
                .ExecNonQuery(CommandType.text, "UPDATE tEstimate SET PrimaryContactKey = BillingContact" & _
                                                " FROM tEstimate e (nolock) INNER JOIN tProject p (nolock) ON e.ProjectKey = p.ProjectKey" & _
                                                " WHERE p.ProjectKey = " & projectKey.ToString , True)

                ' Dates of tasks copied from the source are shifted for the new project before the
                ' project is rescheduled.
                If copyFromKey > 0 Then
                    .RemoveParameters(False)
                    .AddParameter("@ProjectKey", projectKey)
                    .AddParameter("@CopyProjectKey", copyFromKey)
                    .ExecNonQuery("sptProjectCopyTasksShiftDates")
                End If
                ow.RescheduleProject(projectKey, userKey, automationList)

                '---------Add Recurring Tasks from the master project specified in the RecurringParentKey field
                '---------in the rebuild section
                .RemoveParameters(False)
                .AddParameter("@ProjectKey", projectKey)
                ' The returned rows are grouped by RecurringParentKey, and rows with key 0 are
                ' dropped. Rows A and B under parent 10 and C under 12 give groups "10" [A, B] and
                ' "12" [C]. The first row of each group then carries the whole group in its
                ' recurringTasks item.
                Dim recurringParents As Array = MyBase.getArrayFromDataTable(.ExecuteDataTable("spScheduleGetRecurringTasks"), False)
                If Not recurringParents Is Nothing Then
                    Dim recurringChildren As ASObject = New ASObject
                    For Each recurringParent As ASObject In recurringParents
                        Dim recurringParentKey As Long = OverrideBlank(recurringParent.Item("RecurringParentKey"), 0)
                        If recurringParentKey > 0 Then
                            If recurringChildren.Item(recurringParentKey.ToString()) Is Nothing Then
                                recurringChildren.Item(recurringParentKey.ToString()) = New ArrayList
                            End If
                            recurringChildren.Item(recurringParentKey.ToString()).Add(recurringParent)
                        End If

                    Next

                    Dim parmArray As ArrayList = New ArrayList

                    Dim de As IDictionaryEnumerator = recurringChildren.GetEnumerator()

                    While (de.MoveNext())
                        Dim de1 As DictionaryEntry = de.Current()
                        Dim tasksList As ArrayList = de1.Value()
                        Dim newObj As ASObject = Nothing
                        Dim newTasks As ArrayList
                        For Each obj As ASObject In tasksList
                            If newObj Is Nothing Then
                                newObj = obj
                                newTasks = New ArrayList
                            End If
                            newTasks.Add(obj)
                        Next
                        newObj.Item("recurringTasks") = newTasks.ToArray()
                        parmArray.Add(newObj)
                    End While

                    ' Each group is validated against the project's work days and the company's
                    ' blockout days. Each task's PlanStart, PlanComplete and PlanDuration are then
                    ' written back to tTask one row at a time.
                    Dim parentProjectWorkdays As ASObject = ow.getProjectWorkDays(projectKey)
                    Dim blockoutdates As ASObject = GALTEVIO.Framework.TaskUserHour.getBlockoutDays(companyKey, userKey)
                    Dim objSchedule As Schedule = New Schedule()
                    Dim mySortableArray As Array = parmArray.ToArray()

                    For Each objRecurringParent As ASObject In mySortableArray
                        objSchedule.validateRecurringTasks(objRecurringParent, parentProjectWorkdays, blockoutdates)

                        Dim recurringTasksArrayList As ArrayList = objRecurringParent.Item("recurringTasks")

                        If Not recurringTasksArrayList Is Nothing Then
                            For Each rTask As ASObject In recurringTasksArrayList
                                Dim sql As String
                                sql = "UPDATE tTask SET PlanStart = '" & rTask.Item("PlanStart") & "', " & _
                                      "PlanComplete = '" & rTask.Item("PlanComplete") & "', " & _
                                      "PlanDuration = " & OverrideBlank(rTask.Item("PlanDuration"), 0) & _
                                      "WHERE TaskKey = " & OverrideBlank(rTask.Item("TaskKey"), 0)

                                d.RemoveParameters(False)
                                d.ExecNonQuery(CommandType.Text, sql, True)
                            Next
                        End If
                    Next

                End If


                ' Users are notified only for non-template projects.
                If OverrideBlank(parms.Item("Template"), 0) = 0 Then
                    notifyUsersOfAdd(projectKey, copyFromOption)
                End If
                ' For templates with ShowICTSetup on, TemplateGLCompanyKey is a comma list. "3,7"
                ' inserts access rows for GL companies 3 and 7. CInt throws on an entry that is
                ' not a number.
                If OverrideBlank(parms.Item("Template"), 0) = 1 And OverrideBlank(ow.GetPreference(companyKey, "ShowICTSetup"), 0) = 1 And OverrideBlank(parms.Item("TemplateGLCompanyKey")).Length > 0 Then
                    Dim GLCompanyList As Array = parms.Item("TemplateGLCompanyKey").ToString.Split(",")
                    If Not GLCompanyList Is Nothing Then
                        For I As Integer = 0 To GLCompanyList.Length - 1
                            d.RemoveParameters(False)
                            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                            d.AddParameter("@GLCompanyKey", SqlDbType.Int, CInt(GLCompanyList.GetValue(I)))
                            d.ExecNonQuery("sptTemplateGLCompanyAccessInsert")
                        Next
                    End If
                End If

                ' History is skipped for opportunities. The entry text says whether the project
                ' came from a template, a project or neither, depending on CopyTasksFromDesc.
                If OverrideBlank(parms.Item("Opportunity"), 0) = 0 Then
                    If copyFromKey > 0 Then
                        If parms.Item("CopyTasksFromDesc") = "Template" Then
                            ow.LogEvent(companyKey, userKey, "Project", projectKey, "Project Added", projectKey, "This project was created from template " & ow.GetProjectName(copyFromKey), projectNumber)
                        Else
                            ow.LogEvent(companyKey, userKey, "Project", projectKey, "Project Added", projectKey, "This project was created from project " & ow.GetProjectName(copyFromKey), projectNumber)
                        End If
                    Else
                        ow.LogEvent(companyKey, userKey, "Project", projectKey, "Project Added", projectKey, "This project was created", projectNumber)
                    End If
                End If
                addAutomationEvent("project", "projectAdded", projectKey)

                ' Custom field values are saved only when the request includes a CF object.
                If Not parms.Item("CF") Is Nothing Then
                    oCF.save(parms.Item("CF"), "Project", projectKey, userKey)
                End If

                ' The billing contact is assigned only when AssignBillingContact is 1 and a
                ' contact is given.
                If OverrideBlank(parms.Item("AssignBillingContact"), 0) = 1 And OverrideBlank(parms.Item("BillingContact"), 0) > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", projectKey)
                    d.AddParameter("@UserKey", OverrideBlank(parms.Item("BillingContact"), 0))
                    d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                    d.ExecNonQuery("sptAssignmentInsert")
                End If
                Dim reqObj As ASObject = New ASObject

                ' For requests, reqObj gets the project and request keys only when the request has
                ' attachments. Otherwise it stays empty.
                If lnRequestKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@AssociatedEntity", "ProjectRequest")
                    d.AddParameter("@EntityKey", lnRequestKey)
                    Dim files As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")
                    If files.Rows.Count > 0 Then
                        reqObj("projectKey") = projectKey
                        reqObj("requestKey") = lnRequestKey
                    End If
                End If

                'Assign User Key OFF Requested by field'
                Dim requesterKey As Long = OverrideBlank(parms.Item("RequesterKey"), 0)
                ' The requester is assigned when a request exists and either AddRequesterToProject
                ' or the primary-contact setting is on.
                If lnRequestKey > 0 And lboAddAssignment Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", projectKey)
                    d.AddParameter("@UserKey", requesterKey)
                    d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                    d.ExecNonQuery("sptAssignmentInsert")
                End If
                If lnRequestKey > 0 Then
                    Dim requestRow As DataRow = ow.GetProjectRequestRow(lnRequestKey)
                    If Not requestRow Is Nothing Then
                        ' The requester is emailed only when the request row has
                        ' EmailOnProjectCreate = 1 and a requester key is present.
                        If OverrideNull(requestRow.Item("EmailOnProjectCreate"), 0) = 1 And requesterKey > 0 Then
                            notifyRequesterOfAdd(projectKey, copyFromOption, requesterKey, OverrideNull(requestRow.Item("RequestID")))
                        End If
                    End If

                End If

                Dim billingcontactkey As Long = 0
                ' The primary contact is the form's billing contact, or else the client's
                ' PrimaryContact. Nothing is assigned when both are 0.
                If addprimarycontact Then
                    If OverrideBlank(parms.Item("BillingContact"), 0) > 0 Then
                        billingcontactkey = parms.Item("BillingContact")
                    Else
                        Dim clientRow As DataRow = ow.GetCompanyRow(OverrideBlank(parms.Item("ClientKey"), 0))
                        If Not clientRow Is Nothing Then
                            billingcontactkey = OverrideBlank(clientRow.Item("PrimaryContact"), 0)
                        End If

                    End If

                    If billingcontactkey > 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", projectKey)
                        d.AddParameter("@UserKey", billingcontactkey)
                        d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                        d.ExecNonQuery("sptAssignmentInsert")
                    End If

                End If

                ' A lead always sets the project and lead keys in reqObj. A request's keys set
                ' earlier stay beside them.
                If leadKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@AssociatedEntity", "Lead")
                    d.AddParameter("@EntityKey", leadKey)
                    Dim leadFiles As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")
                    reqObj("projectKey") = projectKey
                    reqObj("leadKey") = leadKey
                End If
                ' copyAttData is set on every successful update, possibly as an empty object.
                response("copyAttData") = reqObj

            End If

            '----Assign Account manager by default
            If OverrideBlank(parms.Item("AccountManager"), 0) > 0 Then
                ' This and the following default assignments run whether or not the update
                ' succeeded, since they sit outside its Else branch.
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", projectKey)
                d.AddParameter("@UserKey", OverrideBlank(parms.Item("AccountManager"), 0))
                d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                d.ExecNonQuery("sptAssignmentInsert")
            End If

            '----Assign Project Manager by default
            If OverrideBlank(parms.Item("ProjectManager"), 0) > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", projectKey)
                d.AddParameter("@UserKey", OverrideBlank(parms.Item("ProjectManager"), 0))
                d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                d.ExecNonQuery("sptAssignmentInsert")
            End If

            ' Every user attached to the project type is assigned, but only when the lookup
            ' reports rows through d.Populated.
            Dim projectTypeKey As Long = OverrideBlank(parms.Item("ProjectTypeKey"), 0)
            If projectTypeKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ProjectTypeKey", projectTypeKey)
                Dim ptusers As DataView = d.ExecuteDataView("sptProjectTypeUserGet")
                If d.Populated Then
                    Dim row As DataRowView
                    For Each row In ptusers
                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", projectKey)
                        d.AddParameter("@UserKey", OverrideBlank(row.Item("UserKey"), 0))
                        d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
                        d.ExecNonQuery("sptAssignmentInsert")
                    Next
                End If
            End If

            ' For API calls, each inserted split-billing line is stamped with the new key and
            ' saved through updateSplitBillingItems. The response is saved and restored around
            ' that call so the add's response is what gets returned.
            If _forAPI Then
                If Not IsNothing(parms.Item("SplitBillings")) Then
                    For lnI As Integer = 0 To parms.Item("SplitBillings")("insertedItems").length - 1
                        parms.Item("SplitBillings")("insertedItems")(lnI)("ProjectKey") = projectKey
                    Next
                    Dim oResponse As ASObject = response
                    Dim oRequest As New RemoteObjectRequest(companyKey, userKey)
                    oRequest.clearParams()
                    oRequest.addParam("lines", parms.Item("SplitBillings"))
                    updateSplitBillingItems(oRequest)
                    response = oResponse
                End If
            End If

            ' Rates are carried over only when both the new project and the source have
            ' GetRateFrom equal to 3, and a missing value counts as 4. Each active user on the
            ' source then has the HourlyRate stored on their matching assignment in the new
            ' project.
            If copyFromKey > 0 Then
                Dim ptProjectRow As DataRow
                Dim ptProjectCopyFromRow As DataRow
                ptProjectRow = ow.GetProjectRow(projectKey)
                ptProjectCopyFromRow = ow.GetProjectRow(copyFromKey)
                If OverrideBlank(ptProjectRow.Item("GetRateFrom"), 4) = 3 And OverrideBlank(ptProjectCopyFromRow.Item("GetRateFrom"), 4) = 3 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", copyFromKey)
                    Dim ptUsers As DataView = d.ExecuteDataView("spProjectLoadAssignedUsers")
                    Dim dr As DataRowView
                    If d.Populated Then
                        For Each dr In ptUsers
                            Dim asgnmtkey As Long
                            If OverrideBlank(dr.Item("UserActive"), 0) > 0 Then
                                d.RemoveParameters(False)
                                d.AddParameter("@ProjectKey", projectKey)
                                d.AddParameter("@UserKey", OverrideBlank(dr.Item("UserKey"), 0))
                                Dim assignmentRow As DataRow = d.ExecuteDataRow("sptAssignmentGetUser")
                                asgnmtkey = OverrideBlank(assignmentRow.Item("AssignmentKey"), 0)
                                If asgnmtkey > 0 Then
                                    d.RemoveParameters(False)
                                    d.AddParameter("@AssignmentKey", asgnmtkey)
                                    d.AddParameter("@HourlyRate", OverrideBlank(dr.Item("HourlyRate"), 0, "", numberFormat.Dollar))
                                    d.ExecNonQuery("sptAssignmentUpdate")
                                End If
                            End If

                        Next

                    End If
                End If
            End If


            ' Key people are overwritten from the client record. This replaces KeyPeople1 to
            ' KeyPeople6 sent through the update, so it must stay after that call.
            If OverrideBlank(parms.Item("ClientKey"), 0) > 0 Then
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, "UPDATE pt SET pt.KeyPeople1 = cl.KeyPeople1, pt.KeyPeople2 = cl.KeyPeople2, pt.KeyPeople3 = cl.KeyPeople3, pt.KeyPeople4 = cl.KeyPeople4, pt.KeyPeople5 = cl.KeyPeople5, pt.KeyPeople6 = cl.KeyPeople6  " & _
                                                "FROM tProject pt (nolock) INNER JOIN tCompany cl (nolock) ON pt.ClientKey = cl.CompanyKey " & _
                                                "WHERE pt.ProjectKey = " & projectKey.ToString & " AND cl.CompanyKey = " & SQLKey(parms.Item("ClientKey")), True)
            End If

            ' The default dashboard copy runs with copyFromKey even when it is 0.
            ow.CopyDefaultDash(companyKey, userKey, copyFromKey, projectKey)

            Return setResponse()
        End With
    End Function

#End Region
#End Region
#End Region
#End Region

End Class
End Namespace
