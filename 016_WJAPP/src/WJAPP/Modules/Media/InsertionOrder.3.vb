' Saves the header of an insertion order, a row in tPurchaseOrder, sent by the client as an
' ActionScript object; a key of 0 means insert and a positive key means update. It first reads the
' stored row to find which fields changed, then passes every header field to
' sptPurchaseOrderUpdate, which returns either the order key or a negative error code. On success
' it runs follow-up procedures only for the changes it found, logs an event, and saves the address
' block and custom fields. Response flags then tell the client whether to reload lines and
' recipients. Every call goes through the inherited db object, so each one clears its parameters
' first.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Media
    Partial Public Class InsertionOrder
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "Operations"

        ''' <summary>
        ''' Returns the shared response object. Errors are added to it with appendError rather than
        ''' thrown. The order fields come from parms("PurchaseOrder"), and the flag
        ''' AllowDuplicatePONumber is read from parms itself.
        ''' </summary>
        Public Overloads Function updateHeader(ByVal request As ASObject) As ASObject
            ' If initRequest fails, the response it has already filled is returned and nothing
            ' else runs.
            If Not initRequest(request) Then Return response
            Dim PurchaseOrder As ASObject = parms("PurchaseOrder")
            Dim PurchaseOrderKey As Long = OverrideBlank(PurchaseOrder("PurchaseOrderKey"), 0)
            ' The edit right is checked on the requested key before any read or write, so a denied
            ' user changes nothing.
            If Not checkAccess("tPurchaseOrder", PurchaseOrderKey, "media_editio") Then Return setResponseAccessDenied()

            Dim key As Long
            Dim mesg As String = ""
            Dim sql As String
            Dim row As DataRow
            ' These flags stay 0 or False unless an existing row is found. They are summed at the
            ' end to decide refreshLines.
            Dim salesTaxChanged As Integer
            Dim matChanged As Integer
            Dim countryChanged As Integer
            Dim clearMatSent As Boolean
            Dim updateMatSent As Boolean
            Dim numChanged As Integer

            ' A new order (key 0) skips the comparison, so all change flags stay clear.
            If PurchaseOrderKey > 0 Then
                ' The key is a Long, so only digits go into this SQL text. Only the columns whose
                ' change triggers follow-up work are read.
                sql = "select SalesTaxKey, SalesTax2Key, ExchangeRate, CompanyMediaKey, MaterialsSent from tPurchaseOrder (nolock) where PurchaseOrderKey = " & PurchaseOrderKey
                db.RemoveParameters()
                row = db.ExecuteDataRow(CommandType.Text, sql)
                If db.Populated Then
                    ' A blank or null tax key on either side counts as 0, so a key going from null
                    ' to 0 does not count as a change.
                    If OverrideBlank(PurchaseOrder("SalesTaxKey"), 0, "") <> OverrideNull(row("SalesTaxKey"), 0) Then salesTaxChanged = 1
                    If OverrideBlank(PurchaseOrder("SalesTax2Key"), 0, "") <> OverrideNull(row("SalesTax2Key"), 0) Then salesTaxChanged = 1

                    ' Both exchange rates are compared at 7 decimals. For example, 1.23456781 and
                    ' 1.23456784 agree at that precision, so matChanged stays 0.
                    If OverrideBlank(PurchaseOrder("ExchangeRate"), 0.0, "", 7) <> OverrideNull(row("ExchangeRate"), 0.0, 7) Then matChanged = 1

                    If OverrideBlank(PurchaseOrder("CompanyMediaKey"), 0, "") <> OverrideNull(row("CompanyMediaKey"), 0) Then
                        countryChanged = 1
                    End If
                    ' clearMatSent is True only when the client sends 0 and the stored value is 1.
                    ' Both branches set numChanged to 1.
                    If PurchaseOrder("MaterialsSent") = 0 And OverrideNull(row("MaterialsSent"), 0) = 1 Then
                        clearMatSent = True
                        numChanged = 1
                    Else
                        clearMatSent = False
                        numChanged = 1
                    End If

                    ' updateMatSent is True only when the stored value moves from 0 to 1, which is
                    ' the reverse of the check above.
                    If PurchaseOrder("MaterialsSent") = 1 And OverrideNull(row("MaterialsSent"), 0) = 0 Then
                        updateMatSent = True
                    Else
                        updateMatSent = False
                        numChanged = 1
                    End If
                End If
            End If
            Dim DisplayMode As Long = OverrideBlank(PurchaseOrder("OrderDisplayMode"), 0)
            ' A blank or zero display mode is stored as 2.
            If DisplayMode = 0 Then DisplayMode = 2
            Dim PrintOption As Long = OverrideBlank(PurchaseOrder("PrintOption"), 0)
            ' Likewise, a blank or zero print option becomes 1.
            If PrintOption = 0 Then PrintOption = 1
            Try
                ' The parameters left over from the SELECT above are cleared before the
                ' procedure's parameter list is built.
                db.RemoveParameters()
                db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                db.AddParameter("@POKind", OverrideBlank(PurchaseOrder("POKind"), 0))
                db.AddParameter("@PurchaseOrderTypeKey", OverrideBlank(PurchaseOrder("PurchaseOrderTypeKey"), 0))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@PurchaseOrderNumber", DBValue(PurchaseOrder("PurchaseOrderNumber")))
                db.AddParameter("@VendorKey", OverrideBlank(PurchaseOrder("VendorKey"), 0))
                db.AddParameter("@ProjectKey", OverrideBlank(PurchaseOrder("ProjectKey"), 0))
                db.AddParameter("@TaskKey", OverrideBlank(PurchaseOrder("TaskKey"), 0))
                db.AddParameter("@ItemKey", OverrideBlank(PurchaseOrder("ItemKey"), 0))
                db.AddParameter("@ClassKey", OverrideBlank(PurchaseOrder("ClassKey"), 0))
                db.AddParameter("@Contact", DBValue(PurchaseOrder("Contact")))
                db.AddParameter("@PODate", DBValue(PurchaseOrder("PODate")))
                db.AddParameter("@DueDate", DBValue(PurchaseOrder("DueDate")))
                db.AddParameter("@OrderedBy", DBValue(PurchaseOrder("OrderedBy")))
                db.AddParameter("@Printed", OverrideBlank(PurchaseOrder("Printed"), 0))
                db.AddParameter("@PrintOption", PrintOption)
                db.AddParameter("@Downloaded", OverrideBlank(PurchaseOrder("Downloaded"), 0))
                db.AddParameter("@CustomFieldKey", OverrideBlank(PurchaseOrder("CustomFieldKey"), 0))
                db.AddParameter("@HeaderTextKey", OverrideBlank(PurchaseOrder("HeaderTextKey"), 0))
                db.AddParameter("@FooterTextKey", OverrideBlank(PurchaseOrder("FooterTextKey"), 0))
                db.AddParameter("@ApprovedByKey", DBValue(PurchaseOrder("ApprovedByKey")))
                db.AddParameter("@CreatedByKey", DBValue(PurchaseOrder("CreatedByKey")))
                db.AddParameter("@CompanyMediaKey", OverrideBlank(PurchaseOrder("CompanyMediaKey"), 0))
                db.AddParameter("@MediaEstimateKey", OverrideBlank(PurchaseOrder("MediaEstimateKey"), 0))
                db.AddParameter("@OrderDisplayMode", DisplayMode)
                db.AddParameter("@BillAt", OverrideBlank(PurchaseOrder("BillAt"), 0))
                db.AddParameter("@SalesTaxKey", OverrideBlank(PurchaseOrder("SalesTaxKey"), 0))
                db.AddParameter("@SalesTax2Key", OverrideBlank(PurchaseOrder("SalesTax2Key"), 0))
                db.AddParameter("@FlightStartDate", DBDateValue(PurchaseOrder("FlightStartDate"), False))
                db.AddParameter("@FlightEndDate", DBDateValue(PurchaseOrder("FlightEndDate"), False))
                db.AddParameter("@FlightInterval", OverrideBlank(PurchaseOrder("FlightInterval"), 0))
                db.AddParameter("@PrintClientOnOrder", OverrideBlank(PurchaseOrder("PrintClientOnOrder"), 0))
                db.AddParameter("@PrintTraffic", OverrideBlank(PurchaseOrder("PrintTraffic"), 0))
                db.AddParameter("@GLCompanyKey", OverrideBlank(PurchaseOrder("GLCompanyKey"), 0))
                db.AddParameter("@CompanyAddressKey", DBValue(PurchaseOrder("CompanyAddressKey"), 0))
                ' Line validation is always skipped when only the header is saved here.
                db.AddParameter("@SkipLineValidation", 1)
                db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
                db.AddParameter("@Emailed", DBValue(OverrideBlank(PurchaseOrder("Emailed"), 0, ""), 0))
                db.AddParameter("@MediaWorksheetKey", DBValue(OverrideBlank(PurchaseOrder("MediaWorksheetKey"), 0, ""), 0))
                db.AddParameter("@InternalID", DBValue(OverrideBlank(PurchaseOrder("InternalID"), 0, ""), 0))
                db.AddParameter("@MediaPrintSpaceKey", DBValue(OverrideBlank(PurchaseOrder("MediaPrintSpaceKey"), 0, ""), 0))
                db.AddParameter("@MediaPrintPositionKey", DBValue(OverrideBlank(PurchaseOrder("MediaPrintPositionKey"), 0, ""), 0))
                db.AddParameter("@CompanyMediaPrintContractKey", DBValue(OverrideBlank(PurchaseOrder("CompanyMediaPrintContractKey"), 0, ""), 0))
                db.AddParameter("@MediaUnitTypeKey", DBValue(OverrideBlank(PurchaseOrder("MediaUnitTypeKey"), 0, ""), 0))
                db.AddParameter("@CompanyMediaRateCardKey", DBValue(OverrideBlank(PurchaseOrder("CompanyMediaRateCardKey"), 0, ""), 0))
                db.AddParameter("@MediaPrintSpaceID", DBValue(OverrideBlank(PurchaseOrder("MediaPrintSpaceID"))))
                db.AddParameter("@MediaMarketKey", DBValue(OverrideBlank(PurchaseOrder("MediaMarketKey"), 0, ""), 0))
                db.AddParameter("@MediaPrintPositionID", DBValue(OverrideBlank(PurchaseOrder("MediaPrintPositionID"))))
                db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(PurchaseOrder("CurrencyID"), "")))
                ' The client rate is rounded to 6 decimals and sent as a decimal with precision 24
                ' and scale 7. A blank rate becomes 1.0, not 0.
                db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(PurchaseOrder("ExchangeRate"), 1.0, "", 6), 24, 7)
                db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(PurchaseOrder("PCurrencyID"), "")))
                db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(PurchaseOrder("PExchangeRate"), 1.0, "", 6), 24, 7)
                db.AddParameter("@PlacementTag", DBValue(OverrideBlank(PurchaseOrder("PlacementTag"))))
                db.AddParameter("@Description", DBValue(OverrideBlank(PurchaseOrder("Description"), "")))
                db.AddParameter("@MediaAffiliateKey", DBValue(OverrideBlank(PurchaseOrder("MediaAffiliateKey"), 0, "")))
                db.AddParameter("@BillingBase", DBValue(OverrideBlank(PurchaseOrder("BillingBase"), 0, ""), 0))
                db.AddParameter("@BillingAdjPercent", DBValue(OverrideBlank(PurchaseOrder("BillingAdjPercent"), 0.0, "", 2)))
                db.AddParameter("@BillingAdjBase", DBValue(OverrideBlank(PurchaseOrder("BillingAdjBase"), 0, ""), 0))
                db.AddParameter("@MediaCategoryKey", DBValue(OverrideBlank(PurchaseOrder("MediaCategoryKey"), 0, ""), 0))
                db.AddParameter("@MediaWorksheetDemoKey", DBValue(OverrideBlank(PurchaseOrder("MediaWorksheetDemoKey"), 0, ""), 0))
                db.AddParameter("@MaterialsSent", OverrideBlank(PurchaseOrder("MaterialsSent"), 0, ""))
                ' This flag comes from the request parameters, not from the order object.
                db.AddParameter("@AllowDuplicatePONumber", OverrideBlank(parms("AllowDuplicatePONumber"), 0))
                ' The same procedure handles insert and update. Its return value is the saved key,
                ' which is a new key for an insert.
                db.ExecNonQuery("sptPurchaseOrderUpdate")
                key = db.ReturnValue
                ' The key is always sent back, even when it is a negative error code.
                response("key") = key
                ' Codes -1 through -10 map to message ids "-321" through "-330"; for example, -4
                ' gives "-324". A return of 0, or a code below -10, adds no error, and the
                ' follow-up steps are skipped.
                If key <= 0 Then
                    Select Case key
                        Case -10
                            appendError("-330", "row")
                        Case -9
                            appendError("-329", "row")
                        Case -8
                            appendError("-328", "row")
                        Case -7
                            appendError("-327", "row")
                        Case -6
                            appendError("-326", "row")
                        Case -5
                            appendError("-325", "row")
                        Case -4
                            appendError("-324", "row")
                        Case -3
                            appendError("-323", "row")
                        Case -2
                            appendError("-322", "row")
                        Case -1
                            appendError("-321", "row")
                    End Select
                Else
                    ' Amounts are recalculated only when either tax key differs from the stored
                    ' row.
                    If salesTaxChanged = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@PurchaseOrderKey", key)
                        db.ExecNonQuery("sptPurchaseOrderRecalcAmounts")
                    End If
                    ' A changed header exchange rate is pushed down to the order's lines.
                    If matChanged = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@Entity", "tPurchaseOrder")
                        db.AddParameter("@EntityKey", key)
                        db.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
                    End If
                    ' The event wording depends on the key sent in, not on the returned key. A new
                    ' order (sent key 0, returned key 57) is logged as "inserted".
                    Dim event1 As String = IIf(PurchaseOrderKey > 0, "updated", "inserted")
                    Dim event2 As String = IIf(PurchaseOrderKey > 0, "Updated", "Inserted")
                    mesg = "Insertion Order was " & event1
                    ' When a number is present, it goes into the message, as in "Insertion Order
                    ' 1001 was updated".
                    If OverrideBlank(PurchaseOrder("PurchaseOrderNumber"), "") <> "" Then mesg = "Insertion Order " & PurchaseOrder("PurchaseOrderNumber") & " was " & event1
                    dbEvents.LogEvent(companyKey, userKey, "Insertion Order", key, event2, OverrideBlank(PurchaseOrder("ProjectKey"), 0), mesg, OverrideBlank(PurchaseOrder("PurchaseOrderNumber")), OverrideBlank(PurchaseOrder("VendorID"), ""))
                    POUpdatedRTN(key)
                    ' --- Save address info
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderKey", key)
                    db.AddParameter("@Address1", DBValue(PurchaseOrder("Address1")))
                    db.AddParameter("@Address2", DBValue(PurchaseOrder("Address2")))
                    db.AddParameter("@Address3", DBValue(PurchaseOrder("Address3")))
                    db.AddParameter("@City", DBValue(PurchaseOrder("City")))
                    db.AddParameter("@State", DBValue(PurchaseOrder("State")))
                    db.AddParameter("@PostalCode", DBValue(PurchaseOrder("PostalCode")))
                    db.AddParameter("@Country", DBValue(PurchaseOrder("Country")))
                    db.AddParameter("@DeliveryInstructions", DBValue(PurchaseOrder("DeliveryInstructions")))
                    db.AddParameter("@SpecialInstructions", DBValue(PurchaseOrder("SpecialInstructions")))
                    db.AddParameter("@DeliverTo1", DBValue(PurchaseOrder("DeliverTo1")))
                    db.AddParameter("@DeliverTo2", DBValue(PurchaseOrder("DeliverTo2")))
                    db.AddParameter("@DeliverTo3", DBValue(PurchaseOrder("DeliverTo3")))
                    db.AddParameter("@DeliverTo4", DBValue(PurchaseOrder("DeliverTo4")))
                    db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
                    db.ExecNonQuery("sptPurchaseOrderAddressUpdate")
                    ' A failed address save only adds an error. The header saved above stays in
                    ' place, and the custom fields below are still processed.
                    If db.ReturnValue < 0 Then
                        Select Case db.ReturnValue
                            Case -1
                                ' A return of -1 means the order is already applied to a vendor
                                ' invoice, and -2 means it is closed. Any other negative code is
                                ' put into the message as a number.
                                appendError("Vendor Address information cannot be updated when the order is applied to a vendor invoice.", "row")
                            Case -2
                                appendError("Vendor Address information cannot be updated when the order is closed.", "row")
                            Case Else
                                appendError("Vendor Address information cannot be updated, error: " & db.ReturnValue, "row")
                        End Select
                    End If
                    ' Custom fields are saved only when the client sent them and they pass
                    ' validation. They are stored under the entity "PO_Header" and the order key.
                    If PurchaseOrder("CF") IsNot Nothing Then
                        Dim cfManager As New GALTEVIO.Framework.CFManager
                        If cfManager.validate(PurchaseOrder("CF")) Then
                            cfManager.save(PurchaseOrder("CF"), "PO_Header", key, userKey)
                        End If
                    End If


                End If
            Catch ex As Exception
                ' Any exception, whether from the update, a follow-up procedure or the custom
                ' field save, becomes an error on the response. The flags below are still set.
                appendError(ex.Message, "row")
            End Try
            ' Whenever an existing row was read, numChanged is 1, so refreshLines is 1. For a new
            ' order, all four counts are 0, so refreshLines is 0.
            If salesTaxChanged + matChanged + countryChanged + numChanged > 0 Then
                response("refreshLines") = 1
                ' The two MaterialsSent flags are sent only together with refreshLines = 1.
                response("clearMaterialsSent") = clearMatSent
                response("updateMaterialsSent") = updateMatSent
            Else
                response("refreshLines") = 0
            End If
            ' A change of CompanyMediaKey also tells the client to reload the order's recipients.
            If countryChanged > 0 Then
                response("refreshRecipients") = 1
            Else
                response("refreshRecipients") = 0
            End If
            ' setResponse builds the final reply from the key, the flags and any errors gathered
            ' above.
            Return setResponse()
        End Function
#End Region

    End Class
End Namespace
