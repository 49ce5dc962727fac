' Maintains per-line sales tax records on client invoices and checks whether an invoice has
' everything needed for an automated tax calculation. The public updateTaxes calls initRequest,
' checks access on the line's invoice and then passes the request's line and tax entries to the
' private overload, which does the database work. getOtherTaxes returns the company's other active
' taxes that are not yet applied to the invoice header or to the line, as the "newlinetaxes"
' table. checkTaxesAvalara walks the invoice's client rows, service rows and remaining LineType 2
' lines, and each must resolve to a non-empty tax code; then the sender address and the client
' address must both resolve. The first failed check returns False.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports Google.Dfa
Imports System.Xml.Serialization
Imports Aspose.Pdf
Imports Aspose.Pdf.Annotations
Imports Aspose.Pdf.Devices
Imports Aspose.Pdf.Forms
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
	Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Avalara "


	''' <summary>
	''' Replaces the line's stored tax rows with the matching entries from lineTaxes, then writes
	''' the line's three summary tax amounts onto the line itself.
	''' </summary>
	Private Function updateTaxes(ByVal line As ASObject, ByVal lineTaxes As Array) As Boolean
		Dim success As Boolean
		' A missing or blank key becomes 0, which matches no row in the existence check below, so
		' nothing is deleted or written.
		Dim invoiceLineKey As Long = u.OverrideBlank(line("InvoiceLineKey"), 0)
		Dim invoiceKey As Long = u.OverrideBlank(line("InvoiceKey"), 0)
		Dim sQuery As String = ""

		d.RemoveParameters()
		d.AddParameter("@InvoiceLineKey", invoiceLineKey)
		d.AddParameter("@InvoiceKey", invoiceKey)
		' The line must belong to the given invoice, so writes can only reach a line of the
		' invoice whose access the public caller checked.
		If d.ExecuteDataTable(CommandType.Text, "select InvoiceLineKey from tInvoiceLine (nolock) where InvoiceLineKey = @InvoiceLineKey and InvoiceKey = @InvoiceKey").Rows.Count = 0 Then Return success

		' Deleting first means the line ends with exactly the entries inserted below; if no entry
		' matches, the line is left with no tax rows.
		sQuery = "DELETE tInvoiceLineTax WHERE InvoiceLineKey = " & invoiceLineKey
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, sQuery)

		' lineTaxes may hold entries for several lines; only entries whose InvoiceLineKey equals
		' this line's key are inserted.
		For Each tmpSalesTax As Object In lineTaxes
			Dim taxSalesTaxKey As Long = u.OverrideBlank(tmpSalesTax("SalesTaxKey"), 0)
			Dim taxSalesTaxAmount As Double = u.OverrideBlank(tmpSalesTax("SalesTaxAmount"), 0.0000)

			If invoiceLineKey = u.OverrideBlank(tmpSalesTax("InvoiceLineKey"), 0) Then
				d.RemoveParameters()
				d.AddParameter("@InvoiceLineKey", invoiceLineKey)
				d.AddParameter("@SalesTaxKey", taxSalesTaxKey)
				d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, taxSalesTaxAmount)

				' The insert procedure takes an identity output parameter; its value is not read
				' here.
				d.AddIdentity("@oIdentity")
				d.ExecNonQuery("sptInvoiceLineTaxInsert")

			End If
		Next

		' The summary totals come from the line object, not from adding up lineTaxes, so the
		' client must send both consistently.
		Dim lineSalesTaxAmount As Double = u.OverrideBlank(line("SalesTaxAmount"), 0.0000)
		Dim lineSalesTax1Amount As Double = u.OverrideBlank(line("SalesTax1Amount"), 0.0000)
		Dim lineSalesTax2Amount As Double = u.OverrideBlank(line("SalesTax2Amount"), 0.0000)

		d.RemoveParameters()
		d.AddParameter("@InvoiceLineKey", invoiceLineKey)
		d.AddParameter("@InvoiceKey", invoiceKey)
		d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, lineSalesTaxAmount)
		d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, lineSalesTax1Amount)
		d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, lineSalesTax2Amount)
		d.ExecNonQuery("sptInvoiceLineUpdateTaxes")

		Return success
	End Function

	''' <summary>
	''' Remote entry point: parms("dataItem") is the invoice line and parms("lineTaxes") holds its
	''' tax entries; access is checked on the line's InvoiceKey before any write.
	''' </summary>
	Public Function updateTaxes(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim line As ASObject = parms("dataItem")
		Dim lineTaxes As Array = parms("lineTaxes")
		Dim invoiceKey As Long = u.OverrideBlank(line("InvoiceKey"), 0)
		If Not checkAccess("tInvoice", invoiceKey) Then Return setResponseAccessDenied()
		updateTaxes(line, lineTaxes)
		Return response
	End Function

	Public Function getOtherTaxes(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim line As ASObject = parms("dataItem")
		Dim invoiceKey As Long = u.OverrideBlank(line("InvoiceKey"), 0)
		If Not checkAccess("tInvoice", invoiceKey) Then Return setResponseAccessDenied()
		Dim invoiceLineKey As Long = u.OverrideBlank(line("InvoiceLineKey"), 0)
		' Only taxes of the handler's company with no AvalaraRegionKey are offered.
		Dim sQuery As String = "select * from tSalesTax (nolock) where CompanyKey = " & Me.companyKey & " and Active = 1 and AvalaraRegionKey IS NULL " & vbNewLine
		' isnull(...,0) keeps each NOT IN usable; a NULL returned by the subquery would make NOT
		' IN exclude every tax.
		sQuery &= "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tInvoice (nolock) where InvoiceKey = " & invoiceKey & " )" & vbNewLine
		sQuery &= "and SalesTaxKey not in (select isnull(SalesTax2Key,0) from tInvoice (nolock) where InvoiceKey = " & invoiceKey & " )" & vbNewLine
		' For example, if the header uses tax 3 and the line already has tax 5, neither 3 nor 5 is
		' listed.
		sQuery &= "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tInvoiceLineTax (nolock) where InvoiceLineKey = " & invoiceLineKey & " )" & vbNewLine
		sQuery &= "order by SalesTaxName "
		addTable(d.ExecuteDataTable(CommandType.Text, sQuery), "newlinetaxes")
		Return response

	End Function

	''' <summary>
	''' Returns True when the invoice has a non-zero AdvanceBill flag, because every check is
	''' skipped; otherwise it returns True only after every tax code and address check passes.
	''' </summary>
	Public Function checkTaxesAvalara(ByVal invoiceKey As Long) As Boolean
		Dim avalaraTaxesLine As Boolean = True
		Dim request As New ASObject
		Dim parameters As New ASObject
		Dim usedIds As New ArrayList()
		Dim invoiceHdr As ASObject = u.getASObjectFromDataRow(f.GetInvoiceRow(invoiceKey))

		If u.OverrideBlank(invoiceHdr("AdvanceBill"), 0) = 0 Then
			d.RemoveParameters()
			d.AddParameter("@InvoiceKey", invoiceKey)
			d.AddParameter("@AllDetails", 1)
			d.AddParameter("@Platinum", 1)
			' Tables 1, 2 and 3 of the result are read as lines, services and clients; table 0 is
			' not used here.
			Dim ds As DataSet = d.ExecuteDataset("sptInvoiceGetDetail")

			Dim invoiceLines As Array = u.getArrayFromDataTable(ds.Tables(1))
			data("invoiceLines") = invoiceLines

			Dim invoiceServices As Array = u.getArrayFromDataTable(ds.Tables(2))
			Dim invoiceClients As Array = u.getArrayFromDataTable(ds.Tables(3))

			' Each client row is looked up with its own Type and BilledItem as the entity; one
			' missing tax code fails the whole invoice.
			For Each tmpClient In invoiceClients
				d.RemoveParameters()
				d.AddParameter("@ClientKey", tmpClient("ClientKey"))
				d.AddParameter("@CampaignKey", invoiceHdr("CampaignKey"))
				d.AddParameter("@ProjectKey", tmpClient("ProjectKey"))
				d.AddParameter("@TaskKey", tmpClient("TaskKey"))
				d.AddParameter("@Entity", tmpClient("Type"))
				d.AddParameter("@EntityKey", tmpClient("BilledItem"))
				Dim hierarchy As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
				If hierarchy Is Nothing OrElse u.OverrideNull(hierarchy("AvalaraTaxCode")) = "" Then
					avalaraTaxesLine = False
					Return avalaraTaxesLine
				End If
				' Lines covered here are recorded so that the fallback loop below skips them, and
				' a line is recorded only once.
				If usedIds.Contains(tmpClient("InvoiceLineKey")) = False Then
					usedIds.Add(tmpClient("InvoiceLineKey"))
				End If
			Next

			' Service rows always use entity "tService" with BilledService as the key.
			For Each tmpService In invoiceServices
				d.RemoveParameters()
				d.AddParameter("@CampaignKey", invoiceHdr("CampaignKey"))
				d.AddParameter("@ProjectKey", tmpService("ProjectKey"))
				d.AddParameter("@TaskKey", tmpService("TaskKey"))
				d.AddParameter("@Entity", "tService")
				d.AddParameter("@EntityKey", tmpService("BilledService"))
				Dim hierarchy As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
				If hierarchy Is Nothing OrElse u.OverrideNull(hierarchy("AvalaraTaxCode")) = "" Then
					avalaraTaxesLine = False
					Return avalaraTaxesLine
				End If
				If usedIds.Contains(tmpService("InvoiceLineKey")) = False Then
					usedIds.Add(tmpService("InvoiceLineKey"))
				End If
			Next

			Dim invoiceLinesServicesItem As New ArrayList()
			For Each line In invoiceLines
				If usedIds.Contains(line("InvoiceLineKey")) = False Then
					' Only uncovered LineType 2 lines are checked; a blank LineType counts as 1,
					' so that line is skipped.
					If u.OverrideBlank(line("LineType"), 1) = 2 Then
						' A retainer sets the entity to tRetainer, which keeps the fallback chain
						' below from running for that line.
						If u.OverrideBlank(line("RetainerKey"), 0) > 0 Then
							line("Entity") = "tRetainer"
							line("EntityKey") = line("RetainerKey")
						End If
						' The chain tries the work type first, then the line project, the header
						' project and the header campaign, and finally "MN" with key 0. Example:
						' no retainer, no entity, WorkTypeKey 0, line ProjectKey 0 and header
						' ProjectKey 12 give tProject 12.
						If u.OverrideBlank(line("Entity"), "") = "" Or ((line("Entity") = "tService" Or line("Entity") = "tItem") And u.OverrideBlank(line("EntityKey"), 0) = 0) Then
							If u.OverrideBlank(line("WorkTypeKey"), 0) > 0 Then
								line("Entity") = "tWorkType"
								line("EntityKey") = line("WorkTypeKey")
							End If
							' A work type fills Entity, so the project and campaign choices only
							' apply when the line has no work type.
							If u.OverrideBlank(line("Entity"), "") = "" Then
								If u.OverrideBlank(line("ProjectKey"), 0) > 0 Then
									line("Entity") = "tProject"
									line("EntityKey") = line("ProjectKey")
								ElseIf u.OverrideBlank(invoiceHdr("ProjectKey"), 0) > 0 Then
									line("Entity") = "tProject"
									line("EntityKey") = invoiceHdr("ProjectKey")
								ElseIf u.OverrideBlank(invoiceHdr("CampaignKey"), 0) > 0 Then
									line("Entity") = "tCampaign"
									line("EntityKey") = invoiceHdr("CampaignKey")
								Else
									line("Entity") = "MN"
									line("EntityKey") = 0
								End If
							End If
						End If

						' A tService or tItem line with no key and no work type keeps its entity;
						' this step and the next one turn any blank values into "MN" and a literal
						' 0.
						If u.OverrideBlank(line("Entity")) = "" Then
							line("Entity") = "MN"
						End If
						If u.OverrideBlank(line("EntityKey"), 0) = 0 Then
							line("EntityKey") = 0
						End If
						d.RemoveParameters()
						d.AddParameter("@ClientKey", line("ClientKey"))
						d.AddParameter("@CampaignKey", invoiceHdr("CampaignKey"))
						d.AddParameter("@ProjectKey", line("ProjectKey"))
						d.AddParameter("@TaskKey", line("TaskKey"))
						d.AddParameter("@Entity", line("Entity"))
						d.AddParameter("@EntityKey", line("EntityKey"))
						Dim hierarchy As DataRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
						If hierarchy Is Nothing OrElse u.OverrideNull(hierarchy("AvalaraTaxCode")) = "" Then
							avalaraTaxesLine = False
							Return avalaraTaxesLine
						End If
						If usedIds.Contains(line("InvoiceLineKey")) = False Then
							usedIds.Add(line("InvoiceLineKey"))
						End If
					End If
				End If
			Next

			' The tax client is built with the header's GL company before the project fallback
			' below, so only the sender address lookup uses the project's GL company.
			Dim invoiceGLCompany As Integer = u.OverrideBlank(invoiceHdr("GLCompanyKey"), 0)
			Dim avalara As New AvalaraAvaTax(companyKey, userKey, invoiceGLCompany)
			data("invoiceHeader") = invoiceHdr
			If u.OverrideBlank(invoiceHdr("ProjectKey"), 0) > 0 And invoiceGLCompany = 0 Then
				Dim projectHeader As ASObject = u.getASObjectFromDataRow(f.GetProjectRow(u.OverrideBlank(invoiceHdr("ProjectKey"), 0)))
				invoiceGLCompany = u.OverrideBlank(projectHeader("GLCompanyKey"), 0)
			End If
			Dim fromAddress As ASObject = f.GetCompanyAddress(invoiceGLCompany, companyKey)

			' Without a sender address, no tax can be computed, so the check fails.
			If fromAddress Is Nothing OrElse fromAddress.Count = 0 Then
				avalaraTaxesLine = False
				Return avalaraTaxesLine
			End If

			Dim validateFrom As New AvaTaxResponse()
			' The address counts as resolved only if there is no error and validatedAddresses
			' exists and is non-empty.
			validateFrom = avalara.resolveAddress(fromAddress)
			Dim anyFromErrors As Boolean = False

			If validateFrom.hasError Then
				avalaraTaxesLine = False
				Return avalaraTaxesLine
			End If

			Dim fromResponse As ASObject = validateFrom.resp
			If fromResponse("validatedAddresses") Is Nothing Then
				avalaraTaxesLine = False
				Return avalaraTaxesLine
			End If

			If (fromResponse("validatedAddresses") IsNot Nothing And fromResponse("validatedAddresses").Length = 0) Then
				avalaraTaxesLine = False
				Return avalaraTaxesLine
			End If

			' The destination is the client address chosen on the invoice header.
			Dim toAddress As ASObject = f.GetClientAddress(invoiceHdr("ClientKey"), invoiceHdr("AddressKey"))
			If toAddress Is Nothing OrElse toAddress.Count = 0 Then
				avalaraTaxesLine = False
				Return avalaraTaxesLine
			End If

			' Only blank, US or Canada country values are validated; for other countries the
			' destination check is skipped and the result can still be True.
			If u.OverrideBlank(toAddress("Country")) = "US" Or u.OverrideBlank(toAddress("Country")) = "CA" Or u.OverrideBlank(toAddress("Country")) = "" Or u.OverrideBlank(toAddress("Country")) = "USA" Or u.OverrideBlank(toAddress("Country")) = "CAN" Or u.OverrideBlank(toAddress("Country")) = "Canada" Or u.OverrideBlank(toAddress("Country")) = "United States" Then

				Dim validateTo As New AvaTaxResponse()
				validateTo = avalara.resolveAddress(toAddress)
				Dim anyToErrors As Boolean = False
				If validateTo.hasError Then
					avalaraTaxesLine = False
					Return avalaraTaxesLine
				End If

				Dim toResponse As ASObject = validateTo.resp
				If toResponse("validatedAddresses") Is Nothing Then
					avalaraTaxesLine = False
					Return avalaraTaxesLine
				End If

				If (toResponse("validatedAddresses") IsNot Nothing And toResponse("validatedAddresses").Length = 0) Then
					avalaraTaxesLine = False
					Return avalaraTaxesLine
				End If

			End If


		End If

		' Reached only when all checks passed or when the invoice has a non-zero AdvanceBill flag.
		Return avalaraTaxesLine
	End Function


#End Region


End Class
End Namespace
