' Answers two remote calls from a Fluorine (ActionScript remoting) client that shows pop-up
' notifications. getNotificationSettings loads the current user's notification settings into the
' response. getGrowlData reads an entity type number and key from the request's "data" object and
' checks the caller's access to that entity's table. It then reads the entity's row and returns
' one or two short label strings in "messageLabels", plus "status" or "approvalStage" for some
' types. Both methods must pass initRequest before they touch parms, data or userKey.
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Common
Public Class NotificationGrowl
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	Public Function getNotificationSettings(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' When initRequest fails, the method returns response as it stands, without calling
		' setResponse.
		If initRequest(request, True, False) Then
			Framework.Desktop.loadNotificationSettings(New GALTEVIO.Framework.Rights(userKey, True), data)
			Return setResponse()
		End If
		Return response
	End Function

	Public Function getGrowlData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If initRequest(request, True, False) Then
			Dim rData = DirectCast(parms("data"), com.TheSilentGroup.Fluorine.ASObject)
			' entityNum picks the notification type. A blank value becomes 0, and 0 matches a case
			' only if some NotificationType member equals 0.
			Dim notificationType As Utilities.NotificationType = u.OverrideBlank(rData("entityNum"), 0L, "")
			Dim entityKey = u.OverrideBlank(rData("entityKey"), 0L, "")
			Dim messageLabels As New ArrayList
			' VB cases never fall through, so the cases without Exit Select behave the same as
			' those with it.
			Select Case notificationType
				Case Utilities.NotificationType.Estimate
					If checkAccess("tEstimate", entityKey, "", True, False, False, "") Then
						Dim dr As DataRow = f.GetEstimateRow(entityKey)
						If dr IsNot Nothing Then
							messageLabels.Add("(" & u.OverrideNull(dr("EstimateNumber")) & ") " & u.OverrideNull(dr("EstimateName")))
						End If
					Else
						' On denied access every branch except the calendar one returns at once,
						' so the response carries no messageLabels at all, not even an empty
						' array.
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.User
					' User notifications look up loggedUserKey from the request rather than
					' entityKey.
					Dim loggedUserKey = u.OverrideBlank(rData("loggedUserKey"), 0L, "")
					If checkAccess("tUser", loggedUserKey, "", True, False, False, "") Then
						Dim userName = f.GetUserName(loggedUserKey)
						If userName.Length > 0 Then
							messageLabels.Add(userName)
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.Task
					If checkAccess("tTask", entityKey, "", True, False, False, "") Then
						' Task notifications give two labels, for example "T12 - Design" and then
						' the project on its own line.
						Dim dr = f.GetTaskRow(entityKey)
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideNull(dr("TaskID")) & " - " & u.OverrideNull(dr("TaskName")))
							messageLabels.Add(u.OverrideNull(dr("Project")))
						End If
					Else
						Return setResponse()
					End If
				Case Utilities.NotificationType.Expense
					If checkAccess("tExpenseEnvelope", entityKey, "", True, False, False, "") Then
						' The shared command object keeps parameters from earlier calls, so they
						' are cleared before this procedure's key is added.
						d.RemoveParameters(False)
						d.AddParameter("@ExpenseEnvelopeKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow("sptExpenseEnvelopeGet")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideNull(dr("EnvelopeNumber")))
							messageLabels.Add(u.OverrideNull(dr("UserName")))
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.PurchaseOrder, Utilities.NotificationType.PurchaseOrderSent, Utilities.NotificationType.PurchaseOrderReceived
					If checkAccess("tPurchaseOrder", entityKey, "", True, False, False, "") Then
						d.RemoveParameters(False)
						d.AddParameter("@PurchaseOrderKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideNull(dr("PurchaseOrderNumber")))
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.BankDeposit, Utilities.NotificationType.BankWithdrawal
					If checkAccess("tVoucher", entityKey, "", True, False, False, "") Then
						d.RemoveParameters(False)
						d.AddParameter("@VoucherKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow("sptVoucherGet")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideBlank(dr("InvoiceNumber")))
						End If
					Else
						Return setResponse()
					End If
				Case Utilities.NotificationType.Invoice
					If checkAccess("tInvoice", entityKey, "", True, False, False, "") Then
						Dim dr As DataRow = f.GetInvoiceRow(entityKey)
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideBlank(dr("InvoiceNumber")))
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				' Reminders and meeting requests go through the calendar object's own access check
				' at edit level 1. When that check fails there is no early return, so the reply
				' still carries an empty messageLabels.
				Case Utilities.NotificationType.CGReminder, Utilities.NotificationType.MeetingRequest
					Dim calendar As New WJAPP.Framework.CommonObjects.Calendar(userKey, companyKey, "NotificationGrowl")
					Dim meeting As com.TheSilentGroup.Fluorine.ASObject = calendar.getMeeting(entityKey, False, Date.MinValue, 0L)
					If calendar.checkAccess(meeting, 1, "editLevel") Then
						messageLabels.Add(u.OverrideBlank(meeting("Subject")))
						' Meeting status is sent alongside the subject so the client can show the
						' reply state.
						data("status") = u.OverrideBlank(meeting("Status"), 0L, "")
					End If
				Case Utilities.NotificationType.Form
					If checkAccess("tForm", entityKey, "", True, False, False, "") Then
						d.RemoveParameters(False)
						d.AddParameter("@FormKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow("sptFormGet")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideNull(dr("Subject")))
						End If
					Else
						Return setResponse()
					End If
				Case Utilities.NotificationType.Request
					If checkAccess("tRequest", entityKey, "", True, False, False, "") Then
						Dim dr As DataRow = f.GetProjectRequestRow(entityKey)
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideBlank(dr("RequestID")))
							messageLabels.Add(u.OverrideBlank(dr("Subject")))
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.Forecast
					If checkAccess("tForecast", entityKey, "", True, False, False, "") Then
						d.RemoveParameters(False)
						' The forecast is read by a parameterized query limited to the caller's
						' company, so a key from another company returns no row and no label.
						d.AddParameter("@CompanyKey", companyKey, 0, 0)
						d.AddParameter("@ForecastKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ForecastName FROM tForecast (NOLOCK) WHERE CompanyKey=@CompanyKey AND ForecastKey=@ForecastKey")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideBlank(dr("ForecastName")))
						End If
					Else
						Return setResponse()
					End If
				Case Utilities.NotificationType.Billing
					If checkAccess("tBilling", entityKey, "", True, False, False, "") Then
						d.RemoveParameters(False)
						d.AddParameter("@BillingKey", entityKey, 0, 0)
						Dim dr As DataRow = d.ExecuteDataRow("sptBillingGet")
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideBlank(dr("BillingID")))
							messageLabels.Add(u.OverrideBlank(dr("ProjectNumber")) & "-" & u.OverrideBlank(dr("ProjectName")))
							' A stage sent by the client wins. Otherwise the billing row's Status
							' decides: Status 2 gives "approval", and any other value, such as 1,
							' gives "review".
							Dim approvalStage As String = u.OverrideBlank(rData("approvalStage"))
							If approvalStage.Length = 0 Then
								approvalStage = If(u.OverrideBlank(dr("Status"), 0L, "") = 2, "approval", "review")
							End If
							data("approvalStage") = approvalStage
						End If
					Else
						Return setResponse()
					End If
					Exit Select
				Case Utilities.NotificationType.Activity
					If checkAccess("tActivity", entityKey, "", True, False, False, "") Then
						Dim dr As DataRow = f.GetActivityRow(entityKey)
						If dr IsNot Nothing Then
							messageLabels.Add(u.OverrideNull(dr("Subject")))
							' The second label is added only when the activity has a project
							' number, so an activity without a project yields just its subject.
							If u.OverrideNull(dr("ProjectNumber")).Length > 0 Then
								messageLabels.Add(u.OverrideNull(dr("ProjectNumber")) & "-" & u.OverrideNull(dr("ProjectName")))
							End If
						End If
					Else
						Return setResponse()
					End If
			End Select
			' When the type matched no case, or the row was missing, the client still receives an
			' empty array.
			data("messageLabels") = messageLabels.ToArray
			Return setResponse()
		End If
		Return response
	End Function
End Class
End Namespace
