' Handles three XML requests: saving a line-item invoice, saving a bottom-line invoice built from
' totals, and listing print order headers for a company. Both invoice methods copy the CompanyKey
' and UserKey attributes into page fields. They build parameters from the request's first child
' element and pass them to d under a stored procedure name. A negative ReturnValue is turned into
' a numbered Error element appended to xResponse. Every invoice path ends by saving xResponseDoc
' to Response.OutputStream, so the reply carries whatever Error or Message nodes were added. The
' line-item path depends on order: the header call's non-negative ReturnValue becomes the voucher
' key that every detail call and recalculation uses.
Imports System.Xml
Imports GALTEVIO.Framework
Imports System.Data
Imports System.Web.Security
Imports System.Data.SqlClient

Namespace WJAPP.Modules.DataExchange
Partial Public Class strata
    Inherits System.Web.UI.Page

#Region " Strata "

    ''' <summary>
    ''' Saves one invoice header, then each child of its LineItems element in document order,
    ''' stopping at the first line that fails; the response is written exactly once on every exit
    ''' path.
    ''' </summary>
    Private Sub UpdateBCInvoices(ByVal xRequest As XmlElement)

        ' The flag starts True and is cleared only when a negative ReturnValue comes back; the
        ' closing success Message depends on it.
        mbSuccessful = True

        ' GetAttribute returns an empty string for a missing attribute, and CLng throws on an
        ' empty string, so both keys must be present before any parameter is built.
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))

        Dim x As System.Xml.XmlNode
        Dim xLineItems As XmlNode
        Dim xLineDetail As XmlNode
        Dim yVoucherKey As Long
        Dim iLineNumber As Short

        Dim sVendorID As String
        Dim sInvoiceNo As String

        ' Only the first child of the request is read as the invoice; any further siblings are
        ' ignored.
        x = xRequest.FirstChild

        ' Kept as plain strings so every error text below can name the vendor and invoice even
        ' when the database call fails.
        sVendorID = dbNode(x, "VendorID", False)
        sInvoiceNo = dbNode(x, "InvoiceNumber", False)

        d.RemoveParameters(False)


        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@LinkID", u.DBValue(dbNode(x, "LinkID", False)), 0, 0)
        d.AddParameter("@VendorID", u.DBValue(dbNode(x, "VendorID", False)), 0, 0)
        d.AddParameter("@InvoiceNumber", u.DBValue(dbNode(x, "InvoiceNumber", False)), 0, 0)
        ' The three dates are typed SmallDateTime, which holds only dates between 1900 and 2079 at
        ' minute precision.
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(x, "InvoiceDate", False)))
        d.AddParameter("@MatchedDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(x, "MatchedDate", False)))
        d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(x, "DueDate", False)))
        d.AddParameter("@EstimateID", u.DBValue(dbNode(x, "EstimateID", False)), 0, 0)
        d.AddParameter("@UseDesc", u.DBValue(dbNode(x, "UseDesc", False)), 0, 0)
        d.AddParameter("@Desc", u.DBValue(dbNode(x, "Desc", False)), 0, 0)
        d.AddParameter("@UseOverRidePostingDate", u.DBValue(dbNode(x, "UseOverRidePostingDate", False)), 0, 0)
        d.AddParameter("@OverRidePostingDate", u.DBValue(dbNode(x, "OverRidePostingDate", False)), 0, 0)

        ' If the header call throws, the exception text is returned with the invoice number and
        ' the method exits at once, so no line is attempted and no success Message is added.
        Try
            d.ExecNonQuery("sptStrataBCInvoiceHeader")
        Catch ex As Exception
            Dim sMessage As String
            sMessage = ex.Message
            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "57 - Error on Invoice '" & sInvoiceNo & "' " & ex.Message, False)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try

        ' Negative values are status codes from the header procedure, each mapped to one numbered
        ' message. A negative value not listed here, such as -5, clears mbSuccessful but adds no
        ' Error, so the reply then has neither an Error nor a Message.
        If d.ReturnValue < 0 Then
            mbSuccessful = False
            Select Case d.ReturnValue
                Case -1
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "58 - The vendor '" & sVendorID & "' for the invoice " & sInvoiceNo & " could not be found.", False)
                Case -2
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "59 - The invoice date for the invoice '" & sInvoiceNo & "' was blank and is required.", False)
                Case -3
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "60 - The invoice number was blank and is required.", False)
                Case -4
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "137 - The vendor, '" & sVendorID & "', for the invoice '" & sInvoiceNo & "' is not active.  The invoice cannot be synced.", False)
                Case -10
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "61 - The invoice number '" & sInvoiceNo & "' already exists in the system.", False)
                Case -11
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "62 - The project fo invoice '" & sInvoiceNo & "' is not currently accepting costs.", False)
                Case -12
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "118 - The invoice '" & sInvoiceNo & "' has already been posted and could not be updated or added to.", False)
                Case -13
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "147 - The invoice '" & sInvoiceNo & "' has payments applied against it.", False)
            End Select

        Else
            ' Any non-negative return is taken as the voucher key and reused for every detail line
            ' and for each recalculation.
            yVoucherKey = d.ReturnValue
            ' When LineItems is absent, only the header is saved, and the method falls through to
            ' the success Message check.
            xLineItems = x.SelectSingleNode("LineItems")

            If Not IsNothing(xLineItems) Then
                ' Every child node counts as a line, whatever its name. The counter is a Short, so
                ' a list longer than 32,768 children would overflow it.
                For iLineNumber = 0 To xLineItems.ChildNodes.Count - 1
                    xLineDetail = xLineItems.ChildNodes(iLineNumber)

                    d.RemoveParameters(False)
                    ' Each line gets its own parameter set. Company and invoice fields are not
                    ' repeated; the line is tied to its invoice through the voucher key alone.
                    d.AddParameter("@VoucherKey", yVoucherKey, 0, 0)
                    d.AddParameter("@UserKey", mlUserKey, 0, 0)
                    d.AddParameter("@LinkID", u.DBValue(dbNode(xLineDetail, "LinkID", False)), 0, 0)
                    d.AddParameter("@PODetailLinkID", u.DBValue(dbNode(xLineDetail, "PODetailLinkID", False)), 0, 0)
                    d.AddParameter("@SpotLinkID", u.DBValue(dbNode(xLineDetail, "SpotLinkID", False)), 0, 0)
                    ' Quantity and the four rate and weight values go through OverrideBlank before
                    ' being added as decimals; Quantity uses a last argument of 0, and the rate
                    ' and weight values use 6.
                    d.AddParameterDec("@Quantity", u.DBValue(u.OverrideBlank(dbNode(xLineDetail, "Quantity", False), 0, "", 0)))
                    d.AddParameter("@Comments", u.DBValue(dbNode(xLineDetail, "Comments", False)), 0, 0)
                    ' The billed flag is typed TinyInt, so the element is expected to hold a small
                    ' integer such as 0 or 1.
                    d.AddParameter("@MarkInvoiceAsBilled", SqlDbType.TinyInt, 16, u.DBValue(dbNode(xLineDetail, "MarkInvoiceAsBilled", False)), 0, 0)
                    d.AddParameterDec("@SpotRate", u.DBValue(u.OverrideBlank(dbNode(xLineDetail, "SpotRate", False), 0, "", 6)))
                    d.AddParameterDec("@StnCltWeight", u.DBValue(u.OverrideBlank(dbNode(xLineDetail, "StnCltWeight", False), 0, "", 6)))
                    d.AddParameterDec("@CltWeight", u.DBValue(u.OverrideBlank(dbNode(xLineDetail, "CltWeight", False), 0, "", 6)))
                    d.AddParameterDec("@StnWeight", u.DBValue(u.OverrideBlank(dbNode(xLineDetail, "StnWeight", False), 0, "", 6)))

                    Try
                        d.ExecNonQuery("sptStrataBCInvoiceDetail")

                        ' Detail status codes have their own numbering. Codes -10 and -22 both
                        ' yield message 70, and code -1 repeats the vendor-not-found case from the
                        ' header.
                        If d.ReturnValue < 0 Then
                            mbSuccessful = False
                            Select Case d.ReturnValue
                                Case -1
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "63 - The vendor '" & sVendorID & "' for the invoice '" & sInvoiceNo & "' could not be found.", False)
                                Case -2
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "64 - The order tied to an invoice line item for invoice '" & sInvoiceNo & "' could not be found.", False)
                                Case -3
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "65 - The order tied to an invoice line item for invoice '" & sInvoiceNo & "' has not been approved.", False)
                                Case -4
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "66 - A project was not found on the order tied to an invoice line item for invoice '" & sInvoiceNo & "' and is required.", False)
                                Case -5
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "67 - A task was not found on an order for invoice '" & sInvoiceNo & "' and is required.", False)
                                Case -6
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "68 - An item was not found on the order for invoice '" & sInvoiceNo & "' and is required.", False)
                                Case -7
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "69 - An expense account was not found for an order line item for invoice '" & sInvoiceNo & "' and is required.", False)
                                Case -10
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "70 - The invoice '" & sInvoiceNo & "' has already been posted and could not be updated or added to.", False)
                                Case -11
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "71 - The project specified on an order line item for invoice '" & sInvoiceNo & "' is linked to a project that does not allow additional costs.", False)
                                Case -12
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "72 - The system could not insert the invoice line item for invoice '" & sInvoiceNo & "'.", False)
                                Case -21
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "74 - An invoice line item for invoice '" & sInvoiceNo & "' has been billed and can not be updated.", False)
                                Case -20
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "73 - An invoice line item was not tied to an order for invoice '" & sInvoiceNo & "'.", False)
                                Case -22
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "70 - The invoice '" & sInvoiceNo & "' has already been posted and could not be updated or added to.", False)
                                Case -23
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "140 - The invoice line for invoice '" & sInvoiceNo & "' could not be updated. You do not have the appropriate security access to update the invoice line item because the associated task is complete.", False)
                                Case -30
                                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - Invoice '" & sInvoiceNo & "' could not be synced. Its order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).", False)
                            End Select

                            ' ReturnValue is still negative here, so processing stops at the first
                            ' failing line. Lines already saved stay saved and have already been
                            ' recalculated, while later lines are never sent.
                            If d.ReturnValue < 0 Then
                                xResponseDoc.Save(Response.OutputStream)
                                Exit Sub
                            End If
                        End If

                        ' Recalculation runs after every successful line rather than once at the
                        ' end, so for three lines it runs three times. If a later line fails, the
                        ' voucher totals still match the lines already saved.
                        d.RemoveParameters(False)
                        d.AddParameter("@VoucherKey", yVoucherKey, 0, 0)
                        d.ExecNonQuery("sptVoucherRecalcAmounts")

                    Catch ex2 As Exception
                        ' This catch covers both the detail call and the recalculation, so either
                        ' failure ends the loop the same way. The line's LinkID is included to
                        ' identify which line threw.
                        u.XMLAppendChild(xResponseDoc, xResponse, "Error", "75 - Error on Invoice Detail" & u.XMLGetNodeValue(xLineDetail, "LinkID", Nothing) & " for invoice '" & sInvoiceNo & "' " & ex2.Message, False)
                        xResponseDoc.Save(Response.OutputStream)
                        Exit Sub
                    End Try
                Next iLineNumber
            End If

        End If

        ' A success Message is added only for clients at or above the logging version and only
        ' when no negative code was seen. Older clients get a reply with no nodes added on
        ' success.
        If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION And mbSuccessful = True Then
            u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Invoice '" & sInvoiceNo & "' for vendor '" & sVendorID & " was created or updated", False)
        End If

        ' Reached on success, after a header-level status code, or after a run of lines that all
        ' succeeded; the early exits above save the response themselves.
        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Saves an invoice in one call from its totals and order link, without per-line elements. It
    ''' does not touch mbSuccessful, so the success Message depends only on the ReturnValue.
    ''' </summary>
    Private Sub UpdateBCBottomLineInvoices(ByVal xRequest As XmlElement)

        ' As with the line-item path, a missing key attribute makes CLng throw before anything is
        ' saved.
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        mlUserKey = CLng(xRequest.GetAttribute("UserKey"))
        Dim xInvoice As XmlNode
        Dim sInvoiceNo As String
        Dim sVendorID As String
        Dim sIgnoreDates As String

        ' Only the first child of the request is read as the invoice.
        xInvoice = xRequest.FirstChild
        ' IgnoreDates is passed through as a string and sent to the procedure unchanged.
        sIgnoreDates = u.DBValue(dbNode(xInvoice, "IgnoreDates", False))
        sVendorID = dbNode(xInvoice, "VendorID", False)
        sInvoiceNo = dbNode(xInvoice, "InvoiceNumber", False)

        d.RemoveParameters(False)

        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@IgnoreDates", sIgnoreDates, 0, 0)
        d.AddParameter("@LinkID", u.DBValue(dbNode(xInvoice, "LinkID", False)), 0, 0)
        d.AddParameter("@VendorID", dbNode(xInvoice, "VendorID", False), 0, 0)
        d.AddParameter("@InvoiceNumber", u.DBValue(dbNode(xInvoice, "InvoiceNumber", False)), 0, 0)
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoice, "InvoiceDate", False)))
        d.AddParameter("@MatchedDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoice, "MatchedDate", False)))
        d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(dbNode(xInvoice, "DueDate", False)))
        d.AddParameter("@EstimateID", u.DBValue(dbNode(xInvoice, "EstimateID", False)), 0, 0)
        ' POLinkID ties this invoice to an existing purchase order; status codes -1 and -2 below
        ' report that order missing or unapproved.
        d.AddParameter("@POLinkID", u.DBValue(dbNode(xInvoice, "POLinkID", False)), 0, 0)
        Dim sInvoiceMonth As String
        sInvoiceMonth = u.DBValue(dbNode(xInvoice, "InvoiceMonth", False))
        ' Single-digit months are zero-padded, so "3" becomes "03" while "11" is unchanged. An
        ' empty value has length zero and stays empty.
        If sInvoiceMonth.Length = 1 Then
            sInvoiceMonth = "0" & sInvoiceMonth
        End If
        d.AddParameter("@InvoiceMonth", sInvoiceMonth, 0, 0)
        ' The prefix assumes a two-digit year, so "xy" becomes "20xy". A four-digit value would
        ' become six digits, and an empty value becomes just "20".
        d.AddParameter("@InvoiceYear", "20" + u.DBValue(dbNode(xInvoice, "InvoiceYear", False)), 0, 0)
        ' Both totals come from the DollarsApprovedGross and DollarsApprovedNet elements, not from
        ' elements named after the parameters.
        d.AddParameter("@TotalInvoiceGross", SqlDbType.Decimal, 16, u.DBValue(dbNode(xInvoice, "DollarsApprovedGross", False)), 24, 6)
        d.AddParameter("@TotalInvoiceNet", SqlDbType.Decimal, 16, u.DBValue(dbNode(xInvoice, "DollarsApprovedNet", False)), 24, 6)
        d.AddParameter("@UseDesc", u.DBValue(dbNode(xInvoice, "UseDesc", False)), 0, 0)
        d.AddParameter("@Desc", u.DBValue(dbNode(xInvoice, "Desc", False)), 0, 0)
        d.AddParameter("@UseOverRidePostingDate", u.DBValue(dbNode(xInvoice, "UseOverRidePostingDate", False)), 0, 0)
        d.AddParameter("@OverRidePostingDate", u.DBValue(dbNode(xInvoice, "OverRidePostingDate", False)), 0, 0)

        ' On an exception, the invoice number is read again from the node rather than from
        ' sInvoiceNo, and the method exits without a success Message.
        Try
            d.ExecNonQuery("sptStrataBottomLineInvoice")
        Catch ex As Exception
            Dim sMessage As String
            sMessage = ex.Message
            u.XMLAppendChild(xResponseDoc, xResponse, "Error", "57 - Error on Invoice " & u.XMLGetNodeValue(xInvoice, "InvoiceNumber", Nothing) & " " & ex.Message, False)
            xResponseDoc.Save(Response.OutputStream)
            Exit Sub
        End Try


        ' The codes use the 1000-range message numbers plus a few shared ones (139, 147, 150). A
        ' negative value not listed adds nothing, and the success branch is skipped, so the reply
        ' is left with neither node.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1064 - The associated purchase order for the invoice '" & sInvoiceNo & "' could not be found.", False)
                Case -2
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1065 - The associated purchase order for the invoice '" & sInvoiceNo & "' has not been approved.", False)
                Case -3
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1058 - The vendor '" & sVendorID & "' for the invoice '" & sInvoiceNo & "' could not be found.", False)
                Case -4
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1118 - The invoice '" & sInvoiceNo & "' has already been posted and could not be updated or added to.", False)
                Case -5
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1119 - One or more invoice detail lines on invoice '" & sInvoiceNo & "' have been billed or written off, the invoice cannot be updated.", False)
                Case -6
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1120 - One or more invoice detail lines on invoice '" & sInvoiceNo & "' are currently on a billing worksheet, the invoice cannot be updated.", False)
                Case -7
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1059 - The invoice date for the invoice '" & sInvoiceNo & "' was blank and is required.", False)
                Case -8
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1060 - The invoice number was blank and is required.", False)
                Case -9
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1061 - The invoice number '" & sInvoiceNo & "' already exists in the system.", False)
                Case -10
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1062 - The project is not currently accepting costs.", False)
                Case -11
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1121 - One or more invoice detail lines on invoice '" & sInvoiceNo & "' could not be deleted.", False)
                Case -12
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1122 - The associated purchase order lines for invoice '" & sInvoiceNo & "' could not be updated.", False)
                Case -13
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1123 - A project was not found on an order line while trying to add bottom line invoice '" & sInvoiceNo & "' and is required.", False)
                Case -14
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1124 - A task was not found on an order line while trying to add bottom line invoice '" & sInvoiceNo & "' and is required.", False)
                Case -15
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1125 - An item was not found on an order line while trying to add bottom line invoice '" & sInvoiceNo & "' and is required.", False)
                Case -16
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1126 - An expense account was not found while trying to add bottom line invoice '" & sInvoiceNo & "' and is required.", False)
                Case -17
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1127 - While adding the bottom line invoice '" & sInvoiceNo & "', an order line was tied to a project that does not allow additional costs.", False)
                Case -18
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1128 - The system could not insert an invoice detail line while trying to add bottom line invoice '" & sInvoiceNo & "'.", False)
                Case -19
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1129 - The bottom line invoice '" & sInvoiceNo & "' could not be added or updated.  The difference between the invoice amount and the total cost of the order could not be applied.", False)
                Case -20
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "1137 - The vendor '" & sVendorID & "' for bottom line invoice '" & sInvoiceNo & "' is not active.  The invoice cannot be synced.", False)
                Case -21
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "139 - A line item invoice '" & sInvoiceNo & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.", False)
                Case -22
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "147 - The invoice '" & sInvoiceNo & "' has payments applied against it.", False)
                Case -30
                    u.XMLAppendChild(xResponseDoc, xResponse, "Error", "150 - Invoice '" & sInvoiceNo & "' could not be synced. Its order uses DORLEMEX Commission but no media commission was found (a commission greater than 0 is required unless the order is prebilled at Net). Set it on the project or client (see Get Markup From).", False)

            End Select

        Else
            ' Success is reported only for clients at or above the logging version; older clients
            ' get a reply with no nodes added.
            If miClientVersion >= MIN_POSITIVE_CLIENT_LOGGING_VERSION Then
                u.XMLAppendChild(xResponseDoc, xResponse, "Message", "Bottom Line Invoice '" & sInvoiceNo & "' for vendor '" & sVendorID & "' was created or updated", False)
            End If

        End If

        ' The single save point for both the status-code branch and the success branch.
        xResponseDoc.Save(Response.OutputStream)

    End Sub

    ''' <summary>
    ''' Returns the print order list for the company named in the request. The dataset's XML is
    ''' written straight to the response instead of going through xResponseDoc, so this reply never
    ''' carries the Error or Message nodes, and an exception here is not caught in this method.
    ''' </summary>
    Private Sub GetPrintOrderHeaders(ByVal xRequest As XmlElement)
        mlCompanyKey = CLng(xRequest.GetAttribute("CompanyKey"))
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        ds = d.ExecuteDataset("sptStrataPrintOrderGetList")
        ds.WriteXml(Response.OutputStream)
    End Sub
#End Region


End Class
End Namespace
