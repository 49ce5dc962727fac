' Lets a client review and answer an estimate. initReview checks access, loads the estimate and
' its linked spec sheets, and admits only the approver for the current stage. processResponse
' forwards the answer to Projects.Estimate. Both run through the overridden initRequest, which
' always asks the base handler to validate client login.
Imports WJ = GALTEVIO.Framework
Imports WJAPP
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Client
    Public Class Estimate
        Inherits WJ.RemoteObjectHandler
        Public Overloads Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
            Return MyBase.initRequest(request, validateTicket, True)
        End Function

        Public Function initReview(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response

            Dim EstimateKey As Long = OverrideBlank(parms("EstimateKey"), 0, "CleanNumber")

            ' Access is checked before the estimate is read, so a denied user triggers no estimate
            ' query. A blank key becomes 0.
            If Not checkAccess("tEstimate", EstimateKey, , True) Then Return setResponseAccessDenied()
            Dim packageName As String = "EnableInvoiceEstimateLayouts"
            packageSetup(data, , , packageName)

            'Load the Estimate
            db.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Dim estimateData As ASObject = db.ExecuteASObject("sptEstimateGet")

            ' Below status 4 the caller must be the internal approver, and otherwise the external
            ' approver. For example, status 3 with InternalApprover 5 and userKey 9 is refused
            ' with the "-1" code, while status 4 compares against ExternalApprover instead.
            If estimateData("InternalStatus") < 4 Then
                If estimateData("InternalApprover") <> userKey Then Return setResponseAccessDenied("-1")
            Else
                If estimateData("ExternalApprover") <> userKey Then Return setResponseAccessDenied()
            End If

            db.RemoveParameters()
            db.AddParameter("@EntityKey", EstimateKey, 0, 0)
            db.AddParameter("@Entity", "tEstimate", 0, 0)
            addTable(db.ExecuteDataTable("sptSpecSheetLinkGetList"), "specs")

            data("estimate") = estimateData

            setResponse()
            Return response

        End Function

        Public Function processResponse(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim process As New Projects.Estimate
            Dim req As New WJ.RemoteObjectRequest(companyKey, userKey)
            req.addParam("EstimateKey", parms("EstimateKey"))
            req.addParam("ApprovalComments", OverrideBlank(parms("ApprovalComments")))
            req.addParam("UserKey", userKey)
            req.addParam("Entity", parms("Entity"))
            req.addParam("EntityKey", parms("EntityKey"))
            req.addParam("ApprovedQty", parms("ApprovedQty"))

            ' The action is matched case-insensitively, so "Approve" works. A blank or unknown
            ' action calls nothing yet still returns a normal response.
            Select Case OverrideBlank(parms("action"), "").ToLower
                Case "approve"
                    process.approve(req)
                Case "reject"
                    process.reject(req)
                Case "unapprove"
                    process.unapprove(req)
            End Select

            setResponse()
            Return response

        End Function
    End Class
End Namespace
