' Builds the check run proof report. The selected payment keys are reduced to numeric values, and
' payment detail rows for the current company are read in payment date, vendor, payment and
' invoice date order. Each row gets a combined Address value before the view becomes the report's
' data source. The report runs only when no error was recorded; an empty result records "No Data
' Found" instead.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup

Namespace Reports.StandardReports
	
	Public Class PurchasingCheckRunProof
		Inherits GALTEVIO.Reports.Framework.StandardReportBase
		''' <summary>
		''' Every query in run goes through this field.
		''' </summary>
		Private cdo As GALTEVIO.Framework.DAL = d
	
		Public Overrides Function run(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			Dim bCalledFromASPX As Boolean = OverrideBlank(request("aspxCaller"), False, "")
				
			If Not initReport(request, bCalledFromASPX, False) Then Return response

				 Me.reportName = "PurchasingCheckRunProof"
				 Me.rpt = New rptCheckRunProof
				 
				 Dim lsSQL As String	
				 Dim liPAIN As Byte
				 Dim dvRows As DataView
				 Dim lrRow As DataRowView
				 Dim lsAddress, psSelectedKeys As String
				 
				 ' Keys arrive as one comma-separated string; SanitizeKeyList keeps only the parts
				 ' that parse as Long, so only digits and commas reach the IN list.
				 psSelectedKeys = OverrideBlank(parms("SelectedKeys"), "")
				 psSelectedKeys = SanitizeKeyList(psSelectedKeys)
				 ' PAIN defaults to 0 and is echoed into every row as a constant column; as a Byte
				 ' it holds 0 to 255.
				 liPAIN = OverrideBlank(parms("PAIN"), 0, "")
				 lsSQL = "       SELECT  v.*, " & liPAIN.ToString & " AS PAIN "
				 lsSQL = lsSQL + " " & vbTab & "FROM vPaymentDetail v (nolock) "
				 lsSQL = lsSQL + " WHERE v.CompanyKey = " & Me.companyKey
				 lsSQL = lsSQL + " AND v.PaymentKey IN (" & psSelectedKeys & ") "
				 lsSQL = lsSQL + " ORDER BY v.PaymentDate, v.VendorID, v.PaymentKey, v.InvoiceDate"
				 	
				 dvRows = cdo.ExecuteDataView(CommandType.Text, lsSQL)
				 
				 If cdo.Populated Then      
						 For Each lrRow In dvRows
								' Non-empty address lines are joined with CRLF, and the fifth gets
								' no trailing break: Address1 "1 Main St", Address2 blank and
								' Address3 "Town" give "1 Main St" CRLF "Town" CRLF.
								lsAddress = ""
								If OverrideNull(lrRow("PayToAddress1")).Length > 0 Then
										lsAddress = lsAddress + OverrideNull(lrRow("PayToAddress1")) + vbCrLf
								End If
								If OverrideNull(lrRow("PayToAddress2")).Length > 0 Then
										lsAddress = lsAddress + OverrideNull(lrRow("PayToAddress2")) + vbCrLf
								End If
								If OverrideNull(lrRow("PayToAddress3")).Length > 0 Then
										lsAddress = lsAddress + OverrideNull(lrRow("PayToAddress3")) + vbCrLf
								End If
								If OverrideNull(lrRow("PayToAddress4")).Length > 0 Then
										lsAddress = lsAddress + OverrideNull(lrRow("PayToAddress4")) + vbCrLf
								End If
								If OverrideNull(lrRow("PayToAddress5")).Length > 0 Then
										lsAddress = lsAddress + OverrideNull(lrRow("PayToAddress5")) 
								End If
								' Writes the joined text into the row's Address column inside an
								' edit, so the change lands in the view the report binds to.
								lrRow.BeginEdit()
								lrRow("Address") = lsAddress
								lrRow.EndEdit()
						Next
						
						 rpt.conditions = conditions
						 rpt.DataSource = dvRows                
				 Else
						appendError("No Data Found", "row", "", "")
				 End If
				 
	
				 If Not errorsExist Then
						runReport()
				 End If
				 
				 Me.setEndTime()
				 Return response
			
		End Function

		''' <summary>
		''' Splits on commas, trims each part and keeps those that parse as Long, rewritten in
		''' invariant culture; " 12, x,007" becomes "12,7", and Nothing or no valid parts give "".
		''' </summary>
		Private Shared Function SanitizeKeyList(ByVal keys As String) As String
			If keys Is Nothing Then Return ""
			Dim keyList As New List(Of String)
			Dim key As Long
			For Each item As String In keys.Split(","c)
				If Long.TryParse(item.Trim(), key) Then
					keyList.Add(key.ToString(Globalization.CultureInfo.InvariantCulture))
				End If
			Next
			Return String.Join(",", keyList)
		End Function
		
	End Class
		
End Namespace
