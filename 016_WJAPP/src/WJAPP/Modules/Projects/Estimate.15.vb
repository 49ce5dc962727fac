' Loads the estimate list for a project and the estimate list for a campaign, returning them to
' the client in the response package. For projects with Avalara enabled, not a template, and
' auto-calculation not disabled, the project loader first recalculates tax on each estimate that
' is neither approved nor already processed. It saves the new tax amount and the raw Avalara JSON
' to the database, then records the estimate key in a company-level session list so the next load
' skips it. A private helper builds approval-status greeting text.
Imports System.Data.SqlClient
Imports System.Linq
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utilities

Namespace WJAPP.Modules.Projects

    Partial Public Class Estimate
        Inherits TransactionEntryBase
        Implements IValidation
#Region " Properties "

#End Region

#Region " Methods "
        ''' <summary>
        ''' When True, loadEstimates skips the Avalara pass and the financials table and returns the
        ''' API list instead.
        ''' </summary>
        Private _forAPI As Boolean
        Public Function loadEstimates(ByVal request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then Return response
            ' The project access check runs before the right checks, so a caller with no access to
            ' the project is denied regardless of estimate rights.
            If checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0L, ""), "", True, False, False, "") = False Then Return setResponseAccessDenied()
            Dim lProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L, "")
            Dim lCanAvalara As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
            If Not hasRight("prjeditestimate", True) And Not hasRight("prjviewestimate", True) Then Return setResponseAccessDenied()

            ' Setup data is packaged only on the first load of the screen; later calls return just
            ' the list data.
            If Not loaded("loaded") Then
                packageSetup(data, "", "prjeditestimate,adminUserSettings", "AvalaraEnabled,ExcludeExternalApprover", "estimateList", "")
                data("userKey") = userKey
            End If
            Dim bExcludeExternalApprover As Boolean = False
            Dim addresses As New ASObject
            Dim bAvalaraDisableAutoCalculate As Boolean = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
            data("project") = f.GetProjectSummary(lProjectKey)
            d.RemoveParameters(False)
            ' This @ProjectKey parameter feeds both sptEstimateGetList and, in the API branch,
            ' spApiEstimateGetList.
            d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
            If Not _forAPI Then
                Dim dt As DataTable = d.ExecuteDataTable("sptEstimateGetList")
                ' Avalara recalculation is attempted only when the preference is enabled, the
                ' project is not a template, and auto-calculate is not disabled.
                If lCanAvalara And data("project")("Template") = 0 And Not bAvalaraDisableAutoCalculate Then
                    For Each row As DataRow In dt.Rows
                        Dim iEstimateKey As Long = u.OverrideBlank(row("EstimateKey"), 0L, "")
                        Dim companySession As GALTEVIO.Framework.AppSession = New AppSession("company", companyKey)
                        ' The processed-keys list is re-read from the company session for every
                        ' row, so keys added by earlier rows in this loop are visible.
                        Dim sEstimateKeysCalculatedByAvalara As String = u.OverrideBlank(companySession.getValue("estimatesCalculatedByAvalara", "", ""))
                        Dim bIsValid As Boolean = False
                        If iEstimateKey > 0 Then
                            ' VB And binds tighter than Or, so the row is skipped when it has an
                            ' external approver with external status 4, has no external approver
                            ' with internal status 4, or is already in the processed list.
                            If u.OverrideBlank(row("ExternalApprover"), 0L, "") > 0 And u.OverrideBlank(row("ExternalStatus"), 0L, "") = 4 Or
                                    u.OverrideBlank(row("ExternalApprover"), 0L, "") = 0 And u.OverrideBlank(row("InternalStatus"), 0L, "") = 4 Or
                                    sEstimateKeysCalculatedByAvalara.Contains("," & iEstimateKey.ToString & ",") Then
                                Continue For
                            End If

                            ' Clearing parameters here drops @ProjectKey, which is why it is
                            ' re-added before the financials query.
                            d.RemoveParameters(False)
                            d.AddParameter("@CompanyKey", companyKey, 0, 0)
                            d.AddParameter("@EstimateKey", iEstimateKey, 0, 0)
                            d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
                            d.AddParameter("@CampaignKey", 0L, 0, 0)
                            d.AddParameter("@LeadKey", 0L, 0, 0)
                            Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")

                            ' Only the first row of the first result table is read, and it becomes
                            ' an ASObject.
                            Dim row1 As DataRow = ds.Tables(0).Rows(0)
                            Dim asoEstimate As New ASObject
                            asoEstimate = u.getASObjectFromDataRow(row1, False)

                            addresses = getAvalaraAddresses(0, CInt(lProjectKey), CInt(u.OverrideBlank(row("AddressKey"), 0L, "")))
                            Dim fromAddress As ASObject = addresses("FromAddress")
                            Dim toAddress As ASObject = addresses("ToAddress")
                            ' bIsValid is set True when an address is missing. The tax call below
                            ' then runs only while it stays False, and a warning is queued for
                            ' each missing address.
                            If fromAddress Is Nothing OrElse fromAddress.Count = 0 Then
                                appendWarning("-703", "", 0L, "")
                                bIsValid = True
                            End If
                            If toAddress Is Nothing OrElse toAddress.Count = 0 Then
                                appendWarning("-703", "", 0L, "")
                                bIsValid = True
                            End If
                            If bIsValid = False Then
                                ' Tables 6 and 7 of the detail dataset are passed as the line data
                                ' the tax calculation uses.
                                Dim resp As AvaTaxResponse = getAvalaraTaxes(iEstimateKey, fromAddress, toAddress, ds.Tables(6), ds.Tables(7))
                                Dim sJson As String = jsonSer.SerializeASObject(resp.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")


                                ' The row, the database and the session list are updated only when
                                ' the Avalara response reports no error. A failed call leaves the
                                ' estimate eligible for retry on the next load.
                                If Not u.OverrideBlank(resp.resp("hasError"), False, "") Then
                                    ' Both sales-tax keys are zeroed and the second tax amount is
                                    ' cleared, so the Avalara total is the only tax shown.
                                    row("SalesTaxKey") = 0
                                    row("SalesTaxAmount") = u.OverrideBlank(resp.resp("totalTax"), 0.0, "", 2)
                                    row("SalesTax2Key") = 0
                                    row("SalesTax2Amount") = 0
                                    row("TaxableTotal") = u.OverrideBlank(resp.resp("totalTax"), 0.0, "", 2)
                                    ' Total grows by TaxableTotal, which was just set to the
                                    ' Avalara tax. For example, 1000 + 82.50 gives 1082.50 in the
                                    ' returned row.
                                    row("Total") += row("TaxableTotal")
                                    d.RemoveParameters(False)
                                    d.AddParameter("@EstimateKey", SqlDbType.Int, 16, iEstimateKey, 0, 0)
                                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(resp.resp("totalTax"), 0.0, "", 2), 0, 0)
                                    d.ExecNonQuery("sptEstimateUpdateTaxAvalara")

                                    d.RemoveParameters(False)
                                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate", 0, 0)
                                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, iEstimateKey, 0, 0)
                                    ' The JSON text is sent with its own length as the parameter
                                    ' size.
                                    d.AddParameter("@TaxData", SqlDbType.Text, Len(u.OverrideBlank(sJson, "")), u.OverrideBlank(sJson, ""), 0, 0)
                                    d.ExecNonQuery("sptAvalaraTaxDataUpdate")

                                    ' The list is kept as comma-wrapped keys. Starting empty, key
                                    ' 12 gives ",12,", and adding 34 gives ",12,34,", so a search
                                    ' for ",34," cannot match keys such as 134.
                                    If sEstimateKeysCalculatedByAvalara = "" Then
                                        sEstimateKeysCalculatedByAvalara = "," & iEstimateKey.ToString & ","
                                    Else
                                        If Not sEstimateKeysCalculatedByAvalara.Contains("," & iEstimateKey.ToString & ",") Then
                                            sEstimateKeysCalculatedByAvalara = sEstimateKeysCalculatedByAvalara & iEstimateKey.ToString & ","
                                        End If
                                    End If
                                    ' Saving to the company session shares the list across users
                                    ' of the company, so later loads skip estimates already
                                    ' calculated.
                                    companySession.setValue("estimatesCalculatedByAvalara", sEstimateKeysCalculatedByAvalara, "")

                                End If
                            End If
                        End If
                    Next
                End If

                ' The list table is added after the loop, so it carries any tax and total changes
                ' made to its rows.
                addTable(dt, "list", "")

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
                addTable(d.ExecuteDataTable("sptProjectGetEstimateActualSummary"), "financials", "")
            Else
                ' This branch uses the @ProjectKey parameter still set from before the If.
                addTable(d.ExecuteDataTable("spApiEstimateGetList"), "list", "")
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' The builder puts spaces on both sides of each phrase. Estimate status 4 for user Ann
        ''' gives "This estimate  has been approved  by Ann", with double spaces. A status outside
        ''' 1–4 and no override gives "This estimate  by Ann".
        ''' </summary>
        Private Function FormatGreeting(ByVal lStatus As Short, ByVal iChangeOrder As Integer, ByVal sUserName As String, Optional ByVal sOverrideGreeting As String = "") As String
            Dim sGreeting As String
            If iChangeOrder = 1 Then
                sGreeting = "This change order "
            Else
                sGreeting = "This estimate "
            End If
            ' A non-empty override replaces the status phrase entirely, and lStatus is then
            ' ignored.
            If sOverrideGreeting.Length = 0 Then
                Select Case lStatus
                    Case 1
                        sGreeting += " has been unapproved "
                    Case 2
                        sGreeting += " has been submitted for approval "
                    Case 3
                        sGreeting += " has been rejected "
                    Case 4
                        sGreeting += " has been approved "
                End Select
            Else
                sGreeting += sOverrideGreeting
            End If
            sGreeting += " by " & sUserName
            Return sGreeting
        End Function
        ''' <summary>
        ''' Mirrors the project loader for campaigns, but only the view-campaign right is required
        ''' and no tax recalculation is done.
        ''' </summary>
        Public Function loadCampaignEstimates(ByVal request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then Return response
            If checkAccess("tCampaign", u.OverrideBlank(parms("CampaignKey"), 0L, ""), "", True, False, False, "") = False Then Return setResponseAccessDenied()
            Dim lCampaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0L, "")
            Dim lCanAvalara As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
            If Not hasRight("prjViewCampaign", True) Then Return setResponseAccessDenied()

            If Not loaded("loaded") Then
                packageSetup(data, "", "prjEditCampaign,prjViewCampaign,adminUserSettings", "AvalaraEnabled", "estimateCampaignList", "")
                data("userKey") = userKey
            End If
            ' The campaign row is converted and added under "campaign" alongside the list returned
            ' by sptEstimateGetCampaignList.
            Dim campaign As ASObject = u.getASObjectFromDataRow(f.GetCampaignRow(lCampaignKey), False)
            data.Add("campaign", campaign)
            d.RemoveParameters(False)
            d.AddParameter("@CampaignKey", lCampaignKey, 0, 0)
            addTable(d.ExecuteDataTable("sptEstimateGetCampaignList"), "list", "")
            Return setResponse()
        End Function

#End Region
    End Class
End Namespace
