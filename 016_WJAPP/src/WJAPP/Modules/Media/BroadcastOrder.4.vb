' Saves the header of a broadcast purchase order sent from the client as an ASObject, and tells
' the client what it must reload afterwards. updateHeader first validates the request and checks
' edit access. For an existing order it compares the incoming values with the stored row to decide
' which follow-up refreshes are needed. It then saves through sptPurchaseOrderUpdate, and on
' success runs the amount and exchange-rate recalculations, logs the event, saves the delivery
' address and custom fields. All database steps share the one db object, so each call clears its
' parameters before adding new ones.
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPP.Globalization
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank
Imports WJAPP.Modules.AccountsReceivable.Converters

Namespace WJAPP.Modules.Media

    Partial Public Class BroadcastOrder
        Inherits RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region " Public Methods "

#Region "Order Tasks"

        Public Function updateHeader(ByVal request As ASObject) As ASObject
            ' When initialization fails, the response already built by initRequest is returned
            ' unchanged and nothing is read from parms.
            If Not initRequest(request, True) Then
                Return response
            End If
            Dim PurchaseOrder As ASObject = DirectCast(parms("PurchaseOrder"), ASObject)
            ' A blank or missing key becomes 0, which is treated as a new order: change detection
            ' is skipped and the log later says "inserted".
            Dim PurchaseOrderKey As Long = OverrideBlank(PurchaseOrder("PurchaseOrderKey"), 0, "")

            ' For a new order the access check is made with key 0 against tPurchaseOrder and the
            ' media_editbc right.
            If Not checkAccess("tPurchaseOrder", PurchaseOrderKey, "media_editbc") Then
                Return setResponseAccessDenied()
            End If

            ' The Integer flags are summed later, so each holds only 0 or 1; all start at 0 or
            ' False.
            Dim RefreshOrderLines As Integer
            Dim RefreshTax As Integer
            Dim RefreshEstimateRecipients As Integer
            Dim ClearMaterialsSent As Boolean
            Dim UpdateMaterialsSent As Boolean
            Dim RefreshAllLines As Integer
            ' Return value of sptPurchaseOrderUpdate: the saved order key when positive, an error
            ' code when zero or negative.
            Dim ret As Long
            Dim clientLogMessage As String = ""


            ' Only existing orders are compared with the stored row; for inserts every refresh
            ' flag stays 0, so refreshLines is returned as 0.
            If PurchaseOrderKey > 0 Then
                'Check If Current are updating tax and  exchange rate
                Dim xSQL As String = "select SalesTaxKey, SalesTax2Key, ExchangeRate, CompanyMediaKey, MaterialsSent from tPurchaseOrder (nolock) where PurchaseOrderKey = " & PurchaseOrderKey
                ' Clears parameters left on the shared db object by earlier calls, since this text
                ' query uses none.
                db.RemoveParameters()
                Dim recOMOrder As DataRow
                recOMOrder = db.ExecuteDataRow(CommandType.Text, xSQL)
                ' If no stored row is found, all flags keep their defaults, as for a new order.
                If db.Populated Then
                    ' A changed primary or secondary sales tax key means stored amounts must be
                    ' recalculated after the save.
                    If Not OverrideBlank(PurchaseOrder("SalesTaxKey"), 0, "") = OverrideNull(recOMOrder("SalesTaxKey"), 0) Then
                        RefreshTax = 1
                    End If
                    If Not OverrideBlank(PurchaseOrder("SalesTax2Key"), 0, "") = OverrideNull(recOMOrder("SalesTax2Key"), 0) Then
                        RefreshTax = 1
                    End If
                    ' The same extra argument 7 is passed on both sides so the sent and stored
                    ' rates go through the same conversion before comparing; a difference triggers
                    ' the exchange-rate refresh on the lines.
                    If Not OverrideBlank(PurchaseOrder("ExchangeRate"), 0, "", 7) = OverrideNull(recOMOrder("ExchangeRate"), 0, 7) Then
                        RefreshOrderLines = 1
                    End If
                    ' A changed CompanyMediaKey makes the client reload both lines and estimate
                    ' recipients.
                    If Not OverrideBlank(PurchaseOrder("CompanyMediaKey"), 0, "") = OverrideNull(recOMOrder("CompanyMediaKey"), 0) Then
                        RefreshEstimateRecipients = 1
                    End If
                    ' ClearMaterialsSent is True only for a 1-to-0 change. Example: stored 1, sent
                    ' 0 gives ClearMaterialsSent True. Both branches set RefreshAllLines to 1, so
                    ' a found stored row always yields refreshLines 1.
                    If PurchaseOrder("MaterialsSent") = 0 And OverrideNull(recOMOrder("MaterialsSent"), 0) = 1 Then
                        ClearMaterialsSent = True
                        RefreshAllLines = 1
                    Else
                        ClearMaterialsSent = False
                        RefreshAllLines = 1
                    End If
                    ' UpdateMaterialsSent is True only for a 0-to-1 change. Example: stored 0,
                    ' sent 1 gives UpdateMaterialsSent True and ClearMaterialsSent False.
                    If PurchaseOrder("MaterialsSent") = 1 And OverrideNull(recOMOrder("MaterialsSent"), 0) = 0 Then
                        UpdateMaterialsSent = True
                    Else
                        UpdateMaterialsSent = False
                        RefreshAllLines = 1
                    End If
                End If
            End If

            Dim OrderDisplayMode As Long = OverrideBlank(PurchaseOrder("OrderDisplayMode"), 0, "")
            ' A blank or 0 display mode is saved as 2.
            If OrderDisplayMode = 0 Then
                OrderDisplayMode = 2
            End If
            Dim PrintOption As Long = OverrideBlank(PurchaseOrder("PrintOption"), 0, "")
            ' A blank or 0 print option is saved as 1.
            If PrintOption = 0 Then
                PrintOption = 1
            End If
            Try
                db.RemoveParameters()
                db.AddParameter("@PurchaseOrderKey", OverrideBlank(PurchaseOrder("PurchaseOrderKey"), 0, ""))
                db.AddParameter("@POKind", OverrideBlank(PurchaseOrder("POKind"), 0, ""))
                db.AddParameter("@PurchaseOrderTypeKey", OverrideBlank(PurchaseOrder("PurchaseOrderTypeKey"), 0, ""))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@PurchaseOrderNumber", DBValue(PurchaseOrder("PurchaseOrderNumber")))
                db.AddParameter("@VendorKey", OverrideBlank(PurchaseOrder("VendorKey"), 0, ""))
                db.AddParameter("@ProjectKey", OverrideBlank(PurchaseOrder("ProjectKey"), 0, ""))
                db.AddParameter("@TaskKey", OverrideBlank(PurchaseOrder("TaskKey"), 0, ""))
                db.AddParameter("@ItemKey", OverrideBlank(PurchaseOrder("ItemKey"), 0, ""))
                db.AddParameter("@ClassKey", OverrideBlank(PurchaseOrder("ClassKey"), 0, ""))
                db.AddParameter("@Contact", DBValue(PurchaseOrder("Contact")))
                db.AddParameter("@PODate", DBValue(PurchaseOrder("PODate")))
                db.AddParameter("@DueDate", DBValue(PurchaseOrder("DueDate")))
                db.AddParameter("@OrderedBy", DBValue(PurchaseOrder("OrderedBy")))
                db.AddParameter("@Printed", OverrideBlank(PurchaseOrder("Printed"), 0, ""))
                db.AddParameter("@PrintOption", PrintOption)
                db.AddParameter("@Downloaded", OverrideBlank(PurchaseOrder("Downloaded"), 0, ""))
                db.AddParameter("@CustomFieldKey", OverrideBlank(PurchaseOrder("CustomFieldKey"), 0, ""))
                db.AddParameter("@HeaderTextKey", OverrideBlank(PurchaseOrder("HeaderTextKey"), 0, ""))
                db.AddParameter("@FooterTextKey", OverrideBlank(PurchaseOrder("FooterTextKey"), 0, ""))
                db.AddParameter("@ApprovedByKey", DBValue(PurchaseOrder("ApprovedByKey")))
                db.AddParameter("@CreatedByKey", DBValue(PurchaseOrder("CreatedByKey")))
                db.AddParameter("@CompanyMediaKey", OverrideBlank(PurchaseOrder("CompanyMediaKey"), 0, ""))
                db.AddParameter("@MediaEstimateKey", OverrideBlank(PurchaseOrder("MediaEstimateKey"), 0, ""))
                db.AddParameter("@OrderDisplayMode", OrderDisplayMode)
                db.AddParameter("@BillAt", OverrideBlank(PurchaseOrder("BillAt"), 0, ""))
                db.AddParameter("@SalesTaxKey", OverrideBlank(PurchaseOrder("SalesTaxKey"), 0, ""))
                db.AddParameter("@SalesTax2Key", OverrideBlank(PurchaseOrder("SalesTax2Key"), 0, ""))
                db.AddParameter("@FlightStartDate", DBDateValue(PurchaseOrder("FlightStartDate")))
                db.AddParameter("@FlightEndDate", DBDateValue(PurchaseOrder("FlightEndDate")))
                db.AddParameter("@FlightInterval", OverrideBlank(PurchaseOrder("FlightInterval"), 0, ""))
                db.AddParameter("@PrintClientOnOrder", OverrideBlank(PurchaseOrder("PrintClientOnOrder"), 0, ""))
                db.AddParameter("@PrintTraffic", OverrideBlank(PurchaseOrder("PrintTraffic"), 0, ""))
                db.AddParameter("@GLCompanyKey", OverrideBlank(PurchaseOrder("GLCompanyKey"), 0, ""))
                db.AddParameter("@CompanyAddressKey", DBValue(PurchaseOrder("CompanyAddressKey"), 0))
                ' Always sent as 1 from this header save.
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
                ' A blank exchange rate is saved as 1.0; the same default applies to PExchangeRate
                ' below.
                db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(PurchaseOrder("ExchangeRate"), 1.0, "", 6), 24, 7)
                db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(PurchaseOrder("PCurrencyID"), "")))
                db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(PurchaseOrder("PExchangeRate"), 1.0, "", 6), 24, 7)
                db.AddParameter("@PlacementTag", DBValue(OverrideBlank(PurchaseOrder("PlacementTag"))))
                db.AddParameter("@Description", DBValue(OverrideBlank(PurchaseOrder("Description"), "")))
                db.AddParameter("@MediaAffiliateKey", DBValue(OverrideBlank(PurchaseOrder("MediaAffiliateKey"), 0, "")))
                db.AddParameter("@BillingBase", DBValue(OverrideBlank(PurchaseOrder("BillingBase"), 0, ""), 0))
                db.AddParameter("@BillingAdjPercent", DBValue(OverrideBlank(PurchaseOrder("BillingAdjPercent"), 0, "", 2)))
                db.AddParameter("@BillingAdjBase", DBValue(OverrideBlank(PurchaseOrder("BillingAdjBase"), 0, ""), 0))
                db.AddParameter("@MediaCategoryKey", DBValue(OverrideBlank(PurchaseOrder("MediaCategoryKey"), 0, ""), 0))
                db.AddParameter("@MediaWorksheetDemoKey", DBValue(OverrideBlank(PurchaseOrder("MediaWorksheetDemoKey"), 0, ""), 0))
                db.AddParameter("@MaterialsSent", OverrideBlank(PurchaseOrder("MaterialsSent"), 0, ""))
                ' Read from the top-level request parameters rather than from the PurchaseOrder
                ' object.
                db.AddParameter("@AllowDuplicatePONumber", OverrideBlank(parms("AllowDuplicatePONumber"), 0, ""))
                db.ExecNonQuery("sptPurchaseOrderUpdate")
                ret = db.ReturnValue
                ' The key is returned even when it is an error code, so the client receives the
                ' raw result in both cases.
                response("key") = ret
                If ret <= 0 Then
                    ' Codes -1 to -10 map to message codes 320 lower. Example: ret -4 gives
                    ' "-324". Zero and any other negative value add no error, and none of the
                    ' follow-up steps run.
                    Select Case ret
                        Case -1
                            appendError("-321")
                        Case -2
                            appendError("-322")
                        Case -3
                            appendError("-323")
                        Case -4
                            appendError("-324")
                        Case -5
                            appendError("-325")
                        Case -6
                            appendError("-326")
                        Case -8
                            appendError("-328")
                        Case -7
                            appendError("-327")
                        Case -9
                            appendError("-329")
                        Case -10
                            appendError("-330")
                        Case Else
                    End Select
                Else
                    ' The follow-ups use ret rather than the incoming key, so they also work for a
                    ' newly inserted order.
                    If RefreshTax = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@PurchaseOrderKey", ret)
                        db.ExecNonQuery("sptPurchaseOrderRecalcAmounts")
                    End If
                    ' Rewrites the exchange rate on the order's lines when the header rate
                    ' changed.
                    If RefreshOrderLines = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@Entity", "tPurchaseOrder")
                        db.AddParameter("@EntityKey", ret)
                        db.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
                    End If

                    ' The wording depends on the incoming key, not on ret. Example: incoming key 0
                    ' and ret 5012 gives "inserted".
                    Dim updatedInserted As String = IIf(OverrideBlank(PurchaseOrder("PurchaseOrderKey"), 0, "") > 0, "updated", "inserted")
                    Dim UpdatedInsertedCaption As String = IIf(OverrideBlank(PurchaseOrder("PurchaseOrderKey"), 0, "") > 0, "Updated", "Inserted")
                    clientLogMessage = "Broadcast Order was " & updatedInserted
                    ' When the order number is non-blank it is included. Example: "Broadcast Order
                    ' 1001 was updated".
                    If Not OverrideBlank(PurchaseOrder("PurchaseOrderNumber"), "") = "" Then
                        clientLogMessage = "Broadcast Order " & PurchaseOrder("PurchaseOrderNumber") & " was " & updatedInserted
                    End If
                    clevel.LogEvent(companyKey, userKey, "Broadcast Order", ret, UpdatedInsertedCaption, _
                              OverrideBlank(PurchaseOrder("ProjectKey"), 0, ""), _
                              clientLogMessage, _
                              OverrideBlank(PurchaseOrder("PurchaseOrderNumber")), OverrideBlank(PurchaseOrder("VendorID"), ""))
                    POUpdatedRTN(ret)
                    'update address information
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderKey", ret)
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
                    ' Return values other than -1 and -2 are reported with the raw code in the
                    ' message.
                    If db.ReturnValue < 0 Then
                        Select Case db.ReturnValue
                            Case -1
                                appendError("Vendor Address information cannot be updated when the order is applied to a vendor invoice.")
                            Case -2
                                appendError("Vendor Address information cannot be updated when the order is closed.")
                            Case Else
                                appendError("Vendor Address information cannot be updated, error: " & db.ReturnValue)
                        End Select
                    End If


                    'updae custom fields
                    If Not PurchaseOrder("CF") Is Nothing Then
                        ' Custom fields are saved against the "PO_Header" entity and the saved key
                        ' only when validation passes; a failed validation adds no error here.
                        Dim cm As New CFManager
                        If cm.validate(PurchaseOrder("CF")) Then
                            cm.save(PurchaseOrder("CF"), "PO_Header", ret, userKey)
                        End If
                    End If

                End If
            Catch ex As Exception
                ' Any exception in the save or follow-ups becomes an error message. The refresh
                ' flags below were set before the save, so they are still returned.
                appendError(ex.Message)
            End Try

            ' Example: only the tax key changed, so RefreshTax is 1 and refreshLines is 1. The
            ' materials-sent flags are sent only in this case.
            If RefreshOrderLines + RefreshTax + RefreshEstimateRecipients + RefreshAllLines > 0 Then
                response("refreshLines") = 1
                response("clearMaterialsSent") = ClearMaterialsSent
                response("updateMaterialsSent") = UpdateMaterialsSent
            Else
                response("refreshLines") = 0
            End If
            ' Recipients are reloaded only when CompanyMediaKey differed from the stored value.
            If RefreshEstimateRecipients > 0 Then
                response("refreshRecipients") = 1
            Else
                response("refreshRecipients") = 0
            End If

            ' Returns the response with the key, any appended errors and the refresh flags.
            Return setResponse()
        End Function

#End Region

#End Region


    End Class

End Namespace
