' Saves a purchase order header sent from a client as an ASObject. After an access check, it reads
' the stored tax keys and exchange rate, then writes the header through sptPurchaseOrderUpdate.
' When that succeeds, it runs follow-up procedures for line amounts, line exchange rates, event
' logging, the vendor address and custom fields. The shared db object holds one parameter set at a
' time, so each command clears and rebuilds it before executing. Stored procedure failures are
' turned into errors through appendError, and setResponse returns them with the key, a
' refreshLines flag and, in one case, the order's approver.
Imports System.Web
Imports WJ.Data
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Net.Mail
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Purchasing


    Partial Public Class PurchaseOrder
        Inherits RemoteObjectHandler
        Implements IValidation

#Region "Updates"

        ''' <summary>
        ''' Returns early only when request setup or the access check fails; otherwise it always
        ''' reaches setResponse, even after an exception, with errors collected in the response.
        ''' </summary>
        Public Function updateHeader(ByVal request As ASObject) As ASObject

            ' setup the initial response array
            If initRequest(request, True, False) = False Then Return response

            ' Header fields arrive under the "PurchaseOrder" key of the parsed parameters, while
            ' the AllowDuplicatePONumber and POApproverLowerLimit flags are read from parms
            ' itself.
            Dim po As ASObject = parms("PurchaseOrder")

            ' The user needs either of the two edit rights for this order key; a new order passes
            ' a key of 0.
            If checkAccess("tPurchaseOrder", OverrideBlank(po("PurchaseOrderKey"), 0, ""), "purch_editpo,purch_editpo_approved", True, False, False, "") = False Then Return setResponseAccessDenied()

            Dim status As Integer = OverrideBlank(po("Status"), 0, "")

            Dim logMsg As String = ""
            Dim action As Integer = 0
            Dim actionDesc As New Hashtable

            ' These are 0/1 flags set by comparing incoming values with the stored row; they
            ' decide which follow-up procedures run and what refreshLines the client receives.
            Dim refreshLines As Integer = 0
            Dim refreshRates As Integer = 0

            Dim poSql As String
            Dim poRow As DataRow

            Dim poKey As Long = OverrideBlank(po("PurchaseOrderKey"), 0, "")

            db.RemoveParameters(False)
            db.AddParameter("@poKey", poKey, 0, 0)

            ' The stored values must be read before sptPurchaseOrderUpdate runs, because
            ' afterwards they would already equal the incoming ones and no change could be
            ' detected. A new order (key 0) skips this, so both flags stay 0.
            If poKey > 0 Then

                poSql = "select SalesTaxKey, SalesTax2Key, ExchangeRate from tPurchaseOrder (nolock) where PurchaseOrderKey = @poKey"

                poRow = db.ExecuteDataRow(CommandType.Text, poSql)

                ' When no row exists for the key, nothing is compared and no refresh is triggered.
                If db.Populated Then

                    ' A change to either sales tax key sets refreshLines. Blank incoming and null
                    ' stored keys both become 0 here, so they do not count as a change.
                    If OverrideBlank(po("SalesTaxKey"), 0, "") <> OverrideNull(poRow("SalesTaxKey"), 0) Then refreshLines = 1
                    If OverrideBlank(po("SalesTax2Key"), 0, "") <> OverrideNull(poRow("SalesTax2Key"), 0) Then refreshLines = 1

                    ' Both sides pass through the helpers with 7 as the last argument before
                    ' comparing, the same scale given to the @ExchangeRate parameter of the
                    ' update.
                    If OverrideBlank(po("ExchangeRate"), 0.0, "", 7) <> OverrideNull(poRow("ExchangeRate"), 0.0, 7) Then refreshRates = 1

                End If

            End If

            Dim PurchaseOrderKey As Long

            Try

                ' Clears the lookup query's @poKey so only the update's own parameters are sent.
                db.RemoveParameters(False)
                db.AddParameter("@PurchaseOrderKey", OverrideBlank(po("PurchaseOrderKey"), 0, ""), 0, 0)
                db.AddParameter("@POKind", OverrideBlank(po("POKind"), 0, ""), 0, 0)
                db.AddParameter("@PurchaseOrderTypeKey", OverrideBlank(po("PurchaseOrderTypeKey"), 0, ""), 0, 0)
                ' CompanyKey comes from the handler's session, not from the client's order object.
                db.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                db.AddParameter("@PurchaseOrderNumber", DBValue(po("PurchaseOrderNumber")), 0, 0)
                db.AddParameter("@VendorKey", OverrideBlank(po("VendorKey"), 0, ""), 0, 0)
                db.AddParameter("@ProjectKey", OverrideBlank(po("ProjectKey"), 0, ""), 0, 0)
                db.AddParameter("@TaskKey", OverrideBlank(po("TaskKey"), 0, ""), 0, 0)
                db.AddParameter("@ItemKey", OverrideBlank(po("ItemKey"), 0, ""), 0, 0)
                db.AddParameter("@ClassKey", OverrideBlank(po("ClassKey"), 0, ""), 0, 0)
                db.AddParameter("@Contact", DBValue(po("Contact")), 0, 0)
                db.AddParameter("@PODate", DBValue(po("PODate")), 0, 0)
                db.AddParameter("@DueDate", DBValue(po("DueDate")), 0, 0)
                db.AddParameter("@OrderedBy", DBValue(po("OrderedBy")), 0, 0)
                db.AddParameter("@Printed", OverrideBlank(po("Printed"), 0, ""), 0, 0)
                db.AddParameter("@PrintOption", OverrideBlank(po("PrintOption"), 1, ""), 0, 0)
                db.AddParameter("@Downloaded", OverrideBlank(po("Downloaded"), 0, ""), 0, 0)
                db.AddParameter("@CustomFieldKey", OverrideBlank(po("CustomFieldKey"), 0, ""), 0, 0)
                db.AddParameter("@HeaderTextKey", OverrideBlank(po("HeaderTextKey"), 0, ""), 0, 0)
                db.AddParameter("@FooterTextKey", OverrideBlank(po("FooterTextKey"), 0, ""), 0, 0)
                db.AddParameter("@ApprovedByKey", DBValue(po("ApprovedByKey")), 0, 0)
                db.AddParameter("@CreatedByKey", DBValue(po("CreatedByKey")), 0, 0)
                db.AddParameter("@CompanyMediaKey", OverrideBlank(po("CompanyMediaKey"), 0, ""), 0, 0)
                db.AddParameter("@MediaEstimateKey", OverrideBlank(po("MediaEstimateKey"), 0, ""), 0, 0)
                db.AddParameter("@OrderDisplayMode", OverrideBlank(po("OrderDisplayMode"), 0, ""), 0, 0)
                db.AddParameter("@BillAt", OverrideBlank(po("BillAt"), 0, ""), 0, 0)
                db.AddParameter("@SalesTaxKey", OverrideBlank(po("SalesTaxKey"), 0, ""), 0, 0)
                db.AddParameter("@SalesTax2Key", OverrideBlank(po("SalesTax2Key"), 0, ""), 0, 0)
                db.AddParameter("@FlightStartDate", DBDateValue(po("FlightStartDate"), False), 0, 0)
                db.AddParameter("@FlightEndDate", DBDateValue(po("FlightEndDate"), False), 0, 0)
                db.AddParameter("@FlightInterval", OverrideBlank(po("FlightInterval"), 0, ""), 0, 0)
                db.AddParameter("@PrintClientOnOrder", OverrideBlank(po("PrintClientOnOrder"), 0, ""), 0, 0)
                db.AddParameter("@PrintTraffic", OverrideBlank(po("PrintTraffic"), 0, ""), 0, 0)
                db.AddParameter("@GLCompanyKey", OverrideBlank(po("GLCompanyKey"), 0, ""), 0, 0)
                db.AddParameter("@CompanyAddressKey", DBValue(po("CompanyAddressKey"), 0), 0, 0)
                ' SkipLineValidation is always sent as 1 by this header save, whatever the client
                ' supplies.
                db.AddParameter("@SkipLineValidation", 1, 0, 0)
                db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, Me.userKey, 0, 0)
                db.AddParameter("@Emailed", DBValue(OverrideBlank(po("Emailed"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaWorksheetKey", DBValue(OverrideBlank(po("MediaWorksheetKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@InternalID", DBValue(OverrideBlank(po("InternalID"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaPrintSpaceKey", DBValue(OverrideBlank(po("MediaPrintSpaceKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaPrintPositionKey", DBValue(OverrideBlank(po("MediaPrintPositionKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@CompanyMediaPrintContractKey", DBValue(OverrideBlank(po("CompanyMediaPrintContractKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaUnitTypeKey", DBValue(OverrideBlank(po("MediaUnitTypeKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@CompanyMediaRateCardKey", DBValue(OverrideBlank(po("CompanyMediaRateCardKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaPrintSpaceID", DBValue(OverrideBlank(po("MediaPrintSpaceID"))), 0, 0)
                db.AddParameter("@MediaMarketKey", DBValue(OverrideBlank(po("MediaMarketKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaPrintPositionID", DBValue(OverrideBlank(po("MediaPrintPositionID"))), 0, 0)
                db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(po("CurrencyID"), "")), 0, 0)
                ' A blank rate defaults to 1.0, and the parameter is declared Decimal with 24 and
                ' 7 as its trailing arguments; @PExchangeRate below follows the same rule.
                db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(po("ExchangeRate"), 1.0, "", 6), 24, 7) ' Currency Decimal Rule MAE3-6868
                db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(po("PCurrencyID"), "")), 0, 0)
                db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(po("PExchangeRate"), 1.0, "", 6), 24, 7) ' Currency Decimal Rule MAE3-6868
                db.AddParameter("@PlacementTag", DBValue(OverrideBlank(po("PlacementTag"))), 0, 0)
                db.AddParameter("@Description", DBValue(OverrideBlank(po("Description"), "")), 0, 0)
                db.AddParameter("@MediaAffiliateKey", DBValue(OverrideBlank(po("MediaAffiliateKey"), 0, "")), 0, 0)
                db.AddParameter("@BillingBase", DBValue(OverrideBlank(po("BillingBase"), 0, ""), 0), 0, 0)
                db.AddParameter("@BillingAdjPercent", DBValue(OverrideBlank(po("BillingAdjPercent"), 0.0, "", 2)), 0, 0)
                db.AddParameter("@BillingAdjBase", DBValue(OverrideBlank(po("BillingAdjBase"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaCategoryKey", DBValue(OverrideBlank(po("MediaCategoryKey"), 0, ""), 0), 0, 0)
                db.AddParameter("@MediaWorksheetDemoKey", DBValue(OverrideBlank(po("MediaWorksheetDemoKey"), 0, ""), 0), 0, 0)
                ' This flag is read from parms rather than from the order object.
                db.AddParameter("@AllowDuplicatePONumber", OverrideBlank(parms("AllowDuplicatePONumber"), 0, ""), 0, 0)

                db.ExecNonQuery("sptPurchaseOrderUpdate")

                ' The procedure returns the saved key on success or a non-positive code on
                ' failure. It is sent back as "key" either way, so the client also sees the code.
                PurchaseOrderKey = db.ReturnValue
                response("key") = PurchaseOrderKey

                If PurchaseOrderKey <= 0 Then

                    ' Return codes -1 to -10 map to message codes 320 lower, for example -3 to
                    ' -323, while -11 maps to -335. Any other non-positive value, including 0,
                    ' adds no error, but all follow-up steps are still skipped.
                    Select Case PurchaseOrderKey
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
                        Case -11
                            appendError("-335", "row", "", "")
                    End Select

                Else

                    ' The recalculation uses the key returned by the save, not the one sent by the
                    ' client.
                    If refreshLines = 1 Then

                        db.RemoveParameters(False)

                        db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey, 0, 0)

                        db.ExecNonQuery("sptPurchaseOrderRecalcAmounts")

                    End If

                    If refreshRates = 1 Then

                        db.RemoveParameters(False)

                        db.AddParameter("@Entity", "tPurchaseOrder", 0, 0)
                        db.AddParameter("@EntityKey", PurchaseOrderKey, 0, 0)

                        db.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")

                    End If

                    ' Keys 1 and 2 hold the capitalised action passed to LogEvent, and keys 3 and
                    ' 4 hold the lower-case word used in the message text, hence action + 2 below.
                    actionDesc.Add(1, "Updated")
                    actionDesc.Add(2, "Inserted")
                    actionDesc.Add(3, "updated")
                    actionDesc.Add(4, "inserted")

                    ' Example: an incoming key of 0 gives action 2, so the event is logged as
                    ' "Inserted" and the message ends "was inserted"; an existing key gives
                    ' "Updated" and "was updated".
                    action = 1
                    If OverrideBlank(po("PurchaseOrderKey"), 0, "") = 0 Then action = 2

                    logMsg = getOrderType(OverrideBlank(po("POKind"), 0, "")) & " was " & actionDesc(action + 2)
                    ' When a number is supplied, it is placed after the order type, giving for
                    ' example "<type> 1001 was updated" instead of "<type> was updated".
                    If OverrideBlank(po("PurchaseOrderNumber"), "") <> "" Then logMsg = getOrderType(OverrideBlank(po("POKind"), 0, "")) & " " & po("PurchaseOrderNumber") & " was " & actionDesc(action + 2)

                    Logger.LogEvent(CompanyKey, UserKey, getOrderType(OverrideBlank(po("POKind"), 0, "")), PurchaseOrderKey, actionDesc(action), OverrideBlank(po("ProjectKey"), 0, ""), logMsg, OverrideBlank(po("PurchaseOrderNumber")), OverrideBlank(po("VendorID"), ""), 0)

                    Me.POUpdatedRTN(PurchaseOrderKey, False)

                    ' Address and delivery fields are written by a separate procedure, so they are
                    ' saved only after the header save has returned a positive key.
                    db.RemoveParameters(False)

                    db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey, 0, 0)
                    db.AddParameter("@Address1", DBValue(po("Address1")), 0, 0)
                    db.AddParameter("@Address2", DBValue(po("Address2")), 0, 0)
                    db.AddParameter("@Address3", DBValue(po("Address3")), 0, 0)
                    db.AddParameter("@City", DBValue(po("City")), 0, 0)
                    db.AddParameter("@State", DBValue(po("State")), 0, 0)
                    db.AddParameter("@PostalCode", DBValue(po("PostalCode")), 0, 0)
                    db.AddParameter("@Country", DBValue(po("Country")), 0, 0)
                    db.AddParameter("@DeliveryInstructions", DBValue(po("DeliveryInstructions")), 0, 0)
                    db.AddParameter("@SpecialInstructions", DBValue(po("SpecialInstructions")), 0, 0)
                    db.AddParameter("@DeliverTo1", DBValue(po("DeliverTo1")), 0, 0)
                    db.AddParameter("@DeliverTo2", DBValue(po("DeliverTo2")), 0, 0)
                    db.AddParameter("@DeliverTo3", DBValue(po("DeliverTo3")), 0, 0)
                    db.AddParameter("@DeliverTo4", DBValue(po("DeliverTo4")), 0, 0)
                    db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, Me.userKey, 0, 0)

                    db.ExecNonQuery("sptPurchaseOrderAddressUpdate")

                    ' A failed address update only adds an error; it does not stop the custom
                    ' field step that follows.
                    If db.ReturnValue < 0 Then

                        Select Case db.ReturnValue

                            Case -1
                                appendError("Vendor Address information cannot be updated when the order is applied to a vendor invoice.", "row", "", "")
                            Case -2
                                appendError("Vendor Address information cannot be updated when the order is closed.", "row", "", "")
                            Case Else
                                appendError("Vendor Address information cannot be updated, error: " & db.ReturnValue, "row", "", "")

                        End Select

                    End If

                    ' CUSTOM FIELD
                    If po("CF") IsNot Nothing Then
                        ' Custom fields are saved against "PO_Header" only when validate returns
                        ' True; a failed validation adds no error here.
                        Dim CFM As CFManager = New CFManager
                        'But first lets validate the information
                        If CFM.validate(po("CF"), False) = True Then
                            'Since everything is valid let's move on to updating everything
                            CFM.save(po("CF"), "PO_Header", PurchaseOrderKey, Me.UserKey)
                        End If
                    End If

                End If

            Catch ex As Exception

                ' Any exception from the update chain lands here, and every step after the failing
                ' one is skipped; the message is added as a row error.
                PurchaseOrderKey = -9999

                appendError(ex.Message, "row", "", "")

            End Try

            ' Example: unchanged tax keys with a changed exchange rate give 0 + 1, so the client
            ' is told to reload the lines.
            If (refreshLines + refreshRates) > 0 Then
                response("refreshLines") = 1
            Else
                response("refreshLines") = 0
            End If

            ' This block sits outside the Try, so it runs whether or not the save succeeded.
            Dim POApproverLowerLimit As Boolean = OverrideBlank(parms("POApproverLowerLimit"), False, "")

            ' refreshRates can only be 1 for an existing order, so the key read from po here
            ' equals poKey.
            If POApproverLowerLimit And refreshRates = 1 Then

                updateSelnorexApprover(OverrideBlank(po("PurchaseOrderKey"), 0, ""))

                ' ApprovedByKey

                db.RemoveParameters(False)

                db.AddParameter("@poKey", poKey, 0, 0)

                ' Reads back the approver stored on the order so the client can show its key and a
                ' name built from first and last name joined by a space.
                poSql = "select u.UserKey, u.FirstName + ' ' + u.LastName as UserName from tUser u (nolock) "
                poSql += "inner join tPurchaseOrder po (nolock) on po.ApprovedByKey = u.UserKey where po.PurchaseOrderKey = @poKey"

                poRow = db.ExecuteDataRow(CommandType.Text, poSql)

                ' With no approver set, the inner join returns no row and neither field is added
                ' to the response.
                If db.Populated Then
                    response("ApprovedByKey") = OverrideNull(poRow("UserKey"), 0)
                    response("ApprovedByName") = OverrideNull(poRow("UserName"), "")
                End If

            End If

            Return setResponse()

        End Function

#End Region

    End Class

End Namespace
