' Handles vendor invoice requests that arrive as ActionScript objects: it computes markup
' percentages on order lines, copies a voucher into a new one, and deletes whole vouchers or
' single detail lines together with their attachments. The public entry points first call
' initRequest and return the existing response if it fails. They then work through the shared dba
' data accessor, whose parameters are cleared before each call, and finish with setResponse.
' Negative stored-procedure return codes are turned into user-facing messages through appendError
' rather than thrown.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.String

Namespace Purchasing

	Partial Public Class Voucher
		Inherits TransactionEntryBase
		Implements GALTEVIO.Framework.IValidation

		''' <summary>
		''' Sets Markup on each inserted and updated line to the percentage by which billable cost
		''' exceeds total cost. For example, TotalCost 200 and BillableCost 250 give
		''' (250-200)*100/200 = 25. Both collections are iterated, so both keys are expected to be
		''' present in orders.
		''' </summary>
		Private Sub calcMarkup(ByVal orders As ASObject)
			Dim pOKind As Integer
			Dim totalCost As Double
			Dim billableCost As Double
			Dim markup As Double
			For Each item As Object In CType(orders("insertedItems"), IEnumerable)
				pOKind = CInt(OverrideBlank(item("POKind")))
				totalCost = CDbl(OverrideBlank(item("TotalCost")))
				billableCost = CDbl(OverrideBlank(item("BillableCost")))
				markup = 0
				' A zero total cost leaves markup at 0 instead of dividing by zero. A billable
				' cost below total cost yields a negative markup.
				If totalCost = 0 Then
				Else
					markup = billableCost - totalCost
					markup = markup * 100 / totalCost
				End If
				item("Markup") = markup
			Next
			' Updated lines get exactly the same calculation as inserted lines.
			For Each item As Object In CType(orders("updatedItems"), IEnumerable)
				pOKind = CInt(OverrideBlank(item("POKind")))
				totalCost = CDbl(OverrideBlank(item("TotalCost")))
				billableCost = CDbl(OverrideBlank(item("BillableCost")))
				markup = 0
				If totalCost = 0 Then
				Else
					markup = billableCost - totalCost
					markup = markup * 100 / totalCost
				End If
				item("Markup") = markup
			Next
		End Sub

		''' <summary>
		''' Copies the voucher given by parms("voucher")("VoucherKey") under the requested new
		''' invoice number. On success, the new key is read from the identity output parameter and
		''' returned in data("NewVoucherKey").
		''' </summary>
		Public Function copyVoucher(ByVal request As ASObject) As ASObject

			If Not Me.initRequest(request, True, False) Then Return Me.response
			Dim copyVoucherKey As Long = OverrideBlank(Me.parms("voucher")("VoucherKey"), 0L, "")
			dba.RemoveParameters(False)
			dba.AddParameter("@CopyVoucherKey", SqlDbType.Int, 16, copyVoucherKey, 0, 0)
			d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, u.DBValue(OverrideBlank(Me.parms("voucher")("NewInvoiceNumber"))), 0, 0)
			dba.AddParameter("@CreatedByKey", Me.userKey, 0, 0)
			dba.AddIdentity("@oIdentity")
			dba.ExecNonQuery("sptVoucherCopy")
			' Return codes are examined only when the accessor reported no error, and a
			' non-negative code means the copy succeeded. Known negative codes map to specific
			' messages, and any other negative code is reported with its number.
			If dba.ErrorCount = 0 Then
				If dba.ReturnValue < 0 Then
					Select Case dba.ReturnValue
						Case -29
							Me.appendError("Can not copy a vendor invoice because at least one of the lines are a labor line", "row", "", "")
						Case -28
							Me.appendError("Can not copy a vendor invoice created from a expense report", "row", "", "")
						Case -25
							Me.appendError("Can not copy a vendor invoice because at least one of the lines are linked to a purchase order, insertion order or broadcast order", "row", "", "")
						Case -17
							Me.appendError("The project on a vendor invoice detail line does not allow expenses to be added", "row", "", "")
						Case -21
							Me.appendError("User does not have the rights to add expenses to a completed task", "row", "", "")
						Case -9
							Me.appendError("This vendor invoice number has already been used", "row", "", "")
						Case -18
							Me.appendError("There was a problem adding one of the vendor invoice detail lines", "row", "", "")
						Case -10
							Me.appendError("The Project Status on the project does not allow expenses to be added", "row", "", "")
						Case Else
							Me.appendError("There was a problem copying the vendor invoice (" & dba.ReturnValue & ")", "row", "", "")
					End Select
				Else
					Me.data("NewVoucherKey") = dba.GetIdentity("@oIdentity")
				End If
			End If

			Return Me.setResponse()

		End Function

		''' <summary>
		''' A single VoucherKey greater than zero takes precedence. Otherwise VoucherKeys is read as
		''' a comma-separated list such as "12,15", and each entry is deleted in turn. A failure on
		''' one voucher only adds an error and does not stop the rest of the list.
		''' </summary>
		Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

			If Not Me.initRequest(request, True, False) Then Return Me.response

			Dim voucherKey As Long = OverrideBlank(Me.parms("VoucherKey"), 0L, "")
			Dim voucherKeys As String = OverrideBlank(Me.parms("VoucherKeys"), "")

			If voucherKey > 0 Then
				Me.deleteVoucher(voucherKey)
			ElseIf Not voucherKeys = "" Then
				Dim keyarray() As String = voucherKeys.Split(","c)
				' Each string entry is implicitly converted to Long when assigned to voucherKey,
				' so a non-numeric entry raises a conversion error.
				For Each voucherKey In keyarray
					Me.deleteVoucher(voucherKey)
				Next
			End If

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Reads the voucher first so that its number, total and vendor are still available for the
		''' event log after the row is deleted. If no row is found, nothing is deleted.
		''' </summary>
		Private Function deleteVoucher(ByVal voucherKey As Long) As Boolean

			Dim result As Boolean

			Dim functions As New GALTEVIO.Framework.Functions()
			Dim dbSession As New GALTEVIO.Framework.DBSession
			Dim dr As DataRow
			Dim voucherNumber As String = ""
			Dim vendorID As String = ""
			Dim voucherTotal As Double = 0
			Dim objectName As String = ""

			dba.RemoveParameters(False)
			dba.AddParameter("@VoucherKey", voucherKey, 0, 0)
			dr = dba.ExecuteDataRow("sptVoucherGet")

			If dr Is Nothing Then
				result = False
			Else
				voucherNumber = OverrideNull(dr("InvoiceNumber"))
				voucherTotal = OverrideNull(dr("VoucherTotal"), 0, 2)
				vendorID = OverrideNull(dr("VendorID"))

				dba.RemoveParameters(False)
				dba.AddParameter("@VoucherKey", voucherKey, 0, 0)
				dba.ExecNonQuery("sptVoucherDelete")
				' Attachments are removed and the deletion is logged only when the delete
				' procedure returned a non-negative value. Codes -1 to -3 add a message, and other
				' negative codes add none.
				If dba.ReturnValue < 0 Then
					Select Case dba.ReturnValue
						Case -1
							Me.appendError("This Vendor Invoice can not be deleted because it has been posted", "row", "", "")
						Case -2
							Me.appendError("This vendor invoice can not be deleted because it has been payments applied against it.", "row", "", "")
						Case -3
							Me.appendError("This vendor invoice can not be deleted because it has detail lines that could not be deleted", "row", "", "")
					End Select
				Else
					Me.deleteAttachments(voucherKey)
					objectName = "Vendor Invoice " & voucherNumber & " was deleted"
					objectName = objectName & " (Total: " & CStr(voucherTotal) & ")"
					' The current user's session is loaded and passed to LogEvent along with the
					' voucher's number, vendor and total.
					dbSession.Load("user", Me.userKey, False)
					functions.LogEvent(dbSession, "Vendor Invoice", voucherKey, "Deleted", 0L, objectName, voucherNumber, vendorID, 0L)
				End If
			End If

			Return result

		End Function

		''' <summary>
		''' Looks up the voucher's attachments and deletes each one for the current company and
		''' user. Nothing happens when the lookup returns no rows, and a null AttachmentKey becomes
		''' 0.
		''' </summary>
		Private Sub deleteAttachments(ByVal voucherKey As Long)

			Dim attachmentDV As DataView
			Dim attachmentKey As Long

			Dim functions As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions()
			dba.RemoveParameters(False)
			dba.AddParameter("@VoucherKey", voucherKey, 0, 0)
			attachmentDV = dba.ExecuteDataView("sptVoucherGetAttachments")

			If dba.Populated Then
				For Each dataRowView As Object In attachmentDV
					attachmentKey = OverrideNull(dataRowView("AttachmentKey"), 0L)
					functions.DeleteAttachment(attachmentKey, Me.companyKey, Me.userKey)
				Next dataRowView
			End If

		End Sub

		''' <summary>
		''' Deletes one detail line, then deletes the attachments linked to it as 'tVoucherDetail'
		''' entities. Any exception is caught and reported through appendError, so the caller
		''' carries on.
		''' </summary>
		Private Sub deleteLine(ByVal item As ASObject)

			If item Is Nothing Then Exit Sub

			Dim voucherDetailKey As Long = OverrideBlank(item("VoucherDetailKey"), 0L, "")
			Try
				dba.RemoveParameters(False)
				dba.AddParameter("@VoucherDetailKey", voucherDetailKey, 0, 0)
				dba.ExecNonQuery("sptVoucherDetailDelete")
				' Exits before touching attachments when the line could not be deleted, so
				' attachments stay with a line that still exists.
				If dba.ReturnValue < 0 Then
					Dim retValue As Long = dba.ReturnValue
					Me.appendError("This detail line could not be deleted", "row", "", "")
					Exit Sub
				End If
				Dim attachmentSQL As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'tVoucherDetail' AND EntityKey = " & voucherDetailKey
				Dim attachmentDV As DataView
				' Parameters are cleared because the query is plain text and takes none.
				dba.RemoveParameters(False)

				attachmentDV = dba.ExecuteDataView(CommandType.Text, attachmentSQL)
				If dba.Populated Then
					Dim functions As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions()
					Dim attachmentKey As Long
					For Each dataRowView As Object In attachmentDV
						attachmentKey = OverrideNull(dataRowView("AttachmentKey"), 0L)
						functions.DeleteAttachment(attachmentKey, Me.companyKey, Me.userKey)
					Next dataRowView
				End If
			Catch ex As Exception
				Me.appendError("Error deleting detail line " & ex.Message, "row", "", "")
			End Try

		End Sub

	End Class

End Namespace
