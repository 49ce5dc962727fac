' Serves remote requests about change requests raised against a project or a campaign. It covers
' loading and listing them, editing their fields, custom fields and spec sheets, moving them
' through an approval workflow (send, resend, approve, reject, cancel), and deleting them. Each
' request handler first calls initRequest, which fills the inherited parms, userKey, companyKey,
' data and response members, and then ends with setResponse or returns response. Every stored
' procedure call runs through one shared dal object, so each block clears its parameters before
' adding new ones. Approval moves go through ApprovalProcessV2App; getSubject builds mail
' subjects, callNotifyApprovers and NotifySender send the mail, and completion marks the change
' done and copies its attachments into the entity's folder.
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Common.ApprovalProcessV2
Imports System.Web
Imports WJAPP.Modules.CM
Imports System.Web.UI
Imports GALTEVIO.Framework.Common.ApprovalProcess
Imports GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType
Imports WJAPP.Framework.CommonObjects.ApprovalProcess

Namespace WJAPP.Modules.Projects
Public Class Change
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Status codes written to the change's Status column through updateChangeStatus. validEntity
    ''' counts a change as still open when Status &lt; 4, which covers NotSentForApproval,
    ''' SentForApproval and Rejected.
    ''' </summary>
    Enum changeStatus
        NotSentForApproval = 1
        SentForApproval = 2
        Rejected = 3
        Approved = 4
        Cancelled = 5
    End Enum
#Region "ChangeRequest"
    ''' <summary>
    ''' Overrides the default InitRequest
    ''' </summary>
    Public Overloads Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        'call the base function
        Return MyBase.initRequest(request, validateTicket, True)
    End Function
    ''' <summary>
    ''' Builds everything the change screen needs in one response: the change row with its folder
    ''' and custom fields, the project or campaign it belongs to, its approval steps with their
    ''' approvers and notify users, and its change definition.
    ''' </summary>
    Public Function loadChangeModule(ByVal request As ASObject) As ASObject
        Dim rights As Rights

        ' The overridden initRequest forces client-login validation on, so every handler in this
        ' class gets that check whatever it passes.
        If Not initRequest(request) Then Return response

        ' A missing or blank changeKey becomes 0. That key is then run through the same access
        ' check and lookups.
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")
        ' Access is granted if the user holds any of the listed view rights for this change.
        If Not checkAccess("tChange", changeKey, "cr_viewchanges,client_crview", True) Then Return setResponseAccessDenied()

        Dim Administrator As Integer = 0
        Dim modules As String = "cr_viewchanges,cr_addchanges,cr_editchanges,cr_deletechanges" & _
            ",client_cradd,client_credit,client_crdelete,client_praddnewspec" & _
            ",prjeditspecs,client_crview,useActivities"
        Dim enabledList As String = "Customizations"

        ' Package setup and WebDAV initialisation run only while the "loaded" flag is not yet set.
        ' This keeps repeat loads from redoing them.
        If Not loaded("loaded") Then
            packageSetup(data, "", modules, enabledList, "clientPortal")
            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If
        ' Rights are built only to read the Admin flag. The client receives it as 1 or 0 under
        ' "Administrator".
        rights = New Rights(userKey, companyKey, True)
        rights.loadPreferences(companyKey)
        If rights.Admin Then Administrator = 1
        data.Add("Administrator", Administrator)

        ' getData returns the change in table 0, the approval steps in table 1, the step approvers
        ' in table 2 and the step notify users in table 3. The code below relies on that order.
        Dim dset As DataSet = getData(changeKey)
        data("change") = u.getASObjectFromDataRow(dset.Tables(0))
        ' Campaign folders are addressed by the negated entity key, and project folders by the
        ' positive key. copyChangeAttachments uses the same convention, so a campaign with key 42
        ' uses folder key -42.
        If data("change")("Entity") = "campaign" Then
            data("change")("folderOptions") = GALTEVIO.Framework.WebDAVUtils.getFolder(request, companyKey, userKey, -data("change")("EntityKey"), "")
        Else
            data("change")("folderOptions") = GALTEVIO.Framework.WebDAVUtils.getFolder(request, companyKey, userKey, data("change")("EntityKey"), "")
        End If

        'get the custom fields
        Dim cf As New CFManager
        ' The change's own custom fields are loaded with field set 0, so the set comes from the
        ' CustomFieldKey record alone.
        data("change")("CF") = cf.loadCF(0, data("change")("CustomFieldKey"), False, userKey, "", False, 0)
        ' add in the approval tables
        Dim approvals As DataView = dset.Tables(1).DefaultView
        Dim notifies As DataView = dset.Tables(2).DefaultView
        Dim notifyEmails As DataView = dset.Tables(3).DefaultView
        ' The entity detail carries both the saved and the current custom field key of the entity.
        ' This lets the screen show entity field values as they stand on this change.
        Dim entityDetail As ASObject = loadSelectedEntity(data("change")("Entity"), data("change")("EntityKey"), changeKey, data("change")("EntityCustomFieldKey"), data("change")("EntityCurrentCustomFieldKey"))
        data("entityDetail") = entityDetail
        Dim steps As New ArrayList
        Dim approvalStepKey As Integer
        ' The rows are walked from the underlying table, not the view, because the view is only
        ' used to reach the same rows. The two child views are re-filtered for each step, so after
        ' ToTable they hold only that step's users.
        For Each rw As DataRow In approvals.Table.Rows
            approvalStepKey = rw("ApprovalStepKey")
            notifies.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
            notifyEmails.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
            ' A step with no time zone of its own takes the user's time zone. Its DueDate is then
            ' converted with the step's zone, while approver dates below always use the user's
            ' zone.
            rw("TimeZoneIndex") = u.OverrideNull(rw("TimeZoneIndex"), timeZoneIndex)
            If IsDate(u.OverrideNull(rw("DueDate"))) Then
                rw("DueDate") = u.ToLocalTime(rw("DueDate"), rw("TimeZoneIndex"), -1)
            End If
            ' Approver rows are edited in place through the filtered view. Because a row matches
            ' only the step key it carries, its dates are converted once, as long as step keys in
            ' table 1 are distinct.
            For Each rowView As DataRowView In notifies
                If u.OverrideBlank(rowView("DueDate")).Length > 0 Then
                    ' OriginalDueDate and DueDate both receive the same converted value. The same
                    ' holds for the reminder pair below, so the client starts with matching copies
                    ' it can compare after editing.
                    rowView("OriginalDueDate") = u.ToLocalTime(rowView("DueDate"), timeZoneIndex, -1)
                    rowView("DueDate") = u.ToLocalTime(rowView("DueDate"), timeZoneIndex, -1)
                End If
                If u.OverrideBlank(rowView("NextReminder")).Length > 0 Then
                    rowView("OriginalNextReminder") = u.ToLocalTime(rowView("NextReminder"), timeZoneIndex, -1)
                    rowView("NextReminder") = u.ToLocalTime(rowView("NextReminder"), timeZoneIndex, -1)
                End If
            Next
            ' Each step is sent as its own fields plus two arrays taken from the filtered views.
            ' These are ApprovalUsers from table 2 and NotifyUsers from table 3.
            Dim row As New ASObject
            row = getASObjectFromDataRow(rw)
            row.Add("ApprovalUsers", getArrayFromDataTable(notifies.ToTable))
            row.Add("NotifyUsers", getArrayFromDataTable(notifyEmails.ToTable))
            steps.Add(row)
        Next
        data.Add("steps", steps.ToArray)
        ' Takes the first row of the change definition named by the change's ChangeDefKey. A
        ' missing definition row would raise here.
        data("changeDef") = u.getASObjectFromDataRow(GetChangeDefInfo(data("change")("ChangeDefKey")).Rows(0))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Pushes a "changeUpdated" real-time event carrying only the change key. It is sent under
    ''' loggedUserKey so open screens can reload the change.
    ''' </summary>
    Private Sub changeUpdatedRTN(ByVal changeKey As Long)
        Dim data As New ASObject
        data("changeKey") = changeKey
        u.realTimeNotification(companyKey, loggedUserKey, "changeUpdated", data)
    End Sub
    ''' <summary>
    ''' Shared by loadChangeModule, loadChangeApprovalSteps and sendForApproval. The user key is
    ''' passed along with the change key.
    ''' </summary>
    Private Function getData(changeKey As Long) As DataSet
        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        dal.AddParameter("@UserKey", userKey)
        Return dal.ExecuteDataset("sptChangeGetApproval")
    End Function
    ''' <summary>
    ''' Loads the project or campaign the change is attached to, plus its custom fields, and returns
    ''' them in one object.
    ''' </summary>
    Private Function loadSelectedEntity(ByVal Entity As String, ByVal EntityKey As Long, ByVal ChangeKey As Long, entityCustomFieldKey As Long, entityCurrentCustomFieldKey As Long) As ASObject
        'get the custom fields
        Dim cf As New CFManager

        Dim EntityCustomFieldSetKey As Long
        Dim data As ASObject
        ' Only the exact string "Project" takes this branch. Any other entity value is treated as
        ' a campaign.
        If Entity = "Project" Then
            dal.RemoveParameters()
            dal.AddParameter("@ProjectKey", EntityKey)
            data = dal.ExecuteASObject("[sptProjectGet]")
            EntityCustomFieldSetKey = cf.getFieldSetKey("Project", companyKey)
        Else
            dal.RemoveParameters()
            dal.AddParameter("@CampaignKey", EntityKey)
            dal.AddParameter("@UserKey", userKey)
            data = dal.ExecuteASObject("[sptCampaignGet]")
            EntityCustomFieldSetKey = cf.getFieldSetKey("Campaign", companyKey)
        End If

        ' A null saved custom field key becomes 0. The current custom field key is passed as the
        ' last argument so both states of the entity's fields are loaded.
        Dim customFieldData As ASObject = cf.loadCF(EntityCustomFieldSetKey, u.OverrideNull(entityCustomFieldKey, 0), False, userKey, "", False, entityCurrentCustomFieldKey)
        data("CF") = customFieldData
        Return data
    End Function
    ''' <summary>
    ''' Returns the change row as a bare object instead of the usual response wrapper. The key is
    ''' read from "ChangeKey" with a capital C, unlike the other handlers.
    ''' </summary>
    Public Function getChangeByKey(request As Object) As ASObject
        If Not initRequest(request) Then Return response

        Dim changeKey As Long = parms("ChangeKey")
        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()

        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        Dim row As DataRow = dal.ExecuteDataRow("sptChangeGet")
        Dim data As ASObject = u.getASObjectFromDataRow(row)
        If Not IsNothing(row) Then
            ' Custom fields are loaded only when the change has a CustomFieldKey above 0.
            ' Otherwise the result has no "CF" entry.
            If u.OverrideBlank(row("CustomFieldKey"), 0, "") > 0 Then
                Dim cf = New CFManager
                data("CF") = cf.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey, "", False, 0)
            End If
        End If

        Return data
    End Function
    ''' <summary>
    ''' Get the list of change requests
    ''' </summary>
    Public Function sptChangeGetList(ByVal request As ASObject) As ASObject
        ' Lists the change requests of one project or campaign, with a flag saying whether a new
        ' one may be added. It also returns a summary of the entity in a shape shared by both
        ' kinds.
        If Not initRequest(request, True, True) Then Return response
        ' A missing entity defaults to "Project". Only the exact value "Campaign" takes the
        ' campaign path below.
        Dim entity As String = u.OverrideBlank(parms("entity"), "Project")
        Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0, "")

        Dim isCampaign As Boolean = False

        ' canAddChangeRequest is true only when the entity key is above 0 and no open change
        ' (Status 1–3) exists for it. See validEntity.
        Dim canAddChangeRequest As Boolean = validEntity(entityKey, entity)
        data("canAddChangeRequest") = canAddChangeRequest

        If entity = "Campaign" Then
            isCampaign = True
            If Not checkAccess("tCampaign", entityKey, "", True) Then Return setResponseAccessDenied()
        Else
            If Not checkAccess("tProject", entityKey, "", True) Then Return setResponseAccessDenied()
        End If

        ' Rights are set up only on the first load of the package.
        If Not loaded("loaded") Then
            packageSetup(data, "", "cr_viewchanges,cr_addchanges,cr_editchanges,cr_deletechanges" & _
            ",client_cradd,client_credit,client_crdelete")
        End If

        dal.RemoveParameters()
        dal.AddParameter("@CompanyKey", companyKey)
        dal.AddParameter("@EntityKey", entityKey)
        dal.AddParameter("@Entity", entity)
        addTable(dal.ExecuteDataTable("sptChangeGetList"), "changeRequests")

        ' Campaign and project rows use different column names. They are mapped onto common
        ' Entity, EntityKey, EntityNumber, EntityName, ClientName and ClientKey fields so the
        ' client can treat both alike.
        Dim dr As DataRow
        Dim entityData As New ASObject
        If isCampaign Then
            dr = f.GetCampaignRow(entityKey)
            entityData("Entity") = entity
            entityData("EntityKey") = dr("CampaignKey")
            entityData("EntityNumber") = dr("CampaignID")
            entityData("EntityName") = dr("CampaignName")
            entityData("ClientName") = dr("CompanyName")
            entityData("ClientKey") = dr("ClientKey")
            data("entityData") = entityData
        Else
            dr = f.GetProjectRow(entityKey)
            entityData("Entity") = entity
            entityData("EntityKey") = dr("ProjectKey")
            entityData("EntityNumber") = dr("ProjectNumber")
            entityData("EntityName") = dr("ProjectName")
            entityData("ClientName") = dr("ClientName")
            entityData("ClientKey") = dr("ClientKey")
            data("entityData") = entityData
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Get the list of spec sheets that are already attached to select change request
    ''' </summary>
    Public Function getSpecSheetList(ByVal request As ASObject) As ASObject
        ' Returns the spec sheets attached to one change, each with its custom field values.
        If Not initRequest(request) Then Return response
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")

        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        dal.AddParameter("@UserKey", userKey)
        Dim specsDt As DataTable = dal.ExecuteDataTable("sptSpecSheetGetChangeList")
        ' Creation and update dates are shifted to the user's time zone before being sent.
        u.TableToLocalTime(specsDt, "CreatedByDate,DateUpdated", timeZoneIndex)

        Dim customFieldManager As New CFManager
        Dim dr As DataRow
        Dim specAL As New ArrayList
        Dim spec As ASObject
        For Each dr In specsDt.Rows
            spec = New ASObject
            spec = u.getASObjectFromDataRow(dr)
            ' The revised custom field key is passed alongside the base key, so a revised spec
            ' returns both sets of field values. Null keys become 0.
            spec("CF") = customFieldManager.loadCF(dr("FieldSetKey"), u.OverrideNull(dr("CustomFieldKey"), 0), False, userKey, "", False, u.OverrideNull(dr("RevisedCustomFieldKey"), 0))
            specAL.Add(spec)
        Next
        data("specs") = specAL.ToArray

        ' The method stamps the end time and returns response directly instead of calling
        ' setResponse.
        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' gets all the active employees of the company.
    ''' DEPRECATED, REPLACE WITH CHANGEONLY
    ''' </summary>
    Public Function getEmails(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        ' A missing type defaults to 1 before being passed to sptUserGetListByType.
        Dim type As String = u.OverrideBlank(parms("type"), 1, "")

        dal.RemoveParameters()
        dal.AddParameter("@CompanyKey", companyKey)
        dal.AddParameter("@Type", type)
        addTable(dal.ExecuteDataTable("sptUserGetListByType"), "emails")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Passes 0 and 1 through unchanged and maps every other value to 0. For example, 1 gives 1,
    ''' while 2 or -1 give 0.
    ''' </summary>
    Public Function getActiveUserFlag(ByVal value As Integer) As Integer
        Select Case value
            Case 0
                Return 0
            Case 1
                Return 1
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Builds a mail subject for a change and an action word. A matching custom template from the
    ''' change definition wins; otherwise the subject is prefix + entity + " change request for " +
    ''' ID + " - " + subject. For example, action "approve" on project P100 version 3 with subject
    ''' "Logo" gives "APPROVED: Project change request for P100 (3)  - Logo".
    ''' </summary>
    Public Function getSubject(ByVal changeKey As Long, ByVal action As String, ByVal approval As ApprovalProcessV2) As String

        '### This function uses 3 string variables and returns one finished string 
        Dim subject As String = ""
        Dim prefix As String = ""
        Dim suffix As String = ""
        Dim ent As String

        'Get the change request
        Dim dal As New DAL
        ' A separate DAL instance is used here, so building a subject does not clear parameters
        ' that callers have set on the shared dal.
        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        Dim row As DataRow = dal.ExecuteDataRow("sptChangeGet")
        Dim useCustomEmailText As Boolean = False
        Dim customEmailText As String = ""
        Dim changeRequestSubject As String = u.OverrideBlank(row("Subject"), "")
        ' The ID is the entity number, then the version in brackets, then a trailing space. That
        ' trailing space is also what replaces @@CHANGEREQUESTID@@ in custom templates.
        Dim _changeRequestID As String = row("EntityNumber") & " (" & row("VersionNumber") & ") "
        If row("Entity") = "Project" Then
            ent = "Project"
        Else
            ent = "Campaign"
        End If

        ' If the change was not found, the subject stays empty. Actions not listed below leave the
        ' prefix empty.
        If dal.Populated Then
            Select Case action
                Case "approve"
                    prefix = "APPROVED: "
                    suffix = " has been "
                Case "complete"
                    ' Only complete, reject, newStep, send and sendNotify have custom templates. A
                    ' blank template falls back to the built prefix form.
                    If u.OverrideBlank(row("ApproveEmailSubject"), "").Length > 0 Then
                        customEmailText = u.OverrideBlank(row("ApproveEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", _changeRequestID)
                        useCustomEmailText = True
                    End If
                    prefix = "COMPLETED: "
                    suffix = " has been "
                Case "reject"
                    If u.OverrideBlank(row("RejectEmailSubject"), "").Length > 0 Then
                        customEmailText = u.OverrideBlank(row("RejectEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", _changeRequestID)
                        useCustomEmailText = True
                    End If
                    prefix = "DECLINED: "
                    suffix = " has been "
                Case "cancel"
                    prefix = "CANCELLED: "
                    suffix = " has been "
                Case "newStep"
                    If u.OverrideBlank(row("ApproveStepSubject"), "").Length > 0 Then
                        customEmailText = u.OverrideBlank(row("ApproveStepSubject"), "").Replace("@@CHANGEREQUESTID@@", _changeRequestID)
                        useCustomEmailText = True
                    End If
                    prefix = "STEP COMPLETED: "
                    suffix = " had a "
                Case "comment"
                    prefix = "COMMENT ADDED: "
                    suffix = " had a "
                Case "send"
                    If u.OverrideBlank(row("SendForApprovalEmailSubject"), "").Length > 0 Then
                        customEmailText = u.OverrideBlank(row("SendForApprovalEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", _changeRequestID)
                        useCustomEmailText = True
                    End If
                    prefix = "SENT TO YOU FOR APPROVAL: "
                    suffix = " has been "
                Case "sendNotify"
                    If u.OverrideBlank(row("ClientEmailSubject"), "").Length > 0 Then
                        customEmailText = u.OverrideBlank(row("ClientEmailSubject"), "").Replace("@@CHANGEREQUESTID@@", _changeRequestID)
                        useCustomEmailText = True
                    End If
                    prefix = "SENT OUT FOR APPROVAL: "
                    suffix = " has been "
            End Select


            ' A custom template replaces the whole subject, so the prefix and the change subject
            ' are not added to it.
            If useCustomEmailText Then
                subject = customEmailText
            Else
                subject = prefix & ent & " change request for " & _changeRequestID & " - " & changeRequestSubject
            End If
        End If
        Return subject
    End Function


    ''' <summary>
    ''' Retrieve the change defintion record
    ''' </summary>
    Private Function GetChangeDefInfo(ByVal changeDefKey As Long) As DataTable
        ' Returns a table that callers expect to hold a single definition row, with fields such as
        ' SendConfirmation and SendPRTeamNotify.
        dal.RemoveParameters()
        dal.AddParameter("@ChangeDefKey", changeDefKey)
        Return dal.ExecuteDataTable("sptChangeDefGet")
    End Function

    ''' <summary>
    ''' Reloads one spec sheet with its custom field values. updateSpec uses it to return the saved
    ''' sheet to the client.
    ''' </summary>
    Private Function loadSpecSheet(ByVal specSheetKey As Long) As ASObject
        dal.RemoveParameters()
        dal.AddParameter("@SpecSheetKey", u.OverrideBlank(specSheetKey, 0, ""))
        Dim data As ASObject = dal.ExecuteASObject("sptSpecSheetGet")
        Dim cfManager As New CFManager
        data("CF") = cfManager.loadCF(data("FieldSetKey"), u.OverrideNull(data("CustomFieldKey"), 0), False, userKey, "", False)
        Return data
    End Function

    ''' <summary>
    ''' Returns true only when the key is positive and no change for the entity has Status below 4.
    ''' Any entity value other than "Project" is counted as a campaign. For example, one change at
    ''' status 2 gives a count of 1 and returns false; one at status 4 gives 0 and returns true.
    ''' </summary>
    Private Function validEntity(entityKey As Long, entity As String) As Boolean
        Dim valid As Boolean = False
        Dim qry As String = ""
        Dim count As Integer = 0
        If entityKey > 0 Then
            dal.RemoveParameters()
            If entity = "Project" Then
                qry = "Select Count(*) From tChange (nolock) where EntityKey = " & entityKey.ToString & " And Entity = 'Project' And Status < 4"
            Else
                qry = "Select Count(*) From tChange (nolock) where EntityKey = " & entityKey.ToString & " And Entity = 'Campaign' And Status < 4"
            End If
            count = dal.ExecScalar(CommandType.Text, qry)
            If count = 0 Then valid = True
        End If
        Return valid
    End Function

#End Region

#Region "SpecSheet related"
    ''' <summary>
    ''' Lists spec sheets for an entity with their custom fields. Each is marked IsRevised = 0 so
    ''' the client can tell them apart from revised sheets.
    ''' </summary>
    Public Function loadApprovedSpecSheets(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim Entity As String = u.OverrideBlank(parms("entity"), "")
        Dim EntityKey As Long = u.OverrideBlank(parms("entityKey"), 0, "")

        dal.RemoveParameters()
        dal.AddParameter("@Entity", Entity)
        dal.AddParameter("@EntityKey", EntityKey)
        dal.AddParameter("@UserKey", userKey)
        Dim specTable As DataTable = dal.ExecuteDataTable("sptSpecSheetGetList")

        Dim cf As New CFManager
        Dim specs As New ArrayList
        Dim specsR As New ArrayList
        Dim specSheet As ASObject
        For Each row As DataRow In specTable.Rows
            specSheet = New ASObject
            specSheet = u.getASObjectFromDataRow(row)
            specSheet("IsRevised") = 0
            specSheet("CF") = cf.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
            specs.Add(specSheet)
        Next

        data("specs") = specs.ToArray
        setEndTime()
        Return response
    End Function
#End Region

#Region "Change Approval Assigned Users"
    ''' <summary>
    ''' Rebuilds only the approval step structure made by loadChangeModule, using the same date
    ''' conversion rules. The change, entity and definition data are left out.
    ''' </summary>
    Public Function loadChangeApprovalSteps(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")

        Dim dset As DataSet = getData(changeKey)
        Dim steps As New ArrayList

        Dim approvals As DataView = dset.Tables(1).DefaultView
        Dim notifies As DataView = dset.Tables(2).DefaultView
        Dim notifyEmails As DataView = dset.Tables(3).DefaultView
        Dim approvalStepKey As Integer
        For Each rw As DataRow In approvals.Table.Rows
            approvalStepKey = rw("ApprovalStepKey")
            notifies.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
            notifyEmails.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
            rw("TimeZoneIndex") = u.OverrideNull(rw("TimeZoneIndex"), timeZoneIndex)
            If IsDate(u.OverrideNull(rw("DueDate"))) Then
                rw("DueDate") = u.ToLocalTime(rw("DueDate"), rw("TimeZoneIndex"), -1)
            End If
            For Each rowView As DataRowView In notifies
                If u.OverrideBlank(rowView("DueDate")).Length > 0 Then
                    rowView("OriginalDueDate") = u.ToLocalTime(rowView("DueDate"), timeZoneIndex, -1)
                    rowView("DueDate") = u.ToLocalTime(rowView("DueDate"), timeZoneIndex, -1)
                End If
                If u.OverrideBlank(rowView("NextReminder")).Length > 0 Then
                    rowView("OriginalNextReminder") = u.ToLocalTime(rowView("NextReminder"), timeZoneIndex, -1)
                    rowView("NextReminder") = u.ToLocalTime(rowView("NextReminder"), timeZoneIndex, -1)
                End If
            Next
            Dim row As New ASObject
            row = getASObjectFromDataRow(rw)
            row.Add("ApprovalUsers", getArrayFromDataTable(notifies.ToTable))
            row.Add("NotifyUsers", getArrayFromDataTable(notifyEmails.ToTable))
            steps.Add(row)
        Next

        data.Add("steps", steps.ToArray)

        Return response
    End Function
#End Region


#Region "Change Conversation Count"
    Public Function getConversationCount(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim ChangeKey As Long = u.OverrideBlank(parms("ChangeKey"), 0, "")

        'check the access
        If Not checkAccess("tChange", ChangeKey) Then Return setResponseAccessDenied()

        Dim act As New Activity
        ' The result is stored in the inherited dt member and not in a local variable.
        dt = act.getConversationsForEntity("tChange", ChangeKey)

        Dim dv As New DataView(dt)
        ' Client and vendor logins count only conversations marked VisibleToClient = 1. Staff
        ' count all top-level ones.
        If isClientVendorLogin Then
            dv.RowFilter = "ParentActivityKey = 0 and VisibleToClient = 1 and ActivityEntity <> 'ToDo'"
        Else
            dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"
        End If
        data.Add("conversationCount", dv.Count)

        Return setResponse()
    End Function
#End Region
#Region "Change  CRUD"

    ''' <summary>
    ''' Update the change request
    ''' </summary>
    Public Function updateChangeRequest(ByVal request As ASObject) As ASObject
        ' Saves the edited change fields and its custom fields, logs each changed custom field,
        ' and raises the change-updated event.
        If Not initRequest(request) Then Return response
        Dim changeRequest As Object = parms("changeRequest")
        Dim changeKey As Long = u.OverrideBlank(changeRequest("ChangeKey"), 0, "")

        Dim entityKey0 As Long = u.OverrideBlank(changeRequest("EntityKey"), 0, "")
        Dim entity0 As String = u.OverrideBlank(changeRequest("Entity"), "")
        Dim descriptionChanged As Boolean
        descriptionChanged = True

        Dim cfManager As New CFManager

        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()

        ' The row is read before the update, so the VersionNumber written to the log is the one
        ' from before the save.
        Dim dr0 As DataRow = f.GetChangeRequestRow(changeKey)
        ' The core fields are written only when the custom field values pass validation. If they
        ' fail, each validation message is appended as a row error.
        If cfManager.validate(changeRequest("CF")) Then

            dal.RemoveParameters()
            dal.AddParameter("@ChangeKey", changeKey)
            dal.AddParameter("@UserKey", userKey)
            dal.AddParameter("@CompanyKey", companyKey)
            dal.AddParameter("@ClientKey", u.OverrideBlank(changeRequest("ClientKey"), 0, ""))
            dal.AddParameter("@Subject", u.OverrideBlank(changeRequest("Subject")))
            dal.AddParameter("@Description", u.OverrideBlank(changeRequest("Description")))
            dal.AddParameter("@Entity", u.OverrideBlank(changeRequest("Entity")))
            dal.AddParameter("@EntityKey", u.OverrideBlank(changeRequest("EntityKey"), 0, ""))
            ' A missing status is sent as 1, which is NotSentForApproval.
            dal.AddParameter("@Status", u.OverrideBlank(changeRequest("Status"), 1, ""))
            dal.AddParameter("@DateCompleted", u.DBValue(u.OverrideBlank(changeRequest("DateCompleted"), "")))
            dal.AddParameter("@RequestedBy", u.OverrideBlank(changeRequest("RequestedBy")))
            dal.AddParameter("@RequestedByKey", u.OverrideBlank(changeRequest("RequestedByKey"), 0, ""))
            dal.AddParameter("@NotifyEmail", u.OverrideBlank(changeRequest("NotifyEmail")))
            dal.AddParameter("@AttachmentFolder", u.OverrideBlank(changeRequest("AttachmentFolder")))
            dal.ExecNonQuery("sptChangeUpdate")
            ' A return of -1 from the update is reported as error "-2" and stops the method before
            ' custom fields are saved. Other negative returns fall through.
            If dal.ReturnValue < 0 Then
                If dal.ReturnValue = -1 Then
                    appendError("-2")
                    Return setResponse()
                End If
            End If
        Else
            For Each errorItem As ASObject In cfManager.errors
                appendError(errorItem("message"), "row")
            Next
        End If
        ' Custom field saving and change logging run whether or not validation passed.
        ' changedValues supplies one log entry per changed field.
        cfManager.save(changeRequest("CF"), "Change", changeKey, userKey)
        For Each r As String In cfManager.changedValues
            f.LogEvent(companyKey, userKey, "Change Request", changeKey, "CF_Field Updated", 0, r, dr0("VersionNumber"))
        Next

        changeUpdatedRTN(changeKey)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts or updates one approval step from the client's step data and returns the step's key.
    ''' The step is always stored under the entity name "ProjectRequest".
    ''' </summary>
    Public Function updateStep(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Client and vendor logins may not edit steps.
        If isClientVendorLogin Then Return setResponseAccessDenied()

        Dim stepData As New ASObject
        stepData = parms("Data")
        ' A key below 1 means a new step. For example, ApprovalStepKey 0 inserts, and the identity
        ' output (say 57) is written back so the response returns 57.
        If stepData("ApprovalStepKey") < 1 Then
            'Insert Step
            dal.RemoveParameters()
            dal.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
            dal.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            dal.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(stepData("EntityKey"), 0, ""))
            dal.AddParameter("@Subject", u.OverrideBlank(stepData("Subject")))
            dal.AddParameter("@Action", SqlDbType.SmallInt, 16, u.OverrideBlank(stepData("Action"), 0, ""))
            dal.AddParameter("@Instructions", u.OverrideBlank(stepData("Instructions")))
            dal.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("EnableRouting"), 0, ""))
            dal.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("AllApprove"), 0, ""))
            dal.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.OverrideBlank(stepData("DaysToApprove"), 0, ""))
            dal.AddParameter("@Internal", SqlDbType.Int, 16, u.OverrideBlank(stepData("Internal"), 0, ""))
            dal.AddParameter("@Pause", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("Pause"), 0, ""))
            dal.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("LoginRequired"), 0, ""))
            dal.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("SendReminder"), 0, ""))
            dal.AddParameter("@DueDate", SqlDbType.DateTime, u.DBValue(stepData("DueDate")))
            dal.AddParameter("@ReminderType", SqlDbType.TinyInt, u.OverrideBlank(stepData("ReminderType"), 0, ""))
            dal.AddParameter("@ReminderInterval", SqlDbType.Int, u.OverrideBlank(stepData("ReminderInterval"), 0, ""))
            dal.AddParameter("@TimeZoneIndex", SqlDbType.Int, u.OverrideBlank(stepData("TimeZoneIndex"), 0, ""))

            ' The new key comes back in the @oIdentity output parameter. If it is null, the step
            ' key falls back to 0.
            dal.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            dal.ExecNonQuery("sptApprovalStepInsert")

            If dal.ReturnValue < 0 Then
                If dal.ReturnValue = -1 Then appendError("-1")
            End If
            ' Insert failures report "-1" and update failures report "-3". Both only apply when
            ' the procedure returns exactly -1.
            stepData("ApprovalStepKey") = u.OverrideBlank(dal.GetParameterValue("@oIdentity"), 0, "")
        Else
            'Update Step
            dal.RemoveParameters()
            dal.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(stepData("ApprovalStepKey")))
            dal.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
            dal.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            dal.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(stepData("EntityKey"), 0, ""))
            dal.AddParameter("@Subject", u.OverrideBlank(stepData("Subject")))
            dal.AddParameter("@Action", SqlDbType.SmallInt, 16, u.OverrideBlank(stepData("Action"), 0, ""))
            dal.AddParameter("@Instructions", u.OverrideBlank(stepData("Instructions")))
            dal.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("EnableRouting"), 0, ""))
            dal.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("AllApprove"), 0, ""))
            dal.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.OverrideBlank(stepData("DaysToApprove"), 0, ""))
            dal.AddParameter("@Internal", SqlDbType.Int, 16, u.OverrideBlank(stepData("Internal"), 0, ""))
            dal.AddParameter("@Pause", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("Pause"), 0, ""))
            dal.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("LoginRequired"), 0, ""))
            dal.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, u.OverrideBlank(stepData("SendReminder"), 0, ""))
            dal.AddParameter("@DueDate", SqlDbType.DateTime, u.DBValue(stepData("DueDate")))
            dal.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, u.DBValue(stepData("ReminderType")))
            dal.AddParameter("@ReminderInterval", SqlDbType.Int, 16, u.DBValue(stepData("ReminderInterval")))
            dal.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(stepData("TimeZoneIndex")))

            dal.ExecNonQuery("sptApprovalStepUpdate")
            If dal.ReturnValue < 0 Then
                If dal.ReturnValue = -1 Then appendError("-3")
            End If
        End If
        ' On update, the key sent in by the client is echoed back unchanged.
        data.Add("approvalStepKey", stepData("ApprovalStepKey"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Records the current user's approval on the change and reacts to the resulting move status.
    ''' It sends the right notifications, and when the last step completes it marks the change
    ''' completed and copies its attachments.
    ''' </summary>
    Public Function approveChange(ByVal request As ASObject) As ASObject
        Dim ps As New DBSession

        If Not initRequest(request) Then Return response

        Dim fw As New Functions
        ps.Load("user", userKey)
        Dim appP As New ApprovalProcessV2App
        Dim status As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus

        Dim changeData As New ASObject
        Dim isComplete As Boolean = False
        changeData = parms("changeData")
        Dim changeKey = u.OverrideBlank(changeData("ChangeKey"), 0, "")
        Dim ChangeDefKey As Long = u.OverrideBlank(changeData("ChangeDefKey"), 0, "")
        Dim comments = u.OverrideBlank(parms("comments"), "")
        Dim customMessage As String
        Dim appStepKey As Long
        Dim changeDef As ASObject

        ' The acting user is passed as both approver and recorded user, and the user name comes
        ' from the loaded session. The returned MoveStatus decides every branch below.
        status = appP.Approve(changeKey, ApprovalProcessV2.ActionType.Approve, comments, "", userKey, userKey, ps.UserName, 0, "tChange")
        ' The real-time event is raised right after the approval is recorded and before any mail
        ' is sent.
        changeUpdatedRTN(changeKey)

        Dim crDr As DataRow

        changeDef = u.getASObjectFromDataRow(GetChangeDefInfo(ChangeDefKey))
        crDr = fw.GetChangeRequestRow(changeKey)
        Dim changeRequestSubject As String = u.OverrideBlank(crDr("Subject"), "")
        ' FullyComplete means no steps remain. This branch returns without setting changeComplete,
        ' while the other branch sets it to False.
        If status = ApprovalProcessV2.MoveStatus.FullyComplete Then
            isComplete = True
            customMessage = getSubject(changeKey, "complete", appP)
            appP.NotifyNotifyUsers("tChange", changeKey, "complete", ps, comments, customMessage, , status)
            ' A confirmation goes to the requester's NotifyEmail only when the definition has
            ' SendConfirmation = 1 and the address is a valid email.
            If u.OverrideBlank(changeDef("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                appStepKey = appP.GetCurrentApprovalStepKey
                NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, 0, changeRequestSubject, comments)
            End If
            ' For projects whose definition has SendPRTeamNotify = 1, every assigned project user
            ' with a valid email is told of completion.
            If (u.OverrideBlank(changeDef("SendPRTeamNotify"), 0, "") = 1 And changeData("Entity") = "Project") Then
                dal.RemoveParameters()
                dal.AddParameter("@ProjectKey", SqlDbType.Int, changeData("EntityKey"))
                Dim dt As DataTable = dal.ExecuteDataTable("spProjectLoadAssignedUsers")
                Dim changeName As String = u.OverrideBlank(crDr("Subject"), "")
                Dim changeRequestNumber As String = crDr("EntityNumber") & " (" & crDr("VersionNumber") & ") "
                ' This fixed subject replaces the template subject for team mail. For example,
                ' "P100 (3) " and "Logo" give "A project change request for P100 (3)  Logo has
                ' been (COMPLETED)".
                customMessage = "A project change request for " + changeRequestNumber + " " + changeName + " has been (COMPLETED)"
                For Each s As Object In dt.Rows
                    If u.ValidateEMail(u.OverrideBlank(s("Email"), "")) Then
                        Me.NotifySender(customMessage, s("Email"), changeKey, 2, 0, "", changeName)
                    End If
                Next
            End If
            ' The change is marked completed only after all completion mail has been sent.
            dal.RemoveParameters()
            dal.AddParameter("@ChangeKey", changeKey)
            dal.AddParameter("@UserKey", userKey)
            dal.ExecNonQuery("sptChangeMarkCompleted")

            ' Completion copies the change's attachments into the project or campaign folder.
            copyChangeAttachments(changeKey, changeData("Entity"), changeData("EntityKey"))
            Return setResponse()
        Else
            ' Every status other than Moved, FullyComplete included, sends the "approve" notice to
            ' notify users. Moved sends "newStep" instead.
            If status <> ApprovalProcessV2.MoveStatus.Moved Then
                customMessage = getSubject(changeKey, "approve", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "approve", ps, comments, customMessage, , status)
            End If

            ' When the change moved to another step, notify users get a step-completed notice, and
            ' then the approvers of the current step are asked to approve.
            If status = ApprovalProcessV2.MoveStatus.Moved Then
                customMessage = getSubject(changeKey, "newStep", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "newStep", ps, comments, customMessage, , 0)
                customMessage = getSubject(changeKey, "send", appP)
                ' The current step is reloaded before the approvers are notified, so the mail goes
                ' to the step the change now sits on.
                appP.GetCurrentStep(changeKey, "tChange")
                callNotifyApprovers(appP, "tChange", changeKey, "send", ps, comments, customMessage)
            End If
            If status = ApprovalProcessV2.MoveStatus.newStep Then
                customMessage = getSubject(changeKey, "send", appP)
                appP.GetCurrentStep(changeKey, "tChange")
                callNotifyApprovers(appP, "tChange", changeKey, "send", ps, comments, customMessage)
            End If
            ' AlreadyApproved only informs notify users. No approvers are contacted.
            If status = ApprovalProcessV2.MoveStatus.AlreadyApproved Then
                customMessage = getSubject(changeKey, "newStep", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "newStep", ps, comments, customMessage, , 0)
            End If
            If status = ApprovalProcessV2.MoveStatus.Rejected Then
                'reset status table
                If appP.CurrentStep("EnableRouting") = 1 And appP.CurrentStep("AllApprove") = 1 Then
                    ' On a routed step where all must approve, a rejection closes the step before
                    ' the change status is set to Rejected.
                    dal.RemoveParameters()
                    dal.AddParameter("@ApprovalStepKey", appP.GetApprovalStepKey(changeKey, "tChange"))
                    dal.ExecNonQuery("sptApprovalStepMarkCompleted")
                End If

                'update change status table
                updateChangeStatus(changeKey, changeStatus.Rejected)
                ' The requester's confirmation mail carries the current step key so the page can
                ' show which step rejected the change.
                customMessage = getSubject(changeKey, "reject", appP)
                If u.OverrideBlank(changeDef("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                    Dim currentApprovalStepKey As Long = appP.GetApprovalStepKey(changeKey, "tChange")
                    NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, u.OverrideBlank(currentApprovalStepKey, 0, ""), changeRequestSubject, comments)
                End If

            End If
            data("changeComplete") = isComplete
            Return setResponse()
        End If
    End Function

    ''' <summary>
    ''' Records a rejection by the current user. With a routed all-approve step the change may
    ''' continue to other approvers; otherwise the change becomes Rejected and the requester may be
    ''' told.
    ''' </summary>
    Public Function rejectChange(ByVal request As ASObject) As ASObject
        Dim ps As New DBSession

        If Not initRequest(request) Then Return response

        Dim fw As New Functions
        ps.Load("user", userKey)
        Dim appP As New ApprovalProcessV2App
        Dim status As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus

        Dim changeData As New ASObject
        changeData = parms("changeData")
        Dim comments = u.OverrideBlank(parms("comments"), "")
        Dim changeKey As Long = u.OverrideBlank(changeData("ChangeKey"), 0, "")
        Dim ChangeDefKey As Long = u.OverrideBlank(changeData("ChangeDefKey"), 0, "")
        Dim changeDef As ASObject = u.getASObjectFromDataRow(GetChangeDefInfo(ChangeDefKey))
        Dim changeDR As DataRow = fw.GetChangeRequestRow(changeKey)
        Dim changeRequestSubject As String = u.OverrideBlank(changeDR("Subject"), "")


        Dim customMessage As String


        ' The change-updated event is raised here, before the rejection is recorded.
        changeUpdatedRTN(changeKey)

        ' The reject subject is built before the call because it is passed into Approve as the
        ' message subject.
        customMessage = getSubject(changeKey, "reject", appP)
        status = appP.Approve(changeKey, ApprovalProcessV2.ActionType.Reject, comments, customMessage, userKey, userKey, ps.UserName, 0, "tChange")
        appP.NotifyNotifyUsers("tChange", changeKey, "reject", ps, comments, customMessage, , 0)
        ' On a routed step where all must approve, a rejection can still move the change on. The
        ' same move handling as in approveChange then applies.
        If appP.CurrentStep("EnableRouting") = 1 And appP.CurrentStep("AllApprove") = 1 Then
            If status = ApprovalProcessV2.MoveStatus.Moved Then
                customMessage = getSubject(changeKey, "newStep", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "newStep", ps, comments, customMessage, , 0)
                customMessage = getSubject(changeKey, "send", appP)
                appP.GetCurrentStep(changeKey, "tChange")
                callNotifyApprovers(appP, "tChange", changeKey, "send", ps, comments, customMessage)
            End If
            If status = ApprovalProcessV2.MoveStatus.newStep Then
                customMessage = getSubject(changeKey, "send", appP)
                appP.GetCurrentStep(changeKey, "tChange")
                callNotifyApprovers(appP, "tChange", changeKey, "send", ps, comments, customMessage)
            End If
            If status = ApprovalProcessV2.MoveStatus.AlreadyApproved Then
                customMessage = getSubject(changeKey, "newStep", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "newStep", ps, comments, customMessage, , 0)
            End If
        End If

        ' On an all-approve step, the change becomes Rejected only when no user on the step is
        ' left uncompleted. For example, with 3 users and 1 still pending, dv.Count is 1 and the
        ' status stays unchanged.
        If appP.CurrentStep("AllApprove") = 1 Then

            dal.RemoveParameters()
            dal.AddParameter("@ApprovalStepKey", appP.CurrentStep("ApprovalStepKey"))
            Dim dv As DataView = dal.ExecuteDataView("sptApprovalStepUserGetList")
            If dal.Populated Then
                dv.RowFilter = "CompletedUser = 0"
                If dv.Count = 0 Then
                    updateChangeStatus(changeKey, changeStatus.Rejected)
                    ' customMessage here is the last subject built above. The routing branch may
                    ' have replaced the reject subject with a newStep or send subject.
                    If u.OverrideBlank(changeDef("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                        Dim currentApprovalStepKey As Long = appP.GetApprovalStepKey(changeKey, "tChange")
                        NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, u.OverrideBlank(currentApprovalStepKey, 0, ""), changeRequestSubject, comments)
                    End If
                End If
            End If
        Else
            ' On a step that needs only one decision, the rejection sets the status to Rejected at
            ' once.
            updateChangeStatus(changeKey, changeStatus.Rejected)
            If u.OverrideBlank(changeDef("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                Dim currentApprovalStepKey As Long = appP.GetApprovalStepKey(changeKey, "tChange")
                NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, u.OverrideBlank(currentApprovalStepKey, 0, ""), changeRequestSubject, comments)
            End If
        End If

        Return setResponse()


    End Function

    ''' <summary>
    ''' Completes a change without any approval: it marks the change completed and copies its
    ''' attachments. sendForApproval calls it when the change has no approval steps.
    ''' </summary>
    Private Sub autoApproveChangeRequest(ByVal changeKey As Long)
        Dim dr As DataRow = f.GetChangeRequestRow(changeKey)
        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        dal.AddParameter("@UserKey", userKey)
        dal.ExecNonQuery("sptChangeMarkCompleted")
        copyChangeAttachments(changeKey, dr("Entity"), dr("EntityKey"))
    End Sub


    ''' <summary>
    ''' Writes one of the changeStatus values to the change, recorded against the current user.
    ''' </summary>
    Private Sub updateChangeStatus(ByVal changeKey As Long, ByVal status As Integer)
        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        dal.AddParameter("@UserKey", userKey)
        dal.AddParameter("@Status", status)
        dal.ExecNonQuery("sptChangeUpdateStatus")
    End Sub


    ''' <summary>
    ''' Validates and saves only the change's own custom fields. It logs one "CF_Field Updated"
    ''' entry per changed value, using the change's current version.
    ''' </summary>
    Public Function updateChangeCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")

        If Not checkAccess("tChange", changeKey, "cr_editchanges,client_credit") Then Return setResponseAccessDenied()

        Dim changeCF As ASObject = parms("cf")
        Dim cfManager As New CFManager
        If cfManager.validate(changeCF) Then
            cfManager.save(changeCF, "Change", changeKey, userKey)

            Dim dr0 As DataRow = f.GetChangeRequestRow(changeKey)

            For Each s As String In cfManager.changedValues
                f.LogEvent(companyKey, userKey, "Change Request", changeKey, "CF_Field Updated", 0, s, dr0("VersionNumber"))
            Next
        Else
            ' On validation failure nothing is saved, and the validation errors are returned as an
            ' array.
            response("errors") = cfManager.errors.ToArray
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Same as updateChangeCF, except it works on the entity's custom fields stored against the
    ''' change.
    ''' </summary>
    Public Function updateChangeEntityCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")

        If Not checkAccess("tChange", changeKey, "cr_editchanges,client_credit") Then Return setResponseAccessDenied()

        Dim changeEntityCF As ASObject = parms("cf")
        Dim cfManager As New CFManager
        If cfManager.validate(changeEntityCF) Then
            ' Saved under the owner type "ChangeEntity" rather than "Change", so these values are
            ' kept apart from the change's own fields.
            cfManager.save(changeEntityCF, "ChangeEntity", changeKey, userKey)

            Dim dr0 As DataRow = f.GetChangeRequestRow(changeKey)

            For Each s As String In cfManager.changedValues
                f.LogEvent(companyKey, userKey, "Change Request", changeKey, "Entity CF_Field Updated", 0, s, dr0("VersionNumber"))
            Next
        Else
            response("errors") = cfManager.errors.ToArray
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates, revises or edits a spec sheet tied to a change and returns the saved sheet. It also
    ''' writes log entries describing what happened.
    ''' </summary>
    Public Function updateSpec(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim newSpecData = parms("newSpecData")
        Dim Entity As String = u.OverrideBlank(parms("entity"))
        Dim EntityKey As Long = u.OverrideBlank(parms("entityKey"), 0, "")
        Dim Revised As Boolean = u.OverrideBlank(parms("revised"), False, "")

        Dim specSheetKey = u.OverrideBlank(newSpecData("SpecSheetKey"), 0, "")
        Dim prefix As String = String.Empty
        Dim msgDetail As String = String.Empty
        Dim msgSummary As String = String.Empty
        Dim msgCustomer As String = String.Empty
        Dim newSpec As Boolean = True
        Dim subjectChanged As Boolean = False
        Dim dr As DataRow
        Dim curSpec As ASObject = Nothing
        Dim newSpec2 As ASObject = Nothing
        Dim revisedSpec As ASObject = Nothing
        ' A positive SpecSheetKey means an existing sheet is being edited. It is loaded first so
        ' its old subject and description can be compared afterwards.
        If specSheetKey > 0 Then
            Revised = False
            newSpec = False
            dal.RemoveParameters()
            dal.AddParameter("@SpecSheetKey", specSheetKey)
            curSpec = dal.ExecuteASObject("sptSpecSheetGet")
        End If
        

        Dim customFieldSetKey As Long
        Dim cfManager As New CFManager
        ' Nothing is written when the custom field values fail validation. The errors are then
        ' returned both as a list and as an array.
        If cfManager.validate(newSpecData("CF")) Then
            dal.RemoveParameters()
            dal.AddParameter("@SpecSheetKey", specSheetKey)
            dal.AddParameter("@Subject", u.DBValue(u.OverrideBlank(newSpecData("Subject"))))
            dal.AddParameter("@Description", u.DBValue(u.OverrideBlank(newSpecData("Description"))))
            dal.AddParameter("@UserKey", userKey)
            dal.AddParameter("@Entity", Entity)
            dal.AddParameter("@EntityKey", EntityKey)
            dal.AddParameter("@FieldSetKey", u.OverrideBlank(newSpecData("FieldSetKey"), 0, ""))
            dal.AddParameter("@CustomFieldKey", u.OverrideBlank(newSpecData("CustomFieldKey"), 0, ""))
            dal.AddParameter("@ChangeKey", u.OverrideBlank(newSpecData("ChangeKey"), 0, ""))
            dal.AddParameter("@RevisedSpecSheetKey", u.OverrideBlank(newSpecData("RevisedSpecSheetKey"), 0, ""))
            dal.ExecNonQuery("sptSpecSheetChangeUpdate")
            ' The procedure's return value is the saved spec sheet's key. A value of 0 or less is
            ' treated as a failure.
            data("specSheetKey") = dal.ReturnValue

            If data("specSheetKey") <= 0 Then
                appendError("|0|There was an error updating this Specification|")
            Else
                customFieldSetKey = cfManager.save(newSpecData("CF"), "Spec", data("specSheetKey"), userKey)
                data("newSpecSheetCustomFieldKey") = customFieldSetKey
                data("revisedSpecSheetKey") = u.OverrideBlank(newSpecData("RevisedSpecSheetKey"), 0, "")

                ' For a new sheet, a RevisedSpecSheetKey of 0 marks a true addition. Any other
                ' value marks it as a revision of that sheet, and the log type changes to "Spec
                ' Sheet Revised".
                If newSpec Then
                    data("justUpdate") = False
                    Dim TYPE As String = "Spec Sheet Inserted"
                    'logic modification for  change request mini pro
                    If u.OverrideBlank(newSpecData("RevisedSpecSheetKey"), 0, "") = 0 Then
                        data("TrueAdd") = True
                        newSpec2 = loadSpecSheet(data("specSheetKey"))
                        data("specNew") = newSpec2
                        prefix = u.OverrideBlank(newSpec2("SpecID"))
                        msgDetail = u.OverrideBlank(newSpec2("FullSpecID"))
                        msgSummary = "Spec Sheet Change Request Inserted" & " - ID " & msgDetail & " - " & u.OverrideBlank(newSpecData("Subject"))
                    Else
                        data("TrueAdd") = False
                        revisedSpec = loadSpecSheet(data("specSheetKey"))
                        data("specRevised") = revisedSpec
                        prefix = u.OverrideBlank(revisedSpec("SpecID"))
                        msgDetail = u.OverrideBlank(revisedSpec("FullSpecID"))
                        TYPE = "Spec Sheet Revised"
                        msgSummary = "Spec Sheet Revised" & " - ID " & msgDetail & " - " & u.OverrideBlank(newSpecData("Subject"))
                    End If
                    ' Project logs pass the entity key in the project slot. Campaign logs pass 0
                    ' there and give the campaign key as the last argument.
                    If Entity = "Project" Then
                        dr = f.GetProjectRow(EntityKey)
                        msgCustomer = u.OverrideBlank(dr("ProjectNumber")) & "  -  " & u.OverrideBlank(dr("ProjectName"))
                        f.LogEvent(companyKey, userKey, "Spec Sheets", data("specSheetKey"), TYPE, EntityKey, msgSummary, msgCustomer)
                    End If
                    If Entity = "Campaign" Then
                        dr = f.GetCampaignRow(EntityKey)
                        msgCustomer = u.OverrideBlank(dr("CampaignID"))
                        f.LogEvent(companyKey, userKey, "Spec Sheets", data("specSheetKey"), TYPE, 0, msgSummary, msgCustomer, "", EntityKey)
                    End If
                Else
                    'Call LoadSpecSheet to get the information on the revised spec sheet so the managers, openers and customer portal can display it.
                    'This same data structure is returned from SpecSheetInsert and the TX message handler uses
                    'information from this structure to show or hide a revised spec sheet to the staff or customer.
                    revisedSpec = loadSpecSheet(data("specSheetKey"))
                    data("specRevised") = revisedSpec

                    data("justUpdate") = True
                    data("TrueAdd") = False

                    'Need to know what entity the spec is attached to, then get the SpecID (FullSpecID is prepended with attached entity) and subject.
                    'so the managers, openers and customer portal display it accurately.
                    prefix = u.OverrideBlank(curSpec("SpecID"))
                    msgDetail = u.OverrideBlank(curSpec("FullSpecID"))
                    ' Edits are compared against the request's top-level Subject and Description,
                    ' not those inside newSpecData. Each difference writes its own log entry.
                    If u.OverrideBlank(curSpec("Subject")) <> u.OverrideBlank(parms("Subject")) Then
                        subjectChanged = True
                        msgSummary = "Spec Sheet Revised Updated" & " - ID " & msgDetail & " - Subject changed to: '" & u.OverrideBlank(parms("Subject")) & "' from '" & u.OverrideBlank(curSpec("Subject")) & "'"
                        f.LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, msgSummary, prefix)
                    End If
                    If u.OverrideBlank(curSpec("Description")) <> u.OverrideBlank(parms("Description")) Then
                        subjectChanged = True
                        msgSummary = "Spec Sheet Revised Updated" & " - ID " & msgDetail & " - " & u.OverrideBlank(curSpec("Subject")) & " - Description changed to: '" & u.OverrideBlank(parms("Description")) & "' from '" & u.OverrideBlank(curSpec("Description")) & "'"
                        f.LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, msgSummary, prefix)
                    End If
                End If
            End If
        Else
            response("apiErrors") = cfManager.errors
            response("errors") = cfManager.errors.ToArray
        End If

        Return setResponse()
    End Function

#End Region
#Region "Change  Delete"
    ''' <summary>
    ''' Inactivate the change request
    ''' </summary>
    Public Function deleteChange(ByVal request As ASObject) As ASObject
        ' Deletes a change. On success it also deletes its attachments, logs the deletion and
        ' raises the change-updated event.
        If Not initRequest(request) Then Return response
        Dim changeKey As Long = u.OverrideBlank(parms("changeKey"), 0, "")

        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()
        ' The user must hold at least one of the two delete rights, in addition to passing the
        ' access check.
        If Not hasRight("cr_deletechanges") And Not hasRight("client_crdelete") Then Return setResponseAccessDenied()

        Dim ac As New Functions

        'get the change for the delete log type
        Dim changeData As ASObject = parms("changeData")

        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        dal.AddParameter("@UserKey", userKey)
        dal.ExecNonQuery("sptChangeDelete")
        ' Follow-up work runs only when the DAL reported no errors. A negative return is reported
        ' as a row error instead.
        If dal.ErrorCount = 0 Then
            If dal.ReturnValue < 0 Then
                appendError(-1, "row")
            Else
                'Remove common attachments
                ac.DeleteAttachments("tChange", changeKey, companyKey, userKey)

                ' The log text and version come from the changeData sent by the client, not from
                ' the database.
                ac.LogEvent(companyKey, userKey, "Change Request", changeKey, "Change Request Deleted", 0, changeData("ChangeName") & " change request was deleted.", changeData("VersionNumber").ToString)
                changeUpdatedRTN(changeKey)

            End If
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Delete the step and it's users
    ''' </summary>
    Public Function deleteStep(ByVal request As ASObject) As ASObject
        ' Deletes an approval step and its users. Only the pr_editapproval right is checked.
        If Not initRequest(request) Then Return response
        If Not hasRight("pr_editapproval") Then Return setResponseAccessDenied()

        dal.RemoveParameters()
        dal.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(parms("approvalStepKey")))
        dal.ExecNonQuery("sptApprovalStepDelete")
        If dal.ReturnValue < 0 Then
            If dal.ReturnValue = -1 Then appendError(-1)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Starts the approval process for a change and notifies approvers, notify users and optionally
    ''' the requester. When the change turns out to have no approval steps, it is completed at once
    ''' instead.
    ''' </summary>
    Public Function sendForApproval(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim rights As New Rights(userKey, companyKey, True)
        rights.loadPreferences(companyKey)

        Dim changeRequest As ASObject = parms("changeRequest")
        Dim changeDefKey As Long = u.OverrideBlank(changeRequest("ChangeDefKey"), 0, "")
        Dim changeKey As Long = u.OverrideBlank(changeRequest("ChangeKey"), 0, "")
        Dim setupApproval As Boolean = u.OverrideBlank(parms("setupApproval"), False, "")
        Dim message As String = u.OverrideBlank(parms("message"), "")
        Dim sendNotifyWhenSent As Integer = u.OverrideBlank(parms("sendNotifyWhenSent"), 0, "")
        Dim customMessage As String
        Dim autoApproved As Boolean = False


        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()

        ' sendType 1 (the default) builds the process from the change definition first. sendType 2
        ' skips that and goes straight to notifying.
        Dim sendType As Long = u.OverrideBlank(parms("sendType"), 1, "")
        Dim appP As New ApprovalProcessV2App
        Dim result As Boolean
        Try
            If sendType = 1 Then
                result = appP.SendForApprovalFromDef("ChangeRequest", changeDefKey, "tChange", changeKey, userKey)
            End If
            Dim dr As DataRow = f.GetChangeRequestRow(changeKey)
            Dim changeData As New ASObject
            changeData = u.getASObjectFromDataRow(dr)
            Dim changeRequestSubject As String = u.OverrideBlank(dr("Subject"), "")

            ' Notifications run for sendType 2, or for sendType 1 when the definition send
            ' returned True. Any other case goes to the no-steps check below.
            If (sendType = 1 And result) Or sendType = 2 Then
                customMessage = getSubject(changeKey, "send", appP)

                Dim ps As New DBSession
                ps.Load("user", userKey)


                ' fromRoot is True so notification starts from the first step of the process.
                callNotifyApprovers(appP, "tChange", u.OverrideBlank(changeKey.ToString, changeRequest("ChangeKey")), "send", ps, message, customMessage, True)
                customMessage = getSubject(changeKey, "sendNotify", appP)
                appP.NotifyNotifyUsers("tChange", changeKey, "sendNotify", ps, "", customMessage, , 1)
                ' custom message set above in IF statement 
                If sendNotifyWhenSent = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                    ' The requester's mail reuses the sendNotify subject built just above.
                    Dim currentApprovalStepKey As Long = appP.GetApprovalStepKey(changeKey, "tChange")
                    NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, u.OverrideBlank(currentApprovalStepKey, 0, ""), changeRequestSubject)
                End If
                data("changeData") = changeData

                ' The log wording and argument layout differ: campaign entries pass the entity key
                ' last, while project entries pass it in the project slot.
                If u.OverrideBlank(dr("Entity"), "Project") <> "Project" Then
                    f.LogEvent(companyKey, userKey, "Change Request", changeKey, "Change Request Sent", 0, dr("ChangeName") & " was (SENT) for  approval on campaign " & dr("EntityFullName"), u.OverrideBlank(dr("VersionNumber").ToString, ""), "", u.OverrideBlank(dr("EntityKey"), 0, ""))
                Else
                    f.LogEvent(companyKey, userKey, "Change Request", changeKey, "Change request Sent", u.OverrideBlank(dr("EntityKey"), 0, ""), dr("ChangeName") & " was (SENT) for approval on Project " & dr("EntityFullName"), u.OverrideBlank(dr("VersionNumber").ToString, ""))
                End If
                changeUpdatedRTN(changeKey)
            Else
                ' Error 100 is reported when the send did not happen but steps exist. With no
                ' steps at all, the change is auto-approved instead. For example, a definition
                ' that yields no steps and returns False ends with autoApproved = True.
                Dim dset As DataSet = getData(changeKey)
                Dim approvals As DataView = dset.Tables(1).DefaultView
                If approvals.Count = 0 Then
                    autoApproveChangeRequest(changeKey)
                    autoApproved = True
                    customMessage = getSubject(changeKey, "complete", appP)
                    If sendNotifyWhenSent = 1 And u.ValidateEMail(u.OverrideBlank(changeData("NotifyEmail"), "")) Then
                        NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 2, 0, changeRequestSubject)
                    End If
                    Dim changeDef = u.getASObjectFromDataRow(GetChangeDefInfo(changeDefKey))
                    If (u.OverrideBlank(changeDef("SendPRTeamNotify"), 0, "") = 1 And changeData("Entity") = "Project") Then
                        dal.RemoveParameters()
                        dal.AddParameter("@ProjectKey", SqlDbType.Int, changeData("EntityKey"))
                        Dim dt As DataTable = dal.ExecuteDataTable("spProjectLoadAssignedUsers")
                        Dim changeName As String = u.OverrideBlank(dr("Subject"), "")
                        Dim changeRequestNumber As String = dr("EntityNumber") & " (" & dr("VersionNumber") & ") "
                        customMessage = "A project change request for " + changeRequestNumber + " " + changeName + " has been (COMPLETED)"
                        For Each s As Object In dt.Rows
                            If u.ValidateEMail(u.OverrideBlank(s("Email"), "")) Then
                                Me.NotifySender(customMessage, s("Email"), changeKey, 2, 0, "", changeRequestSubject)
                            End If
                        Next
                    End If
                Else
                    appendError(100)
                End If
            End If
            data("autoApproved") = autoApproved
        Catch ex As Exception
            ' Any exception is reported as a row error made of the message and the encrypted stack
            ' trace.
            appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace), "row")
        End Try

        Return setResponse()


    End Function

    ''' <summary>
    ''' ResenMail, resend for approval has become obsolete
    ''' </summary>
    Public Function resendForApproval(ByVal request As ASObject) As ASObject

        ' Sends an existing approval process out again: it re-notifies approvers and notify users,
        ' sets the status to SentForApproval and logs the send.
        If Not initRequest(request) Then Return response
        Dim rights As New Rights(userKey, companyKey, True)
        rights.loadPreferences(companyKey)

        Dim changeRequest As ASObject = parms("changeRequest")
        Dim changeDefKey As Long = u.OverrideBlank(changeRequest("ChangeDefKey"), 0, "")
        Dim changeKey As Long = u.OverrideBlank(changeRequest("ChangeKey"), 0, "")
        Dim message As String = u.OverrideBlank(parms("message"), "")
        Dim sendNotifyWhenSent As Integer = u.OverrideBlank(parms("sendNotifyWhenSent"), 0, "")

        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()
        Try
            Dim appP As New ApprovalProcessV2App
            ' initProcess loads the existing process for the change instead of creating a new one
            ' from the definition.
            appP.initProcess("tChange", u.OverrideBlank(changeKey, 0, ""), userKey)


            Dim customMessage = getSubject(changeKey, "send", appP)
            Dim ps As New DBSession
            ps.Load("user", userKey)


            callNotifyApprovers(appP, "tChange", u.OverrideBlank(changeKey.ToString, changeRequest("ChangeKey")), "send", ps, message, customMessage, True)

            'Send email notification to user to whom we just sent the change request to ( redundant )
            customMessage = getSubject(changeKey, "sendNotify", appP)
            appP.NotifyNotifyUsers("tChange", changeKey, "sendNotify", ps, "", customMessage, , 1)

            Dim dr As DataRow = f.GetChangeRequestRow(changeKey)
            Dim changeData As New ASObject
            changeData = u.getASObjectFromDataRow(dr)
            ' The status is set explicitly here, after the notifications have gone out.
            updateChangeStatus(changeKey, changeStatus.SentForApproval)
            Dim changeRequestSubject As String = u.OverrideBlank(dr("Subject"), "")

            If sendNotifyWhenSent = 1 And u.ValidateEMail(changeData("NotifyEmail")) Then
                Dim currentApprovalStepKey As Long = appP.GetApprovalStepKey(changeKey, "tChange")
                ' The requester mail uses action 1 here, whereas the approve, reject and send
                ' paths use 2. The action value is passed into the mail template.
                NotifySender(customMessage, changeData("NotifyEmail"), changeKey, 1, u.OverrideBlank(currentApprovalStepKey, 0, ""), changeRequestSubject)
            End If
            data("changeData") = changeData

            If u.OverrideBlank(dr("Entity"), "Project") <> "Project" Then
                f.LogEvent(companyKey, userKey, "Change Request", changeKey, "Change Request Sent", 0, dr("ChangeName") & " was (SENT) for  approval on campaign " & dr("EntityFullName"), u.OverrideBlank(dr("VersionNumber").ToString, ""), "", u.OverrideBlank(dr("EntityKey"), 0, ""))
            Else
                f.LogEvent(companyKey, userKey, "Change Request", changeKey, "Change request Sent", u.OverrideBlank(dr("EntityKey"), 0, ""), dr("ChangeName") & " was (SENT) for approval on Project " & dr("EntityFullName"), u.OverrideBlank(dr("VersionNumber").ToString, ""))
            End If
            changeUpdatedRTN(changeKey)
        Catch ex As Exception
            appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace), "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Wraps NotifyApprovers so callers need not handle its result code. A result of 1 becomes a
    ''' user-facing warning that the next step has no approvers.
    ''' </summary>
    Public Overloads Sub callNotifyApprovers(ByRef approval As ApprovalProcessV2, ByVal entity As String, ByVal entityKeys As String, ByVal messageType As String, ByVal s As DBSession, Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False, Optional ByVal sendToUserKey As Long = 0)
        Dim result As Integer = approval.NotifyApprovers(entity, entityKeys, messageType, s, message, subject, fromRoot, sendToUserKey)
        If result = 1 Then
            appendWarning("There are no approvers on the next step.  Please add at least 1 approver before continuing", "", 0)
        End If
    End Sub

    ''' <summary>
    ''' Cancels a change's approval process and may mail everyone involved first. It then logs the
    ''' cancellation and sets the status to Cancelled.
    ''' </summary>
    Public Function cancelChange(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' This local data shadows the inherited response data, so this method adds nothing to the
        ' response payload.
        Dim data As ASObject = parms("changeData")
        Dim message As String = u.OverrideBlank(parms("message"), "")
        Dim changeKey = u.OverrideBlank(data("ChangeKey"), 0, "")

        If Not checkAccess("tChange", changeKey) Then Return setResponseAccessDenied()
        If Not hasRight("cr_viewchanges") And Not hasRight("client_crview") Then Return setResponseAccessDenied()

        Dim p As New ApprovalProcessV2App
        Dim fw As New Functions

        'Send cancel email
        Dim s As DBSession = Nothing
        Dim notificationSubject As String = ""
        ' Mail is sent only when sendEmail is true. Notify users and approvers both get the cancel
        ' subject, starting from the root step.
        If u.OverrideBlank(parms("sendEmail"), False, "") Then
            If s Is Nothing Then
                s = New DBSession
            End If
            s.Load("user", userKey)
            notificationSubject = getSubject(changeKey, "cancel", p)
            p.NotifyNotifyUsers("tChange", data("ChangeKey"), "cancel", s, message, u.OverrideBlank(notificationSubject, ""), True, 0)
            callNotifyApprovers(p, "tChange", data("ChangeKey"), "cancel", s, message, u.OverrideBlank(notificationSubject, ""), True)
        End If

        ' The process is cancelled after any mail, so the notifications can still reach the
        ' process's current participants.
        p.Cancel("tChange", data("ChangeKey"))
        If u.OverrideBlank(data("Entity"), "Project") <> "Project" Then
            fw.LogEvent(companyKey, userKey, "Change Request", u.OverrideBlank(data("ChangeKey"), 0, ""), "Change Request Canceled", 0, u.OverrideBlank(data("ChangeName")) & " was canceled for campaign " & data("EntityFullName"), u.OverrideBlank(data("VersionNumber").ToString, ""), "", u.OverrideBlank(data("EntityKey"), 0, ""))
        Else
            fw.LogEvent(companyKey, userKey, "Change Request", u.OverrideBlank(data("ChangeKey"), 0, ""), "Change Request Canceled", u.OverrideBlank(data("EntityKey"), 0, ""), u.OverrideBlank(data("ChangeName")) & " was canceled for project " & data("EntityFullName"), u.OverrideBlank(data("VersionNumber").ToString, ""))
        End If
        ' Status 5 is written last, followed by the change-updated event.
        updateChangeStatus(changeKey, changeStatus.Cancelled)
        changeUpdatedRTN(changeKey)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Request wrapper around the private copy routine. The key and entity come straight from the
    ''' request parameters.
    ''' </summary>
    Public Function copyChangeAttachments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return setResponse()
        copyChangeAttachments(u.OverrideBlank(parms("changeKey"), 0, ""), u.OverrideBlank(parms("entity"), ""), u.OverrideBlank(parms("entityKey"), 0, ""))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Request wrapper that writes the status value given in the request. A missing status becomes
    ''' 0.
    ''' </summary>
    Public Function updateChangeStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return setResponse()
        updateChangeStatus(u.OverrideBlank(parms("changeKey"), 0, ""), u.OverrideBlank(parms("status"), 0, ""))
        Return setResponse()
    End Function

#End Region

#Region "Change Request Functions"

    ''' <summary>
    ''' copy Change Request (CR) attachments from CR folder to project or campaign folder
    ''' </summary>
    ''' <param name="changeKey">change request key</param>
    ''' <param name="entity">Project or Campaign</param>
    ''' <param name="entityKey">project or campaign key to add attachments to</param>
    Private Sub copyChangeAttachments(ByVal changeKey As Long, ByVal entity As String, ByVal entityKey As Long)
        ' Copies every attachment of the change into the project or campaign WebDAV folder named
        ' by the change's AttachmentFolder. It then checks the folder and retries the missing
        ' files once.
        Dim attachmentKey As Long
        Dim attachmentName As String
        Dim attachmentDR As DataRowView
        Dim attachmentDV As DataView
        Dim attachmentFileID As Long
        Dim fw As New Functions

        Dim newWebDAV As Boolean = True
        Dim wd As WebDAV = Nothing
        Dim newFilePath As String
        If newWebDAV Then
            ' Campaigns are addressed by the negated key, matching loadChangeModule.
            If entity = "Project" Then
                wd = New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, entityKey)
            Else
                wd = New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, entityKey * -1)
            End If
        End If

        If Not newWebDAV Then
        End If
        dal.RemoveParameters()
        dal.AddParameter("@ChangeKey", changeKey)
        Dim dr As DataRow = dal.ExecuteDataRow("sptChangeGet")
        Dim changeData As ASObject = u.getASObjectFromDataRow(dr)
        Dim folderName As String = ""
        If u.OverrideBlank(changeData("AttachmentFolder")) <> "" Then
            folderName = u.OverrideBlank(changeData("AttachmentFolder"))
        End If

        'iterate through the attachments in the CR folder 
        If newWebDAV Or attachmentFileID > 0 Then
            ' Attachments are looked up under the "tChange" entity with the change key.
            dal.RemoveParameters()
            dal.AddParameter("@AssociatedEntity", "tChange")
            dal.AddParameter("@EntityKey", changeKey)
            attachmentDV = dal.ExecuteDataView("sptAttachmentGetEntityList")
            If dal.Populated Then
                For Each attachmentDR In attachmentDV
                    attachmentKey = u.OverrideNull(attachmentDR("AttachmentKey"), 0)
                    attachmentName = u.OverrideNull(attachmentDR("FileName"))
                    ' Only rows with a positive key and a non-empty file name are copied. The
                    ' FileID is passed on the first copy.
                    If attachmentKey > 0 And attachmentName.Length > 0 Then
                        'copy the file from the CR folder to the PJ folder
                        If newWebDAV Then
                            wd.copyAttachmentToProject(u.OverrideNull(attachmentDR("Path")), attachmentName, u.OverrideNull(attachmentDR("FileID")), folderName)
                        Else
                            newFilePath = u.GetAppSetting("FileRoot")
                            If Not newFilePath.EndsWith("\") Then newFilePath = newFilePath & "\"
                            newFilePath = newFilePath & companyKey & "\Attachments\"
                            newFilePath = newFilePath & attachmentKey & "." & u.FileExtension(attachmentName)
                        End If
                    End If
                Next
                Dim zm As Integer = 0
                Dim tstName As String
                Dim tstList As New Hashtable
                Dim cur As Object
                Dim item As ASObject
                Dim fileMissing As Boolean
                If newWebDAV Then
                    ' Runs at most two checks. The first pass recopies any file missing from the
                    ' folder, without a FileID. The second pass reports the ones still missing as
                    ' errors and then leaves, because fileMissing stays false on that pass.
                    Do
                        fileMissing = False
                        cur = wd.getFolderItems(folderName)
                        tstList.Clear()
                        For Each item In cur
                            ' Only items of type "resource" count as files. Names are lower-cased
                            ' so "Plan.PDF" matches an attachment named "plan.pdf".
                            If u.OverrideBlank(item("Type")) = "resource" Then
                                tstName = u.OverrideBlank(item("Name")).ToLower
                                If Not tstList.Contains(tstName) Then
                                    tstList.Add(tstName, tstName)
                                End If
                            End If
                        Next
                        For Each attachmentDR In attachmentDV
                            attachmentName = u.OverrideNull(attachmentDR("FileName"))
                            If Not tstList.Contains(attachmentName.ToLower) Then
                                If zm = 0 Then
                                    fileMissing = True
                                    wd.copyAttachmentToProject(u.OverrideNull(attachmentDR("Path")), attachmentName, "", folderName)
                                Else
                                    appendError("Request file: " & attachmentName & " could not be copied to project")
                                End If
                            End If
                        Next
                        ' The loop stops as soon as a pass finds nothing missing.
                        If Not fileMissing Then Exit Do
                        zm += 1
                        If zm > 1 Then Exit Do
                    Loop
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mails the change's approval page to one address with the given subject. The action, step
    ''' key, change subject and message are passed to the page template.
    ''' </summary>
    Private Sub NotifySender(ByVal subject As String, ByVal senderEmail As String, ByVal changeKey As Long, ByVal action As Integer, ByVal approvalStepKey As Long, ByVal changeRequestSubject As String, Optional ByVal message As String = "")
        Dim email As New EmailV2(companyKey, userKey)

        With email
            ' An invalid address adds no recipient, but the page is still processed.
            If u.ValidateEMail(u.OverrideNull(senderEmail)) Then
                .addTo(u.OverrideNull(senderEmail), "")
            End If
            Dim param As New ASObject
            param("action") = action
            param("approvalStepKey") = approvalStepKey
            param("changeRequestSubject") = changeRequestSubject
            param("message") = message

            ' Mail is sent only when processEmailPage returns a value above 0. The subject is set
            ' after that call, so the caller's subject is the one sent.
            If .processEmailPage(EmailV2.EmailType.ChangeApproval, changeKey, Nothing, False, param) > 0 Then
                .subject = subject
                .sendMail()
            End If
        End With
    End Sub

#End Region
End Class
End Namespace
