' Handles two kinds of Strata data-exchange requests and writes each reply to
' Response.OutputStream. UpdatePrintOrders reads one print order element and drives three stored
' procedures in sequence. The estimate goes to sptStrataMediaEstimateUpdate, and only a
' non-negative result lets the header go to sptStrataPrintOrderHeader. Only a non-negative header
' result becomes the purchase order key that every LineItems child is sent with to
' sptStrataPrintOrderDetail. Negative results and exceptions become numbered Error or Warning
' elements appended to xResponse, while mbSuccessful records whether any step failed.
' GetPrintInvoices runs sptStrataInvoiceList for a company and writes the resulting dataset as
' XML. Both methods share mlCompanyKey and the same d object, so each procedure call first runs
' RemoveParameters and then adds its own parameters.
Imports System.Data.SqlClient
Imports System.Linq
Imports MELVOTRO
Imports System.Xml
Imports System.IO
Imports WJRpt
Imports System.Drawing.Imaging

Namespace WJAPP.Modules.DataExchange
Partial Class strata
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Imports or updates one print order as a chain of three dependent steps: estimate, order
    ''' header, then line items. A failure in one step prevents the later steps, except at line item
    ''' level, where each item is tried on its own. Every path ends by saving xResponseDoc to the
    ''' response exactly once, either in a Catch block just before Exit Sub or at the end of the
    ''' method.
    ''' </summary>
    Private Sub UpdatePrintOrders(ByVal xRequest As XmlElement)

        ' 05/20/19 - Add StrataVersion as a parameter.

        ' Strata PrintOrder xml file is built for importing print orders from a custom Strata Estimate apx file

        mbSuccessful = True

        ' Both keys come from attributes of the request element, not of the print order. They are
        ' stored in the fields so they can be passed later as @OwnerCompanyKey and @UserKey.
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        mlUserKey = xRequest.GetAttribute("UserKey")

        ' Only FirstChild is read, so each request carries one print order, and any sibling print
        ' orders are not processed.
        Dim xPrintOrder As XmlNode = xRequest.FirstChild
        Dim xLineItems As XmlNode
        Dim xLineItem As XmlNode
        Dim lPurchaseOrderKey As Long
        Dim i As Int16

        ' These IDs are captured once, before any call, so the error texts in every later step can
        ' quote them. For example, header code -3 quotes sProjectNumberParam even though the
        ' header call never reads Est-ProjectNumber itself.
        Dim sClientIDParam As String = dbNode(xPrintOrder, "Est-ClientID")
        Dim sStationIDParam As String = dbNode(xPrintOrder, "StationID")
        Dim sEstimateIDParam As String = dbNode(xPrintOrder, "Est-EstimateID")
        Dim sProjectNumberParam As String = dbNode(xPrintOrder, "Est-ProjectNumber")
        Dim sTaskIDParam As String = dbNode(xPrintOrder, "Est-TaskID")
        Dim sClassIDParam As String = dbNode(xPrintOrder, "Est-ClassID")
        Dim sGLCompanyIDParam As String = dbNode(xPrintOrder, "Est-GLCompanyID")
        Dim sOfficeIDParam As String = dbNode(xPrintOrder, "Est-OfficeID")

        d.RemoveParameters()
        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
        d.AddParameter("@MediaEstimateKey", u.DBValue(""))
        d.AddParameter("@LinkID", u.DBValue(dbNode(xPrintOrder, "Est-LinkID")))
        d.AddParameter("@ClientID", u.DBValue(dbNode(xPrintOrder, "Est-ClientID")))
        d.AddParameter("@EstimateID", u.DBValue(dbNode(xPrintOrder, "Est-EstimateID")))
        d.AddParameter("@EstimateName", u.DBValue(dbNode(xPrintOrder, "Est-EstimateName")))
        d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xPrintOrder, "Est-FlightStartDate")))
        d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xPrintOrder, "Est-FlightEndDate")))
        d.AddParameter("@ProjectNumber", u.DBValue(dbNode(xPrintOrder, "Est-ProjectNumber")))
        d.AddParameter("@TaskID", u.DBValue(dbNode(xPrintOrder, "Est-TaskID")))
        d.AddParameter("@EstimateType", u.DBValue(dbNode(xPrintOrder, "Est-EstimateType")))
        d.AddParameter("@ClassID", u.DBValue(dbNode(xPrintOrder, "Est-ClassID")))
        d.AddParameter("@ClientProductLinkID", u.DBValue(dbNode(xPrintOrder, "Est-ClientProductLinkID")))
        d.AddParameter("@ClientProductName", u.DBValue(dbNode(xPrintOrder, "Est-ClientProductName")))
        d.AddParameter("@ClientDivisionLinkID", u.DBValue(dbNode(xPrintOrder, "Est-ClientDivisionLinkID")))
        d.AddParameter("@ClientDivisionName", u.DBValue(dbNode(xPrintOrder, "Est-ClientDivisionName")))
        d.AddParameter("@GLCompanyID", u.DBValue(dbNode(xPrintOrder, "Est-GLCompanyID")))
        d.AddParameter("@OfficeID", u.DBValue(dbNode(xPrintOrder, "Est-OfficeID")))

        ' If the estimate call throws, error 81 with the estimate ID and the exception text is
        ' saved to the response and the method stops. mbSuccessful is not cleared on this path,
        ' but the final success Message is never reached.
        Try
            d.ExecNonQuery("sptStrataMediaEstimateUpdate") 'create media estimate
        Catch ex As Exception
            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "81 - Error on Estimate " & u.XMLGetNodeValue(xPrintOrder, "Est-EstimateID") & " " & ex.Message)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' A negative result selects a numbered error that names the failing estimate value. For
        ' example, -4 gives error 85 quoting sTaskIDParam, and -12 gives 134 quoting
        ' sGLCompanyIDParam. A negative code that is not listed adds no element but still clears
        ' mbSuccessful, and in every negative case the header and line items are skipped.
        If d.ReturnValue < 0 Then
            mbSuccessful = False
            Select Case d.ReturnValue
                Case -1
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "82 - The Client, '" & sClientIDParam & "', for estimate '" & sEstimateIDParam & "' could not be found.")
                Case -2
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "83 - The estimate '" & sEstimateIDParam & "' could not be updated because the specified project number '" & sProjectNumberParam & "' was not found or the current status does not allow purchasing activity")
                Case -3
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "84 - The estimate '" & sEstimateIDParam & "' could not be updated because an estimate with this ID already exists")
                Case -4
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "85 - The estimate '" & sEstimateIDParam & "' could not be updated because Task ID '" & sTaskIDParam & "' was not found for the specified project.")
                Case -5
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "116 - The estimate '" & sEstimateIDParam & "' could not be updated because the Class ID '" & sClassIDParam & "' was not valid.")
                Case -6
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "117 - The estimate '" & sEstimateIDParam & "' could not be updated because a Class ID is required.")
                Case -7
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "129 - The estimate '" & sEstimateIDParam & "' could not be updated because the Company ID '" & sGLCompanyIDParam & "' was not valid.")
                Case -8
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "130 - The estimate '" & sEstimateIDParam & "' could not be updated because a Company ID is required.")
                Case -9
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "131 - The estimate '" & sEstimateIDParam & "' could not be updated because the Office ID '" & sOfficeIDParam & "' was not valid.")
                Case -10
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "132 - The estimate '" & sEstimateIDParam & "' could not be updated because a Office ID is required.")
                Case -11
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "133 - The Company ID for estimate '" & sEstimateIDParam & "' cannot be changed once it has transactions entered against it.")
                Case -12
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "134 - The Company ID for estimate '" & sEstimateIDParam & "' does not match the Company ID '" & sGLCompanyIDParam & "' on the Project.")
                Case -13
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "135 - The Office ID for estimate '" & sEstimateIDParam & "' does not match the Office ID '" & sOfficeIDParam & "' on the Project.")
            End Select
        Else

            ' These two values are read only on the success path because only the header and
            ' detail error texts quote them.
            Dim sPurchaseOrderNumberParam As String = dbNode(xPrintOrder, "PurchaseOrderNumber")
            Dim sVendorIDParam As String = dbNode(xPrintOrder, "VendorID")

            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
            d.AddParameter("@UserKey", mlUserKey)
            d.AddParameter("@PurchaseOrderNumber", u.DBValue(dbNode(xPrintOrder, "PurchaseOrderNumber")))
            ' RevisionNumber goes through OverrideBlank with 0 and an empty string as extra
            ' arguments, unlike the plain DBValue wrapping used for most of the other header
            ' fields.
            d.AddParameter("@RevisionNumber", u.OverrideBlank(dbNode(xPrintOrder, "RevisionNumber"), 0, ""))
            d.AddParameter("@LinkID", u.DBValue(dbNode(xPrintOrder, "LinkID")))
            d.AddParameter("@VendorID", u.DBValue(dbNode(xPrintOrder, "VendorID")))
            d.AddParameter("@PublicationID", dbNode(xPrintOrder, "PublicationID")) 'might be blank or a number
            ' The estimate link is read from the print order's own EstimateID node, not the
            ' Est-EstimateID node that was sent to the estimate procedure.
            d.AddParameter("@EstimateLinkID", u.DBValue(dbNode(xPrintOrder, "EstimateID")))
            d.AddParameter("@ItemLinkID", u.DBValue(dbNode(xPrintOrder, "MediaItemID")))
            d.AddParameter("@SpecialInstructions", u.DBValue(dbNode(xPrintOrder, "Comments")))
            d.AddParameter("@PODate", u.DBValue(dbNode(xPrintOrder, "PODate")))
            d.AddParameter("@Address1", u.DBValue(dbNode(xPrintOrder, "Address1")))
            d.AddParameter("@Address2", u.DBValue(dbNode(xPrintOrder, "Address2")))
            d.AddParameter("@City", u.DBValue(dbNode(xPrintOrder, "City")))
            d.AddParameter("@State", u.DBValue(dbNode(xPrintOrder, "State")))
            d.AddParameter("@PostalCode", u.DBValue(dbNode(xPrintOrder, "PostalCode")))
            d.AddParameter("@Contact", u.DBValue(dbNode(xPrintOrder, "Contact")))
            d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xPrintOrder, "FlightStartDate")))
            d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xPrintOrder, "FlightEndDate")))
            d.AddParameter("@FlightInterval", u.DBValue(dbNode(xPrintOrder, "FlightInterval")))
            ' StrataVersion is an attribute of the request element rather than a node of the print
            ' order, and "0" is the value given to OverrideBlank alongside it.
            d.AddParameter("@StrataVersion", u.OverrideBlank(u.XMLGetAttrValue(xRequest, "StrataVersion"), "0"))

            ' An exception here produces an unnumbered error quoting the order's LinkID, then the
            ' response is saved and the method stops before any line items are sent.
            Try
                d.ExecNonQuery("sptStrataPrintOrderHeader") 'create the print order
            Catch ex As Exception
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Order " & u.XMLGetNodeValue(xPrintOrder, "LinkID") & " " & ex.Message)
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End Try

            ' Header codes map to errors 86 through 93 and 142 through 146. Code -101 means the
            ' order is approved and cannot be modified, and it sits among the other cases out of
            ' numeric order. As with the estimate step, any negative code stops the line items.
            If d.ReturnValue < 0 Then
                mbSuccessful = False
                Select Case d.ReturnValue
                    Case -1
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "86 - The vendor '" & sVendorIDParam & "' could not be found or is inactive.")
                    Case -2
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "87 - The estimate '" & sEstimateIDParam & "' could not be found.")
                    Case -3
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "88 - A project is required for Purchase Order Number '" & sPurchaseOrderNumberParam & "' and '" & sProjectNumberParam & "' could not be found.")
                    Case -4
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "89 - A Task is required for Purchase Order Number '" & sPurchaseOrderNumberParam & "' and '" & sTaskIDParam & "' could not be found.")
                    Case -5
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "90 - An Item is required for Purchase Order Number '" & sPurchaseOrderNumberParam & "' and could not be found.")
                    Case -6
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "91 - The specified project '" & sProjectNumberParam & "' for Purchase Order Number '" & sPurchaseOrderNumberParam & "' is set to a status that is closed to purchases.")
                    Case -7
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "92 - The client '" & sClientIDParam & "' could not be found for Purchase Order Number '" & sPurchaseOrderNumberParam & "'.")
                    Case -101
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "93 - The order, '" & sPurchaseOrderNumberParam & "', has been approved and can not be modified.")
                    Case -8
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "142 - The Purchase Order Number already exists '" & sPurchaseOrderNumberParam & "'.")
                    Case -9
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "143 - Make sure the Estimate '" & sEstimateIDParam & "' and Print Order '" & sPurchaseOrderNumberParam & "' belong to same GL Company.")
                    Case -10
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "144 - The Vendor ID'" & sVendorIDParam & "' is not valid for this GLCompany '" & sGLCompanyIDParam & "'.")
                    Case -11
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "145 - You can not modify a purchase order line for '" & sPurchaseOrderNumberParam & "' that has a vendor invoice applied.")
                    Case -12
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "146 - You can not modify a purchase order '" & sPurchaseOrderNumberParam & "' that has been closed.")
                End Select
            Else

                ' The non-negative header result is used as the purchase order key for every line
                ' item below, so a result of zero is treated as a valid key.
                lPurchaseOrderKey = d.ReturnValue


                ' Do PrintOrder Line Items
                xLineItems = xPrintOrder.SelectSingleNode("LineItems")
                ' An order with no LineItems node skips the detail step entirely and still counts
                ' as successful.
                If Not IsNothing(xLineItems) Then
                    ' Line items are visited by index in document order, and each one rebuilds its
                    ' parameter list from scratch before its own procedure call.
                    For i = 0 To xLineItems.ChildNodes.Count - 1
                        xLineItem = xLineItems.ChildNodes.Item(CInt(i))
                        d.RemoveParameters()
                        d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
                        d.AddParameter("@UserKey", mlUserKey)
                        d.AddParameter("@LinkID", u.DBValue(dbNode(xLineItem, "LinkID")))
                        ' Only StartDate is passed through ShortDate; Date1 and Date2 are sent as
                        ' SmallDateTime without it.
                        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xLineItem, "StartDate"))))
                        ' Quantity is added through AddParameterDec with 0.0 given to
                        ' OverrideBlank. The amount and percent fields below instead pass 0, an
                        ' empty string and 6 to OverrideBlank.
                        d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "Quantity"), 0.0)))
                        d.AddParameter("@Program", u.DBValue(dbNode(xLineItem, "Caption")))
                        d.AddParameter("@Comments", u.DBValue(dbNode(xLineItem, "Comments")))
                        d.AddParameter("@Date1", SqlDbType.SmallDateTime, u.DBValue(dbNode(xLineItem, "Date1")))
                        d.AddParameter("@Date2", SqlDbType.SmallDateTime, u.DBValue(dbNode(xLineItem, "Date2")))
                        d.AddParameter("@InteractiveAdUnitName", u.DBValue(dbNode(xLineItem, "InteractiveAdUnitName")))
                        d.AddParameter("@TotalGross", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalGross"), 0, "", 6)))
                        d.AddParameter("@TotalNet", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalNet"), 0, "", 6)))
                        d.AddParameter("@TotalClientGross", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalClientGross"), 0, "", 6)))
                        d.AddParameter("@TotalClientNet", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalClientNet"), 0, "", 6)))
                        d.AddParameter("@IlStatus", u.DBValue(dbNode(xLineItem, "IlStatus")))
                        d.AddParameter("@IlCost", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCost"), 0, "", 6)))
                        d.AddParameter("@IlNetPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlNetPercent"), 0, "", 6)))
                        ' CalCltNetType is handled with the same numeric arguments as the percent
                        ' fields around it.
                        d.AddParameter("@CalCltNetType", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "CalCltNetType"), 0, "", 6)))
                        d.AddParameter("@IlCltNetPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCltNetPercent"), 0, "", 6)))
                        d.AddParameter("@IlCltGrossPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCltGrossPercent"), 0, "", 6)))
                        d.AddParameter("@NetCost", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "NetCost"), 0, "", 6)))
                        d.AddParameter("@CltNet", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "CltNet"), 0, "", 6)))
                        ' The procedure call and the check of its result share one Try block, so
                        ' an exception from either ends the whole request rather than just this
                        ' line item.
                        Try
                            d.ExecNonQuery("sptStrataPrintOrderDetail") 'create or update the line item

                            ' A rejected line item does not stop the loop, so later items are
                            ' still sent. Codes -1 to -3 are reported as Warnings and the others
                            ' as Errors, yet every listed or unlisted negative code clears
                            ' mbSuccessful. Code -5 repeats the text of error 83, and -6 repeats
                            ' 91 without the project number.
                            If d.ReturnValue < 0 Then
                                mbSuccessful = False
                                Select Case d.ReturnValue
                                    Case -1
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "94 - The line item for Purchase Order Number '" & sPurchaseOrderNumberParam & "' could not be updated because it has been billed.")
                                    Case -2
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "95 - The line item for Purchase Order Number '" & sPurchaseOrderNumberParam & "' could not be updated because it is currently on an open billing worksheet")
                                    Case -3
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "127 - The line item for Purchase Order Number '" & sPurchaseOrderNumberParam & "' could not be updated because department is required and has not been set on the item.")
                                    Case -4
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - The line item for Purchase Order Number '" & sPurchaseOrderNumberParam & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.")
                                    Case -5
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "83 - The estimate '" & sEstimateIDParam & "' could not be updated because the specified project number '" & sProjectNumberParam & "' was not found or the current status does not allow purchasing activity")
                                    Case -6
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "91 - The specified project for Purchase Order Number '" & sPurchaseOrderNumberParam & "' is set to a status that is closed to purchases.")
                                    Case -30
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - The line item for Purchase Order Number '" & sPurchaseOrderNumberParam & "' could not be synced. The order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).")
                                End Select
                            End If
                        Catch ex As Exception
                            ' Only the bare exception text is appended here, with no number and no
                            ' order reference. The remaining line items are not attempted.
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                    Next
                End If
            End If
        End If

        ' The confirmation Message is added only when no step failed and the client version is at
        ' least MIN_POSITIVE_CLIENT_LOGGING_VERSION. Older clients get a response with no elements
        ' from this method when everything succeeds.
        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Estimate '" & sEstimateIDParam & "', for client '" & sClientIDParam & "', station '" & sStationIDParam & "' was created or updated")
        End If
        ' This save covers every path that did not already save and exit inside a Catch block,
        ' including the paths where a negative return code was reported.
        xResponseDoc.Save(Response.OutputStream)
    End Sub

    ''' <summary>
    ''' Lists print invoices for the company named in the request. The dataset from
    ''' sptStrataInvoiceList is written straight to the output and does not go through xResponseDoc.
    ''' No exception is caught here, so a failure propagates to the caller.
    ''' </summary>
    Private Sub GetPrintInvoices(ByVal xRequest As XmlElement)

        mlCompanyKey = xRequest.GetAttribute("CompanyKey")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        ' When LaterThanDate is blank, OverrideBlank is given Now.AddYears(-10) as the
        ' alternative, which is the same calendar day ten years before the time of the request.
        d.AddParameter("@LaterThanDate", u.OverrideBlank(xRequest.GetAttribute("LaterThanDate"), Now.AddYears(-10)))
        ds = d.ExecuteDataset("sptStrataInvoiceList")
        ' ds is a shared field, so the dataset stays referenced after this method returns and is
        ' written out in its WriteXml format rather than as Error or Message elements.
        ds.WriteXml(Response.OutputStream)

    End Sub

End Class
End Namespace
