' Handles the rejection of one review round. After initRequest passes and the user session loads,
' it reads the round row and company preferences, passes the rejection to apApp.Approve and
' notifies watchers. Approve's MoveStatus and the fields of apApp.CurrentStep then choose whether
' the round moves to another step with its approvers notified, is finalized through rejectExec
' with a "complete" email and a "Round Rejected" log entry, or is left as Approve set it. apApp,
' the shared DBData and lcSubj carry state between these steps, so Approve must run before any
' CurrentStep read. When a round row was found, the method ends by refreshing the deliverable and
' its round notification status before setResponse.
Imports WJAPP.Framework.MainApp
Imports WJAPP.Framework.CommonObjects

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.API

Imports System.Web

Imports GALTEVIO.Framework.Common

Namespace WJAPP.Modules.Projects

  Partial Public Class Round
    Inherits TransactionEntryBase

    ' Round's lines name the approval engine Common.ApprovalProcessV2; in this namespace Common alone is
    ' WJAPP.Modules.Common, so the name is given here (its MoveStatus and ActionType are the engine's).
    Private Class Common
      ''' <summary>
      ''' The derived class declares nothing of its own, so every comparison against
      ''' Common.ApprovalProcessV2.MoveStatus below compares against the base type's values. Because
      ''' this Common is Private and nested, the name changes meaning only inside Round.
      ''' </summary>
      Public Class ApprovalProcessV2 : Inherits GALTEVIO.Framework.Common.ApprovalProcessV2 : End Class
    End Class

#Region "Approval Process"

    ''' <summary>
    ''' Rejects the round named by parms("ReviewRoundKey"). Approve is called with
    ''' ActionType.Reject. The MoveStatus it returns, together with the current step's AllApprove,
    ''' AlwaysContinueToNext and EnableRouting values, decides whether the round is finalized
    ''' through rejectExec or only moved within the approval process. Email and audit side effects
    ''' follow that decision.
    ''' </summary>
    Public Function rejectRound(ByVal request As ASObject) As ASObject
      ' The session is constructed before the request check but loaded only after it passes, so an
      ' early return leaves it unloaded and unused.
      Dim session As New GALTEVIO.Framework.DBSession

      ' When initRequest fails, the prepared response is returned before any data is read or any
      ' approval state changes.
      If Not (initRequest(request, True)) Then Return response

      ' One Functions instance serves the SendIndividualApprovedEmails lookup and every LogEvent
      ' call in the method.
      Dim objFunctions As New GALTEVIO.Framework.Functions

      ' The loaded session supplies session.UserName for Approve and is passed to every
      ' notification call below, so it must be loaded before those calls run.
      session.Load("user", userKey, False)
      ' notifications
      Dim apApp As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App

      ' Approve's result is stored here once and never reassigned. It is compared against Changed,
      ' passThrough and goFwdToLastStepNoApp for step moves, and against Settings and complete for
      ' finalizing. A value outside those five still reaches rejectExec on the AllApprove path
      ' when AlwaysContinueToNext is not 1.
      Dim lbAppLevelOverride As Common.ApprovalProcessV2.MoveStatus
      ' Every getSubject call overwrites lcSubj, so a subject is valid only until the next
      ' getSubject call. When the customization is off, it still holds "" when Approve is called.
      Dim lcSubj As String = ""
      ' The only round row read here. Every ProjectKey, ProjectNumber and ReviewDeliverableKey
      ' used below comes from it.
      Dim dr As DataRow

      ' The round row is read once, before Approve, and never read again. ProjectKey,
      ' ProjectNumber and ReviewDeliverableKey in every later log entry, label update and refresh
      ' come from this single read.
      dr = getReviewRound(parms("ReviewRoundKey"))
      ' The preference is converted to Short on assignment, so a numeric text such as "1" compares
      ' equal to 1 in the lcOverSend tests below.
      Dim lcOverSend As Short
      ' Holds the lowercased preference text, which is used only for the substring test that sets
      ' DalvoLiaCustomization.
      Dim Customizations As String = ""
      ' This flag is the single switch for every start and end log pair in the method. The "Round
      ' Rejected" entries do not depend on it.
      Dim DalvoLiaCustomization As Boolean = False

      ' The customization flag comes from the company's tPreference row. When no row is found,
      ' Customizations stays empty and DalvoLiaCustomization stays False, which turns off every
      ' extra audit entry below.
      Dim QueryString As String = "select * from tPreference (nolock) where CompanyKey = " & companyKey
      ' PrefsDataRow is read only when DBData.Populated is true, so an empty result never touches
      ' the row.
      Dim PrefsDataRow As DataRow = DBData.ExecuteDataRow(
          CommandType.Text,
          QueryString
      )

      ' Populated is checked right after ExecuteDataRow, before anything else runs on DBData,
      ' which the step-user query reuses later.
      If DBData.Populated Then
        ' OverrideNull is given "", the same value Customizations starts with, so a column with no
        ' value ends like a missing row: the flag stays False.
        Customizations = OverrideNull(PrefsDataRow("Customizations"), "")
        ' Lowercasing before the substring test makes the match case-insensitive and independent
        ' of position. A value such as "Other,DalvoLiaLogRejection" also turns the flag on.
        Customizations = Customizations.ToLower()
        ' The test is a substring match, so a longer token that merely contains this text also
        ' turns the flag on.
        If Customizations.Contains("dalvolialogrejection") Then
          ' The flag is set at most once and never reset, so every log pair in this request
          ' follows the same decision.
          DalvoLiaCustomization = True
        End If
      End If

      ' A blank preference becomes 1. Only an exact 1 sends the "complete" notification in the
      ' finalizing branches; 0 or any other number suppresses it. The "reject" notification above
      ' does not depend on this setting.
      lcOverSend = OverrideBlank(objFunctions.GetPreference(companyKey, "SendIndividualApprovedEmails"), 1, "") '0/1, default 1

      ' The start entry is written before Approve runs. Together with the end entry after it, it
      ' brackets the Approve call.
      If (DalvoLiaCustomization) Then
        ' getSubject is given apApp before Approve has run. Any step data it reads therefore comes
        ' from a freshly constructed ApprovalProcessV2App, not from the step Approve acts on.
        lcSubj = getSubject(parms("ReviewRoundKey"), "startRejection", apApp)

        ' A negative ProjectKey is logged with 0 as the project argument and its magnitude as the
        ' extra last argument. Zero and positive values go in the project argument with no extra
        ' argument. For example, -42 logs project 0 with 42 trailing, and 42 logs project 42.
        ' Every paired LogEvent call below splits the same way.
        If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
          ' Multiplying by -1 makes the key positive. For example, ProjectKey -7 is logged with 0
          ' as the project argument and 7 as the trailing argument.
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected Start Approval Process", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
        Else
          ' A blank ProjectKey becomes 0 through OverrideBlank and fails the < 0 test, so it lands
          ' here and is logged as project 0 with no trailing argument, like any non-negative key.
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected Start Approval Process", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
        End If
      End If
      ' The subject passed here is the "startRejection" subject when the customization is on, and
      ' an empty string otherwise. The returned MoveStatus is kept in lbAppLevelOverride and
      ' decides every branch below. From here on, apApp.CurrentStep is read as Approve left it.
      lbAppLevelOverride = apApp.Approve(parms("ReviewRoundKey"),
                                         ApprovalProcessV2.ActionType.Reject,
                                         OverrideBlank(parms("Comments")),
                                         lcSubj,
                                         userKey,
                                         userKey,
                                         session.UserName,
                                         0,
                                         "tReviewRound")

