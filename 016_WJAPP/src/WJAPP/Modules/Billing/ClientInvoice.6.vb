' Handles remote requests that change client invoice lines: updating one line, updating a batch,
' and deleting a line. updateLine writes the line through sptInvoiceLineUpdate, or only its two
' tax amounts when the invoice has a parent, and turns negative return codes into row errors. When
' no error was recorded, it logs a change of the line total, recalculates taxes, and cleans up
' retainer credits. Taxes go through either updateTaxes or calculateTaxesAvalara, chosen by the
' company's AvalaraEnabled preference. deleteLine follows the same pattern and also removes the
' line's Avalara transaction lines. Every database step clears the shared d parameters before
' adding its own.
Imports WJ.SharedFunctions
Imports GALTEVIO.Framework
Imports System.Data.SqlTypes
Imports WJ.CustomFields.Service
Imports WJ.CustomFields
Imports Tax.Avalara.Util
Imports System.Data.SqlClient
Imports WJAPI.Telesocial.Util
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice : Inherits RemoteObjectHandler : Implements IValidation

	''' <summary>
	''' Action labels passed to f.LogEvent for the updated-total and deleted-line events.
	''' </summary>
	Private Const ACTION_UPDATED As String = "Updated"
    Private Const ACTION_DELETED As String = "Deleted"

    Public Function updateLine(ByVal request As ASObject) As ASObject

		' When initRequest fails, the method returns the current response without any database
		' work.
		If Not initRequest(request, True) Then Return response

		Dim header As ASObject = CType(parms("header"), ASObject)
		Dim invoiceKey As Long = u.OverrideBlank(header("InvoiceKey"), 0, "")

		Dim line As ASObject = CType(parms("line"), ASObject)
        Dim lineTaxes As Array = CType(parms("lineTaxes"), Array)

        Dim enableAvalaraTax As Long = 0
        ' Zero means taxes are computed locally by updateTaxes; any other value sends the invoice
        ' to Avalara after the line is saved.
        enableAvalaraTax = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        ' TotalAmountBilled is used only to decide whether the total changed, by comparing it with
        ' the line's new TotalAmount below.
        Dim portalTotalAmount As Double = u.OverrideBlank(parms("TotalAmountBilled"), 0, "", 2)
        Dim lineTotalAmount As Double = u.OverrideBlank(line("TotalAmount"), 0, "", 2)
		Dim comment As String = ""

		Dim invoiceNumber As String = u.OverrideBlank(header("InvoiceNumber"), "")
        ' Access is checked against the header's invoice key before any write; a denied check
        ' returns at once.
        If Not checkAccess("tInvoice", invoiceKey, "billingeditinvoice", True, False) Then Return setResponseAccessDenied()

        ' A line on an invoice with a parent is not updated: only its two tax amounts are
        ' inserted, and logging, tax recalculation and credit cleanup are all skipped.
        If u.OverrideBlank(header("ParentInvoiceKey"), 0, "") > 0 Then
            ' the invoice has a parent invoice: only insert the taxes for the line
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("InvoiceLineKey"), 0, ""))
            d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax1Amount"), 0, "", 2))
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax2Amount"), 0, "", 2))
            d.ExecNonQuery("sptInvoiceTaxInsert")

            data.Add("InvoiceLineKey", u.OverrideBlank(line("InvoiceLineKey"), 0, ""))

            Return setResponse()
        End If

        ' Parameters left from an earlier statement are cleared so none leak into
        ' sptInvoiceLineUpdate.
        d.RemoveParameters(False)

        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("InvoiceLineKey"), 0, ""))
        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        ' Optional keys go through DBValue with 0 as the fallback, while ParentLineKey below is
        ' sent as a plain number.
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ProjectKey"), 0, ""), 0))
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("TaskKey"), 0, ""), 0))
        ' Blank values take the defaults given here: LineType 2, BillFrom 1, and Quantity 1
        ' further down.
        d.AddParameter("@LineType", SqlDbType.SmallInt, 16, u.OverrideBlank(line("LineType"), 2, ""))
        d.AddParameter("@LineSubject", u.DBValue(line("LineSubject")))
        d.AddParameter("@LineDescription", u.DBValue(u.OverrideBlank(line("LineDescription"), "")))
        d.AddParameter("@BillFrom", SqlDbType.SmallInt, 16, u.OverrideBlank(line("BillFrom"), 1, ""))
        d.AddParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, u.OverrideBlank(line("PostSalesUsingDetail"), 0, ""))
        d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.OverrideBlank(line("Quantity"), 1, "", 4))
        d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.OverrideBlank(line("UnitAmount"), 0, "", 4))
        d.AddParameter("@TotalAmount", SqlDbType.Money, 16, u.OverrideBlank(line("TotalAmount"), 0, "", 2))
		d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("SalesAccountKey"), 0, ""), 0))
		d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ClassKey"), 0, ""), 0))
        d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("ParentLineKey"), 0, ""))
		' Both taxable flags default to False when blank and are sent as TinyInt.
		d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(line("Taxable"), False, ""))
		d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(line("Taxable2"), False, ""))
        d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("WorkTypeKey"), 0, ""), 0))

		'for retainers and deposits
		d.AddParameter("@Entity", SqlDbType.VarChar, 100, u.DBValue(line("Entity")))

		' The source of @EntityKey depends on Entity. For example, "tItem" reads ItemKey,
		' "tService" reads ServiceKey, and any other or blank entity reads EntityKey. Exactly one
		' @EntityKey is added on every path.
		Select Case u.OverrideBlank(line("Entity"), "")
			Case "tItem"
				d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ItemKey"), 0, ""), 0))
			Case "tService"
				d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ServiceKey"), 0, ""), 0))
			Case Else
				d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("EntityKey"), 0, ""), 0))
		End Select

		d.AddParameter("@RetainerKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("RetainerKey"), 0, ""), 0))

		d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("OfficeKey"), 0, ""), 0))
        d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("DepartmentKey"), 0, ""), 0))
		d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTaxAmount"), 0, "", 2))
		d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax1Amount"), 0, "", 2))
		d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax2Amount"), 0, "", 2))
        d.AddParameter("@DisplayOption", SqlDbType.SmallInt, 16, u.DBValue(line("DisplayOption"), 0))
        d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(line("CampaignSegmentKey"), 0))

        d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(line("TargetGLCompanyKey"), 0))
        d.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(line("GLCExchangeRate"), 1, "", 6), 24, 7)

		' An exception from the procedure becomes a row error with no line key, and the method
		' still goes on to return a response.
		Try
			d.ExecNonQuery("sptInvoiceLineUpdate")

			' Known codes are passed as bare code text together with the line key under
			' invoiceLines, so the caller can flag that row. Any other negative code gets a
			' message instead; for example, -500 gives "An unexpected error -500 occurred."
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -401
						appendError("-401", "row", u.OverrideBlank(line("InvoiceLineKey"), 0, ""), "invoiceLines")

					Case -402
						appendError("-402", "row", u.OverrideBlank(line("InvoiceLineKey"), 0, ""), "invoiceLines")

					Case -600
						appendError("-600", "row", u.OverrideBlank(line("InvoiceLineKey"), 0, ""), "invoiceLines")

					Case -700
						appendError("-700", "row", u.OverrideBlank(line("InvoiceLineKey"), 0, ""), "invoiceLines")

					Case Else
						appendError("An unexpected error " & d.ReturnValue & " occurred.", "row", u.OverrideBlank(line("InvoiceLineKey"), 0, ""), "invoiceLines")
				End Select
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

    ' Logging, tax recalculation and credit cleanup run only when no error has been recorded.
    If Not errorsExist Then
       ' For example, a TotalAmountBilled of 100 and a TotalAmount of 120 log "changed from 100 to
       ' 120", while equal totals log nothing.
       If Not portalTotalAmount = lineTotalAmount Then
        comment = "The total amount on the invoice line changed from " & portalTotalAmount & " to " & lineTotalAmount
        f.LogEvent(companyKey, userKey, "Client Invoice", invoiceKey, _
											  ACTION_UPDATED, u.OverrideBlank(line("ProjectKey"), 0, ""), _
											  comment, invoiceNumber)
       End If

       If enableAvalaraTax = 0 Then
           updateTaxes(line, lineTaxes)
       Else

        ' The Avalara request copies the incoming request and adds the invoice key and a fixed
        ' adjustment reason and description.
        Dim aRequest As New RemoteObjectRequest(request)

        aRequest.addParam("invoiceKey", invoiceKey)
        aRequest.addParam("adjustmentReason", "Other")
        aRequest.addParam("adjustmentDescription", "A transaction line was adjusted")

        'Call CalculateTaxavalara function for service name calculateTaxesAvalara
        calculateTaxesAvalara(aRequest)

       End If

         ' cleanup credits created from retainer
         d.RemoveParameters(False)
         d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
         ' Credit cleanup runs after taxes on both tax paths.
         d.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceCleanupCredits", True)
    End If

        ' The line key is returned even when errors were recorded.
        data.Add("InvoiceLineKey", u.OverrideBlank(line("InvoiceLineKey"), 0, ""))

        Return setResponse()
    End Function

	''' <summary>
	''' A single request object is reused for every line, and its "line" parameter is overwritten on
	''' each pass. Each updateLine call therefore repeats initRequest, the access check and the tax
	''' work for its own line. An empty array makes no calls.
	''' </summary>
	Public Function updateLines(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True) Then Return response

		Dim lines As Array = CType(parms("lines"), Array)

		Dim aRequest As New RemoteObjectRequest(request)

		For i As Integer = 0 To lines.Length - 1
			aRequest.addParam("line", lines(i))
			updateLine(aRequest)
		Next

		Return setResponse()

	End Function

	''' <summary>
	''' Deletes one line after confirming that it belongs to the given invoice. If Avalara is
	''' enabled, it also removes the line's transaction lines there, then logs the deletion and
	''' cleans up retainer credits.
	''' </summary>
	Public Function deleteLine(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

        Dim enableAvalaraTax As Long = 0
        enableAvalaraTax = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        Dim appliedTaxes As New ArrayList

        Dim invoiceKey As Long
        invoiceKey = u.OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", invoiceKey, "billingeditinvoice", True, False) Then Return setResponseAccessDenied()

        Dim invoiceLineKey As Long = u.OverrideBlank(parms("InvoiceLineKey"))

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey)
        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        ' The line must belong to the invoice whose access was just checked; a key pair that
        ' doesn't match is answered as access denied.
        Dim lineRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT InvoiceLineKey FROM tInvoiceLine (NOLOCK) WHERE InvoiceLineKey = @InvoiceLineKey AND InvoiceKey = @InvoiceKey")
        If lineRow Is Nothing Then Return setResponseAccessDenied()

        If enableAvalaraTax <> 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey)
            d.AddParameter("@GetDistinctLineKeys", SqlDbType.Int, 16, 1)
            ' The Avalara tax rows are read before sptInvoiceLineDelete runs and are used only
            ' after the delete succeeds.
            appliedTaxes = d.ExecuteArrayList("sptInvoiceTaxAvalaraGet")
        End If

		d.RemoveParameters(False)
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey)
		d.ExecNonQuery("sptInvoiceLineDelete")

		' Each listed code is reported with the line key under invoiceLinesDelete. A negative code
		' not listed here adds no error, so the follow-up steps still run.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -301
					appendError("-301", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -201
					appendError("-201", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -101
					appendError("-101", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -100
					appendError("-100", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -1
					appendError("-1", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -2
					appendError("-2", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -3
					appendError("-3", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -4
					appendError("-4", "row", invoiceLineKey, "invoiceLinesDelete")

				Case -5
					appendError("-5", "row", invoiceLineKey, "invoiceLinesDelete")

			End Select
        End If

        ' Update Avalara tax api if Avalara is selected
        If Not errorsExist Then
            'Delete transaction line by calling deleteTransactionLines api function
            If enableAvalaraTax <> 0 Then
                'Get the invoice header info
                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", invoiceKey)
                ' The header is loaded to supply GLCompanyKey to AvalaraAvaTax and is passed on to
                ' deleteTransactionLines.
                Dim invoiceData As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
                data("invoiceHeader") = u.getASObjectFromDataRow(invoiceData, False)

                'avaTaxClass For Invoice Delete
                Dim avaTaxClass As New AvalaraAvaTax(companyKey, userKey, u.OverrideBlank(data("invoiceHeader")("GLCompanyKey"), 0, ""), False)

                'Avalara return response
                Dim avataxresponse As New AvaTaxResponse(Nothing)
                Dim transcationCode As String = String.Empty

                Dim criticalCode As String

                ' The code builds a comma-separated list of "InvoiceLineKey|KeyFld" pairs and
                ' skips repeats. For example, rows (12,A), (12,A), (12,B) give "12|A,12|B,".
                For i As Integer = 0 To appliedTaxes.Count - 1
                    criticalCode = appliedTaxes(i)("InvoiceLineKey").ToString + "|" + appliedTaxes(i)("KeyFld").ToString
                    If Not transcationCode.Contains(criticalCode + ",") Then
                        transcationCode += criticalCode + ","
                    End If
                Next

                ' The trailing comma is removed, and an empty tax list leaves an empty string.
                transcationCode = transcationCode.TrimEnd(",")

                avataxresponse = avaTaxClass.deleteTransactionLines(transcationCode.TrimEnd(","), _
                                                           DirectCast(data("invoiceHeader"), ASObject))
            End If

            ' The logged amount, project and invoice number come from the caller's parameters, not
            ' from the deleted row.
            Dim comment As String = "An invoice line with a total amount of " & u.OverrideBlank(parms("TotalAmount"), 0, "", 2) & " was deleted"

            f.LogEvent(companyKey, userKey, "Client Invoice", invoiceKey, _
                                          ACTION_DELETED, parms("ProjectKey"), _
			                              comment, parms("InvoiceNumber"))
            ' cleanup credits created from retainer
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", invoiceKey)
            ' Retainer credits are cleaned up after a delete, as they are after an update.
            d.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceCleanupCredits", True)
        End If

        Return setResponse()

    End Function

End Class
End Namespace
