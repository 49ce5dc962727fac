' Serves client remote calls that manage change request definitions and the security groups
' allowed to use each one. Every public function runs initRequest, then checks the
' "adminsetup_changerequest" access right, then calls stored procedures whose results go into data
' or response before setResponse builds the reply. Security access rows are keyed by company, the
' entity string "tChangeDef" and the definition key, so the get, add, delete and copy paths must
' all pass that same string. Insert and copy obtain a new field set key from CFManager before
' writing the definition row, and delete removes the field set only after the definition delete
' returns no negative value. Copying rebuilds security, approval steps with their approvers and
' notify users, and field set fields under the new definition.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
''' <summary>
''' Each public function takes the client request object and returns either the reply from
''' setResponse, the access-denied reply, or response unchanged when initRequest fails.
''' </summary>
Public Class ChangeX
    Inherits RemoteObjectHandler


    ''' <summary>
    ''' Returns the company's definitions under the key "list". packageSetup runs only when loaded()
    ''' is false, so repeat calls skip the cache setup and go straight to the list query.
    ''' </summary>
    Public Function loadChangeRequests(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()
        If Not loaded() Then
            ' Comma-separated names of the three cache groups passed to packageSetup, with an
            ' empty flush list.
            Dim cacheGroups As String = "adminsetup_billing,cm_editcontacts,adminsetup_changerequest"
            Dim flush As String = ""
            packageSetup(data, , cacheGroups, flush)
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Active and UserKey are sent as DBNull rather than a value, so the list is not narrowed
        ' by these parameters from this side.
        d.AddParameter("@Active", DBNull.Value)
        d.AddParameter("@UserKey", DBNull.Value)
        addTable(d.ExecuteDataTable("sptChangeDefGetList"), "list")


        Return setResponse()
    End Function

    ''' <summary>
    ''' Fills two reply entries: "changeDef" as a single object built from the definition row, and
    ''' "securityGroups" as the table of groups assigned to that definition.
    ''' </summary>
    Public Function getChangeRequestByKey(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        ' OverrideBlank is given -1 as the fallback when changeKey is blank.
        Dim changeKey As Integer = CInt(OverrideBlank(parms("changeKey"), -1))
        d.RemoveParameters()
        d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, changeKey)
        data.Add("changeDef", getASObjectFromDataRow(d.ExecuteDataRow("sptChangeDefGet")))

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' The entity string "tChangeDef" must match the one used by addSecurityAccess,
        ' deleteSecurityAccess and copyChangeDef, or the assigned rows will not be found.
        d.AddParameter("@Entity", "tChangeDef")
        d.AddParameter("@EntityKey", changeKey)
        data.Add("securityGroups", d.ExecuteDataTable("sptSecurityAccessGetAssigned"))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the company's groups that are not already in the client's existingSecurityGroups
    ''' list, each offered as a view-only entry under response("SecurityGroups").
    ''' </summary>
    Public Function getAvailableSecurityList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        Dim existingSecurityGroupList As Array = parms("existingSecurityGroups")

        Dim existingGroups As New Hashtable()
        Dim gk As String
        For Each buyerObj As ASObject In existingSecurityGroupList
            ' Keys get an "sg" prefix here and in the lookup below so both sides compare the same
            ' string form; for example group key 12 becomes "sg12" in both loops.
            gk = "sg" & OverrideBlank(buyerObj("SecurityGroupKey"), 0, "")
            ' Hashtable.Add throws on a duplicate key, so a group listed twice by the client is
            ' only stored once.
            If Not existingGroups.Contains(gk) Then
                existingGroups.Add(gk, True) 'setting view to true only
            End If
        Next

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' @Active is passed as 1 to this procedure, unlike the DBNull used by loadChangeRequests.
        d.AddParameter("@Active", 1)
        Dim groups As Array = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"))
        Dim availGroupList As New ArrayList()
        Dim aGroup As ASObject
        For Each group As ASObject In groups
            ' A group is offered only if its prefixed key is absent from the set built from the
            ' client's list.
            If Not existingGroups.Contains("sg" & OverrideBlank(group("SecurityGroupKey"), 0, "")) Then
                aGroup = New ASObject()
                aGroup("SecurityGroupKey") = OverrideBlank(group("SecurityGroupKey"), 0, "")
                aGroup("GroupName") = OverrideBlank(group("GroupName"))
                ' Every offered group starts with CanView 1, CanEdit 0 and the label "view only".
                aGroup("CanView") = 1
                aGroup("CanEdit") = 0
                aGroup("EditLabel") = "view only"
                availGroupList.Add(aGroup)
            End If
        Next

        ' The list is set on response directly, not on data, as a plain array.
        response("SecurityGroups") = availGroupList.ToArray()

        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds one access row per key in the pipe-delimited securityGroupKeys string; for example
    ''' "4|9|15" gives three inserts for the same changeDefKey.
    ''' </summary>
    Public Function addSecurityAccess(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        Dim securityGKeys As Object = parms("securityGroupKeys")
        ' VB Split on an empty string returns one empty element, so the loop still runs once in
        ' that case.
        Dim array As String() = Split(securityGKeys, "|")
        For Each key As String In array
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", "tChangeDef")
            d.AddParameter("@EntityKey", parms("changeDefKey"))
            d.AddParameter("@SecurityGroupKey", key)
            d.ExecNonQuery("sptSecurityAccessInsert")
        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes a single group's access to one definition. A return value of -1 is reported as error
    ''' "-20" against "row"; other negative values add no error.
    ''' </summary>
    Public Function deleteSecurityAccess(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Entity", "tChangeDef")
        d.AddParameter("@EntityKey", parms("changeDefKey"))
        d.AddParameter("@SecurityGroupKey", parms("securityGroupKey"))
        d.ExecNonQuery("sptSecurityAccessDelete")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-20", "row")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates a definition from the client's changeDef object and, on success, returns its new key
    ''' as data("ChangeKey").
    ''' </summary>
    Public Function insertChangeRequest(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        Dim changeDef As ASObject = parms("changeDef")
        Dim manager As New GALTEVIO.Framework.CFManager()
        Dim changeKey As Integer
        ' The field set key is obtained before the insert so it can be stored on the new
        ' definition; it is requested even if the insert later fails.
        Dim fieldSetKey As Long = manager.GetNewFieldSetKey("ChangeDef", companyKey, "ChangeDef", userKey)
        ' An exception from the insert is recorded with its message against "row", and the return
        ' value is still checked afterwards.
        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, DBValue(changeDef("ChangeName")))
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, fieldSetKey)
            d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(changeDef("Description")))
            d.AddParameter("@ShowSpecs", SqlDbType.VarChar, 500, DBValue(changeDef("ShowSpecs")))
            d.AddParameter("@ShowProjectCF", SqlDbType.VarChar, 500, DBValue(changeDef("ShowProjectCF")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(changeDef("Active")))
            d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("RejectEmailSubject")))
            d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ApproveEmailSubject")))
            d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("SendForApprovalEmailSubject")))
            d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ClientEmailSubject")))
            d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, DBValue(changeDef("SendConfirmation")))
            d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(changeDef("UseDefaultNameAndEmail")))
            d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ApproveStepSubject")))
            d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, DBValue(changeDef("SendPRTeamNotify")))
            ' Output parameter carrying the new definition key, read only when the return value is
            ' not negative.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptChangeDefInsert")
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        ' -1 adds the text "This value could not be updated" through ErrorAdd, while -2 adds the
        ' code "-2" against "changeDef".
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then ErrorAdd("This value could not be updated")
            If d.ReturnValue = -2 Then appendError("-2", "changeDef")
        Else

            ' The identity output is converted to Integer and handed back so the client can refer
            ' to the new row.
            changeKey = CType(d.GetParameterValue("@oIdentity"), Integer)
            data("ChangeKey") = changeKey

        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves edits to an existing definition. The key and FieldSetKey both come from the client's
    ''' changeDef object, so the field set is kept, not regenerated.
    ''' </summary>
    Public Function updateChangeRequest(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        Dim changeDef As ASObject = parms("changeDef")
        ' The key is read from inside changeDef, not from a top-level request parameter as the
        ' delete and security functions do.
        Dim changeDefKey As Integer = changeDef("ChangeDefKey")

        Try
            d.RemoveParameters()
            d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, changeDefKey)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, DBValue(changeDef("ChangeName")))
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, DBValue(changeDef("FieldSetKey")))
            d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(changeDef("Description")))
            d.AddParameter("@ShowSpecs", SqlDbType.TinyInt, 16, DBValue(changeDef("ShowSpecs")))
            d.AddParameter("@ShowProjectCF", SqlDbType.TinyInt, 16, DBValue(changeDef("ShowProjectCF")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(changeDef("Active")))
            d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("RejectEmailSubject")))
            d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ApproveEmailSubject")))
            d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("SendForApprovalEmailSubject")))
            d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ClientEmailSubject")))
            d.AddParameter("@SendConfirmation", SqlDbType.VarChar, 300, DBValue(changeDef("SendConfirmation")))
            d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(changeDef("UseDefaultNameAndEmail")))
            d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, DBValue(changeDef("ApproveStepSubject")))
            d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, DBValue(changeDef("SendPRTeamNotify")))
            d.ExecNonQuery("sptChangeDefUpdate")
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then ErrorAdd("This value could not be updated")
            ' A -2 result is reported against "requestDef", whereas insert reports it against
            ' "changeDef".
            If d.ReturnValue = -2 Then appendError("-2", "requestDef")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a definition and then its field set. The field set delete runs only when the
    ''' definition delete returns no negative value, so a failed delete leaves the field set in
    ''' place.
    ''' </summary>
    Public Function deleteChangeDef(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, parms("changeDefKey"))
        d.ExecNonQuery("sptChangeDefDelete")
        If d.ReturnValue < 0 Then

            If d.ReturnValue = -1 Then appendError("-1", "row")
        Else
            d.RemoveParameters()
            ' The field set key comes from the client, with 0 as the OverrideBlank fallback.
            d.AddParameter("@FieldSetKey", OverrideBlank(parms("fieldSetKey"), 0, ""))
            d.ExecNonQuery("spCF_tFieldSetDelete")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Copies a definition in order: read the source, insert the new definition, then copy security
    ''' groups, approval steps with approvers and notify users, and field set fields. If the new
    ''' definition cannot be created the function returns at once and nothing further is copied.
    ''' </summary>
    Public Function copyChangeDef(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not checkAccess(, , "adminsetup_changerequest") Then Return setResponseAccessDenied()

        ' CType throws if copyChangeDefKey is missing or not numeric, before any data is read.
        Dim copyChangeDefKey As Integer = CType(parms("copyChangeDefKey"), Integer)

        d.RemoveParameters()
        d.AddParameter("@ChangeDefKey", SqlDbType.Int, 16, copyChangeDefKey)
        Dim oldChangeDef As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptChangeDefGet"))
        'get old field set
        Dim oldFieldSetKey As Long = CType(oldChangeDef("FieldSetKey"), Long)

        'get new FieldSetKey
        Dim manager As New GALTEVIO.Framework.CFManager()
        ' The copy gets its own new field set so later field edits on it do not touch the source's
        ' set.
        Dim newFieldSetKey As Long = manager.GetNewFieldSetKey("ChangeDef", companyKey, "ChangeDef", userKey)

        ' For example a source named "Intake" yields "Copy Of Intake"; a blank name yields just
        ' "Copy Of ".
        Dim newName As String = "Copy Of " & OverrideBlank(oldChangeDef("ChangeName"), "")

        Dim changeKey As Integer
        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            d.AddParameter("@ChangeName", SqlDbType.VarChar, 200, DBValue(newName))
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, newFieldSetKey)
            d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(oldChangeDef("Description")))
            d.AddParameter("@ShowSpecs", SqlDbType.VarChar, 500, DBValue(oldChangeDef("ShowSpecs")))
            d.AddParameter("@ShowProjectCF", SqlDbType.VarChar, 500, DBValue(oldChangeDef("ShowProjectCF")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(oldChangeDef("Active")))
            d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, DBValue(oldChangeDef("RejectEmailSubject")))
            d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, DBValue(oldChangeDef("ApproveEmailSubject")))
            d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, DBValue(oldChangeDef("SendForApprovalEmailSubject")))
            d.AddParameter("@ClientEmailSubject", SqlDbType.VarChar, 300, DBValue(oldChangeDef("ClientEmailSubject")))
            d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, DBValue(oldChangeDef("SendConfirmation")))
            d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, DBValue(oldChangeDef("UseDefaultNameAndEmail")))
            d.AddParameter("@ApproveStepSubject", SqlDbType.VarChar, 300, DBValue(oldChangeDef("ApproveStepSubject")))
            d.AddParameter("@SendPRTeamNotify", SqlDbType.TinyInt, 1, DBValue(oldChangeDef("SendPRTeamNotify")))
            ' Sent as 0 here; the source's groups are copied explicitly below instead.
            d.AddParameter("@SetDefaultSecurityGroups", SqlDbType.TinyInt, 1, 0)
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptChangeDefInsert")
        Catch ex As Exception
            appendError(ex.Message, "row")
            ' Returning here stops the copy when the insert throws, since no new key exists to
            ' attach children to.
            Return setResponse()
        End Try

        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then appendError("-1", "row")
            If d.ReturnValue = -2 Then appendError("-2", "row")
            Return setResponse()
        Else
            ' changeKey becomes the parent key for every security, step and field row inserted
            ' below.
            changeKey = CType(d.GetParameterValue("@oIdentity"), Integer)
            data("ChangeKey") = changeKey
        End If

        'now copy security
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Entity", "tChangeDef")
        d.AddParameter("@EntityKey", copyChangeDefKey)
        ' Reads the groups assigned to the source definition; each is inserted under changeKey
        ' with the same entity string.
        Dim securities As Array = u.getArrayFromDataTable(d.ExecuteDataTable("sptSecurityAccessGetAssigned"))
        For i As Integer = 0 To securities.Length - 1
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", "tChangeDef")
            d.AddParameter("@EntityKey", changeKey)
            d.AddParameter("@SecurityGroupKey", securities(i)("SecurityGroupKey"))
            d.ExecNonQuery("sptSecurityAccessInsert")
        Next

        'now copy approval steps
        d.RemoveParameters()
        d.AddParameter("@copyChangeKey", copyChangeDefKey)
        ' Selects the source's approval steps for entity 'ChangeRequest' in DisplayOrder, adding
        ' ActionText for actions 1, 2 and 3 and a Users list built with FOR XML PATH. Substring
        ' from position 3 drops the leading ", "; for example ", A B, C D" becomes "A B, C D". The
        ' source key goes in as @copyChangeKey, not by string concatenation.
        Dim hString As String = " SELECT * "
        hString &= " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText "
        hString &= " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey "
        hString &= " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users "
        hString &= " from tApprovalStepDef asd (nolock) WHERE Entity = 'ChangeRequest' and EntityKey = @copyChangeKey"
        hString &= " Order By asd.DisplayOrder"
        Dim addedSteps As Array = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, hString))
        For lk As Integer = 0 To addedSteps.Length - 1
            ' The source step key is kept because the approver and notify lists below are read
            ' from the source step, while their inserts use newApprovalStepDefKey.
            Dim approvalStepKey As Object = addedSteps(lk)("ApprovalStepDefKey")
            'add approvalStep here
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            ' Entity is copied from the source row, which the query limited to 'ChangeRequest'.
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(addedSteps(lk)("Entity")))
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(changeKey))
            d.AddParameter("@Subject", DBValue(addedSteps(lk)("Subject")))
            d.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(addedSteps(lk)("Action")))
            d.AddParameter("@Instructions", DBValue(addedSteps(lk)("Instructions")))
            d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, DBValue(addedSteps(lk)("EnableRouting")))
            d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, DBValue(addedSteps(lk)("AllApprove")))
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, DBValue(addedSteps(lk)("DaysToApprove")))
            d.AddParameter("@ApprovalUsers", DBValue(addedSteps(lk)("ApprovalUsers")))
            d.AddParameter("@NotifyUsers", DBValue(addedSteps(lk)("NotifyUsers")))

            d.ExecNonQuery("sptApprovalStepDefInsert")
            ' A failed step insert reports "-4" and skips that step's approvers and notify users;
            ' the loop continues with the next step.
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then appendError("-4", "row")
            Else
                Dim newApprovalStepDefKey As Long = CType(d.GetParameterValue("@oIdentity"), Long)

                'loop through approvers and add
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ApprovalStepDefKey", approvalStepKey)
                Dim approvers As Array = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepUserDefGetList"))
                ' Approvers are renumbered from 1 in the order the list procedure returns them, so
                ' three approvers get 1, 2 and 3 whatever their source values were.
                Dim displayOrder As Integer = 1
                For Each approver In approvers
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(newApprovalStepDefKey))
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(approver("AssignedUserKey")))
                    d.AddParameter("@DisplayOrder", displayOrder)
                    ' OverrideBlank supplies "User" as the fallback when the source row has no
                    ' entity.
                    d.AddParameter("@Entity", OverrideBlank(approver("Entity"), "User"))
                    d.ExecNonQuery("sptApprovalStepUserDefInsert")
                    ' The counter advances before the return value is checked, so a failed insert
                    ' still uses up its number.
                    displayOrder += 1
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then appendError("-5", "row")
                    End If
                Next


                'loop through notify users and add
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ApprovalStepDefKey", approvalStepKey)
                Dim usersN As Array = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepNotifyDefGetList"))
                ' Numbering restarts at 1 for the notify list; failures here are reported with the
                ' same "-5" code as approvers.
                displayOrder = 1
                For Each usN In usersN
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(newApprovalStepDefKey))
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(usN("AssignedUserKey")))
                    d.AddParameter("@DisplayOrder", displayOrder)
                    d.AddParameter("@Entity", OverrideBlank(usN("Entity"), "User"))
                    d.ExecNonQuery("sptApprovalStepNotifyDefInsert")
                    displayOrder += 1
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then appendError("-5", "row")
                    End If
                Next
            End If

        Next

        'now copy fields
        d.RemoveParameters()
        ' Reads the source field set's fields, which are then linked to the new field set with the
        ' same FieldDefKey and DisplayOrder.
        d.AddParameter("@FieldSetKey", oldFieldSetKey)
        Dim fields As Array = u.getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"))

        For Each cField As ASObject In fields
            ' hString is reset on each pass so the INSERT is not appended to the previous
            ' statement or the approval step query.
            hString = ""
            d.RemoveParameters()
            d.AddParameter("@fieldSetKey", newFieldSetKey)
            d.AddParameter("@fieldDefKey", cField("FieldDefKey"))
            d.AddParameter("@displayOrder", cField("DisplayOrder"))
            hString &= "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (@fieldSetKey,@fieldDefKey,@displayOrder)"
            d.ExecNonQuery(CommandType.Text, hString, True)
        Next


        ' Failures while copying steps, users or fields do not stop the copy; the reply carries
        ' the new ChangeKey together with any errors appended on the way.
        Return setResponse()
    End Function


End Class
End Namespace
