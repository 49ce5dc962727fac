' Syncs one printed invoice from an XML request into the database and writes the outcome back as
' XML. The request element's attributes supply the company and user keys, and its first child
' supplies the invoice fields. Those fields are bound as parameters to the stored procedure
' sptStrataPrintInvoice. A negative return code is mapped to a numbered error message, and the
' class's shared response document is written to the page's output stream. The page must create
' xResponseDoc and its xResponse node before calling this method, because every outcome is
' appended to them.
#Region " Imports "

Imports System.Xml
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SqlClient

#End Region

Namespace WJAPP.Modules.DataExchange
    Partial Public Class strata
        Inherits System.Web.UI.Page

#Region "Global Variables"

#End Region

#Region "Update Invoices"
        ''' <summary>
        ''' The method records its outcome in the class-level mbSuccessful flag and in xResponseDoc
        ''' rather than returning a value. That shared state is what the rest of the page can see
        ''' after the call.
        ''' </summary>
        Private Sub UpdatePrintInvoices(ByVal xRequest As XmlElement)

            Dim xNode As XmlNode
            Dim sVendorID As String
            Dim sInvoiceNumber As String

            ' The flag is set to True at the start of each call, and only a negative return code
            ' clears it. This keeps a failure from an earlier request from suppressing the success
            ' message for this one.
            mbSuccessful = True

            ' GetAttribute returns an empty string when an attribute is missing, so a request
            ' without CompanyKey or UserKey still reaches the parameter binding below.
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
            mlUserKey = xRequest.GetAttribute("UserKey")

            ' Only the first child of the request is processed. Any further invoice nodes in the
            ' same request are ignored by this method.
            xNode = xRequest.FirstChild

            ' The vendor ID and invoice number are kept in locals only to build the messages
            ' below. The parameters further down read the same nodes again on their own.
            sVendorID = dbNode(xNode, "VendorID", False)
            sInvoiceNumber = dbNode(xNode, "InvoiceNumber", False)

            ' The parameter list is reset before binding, so the procedure receives only the
            ' parameters added in this call.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
            d.AddParameter("@UserKey", mlUserKey, 0, 0)
            d.AddParameter("@LinkID", u.DBValue(dbNode(xNode, "LinkID", False)), 0, 0)
            d.AddParameter("@VendorID", u.DBValue(dbNode(xNode, "VendorID", False)), 0, 0)
            d.AddParameter("@InvoiceNumber", u.DBValue(dbNode(xNode, "InvoiceNumber", False)), 0, 0)
            ' The three invoice dates are bound with an explicit SmallDateTime type.
            ' OverRidePostingDate further down is bound without one.
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xNode, "InvoiceDate", False)))
            d.AddParameter("@ClearedDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xNode, "ClearedDate", False)))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xNode, "DueDate", False)))
            d.AddParameter("@PODetailLinkID", u.DBValue(dbNode(xNode, "PODetailLinkID", False)), 0, 0)
            ' Quantity goes through OverrideBlank and is bound through the decimal-specific
            ' helper, unlike the other numeric fields.
            d.AddParameterDec("@Quantity", u.OverrideBlank(dbNode(xNode, "Quantity", False), 0, "", 0))
            d.AddParameter("@Comments", u.DBValue(dbNode(xNode, "Comments", False)), 0, 0)
            ' MarkInvoiceAsBilled is the only parameter bound as TinyInt, with a size argument of
            ' 16.
            d.AddParameter("@MarkInvoiceAsBilled", SqlDbType.TinyInt, 16, u.DBValue(dbNode(xNode, "MarkInvoiceAsBilled", False)), 0, 0)

            d.AddParameter("@EstimateID", u.DBValue(dbNode(xNode, "EstimateID", False)), 0, 0)
            ' The cost and percentage fields are typed Money and pass through OverrideBlank with
            ' identical arguments, so a blank node is replaced before binding.
            d.AddParameter("@InvoiceGrossCost", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "InvoiceGrossCost", False), 0, "", 6))
            d.AddParameter("@IlNetPercent", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "IlNetPercent", False), 0, "", 6))
            d.AddParameter("@CalCltNetType", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "CalCltNetType", False), 0, "", 6))

            d.AddParameter("@IlCltNetPercent", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "IlCltNetPercent", False), 0, "", 6))
            ' IlCltGrossPercent gets the same OverrideBlank treatment but is also wrapped in
            ' DBValue and has no explicit SQL type.
            d.AddParameter("@IlCltGrossPercent", u.DBValue(u.OverrideBlank(dbNode(xNode, "IlCltGrossPercent", False), 0, "", 6)), 0, 0)
            d.AddParameter("@UseDesc", u.DBValue(dbNode(xNode, "UseDesc", False)), 0, 0)
            d.AddParameter("@Desc", u.DBValue(dbNode(xNode, "Desc", False)), 0, 0)
            d.AddParameter("@UseOverRidePostingDate", u.DBValue(dbNode(xNode, "UseOverRidePostingDate", False)), 0, 0)
            d.AddParameter("@OverRidePostingDate", u.DBValue(dbNode(xNode, "OverRidePostingDate", False)), 0, 0)

            d.AddParameter("@InvoiceNetCost", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "InvoiceNetCost", False), 0, "", 6))
            d.AddParameter("@InvoiceCltNet", SqlDbType.Money, u.OverrideBlank(dbNode(xNode, "InvoiceCltNet", False), 0, "", 6))

            ' If the procedure throws, the exception text is appended as an Error element and the
            ' response is saved at once. The method then exits, so the return-code checks and the
            ' success message are skipped, and mbSuccessful stays True.
            Try

                d.ExecNonQuery("sptStrataPrintInvoice")


            Catch ex As Exception
                u.XMLAppendChild(xResponseDoc, xResponse, "Error", ex.Message, False)
                xResponseDoc.Save(Response.OutputStream)
                Exit Sub
            End Try

            ' Only a negative return value counts as a failure; zero or positive is success. A
            ' negative code with no matching Case still clears the flag but appends no Error
            ' element, so the response then carries neither an error nor a success message.
            If d.ReturnValue < 0 Then
                mbSuccessful = False
                ' Each message starts with its own number, which differs from the return code. For
                ' example, a return value of -10 for invoice "A1" produces "100 - The invoice
                ' number 'A1' already exists in the system."
                Select Case d.ReturnValue

                    Case -30
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - Invoice '" & sInvoiceNumber & "' could not be synced. Its order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).", False)
                    Case -1
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "97 - The vendor '" & sVendorID & "' could not be found.", False)
                    Case -2
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "98 - The invoice date for Invoice '" & sInvoiceNumber & "' was blank and is required.", False)
                    Case -3
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "99 - The invoice number was blank and is required.", False)
                    Case -4
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "137 - The vendor '" & sVendorID & "' for the invoice '" & sInvoiceNumber & "' is not active.  The invoice cannot be synced.", False)
                    Case -7
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "136 - System Preferences are set to Require GL Accounts, however, an expense account has not been setup.", False)
                    Case -10
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "100 - The invoice number '" & sInvoiceNumber & "'  already exists in the system.", False)
                    Case -11
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "101 - The project for Invoice '" & sInvoiceNumber & "' is not currently accepting costs.", False)
                    Case -12
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "113 - The invoice '" & sInvoiceNumber & "' has already been posted and could not be updated or added to.", False)
                    Case -13
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "147 - The invoice '" & sInvoiceNumber & "' has payments applied against it.", False)

                        'InvoiceLine Errors
                    Case -1002
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "102 - The order tied to an invoice line item for invoice '" & sInvoiceNumber & "' could not be found.", False)
                    Case -1003
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "103 - The order tied to an invoice line item for invoice '" & sInvoiceNumber & "' has not been approved.", False)
                    Case -1004
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "104 - A project was not found on the order tied to an invoice line for invoice '" & sInvoiceNumber & "' item and is required.", False)
                    Case -1005
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "105 - A task was not found on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' and is required.", False)
                    Case -1006
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "106 - An item was not found on the order tied to an invoice line item for invoice '" & sInvoiceNumber & "' and is required.", False)
                    Case -1007
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "107 - An expense account was not found for an order line item for invoice '" & sInvoiceNumber & "' and is required.", False)
                    Case -10010
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "108 - The invoice, '" & sInvoiceNumber & "', has already been posted and could not be updated or added to.", False)
                    Case -10011
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "109 - The project specified on the order tied to an invoice line item is linked to a project that does not allow additional costs.", False)
                    Case -10012
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "110 - The system could not insert the an invoice line item for invoice '" & sInvoiceNumber & "'.", False)
                    Case -10020
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "111 - An invoice line item was not tied to an order for invoice '" & sInvoiceNumber & "'.", False)
                    Case -10030
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "112 - The invoice line item has been billed and can not be updated for invoice '" & sInvoiceNumber & "'.", False)
                    Case -10031
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "140 - The invoice line for invoice '" & sInvoiceNumber & "' could not be updated. You do not have the appropriate security access to update the invoice line item because the associated task is complete.", False)

                End Select
            End If

            ' The success message is added only when the client version is at or above
            ' MIN_POSITIVE_CLIENT_LOGGING_VERSION and no negative code was returned. Older clients
            ' get a response with no Message element on success.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful Then
                u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Invoice '" & sInvoiceNumber & "' for vendor '" & sVendorID & " was created or updated", False)
            End If


            ' Every path that is not an exception ends here. The whole document is written,
            ' including anything appended to xResponse before this call.
            xResponseDoc.Save(Response.OutputStream)

        End Sub
#End Region

    End Class

End Namespace
