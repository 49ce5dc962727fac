' Builds the data for a change-request notice. The approval step key, action, heading and subject
' come from emailData. The change record is loaded to derive a status label and entity names, the
' approval step's instructions are loaded when a step key exists, and the spec-sheet change list
' is loaded for the current user. userKey, companyKey and key must all be nonzero, otherwise
' responseEnd is called before the edit link or any lookup.
Imports Core = MELVOTRO.MELVOTRO
Imports com.TheSilentGroup

Namespace WJAPP.EmailDesigns
    Public Class change_request
        Inherits WJAPP.EmailBase

        Protected approvalStepKey As Long
        Protected action As Long
        Protected status As Long
        Protected statusName As String
        Protected entity As String
        Protected entityFullName As String
        Protected rstep As DataTable
        Protected editLink As String
        Protected dvSpecs As DataView
        Protected approvalStepRow As Fluorine.ASObject
        Protected instructions As String = ""
        Protected changeRequestSubject As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If

            ' These are read from emailData with 0 passed as the second argument, so a step key of
            ' 0 later skips the approval step lookup.
            approvalStepKey = u.OverrideBlank(emailData("approvalStepKey"), 0, "")
            action = u.OverrideBlank(emailData("action"), 0, "")
            emailHeading = u.OverrideBlank(emailData("message"))
            changeRequestSubject = u.OverrideBlank(emailData("changeRequestSubject"))

            If userKey = 0 Or companyKey = 0 Or key = 0 Then
                responseEnd()
            End If

            editLink = appLink("projects.change.edit", key, "", -1, 0, "", "")

            d.RemoveParameters(False)
            d.AddParameter("@ChangeKey", SqlDbType.Int, 16, key, 0, 0)
            row = d.ExecuteASObject("sptChangeGet")
            If Not row Is Nothing Then
                status = u.OverrideNull(row("Status"), 0)
                entityFullName = u.OverrideNull(row("EntityFullName"), "")
                ' The entity falls back to "Project" when the row gives no value.
                entity = u.OverrideNull(row("Entity"), "Project")
                ' Maps status codes 1 to 5 to labels; for example, 3 gives "Rejected". Any other
                ' code leaves statusName as Nothing.
                Select Case status
                    Case 1
                        statusName = "Not Sent for Approval"
                    Case 2
                        statusName = "Sent for Approval"
                    Case 3
                        statusName = "Rejected"
                    Case 4
                        statusName = "Approved"
                    Case 5
                        statusName = "Cancelled"
                End Select
            End If

            ' instructions ends up as an empty string, not Nothing, both when there is no step key
            ' (its initializer) and when the step lookup returns nothing.
            If approvalStepKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
                approvalStepRow = d.ExecuteASObject("sptApprovalStepGet")
                If approvalStepRow IsNot Nothing Then
                    instructions = u.OverrideNull(approvalStepRow("Instructions"), "")
                Else
                    instructions = ""
                End If
            End If

            ' The spec list is keyed by both the change key and the current user key.
            d.RemoveParameters(False)
            d.AddParameter("@ChangeKey", key, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            dvSpecs = d.ExecuteDataView("sptSpecSheetGetChangeList")
        End Sub

    End Class
End Namespace
