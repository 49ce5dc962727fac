' Runs three approval actions on an estimate: submitting it for approval, unapproving it and
' cancelling it. Each action runs initRequest, reads EstimateKey, checks access on tEstimate, gets
' the estimate row, changes its state through a stored procedure, and on success logs an event and
' posts an update notification. Every action then reloads the estimate with its project, campaign
' and lead keys and returns it under "estimate". The methods share class state (estimateKey,
' estimate, projectKey, campaignKey, leadKey), and each method assigns these before the later
' steps read them. Submitting can first compute sales tax through Avalara when two company
' preferences allow it.
Imports com.TheSilentGroup.Fluorine
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.SqlClient
Imports GALTEVIO.API
Imports System.Web.HttpContext

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Converters
Imports AvalaraJSON.Address


Namespace WJAPP.Modules.Projects

   Partial Public Class Estimate
      Inherits GALTEVIO.Framework.TransactionEntryBase
      Implements GALTEVIO.Framework.IValidation

#Region "methods"

      ''' <summary>
      ''' Submits an estimate for approval as status 2. Any Avalara tax update runs before the
      ''' status change, so the stored tax is written first.
      ''' </summary>
      Public Function submitForApproval(request As ASObject) As ASObject

         ' Every later step reads parms, so the method stops here when initRequest fails and
         ' returns the response as it stands.
         If initRequest(request, True, False) = False Then
            Return response
         End If

         estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
         If checkAccess("tEstimate", estimateKey) = False Then
            Return setResponseAccessDenied()
         End If

         ' The caller may send the estimate row itself. That row is used as sent and is loaded
         ' from the database only when absent.
         estimate = parms.Item("estimate")

         ' Tax is calculated only when AvalaraEnabled is nonzero and AvalaraDisableAutoCalculate
         ' is true.
         Dim Avalara As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
         Dim bol As Boolean = False
         Dim req As New ASObject
         bol = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False) 'Go to setup -> preferences -> Finance -> Disable auto calculation and editing 

         If estimate Is Nothing Then
            With d
               .RemoveParameters()
               .AddParameter("@CompanyKey", companyKey)
               .AddParameter("@EstimateKey", estimateKey)
               .AddParameter("@AllDetails", 0)
            End With
            Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
            ' Row 0 of the first table is read without a row count check, so a key that matches no
            ' estimate stops the call here.
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            estimate = u.getASObjectFromDataRow(dr)
         End If

         If Avalara And bol Then
            Dim s As New AppSession("company", companyKey)
            ' The company session keeps a comma-wrapped list of estimate keys whose tax came from
            ' Avalara. It is read here and written back after a successful calculation.
            Dim strCompaniesWithMultipleCurrencies As String = u.OverrideBlank(s.getValue("estimatesCalculatedByAvalara", "", ""))
            Dim AddressResponse As ASObject
            Dim AvalaraResponse As AvaTaxResponse

            ' The addresses come from the estimate's campaign, project and address keys, and
            ' either side may come back empty.
            AddressResponse = getAvalaraAddresses(u.OverrideBlank(estimate("CampaignKey"), 0), u.OverrideBlank(estimate("ProjectKey"), 0), u.OverrideBlank(estimate("AddressKey"), 0))

            Dim FromAddress As ASObject = AddressResponse("FromAddress")
            Dim ToAddress As ASObject = AddressResponse("ToAddress")
            Dim bolError As Boolean = False

            With d
               .RemoveParameters()
               .AddParameter("@CompanyKey", companyKey)
               .AddParameter("@EstimateKey", estimateKey)
               .AddParameter("@ProjectKey", 0)
               .AddParameter("@CampaignKey", 0)
               .AddParameter("@LeadKey", 0)
               If Avalara <> 0 Then
                  .AddParameter("@AllDetails", 1)
               Else
                  .AddParameter("@AllDetails", 0)
               End If
            End With
            ' Tables 6 and 7 of this result are passed to the tax calculation below.
            Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
            ' A missing origin or destination address only adds warning -703 and skips the tax
            ' call. Both missing gives the warning twice, and the submission still goes ahead.
            If FromAddress Is Nothing OrElse FromAddress.Count() = 0 Then
               appendWarning("-703")
               bolError = True
            End If
            If ToAddress Is Nothing OrElse ToAddress.Count() = 0 Then
               appendWarning("-703")
               bolError = True
            End If
            If Not bolError Then
               'Calculate Taxes through avalara
               AvalaraResponse = getAvalaraTaxes(estimateKey, FromAddress, ToAddress, ds.Tables(6), ds.Tables(7))
               ' The response is serialized before the error check, but it is stored only when the
               ' calculation succeeds.
               Dim TaxJson As String = jsonSer.SerializeASObject(AvalaraResponse.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
               ' On a hasError response, no tax amount, tax data, session list or temporary tax
               ' row is written.
               If Not u.OverrideBlank(AvalaraResponse.resp("hasError"), False) Then
                  With d
                     .RemoveParameters()
                     .AddParameter("@EstimateKey", estimateKey)
                     .AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(AvalaraResponse.resp("totalTax"), 0.0, "", 2))
                     .ExecNonQuery("sptEstimateUpdateTaxAvalara")
                  End With
                  With d
                     .RemoveParameters()
                     .AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate")
                     .AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey)
                     ' The Text parameter is sized to the length of the JSON it carries.
                     .AddParameter("@TaxData", SqlDbType.Text, Len(u.OverrideBlank(TaxJson, "")), u.OverrideBlank(TaxJson, ""))
                     .ExecNonQuery("sptAvalaraTaxDataUpdate")
                  End With
                  ' Example: an empty list plus estimate 15 gives ",15,", and adding 22 then gives
                  ' ",15,22,". Searching for ",22," with both commas stops 2 from matching inside
                  ' 22 or 122, and a key already listed is not appended again.
                  If (strCompaniesWithMultipleCurrencies = "") Then
                     strCompaniesWithMultipleCurrencies = "," + estimateKey.ToString + ","
                  Else
                     If (Not strCompaniesWithMultipleCurrencies.Contains("," & estimateKey.ToString & ",")) Then
                        strCompaniesWithMultipleCurrencies = strCompaniesWithMultipleCurrencies & estimateKey.ToString & ","
                     End If
                  End If
                  s.setValue("estimatesCalculatedByAvalara", strCompaniesWithMultipleCurrencies)
                  With d
                     .RemoveParameters()
                     ' Here the entity is the number 2 rather than the "tEstimate" text used for
                     ' the tax data, and the user who ran the calculation is recorded.
                     .AddParameter("@Entity", 2)
                     .AddParameter("@EntityKey", estimateKey)
                     .AddParameter("@TaxAmount", u.OverrideBlank(AvalaraResponse.resp("totalTax"), 0.0, "", 2))
                     .AddParameter("@CalculatedBy", userKey)
                     .ExecNonQuery("sptAvalaraTempTaxInsert")
                  End With
               End If
            End If

         End If
         ' Keys come from the sent or loaded estimate and stay in class state for the log entry
         ' and the final reload.
         projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
         campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
         leadKey = u.OverrideBlank(estimate("LeadKey"), 0)

         Dim estimateName As String = ""
         Dim projectNumber As String = ""
         estimateName = u.OverrideBlank(estimate("EstimateName"), "")
         If projectKey > 0 Then projectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
         ' When both keys are set, the campaign ID wins because it is assigned last.
         If campaignKey > 0 Then projectNumber = u.OverrideBlank(estimate("CampaignID"), "")

         With d
            .RemoveParameters()
            .AddParameter("@EstimateKey", estimateKey)
            ' Submit always sends Internal 1 and an ApprovedQty of 0.
            .AddParameter("@Status", 2)
            .AddParameter("@Comments", u.OverrideBlank(parms.Item("ApprovalComments"), ""))
            .AddParameter("@ApprovedQty", 0)
            .AddParameter("@Internal", 1)
            .AddParameter("@SubmittedByKey", userKey)
            .ExecNonQuery("sptEstimateChangeStatus")
         End With

         ' Any negative result becomes error -301 and skips email, logging and notification. The
         ' reload below still runs.
         If d.ReturnValue < 0 Then
            appendError(-301)
         Else
            sendEmail(estimateKey, 2, "submit")

            f.LogEvent(userKey, "Estimate", estimateKey, "Submitted", projectKey, "Estimate " + estimateName + " was submitted for approval", projectNumber)

            ' notification approval status update
            estimateUpdatedRTN(estimateKey, False)

         End If


         ' The reload runs even when the status change failed, so the response carries the stored
         ' state rather than the values sent in.
         With d
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@EstimateKey", estimateKey)
            .AddParameter("@ProjectKey", projectKey)
            .AddParameter("@CampaignKey", campaignKey)
            .AddParameter("@LeadKey", leadKey)
            .AddParameter("@AllDetails", 0)
         End With
         Dim dataset As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
         Dim datarow As DataRow = dataset.Tables(0).Rows(0)
         estimate = u.getASObjectFromDataRow(datarow)

         data.Add("estimate", estimate)

         Return setResponse()

      End Function

      ''' <summary>
      ''' Moves an estimate back to status 1 and then recalculates campaign estimates when no error
      ''' was recorded.
      ''' </summary>
      Public Function unapprove(request As ASObject) As ASObject

         If initRequest(request, True, False) = False Then
            Return response
         End If

         estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
         If checkAccess("tEstimate", estimateKey) = False Then
            Return setResponseAccessDenied()
         End If

         ' Clearing estimate makes the check below always load the row from the database, so any
         ' estimate sent in parms is ignored.
         estimate = Nothing
         Dim comments As String = u.OverrideBlank(parms.Item("ApprovalComments"), "")
         Dim internal As Integer = 1

         If estimate Is Nothing Then
            With d
               .RemoveParameters()
               .AddParameter("@CompanyKey", companyKey)
               .AddParameter("@EstimateKey", estimateKey)
               .AddParameter("@AllDetails", 0)
            End With
            Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            estimate = u.getASObjectFromDataRow(dr)
         End If

         projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
         campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
         leadKey = u.OverrideBlank(estimate("LeadKey"), 0)

         Dim estimateName As String = ""
         Dim projectNumber As String = ""
         estimateName = u.OverrideBlank(estimate("EstimateName"), "")
         If projectKey > 0 Then projectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
         If campaignKey > 0 Then projectNumber = u.OverrideBlank(estimate("CampaignID"), "")

         'if secondary approver unapprove themselves, the system records it as they reject it
         Dim externalApprover As Long = u.OverrideBlank(estimate("ExternalApprover"), 0)
         ' Internal drops to 0 only when ExternalApprover is the current user. Every other user
         ' unapproves with Internal 1.
         If externalApprover = userKey Then internal = 0

         With d
            .RemoveParameters()
            .AddParameter("@EstimateKey", estimateKey)
            .AddParameter("@Status", 1)
            .AddParameter("@Comments", comments)
            ' Unlike submit, ApprovedQty is taken from the request, with 0 as its fallback.
            .AddParameter("@ApprovedQty", u.OverrideBlank(parms.Item("ApprovedQty"), 0))
            .AddParameter("@Internal", internal)
            .ExecNonQuery("sptEstimateChangeStatus")
         End With

         If d.ReturnValue < 0 Then
            ' Codes -2 to -5 map to errors -402 to -405. Any other negative code adds no error and
            ' goes straight on to the reload.
            Select Case d.ReturnValue
               Case -5
                  appendError(-405)
               Case -4
                  appendError(-404)

               Case -3
                  appendError(-403)
               Case -2
                  appendError(-402)
               Case Else

            End Select
         Else
            sendEmail(estimateKey, 1, "")
            f.LogEvent(userKey, "Estimate", estimateKey, "Unapproved", projectKey, "Estimate " + estimateName + " was unapproved", projectNumber)

            ' notification approval status update
            estimateUpdatedRTN(estimateKey, False)

         End If

         With d
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@EstimateKey", estimateKey)
            .AddParameter("@ProjectKey", projectKey)
            .AddParameter("@CampaignKey", campaignKey)
            .AddParameter("@LeadKey", leadKey)
            .AddParameter("@AllDetails", 0)
         End With
         Dim dataset As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
         Dim datarow As DataRow = dataset.Tables(0).Rows(0)
         estimate = u.getASObjectFromDataRow(datarow)

         data.Add("estimate", estimate)

         ' The recalculation uses the project key from the reloaded row and is skipped when errors
         ' exist.
         If Not errorsExist Then
            Dim EstimateProjectKey As Long = u.OverrideBlank(estimate("ProjectKey"), 0)
            CalcCampaignEstimates(EstimateProjectKey)
         End If

         Return setResponse()

      End Function

      ''' <summary>
      ''' Cancels an estimate through sptEstimateCancel with the approval comments. Unlike the
      ''' status changes, this path sends no email.
      ''' </summary>
      Public Function cancel(request As ASObject) As ASObject

         If initRequest(request, True, False) = False Then
            Return response
         End If

         estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
         If checkAccess("tEstimate", estimateKey) = False Then
            Return setResponseAccessDenied()
         End If

         estimate = parms.Item("estimate")
         Dim comments As String = u.OverrideBlank(parms.Item("ApprovalComments"), "")

         ' As in submit, a sent estimate is used as it is and is loaded only when absent.
         If estimate Is Nothing Then
            With d
               .RemoveParameters()
               .AddParameter("@CompanyKey", companyKey)
               .AddParameter("@EstimateKey", estimateKey)
               .AddParameter("@AllDetails", 0)
            End With
            Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            estimate = u.getASObjectFromDataRow(dr)
         End If

         projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
         campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
         leadKey = u.OverrideBlank(estimate("LeadKey"), 0)

         Dim estimateName As String = ""
         Dim projectNumber As String = ""
         estimateName = u.OverrideBlank(estimate("EstimateName"), "")
         If projectKey > 0 Then projectNumber = u.OverrideBlank(estimate("ProjectNumber"), "")
         If campaignKey > 0 Then projectNumber = u.OverrideBlank(estimate("CampaignID"), "")

         With d
            .RemoveParameters()
            .AddParameter("@EstimateKey", estimateKey)
            .AddParameter("@Comments", comments)
            .ExecNonQuery("sptEstimateCancel")
         End With

         ' Zero counts as failure here as well as negative values, and both give error -301.
         If d.ReturnValue <= 0 Then
            ' no rows affected!
            appendError(-301)
         Else
            f.LogEvent(userKey, "Estimate", estimateKey, "Cancelled", projectKey, "Estimate " + estimateName + " was cancelled", projectNumber)

            ' notification approval status update
            estimateUpdatedRTN(estimateKey, False)
            ' Besides the update from estimateUpdatedRTN, cancelling also posts an approval-status
            ' notification with the text "cancelled".
            u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Estimate, estimateKey, "cancelled")
         End If

         With d
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@EstimateKey", estimateKey)
            .AddParameter("@ProjectKey", projectKey)
            .AddParameter("@CampaignKey", campaignKey)
            .AddParameter("@LeadKey", leadKey)
            .AddParameter("@AllDetails", 0)
         End With
         ' The estimate is reloaded so the returned row reflects the stored state after the cancel
         ' attempt, whether or not it succeeded.
         Dim dataset As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
         Dim datarow As DataRow = dataset.Tables(0).Rows(0)
         estimate = u.getASObjectFromDataRow(datarow)

         data.Add("estimate", estimate)

         Return setResponse()

      End Function

#End Region



   End Class

End Namespace
