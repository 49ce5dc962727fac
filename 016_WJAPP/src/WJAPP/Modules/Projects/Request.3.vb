' Copies an existing project request into a new one, and saves edits to an existing request. Both
' are remote calls: initRequest fills `parms` and `response` from the incoming ASObject, and
' setResponse builds the reply. copyRequest works inside one DAL transaction. It inserts the new
' request from the source row and its request definition, then copies custom fields, spec sheets
' and deliverables, and commits only if no error was appended. updateRequest checks access, saves
' the edited fields, can replace the billing splits, and logs one event for each field that
' differs between the row read before and after the save. Every stored procedure call first clears
' the shared DAL parameter list with RemoveParameters.
Imports GALTEVIO.Framework
Imports WJAPP.Core
Imports WJAPP

Namespace WJAPP.Modules.Projects
    Partial Public Class Request
        Inherits RemoteObjectHandler
        Implements IValidation

#Region " Copy and Update "
        ''' <summary>
        ''' Copies the request named by parms("requestKey") and returns the response with "key" set
        ''' to the new request's identity, which stays 0 if the insert never returned one.
        ''' </summary>
        Function copyRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request) Then Return response
            ' Access is refused only when the user holds neither right, so either one is enough to
            ' copy.
            If Not hasRight("pr_viewrequests", True) And Not hasRight("client_prview", True) Then Return setResponseAccessDenied()

            Dim iToRequestKey As Long
            ' OverrideBlank gives 0 as the fallback source key when requestKey is blank.
            Dim iFromRequestKey As Long = OverrideBlank(parms("requestKey"), 0, "")
            Dim rFromProjectRecord As DataRow
            Dim rRequestDef As DataRow
            Dim iFromCFKey, iToCFKey As Long
            Dim cHandler As New CFManager
            Dim bReturnFresh As Boolean = True
            Dim right As New Rights(userKey, companyKey)
            right.loadPreferences(companyKey)


            ' Keeping the connection open lets every call below run on the same connection and
            ' inside one transaction until commit or rollback. Auto-close is switched back on once
            ' the transaction ends.
            DAL.AutoCloseConnection = False
            DAL.BeginTransaction()
            Try

                rFromProjectRecord = GetProjectRequestRow(iFromRequestKey)
                ' The request definition supplies the prefix and the next number for the new
                ' request. If no row comes back, Rows(0) throws, and the Catch turns that into an
                ' error, which leads to a rollback.
                rRequestDef = GetRequestDefInfo(rFromProjectRecord("RequestDefKey")).Rows(0)


                ' Create a new custom field record.
                iFromCFKey = OverrideNull(rFromProjectRecord("CustomFieldKey"), 0)
                ' A custom field record is duplicated only when the source has one. Otherwise
                ' iToCFKey stays 0 and the new request is inserted with 0.
                If iFromCFKey > 0 Then
                    ' Giving the handler this DAL makes its copy part of the open transaction.
                    cHandler.DAL = DAL
                    iToCFKey = cHandler.Copy(iFromCFKey, userKey, True, bReturnFresh)
                End If

                DAL.RemoveParameters()
                DAL.AddParameter("@CompanyKey", companyKey)
                DAL.AddParameter("@ClientKey", DBValue(rFromProjectRecord("ClientKey")))
                DAL.AddParameter("@RequestDefKey", DBValue(rFromProjectRecord("RequestDefKey")))
                DAL.AddParameter("@CustomFieldKey", iToCFKey)

                DAL.AddParameter("@Prefix", OverrideNull(rRequestDef("RequestPrefix")))
                ' The new number is the stored next number plus one. For example, NextRequestNum
                ' 41 gives 42, and a null definition value gives 1.
                DAL.AddParameter("@NextNumber", OverrideNull(rRequestDef("NextRequestNum"), 0) + 1)
                DAL.AddParameter("@EnteredByKey", userKey)
                DAL.AddParameter("@RequestedBy", DBValue(userName))
                DAL.AddParameter("@NotifyEmail", DBValue(userEmail))
                ' The date is passed as the current culture's short date string, not as a
                ' DateTime.
                DAL.AddParameter("@DateAdded", Now.ToShortDateString)
                DAL.AddParameter("@Subject", DBValue(rFromProjectRecord("Subject")))
                DAL.AddParameter("@ClientProjectNumber", DBValue(rFromProjectRecord("ClientProjectNumber")))
                DAL.AddParameter("@DueDate", DBDateValue(OverrideBlank(rFromProjectRecord("DueDate"))))
                DAL.AddParameter("@ProjectDescription", DBValue(rFromProjectRecord("ProjectDescription")))
                DAL.AddParameter("@CampaignID", DBValue(rFromProjectRecord("CampaignID")))
                ' Flags the inserted request as created by copying.
                DAL.AddParameter("@Copied", 1)

                DAL.AddParameter("@ClientDivisionKey", DBValue(rFromProjectRecord("ClientDivisionKey")))
                DAL.AddParameter("@ClientProductKey", DBValue(rFromProjectRecord("ClientProductKey")))
                DAL.AddParameter("@CampaignSegmentKey", DBValue(rFromProjectRecord("CampaignSegmentKey")))

                ' This output parameter receives the new identity, which GetIdentity reads after a
                ' successful insert.
                DAL.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                DAL.ExecNonQuery("sptRequestInsert")

                ' -1 means the request type was rejected, and any other negative value gets a
                ' general message. Either error makes errorsExist true, so the later copy steps
                ' are skipped and the transaction is rolled back.
                If DAL.ReturnValue < 0 Then
                    Select Case DAL.ReturnValue
                        Case -1
                            appendError("The Project Request Type was not valid", "row")
                        Case Else
                            appendError("There was a problem copying this request", "row")
                    End Select
                Else
                    iToRequestKey = DAL.GetIdentity("@oIdentity")

                    ' Custom field values are copied from the source key to the new key for the
                    ' ProjectRequest entity. A False result becomes an error.
                    If Me.copyCustomFields(iFromRequestKey, iToRequestKey, companyKey, userKey, Entity.ProjectRequest, False) = False Then appendError("There was a problem copying the Custom Fields", "row")
                End If


                ' Copy the spec Sheet
                If Not errorsExist Then
                    DAL.RemoveParameters()
                    DAL.AddParameter("@Entity", "ProjectRequest")
                    DAL.AddParameter("@EntityKey", iFromRequestKey)
                    ' Loads the spec sheet rows of the source request, each of which is
                    ' re-inserted under the new request.
                    dt = DAL.ExecuteDataTable("sptSpecSheetGetList")

                    For Each dr As DataRow In dt.Rows
                        iFromCFKey = OverrideNull(dr("CustomFieldKey"), 0)
                        ' iToCFKey is reset to the row's own key on every pass, so a row without a
                        ' custom field inserts 0 rather than the key from an earlier row.
                        iToCFKey = iFromCFKey
                        If iFromCFKey > 0 Then
                            cHandler.DAL = DAL
                            ' Each spec sheet gets its own copy of its custom field record, using
                            ' the same DAL and transaction as the request insert.
                            iToCFKey = cHandler.Copy(iFromCFKey, userKey, True, bReturnFresh)
                        End If

                        DAL.RemoveParameters()
                        DAL.AddParameter("@Entity", "ProjectRequest")
                        DAL.AddParameter("@EntityKey", iToRequestKey)
                        DAL.AddParameter("@FieldSetKey", DBValue(dr("FieldSetKey")))
                        DAL.AddParameter("@CustomFieldKey", DBValue(iToCFKey))
                        DAL.AddParameter("@Subject", DBValue(dr("Subject")))
                        DAL.AddParameter("@Description", DBValue(dr("Description")))
                        ' The user key is added with an explicit Int type, unlike the other
                        ' values, which are added untyped.
                        DAL.AddParameter("@UserKey", SqlDbType.Int, userKey)
                        DAL.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                        DAL.ExecNonQuery("sptSpecSheetInsert")

                        If DAL.ReturnValue < 0 Then
                            appendError("There was a problem copying the Specifications on this request", "row")
                            ' The loop stops at the first failed spec sheet insert. The error then
                            ' rolls back the request and the sheets already inserted.
                            Exit For
                        End If
                    Next
                End If


                ' Copy the Deliverables
                If Not errorsExist Then
                    DAL.RemoveParameters()
                    DAL.AddParameter("@CompanyKey", companyKey)
                    DAL.AddParameter("@ToRequestKey", iToRequestKey)
                    DAL.AddParameter("@FromRequestKey", iFromRequestKey)
                    ' All deliverables are copied from the source to the new request in one stored
                    ' procedure call.
                    DAL.ExecNonQuery("sptRequestCopyDeliverables")
                End If

            Catch ex As Exception
                ' Any exception becomes an appended error, so control still reaches the rollback
                ' below and the transaction is not left open.
                appendError(ex.Message, "row")
            End Try

            If Not errorsExist Then
                DAL.CommitTransaction()
            Else
                DAL.RollbackTransaction()
            End If

            DAL.AutoCloseConnection = True


            ' The source row is read again so the log text can quote the source's RequestID and
            ' Subject. The event itself is recorded against the new key.
            Dim copiedRow = GetProjectRequestRow(iFromRequestKey)
            LogEvent(companyKey, userKey, "Project Request", iToRequestKey, "Copied", 0, "This project request was copied from '" & copiedRow("RequestID") & "-" & copiedRow("Subject") & "'.", copiedRow("RequestID"))


            ' Runs the request-updated step on the new key, as updateRequest does after a save.
            requestUpdatedRTN(iToRequestKey)

            response.Add("key", iToRequestKey)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves the fields in parms("projectRequest") for parms("RequestKey"). It optionally
        ''' replaces billing splits when parms("splitBilling") is 1 and writes a change log.
        ''' </summary>
        Function updateRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request) Then Return response

            Dim iRequestKey As Long = OverrideBlank(parms("RequestKey"), 0, "")
            Dim oRequest As com.TheSilentGroup.Fluorine.ASObject = parms("projectRequest")
            Dim requestRight As String = "pr_editrequests,client_predit"
            Dim e As String = ""
            Dim recordLocked As Boolean = False
            Dim rOldValues, rNewValues As DataRow
            ' The user's session is loaded only for its Culture, which formats the due dates in
            ' the change log.
            Dim session = New DBSession
            session.Load("user", userKey)

            ' Values from before the update are captured here so they can be compared with the
            ' re-read row after the save.
            rOldValues = GetProjectRequestRow(iRequestKey)

            ' A requester editing their own request while its status is WithClient or WithAgency
            ' passes an empty right list to checkAccess instead of the edit rights.
            If (OverrideNull(rOldValues("Status"), 0) = RequestStatus.WithClient _
                Or OverrideNull(rOldValues("Status"), 0) = RequestStatus.WithAgency) _
                And OverrideNull(rOldValues("RequestedByKey"), 0) = userKey Then
                requestRight = ""
            End If

            If Not checkAccess("tRequest", iRequestKey, requestRight) Then Return setResponseAccessDenied()

            DAL.RemoveParameters()
            DAL.AddParameter("@RequestKey", iRequestKey)
            DAL.AddParameter("@UserKey", userKey)
            DAL.AddParameter("@CompanyKey", companyKey)
            ' Key fields fall back to 0 and text fields to an empty string through OverrideBlank
            ' before they reach sptRequestUpdate.
            DAL.AddParameter("@ClientKey", OverrideBlank(oRequest("ClientKey"), 0, ""))
            DAL.AddParameter("@RequestedBy", OverrideBlank(oRequest("RequestedBy"), ""))
            DAL.AddParameter("@NotifyEmail", OverrideBlank(oRequest("NotifyEmail"), ""))
            DAL.AddParameter("@DateCompleted", DBValue(OverrideBlank(oRequest("DateCompleted"), "")))
            DAL.AddParameter("@Subject", OverrideBlank(oRequest("Subject"), ""))
            DAL.AddParameter("@ClientProjectNumber", OverrideBlank(oRequest("ClientProjectNumber"), ""))
            DAL.AddParameter("@DueDate", DBValue(OverrideBlank(oRequest("DueDate"), "")))
            DAL.AddParameter("@ProjectDescription", OverrideBlank(oRequest("ProjectDescription"), ""))
            ' CampaignID is typed as VarChar of length 50, unlike the untyped parameters around
            ' it.
            DAL.AddParameter("@CampaignID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(oRequest("CampaignID"))))
            DAL.AddParameter("@ClientDivisionKey", OverrideBlank(oRequest("ClientDivisionKey"), 0, ""))
            DAL.AddParameter("@ClientProductKey", OverrideBlank(oRequest("ClientProductKey"), 0, ""))
            DAL.AddParameter("@CampaignSegmentKey", DBValue(oRequest("CampaignSegmentKey")))
            DAL.AddParameter("@RequestedByKey", OverrideBlank(oRequest("RequestedByKey"), 0, ""))

            DAL.ExecNonQuery("sptRequestUpdate")

            If DAL.ReturnValue < 0 Then
                ' A return of -1 marks the record as locked and sends the error code "-2" to the
                ' client. That error also skips the change log.
                If DAL.ReturnValue = -1 Then
                    recordLocked = True
                    appendError("-2")
                End If
            Else
                ' When split billing is on, the existing splits are deleted and every entry in
                ' parms("splits") is inserted again, so the posted list replaces the stored one in
                ' full.
                If OverrideBlank(parms("splitBilling"), 0, "") = 1 Then

                    Dim oSplit As com.TheSilentGroup.Fluorine.ASObject

                    ' Delete the splits
                    DAL.RemoveParameters()
                    DAL.AddParameter("@RequestKey", iRequestKey)
                    DAL.ExecNonQuery("sptRequestSplitDelete")

                    ' Insert the  new splits
                    Dim oSplits As Array = parms("splits")
                    ' An empty splits array leaves the request with no splits after the delete.
                    If oSplits.Length > 0 Then
                        For Each oSplit In oSplits
                            DAL.RemoveParameters()
                            DAL.AddParameter("@RequestKey", iRequestKey)
                            DAL.AddParameter("@ClientKey", oSplit("ClientKey"))
                            ' Each split percentage goes through OverrideBlank with a 0.0
                            ' fallback.
                            DAL.AddParameter("@Split", OverrideBlank(oSplit("Split"), 0.0, "", 2))
                            DAL.ExecNonQuery("sptRequestSplitInsert")
                        Next
                    End If
                End If
            End If

            ' Change logging and the request-updated step run only when no error was appended.
            If Not errorsExist Then
                ' LOG CHANGES
                rNewValues = GetProjectRequestRow(iRequestKey)

                ' A client change is detected by comparing keys, but the log message reports the
                ' company names.
                If OverrideNull(rOldValues("ClientKey"), 0) <> OverrideNull(rNewValues("ClientKey"), 0) Then
                    e = "Client changed to '" & OverrideNull(rNewValues("CompanyName"), "") & "' from '" & OverrideNull(rOldValues("CompanyName"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("RequestedBy"), "") <> OverrideNull(rNewValues("RequestedBy"), "") Then
                    e = "Requested By changed to '" & OverrideNull(rNewValues("RequestedBy"), "") & "' from '" & OverrideNull(rOldValues("RequestedBy"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("NotifyEmail"), "") <> OverrideNull(rNewValues("NotifyEmail"), "") Then
                    e = "Notify Email changed to '" & OverrideNull(rNewValues("NotifyEmail"), "") & "' from '" & OverrideNull(rOldValues("NotifyEmail"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("Subject"), "") <> OverrideNull(rNewValues("Subject"), "") Then
                    e = "Subject changed to '" & OverrideNull(rNewValues("Subject"), "") & "' from '" & OverrideNull(rOldValues("Subject"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("ClientProjectNumber"), "") <> OverrideNull(rNewValues("ClientProjectNumber"), "") Then
                    e = "Client Project Number changed to '" & OverrideNull(rNewValues("ClientProjectNumber"), "") & "' from '" & OverrideNull(rOldValues("ClientProjectNumber"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                ' Due dates are compared as stored, and only the message text is converted with
                ' ToLocalDate in the user's culture.
                If OverrideNull(rOldValues("DueDate"), "") <> OverrideNull(rNewValues("DueDate"), "") Then
                    e = "Due Date changed to '" & OverrideNull(ToLocalDate(rNewValues("DueDate"), session.Culture), "") & "' from '" & OverrideNull(ToLocalDate(rOldValues("DueDate"), session.Culture), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("ProjectDescription"), "") <> OverrideNull(rNewValues("ProjectDescription"), "") Then
                    e = "Project Description changed to '" & OverrideNull(rNewValues("ProjectDescription"), "") & "' from '" & OverrideNull(rOldValues("ProjectDescription"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("CampaignID"), "") <> OverrideNull(rNewValues("CampaignID"), "") Then
                    e = "CampaignID changed to '" & OverrideNull(rNewValues("CampaignID"), "") & "' from '" & OverrideNull(rOldValues("CampaignID"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                ' Division, product and segment changes are detected by comparing names, not keys.
                If OverrideNull(rOldValues("DivisionName"), "") <> OverrideNull(rNewValues("DivisionName"), "") Then
                    e = "Client Division changed to '" & OverrideNull(rNewValues("DivisionName"), "") & "' from '" & OverrideNull(rOldValues("DivisionName"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("ProductName"), "") <> OverrideNull(rNewValues("ProductName"), "") Then
                    e = "Client Product changed to '" & OverrideNull(rNewValues("ProductName"), "") & "' from '" & OverrideNull(rOldValues("ProductName"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("SegmentName"), "") <> OverrideNull(rNewValues("SegmentName"), "") Then
                    e = "Campaign Segment changed to '" & OverrideNull(rNewValues("SegmentName"), "") & "' from '" & OverrideNull(rOldValues("SegmentName"), "") & "'"
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                If OverrideNull(rOldValues("DateCompleted"), "") <> OverrideNull(rNewValues("DateCompleted"), "") Then
                    ' Only clearing a completion date is logged as 'NO' from 'YES'. Any other
                    ' difference is logged as 'YES' from 'NO', including a change from one
                    ' completion date to another.
                    If OverrideNull(rOldValues("DateCompleted"), "") <> "" And OverrideNull(rNewValues("DateCompleted"), "") = "" Then
                        e = "Completed changed to 'NO' from 'YES'"
                    Else
                        e = "Completed changed to 'YES' from 'NO'"
                    End If
                    LogEvent(companyKey, userKey, "Project Request", iRequestKey, "Fields Updated", 0, e, rNewValues("RequestID"))
                End If

                ' Called once after all change events are written, with the edited request's key.
                requestUpdatedRTN(iRequestKey)

            End If

            ' The response carries only the status and errors, with no data added by this method.
            Return setResponse()

        End Function

#End Region
    End Class
End Namespace
