' Synchronises one vendor invoice, sent as an XML request, with the database through one
' stored-procedure call per line item. UpdateInteractiveInvoices reads the company and user keys
' and the first child invoice element, then fills the shared DAL object `d` with invoice-level and
' line-level values for each line item. Failures become Error elements in xResponseDoc under
' xResponse; an optional confirmation Message may follow. The document is written to the HTTP
' response exactly once per call, either when an exception stops the loop or after all items are
' processed.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports ComponentSpace.SAML2

Namespace WJAPP.Modules.DataExchange

Partial Public Class strata
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Parameters added to `d` stay on it between executions, which is why each line item starts
    ''' with RemoveParameters.
    ''' </summary>
    Protected d As New GALTEVIO.Framework.DAL
    Protected u As New GALTEVIO.Framework.Utilities
    Protected f As New GALTEVIO.Framework.Functions
    Protected s As New GALTEVIO.Framework.DBSession


    ''' <summary>
    ''' Collects Error and Message elements across all line items of a request before it is saved to
    ''' the response stream.
    ''' </summary>
    Private xResponseDoc As New XmlDocument
   
    ''' <summary>
    ''' Processes only the first child of the request as the invoice; any further invoice elements
    ''' under the request are not read.
    ''' </summary>
    Private Sub UpdateInteractiveInvoices(ByVal xRequest As XmlElement)

        Dim xInvoiceNode As XmlNode
        Dim xLineItemsNode As XmlNode
        Dim xLineItemNode As XmlNode
        Dim iInvoiceIndex As Int16

        Dim sVendorID As String
        Dim sInvoiceNumber As String

        ' Reset on entry so the confirmation check after the loop reflects only this request's
        ' line items.
        mbSuccessful = True

        ' Both keys come from attributes of the request element and are sent unchanged with every
        ' line item's execution.
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        mlUserKey = xRequest.GetAttribute("UserKey")

        ' FirstChild is used as-is, so a leading non-element node such as whitespace or a comment
        ' would be taken as the invoice.
        xInvoiceNode = xRequest.FirstChild

        ' Vendor and invoice number are read once here and used only to build the error and
        ' confirmation texts.
        sVendorID = dbNode(xInvoiceNode, "VendorID", False)
        sInvoiceNumber = dbNode(xInvoiceNode, "InvoiceNumber", False)
        ' With no LineItems element the loop is skipped and mbSuccessful stays True, so the
        ' confirmation message can still be emitted for an invoice with nothing stored.
        xLineItemsNode = xInvoiceNode.SelectSingleNode("LineItems")

        If Not IsNothing(xLineItemsNode) Then
            ' Each line item is a separate procedure call, so earlier items stay applied even when
            ' a later one returns an error code.
            For iInvoiceIndex = 0 To xLineItemsNode.ChildNodes.Count - 1
                xLineItemNode = xLineItemsNode.ChildNodes(iInvoiceIndex)

                ' Grab invoice information for the current invoice line item.
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", mlCompanyKey)
                d.AddParameter("@UserKey", mlUserKey)
                ' LinkID is read twice: the invoice's own LinkID here and the line item's LinkID
                ' as @DetailLinkID, so the procedure can locate both the header and the detail
                ' row.
                d.AddParameter("@LinkID", u.DBValue(dbNode(xInvoiceNode, "LinkID", False)))
                d.AddParameter("@DetailLinkID", u.DBValue(dbNode(xLineItemNode, "LinkID", False)))
                d.AddParameter("@VendorID", u.DBValue(dbNode(xInvoiceNode, "VendorID", False)))
                d.AddParameter("@InvoiceNumber", u.DBValue(dbNode(xInvoiceNode, "InvoiceNumber", False)))
                d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoiceNode, "InvoiceDate", False)))
                d.AddParameter("@ClearedDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoiceNode, "ClearedDate", False)))
                d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoiceNode, "DueDate", False)))
                ' Amount fields pass through u.OverrideBlank with 0.0 and a final argument of 6,
                ' while Quantity below uses 0 as that last argument.
                d.AddParameter("@TotalGross", u.DBValue(u.OverrideBlank(dbNode(xLineItemNode, "TotalGross", False), 0.0, "", 6)))
                d.AddParameter("@TotalNet", u.DBValue(u.OverrideBlank(dbNode(xLineItemNode, "TotalNet", False), 0.0, "", 6)))
                d.AddParameter("@TotalClientGross", u.DBValue(u.OverrideBlank(dbNode(xLineItemNode, "TotalClientGross", False), 0.0, "", 6)))
                d.AddParameter("@TotalClientNet", u.DBValue(u.OverrideBlank(dbNode(xLineItemNode, "TotalClientNet", False), 0.0, "", 6)))
                d.AddParameter("@CalCltNetType", u.DBValue(u.OverrideBlank(dbNode(xLineItemNode, "CalCltNetType", False), 0.0, "", 6)))
                d.AddParameter("@PODetailLinkID", u.DBValue(dbNode(xLineItemNode, "PODetailLinkID", False)))
                d.AddParameterDec("@Quantity", u.OverrideBlank(dbNode(xLineItemNode, "Quantity", False), 0.0, "", 0))
                d.AddParameter("@Comments", u.DBValue(dbNode(xLineItemNode, "Comments", False)))
                ' Declared explicitly as TinyInt with size 16, unlike the neighbouring parameters
                ' whose type is left to AddParameter.
                d.AddParameter("@MarkInvoiceAsBilled", SqlDbType.TinyInt, 16, u.DBValue(dbNode(xLineItemNode, "MarkInvoiceAsBilled", False)))

                ' Estimate information
                d.AddParameter("@EstimateID", u.DBValue(dbNode(xInvoiceNode, "EstimateID", False)))
                d.AddParameterDec("@IlCost", u.OverrideBlank(dbNode(xLineItemNode, "IlCost", False), 0.0, "", 6))
                d.AddParameterDec("@IlCltNetPercent", u.OverrideBlank(dbNode(xLineItemNode, "IlCltNetPercent", False), 0.0, "", 6))
                d.AddParameterDec("@IlNetPercent", u.OverrideBlank(dbNode(xLineItemNode, "IlNetPercent", False), 0.0, "", 6))
                d.AddParameter("@UseDesc", u.DBValue(dbNode(xInvoiceNode, "UseDesc", False)))
                d.AddParameter("@Desc", u.DBValue(dbNode(xInvoiceNode, "Desc", False)))

                'Override Posting Date
                d.AddParameter("@UseOverRidePostingDate", u.DBValue(dbNode(xInvoiceNode, "UseOverRidePostingDate", False)))
                d.AddParameter("@OverRidePostingDate", u.DBValue(dbNode(xInvoiceNode, "OverRidePostingDate", False)))

                ' An exception from the procedure ends the whole request: its message is appended,
                ' the document is saved, and the remaining line items and the final confirmation
                ' are skipped.
                Try
                    d.ExecNonQuery("sptStrataInteractiveInvoice")
                Catch ex As Exception
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                    xResponseDoc.Save(Response.OutputStream)
                    Exit Sub
                End Try

                ' Only negative return values count as failures; zero and positive results are
                ' treated as success without any further check.
                If d.ReturnValue < 0 Then
                    mbSuccessful = False
                    ' Each known code becomes a numbered message whose number differs from the
                    ' code, e.g. a return of -10030 appends "112 - ... has been billed and can not
                    ' be updated." and the loop moves on to the next line item.
                    Select Case d.ReturnValue
                        Case -10031
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "140 - The invoice line for invoice '" & sInvoiceNumber & "' could not be updated. You do not have the appropriate security access to update the invoice line item because the associated task is complete.", False)

                        Case -10030
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "112 - The invoice line item for invoice '" & sInvoiceNumber & "' has been billed and can not be updated.", False)

                        Case -10020
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "111 - An invoice line item for invoice '" & sInvoiceNumber & "' was not tied to an order.", False)

                        Case -10013
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "147 - The invoice '" & sInvoiceNumber & "' has payments applied against it.", False)

                        Case -10012
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "110 - The system could not insert the an invoice line item for invoice '" & sInvoiceNumber & "'.", False)

                        Case -10011
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "109 - The project specified on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' is linked to a project that does not allow additional costs.", False)

                        Case -10010
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "108 - The invoice, '" & sInvoiceNumber & "', has already been posted and could not be updated or added to.", False)

                        Case -1007
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "107 - An expense account was not found for an order line item for invoice '" & sInvoiceNumber & "' and is required.", False)

                        Case -1006
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "106 - An item was not found on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' and is required.", False)

                        Case -1005
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "105 - A task was not found on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' and is required.", False)

                        Case -1004
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "104 - A project was not found on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' and is required.", False)

                        Case -1003
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "103 - The order tied to an invoice line item for invoice '" & sInvoiceNumber & "' has not been approved.", False)

                        Case -1002
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "102 - The order tied to an invoice line item for invoice '" & sInvoiceNumber & "' could not be found.", False)

                        Case -11
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "101 - The project is not currently accepting costs for invoice '" & sInvoiceNumber & "'.", False)

                        Case -10
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "100 - The invoice number '" & sInvoiceNumber & "' already exists in the system.", False)

                        Case -3
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "99 - The invoice number for invoice '" & sInvoiceNumber & "' was blank and is required.", False)

                        Case -2
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "98 - The invoice date for invoice '" & sInvoiceNumber & "' was blank and is required.", False)

                        ' Codes -1 and -4 name the vendor rather than only the invoice, because
                        ' they concern the vendor lookup.
                        Case -1
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "97 - The vendor '" & sVendorID & "' could not be found.", False)

                        Case -7
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "136 - System Preferences are set to Require GL Accounts, however, an expense account has not been setup.", False)

                        Case -4
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "137 - The vendor '" & sVendorID & " for the invoice '" & sInvoiceNumber & "' is not active.  The invoice cannot be synced.", False)

                        Case -12
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "113 - The invoice '" & sInvoiceNumber & "' has already been posted and could not be updated or added to.", False)

                        Case -30
                            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - Invoice '" & sInvoiceNumber & "' could not be synced. Its order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).", False)
                        ' An unlisted negative code still sets mbSuccessful to False but appends
                        ' no Error element, so the response can show neither an error nor the
                        ' confirmation.
                        Case Else
                    End Select
                End If
            Next
        End If

        ' The confirmation is added once per request, not per line item, and only when every line
        ' item succeeded and the client version meets MIN_POSITIVE_CLIENT_LOGGING_VERSION.
        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Invoice '" & sInvoiceNumber & "' for vendor '" & sVendorID & " was created or updated", False)
        End If

        ' Normal exit point that writes the accumulated document; the exception path saves and
        ' exits earlier, so the document is never written twice.
        xResponseDoc.Save(Response.OutputStream)

    End Sub

End Class
End Namespace