#Region "stop all approvals"
      ' A start entry with no matching end entry means Approve did not return normally.
      If (DalvoLiaCustomization) Then
        ' The end subject is built after Approve returns, so getSubject sees apApp with the step
        ' Approve left. The start subject was built before that.
        lcSubj = getSubject(parms("ReviewRoundKey"), "endRejection", apApp)

        ' Same split as the start entry: a negative key goes to the trailing argument, and zero or
        ' positive goes to the project argument.
        If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected End Approval Process", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
        Else
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected End Approval Process", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
        End If
      End If

      ' The notification start and end entries bracket only the "reject" NotifyNotifyUsers call.
      If (DalvoLiaCustomization) Then
        ' Built after Approve, this subject replaces the endRejection subject just logged. It is
        ' used only for this start entry.
        lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

        If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
        Else
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
        End If
      End If

      ' The "reject" notification goes to watchers in every outcome, before it is known whether
      ' the step moves or the round is finalized.
      lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
      ' "tReviewRound" and the round key identify the record here and in Approve, GetCurrentStep
      ' and every later notification. The same pair must be passed to all of them.
      apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "reject", session, "", lcSubj)

      If (DalvoLiaCustomization) Then
        ' The end entry is written after NotifyNotifyUsers returns. A start entry with no matching
        ' end entry means the reject notification did not return normally.
        lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

        If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
        Else
          objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
        End If
      End If
