' Two media-buy handlers, RadioBuy and TVBuy, extend BuyBase and differ only in the tranType and
' poKind they report; rollupFields and the three overridden methods have identical bodies in both.
' getData takes the base class's purchase order rows for a worksheet and adds original flight
' dates and a StatusColor code. saveBuckets sends each edited line to
' PurchaseOrder.updateLineOnlyFromMediaWorksheet and returns the reloaded order. updateLine puts
' an item in a POUpdateRequest as its header, adds its premium line and passes the request to
' updatePO.
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Purchasing
Imports com.TheSilentGroup.Fluorine

Namespace Media
	Public Class RadioBuy : Inherits BuyBase
		Dim counter As Integer = -1

		Public Sub New(ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet)
			MyBase.New(companyKey, userKey, ws)
		End Sub

		''' <summary>
		''' Pipe-separated column names handed to BuyBase through this override.
		''' </summary>
		Public Overrides ReadOnly Property rollupFields() As String
			Get
				Return "Quantity|GrossAmount|TotalCost|BillableCost|SalesTax1Amount|SalesTax2Amount"
			End Get
        End Property

		''' <summary>
		''' "RA" and poKind 6 are all that set this class apart from TVBuy, which returns "BC" and
		''' 2.
		''' </summary>
		Public Overrides ReadOnly Property tranType() As String
			Get
				Return "RA"
			End Get
		End Property

		Public Overrides ReadOnly Property poKind() As Integer
			Get
				Return 6
			End Get
		End Property

		Public Overrides Function getData(ByVal mediaWorksheetKey As Long) As System.Array
			Dim items As System.Array = getPOData(mediaWorksheetKey, True)
			For Each item As ASObject In items
				' Keeps the flight dates as they were loaded, beside the editable ones.
				item("OrigStartDate") = item("FlightStartDate")
				item("OrigEndDate") = item("FlightEndDate")
				' Cancelled rows get color 0 whatever their status; a blank Cancelled counts as 0.
				If u.OverrideBlank(item("Cancelled"), 0, "") = 0 Then
					' A blank Status counts as 1; statuses other than InProgress and Closed leave
					' StatusColor unset.
					Select Case CType(u.OverrideBlank(item("Status"), 1, ""), Short)
						Case PO.Status.InProgress
							item("StatusColor") = 0
						Case PO.Status.Closed
							' A closed order that was printed or emailed gets 1, e.g. Printed 0
							' and Emailed 1; otherwise a positive Revision gives 2 and anything
							' else gives 0.
							If u.OverrideBlank(item("Printed"), 0, "") + u.OverrideBlank(item("Emailed"), 0, "") > 0 Then	'Green
								item("StatusColor") = 1
							Else
								If u.OverrideBlank(item("Revision"), 0, "") > 0 Then							'Red
									item("StatusColor") = 2
								Else
									item("StatusColor") = 0
								End If
							End If
					End Select
				Else
					item("StatusColor") = 0
				End If
			Next
			Return items
		End Function

		''' <summary>
		''' Each bucket is one purchase order line; the whole order is reloaded once after every
		''' line is sent.
		''' </summary>
		Public Overrides Function saveBuckets(ByVal buckets As System.Array) As POUpdateResponse
			Dim response As New POUpdateResponse
			Dim rr As New RemoteObjectRequest(companyKey, userKey)
            Dim oPO As New PurchaseOrder
            Dim poKey As Long
			Dim poLineKey As Long
			Dim bucketData As ASObject
			For Each bucketData In buckets
                ' The order key comes from the first bucket that has a nonzero one; later buckets
                ' are assumed to share it.
                If poKey = 0 Then
                    poKey = u.OverrideBlank(bucketData("PurchaseOrderKey"), 0, "")
                End If
                poLineKey = u.OverrideBlank(bucketData("PurchaseOrderDetailKey"), 0, "")
				d.RemoveParameters(False)
				' The stored detail row is read by key; after the merge the row object replaces
				' the bucket, and a line with no row is sent as it arrived.
				Dim rsLine As ASObject = d.ExecuteASObject(CommandType.Text, "SELECT * FROM tPurchaseOrderDetail (nolock) WHERE PurchaseOrderDetailKey = " & poLineKey, "")
				If rsLine IsNot Nothing Then
					u.mergeASObjects(bucketData, rsLine)
					bucketData = rsLine
				End If
                ' The line's start and end dates are also copied into UserDate1 and UserDate2
                ' before it is sent.
                bucketData("UserDate1") = bucketData("StartDate")
                bucketData("UserDate2") = bucketData("EndDate")
                ' The same request object is reused, so its parameters are cleared so that only
                ' this line is sent.
                rr.clearParams()
				rr.addParam("line", bucketData)
                Dim r As ASObject = oPO.updateLineOnlyFromMediaWorksheet(rr)
				With response
					' hasErrors stays True once set, but errorMsg holds only the last failing
					' line's message.
					If u.responseErrorsExist(r) Then
						.hasErrors = True
						.errorMsg = u.getResponseErrorMessage(r)
					End If

				End With
			Next
			' With no buckets or no nonzero order key, data is left unset.
			If poKey > 0 Then
				response.data = getPO(poKey, False, True)
			End If
			Return response
		End Function

		Public Overrides Function updateLine(ByVal item As ASObject, ByVal ws As ASObject) As POUpdateResponse
            counter = -1 'This is how we assign the ASObject Line number in the CMR (only for me, not the server)
            Dim request As New POUpdateRequest(ws)
            With request
                .header = item
                ' The item serves as the request header, and its prem and origPrem values go to
                ' addSpecialLine under the name "prem".
                addSpecialLine(request, item("prem"), item("origPrem"), "prem", True)
            End With
            Return updatePO(request)
        End Function

    End Class
	''' <summary>
	''' Behaves exactly like RadioBuy except for tranType "BC" and poKind 2; the shared code is
	''' duplicated, so a change to one class does not reach the other.
	''' </summary>
	Public Class TVBuy : Inherits BuyBase
		'Handles Custom processing for BC-TV

		Dim counter As Integer = -1

		Public Sub New(ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet)
			MyBase.New(companyKey, userKey, ws)
		End Sub

		Public Overrides ReadOnly Property rollupFields() As String
			Get
				Return "Quantity|GrossAmount|TotalCost|BillableCost|SalesTax1Amount|SalesTax2Amount"
			End Get
		End Property

		Public Overrides ReadOnly Property tranType() As String
			Get
				Return "BC"
			End Get
		End Property

		Public Overrides ReadOnly Property poKind() As Integer
			Get
				Return 2
			End Get
		End Property

		''' <summary>
		''' Same date snapshot and StatusColor rules as RadioBuy.getData: cancelled 0, closed and
		''' printed or emailed 1, closed with a revision 2, otherwise 0.
		''' </summary>
		Public Overrides Function getData(ByVal mediaWorksheetKey As Long) As System.Array
			Dim items As System.Array = getPOData(mediaWorksheetKey, True)
			For Each item As ASObject In items
				item("OrigStartDate") = item("FlightStartDate")
				item("OrigEndDate") = item("FlightEndDate")
				If u.OverrideBlank(item("Cancelled"), 0, "") = 0 Then
					Select Case CType(u.OverrideBlank(item("Status"), 1, ""), Short)
						Case PO.Status.InProgress
							item("StatusColor") = 0
						Case PO.Status.Closed
							If u.OverrideBlank(item("Printed"), 0, "") + u.OverrideBlank(item("Emailed"), 0, "") > 0 Then	'Green
								item("StatusColor") = 1
							Else
								If u.OverrideBlank(item("Revision"), 0, "") > 0 Then							'Red
									item("StatusColor") = 2
								Else
									item("StatusColor") = 0
								End If
							End If
					End Select
				Else
					item("StatusColor") = 0
				End If
			Next
			Return items
		End Function

		''' <summary>
		''' Same per-line update as RadioBuy.saveBuckets, with one reload of the whole order at the
		''' end.
		''' </summary>
		Public Overrides Function saveBuckets(ByVal buckets As System.Array) As POUpdateResponse
			Dim response As New POUpdateResponse
			Dim rr As New RemoteObjectRequest(companyKey, userKey)
            Dim oPO As New PurchaseOrder
            Dim poKey As Long
            Dim poLineKey As Long
			Dim bucketData As ASObject
			For Each bucketData In buckets
                If poKey = 0 Then
                    poKey = u.OverrideBlank(bucketData("PurchaseOrderKey"), 0, "")
                End If
                poLineKey = u.OverrideBlank(bucketData("PurchaseOrderDetailKey"), 0, "")
				d.RemoveParameters(False)
				' A line with no stored row is sent as it arrived; otherwise the merged row
				' replaces it.
				Dim rsLine As ASObject = d.ExecuteASObject(CommandType.Text, "SELECT * FROM tPurchaseOrderDetail (nolock) WHERE PurchaseOrderDetailKey = " & poLineKey, "")
				If rsLine IsNot Nothing Then
					u.mergeASObjects(bucketData, rsLine)
					bucketData = rsLine
				End If
                bucketData("UserDate1") = bucketData("StartDate")
                bucketData("UserDate2") = bucketData("EndDate")
                rr.clearParams()
                rr.addParam("line", bucketData)
                Dim r As ASObject = oPO.updateLineOnlyFromMediaWorksheet(rr)
				With response
					' Only the last failing line's message is kept in errorMsg.
					If u.responseErrorsExist(r) Then
						.hasErrors = True
						.errorMsg = u.getResponseErrorMessage(r)
					End If
				End With
			Next
			If poKey > 0 Then
				response.data = getPO(poKey, False, True)
			End If
			Return response
		End Function

		''' <summary>
		''' Same as RadioBuy.updateLine: the item is the header, plus one premium line.
		''' </summary>
		Public Overrides Function updateLine(ByVal item As ASObject, ByVal ws As ASObject) As POUpdateResponse
			counter = -1 'This is how we assign the ASObject Line number in the CMR (only for me, not the server)
			Dim request As New POUpdateRequest(ws)
			With request
				.header = item
				addSpecialLine(request, item("prem"), item("origPrem"), "prem", True)
			End With
			Return updatePO(request)
		End Function

	End Class
End Namespace
