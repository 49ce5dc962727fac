' Handles client requests that change the labor rates of one estimate: editing or deleting a
' single rate row, saving a batch of rows, scaling rates or hours across the estimate, and
' resetting rows to standard rates. Each handler follows the same order: initRequest, read
' EstimateKey into the class member estimateKey, check access to tEstimate, then call stored
' procedures and return setResponse(). The row handlers pick the table from the estimate's
' EstType: 2, 4 and 5 use service rows, 3 uses user rows, and 7 and 8 use title rows. A UseTitle
' of 1 forces the title path whatever EstType holds. Any other type writes nothing but still
' returns the normal response.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports ASBasic.Parser
Imports System.Data.SqlClient
Imports MELVOTRO
Imports System.Data
Imports System.Xml.Xsl

Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate

        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Applies one edit to the estimate's rate rows. The first element of updatedItems is
        ''' written through the matching Update procedure with its rate and cost. If updatedItems is
        ''' empty, the first element of deletedItems is removed through the matching Delete
        ''' procedure using only its keys.
        ''' </summary>
        Function updateLaborRateData(ByVal request As ASObject) As ASObject

            ' When initRequest fails, the response it left is returned as is, and no access check
            ' or database call takes place.
            If Not initRequest(request, True) Then Return response

            ' Grab basic info.... 
            estimateKey = u.OverrideBlank(parms("EstimateKey"), 0, "")

            ' Check Access
            If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

            ' Get the estimate from the request
            estimate = parms("estimate")
            ' estimate is assigned to a class member, not a local, so it is shared with the other
            ' handlers of this partial class.
            Dim estType As Integer = u.OverrideBlank(estimate("EstType"), 0, "")
            Dim TitleOn As Integer = u.OverrideBlank(estimate("UseTitle"), 0, "")

            ' The title override runs after EstType is read, so an estimate of type 2 with
            ' UseTitle 1 takes the Case 7, 8 branch below.
            If TitleOn = 1 Then estType = 7

            Dim laborRateData As ASObject = parms("laborRateData")
            Dim updateItem As Boolean = True
            Dim item As ASObject = Nothing
            ' Only one item is handled per call, and updates win over deletes. With two updated
            ' items and one deleted item, only the first updated item is written, and both the
            ' second update and the delete are ignored.
            If laborRateData("updatedItems").Length > 0 Then
                item = laborRateData("updatedItems")(0)
            ElseIf laborRateData("deletedItems").Length > 0 Then
                item = laborRateData("deletedItems")(0)
                updateItem = False
            End If

            If updateItem = True Then
                Select Case estType
                    Case 2, 4, 5
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", estimateKey)
                        d.AddParameter("@ServiceKey", u.OverrideBlank(item("ServiceKey"), 0, "Please enter the service."))
                        d.AddParameter("@Rate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateServiceUpdate")
                    ' Case Is = 3 matches exactly the value 3. User rows send the item's Rate as
                    ' @BillingRate and pass 0 for @EstimateUserKey.
                    Case Is = 3
                        d.RemoveParameters()
                        d.AddParameter("@EstimateUserKey", 0)
                        ' This branch and the title branch read EstimateKey from parms again
                        ' instead of using the estimateKey member set above; the service branch
                        ' uses the member.
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, "Please enter the estimate key."))
                        d.AddParameter("@UserKey", u.OverrideBlank(item("UserKey"), 0, "Please enter the user key."))
                        d.AddParameter("@BillingRate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUserUpdate")
                    Case 7, 8
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
                        d.AddParameter("@TitleKey", u.OverrideBlank(item("TitleKey"), 0, ""))
                        d.AddParameter("@Rate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTitleUpdate")
                End Select

            Else
                ' Deletes send only the estimate key and the row's own key (service, user or
                ' title), so Rate and Cost on the item are not read.
                Select Case estType
                    Case 2, 4, 5
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
                        d.AddParameter("@ServiceKey", u.OverrideBlank(item("ServiceKey"), 0, ""))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateServiceDelete")
                    Case Is = 3
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
                        d.AddParameter("@UserKey", u.OverrideBlank(item("UserKey"), 0, ""))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUserDelete")
                    Case 7, 8
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
                        d.AddParameter("@TitleKey", u.OverrideBlank(item("TitleKey"), 0, ""))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTitleDelete")
                End Select
            End If

            ' The same response is returned whether or not a branch matched, so an unsupported
            ' estimate type looks like success to the caller.
            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves every element of the laborRateData array through the same Update procedures that
        ''' updateLaborRateData uses. New rows therefore go through sptEstimateServiceUpdate,
        ''' sptEstimateUserUpdate or sptEstimateTitleUpdate, and there is no separate insert call.
        ''' An empty array makes no database calls.
        ''' </summary>
        Function insertLaborRateData(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' Grab basic info.... 
            estimateKey = u.OverrideBlank(parms("EstimateKey"), 0, "")

            ' Check Access
            If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

            ' Get the estimate from the request
            estimate = parms("estimate")
            Dim estType As Integer = u.OverrideBlank(estimate("EstType"), 0, "")
            Dim TitleOn As Integer = u.OverrideBlank(estimate("UseTitle"), 0, "")

            If TitleOn = 1 Then estType = 7

            ' Here laborRateData is the item array itself, while updateLaborRateData expects an
            ' object holding updatedItems and deletedItems lists.
            Dim laborRateData As Array = parms("laborRateData")
            Dim item As ASObject

            ' estType is fixed before the loop, so every item in one request goes to the same
            ' table and must carry that table's key field.
            For Each item In laborRateData
                Select Case estType
                    Case 2, 4, 5
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", estimateKey)
                        d.AddParameter("@ServiceKey", u.OverrideBlank(item("ServiceKey"), 0, "Please enter the service."))
                        d.AddParameter("@Rate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateServiceUpdate")
                    Case Is = 3
                        d.RemoveParameters()
                        d.AddParameter("@EstimateUserKey", 0)
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, "Please enter the estimate key."))
                        d.AddParameter("@UserKey", u.OverrideBlank(item("UserKey"), 0, "Please enter the user key."))
                        d.AddParameter("@BillingRate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUserUpdate")
                    Case 7, 8
                        d.RemoveParameters()
                        d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
                        d.AddParameter("@TitleKey", u.OverrideBlank(item("TitleKey"), 0, ""))
                        d.AddParameter("@Rate", u.OverrideBlank(item("Rate"), 0, "", 4))
                        d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0, "", 4))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTitleUpdate")
                End Select
            Next

            Return setResponse()

        End Function

        ''' <summary>
        ''' Scales rates across the whole estimate with one call to sptEstimateAdjustRates. There is
        ''' no estType branching, so how service, user and title rows are changed is left to that
        ''' procedure.
        ''' </summary>
        Function adjustRates(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' Grab basic info.... 
            estimateKey = parms("EstimateKey")

            ' Check Access
            If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

            ' AdjustPercent is passed on as read; how the percentage is applied to each rate is
            ' decided inside the stored procedure.
            Dim adjustPercent As Double = u.OverrideBlank(parms("AdjustPercent"), 0, "", 2)

            d.RemoveParameters()
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@AdjustPercent", adjustPercent)
            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateAdjustRates")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Same shape as adjustRates: one call to sptEstimateAdjustHours with the estimate key and
        ''' the AdjustHours value, with no per-type branching.
        ''' </summary>
        Function adjustHours(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' Grab basic info.... 
            estimateKey = parms("EstimateKey")

            ' Check Access
            If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

            Dim hoursAdjustment As Double = u.OverrideBlank(parms("AdjustHours"), 0, "", 2)

            d.RemoveParameters()
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@AdjustHours", hoursAdjustment)
            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateAdjustHours")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Resets the estimate's rows to standard rates in two passes. The first pass loads the
        ''' standard rate and cost for each key from a lookup procedure into two hashtables. The
        ''' second pass reads the rows already on the estimate and rewrites each one whose key has a
        ''' standard rate. Rows are only updated; no row is added or removed.
        ''' </summary>
        Function applyStandardRates(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' Grab basic info.... 
            estimateKey = parms("EstimateKey")

            ' Check Access
            If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

            ' Get the estimate from the request
            estimate = parms("estimate")
            Dim estType As Integer = u.OverrideBlank(estimate("EstType"), 0, "")
            Dim TitleOn As Integer = u.OverrideBlank(estimate("UseTitle"), 0, "")

            If TitleOn = 1 Then estType = 7

            ' rates and costs are keyed by the same strings and filled together, so whenever rates
            ' contains a key, the costs lookup for that key also succeeds.
            Dim rates As New Hashtable
            Dim costs As New Hashtable

            Dim key As String
            Dim rate As Double
            Dim cost As Double

            Select Case estType
                Case 2, 4, 5
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", u.OverrideBlank(estimate("ProjectKey"), 0, "Please enter the project key."))
                    d.AddParameter("@CampaignKey", u.OverrideBlank(estimate("CampaignKey"), 0, ""))
                    d.AddParameter("@LeadKey", u.OverrideBlank(estimate("LeadKey"), 0, ""))
                    Dim dv As DataView = d.ExecuteDataView("sptEstimateGetRates")
                    Dim dr As DataRowView
                    For Each dr In dv
                        key = u.OverrideNull(dr("ServiceKey"), "")
                        rate = u.OverrideNull(dr("Rate"), 0, 4)
                        cost = u.OverrideNull(dr("Cost"), 0, 4)
                        ' The first row for a key wins. If the lookup returns ServiceKey 12 with
                        ' rate 100 and later ServiceKey 12 with rate 90, 100 is kept and the later
                        ' row is skipped.
                        If Not rates.ContainsKey(key) Then
                            rates.Add(key, rate)
                            costs.Add(key, cost)
                        End If
                    Next
                    ' Reads the service rows already saved on this estimate, which are the only
                    ' rows the second pass can change.
                    Dim sql As String = "select * from tEstimateService (nolock) where EstimateKey = " & estimateKey
                    d.RemoveParameters()
                    dv = d.ExecuteDataView(CommandType.Text, sql)
                    For Each dr In dv
                        Dim lid As Long = u.OverrideNull(dr("ServiceKey"), 0)
                        ' The key is turned into a string so it matches the hashtable keys built
                        ' from the first query. ServiceKey 12 becomes "12" and finds the entry
                        ' stored under "12".
                        key = lid.ToString
                        ' Estimate rows whose key did not appear in the standard rate lookup keep
                        ' their current rate and cost.
                        If rates.ContainsKey(key) Then
                            rate = rates(key)
                            cost = costs(key)
                            d.RemoveParameters()
                            d.AddParameter("@EstimateKey", estimateKey)
                            d.AddParameter("@ServiceKey", lid)
                            d.AddParameter("@Rate", rate)
                            d.AddParameter("@Cost", cost)
                            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateServiceUpdate")
                        End If
                    Next
                Case Is = 3
                    d.RemoveParameters()
                    ' For user estimates the standard rates come from the project team list, which
                    ' is called with 0 as the estimate key and the estimate's ProjectKey.
                    d.AddParameter("@EstimateKey", 0)
                    d.AddParameter("@ProjectKey", u.OverrideBlank(estimate("ProjectKey"), 0, "Please enter the project key."))
                    Dim dv As DataView = d.ExecuteDataView("sptProjectTeamList")
                    Dim dr As DataRowView
                    For Each dr In dv
                        key = u.OverrideNull(dr("UserKey"), "")
                        rate = u.OverrideNull(dr("Rate"), 0, 4)
                        cost = u.OverrideNull(dr("Cost"), 0, 4)
                        If Not rates.ContainsKey(key) Then
                            rates.Add(key, rate)
                            costs.Add(key, cost)
                        End If
                    Next
                    ' Existing user rows on the estimate are matched by UserKey against the team
                    ' rates collected above.
                    Dim sql As String = "select * from tEstimateUser (nolock) where EstimateKey = " & estimateKey
                    d.RemoveParameters()
                    dv = d.ExecuteDataView(CommandType.Text, sql)
                    For Each dr In dv
                        Dim lid As Long = u.OverrideNull(dr("UserKey"), 0)
                        key = lid.ToString
                        If rates.ContainsKey(key) Then
                            rate = rates(key)
                            cost = costs(key)
                            d.RemoveParameters()
                            ' As in the other user updates, @EstimateUserKey is sent as 0 and the
                            ' standard rate goes to @BillingRate.
                            d.AddParameter("@EstimateUserKey", 0)
                            d.AddParameter("@EstimateKey", estimateKey)
                            d.AddParameter("@UserKey", lid)
                            d.AddParameter("@BillingRate", rate)
                            d.AddParameter("@Cost", cost)
                            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUserUpdate")
                        End If
                    Next
                ' Title rates are looked up with the estimate key and campaign, while the service
                ' lookup sends LeadKey and no estimate key.
                Case 7, 8
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", u.OverrideBlank(estimate("ProjectKey"), 0, "Please enter the project key."))
                    d.AddParameter("@CampaignKey", u.OverrideBlank(estimate("CampaignKey"), 0, ""))
                    d.AddParameter("@EstimateKey", estimateKey)
                    Dim dv As DataView = d.ExecuteDataView("sptEstimateGetTitleRates")
                    Dim dr As DataRowView
                    For Each dr In dv
                        key = u.OverrideNull(dr("TitleKey"), "")
                        rate = u.OverrideNull(dr("Rate"), 0, 4)
                        cost = u.OverrideNull(dr("Cost"), 0, 4)
                        If Not rates.ContainsKey(key) Then
                            rates.Add(key, rate)
                            costs.Add(key, cost)
                        End If
                    Next

                    ' Existing title rows on the estimate are matched by TitleKey, and only those
                    ' with a looked-up rate are rewritten.
                    Dim sql As String = "select * from tEstimateTitle (nolock) where EstimateKey = " & estimateKey
                    d.RemoveParameters()
                    dv = d.ExecuteDataView(CommandType.Text, sql)
                    For Each dr In dv
                        Dim lid As Long = u.OverrideNull(dr("TitleKey"), 0)
                        key = lid.ToString
                        If rates.ContainsKey(key) Then
                            rate = rates(key)
                            cost = costs(key)
                            d.RemoveParameters()
                            d.AddParameter("@EstimateKey", estimateKey)
                            d.AddParameter("@TitleKey", lid)
                            d.AddParameter("@Rate", rate)
                            d.AddParameter("@Cost", cost)
                            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTitleUpdate")
                        End If
                    Next
            End Select

            ' If estType matches no branch, no rows are read or written and the normal response is
            ' still returned.
            Return setResponse()

        End Function

    End Class
End Namespace
