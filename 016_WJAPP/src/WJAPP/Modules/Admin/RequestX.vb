' Serves the admin screens that configure project request definitions. Each public function is a
' remote call that takes a Fluorine ASObject, passes it through initRequest and, in all but
' updateStepDef, the adminsetup_projrequest access check, then runs stored procedures or inline
' SQL through the shared dbCommand and returns setResponse(). Results go back mostly in the
' inherited data object, and once directly on response. Failures are recorded with ErrorAdd or
' appendError rather than thrown, and the call still ends with setResponse(). The functions cover
' a definition's own record, its security access, its spec sheets, its selectable spec and
' deliverable-type lists, and its approval steps with their ordered users, while
' copyProjectRequest chains many of the same procedures in an order where later inserts depend on
' keys returned by earlier ones.
Imports com.TheSilentGroup

Namespace WJAPP.Modules.Admin
''' <summary>
''' Every endpoint opens the same way: initRequest must succeed before parms, data, dbCommand,
''' companyKey or userKey are used, and when it fails the inherited response is returned as it
''' stands, before any access check or database call.
''' </summary>
Public Class RequestX
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Projject Request Setup"
    ''' <summary>
    ''' Returns the company's request definitions as one table. Active and UserKey are sent as
    ''' DBNull rather than as values, so the list is not narrowed by either on this side.
    ''' </summary>
    Public Function loadProjectRequests(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        ' packageSetup runs only while loaded("loaded") is false, so later calls from the same
        ' screen skip it; the rights list and the preference list are passed as comma-separated
        ' strings exactly as written.
        If Not loaded("loaded") Then packageSetup(data, , "adminsetup_billing,cm_editcontacts", "UseTypeOnDeliverables")

        ' dbCommand is one shared object reused by every call, so its parameter list has to be
        ' emptied before each procedure; otherwise parameters from an earlier call in the same
        ' request would be sent along and the procedure call would receive the wrong arguments.
        dbCommand.RemoveParameters()

        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@Active", DBNull.Value)
        dbCommand.AddParameter("@UserKey", DBNull.Value)

        ' addTable attaches the result to the response without a name here, unlike
        ' getAvailableDeliverableTypes, which names its table.
        addTable(dbCommand.ExecuteDataTable("sptRequestDefGetList"))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Grants access on one request definition to several security groups or several users in one
    ''' call. Keys arrive as pipe-delimited strings, and each key becomes its own
    ''' sptSecurityAccessInsert row against entity tRequestDef.
    ''' </summary>
    Public Function addSecurityAccess(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim securityGroupKeys As String = OverrideBlank(parms("securityGroupKeys"))
        Dim userKeys As String = OverrideBlank(parms("userKeys"))
        Dim tKeys() As String
        Dim bGroup As Boolean = False
        ' Group keys win: if securityGroupKeys holds anything, userKeys is ignored for the whole
        ' call. For example securityGroupKeys "4|9" gives tKeys {"4","9"} and two group inserts,
        ' even if userKeys is also filled.
        If securityGroupKeys.Length > 0 Then
            tKeys = Split(securityGroupKeys, "|")
            bGroup = True
        Else
            tKeys = Split(userKeys, "|")
        End If

        ' Parameters are rebuilt on every pass because the same dbCommand runs one insert per key;
        ' requestDefKey is read from parms unchanged for each row.
        For Each tkey As String In tKeys
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@Entity", "tRequestDef")
            dbCommand.AddParameter("@EntityKey", parms("requestDefKey"))
            ' Whichever kind of key is not being granted is sent as 0, so each inserted row
            ' carries exactly one non-zero kind of grantee.
            If bGroup Then
                dbCommand.AddParameter("@SecurityGroupKey", tkey)
                dbCommand.AddParameter("@UserKey", 0)
            Else
                dbCommand.AddParameter("@SecurityGroupKey", 0)
                dbCommand.AddParameter("@UserKey", tkey)
            End If

            dbCommand.ExecNonQuery("sptSecurityAccessInsert")
        Next

        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes one approval step definition by its key. The key is sent as an Int parameter without
    ''' any blank default, so it must be present in parms.
    ''' </summary>
    Public Function deleteApprovalStep(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, parms("ApprovalStepDefKey"))

        dbCommand.ExecNonQuery("sptApprovalStepDefDelete")
        ' ReturnValue is examined only when the command recorded no errors. Of the negative
        ' results, only -1 produces a user message; any other negative value passes with no error
        ' added.
        If dbCommand.ErrorCount = 0 Then
            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be deleted")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes a request definition and, only when that delete succeeds, removes the records tied
    ''' to it: its custom field set and both selectable lists.
    ''' </summary>
    Public Function deleteProjectRequest(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, parms("requestDefKey"))

        dbCommand.ExecNonQuery("sptRequestDefDelete")
        If dbCommand.ErrorCount = 0 Then
            If dbCommand.ReturnValue < 0 Then
                ' A -1 from the delete procedure is reported through appendError with the code
                ' "-1", which the client maps to its own text; other negative values add nothing
                ' and also skip the cleanup below.
                If dbCommand.ReturnValue = -1 Then appendError("-1", "requestDefDelete")
            Else
                ' The cleanup runs only on a non-negative result, so a refused delete leaves the
                ' field set and lists intact. The field set key comes from the client, not from
                ' the deleted row, and a blank value is sent as 0.
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@FieldSetKey", OverrideBlank(parms("fieldSetKey"), 0))
                dbCommand.ExecNonQuery("spCF_tFieldSetDelete")

                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", parms("requestDefKey"))
                dbCommand.ExecNonQuery("sptRequestDefListSpecDeleteAll")

                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", parms("requestDefKey"))
                dbCommand.ExecNonQuery("sptRequestDefListTypeDeleteAll")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Revokes one access entry on the request definition. Either a group key or a user key
    ''' identifies the grantee; whichever is blank is sent as 0, matching the shape
    ''' addSecurityAccess writes.
    ''' </summary>
    Public Function deleteSecurityAccess(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@Entity", "tRequestDef")
        dbCommand.AddParameter("@EntityKey", parms("requestDefKey"))
        dbCommand.AddParameter("@SecurityGroupKey", OverrideBlank(parms("securityGroupKey"), 0))
        dbCommand.AddParameter("@UserKey", OverrideBlank(parms("userKey"), 0))

        dbCommand.ExecNonQuery("sptSecurityAccessDelete")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes one spec sheet attached to a request definition; the result handling is the same as
    ''' deleteApprovalStep, with only -1 producing a message.
    ''' </summary>
    Public Function deleteSpecSheet(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefSpecKey", SqlDbType.Int, 16, parms("requestDefSpecKey"))
        dbCommand.ExecNonQuery("sptRequestDefSpecDelete")
        If dbCommand.ErrorCount = 0 Then
            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be deleted")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Removes one entry from the definition's selectable spec list. A blank key is converted to 0
    ''' before it is sent.
    ''' </summary>
    Public Function deleteRequestDefListSpec(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim requestDefSpecListKey As Long = OverrideBlank(parms("requestDefSpecListKey"), 0)
        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefSpecListKey", requestDefSpecListKey)
        dbCommand.ExecNonQuery("sptRequestDefListSpecDelete")
        ' The key is echoed back in data so the client can drop the matching row from its own list
        ' without reloading; it is the converted value, so a blank input comes back as 0.
        data("requestDefSpecListKey") = requestDefSpecListKey
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists the company's active field sets whose associated entity is Spec, each with its custom
    ''' field definition attached, so the client can choose sheets to add to a request.
    ''' </summary>
    Public Function getAvailableSpecSheets(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@OwnerEntityKey", companyKey)
        dbCommand.AddParameter("@AssociatedEntity", "Spec")
        dbCommand.AddParameter("@Active", 1)
        ' OwnerEntityKey is the company key: spec field sets are owned at company level, not per
        ' request definition.
        Dim dt As DataTable = dbCommand.ExecuteDataTable("spCF_tFieldSetGetList")
        Dim cfManager As New GALTEVIO.Framework.CFManager
        Dim arrTemp As New ArrayList
        ' One loadCF call runs per row, so five active spec field sets mean five extra loads after
        ' the list query. Each row is turned into an ASObject and gets its field data under the
        ' key "CF".
        For Each dr As DataRow In dt.Rows
            Dim ob As New Fluorine.ASObject
            ob = getASObjectFromDataRow(dr)
            ob("CF") = cfManager.loadCF(dr("FieldSetKey"), 0, False, userKey)
            arrTemp.Add(ob)
        Next
        ' The ArrayList is turned into a plain array before it goes into data, so the client
        ' receives an array rather than a list object.
        data("specSheets") = arrTemp.ToArray

        Return setResponse()
    End Function
    ''' <summary>
    ''' Loads everything the editor needs for one request definition in four queries, each placed
    ''' under its own data key: the definition row, its security assignments, its selectable spec
    ''' list and its selectable deliverable-type list.
    ''' </summary>
    Public Function getRequestByKey(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then
            packageSetup(data, , "adminsetup_billing,cm_editcontacts", "UseTypeOnDeliverables,Customizations")
        End If

        ' parms("requestKey") is converted implicitly to Integer here, so a missing or non-numeric
        ' value fails at this line rather than in the database.
        Dim requestKey As Integer = parms("requestKey")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestKey)
        ' getASObjectFromDataRow turns the single row from sptRequestDefGet into the object the
        ' client edits and later sends back to updateProjectRequest as requestDef.
        data.Add("requestDef", getASObjectFromDataRow(dbCommand.ExecuteDataRow("sptRequestDefGet")))


        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@Entity", "tRequestDef")
        dbCommand.AddParameter("@EntityKey", requestKey)
        ' The same procedure feeds copyProjectRequest, which reads SecurityEntity,
        ' SecurityGroupKey and SecurityEntityKey from these rows.
        data.Add("security", dbCommand.ExecuteDataTable("sptSecurityAccessGetAssigned"))

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", requestKey)
        data.Add("addSheets", dbCommand.ExecuteDataTable("sptRequestDefListSpecGet"))

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", requestKey)
        data.Add("addTypes", dbCommand.ExecuteDataTable("sptRequestDefListTypeGet"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the approval steps for one project request in DisplayOrder, each with a readable
    ''' action label and a comma-separated list of its assigned users.
    ''' </summary>
    Public Function getApprovalSteps(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        ' A blank requestKey becomes -1 and is still sent to the query, which then returns only
        ' steps whose EntityKey equals -1.
        Dim requestKey As Integer = OverrideBlank(parms("requestKey"), -1)

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@requestKey", requestKey)
        ' Inline SQL rather than a stored procedure. ActionText maps Action 1 to Edit, 2 to
        ' Approve and 3 to Notify; any other Action value leaves ActionText NULL.
        Dim cSQL As String = " SELECT * "
        cSQL &= " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText "
        ' The correlated subquery joins each step's user assignments to tUser in the users'
        ' DisplayOrder, and FOR XML PATH('') concatenates the ", First Last" pieces into one
        ' string.
        cSQL &= " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey "
        ' Substring from position 3 strips the leading ", ". For two users "A B" and "C D" the
        ' subquery yields ", A B, C D" and Users becomes "A B, C D"; a step with no users gets
        ' NULL. The 4000 caps the length of the returned text.
        cSQL &= " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users "
        ' Only steps with Entity 'ProjectRequest' are read, and the key is bound as @requestKey
        ' rather than pasted into the string.
        cSQL &= " from tApprovalStepDef asd (nolock) WHERE Entity = 'ProjectRequest' and EntityKey = @requestKey"
        cSQL &= " Order By asd.DisplayOrder"
        Dim dt As DataTable = dbCommand.ExecuteDataTable(CommandType.Text, cSQL)
        data.Add("approvalSteps", dt)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists the company's active security groups that are not yet assigned to the request, shaped
    ''' as new view-only rows the client can add.
    ''' </summary>
    Public Function getAvailableSecurityList(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        ' The client sends its current assignments, and each element is expected to be an ASObject
        ' carrying SecurityGroupKey.
        Dim exisstingSecurity As Array = parms("existingSecurityGroups")
        Dim hash As New Hashtable
        For Each ob As Fluorine.ASObject In exisstingSecurity
            ' Keys are stored as "sg" plus the group key, with a blank key becoming "sg0". The
            ' Contains check matters because Hashtable.Add throws on a duplicate key, and the
            ' client's list may repeat a group.
            Dim sgKey As String = "sg" & OverrideBlank(ob("SecurityGroupKey"), 0)
            If Not hash.Contains(sgKey) Then hash.Add(sgKey, True)
        Next

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@Active", 1)
        Dim test As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptSecurityGroupGetCompanyList"))
        Dim arrTemp As New ArrayList
        For Each ob As Fluorine.ASObject In test
            ' A group is offered only if its "sg" key is absent from the existing assignments. For
            ' example, existing keys 3 and 5 against company groups 3, 5 and 8 leave only group 8.
            If Not hash.Contains("sg" & OverrideBlank(ob("SecurityGroupKey"), 0)) Then
                Dim obtemp As New Fluorine.ASObject
                obtemp("SecurityGroupKey") = OverrideBlank(ob("SecurityGroupKey"), 0)
                obtemp("GroupName") = OverrideBlank(ob("GroupName"))
                ' Every offered group starts as view only: CanView 1, CanEdit 0, with the label
                ' text the client shows beside it.
                obtemp("CanView") = 1
                obtemp("CanEdit") = 0
                obtemp("EditLabel") = "view only"
                arrTemp.Add(obtemp)
            End If
        Next

        ' This result is written straight onto response instead of data, so it sits at the top
        ' level of the reply under SecurityGroups.
        response("SecurityGroups") = arrTemp.ToArray
        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the users assigned to one approval step. The key is passed through from parms
    ''' untyped, with no blank default.
    ''' </summary>
    Public Function getUsersForApprovalStep(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim approvalStepDefKey = parms("approvalStepDefKey")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@ApprovalStepDefKey", approvalStepDefKey)
        data.Add("users", dbCommand.ExecuteDataTable("sptApprovalStepUserDefGetList"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the spec sheets attached to one request definition; requestKey is converted to
    ''' Integer first, as in getRequestByKey.
    ''' </summary>
    Public Function getSpecSheets(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim requestKey As Integer = parms("requestKey")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", requestKey)
        data.Add("specSheets", dbCommand.ExecuteDataTable("sptRequestDefSpecGetList"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Creates a new request definition from the client's requestDef object and returns its new key
    ''' in data under RequestKey.
    ''' </summary>
    Public Function insertProjectRequest(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim reqData As Fluorine.ASObject = parms("requestDef")

        Dim cf As New GALTEVIO.Framework.CFManager
        ' A fresh custom field set key is requested before the insert and stored on the new
        ' definition, so each definition gets its own field set rather than sharing one.
        Dim fieldSetKey As Long = cf.GetNewFieldSetKey("RequestDef", companyKey, "RequestDef", userKey)

        ' An exception from building or running the insert is recorded with appendError and
        ' execution continues, so the ReturnValue check below still runs afterwards.
        Try
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dbCommand.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(userKey))
            dbCommand.AddParameter("@RequestName", SqlDbType.VarChar, 200, DBValue(reqData("RequestName")))
            dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, fieldSetKey)
            dbCommand.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, DBValue(reqData("RequestPrefix")))
            dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(reqData("Description")))
            dbCommand.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, DBValue(reqData("ProjectDescription")))
            dbCommand.AddParameter("@NextRequestNum", SqlDbType.Int, 16, DBValue(reqData("NextRequestNum")))
            dbCommand.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayProjectFields")))
            dbCommand.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayClientProjNbr")))
            dbCommand.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, DBValue(reqData("RequireProjectName")))
            dbCommand.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, DBValue(reqData("RequireProjectDescription")))
            dbCommand.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, DBValue(reqData("RequesterToProjectTeam")))
            dbCommand.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, DBValue(reqData("SendConfirmation")))
            dbCommand.AddParameter("@ConfirmationMessage", SqlDbType.VarChar, 500, DBValue(reqData("ConfirmationMessage")))
            dbCommand.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(reqData("Active")))
            dbCommand.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(reqData("UseDefaultNameAndEmail")))
            dbCommand.AddParameter("@MinDays", DBValue(reqData("MinDays")))
            dbCommand.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayCampaign")))
            dbCommand.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, DBValue(reqData("PrintSpecOnSeparatePages")))
            dbCommand.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, DBValue(reqData("TemplateProjectNumber")))
            dbCommand.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("RejectEmailSubject")))
            dbCommand.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("ApproveEmailSubject")))
            dbCommand.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("SendForApprovalEmailSubject")))
            ' Flags read through OverrideBlank get a default when blank: 0 for most, and 1 for
            ' NotifyUsersWhenSentForReview and SendIndividualApprovedEmails. Fields read through
            ' DBValue are passed as DBValue returns them.
            dbCommand.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, OverrideBlank(reqData("DisplayDivisionProduct"), 0))
            dbCommand.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, OverrideBlank(reqData("RequireAttachments"), 0))
            dbCommand.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("ClientEmailSubject")))
            dbCommand.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, OverrideBlank(reqData("SelectSpecAddList"), 0))
            dbCommand.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, OverrideBlank(reqData("IncludesDeliverables"), 0))
            dbCommand.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, OverrideBlank(reqData("DeliverableTypeList"), 0))
            dbCommand.AddParameter("@NotifyUsersWhenSentForReview", SqlDbType.TinyInt, 16, OverrideBlank(reqData("NotifyUsersWhenSentForReview"), 1))
            dbCommand.AddParameter("@EmailOnProjectCreate", OverrideBlank(reqData("EmailOnProjectCreate"), 0))
            dbCommand.AddParameter("@SendIndividualApprovedEmails", OverrideBlank(reqData("SendIndividualApprovedEmails"), 1))
            ' The procedure reports the new definition key through this output parameter, and it
            ' is read only after a non-negative return.
            dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            dbCommand.ExecNonQuery("sptRequestDefInsert")
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        ' A -1 result adds a readable message, while -2 is passed to the client as the code "-2"
        ' under requestDef; any other negative value adds nothing.
        If dbCommand.ReturnValue < 0 Then
            If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be updated")
            If dbCommand.ReturnValue = -2 Then appendError("-2", "requestDef")
        Else
            ' On success the output parameter is converted to Integer and returned so the client
            ' can switch from insert to edit mode on the new key.
            Dim reqKey As Integer = dbCommand.GetParameterValue("@oIdentity")
            data("RequestKey") = reqKey
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Attaches a spec sheet, meaning a field set with a subject and description, to a request
    ''' definition.
    ''' </summary>
    Public Function insertSpecSheet(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim reqData As Fluorine.ASObject = parms("specSheet")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, DBValue(reqData("RequestDefKey")))
        dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(reqData("FieldSetKey")))
        dbCommand.AddParameter("@Subject", SqlDbType.VarChar, 200, DBValue(reqData("Subject")))
        dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(reqData("Description")))

        dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        dbCommand.ExecNonQuery("sptRequestDefSpecInsert")
        ' As in the delete methods, ReturnValue is checked only when dbCommand recorded no errors,
        ' and only -1 produces a message. The new key is read from the output parameter but not
        ' returned to the client.
        If dbCommand.ErrorCount = 0 Then
            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be added")
            Else
                Dim recKey As Integer = dbCommand.GetParameterValue("@oIdentity")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Saves a drag-and-drop reorder of approval steps. The client sends the dragged step's key and
    ''' its new display order, the repositioning of the other steps is left to the procedure, and
    ''' its result table is attached.
    ''' </summary>
    Public Function updateApprovalStepDefOrder(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@Entity", "ProjectRequest")
        dbCommand.AddParameter("@EntityKey", parms("entityKey"))
        dbCommand.AddParameter("@InsertedApprovalStepDefKey", parms("dragKey"))
        dbCommand.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
        addTable(dbCommand.ExecuteDataTable("sptApprovalStepDefDisplayOrderUpdate"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' The same reorder pattern for the users inside one approval step, keyed by the step rather
    ''' than by a request entity.
    ''' </summary>
    Public Function updateApprovalStepUserDefOrder(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@ApprovalStepDefKey", parms("approvalStepDefKey"))
        dbCommand.AddParameter("@InsertedApprovalStepUserDefKey", parms("dragKey"))
        dbCommand.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
        addTable(dbCommand.ExecuteDataTable("sptApprovalStepUserDefUpdateDisplayOrder"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Saves edits to an existing request definition and can clear its selectable spec list and
    ''' deliverable-type list in the same call.
    ''' </summary>
    Public Function updateProjectRequest(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim reqData As Fluorine.ASObject = parms("requestDef")
        ' The two delete flags default to False when blank. A client sets them when a list option
        ' is switched off, so the stored list entries are removed after a successful save.
        Dim deleteSpecList As Boolean = OverrideBlank(parms("deleteSpecList"), False)
        Dim deleteTypeList As Boolean = OverrideBlank(parms("deleteTypeList"), False)
        ' The key comes from inside requestDef, not from a top-level parm, and is converted to
        ' Integer before the try block, so a missing key throws here rather than being recorded by
        ' appendError.
        Dim requestDefKey As Integer = reqData("RequestDefKey")
        ' This parameter set differs from the insert's: it adds RequestDefKey, HideDueDate and
        ' RestrictAfterApproval, and sends the print flag as @PrintSpecOnSeparatePages.
        Try
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey)
            dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dbCommand.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(userKey))
            dbCommand.AddParameter("@RequestName", SqlDbType.VarChar, 200, DBValue(reqData("RequestName")))
            dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(reqData("FieldSetKey")))
            dbCommand.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, DBValue(reqData("RequestPrefix")))
            dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(reqData("Description")))
            dbCommand.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, DBValue(reqData("ProjectDescription")))
            dbCommand.AddParameter("@NextRequestNum", SqlDbType.Int, 16, DBValue(reqData("NextRequestNum")))
            dbCommand.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayProjectFields")))
            dbCommand.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayClientProjNbr")))
            dbCommand.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, DBValue(reqData("RequireProjectName")))
            dbCommand.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, DBValue(reqData("RequireProjectDescription")))
            dbCommand.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, DBValue(reqData("RequesterToProjectTeam")))
            dbCommand.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, DBValue(reqData("SendConfirmation")))
            dbCommand.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, DBValue(reqData("ConfirmationMessage")))
            dbCommand.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(reqData("Active")))
            dbCommand.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(reqData("UseDefaultNameAndEmail")))
            dbCommand.AddParameter("@MinDays", DBValue(reqData("MinDays")))
            dbCommand.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, DBValue(reqData("DisplayCampaign")))
            dbCommand.AddParameter("@PrintSpecOnSeparatePages", SqlDbType.TinyInt, 16, DBValue(reqData("PrintSpecOnSeparatePages")))
            dbCommand.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, DBValue(reqData("TemplateProjectNumber")))
            dbCommand.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("RejectEmailSubject")))
            dbCommand.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("ApproveEmailSubject")))
            dbCommand.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("SendForApprovalEmailSubject")))
            dbCommand.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, OverrideBlank(reqData("DisplayDivisionProduct"), 0))
            dbCommand.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, OverrideBlank(reqData("RequireAttachments"), 0))
            dbCommand.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(reqData("ClientEmailSubject")))
            dbCommand.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, OverrideBlank(reqData("SelectSpecAddList"), 0))
            dbCommand.AddParameter("@HideDueDate", SqlDbType.TinyInt, 1, OverrideBlank(reqData("HideDueDate"), 0))
            dbCommand.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, OverrideBlank(reqData("IncludesDeliverables"), 0))
            dbCommand.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, OverrideBlank(reqData("DeliverableTypeList"), 0))
            dbCommand.AddParameter("@NotifyUsersWhenSentForReview", SqlDbType.TinyInt, 16, OverrideBlank(reqData("NotifyUsersWhenSentForReview"), 1))
            dbCommand.AddParameter("@EmailOnProjectCreate", OverrideBlank(reqData("EmailOnProjectCreate"), 0))
            dbCommand.AddParameter("@RestrictAfterApproval", OverrideBlank(reqData("RestrictAfterApproval"), 0))
            dbCommand.AddParameter("@SendIndividualApprovedEmails", OverrideBlank(reqData("SendIndividualApprovedEmails"), 1))

            dbCommand.ExecNonQuery("sptRequestDefUpdate")
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        ' Error handling matches insertProjectRequest: -1 gives a message, -2 the code "-2" under
        ' requestDef, and other negative values add nothing.
        If dbCommand.ReturnValue < 0 Then
            If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be updated")
            If dbCommand.ReturnValue = -2 Then appendError("-2", "requestDef")
        Else
            ' The list deletions run only after a non-negative update result, so a refused update
            ' never clears the lists.
            If deleteSpecList Then
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", requestDefKey)
                dbCommand.ExecNonQuery("sptRequestDefListSpecDeleteAll")
            End If

            If deleteTypeList Then
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", requestDefKey)
                dbCommand.ExecNonQuery("sptRequestDefListTypeDeleteAll")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Updates one spec sheet's request, field set, subject and description by its key; only a -1
    ''' result produces a message.
    ''' </summary>
    Public Function updateSpecSheet(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim reqData As Fluorine.ASObject = parms("specSheet")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefSpecKey", SqlDbType.Int, 16, DBValue(reqData("RequestDefSpecKey")))
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, DBValue(reqData("RequestDefKey")))
        dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(reqData("FieldSetKey")))
        dbCommand.AddParameter("@Subject", SqlDbType.VarChar, 200, DBValue(reqData("Subject")))
        dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(reqData("Description")))

        dbCommand.ExecNonQuery("sptRequestDefSpecUpdate")
        If dbCommand.ErrorCount = 0 Then
            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then ErrorAdd("This value could not be updated")
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Saves a drag-and-drop reorder of a definition's spec sheets, following the same dragKey and
    ''' displayOrder pattern as the step reorder.
    ''' </summary>
    Public Function updateSpecSheetDisplayOrder(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", parms("requestDefKey"))
        dbCommand.AddParameter("@InsertedRequestDefSpecKey", parms("dragKey"))
        dbCommand.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
        addTable(dbCommand.ExecuteDataTable("sptRequestDefSpecUpdateDisplayOrder"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Inserts or updates one approval step definition, depending on its key, and returns the
    ''' step's key in either case.
    ''' </summary>
    Public Function updateStepDef(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' This method does not call checkAccess; the only gate is isClientVendorLogin, so any
        ' other logged-in user passes it.
        If isClientVendorLogin Then Return setResponseAccessDenied()

        Dim stepData As New Fluorine.ASObject
        stepData = parms("Data")

        ' A key below 1 marks a new step. For example 0 or -1 takes the insert branch, while 12
        ' updates step 12. The entity and entity key come from the client, so the same method
        ' serves any entity type.
        If stepData("ApprovalStepDefKey") < 1 Then
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dbCommand.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(stepData("Entity")))
            dbCommand.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(stepData("EntityKey")))
            dbCommand.AddParameter("@Subject", DBValue(stepData("Subject")))
            dbCommand.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(stepData("Action")))
            dbCommand.AddParameter("@Instructions", DBValue(stepData("Instructions")))
            dbCommand.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, DBValue(stepData("EnableRouting")))
            dbCommand.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, DBValue(stepData("AllApprove")))
            dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            dbCommand.AddParameter("@DaysToApprove", SqlDbType.Int, 16, DBValue(stepData("DaysToApprove")))
            dbCommand.AddParameter("@ApprovalUsers", DBValue(stepData("ApprovalUsers")))
            dbCommand.AddParameter("@NotifyUsers", DBValue(stepData("NotifyUsers")))
            dbCommand.ExecNonQuery("sptApprovalStepDefInsert")
            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then appendError("-1", "row")
            End If

            ' The new key from the output parameter replaces the client's placeholder; if the
            ' output is blank, for example after a failed insert, it becomes 0.
            stepData("ApprovalStepDefKey") = OverrideBlank(dbCommand.GetParameterValue("@oIdentity"), 0)
        Else
            ' Update the record
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(stepData("ApprovalStepDefKey")))
            dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dbCommand.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(stepData("Entity")))
            dbCommand.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(stepData("EntityKey")))
            dbCommand.AddParameter("@Subject", DBValue(stepData("Subject")))
            dbCommand.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(stepData("Action")))
            dbCommand.AddParameter("@Instructions", DBValue(stepData("Instructions")))
            dbCommand.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, DBValue(stepData("EnableRouting")))
            dbCommand.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, DBValue(stepData("AllApprove")))
            dbCommand.AddParameter("@DaysToApprove", SqlDbType.Int, 16, DBValue(stepData("DaysToApprove")))
            dbCommand.AddParameter("@ApprovalUsers", DBValue(stepData("ApprovalUsers")))
            dbCommand.AddParameter("@NotifyUsers", DBValue(stepData("NotifyUsers")))
            dbCommand.ExecNonQuery("sptApprovalStepDefUpdate")

            If dbCommand.ReturnValue < 0 Then
                ' Insert and update failures use different codes, "-1" and "-3", so the client can
                ' tell which operation failed.
                If dbCommand.ReturnValue = -1 Then appendError("-3", "row")
            End If
        End If
        ' data.Add returns either the fresh key from the insert or the unchanged key from the
        ' update.
        data.Add("approvalStepDefKey", stepData("ApprovalStepDefKey"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Replaces the ordered user list of one approval step: every existing assignment is deleted,
    ''' then the users are inserted again in the order the client sent them.
    ''' </summary>
    Public Function updateApprovers(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim keys As New ArrayList
        Dim delusers As String = ""
        Dim bDeleted As Boolean = False
        ' This local data shadows the inherited data for the rest of the method; it holds the
        ' client's step record and only supplies ApprovalStepDefKey, so nothing is added to the
        ' reply payload here.
        Dim data As New Fluorine.ASObject
        data = parms("Data")


        Dim users As Array = parms("Users")
        Dim user As Object
        ' Each element of Users is read late-bound through user("AssignedUserKey"), so the
        ' elements must support indexing by that name.
        For Each user In users
            keys.Add(user("AssignedUserKey"))
        Next

        'force load
        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(data("ApprovalStepDefKey")))
        ' The current assignments are loaded only to test that the query returned a view; the rows
        ' themselves are not read.
        Dim dv As DataView = dbCommand.ExecuteDataView("sptApprovalStepUserDefGetList")

        ' The delete and re-insert happen only when a view came back. If it is Nothing, the step's
        ' users are left unchanged and the call still returns a normal response.
        If dv IsNot Nothing Then
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@approvalStepDefKey", DBValue(data("ApprovalStepDefKey")))
            delusers = "Delete tApprovalStepUserDef Where ApprovalStepDefKey = @approvalStepDefKey"
            ' The delete removes all of the step's user rows with one parameterized statement,
            ' which is why the inserts below must cover the full list.
            dbCommand.ExecNonQuery(CommandType.Text, delusers, True)
            bDeleted = True
            ' DisplayOrder is rebuilt from 1 in the array order sent by the client, so three users
            ' get 1, 2 and 3 regardless of their previous order.
            Dim insertOrder As Integer = 1
            For Each user In parms("Users")
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(data("ApprovalStepDefKey")))
                dbCommand.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")))
                dbCommand.AddParameter("@DisplayOrder", insertOrder)
                dbCommand.AddParameter("@Entity", "User")
                dbCommand.ExecNonQuery("sptApprovalStepUserDefInsert")
                insertOrder += 1
                If dbCommand.ReturnValue < 0 Then
                    ' A failed insert records the code "-4" but the loop continues, so the
                    ' remaining users are still inserted.
                    If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
                End If
            Next
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Adds field sets to a definition's selectable spec list and turns the list option on if it
    ''' was off, then returns the refreshed list.
    ''' </summary>
    Public Function addSelectedSpecSheets(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim requestDefKey As Long = parms("requestDefKey")
        Dim addData As Array = parms("addData")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey)
        ' The definition row is read first only to inspect its SelectSpecAddList flag.
        Dim drReqDef As DataRow = dbCommand.ExecuteDataRow("sptRequestDefGet")

        ' Adding entries to the list implies using it, so a flag of 0 (or blank) is set to 1 with
        ' inline SQL. The key is bound as a string and converted by the database.
        If OverrideBlank(drReqDef("SelectSpecAddList"), 0) = 0 Then
            Dim cSQL As String = ""
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@requestDefKey", requestDefKey.ToString)
            cSQL = "UPDATE tRequestDef set SelectSpecAddList = 1 Where RequestDefKey = @requestDefKey"
            dbCommand.ExecNonQuery(CommandType.Text, cSQL, True)
        End If


        ' One insert runs per selected item, each taking FieldSetKey from the element; a -1 result
        ' records "-4" and the loop moves on to the next item.
        For Each ob In addData
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey)
            dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, ob("FieldSetKey"))
            dbCommand.ExecNonQuery("sptRequestDefListSpecInsert")

            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
            End If
        Next

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", requestDefKey)
        ' The list is read again after the inserts so the reply reflects what the database now
        ' holds, including rows the client did not send.
        data.Add("addSheets", dbCommand.ExecuteDataTable("sptRequestDefListSpecGet"))

        Return setResponse()
    End Function
    'START: 20130411 Customizations functionality =====================================
    Public Function getAvailableDeliverableTypes(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response
        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@CompanyKey", companyKey)
        dbCommand.AddParameter("@Active", 1)
        ' Lists the company's active deliverable types, attached under the table name delivTypes
        ' so the client can find them by name.
        addTable(dbCommand.ExecuteDataTable("sptDeliverableTypeGetList"), "delivTypes")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Mirrors addSelectedSpecSheets for deliverable types: it turns the DeliverableTypeList flag
    ''' on if needed, inserts each selected type and returns the refreshed list.
    ''' </summary>
    Public Function addSelectedDeliverableTypes(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim requestDefKey As Long = parms("requestDefKey")
        Dim addData As Array = parms("addData")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey)
        Dim drReqDef As DataRow = dbCommand.ExecuteDataRow("sptRequestDefGet")

        ' A flag of 0 or blank is set to 1 before the inserts, so the definition starts using its
        ' type list as soon as entries are added.
        If OverrideBlank(drReqDef("DeliverableTypeList"), 0) = 0 Then
            Dim cSQL As String = ""

            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@requestDefKey", requestDefKey.ToString)
            cSQL = "UPDATE tRequestDef set DeliverableTypeList = 1 Where RequestDefKey = @requestDefKey"
            dbCommand.ExecNonQuery(CommandType.Text, cSQL, True)
        End If

        For Each ob In addData
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, requestDefKey)
            dbCommand.AddParameter("@DeliverableTypeKey", SqlDbType.Int, 16, ob("DeliverableTypeKey"))
            dbCommand.ExecNonQuery("sptRequestDefListTypeInsert")

            If dbCommand.ReturnValue < 0 Then
                If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
            End If
        Next

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", requestDefKey)
        ' Returned under addTypes, the same key getRequestByKey uses, so the client can replace
        ' its list directly.
        data.Add("addTypes", dbCommand.ExecuteDataTable("sptRequestDefListTypeGet"))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Removes one entry from the deliverable-type list and echoes the converted key back, so a
    ''' blank input returns 0.
    ''' </summary>
    Public Function deleteRequestDefListType(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        Dim requestDefTypeListKey As Long = OverrideBlank(parms("requestDefTypeListKey"), 0)
        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefTypeListKey", requestDefTypeListKey)
        dbCommand.ExecNonQuery("sptRequestDefListTypeDelete")
        data("requestDefTypeListKey") = requestDefTypeListKey
        Return setResponse()
    End Function
    'END: 20130411 ====================================================================
    Public Function copyProjectRequest(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("", 0, "adminsetup_projrequest", True) Then Return setResponseAccessDenied()

        ' Clones the request definition given by copyRequestKey into a new one, then copies its
        ' security access, spec sheets, approval steps with their users and notify lists, custom
        ' fields, and, when those options are on, its selectable spec and deliverable-type lists.
        Dim copyRequestKey As Integer = parms("copyRequestKey")

        dbCommand.RemoveParameters()
        dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, copyRequestKey)
        Dim drCopy As Fluorine.ASObject = getASObjectFromDataRow(dbCommand.ExecuteDataRow("sptRequestDefGet"))
        ' The source's field set key is kept so its field list can be copied into the new field
        ' set near the end.
        Dim fieldSetKey As Long = drCopy("FieldSetKey")

        Dim bCopySpecs As Boolean = False
        ' Only a stored value of exactly 1 turns on copying of the selectable spec list; the
        ' deliverable-type list is tested later with a non-zero check instead.
        If OverrideBlank(drCopy("SelectSpecAddList"), 0) = 1 Then bCopySpecs = True

        Dim cf As New GALTEVIO.Framework.CFManager
        ' The copy gets its own new field set rather than sharing the source's, so later field
        ' edits on either definition stay separate.
        Dim newFieldSetKey As Long = cf.GetNewFieldSetKey("RequestDef", companyKey, "RequestDef", userKey)

        ' The name and prefix are derived from the source. For example, name "Intake" and prefix
        ' "WEB" give "Copy Of Intake" and "CO_WEB"; blank values give "Copy Of " and "CO_".
        Dim requestCopy As String = "Copy Of " & OverrideBlank(drCopy("RequestName"), "")
        Dim prefixCopy As String = "CO_" & OverrideBlank(drCopy("RequestPrefix"), "")
        Try
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dbCommand.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(userKey))
            dbCommand.AddParameter("@RequestName", SqlDbType.VarChar, 200, DBValue(requestCopy))
            dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newFieldSetKey)
            dbCommand.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, DBValue(prefixCopy))
            dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(drCopy("Description")))
            dbCommand.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, DBValue(drCopy("ProjectDescription")))
            ' Numbering restarts at 1 on the copy instead of continuing from the source's next
            ' request number.
            dbCommand.AddParameter("@NextRequestNum", SqlDbType.Int, 16, DBValue(1))
            dbCommand.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, DBValue(drCopy("DisplayProjectFields")))
            dbCommand.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, DBValue(drCopy("DisplayClientProjNbr")))
            dbCommand.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, DBValue(drCopy("RequireProjectName")))
            dbCommand.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, DBValue(drCopy("RequireProjectDescription")))
            dbCommand.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, DBValue(drCopy("RequesterToProjectTeam")))
            dbCommand.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, DBValue(drCopy("SendConfirmation")))
            dbCommand.AddParameter("@ConfirmationMessage", SqlDbType.VarChar, 500, DBValue(drCopy("ConfirmationMessage")))
            dbCommand.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(drCopy("Active")))
            dbCommand.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(drCopy("UseDefaultNameAndEmail")))
            dbCommand.AddParameter("@MinDays", DBValue(drCopy("MinDays")))
            dbCommand.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, DBValue(drCopy("DisplayCampaign")))
            dbCommand.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, DBValue(drCopy("PrintSpecOnSeparatePages")))
            dbCommand.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, DBValue(drCopy("TemplateProjectNumber")))
            dbCommand.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(drCopy("RejectEmailSubject")))
            dbCommand.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(drCopy("ApproveEmailSubject")))
            dbCommand.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(drCopy("SendForApprovalEmailSubject")))
            dbCommand.AddParameter("@DisplayDivisionProduct", SqlDbType.TinyInt, 16, OverrideBlank(drCopy("DisplayDivisionProduct"), 0))
            dbCommand.AddParameter("@RequireAttachments", SqlDbType.TinyInt, 16, OverrideBlank(drCopy("RequireAttachments"), 0))
            dbCommand.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(drCopy("ClientEmailSubject")))
            dbCommand.AddParameter("@SelectSpecAddList", SqlDbType.TinyInt, 16, OverrideBlank(drCopy("SelectSpecAddList"), 0))
            dbCommand.AddParameter("@IncludesDeliverables", SqlDbType.TinyInt, 16, OverrideBlank(drCopy("IncludesDeliverables"), 0))
            dbCommand.AddParameter("@DeliverableTypeList", SqlDbType.TinyInt, 16, OverrideBlank(drCopy("DeliverableTypeList"), 0))
            dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            dbCommand.ExecNonQuery("sptRequestDefInsert")
        Catch ex As Exception
            appendError(ex.Message, "row")
            ' Unlike insertProjectRequest, an exception here ends the call at once, so nothing
            ' further is copied when the new definition was not created.
            Return setResponse()
        End Try

        ' A negative result stops the copy as well; -1 and -2 are reported as codes, and any other
        ' negative value returns with no error added.
        If dbCommand.ReturnValue < 0 Then
            If dbCommand.ReturnValue = -1 Then appendError("-1", "row")
            If dbCommand.ReturnValue = -2 Then appendError("-2", "row")
            Return setResponse()
        Else
            ' Every copy step below depends on this new key, which is why the definition insert
            ' must come first and succeed.
            Dim reqKey As Integer = dbCommand.GetParameterValue("@oIdentity")
            data("RequestKey") = reqKey

            'copy securities
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@CompanyKey", companyKey)
            dbCommand.AddParameter("@Entity", "tRequestDef")
            dbCommand.AddParameter("@EntityKey", copyRequestKey)
            Dim arr As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptSecurityAccessGetAssigned"))
            ' Each assignment of the source is replayed on the new key. Rows whose SecurityEntity
            ' is tSecurityGroup are copied as group grants, and every other row is treated as a
            ' user grant keyed by SecurityEntityKey.
            For r As Integer = 0 To arr.Length - 1
                If arr(r)("SecurityEntity") = "tSecurityGroup" Then
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@CompanyKey", companyKey)
                    dbCommand.AddParameter("@Entity", "tRequestDef")
                    dbCommand.AddParameter("@EntityKey", reqKey)
                    dbCommand.AddParameter("@SecurityGroupKey", arr(r)("SecurityGroupKey"))
                    dbCommand.ExecNonQuery("sptSecurityAccessInsert")
                Else
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@CompanyKey", companyKey)
                    dbCommand.AddParameter("@Entity", "tRequestDef")
                    dbCommand.AddParameter("@EntityKey", reqKey)
                    dbCommand.AddParameter("@SecurityGroupKey", 0)
                    dbCommand.AddParameter("@UserKey", arr(r)("SecurityEntityKey"))
                    dbCommand.ExecNonQuery("sptSecurityAccessInsert")
                End If
            Next

            'copy spec sheets
            dbCommand.RemoveParameters()
            ' The source's attached spec sheets are re-inserted on the new definition with the
            ' same field set, subject and description; a -1 records "-3" and the loop continues.
            dbCommand.AddParameter("@RequestDefKey", copyRequestKey)
            arr = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptRequestDefSpecGetList"))
            For r As Integer = 0 To arr.Length - 1
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, DBValue(reqKey))
                dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(arr(r)("FieldSetKey")))
                dbCommand.AddParameter("@Subject", SqlDbType.VarChar, 200, DBValue(arr(r)("Subject")))
                dbCommand.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(arr(r)("Description")))
                dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                dbCommand.ExecNonQuery("sptRequestDefSpecInsert")

                If dbCommand.ErrorCount = 0 Then
                    If dbCommand.ReturnValue < 0 Then
                        If dbCommand.ReturnValue = -1 Then appendError("-3", "row")
                    End If
                End If
            Next

            'steps
            dbCommand.RemoveParameters()
            ' Approval steps are read with the same inline query getApprovalSteps uses, keyed on
            ' the source request, so they come back in DisplayOrder and are re-created in that
            ' order.
            dbCommand.AddParameter("@copyRequestKey", copyRequestKey)
            Dim cSQL As String = " SELECT * "
            cSQL &= " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText "
            cSQL &= " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey "
            cSQL &= " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users "
            cSQL &= " from tApprovalStepDef asd (nolock) WHERE Entity = 'ProjectRequest' and EntityKey = @copyRequestKey "
            cSQL &= " Order By asd.DisplayOrder"
            arr = getArrayFromDataTable(dbCommand.ExecuteDataTable(CommandType.Text, cSQL))
            For r As Integer = 0 To arr.Length - 1
                ' The source step's key is saved before the insert because the user and notify
                ' lists below are read from the source step.
                Dim approvalStepDefKey As Object = arr(r)("ApprovalStepDefKey")

                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
                dbCommand.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(arr(r)("Entity")))
                dbCommand.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(reqKey))
                dbCommand.AddParameter("@Subject", DBValue(arr(r)("Subject")))
                dbCommand.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(arr(r)("Action")))
                dbCommand.AddParameter("@Instructions", DBValue(arr(r)("Instructions")))
                dbCommand.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, DBValue(arr(r)("EnableRouting")))
                dbCommand.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, DBValue(arr(r)("AllApprove")))
                dbCommand.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                dbCommand.AddParameter("@DaysToApprove", SqlDbType.Int, 16, DBValue(arr(r)("DaysToApprove")))
                dbCommand.AddParameter("@ApprovalUsers", DBValue(arr(r)("ApprovalUsers")))
                dbCommand.AddParameter("@NotifyUsers", DBValue(arr(r)("NotifyUsers")))
                ' Each step is inserted on the new definition key; a failed insert records "-4"
                ' and skips copying that step's users and notify list.
                dbCommand.ExecNonQuery("sptApprovalStepDefInsert")

                If dbCommand.ReturnValue < 0 Then
                    If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
                Else
                    ' Users and notify entries must be attached to the new step, so its key from
                    ' the output parameter is read before any of them are inserted.
                    Dim newApprovalStepDefKey As Long = dbCommand.GetParameterValue("@oIdentity")
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@CompanyKey", companyKey)
                    dbCommand.AddParameter("@ApprovalStepDefKey", approvalStepDefKey)
                    Dim arrUsers As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptApprovalStepUserDefGetList"))
                    ' User rows get a DisplayOrder rebuilt from 1 in the order the list procedure
                    ' returns them; an Entity that is blank falls back to "User".
                    Dim insertOrder As Integer = 1
                    For Each ob As Object In arrUsers
                        dbCommand.RemoveParameters()
                        dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(newApprovalStepDefKey))
                        dbCommand.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(ob("AssignedUserKey")))
                        dbCommand.AddParameter("@DisplayOrder", insertOrder)
                        dbCommand.AddParameter("@Entity", OverrideBlank(ob("Entity"), "User"))
                        dbCommand.ExecNonQuery("sptApprovalStepUserDefInsert")
                        insertOrder += 1
                        If dbCommand.ReturnValue < 0 Then
                            If dbCommand.ReturnValue = -1 Then appendError("-5", "row")
                        End If
                    Next
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@CompanyKey", companyKey)
                    dbCommand.AddParameter("@ApprovalStepDefKey", approvalStepDefKey)
                    ' The notify list is copied the same way, with its order counter reset to 1 so
                    ' the numbering starts over for the second list.
                    Dim arrNotify As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptApprovalStepNotifyDefGetList"))
                    insertOrder = 1
                    For Each ob As Object In arrNotify
                        dbCommand.RemoveParameters()
                        dbCommand.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(newApprovalStepDefKey))
                        dbCommand.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(ob("AssignedUserKey")))
                        dbCommand.AddParameter("@DisplayOrder", insertOrder)
                        dbCommand.AddParameter("@Entity", OverrideBlank(ob("Entity"), "User"))
                        dbCommand.ExecNonQuery("sptApprovalStepNotifyDefInsert")
                        insertOrder += 1
                        If dbCommand.ReturnValue < 0 Then
                            If dbCommand.ReturnValue = -1 Then appendError("-5", "row")
                        End If
                    Next
                End If
            Next

            'copy CF
            dbCommand.RemoveParameters()
            dbCommand.AddParameter("@FieldSetKey", fieldSetKey)
            ' The source field set's field definitions are copied into the new field set with
            ' direct inserts, one row per field, keeping each field's DisplayOrder.
            Dim arrCF As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("spCF_GetFieldSetFields"))
            For Each cfOb As Fluorine.ASObject In arrCF
                cSQL = ""
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@fieldSetKey", newFieldSetKey)
                dbCommand.AddParameter("@fieldDefKey", cfOb("FieldDefKey"))
                dbCommand.AddParameter("@displayOrder", cfOb("DisplayOrder"))
                cSQL = "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (@fieldSetKey,@fieldDefKey,@displayOrder)"
                dbCommand.ExecNonQuery(CommandType.Text, cSQL, True)
            Next

            'spec sheets
            If bCopySpecs Then
                ' Runs only when the source's SelectSpecAddList is 1; each listed field set is
                ' inserted on the new key, and a -1 records "-4".
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", copyRequestKey)
                Dim arrSpec As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptRequestDefListSpecGet"))
                For Each spec In arrSpec
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, reqKey)
                    dbCommand.AddParameter("@FieldSetKey", SqlDbType.Int, 16, spec("FieldSetKey"))
                    dbCommand.ExecNonQuery("sptRequestDefListSpecInsert")

                    If dbCommand.ReturnValue < 0 Then
                        If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
                    End If
                Next
            End If

            'deliverable types
            If OverrideBlank(drCopy("DeliverableTypeList"), 0) <> 0 Then
                ' Runs when the source's DeliverableTypeList is non-zero; each type key is
                ' inserted on the new key with the same "-4" error code on -1.
                dbCommand.RemoveParameters()
                dbCommand.AddParameter("@RequestDefKey", copyRequestKey)
                Dim arrType As Array = getArrayFromDataTable(dbCommand.ExecuteDataTable("sptRequestDefListTypeGet"))
                For Each typ As Object In arrType
                    dbCommand.RemoveParameters()
                    dbCommand.AddParameter("@RequestDefKey", SqlDbType.Int, 16, reqKey)
                    dbCommand.AddParameter("@DeliverableTypeKey", SqlDbType.Int, 16, typ("DeliverableTypeKey"))
                    dbCommand.ExecNonQuery("sptRequestDefListTypeInsert")

                    If dbCommand.ReturnValue < 0 Then
                        If dbCommand.ReturnValue = -1 Then appendError("-4", "row")
                    End If
                Next
            End If
        End If

        ' The new key stays in data as RequestKey even if some of the later copy steps recorded
        ' errors.
        Return setResponse()
    End Function
#End Region

#Region " Routing Setup "
#End Region
End Class
End Namespace
