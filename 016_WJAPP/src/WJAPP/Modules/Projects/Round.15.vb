' Implements review-round rejection, reordering of users within an approval step, and choice of a
' sender address for round e-mails. Each method clears the parameters of the shared data helper d
' before each call, reads its inputs from parms, and uses u to write keys and numbers into SQL
' text. Rejection sets the round to status 3 and then resequences the rounds of that round's
' deliverable.
Imports System.Data
Imports GALTEVIO.Framework
Imports MELVOTRO.MELVOTROBiz
Imports MELVOTRO.Utility
Imports WJFramework_WJCS
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports nsoftware.InEBank


Namespace WJAPP.Modules.Projects
    Partial Public Class Round
        Inherits GALTEVIO.Framework.TransactionEntryBase

        Private Sub rejectExec()
            'update reviewround status to reject

            d.RemoveParameters(False)
            ' RejectedDate is written as yyyyMMdd with the invariant culture, so the text does not
            ' depend on the server's culture settings.
            d.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 3, RejectedDate = '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & _
                                             " Where ReviewRoundKey = " & u.SQLKey(parms("ReviewRoundKey")), True)
            d.RemoveParameters(False)
            ' The deliverable key is read after the update so the stored procedure can renumber
            ' that deliverable's rounds; if no row comes back, no resequencing happens.
            Dim record As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ReviewDeliverableKey FROM tReviewRound (NOLOCK) WHERE ReviewRoundKey = " & u.SQLKey(parms("ReviewRoundKey")))
            If d.Populated Then
                d.RemoveParameters(False)
                d.AddParameter("@ReviewDeliverableKey", record("ReviewDeliverableKey"), 0, 0)
                d.ExecNonQuery("sptReviewRoundUpdateSequence")
            End If


        End Sub

        Public Function updateApprovalStepUserOrder(ByVal request As ASObject) As ASObject
            Dim tempSQL As String
            Dim updatedApprovers As Array
            Dim approvalStep As Long
            If initRequest(request, True, False) = False Then Return response
            updatedApprovers = parms("udatedApprovers")
            approvalStep = u.OverrideBlank(parms("approvalStepKey"), 0L, "")
            tempSQL = ""
            ' A blank or missing approvalStepKey becomes 0, and the request then returns without
            ' changing anything.
            If approvalStep = 0 Then Return response
            For Each approver As ASObject In updatedApprovers
                tempSQL = "update tApprovalStepUser set DisplayOrder = " + u.SQLNumber(approver("DisplayOrder")) + "Where ApprovalStepKey = " +
                approvalStep.ToString + " And AssignedUserKey = " + u.SQLKey(approver("AssignedUserKey"))
                d.ExecNonQuery(CommandType.Text, tempSQL, True)
            Next

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepKey", approvalStep, 0, 0)
            ' This runs once, after every approver row has been updated, so the step's status
            ' names are built from the final order.
            d.ExecNonQuery("sptApprovalStepUpdateStatusNames")

            Return setResponse()
        End Function

        Private Function getFromAddress(ByVal roundKeys As String, ByVal userEmail As String, ByVal systemEmail As String) As String
            Dim dv As DataView
            Dim fromAddress As String
            fromAddress = systemEmail
            d.RemoveParameters(False)
            d.AddParameter("@keys", roundKeys.Replace("|", ","), 0, 0)
            dv = d.ExecuteDataView("sptReviewDeliverableGetOwner")
            If d.Populated Then
                ' With two or more owners, the sending user's address is used; with exactly one
                ' owner, that owner's e-mail is used, or the system address if it is blank; with
                ' no rows, the system address is kept.
                If dv.Table.Rows.Count > 1 Then
                    fromAddress = userEmail
                ElseIf dv.Table.Rows.Count = 1 Then
                    fromAddress = u.OverrideBlank(dv.Table.Rows(0)("OwnerEmail"), systemEmail)
                    'E0243: else system address
                End If
            End If
            Return fromAddress
        End Function

    End Class


End Namespace
