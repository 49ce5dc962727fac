' Handles batch and single edits to project requests that arrive as remote-call objects. It closes
' or reopens several requests, cancels selected rows, saves custom field values for one or many
' requests, and syncs the users assigned to an approval step. Each entry point first calls
' initRequest, which fills the shared parms, data and response state that later steps read; when
' it returns false, the response goes back as it stands. Edits are gated by checkAccess on
' tRequest (or stepInAccessibleRequest for approval steps) and run through the shared dba helper,
' whose parameters are cleared with RemoveParameters before each command. Changes are logged
' through dataFramework.LogEvent and followed by requestUpdatedRTN.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Request
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' Applies one options object to every key in a comma-separated list. Cancellation goes row by
    ''' row through a separate Request instance, while closing or reopening is done with a single
    ''' UPDATE on all keys. For example, closeStatus=1 and changeRequestProject=1 give the SET
    ''' clause "DateCompleted = GETUTCDATE(),  DateUpdated = GETUTCDATE()".
    ''' </summary>
    Function updateMultiple(ByVal request As com.thesilentgroup.fluorine.AsObject) As com.thesilentgroup.fluorine.AsObject
        If Not Me.initRequest(request) Then Return Me.response

        Try
            Dim options As com.thesilentgroup.fluorine.AsObject = parms("options")
            Dim keys As String = parms("keys")
            ' A keys value of "12, 15" splits into "12" and " 15", which is why each piece is
            ' trimmed before parsing further down.
            Dim arKeys As String() = keys.Split(",")
            Dim fields As String = ""
            Dim uRights As New GALTEVIO.Framework.Rights(userKey, True)
            Dim selectedRows = parms("selectedRows") ' is array of ASObjects {requestID, requestedByKey}
            Dim grdKey As System.Array = parms("grdKey")
            ' grdKey is echoed back in the response data so the caller can match the reply to the
            ' grid it came from.
            data.Add("grdKey", grdKey)

            'check for at least one field change
            Dim blnChanged As Boolean = True
            Dim logMsg As String = ""

            'cancel requests
            If OverrideBlank(options("cancelRequest"), 0, "") = 1 Then
                ' One request object is reused for every row; the clearParams call inside the loop
                ' leaves only the current row as its projectRequest parameter.
                Dim request1 As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, userKey)
                Dim reqObj As New Request

                For Each row As com.thesilentgroup.fluorine.AsObject In selectedRows
                    request1.clearParams()
                    request1.addParam("projectRequest", row)
                    reqObj.cancelRequest(request1)
                Next
            End If

            'change status
            If OverrideBlank(options("closeStatus"), 0, "") = 1 Then
                'at least one change
                blnChanged = True

                ' A value of 1 means close, which stamps the completion date. Any other value
                ' means reopen, which clears the date.
                If OverrideBlank(options("changeRequestProject"), 0, "") = 1 Then
                    'closed date gets updated
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "DateCompleted = GETUTCDATE()"
                Else
                    'closed date gets cleared
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "DateCompleted = Null"
                End If

            End If

            'update the record if there is at least one field to change
            If blnChanged Then
                ' fields stays empty unless closeStatus is set, and in that case no UPDATE, no
                ' event log and no notification happen.
                If fields.Length > 0 Then
                    fields &= ",  DateUpdated = GETUTCDATE()"
                    Dim keyList As New List(Of String)
                    For Each keyText As String In arKeys
                        Dim keyValue As Long
                        ' Only values that parse as Long go into the IN list, so "12, abc, 15"
                        ' becomes "12,15".
                        If Long.TryParse(keyText.Trim(), keyValue) Then keyList.Add(keyValue.ToString())
                        ' A key that fails the edit-rights check ends the call with access denied
                        ' before the UPDATE runs, so none of the batch is changed.
                        If keyValue > 0 AndAlso Not checkAccess("tRequest", keyValue, "pr_editrequests,client_predit") Then Return setResponseAccessDenied()
                    Next
                    dba.RemoveParameters(False)
                    dba.ExecNonQuery(CommandType.Text, "Update tRequest Set " & fields & " Where RequestKey in (" & String.Join(",", keyList) & ")")

                    'log "Project request is closed" then update was made to that project request
                    For Each key As Long In arKeys
                        ' Keys of zero or less are skipped, so they get no lookup and no log
                        ' entry.
                        If OverrideBlank(key, 0, "") > 0 Then
                            ' The row is read after the UPDATE to get the RequestID used in the
                            ' log text.
                            Dim dr As DataRow = dataFramework.GetProjectRequestRow(key)
                            Dim requestID = OverrideNull(dr("RequestID"), "")

                            'close
                            If options("closeStatus") Then
                                Dim description = ""

                                ' This tests the same flag as the SET clause above, so the logged
                                ' wording matches what was written.
                                If OverrideBlank(options("changeRequestProject"), 0, "") = 1 Then
                                    description = "Project request " & requestID & " was closed"
                                Else
                                    description = "Project request " & requestID & " was reopened"
                                End If
                                dataFramework.LogEvent(Me.companyKey, Me.userKey, "Project Request", key, "Fields Updated", 0, description, requestID, "", 0)
                            End If 'end if closeStatus = true
                        End If 'OverrideBlank(key, 0, "") > 0
                    Next

                    'Resend email notification if project request is approved again because status was changed.
                    requestUpdatedRTN(0)
                End If
            End If

        Catch ex As Exception
            ' An exception is not rethrown. It is added to the response as a "row" error, and the
            ' response is still returned after setEndTime.
            Me.appendError(ex.Message, "row")
        End Try

        Me.setEndTime()
        Return Me.response

    End Function

    ''' <summary>
    ''' Saves custom field values on several requests. For each key, it saves only the fields whose
    ''' "change" flag is 1, one field at a time. For example, FieldDefKey 7 is saved when
    ''' options("change7") is 1, taking its value from options("CF")("values")("f7").
    ''' </summary>
    Function multipleUpdateRequestCF(ByVal request As com.thesilentgroup.fluorine.AsObject) As com.thesilentgroup.fluorine.AsObject
        If Not Me.initRequest(request) Then Return Me.response

        Dim options As com.thesilentgroup.fluorine.AsObject = parms("options")
        Dim keys As String = parms("keys")

        'Get CF fields
        Dim cfFields = options("CF")("fields")
        ' When there are no fields, nothing is checked or saved, and the response is still built.
        If cfFields.Length > 0 Then

            Dim arrKeys As String() = keys.Split(",")
            Dim field As String = ""
            For Each keyText As String In arrKeys
                Dim requestRow As DataRow = dataFramework.GetProjectRequestRow(CLng(keyText))
                ' Access is checked for every key before any save. A key passes when the caller
                ' holds the edit rights or is the request's RequestedByKey user.
                If Not Me.checkAccess("tRequest", CLng(keyText), "pr_editrequests,client_predit", True) And (requestRow Is Nothing OrElse OverrideNull(requestRow("RequestedByKey"), 0) <> Me.userKey) Then Return Me.setResponseAccessDenied
            Next

            For i As Long = 0 To arrKeys.Length - 1
                Dim itemKey As Long = arrKeys.GetValue(i)


                For Each f As Object In cfFields
                    field = "change" & f("FieldDefKey").ToString
                    If options(field) = 1 Then
                        ' A fresh manager per field keeps ChangedValues limited to that one
                        ' field's changes when they are logged below.
                        Dim myCFManager As New GALTEVIO.Framework.CFManager
                        Dim cf As New com.thesilentgroup.fluorine.AsObject
                        Dim valuesNot As New com.thesilentgroup.fluorine.AsObject
                        Dim fields(0) As com.thesilentgroup.fluorine.AsObject

                        ' The CF object holds just this field's definition and value, so save
                        ' touches no other field of the set.
                        valuesNot("f" & f("FieldDefKey").ToString) = options("CF")("values")("f" & f("FieldDefKey").ToString)
                        fields(0) = f
                        cf("values") = valuesNot
                        cf("fields") = fields
                        cf("fieldSetKey") = options("CF")("fieldSetKey")

                        myCFManager.save(cf, "RequestDef", itemKey, userKey)

                        ' The row is read again only to put its RequestID in each log entry.
                        Dim dr As DataRow = dataFramework.GetProjectRequestRow(itemKey)
                        For Each log As String In myCFManager.ChangedValues

                            dataFramework.LogEvent(companyKey, userKey, "Project Request", itemKey, "CF_Field Updated", 0, log, dr("RequestID"), "", 0)
                        Next
                    End If
                Next
            Next
            ' The notification runs once after all keys, with 0 rather than a single request key.
            requestUpdatedRTN(0)

        End If

        Return setResponse()

    End Function
    ''' <summary>
    ''' Saves the custom fields of one request. The data is validated first; on success it is saved,
    ''' logged and followed by a notification for that request key, and on failure the validation
    ''' errors are returned instead.
    ''' </summary>
    Function updateRequestCF(ByVal request As com.thesilentgroup.fluorine.AsObject) As com.thesilentgroup.fluorine.AsObject
        If Not Me.initRequest(request) Then Return Me.response
        ' A missing or blank RequestKey becomes 0.
        Dim requestKey As Long = OverrideBlank(parms("RequestKey"), 0, "")
        'need to check rights to request record itself before allowing change
        Dim requestedByKey As Long = 0
        Dim requestRow As DataRow = dataFramework.GetProjectRequestRow(requestKey)
        ' requestedByKey stays 0 when no row is found, so the requester path cannot grant access
        ' in that case.
        If requestRow IsNot Nothing Then requestedByKey = OverrideNull(requestRow("RequestedByKey"), 0)

        ' Either the edit rights or being the original requester is enough to continue.
        If Not Me.checkAccess("tRequest", requestKey, "pr_editrequests,client_predit", True) And (requestedByKey <> Me.userKey) Then
            Return Me.setResponseAccessDenied
        End If

        Dim cf As com.thesilentgroup.fluorine.AsObject = parms("cf")
        Dim myCFManager As New GALTEVIO.Framework.CFManager

        If myCFManager.validate(cf, False) Then
            myCFManager.save(cf, "RequestDef", requestKey, userKey)
            Dim dr As DataRow = dataFramework.GetProjectRequestRow(requestKey)
            For Each log As String In myCFManager.ChangedValues
                dataFramework.LogEvent(companyKey, userKey, "Project Request", requestKey, "CF_Field Updated", 0, log, dr("RequestID"), "", 0)
            Next

            requestUpdatedRTN(requestKey)
        Else
            ' Nothing is saved on this path; the caller receives the manager's error list.
            response("errors") = myCFManager.errors.ToArray
        End If

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Makes tApprovalStepUser for one step match the incoming Users array. Assigned users missing
    ''' from the array are deleted, users not yet assigned are inserted, and then display order and
    ''' status names are rebuilt for the step.
    ''' </summary>
    Public Function updateApprovers(ByVal request As com.thesilentgroup.fluorine.AsObject) As com.thesilentgroup.fluorine.AsObject
        If Not Me.initRequest(request) Then Return Me.response

        Dim arrUsers As System.Array
        Dim arrIDs As New ArrayList
        Dim sqlStatement As String = ""
        Dim blnChange As Boolean = False

        Dim asData As New com.thesilentgroup.fluorine.AsObject
        asData = parms("Data")
        arrUsers = parms("Users")
        If Not stepInAccessibleRequest(asData("ApprovalStepKey")) Then Return Me.setResponseAccessDenied()

        ' The incoming user keys are collected so existing assignments can be tested against them.
        For Each deleteData In arrUsers
            arrIDs.Add(deleteData("AssignedUserKey"))
        Next

        'Only run Get List proc if doing an update
        dba.RemoveParameters(False)
        dba.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(asData("ApprovalStepKey")))
        Dim dv As DataView = dba.ExecuteDataView("sptApprovalStepUserGetList")
        If dv IsNot Nothing Then
            Dim dr As DataRow
            For Each dr In dv.Table.Rows
                ' An existing assignment whose user is not in the incoming list is deleted.
                If Not arrIDs.Contains(CLng(dr("AssignedUserKey"))) Then
                    sqlStatement = "Delete tApprovalStepUser Where ApprovalStepKey = " & SQLKey(asData("ApprovalStepKey")) & " And " _
                        & "AssignedUserKey = " & dr("AssignedUserKey")
                    dba.ExecNonQuery(CommandType.Text, sqlStatement)
                    blnChange = True
                End If
            Next
        End If

        ' When the list procedure gives no view, every incoming user is inserted.
        If dv Is Nothing Then
            Dim user As Object
            For Each user In arrUsers
                Dim blnActive As Boolean = False
                'Default for Active
                If (OverrideBlank(asData("EnableRouting")) = 1) And (user("DisplayOrder") = 1) Then
                    blnActive = True
                Else
                    blnActive = False
                End If

                'Add record
                dba.RemoveParameters(False)
                dba.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(asData("ApprovalStepKey")))
                dba.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")))
                dba.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(user("DisplayOrder")))
                dba.AddParameter("@ActiveUser", SqlDbType.Int, 16, DBBool(blnActive))
                dba.ExecNonQuery("sptApprovalStepUserInsert")
                ' A return value of -1 from the insert is reported as error "-4". Other negative
                ' values add no error.
                If (dba.ReturnValue < 0) Then
                    If (Me.dba.ReturnValue = -1) Then
                        Me.appendError("-4", "row")
                    End If
                End If
            Next
        Else
            Dim user As Object
            For Each user In arrUsers
                Dim blnActive As Boolean = False
                'Default for Active
                If (OverrideBlank(asData("EnableRouting")) = 1) And (user("DisplayOrder") = 1) Then
                    blnActive = True
                Else
                    blnActive = False
                End If

                ' The filter narrows the current assignments to this user. A count of 0 means the
                ' user is new, so existing users are not inserted again and keep their rows.
                dv.RowFilter = "AssignedUserKey = " & user("AssignedUserKey")
                If dv.Count = 0 Then
                    'Add record
                    dba.RemoveParameters(False)
                    dba.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(asData("ApprovalStepKey")))
                    dba.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")))
                    dba.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(user("DisplayOrder")))
                    dba.AddParameter("@ActiveUser", SqlDbType.Int, 16, DBBool(blnActive))
                    dba.ExecNonQuery("sptApprovalStepUserInsert")
                    If (dba.ReturnValue < 0) Then
                        If (Me.dba.ReturnValue = -1) Then
                            Me.appendError("-4", "row")
                        End If
                    End If
                End If
            Next
        End If

        'Re-order on change
        dba.RemoveParameters(False)
        dba.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(asData("ApprovalStepKey")))
        ' Display order is reset after the deletes and inserts, whether or not anything changed.
        dba.ExecNonQuery("sptApprovalStepUserResetDisplayOrder")

        dba.RemoveParameters(False)
        dba.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(asData("ApprovalStepKey")))
        ' Status names for the step are refreshed last so they reflect the final user list.
        dba.ExecNonQuery("sptApprovalStepUpdateStatusNames")

        Return Me.setResponse()

    End Function


End Class
End Namespace
