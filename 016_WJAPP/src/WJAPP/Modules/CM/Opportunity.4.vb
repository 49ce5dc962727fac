' Handles three remote requests on opportunity records, each first calling initRequest and
' returning its response unchanged if that fails. A stage change runs a stored procedure between
' two reads of the lead row, so the event log can name both the old and the new stage. updateEDI
' either updates an existing opportunity or reshapes the request so AddMultiple creates one.
' Custom fields are saved only after validation; otherwise the validation errors are returned.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports WJAPP.Modules.CM
Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function updateOpportunityStage(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim dbs As New GALTEVIO.Framework.DBSession
        dbs.Load("user", userKey)

        ' A missing or blank key becomes 0, and a key of 0 skips both row reads below.
        Dim leadKey As Long = OverrideBlank(parms("LeadKey"), 0L, "")
        Dim leadStageKey As Long = OverrideBlank(parms("LeadStageKey"), 0L, "")

        Dim oldItemRow As Data.DataRow = Nothing
        Dim newItemRow As Data.DataRow = Nothing

        If Not checkAccess("tLead", leadKey) Then Return setResponseAccessDenied()

        ' The row is read before the stored procedure runs, so its LeadStageName still holds the
        ' previous stage for the log message.
        If leadKey > 0 Then
            oldItemRow = lm.GetLeadRow(leadKey)
        End If

        qd.RemoveParameters()
        qd.AddParameter("@LeadKey", leadKey)
        qd.AddParameter("@LeadStageKey", leadStageKey)
        qd.ExecNonQuery("sptLeadUpdateStage")

        If leadKey > 0 Then
            newItemRow = lm.GetLeadRow(leadKey)
        End If

        lm.LogEvent(userKey, "Opportunity", newItemRow.Item("LeadKey"), "Stage Changed", 0, "Opportunity Subject: " & OverrideBlank(newItemRow.Item("Subject")) & " stage was changed to " & OverrideBlank(newItemRow.Item("LeadStageName"), "") & " from " & OverrideBlank(oldItemRow.Item("LeadStageName")), OverrideBlank(newItemRow.Item("CompanyName")), "", 0)

        Return setResponse()
    End Function

    Public Function updateEDI(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If
        Dim oCm As New MELVOTRO.Modules.CM.Address
        Dim rRequest As New RemoteObjectRequest(companyKey, userKey)

        ' A non-blank LeadKey marks an existing opportunity, and the LeadKey from the update
        ' result's data is copied to a top-level "leadKey".
        If OverrideBlank(parms("opportunity")("LeadKey")).Length > 0 Then
            response = updateOpportunity(request)
            response.Add("leadKey", response("data")("LeadKey"))
        Else
            ' The AddOpportunity flag is added, the opportunity is moved under the parameters'
            ' "data", and any CF values are copied to CF_Lead, so AddMultiple, running as the
            ' current user, receives the request in that shape.
            parms("opportunity").Add("AddOpportunity", 1)
            request.Item("parameters").Add("data", parms.Item("opportunity"))
            If Not IsNothing(request("parameters")("data")("CF")) Then
                request("parameters")("data").Add("CF_Lead", request("parameters")("data")("CF"))
            End If
            Dim multiple As New AddMultiple
            multiple.userKey = Me.userKey
            response = multiple.updateMultiple(request)
        End If
        Return response
    End Function

    Public Function updateCustomFields(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If
        Try
            ' CLng throws on a missing or non-numeric key, and the Catch turns that, or any
            ' failure while saving, into error "-1003".
            Dim leadKey As Long = CLng(parms("LeadKey"))
            If Not checkAccess("tLead", leadKey) Then Return setResponseAccessDenied()
            Dim oCFM As New GALTEVIO.Framework.CFManager
            If oCFM.validate(parms("CF")) Then
                oCFM.save(parms("CF"), "Lead", leadKey, userKey)
            Else
                ' Nothing is saved when validation fails; the validator's errors are returned
                ' instead.
                response("errors") = oCFM.errors.ToArray
            End If
        Catch ex As Exception
            appendError("-1003", "row")
        End Try
        Return setResponse()
    End Function

End Class
End Namespace
