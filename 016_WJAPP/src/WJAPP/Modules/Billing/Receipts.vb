' Serves a remote dashboard request: after request setup and an access check, it runs one stored
' procedure for the current user and returns its first three result tables under fixed names.
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpContext
Imports System.Data
Imports com.ZallaZa.AppPortal
Imports WJFramework
Imports GALTEVIO.Framework
Imports System.Math
Imports MELVOTRO
Imports MELVOTRO.Billing


Namespace WJAPP.Modules.Billing

Partial Public Class Receipts
	Inherits RemoteObjectHandler
	Implements IValidation

	Public checkOverApplyOnEachLine As Boolean = False
    Private receiptKeys As String = ""
    Protected mhtStatus As New Hashtable

    Private mlClientKey As Long
#Region "Remote Methods"
	Protected Overrides ReadOnly Property actionRightID() As String
		Get
			Return ""
		End Get
	End Property


    Public Function loadDashboard(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim ticketKey As Long = 0

        ' Access is checked against "tTask" with a key of zero; on refusal the access-denied
        ' response is returned and the procedure never runs.
        If Not checkAccess("tTask", ticketKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey, 0, 0)

        Dim ds As DataSet = d.ExecuteDataset("sptIssueGetDash")
        ' The procedure must return at least three tables, which are added in result order as
        ' newIssues, readIssues and paidEnhancements.
        addTable(ds.Tables(0), "newIssues", "")
        addTable(ds.Tables(1), "readIssues", "")
        addTable(ds.Tables(2), "paidEnhancements", "")
        Return setResponse()
    End Function

#End Region

End Class


End Namespace
