' Takes an XML request carrying one interactive media order and writes it to the database in three
' dependent stages: the media estimate, then the purchase order header, then each line item. Each
' stage clears the shared parameter list on d, loads values read from the order element, and runs
' a stored procedure. A negative estimate or header result is turned into a numbered message in
' the response document and skips the later stages. The header's non-negative result becomes the
' key that every line item is written against. The page-level mbSuccessful flag records any
' rejection and decides whether a closing confirmation is added, and the response document is
' written to the output stream once on every path.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Math
Imports System.Text.Encoding
Imports System.Xml
Imports System.Xml.XPath
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports WJAPP.Modules.Utilities
Imports System.Reflection.Assembly
Imports GALTEVIO.Framework.mosaicComp

#End Region

Namespace WJAPP.Modules.DataExchange
    Partial Public Class strata
        Inherits System.Web.UI.Page

#Region "Public Functions"


#End Region

#Region "Request Handlers"

        ''' <summary>
        ''' The request root is expected to carry CompanyKey, UserKey and StrataVersion attributes.
        ''' Its first child holds the order: estimate fields with an "Est-" prefix, header fields
        ''' without a prefix, and an optional LineItems child.
        ''' </summary>
        Private Sub UpdateInteractiveOrders(ByVal xRequest As XmlElement)

            ' Holds the purchase order number, read only after the estimate stage succeeds; it is
            ' used only inside header and line item messages.
            Dim s As String
            Dim xOrder As XmlNode
            Dim xLineItems As XmlNode
            Dim xLineItem As XmlNode
            ' Receives the header procedure's non-negative return value and is then passed as the
            ' purchase order key for every line item.
            Dim l As Long
            Dim li As Short
            ' These IDs are read once, before any database call, so they can be quoted in error
            ' and confirmation messages; the parameter lists below read the same nodes again.
            Dim sClientID As String
            Dim sStationID As String
            Dim sEstimateID As String
            Dim sProjectNumber As String
            Dim sTaskID As String
            Dim sClassID As String
            Dim sGLCompanyID As String
            Dim sOfficeID As String

            ' Reset at the start of each request. Any negative procedure result clears it, and the
            ' final confirmation check reads it.
            mbSuccessful = True
            ' Stored in page-level fields so both stages can reuse them, as @OwnerCompanyKey for
            ' the estimate and header calls and as @UserKey for the header and every line item.
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
            mlUserKey = xRequest.GetAttribute("UserKey")
            ' Only the first child of the request is treated as the order; any following siblings
            ' are never read.
            xOrder = xRequest.FirstChild

            sClientID = dbNode(xOrder, "Est-ClientID", False)
            sStationID = dbNode(xOrder, "StationID", False)
            sEstimateID = dbNode(xOrder, "Est-EstimateID", False)
            sProjectNumber = dbNode(xOrder, "Est-ProjectNumber", False)
            sTaskID = dbNode(xOrder, "Est-TaskID", False)
            sClassID = dbNode(xOrder, "Est-ClassID", False)
            sGLCompanyID = dbNode(xOrder, "Est-GLCompanyID", False)
            sOfficeID = dbNode(xOrder, "Est-OfficeID", False)

            ' d keeps one parameter list across calls, so it is cleared before each stage;
            ' otherwise the previous procedure's parameters would be sent again.
            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
            ' The estimate key is never taken from the request; it is always built from u.DBValue
            ' of an empty string.
            d.AddParameter("@MediaEstimateKey", u.DBValue(""))

            d.AddParameter("@LinkID", u.DBValue(dbNode(xOrder, "Est-LinkID", False)))
            d.AddParameter("@ClientID", u.DBValue(dbNode(xOrder, "Est-ClientID", False)))
            d.AddParameter("@EstimateID", u.DBValue(dbNode(xOrder, "Est-EstimateID", False)))
            d.AddParameter("@EstimateName", u.DBValue(dbNode(xOrder, "Est-EstimateName", False)))
            d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xOrder, "Est-FlightStartDate", False)))
            d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xOrder, "Est-FlightEndDate", False)))
            d.AddParameter("@ProjectNumber", u.DBValue(dbNode(xOrder, "Est-ProjectNumber", False)))
            d.AddParameter("@TaskID", u.DBValue(dbNode(xOrder, "Est-TaskID", False)))
            d.AddParameter("@EstimateType", u.DBValue(dbNode(xOrder, "Est-EstimateType", False)))
            d.AddParameter("@ClassID", u.DBValue(dbNode(xOrder, "Est-ClassID", False)))
            d.AddParameter("@ClientProductLinkID", u.DBValue(dbNode(xOrder, "Est-ClientProductLinkID", False)))
            d.AddParameter("@ClientProductName", u.DBValue(dbNode(xOrder, "Est-ClientProductName", False)))
            d.AddParameter("@ClientDivisionLinkID", u.DBValue(dbNode(xOrder, "Est-ClientDivisionLinkID", False)))
            d.AddParameter("@ClientDivisionName", u.DBValue(dbNode(xOrder, "Est-ClientDivisionName", False)))
            d.AddParameter("@GLCompanyID", u.DBValue(dbNode(xOrder, "Est-GLCompanyID", False)))
            d.AddParameter("@OfficeID", u.DBValue(dbNode(xOrder, "Est-OfficeID", False)))
            ' An exception here ends the request at once: the text is appended, the response is
            ' saved and the method returns, so the later stages and the confirmation are never
            ' reached.
            Try
                d.ExecNonQuery("sptStrataMediaEstimateUpdate")
            Catch ex As Exception
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", "81 - Error on Estimate " & u.XMLGetNodeValue(xOrder, "Est-EstimateID") & " " & ex.Message)
                xResponseDoc.Save(Response.OutputStream)
                Return
            End Try
            ' A negative return means the procedure rejected the estimate, and each known code
            ' maps to one message; for example, -3 produces the "84 - ... already exists" error. A
            ' negative code with no matching Case still sets mbSuccessful to False but adds no
            ' message.
            If d.ReturnValue < 0 Then
                mbSuccessful = False
                Select Case d.ReturnValue
                    Case -1
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "82 - The Client, '" & sClientID & "', for estimate '" & sEstimateID & "' could not be found.")
                    Case -2
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "83 - The estimate '" & sEstimateID & "' could not be updated because the specified project number '" & sProjectNumber & "' was not found or the current status does not allow purchasing activity")
                    Case -3
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "84 - The estimate '" & sEstimateID & "' could not be updated because an estimate with this ID already exists")
                    Case -4
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "85 - The estimate '" & sEstimateID & "' could not be updated because Task ID '" & sTaskID & "' was not found for the specified project.")
                    Case -5
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "116 - The estimate '" & sEstimateID & "' could not be updated because the Class ID '" & sClassID & "' was not valid.")
                    Case -6
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "117 - The estimate '" & sEstimateID & "' could not be updated because a Class ID is required.")
                    Case -7
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "129 - The estimate '" & sEstimateID & "' could not be updated because the Company ID '" & sGLCompanyID & "' was not valid.")
                    Case -8
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "130 - The estimate '" & sEstimateID & "' could not be updated because a Company ID is required.")
                    Case -9
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "131 - The estimate '" & sEstimateID & "' could not be updated because the Office ID '" & sOfficeID & "' was not valid.")
                    Case -10
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "132 - The estimate '" & sEstimateID & "' could not be updated because a Office ID is required.")
                    Case -11
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "133 - The Company ID for estimate '" & sEstimateID & "' cannot be changed once it has transactions entered against it.")
                    Case -12
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "134 - The Company ID for estimate '" & sEstimateID & "' does not match the Company ID '" & sGLCompanyID & "' on the Project.")
                    Case -13
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "135 - The Office ID for estimate '" & sEstimateID & "' does not match the Office ID '" & sOfficeID & "' on the Project.")
                End Select
            Else
                ' This stage runs only when the estimate procedure returned zero or more. The PO
                ' number and vendor ID are kept for the messages below.
                s = dbNode(xOrder, "PurchaseOrderNumber", False)
                Dim sVendorID As String = dbNode(xOrder, "VendorID", False)

                d.RemoveParameters()
                d.AddParameter("@OwnerCompanyKey", mlCompanyKey)
                d.AddParameter("@UserKey", mlUserKey)
                ' Header values come from unprefixed node names (PurchaseOrderNumber, LinkID,
                ' EstimateID, and so on), separate from the "Est-" nodes the estimate stage used.
                d.AddParameter("@PurchaseOrderNumber", u.DBValue(dbNode(xOrder, "PurchaseOrderNumber", False)))
                d.AddParameter("@RevisionNumber", u.OverrideBlank(dbNode(xOrder, "RevisionNumber", False), 0, ""))
                d.AddParameter("@LinkID", u.DBValue(dbNode(xOrder, "LinkID", False)))
                d.AddParameter("@VendorID", u.DBValue(dbNode(xOrder, "VendorID", False)))
                d.AddParameter("@PublicationID", dbNode(xOrder, "PublicationID", False))
                d.AddParameter("@EstimateLinkID", u.DBValue(dbNode(xOrder, "EstimateID", False)))
                d.AddParameter("@ItemLinkID", u.DBValue(dbNode(xOrder, "MediaItemID", False)))
                d.AddParameter("@SpecialInstructions", u.DBValue(dbNode(xOrder, "Comments", False)))
                d.AddParameter("@PODate", u.DBValue(dbNode(xOrder, "PODate", False)))
                d.AddParameter("@Address1", u.DBValue(dbNode(xOrder, "Address1", False)))
                d.AddParameter("@Address2", u.DBValue(dbNode(xOrder, "Address2", False)))
                d.AddParameter("@City", u.DBValue(dbNode(xOrder, "City", False)))
                d.AddParameter("@State", u.DBValue(dbNode(xOrder, "State", False)))
                d.AddParameter("@PostalCode", u.DBValue(dbNode(xOrder, "PostalCode", False)))
                d.AddParameter("@Contact", u.DBValue(dbNode(xOrder, "Contact", False)))
                d.AddParameter("@FlightStartDate", u.DBValue(dbNode(xOrder, "FlightStartDate", False)))
                d.AddParameter("@FlightEndDate", u.DBValue(dbNode(xOrder, "FlightEndDate", False)))
                d.AddParameter("@FlightInterval", u.DBValue(dbNode(xOrder, "FlightInterval", False)))
                ' StrataVersion is read from the request root attribute rather than from the order
                ' element, with "0" given to OverrideBlank as its second argument.
                d.AddParameter("@StrataVersion", u.OverrideBlank(u.XMLGetAttrValue(xRequest, "StrataVersion"), "0"))


                ' As in the estimate stage, an exception saves the response and returns right
                ' away, so no line items are attempted.
                Try
                    d.ExecNonQuery("sptStrataPrintOrderHeader")
                Catch ex As System.Exception
                    Dim msg As String = ex.Message
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "Error on Order " & u.XMLGetNodeValue(xOrder, "LinkID") & " " & ex.Message)
                    xResponseDoc.Save(Response.OutputStream)
                    Return
                End Try

                ' Negative header results are mapped the same way as estimate results. -101 stands
                ' apart from the -1 to -7 range and reports that the order is approved.
                If d.ReturnValue < 0 Then
                    mbSuccessful = False
                    Select Case d.ReturnValue
                        Case -1
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "86 - The vendor '" & sVendorID & "' could not be found or is inactive.")
                        Case -2
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "87 - The estimate '" & sEstimateID & "' could not be found.")
                        Case -3
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "88 - A project is required for Purchase Order Number '" & s & "' and '" & sProjectNumber & "' could not be found.")
                        Case -4
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "89 - A Task is required for Purchase Order Number '" & s & "' and '" & sTaskID & "' could not be found.")
                        Case -5
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "90 - An Item is required for Purchase Order Number '" & s & "' and could not be found.")
                        Case -6
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "91 - The specified project '" & sProjectNumber & "' for Purchase Order Number '" & s & "' is set to a status that is closed to purchases.")
                        Case -7
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "92 - The client '" & sClientID & "' could not be found for Purchase Order Number '" & s & "'.")
                        Case -101
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "93 - The order, '" & s & "', has been approved and can not be modified.")
                    End Select
                Else
                    ' The header's result is reused as the line items' parent key. For example, if
                    ' the procedure returns 1532, each line item call is made with
                    ' @PurchaseOrderKey = 1532.
                    l = d.ReturnValue
                    ' LineItems is optional. When it is absent, only the estimate and header are
                    ' saved and control goes straight to the confirmation check.
                    xLineItems = xOrder.SelectSingleNode("LineItems")
                    If Not IsNothing(xLineItems) Then
                        ' Every child node of LineItems is sent as its own procedure call, in
                        ' document order, whatever its element name. A rejected line item does not
                        ' end the loop, so later items are still attempted.
                        For li = 0 To xLineItems.ChildNodes.Count - 1
                            xLineItem = xLineItems.ChildNodes(li)
                            d.RemoveParameters()
                            d.AddParameter("@PurchaseOrderKey", l)
                            d.AddParameter("@UserKey", mlUserKey)
                            d.AddParameter("@LinkID", u.DBValue(dbNode(xLineItem, "LinkID", False)))
                            ' StartDate goes through u.ShortDate with an explicit MM/dd/yyyy
                            ' pattern before being typed as SmallDateTime. Date1 and Date2 below
                            ' get the same type without that step.
                            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(u.ShortDate(dbNode(xLineItem, "StartDate", False), "MM/dd/yyyy")))
                            ' Quantity is added through AddParameterDec, and its OverrideBlank
                            ' call ends with 0, while the money and percent fields below end with
                            ' 6.
                            d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "Quantity", False), 0, "", 0)))
                            d.AddParameter("@Program", u.DBValue(dbNode(xLineItem, "Caption", False)))
                            d.AddParameter("@Comments", u.DBValue(dbNode(xLineItem, "Comments", False)))
                            d.AddParameter("@Date1", SqlDbType.SmallDateTime, u.DBValue(dbNode(xLineItem, "Date1", False)))
                            d.AddParameter("@Date2", SqlDbType.SmallDateTime, u.DBValue(dbNode(xLineItem, "Date2", False)))
                            d.AddParameter("@InteractiveAdUnitName", u.DBValue(dbNode(xLineItem, "InteractiveAdUnitName", False)))
                            d.AddParameter("@TotalGross", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalGross", False), 0, "", 6)))
                            d.AddParameter("@TotalNet", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalNet", False), 0, "", 6)))
                            d.AddParameter("@TotalClientGross", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalClientGross", False), 0, "", 6)))
                            d.AddParameter("@TotalClientNet", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "TotalClientNet", False), 0, "", 6)))
                            d.AddParameter("@IlStatus", u.DBValue(dbNode(xLineItem, "IlStatus", False)))
                            d.AddParameter("@IlCost", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCost", False), 0, "", 6)))
                            d.AddParameter("@IlNetPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlNetPercent", False), 0, "", 6)))
                            d.AddParameter("@CalCltNetType", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "CalCltNetType", False), 0, "", 6)))
                            d.AddParameter("@IlCltNetPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCltNetPercent", False), 0, "", 6)))
                            d.AddParameter("@IlCltGrossPercent", u.DBValue(u.OverrideBlank(dbNode(xLineItem, "IlCltGrossPercent", False), 0, "", 6)))

                            ' The call and the return-value check share one Try, so an exception
                            ' ends the whole request and abandons any remaining line items. Its
                            ' message is the raw exception text, with no numeric prefix, unlike
                            ' the estimate and header handlers.
                            Try
                                d.ExecNonQuery("sptStrataPrintOrderDetail")
                                If d.ReturnValue < 0 Then
                                    mbSuccessful = False
                                    ' Codes -1 to -3 are written as Warning elements and the rest
                                    ' as Error elements, but every negative code clears
                                    ' mbSuccessful. A billed line that returns -1, for instance,
                                    ' adds warning 94, suppresses the final confirmation, and lets
                                    ' the loop move on to the next item.
                                    Select Case d.ReturnValue
                                        Case -1
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "94 - The line item for Purchase Order Number '" & s & "' could not be updated because it has been billed.")
                                        Case -2
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "95 - The line item for Purchase Order Number '" & s & "' could not be updated because it is currently on an open billing worksheet")
                                        Case -3
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Warning", "127 - The line item for Purchase Order Number '" & s & "' could not be updated because department is required and has not been set on the item.")
                                        Case -4
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - The line item for Purchase Order Number '" & s & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.")
                                        Case -5
                                            ' This case and the -6 case reuse the prefixes 83 and
                                            ' 91 from the estimate and header messages, but
                                            ' neither quotes the project number.
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "83 - The estimate '" & sEstimateID & "' could not be updated because the specified project number was not found or the current status does not allow purchasing activity")
                                        Case -6
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "91 - The specified project for Purchase Order Number '" & s & "' is set to a status that is closed to purchases.")
                                        Case -30
                                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - The line item for Purchase Order Number '" & s & "' could not be synced. The order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).")
                                    End Select
                                End If
                            Catch ex As System.Exception
                                u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message)
                                xResponseDoc.Save(Response.OutputStream)
                                Return
                            End Try
                        Next

                    End If
                End If
            End If
            ' The confirmation is added only when the client version is at least
            ' MIN_POSITIVE_CLIENT_LOGGING_VERSION and no stage returned a negative code. For
            ' example, if the estimate and header succeed but one line item returns -2, no
            ' confirmation is written.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful Then
                u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Estimate '" & sEstimateID & "', for client '" & sClientID & "', station '" & sStationID & "' was created or updated")
            End If

            ' Every path that did not end in an exception reaches this single write, including
            ' estimate or header rejections, so their messages are returned together.
            xResponseDoc.Save(Response.OutputStream)
        End Sub
#End Region

    End Class
End Namespace
