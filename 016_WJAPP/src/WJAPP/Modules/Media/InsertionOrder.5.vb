' Saves an insertion order header sent by a remote client and reports back the key it ends up
' with. After an edit-access check, one database object runs the update procedure, an optional
' delivery-address update and a GL company address copy inside a single transaction. The temporary
' expense table, the transaction and the commit decision all share that object's connection, and
' the shared errorsExist state drives the commit. Once committed, the order's custom fields are
' saved, the stored order number is read back for an event log entry, POUpdatedRTN runs and budget
' warnings are attached.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data

Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation
    ''' <summary>
    ''' Returns the response built by setResponse, whose "key" entry is the saved purchase order key
    ''' when the save works, a negative procedure code when it fails, or -9999 on an exception.
    ''' </summary>
    Function updateAddData(ByVal request As ASObject) As ASObject

		' initRequest must succeed before parms can be read; on failure the response it prepared
		' goes back unchanged.
		If Not initRequest(request, True) Then Return response


        Dim header As ASObject = parms("PurchaseOrder")
        ' A blank or missing PurchaseOrderKey becomes 0, and that value is what the access check
        ' below is made against.
        Dim key As Long = OverrideBlank(header("PurchaseOrderKey"), 0, "")

		' Access is checked against the tPurchaseOrder row with the "media_editio" right before
		' any database work starts.
		If Not checkAccess("tPurchaseOrder", key, "media_editio") Then
			Return setResponseAccessDenied()
        End If

        ' SingleExpense defaults to False, and here it only decides whether the #tExpense
        ' temporary table is created.
        Dim singleExpense As Boolean = OverrideBlank(parms("SingleExpense"),False)

        Dim sSQL As String
        Dim row As DataRow
        Dim exchangeRate As Double = 1
        Dim pExchangeRate As Double = 1
        Dim successMessage As String = ""
        Dim estimateNumber As String = ""


		Try

			' When both currency IDs match, including when both are blank, the purchase rate is
			' forced to the order rate; for example, EUR/EUR with ExchangeRate 1.1 and
			' PExchangeRate 1.3 sends 1.1 for both, and a blank rate becomes 1.
			If OverrideBlank(header("CurrencyID"), "") = OverrideBlank(header("PCurrencyID"), "") Then
                header("PExchangeRate") = OverrideBlank(header("ExchangeRate"), 1, "", 6)
            End If

            exchangeRate = OverrideBlank(header("ExchangeRate"), 1, "", 6)
            pExchangeRate = OverrideBlank(header("PExchangeRate"), 1, "", 6)

            ' Keeping the connection open lets the session-scoped #tExpense table and the
            ' transaction survive across the separate commands below; it is switched back on only
            ' after commit or rollback.
            db.AutoCloseConnection = False

            If Not singleExpense Then
                ' The temporary table is created before BeginTransaction on the same open
                ' connection, so later procedures run on this connection can see it.
                sSQL = "CREATE TABLE #tExpense (ExpenseKey int identity(1,1), EstimateTaskExpenseKey int null, EstimateKey int null) "
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sSQL)
            End If

            'rows should not be added to expense table
            db.BeginTransaction()

            ' The db object is reused for every command, so its parameter list is cleared before
            ' each new set is added.
            db.RemoveParameters()
            db.AddParameter("@PurchaseOrderKey", key)
            db.AddParameter("@POKind", OverrideBlank(header("POKind"), 0, ""))
            db.AddParameter("@PurchaseOrderTypeKey", OverrideBlank(header("PurchaseOrderTypeKey"), 0, ""))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@PurchaseOrderNumber", DBValue(header("PurchaseOrderNumber")))
			db.AddParameter("@VendorKey", OverrideBlank(header("VendorKey"), 0, ""))
			db.AddParameter("@ProjectKey", OverrideBlank(header("ProjectKey"), 0, ""))
			db.AddParameter("@TaskKey", OverrideBlank(header("TaskKey"), 0, ""))
			db.AddParameter("@ItemKey", OverrideBlank(header("ItemKey"), 0, ""))
			db.AddParameter("@ClassKey", OverrideBlank(header("ClassKey"), 0, ""))
			db.AddParameter("@Contact", DBValue(header("Contact")))
			db.AddParameter("@PODate", DBValue(header("PODate")))
			db.AddParameter("@DueDate", DBValue(header("DueDate")))
			db.AddParameter("@OrderedBy", DBValue(header("OrderedBy")))
			db.AddParameter("@Printed", OverrideBlank(header("Printed"), 0, ""))
            db.AddParameter("@PrintOption", OverrideBlank(header("PrintOption"), 1, ""))
            db.AddParameter("@Downloaded", OverrideBlank(header("Downloaded"), 0, ""))
            db.AddParameter("@CustomFieldKey", OverrideBlank(header("CustomFieldKey"), 0, ""))
            db.AddParameter("@HeaderTextKey", OverrideBlank(header("HeaderTextKey"), 0, ""))
            db.AddParameter("@FooterTextKey", OverrideBlank(header("FooterTextKey"), 0, ""))
            db.AddParameter("@ApprovedByKey", DBValue(header("ApprovedByKey")))
            db.AddParameter("@CreatedByKey", DBValue(header("CreatedByKey")))
            db.AddParameter("@CompanyMediaKey", OverrideBlank(header("CompanyMediaKey"), 0, ""))
            db.AddParameter("@MediaEstimateKey", OverrideBlank(header("MediaEstimateKey"), 0, ""))
            db.AddParameter("@OrderDisplayMode", OverrideBlank(header("OrderDisplayMode"), 0, ""))
            db.AddParameter("@BillAt", OverrideBlank(header("BillAt"), 0, ""))
            db.AddParameter("@SalesTaxKey", OverrideBlank(header("SalesTaxKey"), 0, ""))
            db.AddParameter("@SalesTax2Key", OverrideBlank(header("SalesTax2Key"), 0, ""))
            db.AddParameter("@FlightStartDate", DBDateValue(header("FlightStartDate")))
            db.AddParameter("@FlightEndDate", DBDateValue(header("FlightEndDate")))
            db.AddParameter("@FlightInterval", OverrideBlank(header("FlightInterval"), 0, ""))
            db.AddParameter("@PrintClientOnOrder", OverrideBlank(header("PrintClientOnOrder"), 0, ""))
            db.AddParameter("@PrintTraffic", OverrideBlank(header("PrintTraffic"), 0, ""))
            db.AddParameter("@GLCompanyKey", OverrideBlank(header("GLCompanyKey"), 0, ""))
            db.AddParameter("@CompanyAddressKey", DBValue(header("CompanyAddressKey"), 0))
            db.AddParameter("@SkipLineValidation", 1)
            db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
            db.AddParameter("@Emailed", DBValue(OverrideBlank(header("Emailed"), 0, ""), 0))
            db.AddParameter("@MediaWorksheetKey", DBValue(OverrideBlank(header("MediaWorksheetKey"), 0, ""), 0))
            db.AddParameter("@InternalID", DBValue(OverrideBlank(header("InternalID"), 0, ""), 0))
            db.AddParameter("@MediaPrintSpaceKey", DBValue(OverrideBlank(header("MediaPrintSpaceKey"), 0, ""), 0))
            db.AddParameter("@MediaPrintPositionKey", DBValue(OverrideBlank(header("MediaPrintPositionKey"), 0, ""), 0))
            db.AddParameter("@CompanyMediaPrintContractKey", DBValue(OverrideBlank(header("CompanyMediaPrintContractKey"), 0, ""), 0))
            db.AddParameter("@MediaUnitTypeKey", DBValue(OverrideBlank(header("MediaUnitTypeKey"), 0, ""), 0))
            db.AddParameter("@CompanyMediaRateCardKey", DBValue(OverrideBlank(header("CompanyMediaRateCardKey"), 0, ""), 0))
            db.AddParameter("@MediaPrintSpaceID", DBValue(OverrideBlank(header("MediaPrintSpaceID"))))
            db.AddParameter("@MediaMarketKey", DBValue(OverrideBlank(header("MediaMarketKey"), 0, ""), 0))
            db.AddParameter("@MediaPrintPositionID", DBValue(OverrideBlank(header("MediaPrintPositionID"))))
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(header("CurrencyID"), "")))
			db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(header("ExchangeRate"), 1, "", 6), 24, 7)
			db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(header("PCurrencyID"), "")))
			db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(header("PExchangeRate"), 1, "", 6), 24, 7)
            db.AddParameter("@PlacementTag", DBValue(OverrideBlank(header("PlacementTag"))))
            db.AddParameter("@Description", DBValue(OverrideBlank(header("Description"), "")))
            db.AddParameter("@MediaAffiliateKey", DBValue(OverrideBlank(header("MediaAffiliateKey"), 0, "")))
            db.AddParameter("@BillingBase", DBValue(OverrideBlank(header("BillingBase"), 0, ""), 0))
            db.AddParameter("@BillingAdjPercent", DBValue(OverrideBlank(header("BillingAdjPercent"), 0, "", 2)))
            db.AddParameter("@BillingAdjBase", DBValue(OverrideBlank(header("BillingAdjBase"), 0, ""), 0))
            db.AddParameter("@MediaCategoryKey", DBValue(OverrideBlank(header("MediaCategoryKey"), 0, ""), 0))
            db.AddParameter("@MediaWorksheetDemoKey", DBValue(OverrideBlank(header("MediaWorksheetDemoKey"), 0, ""), 0))
            db.AddParameter("@MaterialsSent", OverrideBlank(header("MaterialsSent"), 0, ""))

            ' The procedure reports its outcome through its return value: a positive value is the
            ' saved order key, and zero or a negative value means failure.
            db.ExecNonQuery("sptPurchaseOrderUpdate")
            key = db.ReturnValue

            If key <= 0 Then

                ' Each procedure code from -1 to -10 maps to a message code 320 further down; for
                ' example, -8 appends "-328". Any other non-positive value appends nothing here.
                Select Case key
                    Case -1
                        appendError("-321", "row", "", "")
                    Case -2
                        appendError("-322", "row", "", "")
                    Case -3
                        appendError("-323", "row", "", "")
                    Case -4
                        appendError("-324", "row", "", "")
                    Case -5
                        appendError("-325", "row", "", "")
                    Case -6
                        appendError("-326", "row", "", "")
                    Case -8
                        appendError("-328", "row", "", "")
                    Case -7
                        appendError("-327", "row", "", "")
                    Case -9
                        appendError("-329", "row", "", "")
                    Case -10
                        appendError("-330", "row", "", "")

                End Select


                ' Rolling back undoes the header write, so nothing from this request stays in the
                ' database.
                db.RollbackTransaction()

            Else

                ' The address procedure runs only when no CompanyMediaKey is set (0 or blank) or
                ' when _forAPI is set; it uses the key returned above, so it also covers a newly
                ' created order.
                If OverrideBlank(header("CompanyMediaKey"), 0, "") = 0 Or _forAPI Then
                    'if the its a non vendor get the address off the order, get the vendors addresskey off the UF_ fields
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderKey", key)
                    db.AddParameter("@Address1", DBValue(header("Address1")))
                    db.AddParameter("@Address2", DBValue(header("Address2")))
                    db.AddParameter("@Address3", DBValue(header("Address3")))
                    db.AddParameter("@City", DBValue(header("City")))
                    db.AddParameter("@State", DBValue(header("State")))
                    db.AddParameter("@PostalCode", DBValue(header("PostalCode")))
                    db.AddParameter("@Country", DBValue(header("Country")))
                    db.AddParameter("@DeliveryInstructions", DBValue(header("DeliveryInstructions")))
                    db.AddParameter("@SpecialInstructions", DBValue(header("SpecialInstructions")))
                    db.AddParameter("@DeliverTo1", DBValue(header("DeliverTo1")))
                    db.AddParameter("@DeliverTo2", DBValue(header("DeliverTo2")))
                    db.AddParameter("@DeliverTo3", DBValue(header("DeliverTo3")))
                    db.AddParameter("@DeliverTo4", DBValue(header("DeliverTo4")))
                    db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)

                    db.ExecNonQuery("sptPurchaseOrderAddressUpdate")

                End If

                ' For a positive GL company, its AddressKey is copied onto the order after the
                ' header write, replacing the @CompanyAddressKey value sent to the update
                ' procedure.
                If OverrideBlank(header("GLCompanyKey"), 0, "") > 0 Then

                    sSQL = "update tPurchaseOrder set tPurchaseOrder.CompanyAddressKey = glc.AddressKey "
                    sSQL &= " from tGLCompany glc (nolock) "
                    sSQL &= " where glc.GLCompanyKey = " & OverrideBlank(header("GLCompanyKey"), 0, "")
                    sSQL &= " and tPurchaseOrder.PurchaseOrderKey = " & key
                    ' This statement is plain text with its values built into the string, so the
                    ' address parameters left from the earlier call are cleared first.
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, sSQL)


                End If


            End If

        Catch ex As Exception
            ' Any exception inside the transaction sets key to -9999, records the message and
            ' rolls back, so the response shows failure.
            key = -9999
            appendError(ex.Message, "row")
            db.RollbackTransaction()

        Finally

		End Try

        ' The commit depends on the shared errorsExist state, which covers procedure codes and
        ' exceptions from every step above.
        If Not errorsExist Then db.CommitTransaction()

		' The connection is returned to auto-close only after the transaction has been ended.
		db.AutoCloseConnection = True

        If Not errorsExist Then
            ' Custom fields are saved after the commit and outside the transaction, under
            ' "PO_Header" and the saved key; if validate fails they are skipped and no error is
            ' added here.
            If key > 0 And header("CF") IsNot Nothing Then
                Dim cf As New GALTEVIO.Framework.CFManager
                If cf.validate(header("CF")) Then
                    cf.save(header("CF"), "PO_Header", key, userKey)
                End If
            End If

        End If


        ' Everything in this block swallows its own exceptions, so a failed lookup, log or warning
        ' never changes the key or errors already recorded.
        Try
            'get po#
            'get audit text
            If Not errorsExist Then
                Dim poNbr As String = ""

                db.RemoveParameters()
                db.AddParameter("@PurchaseOrderKey", key)
                ' The order number is read back from the stored row rather than taken from the
                ' submitted header.
                row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptPurchaseOrderGet")
                If db.Populated Then poNbr = OverrideNull(row("PurchaseOrderNumber"), "")


                ' With a stored number of "1234" and no estimate number, the message reads
                ' "Insertion Order 1234 was inserted"; with no number it reads "Insertion Order
                ' was inserted".
                If poNbr.Length > 0 Then
                    successMessage = "Insertion Order " & poNbr
                Else
                    successMessage = "Insertion Order"

                End If

                If estimateNumber.Length > 0 Then
                    successMessage &= " was added to Estimate " & estimateNumber
                Else
                    successMessage &= " was inserted"
                End If

                ' The event is logged with the header's ProjectKey, the built message, the
                ' submitted order number and the VendorID.
                logger.LogEvent(companyKey, userKey, "Insertion Order", key, "Inserted", OverrideBlank(header("ProjectKey"), 0, ""), successMessage,
                               OverrideBlank(header("PurchaseOrderNumber")), OverrideBlank(header("VendorID"), ""))


                ' POUpdatedRTN runs with the saved key after the log entry and before the budget
                ' warnings are gathered.
                POUpdatedRTN(key)

                ' Budget warnings are gathered only when the header has a positive ProjectKey, and
                ' they are added to data under "BudgetWarning".
                If OverrideBlank(header("ProjectKey"), 0, "") > 0 Then
                    Dim tbl As DataTable = Me.getBudgetWarnings(header)
                    data.Add("BudgetWarning", tbl)
                End If

            End If


        Catch ex As Exception
            'dont do anything, we dont want any errors if this part fails.

        Finally
        End Try

        ' The key written here is whatever the steps above left: the saved key, a procedure
        ' failure code, or -9999.
        response("key") = key

        Return setResponse()

    End Function

End Class
End Namespace
