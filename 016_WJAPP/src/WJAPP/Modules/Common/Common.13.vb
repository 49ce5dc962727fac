' Brings the stored approvers of one approval step into line with the approver list sent in the
' request, then may move the review on to its next step. The existing rows from
' sptApprovalStepUserGetList are compared with the submitted keys. Rows missing from the request
' are deleted, new keys are inserted through sptApprovalStepUserInsert, and matching rows get
' their display order, due date and next reminder rewritten when those changed. After the approver
' set is final, the step's status names are refreshed, and when approvers were removed from an
' active, unpaused step with nobody left open, updateApprovalStep and getApprovalStepsData are
' called and their results are added to the reply.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Linq
Imports System.Web

Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits RemoteObjectHandler
        Public Function updateApprovers(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the response it has already prepared is returned, and
            ' nothing is read from parms or written.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            Dim dvApprovers As DataView
            Dim arrUpdates As Array
            Dim arrExclude As New ArrayList
            Dim strUpdate As String = ""
            Dim strDueDate As String = ""
            Dim strNextReminder As String = ""
            Dim blnRemovedApprovers As Boolean = False
            Dim myStep As New ASObject
            Dim blnChangeSteps As Boolean = False
            Dim subStepAction As String
            Dim intEntityKey As Long

            myStep = parms.Item("Data")
            arrUpdates = parms.Item("ApprovalUsers")
            subStepAction = u.OverrideBlank(myStep("Entity"), "tChange")
            intEntityKey = u.OverrideBlank(myStep("EntityKey"), 0, "")

            ' arrExclude holds every submitted AssignedUserKey as Long, so CLng on the stored rows
            ' in the loop below gives matching types for Contains; any stored approver not in this
            ' list is deleted.
            For Each objItem In arrUpdates
                arrExclude.Add(CLng(objItem("AssignedUserKey")))
            Next

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(myStep("ApprovalStepKey")), 0, 0)
            dvApprovers = d.ExecuteDataView("sptApprovalStepUserGetList")

            ' With an empty request list, every stored approver of the step is deleted and
            ' blnRemovedApprovers becomes True.
            If Not dvApprovers Is Nothing Then
                For Each row As DataRow In dvApprovers.Table.Rows
                    If Not arrExclude.Contains(CLng(row("AssignedUserKey"))) Then
                        'delete
                        strUpdate = "Delete tApprovalStepUser Where ApprovalStepKey = " & u.SQLKey(myStep("ApprovalStepKey")) & " And AssignedUserKey = " & row("AssignedUserKey")
                        d.ExecNonQuery(CommandType.Text, strUpdate, True)
                        blnRemovedApprovers = True
                    End If
                Next
            End If

            ' Without a stored list there is nothing to match against, so each submitted approver
            ' is inserted without checking for an existing row.
            If dvApprovers Is Nothing Then
                For Each objApprover In arrUpdates
                    Dim intActiveUser As Integer
                    ' An EnableRouting value of 0 gives ActiveUser 1, matching the old behaviour;
                    ' any other value inserts the approver with ActiveUser 0.
                    If u.OverrideBlank(myStep("EnableRouting"), 0, "") = 0 Then
                        intActiveUser = 1 'Set as old default active value to keep everything the same'
                    Else
                        intActiveUser = 0
                    End If

                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(myStep("ApprovalStepKey")), 0, 0)
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(objApprover("AssignedUserKey")), 0, 0)
                    d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.DBValue(objApprover("DisplayOrder")), 0, 0)
                    d.AddParameter("@ActiveUser", SqlDbType.Int, 16, intActiveUser, 0, 0)
                    d.ExecNonQuery("sptApprovalStepUserInsert")

                    ' A return value of -1 from the insert adds error "-4", any other negative
                    ' value is ignored, and only zero or above calls SetReminder for the step.
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError("-4", "row", "", "")
                        End If
                    Else
                        GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(myStep("ApprovalStepKey"), 0, "tReviewRound", 1)
                    End If
                Next
            Else
                For Each objApprover In arrUpdates
                    ' The key is formatted with the invariant culture so the filter text is a
                    ' plain integer, for example "AssignedUserKey = 1234". The filter is replaced
                    ' on each pass, so dvApprovers(0) further down is the stored row for this
                    ' approver.
                    dvApprovers.RowFilter = "AssignedUserKey = " & CLng(objApprover("AssignedUserKey")).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    If dvApprovers.Count = 0 Then
                        Dim intActiveUser As Integer
                        If u.OverrideBlank(myStep("EnableRouting"), 0, "") = 0 Then
                            intActiveUser = 1
                        Else
                            intActiveUser = 0
                        End If

                        d.RemoveParameters(False)
                        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(myStep("ApprovalStepKey")), 0, 0)
                        d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(objApprover("AssignedUserKey")), 0, 0)
                        d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.DBValue(objApprover("DisplayOrder")), 0, 0)
                        d.AddParameter("@ActiveUser", SqlDbType.Int, 16, intActiveUser, 0, 0)
                        d.ExecNonQuery("sptApprovalStepUserInsert")

                        If d.ReturnValue < 0 Then
                            If d.ReturnValue = -1 Then
                                appendError("-4", "row", "", "")
                            End If
                        Else
                            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(myStep("ApprovalStepKey"), 0, "tReviewRound", 1)
                        End If
                    Else
                        ' A SET fragment is built only when the value differs from its Original
                        ' counterpart, and it carries a leading comma so it can follow
                        ' DisplayOrder. A blank value becomes NULL, and a due date is converted
                        ' using the step's TimeZoneIndex.
                        If u.OverrideBlank(objApprover("DueDate")) <> u.OverrideBlank(objApprover("OriginalDueDate")) Then
                            strDueDate = ",DueDate=" & IIf(u.OverrideBlank(objApprover("DueDate")) = "", "NULL", "'" & u.ToUTCTime(objApprover("DueDate"), myStep("TimeZoneIndex")).ToString & "'")
                        End If
                        If u.OverrideBlank(objApprover("NextReminder")) <> u.OverrideBlank(objApprover("OriginalNextReminder")) Then
                            strNextReminder = ",NextReminder=" & IIf(u.OverrideBlank(objApprover("NextReminder")) = "", "NULL", "'" & CDate(objApprover("NextReminder")).ToUniversalTime.ToString & "'")
                        End If

                        ' When DisplayOrder changed, one UPDATE carries it plus whichever date
                        ' fragments were built. Otherwise the leading comma is stripped from the
                        ' first fragment. For example, if only the due date changed, the result is
                        ' "Set DueDate='…' Where …". If neither date changed and the order is the
                        ' same, no UPDATE runs.
                        If dvApprovers(0)("DisplayOrder") <> objApprover("DisplayOrder") Then
                            strUpdate = "Update tApprovalStepUser Set DisplayOrder = " & u.SQLNumber(objApprover("DisplayOrder")) & strDueDate & strNextReminder & " Where ApprovalStepKey = " & u.SQLKey(myStep("ApprovalStepKey")) & " And AssignedUserKey = " & u.SQLKey(objApprover("AssignedUserKey"))
                            d.ExecNonQuery(CommandType.Text, strUpdate, True)
                        ElseIf strNextReminder.Length > 0 And strDueDate.Length = 0 Then
                            strUpdate = "Update tApprovalStepUser Set " & strNextReminder.Replace(",", "") & " Where ApprovalStepKey = " & u.SQLKey(myStep("ApprovalStepKey")) & " And AssignedUserKey = " & u.SQLKey(objApprover("AssignedUserKey"))
                            d.ExecNonQuery(CommandType.Text, strUpdate, True)
                        ElseIf strNextReminder.Length = 0 And strDueDate.Length > 0 Then
                            strUpdate = "Update tApprovalStepUser Set " & strDueDate.Replace(",", "") & " Where ApprovalStepKey = " & u.SQLKey(myStep("ApprovalStepKey")) & " And AssignedUserKey = " & u.SQLKey(objApprover("AssignedUserKey"))
                            d.ExecNonQuery(CommandType.Text, strUpdate, True)
                        ElseIf strNextReminder.Length > 0 And strDueDate.Length > 0 Then
                            strUpdate = "Update tApprovalStepUser Set " & strDueDate.Replace(",", "") & strNextReminder & " Where ApprovalStepKey = " & u.SQLKey(myStep("ApprovalStepKey")) & " And AssignedUserKey = " & u.SQLKey(objApprover("AssignedUserKey"))
                            d.ExecNonQuery(CommandType.Text, strUpdate, True)
                        End If

                        ' SetReminder is called here only when the due date did not change, and it
                        ' takes its step key from the approver item instead of the step.
                        If strDueDate.Length = 0 Then
                            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(objApprover("ApprovalStepKey"), 0, "tReviewRound", 1)
                        End If

                        ' Both fragments are cleared after each matched approver so one approver's
                        ' dates never leak into the next UPDATE.
                        strDueDate = ""
                        strNextReminder = ""
                    End If
                Next
            End If

            response.Item("approvalStepKey") = u.OverrideBlank(myStep("ApprovalStepKey"), 0, "")

            ' This runs after every delete, insert and update, so sptApprovalStepUpdateStatusNames
            ' works from the final approver set; a key of 0 or blank skips it.
            If u.OverrideBlank(myStep("ApprovalStepKey"), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", myStep("ApprovalStepKey"), 0, 0)
                d.ExecNonQuery("sptApprovalStepUpdateStatusNames")
            End If

            'If Active Step add use object to stepData structure
            If myStep("ActiveStep") = 1 Then
                If myStep("Pause") = 0 Then
                    ' Advancing the step is considered only when this call deleted at least one
                    ' approver from an active, unpaused step.
                    If blnRemovedApprovers Then
                        'now here handles locked in data for differnt user status and could be adjusted here to make status lock for each user gone
                        Dim blnOpenReviewers As Boolean = False
                        ' Setting i to Length ends the For loop after the first approver whose
                        ' CompletedUser is 0. An empty list leaves blnOpenReviewers False, so
                        ' removing every approver also advances the step.
                        For i = 0 To arrUpdates.Length - 1
                            If arrUpdates(i)("CompletedUser") = 0 Then
                                blnOpenReviewers = True
                                i = arrUpdates.Length 'exit loop
                            End If
                        Next

                        If Not blnOpenReviewers Then
                            blnChangeSteps = True
                            Dim objStep As New ASObject
                            Dim objParms As New ASObject
                            Dim objData As New ASObject

                            ' updateApprovalStep receives the same wrapping a client request would
                            ' have, with stepData and ReviewRoundKey under "parameters". The
                            ' second argument is False, and its entityComplete and entityRejected
                            ' flags are copied into this reply.
                            objData.add("stepData", myStep)
                            objData.add("ReviewRoundKey", myStep("EntityKey"))
                            objParms.add("parameters", objData)
                            objStep = updateApprovalStep(objParms, False)

                            data.Item("entityComplete") = u.OverrideBlank(objStep("entityComplete"), False, "")
                            data.Item("entityRejected") = u.OverrideBlank(objStep("entityRejected"), False, "")

                            Dim arrSteps As Array
                            ' The step list is reloaded after the step change so the client gets
                            ' the updated steps for the entity.
                            arrSteps = getApprovalStepsData(myStep("EntityKey"), myStep("Entity"))
                            data.add("steps", arrSteps)
                        End If
                    End If
                End If
            End If

            ' updatedStepAction tells the caller whether updateApprovalStep ran, and so whether
            ' entityComplete, entityRejected and steps are present in data.
            data.Item("updatedStepAction") = blnChangeSteps

            Return setResponse()
        End Function
    End Class

End Namespace
