' Handles estimate workflow requests from the client: changing an estimate's status, pulling
' schedule and project data into it, and copying it. Each request method first calls initRequest,
' reads EstimateKey and the estimate record from parms into shared class fields, and then drives
' the shared data helper d in the same order: clear its parameters, add new ones, run a stored
' procedure. The status-change methods turn a negative d.ReturnValue into row errors. On success
' they email through sendEmail and log an event for the loaded user. They then reload the estimate
' with sptEstimateGetAllDetails and add it to data before setResponse builds the reply.
Imports GALTEVIO.Framework
Imports nsoftware.InEBank
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports System.io
Imports ABCUpload6

Namespace Project
Partial Public Class Estimate
  Inherits TransactionEntryBase
  Implements GALTEVIO.Framework.IValidation

  Public Function approve(request As ASObject) As ASObject
    ' When initRequest returns False, the existing response is returned at once and nothing below
    ' runs.
    If Not initRequest(request, True, False) Then Return response

    ' The keys are stored in shared class fields, and the parameter lists further down read them
    ' from there.
    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    ' A key of 0 or less counts as absent, because the ProjectNumber choice below tests each key
    ' with > 0; the details query receives all three keys as given.
    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")
    campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")
    leadKey = u.OverrideBlank(estimate("LeadKey"), 0L, "")

    estType = u.OverrideBlank(estimate("EstType"))
    ' Type 6 estimates take the separate path, which calls initRequest again on the same request
    ' and re-reads every field before it also approves the linked project estimates.
    If estType = 6 Then ' Campaign By Project!
      Return approveCampaignByProject(request)

    Else
      Dim sEstimateName = ""
      Dim ProjectNumber As String = ""

      sEstimateName = u.OverrideBlank(estimate("EstimateName"), "")
      ' When both keys are positive the campaign line runs last and wins: projectKey 12 with
      ' campaignKey 3 logs the CampaignID, not the ProjectNumber.
      If projectKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
      If campaignKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("CampaignID"), "")

      Dim user As New DBSession
      ' The session loaded here for userKey is passed to both sendEmail and f.LogEvent.
      user.Load("user", userKey, False)

      ' Clears any parameters left on the shared helper from an earlier call before this call's
      ' list is built.
      d.RemoveParameters(False)
      d.AddParameter("@EstimateKey", estimateKey, 0, 0)
      ' Status 4 is the value this method requests; reject passes 3, submitForApproval 2 and
      ' unapprove 1, all through the same procedure.
      d.AddParameter("@Status", 4, 0, 0)
      d.AddParameter("@Comments", "", 0, 0)
      d.AddParameter("@ApprovedQty", 0, 0, 0)
      d.AddParameter("@Internal", 1, 0, 0)
      ' Only this path sends SetInternalDueDateOnApproval; the status call in
      ' approveCampaignByProject leaves it out.
      d.AddParameter("@SetInternalDueDateOnApproval", 1, 0, 0)

      d.ExecNonQuery("sptEstimateChangeStatus")
      ' The procedure signals refusal with a negative return value: -1, -2 and -3 get specific
      ' messages and any other negative value gets the generic one. Zero or above counts as
      ' success.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            appendError("There is no approver for this estimate", "row", "", "")
          Case -2
            appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
          Case -3
            appendError("There is already an approved estimate for this Project", "row", "", "")
          Case Else
            appendError("This estimate cannot be approved", "row", "", "")
        End Select
      Else
        'Email out notification
        sendEmail(estimateKey, 4, user)
        ' Notification and logging happen only on success, so a refused approval leaves no event
        ' entry.
        f.LogEvent(user, "Estimate", estimateKey, "Approved", projectKey, "Estimate " & sEstimateName & " was approved internally",
                   ProjectNumber, "", 0L)
      End If


      ' The estimate is reloaded whether or not the status change succeeded, so the reply carries
      ' the current row alongside any errors appended above.
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@EstimateKey", estimateKey, 0, 0)
      d.AddParameter("@ProjectKey", projectKey, 0, 0)
      d.AddParameter("@CampaignKey", campaignKey, 0, 0)
      d.AddParameter("@LeadKey", leadKey, 0, 0)
      ' AllDetails is passed as 0, and only the first table of the result is returned, under the
      ' key estimate.
      d.AddParameter("@AllDetails", 0, 0, 0)

      Dim ds = d.ExecuteDataset("sptEstimateGetAllDetails")

      data.Add("estimate", ds.Tables(0))
      Return setResponse()
    End If
  End Function

  Public Function approveCampaignByProject(request As ASObject) As ASObject
      ' Reached either directly or from approve when EstType is 6; in both cases initRequest runs
      ' here on the request it was given.
      If Not initRequest(request, True, False) Then Return response

      estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
      estimate = parms("estimate")

      projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")
      campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")
      leadKey = u.OverrideBlank(estimate("LeadKey"), 0L, "")

      estType = u.OverrideBlank(estimate("EstType"))

      Dim sEstimateName = ""
      Dim ProjectNumber As String = ""

      sEstimateName = u.OverrideBlank(estimate("EstimateName"), "")
      If projectKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
      If campaignKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("CampaignID"), "")

      Dim user As New DBSession
      user.Load("user", userKey, False)

      d.RemoveParameters(False)
      d.AddParameter("@EstimateKey", estimateKey, 0, 0)
      d.AddParameter("@Status", 4, 0, 0)
      d.AddParameter("@Comments", "", 0, 0)
      d.AddParameter("@ApprovedQty", 0, 0, 0)
      d.AddParameter("@Internal", 1, 0, 0)

      ' The campaign estimate itself is approved first, and its linked project estimates are only
      ' touched when this call succeeds.
      d.ExecNonQuery("sptEstimateChangeStatus")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            appendError("There is no approver for this estimate", "row", "", "")
          Case -2
            appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
          Case -3
            appendError("There is already an approved estimate for this Project", "row", "", "")
          Case Else
            appendError("This estimate cannot be approved", "row", "", "")
        End Select
      Else
        'Email out notification
        sendEmail(estimateKey, 4, user)
        f.LogEvent(user, "Estimate", estimateKey, "Approved", projectKey, "Estimate " & sEstimateName & " was approved internally",
                   ProjectNumber, "", 0L)

        ' Lists the project estimates linked to this campaign estimate through tEstimateProject,
        ' skipping any whose InternalStatus is already 4, the status requested here.
        Dim sql = "Select ep.ProjectKey, ep.ProjectEstimateKey, e.EstimateName "
        sql &= " From tEstimateProject ep (nolock) "
        sql &= " inner join tEstimate e (nolock) on ep.ProjectEstimateKey = e.EstimateKey "
        sql &= " Where ep.EstimateKey = " & estimateKey
        sql &= " And e.InternalStatus <> 4 "
        Dim dv = d.ExecuteDataView(CommandType.Text, sql)
        ' d.Populated guards the loop, so a campaign estimate with no pending linked estimates
        ' falls straight through to the reload.
        If d.Populated Then
          For Each row As DataRowView In dv
            Dim lProjEstimateKey = CLng(u.OverrideNull(row("ProjectEstimateKey")))
            ' lProjKey and sEstimateName are set on every row, so each project estimate's
            ' log entry carries its own project. ProjectNumber is not reassigned and keeps the
            ' campaign's value.
            Dim lProjKey = CLng(u.OverrideNull(row("ProjectKey")))
            sEstimateName = u.OverrideNull(row("EstimateName"))

            ' Each linked estimate gets its own status call on the shared helper, which is why the
            ' parameters are cleared inside the loop.
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", lProjEstimateKey, 0, 0)
            d.AddParameter("@Status", 4, 0, 0)
            d.AddParameter("@Comments", "", 0, 0)
            d.AddParameter("@ApprovedQty", 0, 0, 0)
            d.AddParameter("@Internal", 1, 0, 0)

            d.ExecNonQuery("sptEstimateChangeStatus")
            ' A refusal on one linked estimate appends an error and the loop moves on, so other
            ' rows can still be approved; approvals already made are not undone here.
            If d.ReturnValue >= 0 Then
              'Email out notification
              sendEmail(lProjEstimateKey, 4, user)
              f.LogEvent(user, "Estimate", lProjEstimateKey, "Approved", lProjKey, "Estimate " & sEstimateName & " was approved internally",
                         ProjectNumber, "", 0L)
            Else
              Select Case d.ReturnValue
                Case -1
                  appendError("There is no approver for this estimate", "row", "", "")
                Case -2
                  appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
                Case -3
                  appendError("There is already an approved estimate for this Project", "row", "", "")
                Case Else
                  appendError("This estimate cannot be approved", "row", "", "")
              End Select
            End If
          Next
        End If
      End If

      ' Reloads the campaign estimate, not the linked ones, using the keys read at the top.
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@EstimateKey", estimateKey, 0, 0)
      d.AddParameter("@ProjectKey", projectKey, 0, 0)
      d.AddParameter("@CampaignKey", campaignKey, 0, 0)
      d.AddParameter("@LeadKey", leadKey, 0, 0)
      d.AddParameter("@AllDetails", 0, 0, 0)

      Dim ds = d.ExecuteDataset("sptEstimateGetAllDetails")

      data.Add("estimate", ds.Tables(0))
      Return setResponse()

  End Function

  Public Function reject(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")
    campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")
    leadKey = u.OverrideBlank(estimate("LeadKey"), 0L, "")

    Dim sEstimateName = ""
    Dim ProjectNumber As String = ""

    sEstimateName = u.OverrideBlank(estimate("EstimateName"), "")
    If projectKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
    If campaignKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("CampaignID"), "")

    Dim user As New DBSession
    user.Load("user", userKey, False)

    d.RemoveParameters(False)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    ' Status 3 is sent, and every negative return value, whatever it is, produces the single
    ' message below.
    d.AddParameter("@Status", 3, 0, 0)
    d.AddParameter("@Comments", "", 0, 0)
    d.AddParameter("@ApprovedQty", 0, 0, 0)
    d.AddParameter("@Internal", 1, 0, 0)

    d.ExecNonQuery("sptEstimateChangeStatus")
    If d.ReturnValue < 0 Then
      appendError("This estimate cannot be unapproved", "row", "", "")
    Else
      'Email out notification
      sendEmail(estimateKey, 3, user)
      ' On success a status-3 email goes out and the event is logged as Rejected.
      f.LogEvent(user, "Estimate", estimateKey, "Rejected", projectKey, "Estimate " & sEstimateName & " was rejected",
                 ProjectNumber, "", 0L)
    End If


    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    d.AddParameter("@LeadKey", leadKey, 0, 0)
    d.AddParameter("@AllDetails", 0, 0, 0)

    Dim ds = d.ExecuteDataset("sptEstimateGetAllDetails")

    data.Add("estimate", ds.Tables(0))
    Return setResponse()

  End Function

  Public Function submitForApproval(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")
    campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")
    leadKey = u.OverrideBlank(estimate("LeadKey"), 0L, "")

    Dim sEstimateName = ""
    Dim ProjectNumber As String = ""

    sEstimateName = u.OverrideBlank(estimate("EstimateName"), "")
    If projectKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
    If campaignKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("CampaignID"), "")

    Dim user As New DBSession
    user.Load("user", userKey, False)

    d.RemoveParameters(False)
    d.RemoveParameters(False)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    ' Status 2 is requested. The -1 to -3 messages match approve's, but the fallback message names
    ' submission.
    d.AddParameter("@Status", 2, 0, 0)
    d.AddParameter("@Comments", "", 0, 0)
    d.AddParameter("@ApprovedQty", 0, 0, 0)
    d.AddParameter("@Internal", 1, 0, 0)

    d.ExecNonQuery("sptEstimateChangeStatus")
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -1
          appendError("There is no approver for this estimate", "row", "", "")
        Case -2
          appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
        Case -3
          appendError("There is already an approved estimate for this Project", "row", "", "")
        Case Else
          appendError("This estimate cannot be submitted for approval", "row", "", "")
      End Select
    Else
      ' Email and logging follow only when the procedure returned zero or more.
      sendEmail(estimateKey, 2, user)
      f.LogEvent(user, "Estimate", estimateKey, "Submitted", projectKey, "Estimate " & sEstimateName & " was submitted for approval",
                 ProjectNumber, "", 0L)
    End If


    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    d.AddParameter("@LeadKey", leadKey, 0, 0)
    d.AddParameter("@AllDetails", 0, 0, 0)

    Dim ds = d.ExecuteDataset("sptEstimateGetAllDetails")

    data.Add("estimate", ds.Tables(0))
    Return setResponse()

  End Function

  Public Function unapprove(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")
    campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")
    leadKey = u.OverrideBlank(estimate("LeadKey"), 0L, "")

    Dim sEstimateName = ""
    Dim ProjectNumber As String = ""

    sEstimateName = u.OverrideBlank(estimate("EstimateName"), "")
    If projectKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
    If campaignKey > 0 Then ProjectNumber = u.OverrideBlank(estimate("CampaignID"), "")

    Dim user As New DBSession
    user.Load("user", userKey, False)

    d.RemoveParameters(False)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    ' Status 1 is requested. Only -2 has its own message, and every other negative value falls to
    ' the generic one.
    d.AddParameter("@Status", 1, 0, 0)
    d.AddParameter("@Comments", "", 0, 0)
    d.AddParameter("@ApprovedQty", 0, 0, 0)
    d.AddParameter("@Internal", 1, 0, 0)

    d.ExecNonQuery("sptEstimateChangeStatus")
    If d.ReturnValue < 0 Then
      If d.ReturnValue = -2 Then
        appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
      Else
        appendError("This estimate cannot be unapproved", "row", "", "")
      End If
    Else
      sendEmail(estimateKey, 1, user)
      f.LogEvent(user, "Estimate", estimateKey, "Unapproved", projectKey, "Estimate " & sEstimateName & " was unapproved",
                 ProjectNumber, "", 0L)
    End If


    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    d.AddParameter("@LeadKey", leadKey, 0, 0)
    d.AddParameter("@AllDetails", 0, 0, 0)

    Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")

    data.Add("estimate", ds.Tables(0))
    Return setResponse()

  End Function

  ''' <summary>
  ''' Delegates to the approval module's approve_estimate: the caller's session is attached to it,
  ''' then its SendEmail receives the estimate key, the status just set and errMessage. Nothing here
  ''' reads errMessage after the call, so anything SendEmail reports through it is dropped.
  ''' </summary>
  Public Sub sendEmail(ByVal lEstimateKey As Long, ByVal Status As Short, ByRef s As DBSession)
    Dim errMessage As String = "DORLEMEX"
    Dim oApprove As New GALTEVIO.Modules.Approval.approve_estimate
    oApprove.s = s
    oApprove.SendEmail(lEstimateKey, Status, errMessage)
  End Sub

  Public Function pullFromSchedule(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    ' Only EstimateKey and the estimate's ProjectKey are used; the campaign and lead keys are not
    ' read.
    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    ' Runs the same procedure as pullFromScheduleTemp, but as a non-query, so any result sets are
    ' ignored and only ReturnValue is inspected.
    d.ExecNonQuery(CommandType.StoredProcedure, "sptTaskAssignFromScheduleTemp", True)
    If d.ReturnValue < 0 Then
      ' Only -1 and -2 are mapped. Any other negative value returns with no error appended, and no
      ' data is added in either case.
      Select Case d.ReturnValue
        Case -2
          appendError("There was a service missing on a task assignment or a person did not have a default service", "row", "", "")
        Case -1
          appendError("There was a person missing on a task assignment", "row", "", "")
      End Select
    End If

    Return setResponse()
  End Function

  Public Function pullFromScheduleTemp(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    projectKey = u.OverrideBlank(estimate("ProjectKey"), 0L, "")

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    ' Here the procedure's result sets are kept. The code expects at least six tables, indexed 0
    ' to 5, and ds.Tables(n) throws if one is absent.
    Dim ds As DataSet = d.ExecuteDataset("sptTaskAssignFromScheduleTemp")

    ' Tables are mapped to client keys by position, so the procedure's result order must stay in
    ' step with this list; the sixth table is sent under both task and task2.
    data.Add("estimateUser", ds.Tables(0))
    data.Add("estimateTaskLabor", ds.Tables(1))
    data.Add("estimateTask", ds.Tables(2))
    data.Add("estimateService", ds.Tables(3))
    data.Add("estimateTaskLaborSummary", ds.Tables(4))
    data.Add("task", ds.Tables(5))
    data.Add("task2", ds.Tables(5))

    Return setResponse()
  End Function

  Public Function pullFromProjects(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    estimate = parms("estimate")

    ' Only the campaign key is read for this pull; the project and lead keys are not.
    campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0L, "")

    d.RemoveParameters(False)
    d.AddParameter("@EstimateKey", estimateKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    ' A non-query call whose outcome is read from ReturnValue alone.
    d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateProjectsToCampaign", True)
    If d.ReturnValue < 0 Then
      ' Negative codes outside -1 to -3 pass silently, and success adds nothing to data, so the
      ' reply carries no estimate rows.
      Select Case d.ReturnValue
        Case -1
          appendError("There are no projects linked to the campaign", "row", "", "")
        Case -2
          appendError("There are no approved estimates on projects linked to the campaign", "row", "", "")
        Case -3
          appendError(
            "No labor linked to services or expenses could be found on approved estimates of projects for the campaign", "row", "", "")
      End Select
    End If

    Return setResponse()
  End Function

  Public Function copyEstimate(request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response
    ' Only EstimateKey is read; the estimate record in parms is not used.
    estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
    d.RemoveParameters(False)
    ' Unlike the other methods, this one uses the typed overload of AddParameter with
    ' SqlDbType.Int.
    d.AddParameter("@EstimateKey", SqlDbType.Int, estimateKey)
    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
    ' AddIdentity registers @oIdentity as the output parameter that GetIdentity reads after the
    ' procedure runs, so it must be added before ExecNonQuery.
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptEstimateCopy")
    ' estimateKey is overwritten with the new copy's key, and that key is what the client receives
    ' as key; the source key is no longer held after this line.
    estimateKey = d.GetIdentity("@oIdentity")
    response("key") = estimateKey
    Return setResponse()
  End Function

End Class
End Namespace