#End Region


      ' Step-move notifications go out only when the current step routes, requires every approver,
      ' or always continues to the next step. AlwaysContinueToNext goes through OverrideBlank so a
      ' blank value counts as 0. Because Or does not short-circuit, all three CurrentStep lookups
      ' run every time.
      If apApp.CurrentStep("EnableRouting") = 1 Or apApp.CurrentStep("AllApprove") = 1 Or OverrideBlank(apApp.CurrentStep("AlwaysContinueToNext"), 0, "") = 1 Then
        ' The three status checks below test the same value, so at most one of them runs.
        If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.Changed Then
          ' In the Changed case, watchers get "newStep" with a subject built from the step Approve
          ' left. Approvers get "send" only after the refresh below.
          lcSubj = getSubject(parms("ReviewRoundKey"), "newStep", apApp)
          apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", session, "", lcSubj)

          ' The "send" subject is built before GetCurrentStep refreshes apApp. updateLabel and
          ' callNotifyApprovers run after the refresh, so they act on the step the round moved to.
          lcSubj = getSubject(parms("ReviewRoundKey"), "send", apApp)
          ' The AllApprove test further down reads apApp.CurrentStep after this refresh. In the
          ' Changed and passThrough cases it therefore looks at the step the round moved to, not
          ' the one Approve acted on. The same holds for the ApprovalStepKey sent to the step-user
          ' query.
          apApp.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
          ' The deliverable key comes from the row read before Approve. dr is not read again, so
          ' the key is the one the round had then.
          updateLabel(dr("ReviewDeliverableKey"))

          ' callNotifyApprovers is called without a qualifier, so it belongs to this class or its
          ' base. It receives apApp after the refresh, so it can see the new current step.
          callNotifyApprovers(apApp, "tReviewRound", parms("ReviewRoundKey"), "send", session, "", lcSubj)
        End If


        ' With passThrough, step watchers get no "newStep" email; only the current step's
        ' approvers are notified.
        If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.passThrough Then
          ' As in the Changed case, the subject is built before GetCurrentStep. The subject and
          ' the recipients may therefore come from different steps.
          lcSubj = getSubject(parms("ReviewRoundKey"), "send", apApp)

          ' This refresh also changes what the AllApprove block below reads, exactly as in the
          ' Changed case.
          apApp.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
          updateLabel(dr("ReviewDeliverableKey"))
          callNotifyApprovers(apApp, "tReviewRound", parms("ReviewRoundKey"), "send", session, "", lcSubj)
        End If

        ' Moving forward to the last step with no approver only notifies watchers. The label is
        ' not updated and no approver is emailed.
        If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.goFwdToLastStepNoApp Then
          ' No GetCurrentStep runs for this status, so the AllApprove test below sees the step as
          ' Approve left it.
          lcSubj = getSubject(parms("ReviewRoundKey"), "newStep", apApp)
          apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", session, "", lcSubj)
        End If

      End If

      '------------------------------------------------------------
      ' if last one approves, fire complete and set  status
      '-------------------------------------------------------------
      If apApp.CurrentStep("AllApprove") = 1 Then

        ' DBData is shared, so parameters left by earlier calls are cleared before the step-user
        ' list is queried.
        DBData.RemoveParameters()
        ' The step key comes from apApp.CurrentStep, which is the new step when a Changed or
        ' passThrough refresh ran above.
        DBData.AddParameter("@ApprovalStepKey", apApp.CurrentStep("ApprovalStepKey"))
        ' The stored procedure is run by name with the single parameter added after
        ' RemoveParameters.
        Dim dv As DataView = DBData.ExecuteDataView("sptApprovalStepUserGetList")

        ' RowFilter narrows dv.Count to matching rows without another query. For example, three
        ' step users with CompletedUser values 1, 0 and 1 give a count of 1, so nothing is
        ' finalized.
        If DBData.Populated Then
          ' The filter keeps users who have not completed the step. A count of 0 means every user
          ' on the step has acted.
          dv.RowFilter = "CompletedUser = 0"
          ' When some users on the step have not yet completed it, none of the branches below run.
          ' There is no rejectExec and no "Round Rejected" entry, but the deliverable refresh at
          ' the end still runs.
          If dv.Count = 0 Then

            ' With AlwaysContinueToNext set, only Settings or complete from Approve finalizes the
            ' rejection. Without it, the Else branch finalizes whatever Approve returned. A blank
            ' value counts as 0.
            If OverrideBlank(apApp.CurrentStep("AlwaysContinueToNext"), 0, "") = 1 Then
              ' Settings is tested here and complete in the Else below. Both blocks run the same
              ' sequence, so either status finalizes exactly once.
              If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.Settings Then

                ' The start and end subjects are fetched separately, each time with apApp. The end
                ' subject is built after rejectExec has run.
                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If

                ' rejectExec is the call that finalizes the rejection. The "Setting Rejected"
                ' start and end entries bracket only this call, in this and every other finalizing
                ' branch.
                Call rejectExec()

                If (DalvoLiaCustomization) Then
                  ' endSettingRejection is built after rejectExec returns, so it reflects whatever
                  ' state rejectExec left behind.
                  lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If

                ' The "complete" notification and its bracketing audit entries depend on
                ' SendIndividualApprovedEmails being exactly 1.
                If lcOverSend = 1 Then
                  ' The Individual Notification pair is nested inside the lcOverSend test. With
                  ' the preference at 0, neither the email nor its log pair is written, even with
                  ' the customization on.
                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If

                  ' The complete subject is built after rejectExec, so watchers are told only
                  ' after the round has been finalized.
                  lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
                  apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If
                End If

                ' The "Round Rejected" entry is written in every finalizing branch, whether or not
                ' the customization is on, and uses the "reject" subject.
                lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
                ' The reject subject is fetched again rather than reused from the earlier
                ' notification, because every getSubject call since then has overwritten lcSubj.
                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If


              Else
                ' Reached only when AlwaysContinueToNext is set and the status is not Settings.
                ' Here only complete finalizes the rejection.
                If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.complete Then
                  ' The finalizing sequence appears in eight branches with the same order: start
                  ' entry, rejectExec, end entry, optional complete email, "Round Rejected".
                  ' Changing the order in one branch and not the others would make outcomes differ
                  ' by branch.
                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If

                  ' rejectExec receives none of this method's locals, such as dr or
                  ' lbAppLevelOverride, so it cannot see the MoveStatus that led here.
                  Call rejectExec()

                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If

                  ' For example, a preference of "0" gives 0 and skips the email, a blank gives 1
                  ' and sends it, and "2" also skips it.
                  If lcOverSend = 1 Then
                    If (DalvoLiaCustomization) Then
                      lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                      If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                        objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                      Else
                        objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                      End If
                    End If

                    lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
                    ' The same session loaded at the top is passed here, so the complete email
                    ' uses the user that Approve was called with.
                    apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

                    If (DalvoLiaCustomization) Then
                      lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                      If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                        objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                      Else
                        objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                      End If
                    End If
                  End If


                  ' Reached only for complete with AlwaysContinueToNext set and every step user
                  ' finished. Settings took the sibling branch above.
                  lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If

                End If
              End If
            Else
              ' AlwaysContinueToNext is not set, so this path finalizes without checking the
              ' MoveStatus.
              If (DalvoLiaCustomization) Then
                ' For example: AllApprove 1, all users completed, AlwaysContinueToNext blank (so
                ' 0), and Approve returned Changed. The block above has already sent the newStep
                ' and send emails, and the rejection is still finalized here.
                lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              ' Here rejectExec runs for any MoveStatus, including passThrough or
              ' goFwdToLastStepNoApp, as long as every listed step user has completed.
              Call rejectExec()

              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              ' Same preference test as the other finalizing branches. The complete email depends
              ' on lcOverSend alone, not on the MoveStatus.
              If lcOverSend = 1 Then
                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If

                lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
                apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If
              End If

              ' This entry closes the path where AlwaysContinueToNext is not set and every step
              ' user has completed.
              lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If

            End If
          End If

        Else

          ' Reached when sptApprovalStepUserGetList returns no rows. The same rules apply as when
          ' every user has completed: with AlwaysContinueToNext set, only Settings or complete
          ' finalizes the rejection; otherwise it is finalized without checking the status.
          If OverrideBlank(apApp.CurrentStep("AlwaysContinueToNext"), 0, "") = 1 Then
            ' For example, an AllApprove step whose stored procedure returns no users, with
            ' AlwaysContinueToNext 1 and Settings from Approve, finalizes here without any
            ' completion check.
            If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.Settings Then
              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              ' rejectExec runs although no step users were listed, so an empty user list never
              ' blocks finalizing on this path.
              Call rejectExec()

              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              If lcOverSend = 1 Then
                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If


                ' The complete subject is built with apApp as it stands after Approve and any
                ' refresh above.
                lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
                apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If
              End If

              ' Closes the Settings path for an empty user list. The log split on ProjectKey is
              ' the same as everywhere else.
              lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If

            Else
              ' Settings was handled by the branch above, so only complete finalizes here.
              If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.complete Then

                ' With an empty user list and AlwaysContinueToNext set, any status other than
                ' Settings or complete leaves the round unfinalized. The deliverable refresh at
                ' the end still runs.
                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If

                ' Same finalizing call as in the Settings sibling. Only the status that led here
                ' differs.
                Call rejectExec()

                If (DalvoLiaCustomization) Then
                  lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

                  If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                  Else
                    objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                  End If
                End If

                ' The email test does not look at the user list, so an empty list and a fully
                ' completed list send the same email.
                If lcOverSend = 1 Then
                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If


                  ' Built right before sending, so the subject reflects any state rejectExec
                  ' changed.
                  lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
                  apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

                  If (DalvoLiaCustomization) Then
                    lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                    If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                    Else
                      objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                    End If
                  End If
                End If

                ' Last step of the complete path for an empty user list.
                lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If

              End If
            End If

          Else
            ' Finalizes without checking the MoveStatus, as in the populated case where
            ' AlwaysContinueToNext is not set.
            If (DalvoLiaCustomization) Then
              ' With no users listed and AlwaysContinueToNext not set, every MoveStatus finalizes.
              ' For example, passThrough from Approve leads here after the approvers were already
              ' notified above.
              lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If

            ' As in the populated counterpart, rejectExec runs without looking at
            ' lbAppLevelOverride.
            Call rejectExec()

            If (DalvoLiaCustomization) Then
              lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If

            ' With lcOverSend 0, this path writes only the start and end Setting entries (when the
            ' customization is on) and the "Round Rejected" entry.
            If lcOverSend = 1 Then
              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              ' Watchers get the complete email in addition to the reject email sent earlier in
              ' the same request.
              lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
              apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If
            End If

            ' Closes the branch for an empty user list without AlwaysContinueToNext.
            lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
            If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
            End If

          End If
        End If
      Else

        ' When the step does not require every approver, the rejection is finalized only when
        ' Approve returned Settings or complete. Any other status, such as Changed or passThrough,
        ' leaves rejectExec uncalled.
        If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.Settings Then

          ' In this half no step-user query runs. For example, AllApprove 0 with passThrough from
          ' Approve leaves rejectExec uncalled, yet the refresh at the end still marks the round
          ' notification "rejected".
          If (DalvoLiaCustomization) Then
            lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

            If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
            End If
          End If

          ' A Settings status finalizes the round here whatever the step's AlwaysContinueToNext or
          ' EnableRouting values are.
          Call rejectExec()

          If (DalvoLiaCustomization) Then
            lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

            If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
            End If
          End If

          ' Same email test as in the AllApprove half. lcOverSend was read once, near the top.
          If lcOverSend = 1 Then
            If (DalvoLiaCustomization) Then
              lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If

            ' Built after rejectExec, like every complete subject in this method.
            lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
            apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

            If (DalvoLiaCustomization) Then
              lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If
          End If

          ' Closes the Settings path for steps that do not require every approver.
          lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
          If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
            objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
          Else
            objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
          End If

        Else
          ' Settings was handled by the branch above, so only complete finalizes here.
          If lbAppLevelOverride = Common.ApprovalProcessV2.MoveStatus.complete Then

            ' Only complete reaches this point. Changed, passThrough and goFwdToLastStepNoApp have
            ' already been handled by the step-move block above and finalize nothing.
            If (DalvoLiaCustomization) Then
              lcSubj = getSubject(parms("ReviewRoundKey"), "startSettingRejection", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected Start", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If

            ' Last of the eight rejectExec calls. Every call is preceded by its start entry and
            ' followed by its end entry when the customization is on.
            Call rejectExec()

            If (DalvoLiaCustomization) Then
              lcSubj = getSubject(parms("ReviewRoundKey"), "endSettingRejection", apApp)

              If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
              Else
                objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Setting Rejected End", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
              End If
            End If

            ' If this test fails, the complete email and its log pair are skipped, but the "Round
            ' Rejected" entry below is still written.
            If lcOverSend = 1 Then
              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "startNotification", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification Start Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If

              ' Same subject key and notification type as the other finalizing branches, so all of
              ' them send identical complete emails.
              lcSubj = getSubject(parms("ReviewRoundKey"), "complete", apApp)
              apApp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", session, "", lcSubj)

              If (DalvoLiaCustomization) Then
                lcSubj = getSubject(parms("ReviewRoundKey"), "endNotification", apApp)

                If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                  objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Individual Notification End Reject Email", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
                End If
              End If
            End If

            ' Closes the complete path for steps that do not require every approver.
            lcSubj = getSubject(parms("ReviewRoundKey"), "reject", apApp)
            If OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "", OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
              objFunctions.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", OverrideBlank(dr("ProjectKey"), 0, ""), lcSubj, OverrideBlank(dr("ProjectNumber"), ""), "")
            End If

          End If
        End If
      End If

      ' This runs after every branch, including those that skipped rejectExec. So whenever a round
      ' row was found, the deliverable is refreshed and its round notification status is set to
      ' "rejected".
      If Not dr Is Nothing Then
        ' The key goes through OverrideBlank, so a blank deliverable key is passed as 0.
        deliverableUpdatedRTN(OverrideBlank(dr("ReviewDeliverableKey"), 0, ""))
        ' The status "rejected" is written even when no branch finalized, for example on an
        ' AllApprove step with users still pending.
        notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.Rounds, OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "rejected")
      End If

      ' The reply is built only after every side effect above. An exception earlier propagates out
      ' of this method, and any emails or log entries already written stay in place.
      Return setResponse()
    End Function


#End Region

  End Class
End Namespace
