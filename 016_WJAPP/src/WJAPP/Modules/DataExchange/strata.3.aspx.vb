' Reads XML request elements and either syncs one purchase into the database or returns query
' results, writing each result to Response.OutputStream. UpdateBCOrders works in a fixed order:
' estimate, then order header, then line items and spots, then the approver. Each later stage runs
' only when the earlier call's ReturnValue is not negative. Negative codes become numbered Error
' or Warning entries in xResponseDoc. The Get methods skip xResponseDoc and write a DataSet's XML
' straight to the response. All of them share page-level fields such as mlCompanyKey, mbSuccessful
' and ds.
Imports System.Web
Imports System.Xml
Imports System.Data
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.DataExchange
Partial Public Class strata
	Inherits System.Web.UI.Page

    Private Sub UpdateBCOrders(xRequest As XmlElement)
        ' mbSuccessful is reset on every call, and any negative ReturnValue below clears it. Only
        ' its value at the end decides whether the closing confirmation Message is added.
        mbSuccessful = True
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        mlUserKey = xRequest.GetAttribute("UserKey")

        Dim xNodeList, xNode As XmlNode
        ' Only the request's first child is read as the purchase. Any sibling purchase elements
        ' after it are never visited.
        Dim xPurchase As XmlNode = xRequest.FirstChild
        Dim lPurchaseOrderKey As Long
        Dim i As Long
        ' These values are read once up front so the error texts below can quote the estimate,
        ' client, project, task, class, company and office that were sent.
        Dim strataClientName As String = dbNode(xPurchase, "Est-ClientID")
        Dim stationId As String = dbNode(xPurchase, "StationID")
        Dim strataEstimateId As String = dbNode(xPurchase, "Est-EstimateID")
        Dim strataProjectNumber As String = dbNode(xPurchase, "Est-ProjectNumber")
        Dim strataTaskID As String = dbNode(xPurchase, "Est-TaskID")
        Dim strataClassID As String = dbNode(xPurchase, "Est-ClassID")
        Dim strataGlcompanyId As String = dbNode(xPurchase, "Est-GLCompanyID")
        Dim strataDeptartmentId As String = dbNode(xPurchase, "Est-OfficeID")

        ' Stage one: the estimate is updated from the Est- prefixed nodes. Every stage starts with
        ' RemoveParameters so that parameters from the previous call are not sent again.
        d.RemoveParameters()
        d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
        d.AddParameter("@MediaEstimateKey", u.DBValue(""))
        d.AddParameter("@LinkID", u.DBValue(dbNode(xPurchase, "Est-LinkID")))
        d.AddParameter("@ClientID", u.DBValue(dbNode(xPurchase, "Est-ClientID")))
        d.AddParameter("@EstimateID", u.DBValue(dbNode(xPurchase, "Est-EstimateID")))
        d.AddParameter("@EstimateName", u.DBValue(dbNode(xPurchase, "Est-EstimateName")))
        d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xPurchase, "Est-FlightStartDate")))
        d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xPurchase, "Est-FlightEndDate")))
        d.AddParameter("@ProjectNumber", u.DBValue(dbNode(xPurchase, "Est-ProjectNumber")))
        d.AddParameter("@TaskID", u.DBValue(dbNode(xPurchase, "Est-TaskID")))
        d.AddParameter("@EstimateType", u.DBValue(dbNode(xPurchase, "Est-EstimateType")))
        d.AddParameter("@ClassID", u.DBValue(dbNode(xPurchase, "Est-ClassID")))

        d.AddParameter("@ClientProductLinkID", u.DBValue(dbNode(xPurchase, "Est-ClientProductLinkID")))
        d.AddParameter("@ClientProductName", u.DBValue(dbNode(xPurchase, "Est-ClientProductName")))
        d.AddParameter("@ClientDivisionLinkID", u.DBValue(dbNode(xPurchase, "Est-ClientDivisionLinkID")))
        d.AddParameter("@ClientDivisionName", u.DBValue(dbNode(xPurchase, "Est-ClientDivisionName")))
        d.AddParameter("@GLCompanyID", u.DBValue(dbNode(xPurchase, "Est-GLCompanyID")))
        d.AddParameter("@OfficeID", u.DBValue(dbNode(xPurchase, "Est-OfficeID")))

        Try
            d.ExecNonQuery("sptStrataMediaEstimateUpdate")
        Catch ex As Exception
            ' An exception saves the response and leaves at once. mbSuccessful is not cleared
            ' here, but the final Message block is skipped because of the early exit.
            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "42 - Error on Estimate " & u.XMLGetNodeValue(xPurchase, "EstimateName") & " " & ex.Message)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' A negative code stops the whole purchase: no header, line item, spot or approver call is
        ' made. For example, ReturnValue -3 appends "45 - ... already exists". A negative code
        ' with no Case below marks failure but appends no text.
        If d.ReturnValue < 0 Then
            mbSuccessful = False
            Select Case d.ReturnValue
                Case -1
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "43 - The Client '" & strataClientName & "' for estimate '" & strataEstimateId & "' could not be found.")
                Case -2
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "44 - Estimate '" & strataEstimateId & "' could not be updated because the specified project number '" & strataProjectNumber & "' was not found or the current status does not allow purchasing activity")
                Case -3
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "45 - Estimate '" & strataEstimateId & "' could not be updated because an estimate with this ID already exists")
                Case -4
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "46 - Estimate '" & strataEstimateId & "' could not be updated because Task ID '" & strataTaskID & "' was not found for the specified project.")
                Case -5
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "116 - Estimate '" & strataEstimateId & "' could not be updated because the Class ID '" & strataClassID & "' was not valid.")
                Case -6
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "117 - Estimate '" & strataEstimateId & "' could not be updated because a Class ID is required.")
                Case -7
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "120 - Estimate '" & strataEstimateId & "' could not be updated because the Company ID '" & strataGlcompanyId & "' was not valid.")
                Case -8
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "121 - Estimate '" & strataEstimateId & "' could not be updated because a Company ID is required.")
                Case -9
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "122 - Estimate '" & strataEstimateId & "' could not be updated because the Office ID '" & strataDeptartmentId & "' was not valid.")
                Case -10
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "123 - Estimate '" & strataEstimateId & "' could not be updated because a Office ID is required.")
                Case -11
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "124 - The Company ID for estimate '" & strataEstimateId & "' cannot be changed once it has transactions entered against it.")
                Case -12
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "125 - The Company ID for estimate '" & strataEstimateId & "' does not match the Company ID '" & strataGlcompanyId & "' on the Project.")
                Case -13
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "126 - The Office ID for estimate '" & strataEstimateId & "' does not match the Office ID '" & strataDeptartmentId & "' on the Project.")
            End Select
        Else
            ' Stage two runs only when the estimate call returned zero or more. The header reads
            ' unprefixed nodes, so @EstimateLinkID comes from the EstimateID node, not from
            ' Est-EstimateID.
            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
            d.AddParameter("@UserKey", mlUserKey)

            d.AddParameter("@LinkID", u.DBValue(dbNode(xPurchase, "LinkID")))
            d.AddParameter("@VendorID", u.DBValue(dbNode(xPurchase, "VendorID")))
            ' StationID is passed as read, while the neighbouring values go through DBValue first.
            d.AddParameter("@StationID", dbNode(xPurchase, "StationID"))
            d.AddParameter("@EstimateLinkID", u.DBValue(dbNode(xPurchase, "EstimateID")))
            d.AddParameter("@ItemLinkID", u.DBValue(dbNode(xPurchase, "MediaItemID")))
            d.AddParameter("@SpecialInstructions", u.DBValue(dbNode(xPurchase, "Comments")))
            d.AddParameter("@DeliveryInstructions", u.DBValue(dbNode(xPurchase, "TrafficComments")))
            d.AddParameter("@PODate", u.DBValue(dbNode(xPurchase, "PODate")))
            d.AddParameter("@Address1", u.DBValue(dbNode(xPurchase, "Address1")))
            d.AddParameter("@Address2", u.DBValue(dbNode(xPurchase, "Address2")))
            d.AddParameter("@City", u.DBValue(dbNode(xPurchase, "City")))
            d.AddParameter("@State", u.DBValue(dbNode(xPurchase, "State")))
            d.AddParameter("@PostalCode", u.DBValue(dbNode(xPurchase, "PostalCode")))
            d.AddParameter("@Contact", u.DBValue(dbNode(xPurchase, "Contact")))
            d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xPurchase, "FlightStartDate")))
            d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xPurchase, "FlightEndDate")))
            d.AddParameter("@FlightInterval", u.DBValue(dbNode(xPurchase, "FlightInterval")))

            Try
                d.ExecNonQuery("sptStrataBCOrderHeader")
            Catch ex As Exception
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End Try

            ' A negative header code ends the purchase here, so no line items, spots or approver
            ' update are written for it. -101 maps to message 96 for an approved order.
            If d.ReturnValue < 0 Then
                mbSuccessful = False

                Select Case d.ReturnValue
                    Case -1
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "47 - The vendor '" & u.XMLGetNodeValue(xPurchase, "VendorID") & "' for Station '" & u.XMLGetNodeValue(xPurchase, "StationID") & "' could not be found.")
                    Case -2
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "48 - Estimate,'" & strataEstimateId & "', could not be found.")
                    Case -3
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "49 - A project is required for an order on estimate '" & strataEstimateId & "' and could not be found.")
                    Case -4
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "50 - A Task is required for an order on estimate '" & strataEstimateId & "'.")
                    Case -5
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "51 - An Item is required for an order on estimate '" & strataEstimateId & "'.")
                    Case -6
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "52 - The specified project for an order on estimate '" & strataEstimateId & "' is set to a status that is closed to purchases.")
                    Case -7
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "53 - The client could not be found for an order on estimate '" & strataEstimateId & "'.")
                    Case -101
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "96 - The order on estimate '" & strataEstimateId & "' has been approved and can not be modified.")
                    Case -8
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "22 - The company on the project or media estimate is invalid.")
                    Case -9
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "141 - The VendorID can not be updated on estimate '" & strataEstimateId & "'.")
                    Case -10
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "148 - Vendor ID is NOT valid for the GLCompany on estimate '" & strataEstimateId & "'.")
                End Select
            Else
                ' A header ReturnValue of zero or more is taken as the purchase order key. For
                ' example, a return of 5021 makes every detail, spot and approver call below send
                ' @PurchaseOrderKey 5021.
                lPurchaseOrderKey = d.ReturnValue

                ' If there is no LineItems child, the line loop is skipped. An empty LineItems
                ' gives a loop from 0 To -1, which runs zero times.
                xNodeList = xPurchase.SelectSingleNode("LineItems")
                If Not IsNothing(xNodeList) Then
                    For i = 0 To xNodeList.ChildNodes.Count - 1
                        xNode = xNodeList.ChildNodes(i)
                        d.RemoveParameters()
                        d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
                        d.AddParameter("@UserKey", mlUserKey)
                        d.AddParameter("@LinkID", u.DBValue(dbNode(xNode, "LinkID")))
                        d.AddParameter("@SpotLinkID", u.DBValue(dbNode(xNode, "SpotLinkID")))
                        ' SmallDateTime only covers 1900-01-01 through 2079-06-06, to the minute,
                        ' so dates outside that range cannot be stored in this parameter.
                        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xNode, "StartDate"), "MM/dd/yyyy")))
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xNode, "EndDate"), "MM/dd/yyyy")))
                        ' Quantity passes 0 as the last OverrideBlank argument, while Cost and the
                        ' three weight values pass 6.
                        d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(dbNode(xNode, "Quantity"), 0, "", 0)))
                        d.AddParameter("@Program", u.DBValue(dbNode(xNode, "Program")))
                        d.AddParameter("@Comments", u.DBValue(dbNode(xNode, "Comments")))
                        d.AddParameter("@OrderDays", u.DBValue(dbNode(xNode, "OrderDays")))
                        d.AddParameter("@OrderTime", u.DBValue(dbNode(xNode, "OrderTime")))
                        d.AddParameter("@OrderLength", u.DBValue(dbNode(xNode, "OrderLength")))
                        d.AddParameterDec("@Cost", u.DBValue(u.OverrideBlank(dbNode(xNode, "Cost"), 0, "", 6)))
                        d.AddParameterDec("@StnCltWeight", u.DBValue(u.OverrideBlank(dbNode(xNode, "StnCltWeight"), 0, "", 6)))
                        d.AddParameterDec("@CltWeight", u.DBValue(u.OverrideBlank(dbNode(xNode, "CltWeight"), 0, "", 6)))
                        d.AddParameterDec("@StnWeight", u.DBValue(u.OverrideBlank(dbNode(xNode, "StnWeight"), 0, "", 6)))

                        Try
                            d.ExecNonQuery("sptStrataBCOrderDetail")
                            ' A negative detail code does not stop the loop. The failure is
                            ' recorded and the remaining lines, the spots and the approver update
                            ' still run. Codes -1 to -3 go in as Warning, while -4 and -30 go in
                            ' as Error.
                            If d.ReturnValue < 0 Then
                                mbSuccessful = False
                                Select Case d.ReturnValue
                                    Case -1
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "54 - A line item on an order for Estimate '" & strataEstimateId & "' could not be updated because it has been billed")
                                    Case -2
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "55 - A line item on an order for Estimate '" & strataEstimateId & "' could not be updated because it is currently on an open billing worksheet")
                                    Case -3
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "128 - A line item on an order for Estimate '" & strataEstimateId & "' could not be updated because department is required and has not been set on the item.")
                                    Case -4
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - A line item on an order for Estimate '" & strataEstimateId & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.")
                                    Case -30
                                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - A line item on an order for Estimate '" & strataEstimateId & "' could not be synced. The order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).")
                                End Select
                            End If
                        Catch ex As Exception
                            ' An exception on any single line aborts everything after it. Lines
                            ' already sent stay written, but later lines, spots and the approver
                            ' update are not sent.
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                    Next
                End If

                ' Spots are keyed by the same purchase order key. Their ReturnValue is never
                ' checked, so only an exception can mark a spot as failed.
                xNodeList = xPurchase.SelectSingleNode("Spots")
                If Not IsNothing(xNodeList) Then
                    For i = 0 To xNodeList.ChildNodes.Count - 1
                        xNode = xNodeList.ChildNodes(i)
                        d.RemoveParameters()
                        d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
                        d.AddParameter("@LinkID", u.DBValue(dbNode(xNode, "LinkID")))
                        d.AddParameter("@ISCICode", u.DBValue(dbNode(xNode, "ISCI")))
                        d.AddParameterDec("@ShowPercent", u.DBValue(dbNode(xNode, "ShowPercent")))
                        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xNode, "StartDate"), "MM/dd/yyyy")))
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xNode, "EndDate"), "MM/dd/yyyy")))
                        d.AddParameter("@Comments", u.DBValue(dbNode(xNode, "Comments")))

                        Try
                            d.ExecNonQuery("sptStrataBCOrderSpot")
                        Catch ex As Exception
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                            xResponseDoc.Save(Response.OutputStream)
                            Exit Sub
                        End Try
                    Next
                End If

                'Update the approver on the line.
                'NOTE: We can not do tthis in the StrataBCOrderHeader proc because it fires a line item trigger which tries to update a purchase and cause a recurrsion error
                d.RemoveParameters()
                ' This runs once per order, after all lines and spots. It runs even if some lines
                ' returned negative codes, because mbSuccessful is not checked first.
                d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
                Try
                    d.ExecNonQuery("sptPurchaseOrderDetailUpdateApprover")
                Catch ex As Exception
                    Dim exMsg As String = ex.Message
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End Try
            End If
        End If

        ' The confirmation is added only for clients at or above
        ' MIN_POSITIVE_CLIENT_LOGGING_VERSION, and only when no stage returned a negative code.
        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful Then
            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Estimate '" & strataEstimateId & "', for client '" & strataClientName & "', station '" & stationId & "' was created or updated")
        End If
        ' Every path that reaches here saves the response once. The exception paths above save and
        ' exit early, so no path saves twice.
        xResponseDoc.Save(Response.OutputStream)
    End Sub

    ''' <summary>
    ''' Returns the estimate as raw DataSet XML rather than through xResponseDoc. If the EstimateID
    ''' attribute is missing, XmlElement.GetAttribute gives an empty string, which is passed on
    ''' unchanged.
    ''' </summary>
    Private Sub GetBCEstimate(xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@EstimateID", xRequest.GetAttribute("EstimateID"))

        ' The DataSet is kept in the shared ds field and then serialized directly. No error
        ' handling surrounds this call, so an exception leaves the method before anything is
        ' written.
        ds = d.ExecuteDataset("sptStrataBCEstimateGet")
        ds.WriteXml(Response.OutputStream)
    End Sub

    ''' <summary>
    ''' Lists invoices for the company, using the LaterThanDate attribute as the cut-off.
    ''' </summary>
    Private Sub GetBCInvoices(xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        ' Now.AddYears(-10) is the fallback passed to OverrideBlank for a blank LaterThanDate, so
        ' the window is measured back from the server clock at the time of the request.
        d.AddParameter("@LaterThanDate", u.OverrideBlank(xRequest.GetAttribute("LaterThanDate"), Now.AddYears(-10)))
        ds = d.ExecuteDataset("sptStrataInvoiceList")
        ds.WriteXml(Response.OutputStream)
    End Sub

    Private Sub GetBCBottomLineInvoices(xRequest As XmlElement)
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@LaterThanDate", u.OverrideBlank(xRequest.GetAttribute("LaterThanDate"), Now.AddYears(-10)))
        ' This is the single parameter that sets the result apart from GetBCInvoices. Callers who
        ' want both lists must send two separate requests.
        d.AddParameter("@BottomLineInvoice", 1)
        ds = d.ExecuteDataset("sptStrataInvoiceList")
        ds.WriteXml(Response.OutputStream)
    End Sub

End Class
End Namespace
