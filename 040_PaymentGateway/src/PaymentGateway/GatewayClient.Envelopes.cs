/*
 * Builds SOAP request envelopes by hand for two gateway styles, plus one form-post path, sends
 * them through the shared gateway call and maps the replies back into response fields. Each
 * builder appends literal tags and calls Encoder.WriteElement with names and values taken either
 * from the indexed field map (GetFieldName/GetFieldValue) or from named extra fields
 * (FindExtraFieldValue). The finished text is set with SetRequestContentType and SetRequestBody
 * ahead of RunGatewayCall. The raw reply is stored with SetSlashDelimitedField both after success
 * and before a failure is rethrown. Which element is written depends on GetTransactionKind
 * together with a per-gateway type selector, while SetRecurringCosts adds form fields and uses
 * RunFallbackCall instead.
 */
using System;
using System.Text;
using System.Timers;
using System.Web;


namespace PaymentGateway
{
    internal sealed partial class GatewayClient : GatewayFieldMap
    {
        /// <summary>
        /// Encapsulates the CRD requests
        /// </summary>
        protected internal int BuildPaymentEnvelope()
        {
            // result is never changed, so the method returns 0 whenever it returns; failures leave
            // it only as a CodedException.
            int result = 0;
            // request accumulates the whole envelope; address is a scratch buffer that is cleared
            // and refilled for each nested address block, and its text then becomes the value of a
            // single element in request.
            TextBuffer request = new TextBuffer();
            TextBuffer address = new TextBuffer();
            // This builder starts with a utf-8 XML declaration, which matches the charset given in
            // the content type set after the envelope is closed.
            request.Append("<?xml version=\"1.0\" encoding=\"utf-8\" ?>\r\n");
            request.Append("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
            request.Append("<soap:Body>\r\n");
            // Transaction kind 3 builds a read-only inquiry that carries only the header and the
            // ID from field 60; every other kind builds a CRD request. In both cases
            // GetFirstDataPayPointTransactionType() == 0 picks the recurring-payment element, and
            // any other value picks the registration element.
            if (GetTransactionKind() == 3)
            {
                if (GetFirstDataPayPointTransactionType() == 0)
                {
                    request.Append("<RecurringPaymentInquiry xmlns=\"http://govconnect.com/epay\">\r\n");
                    request.Append("<request>\r\n");
                    // The header is written the same way in all four request shapes: fields 0 and
                    // 1 under their mapped names, then the PaymentChannel and SourceIP extra
                    // fields.
                    request.Append("<Header>\r\n");
                    this.Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
                    this.Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
                    this.Encoder.WriteElement(request, "PaymentChannel", FindExtraFieldValue("PaymentChannel"));
                    this.Encoder.WriteElement(request, "SourceIP", FindExtraFieldValue("SourceIP"));
                    request.Append("\r\n</Header>\r\n");
                    // Field 60 goes out as RecurringID here and as RegistrationID in the
                    // registration inquiry, so the same input value serves both lookups.
                    this.Encoder.WriteElement(request, "RecurringID", GetFieldValue(60));
                    request.Append("\r\n</request>\r\n");
                    request.Append("</RecurringPaymentInquiry>\r\n");
                }
                else
                {
                    request.Append("<RegistrationInquiry xmlns=\"http://govconnect.com/epay\">\r\n");
                    request.Append("<request>\r\n");
                    request.Append("<Header>\r\n");
                    this.Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
                    this.Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
                    this.Encoder.WriteElement(request, "PaymentChannel", FindExtraFieldValue("PaymentChannel"));
                    this.Encoder.WriteElement(request, "SourceIP", FindExtraFieldValue("SourceIP"));
                    request.Append("\r\n</Header>\r\n");
                    this.Encoder.WriteElement(request, "RegistrationID", GetFieldValue(60));
                    request.Append("\r\n</request>\r\n");
                    request.Append("</RegistrationInquiry>\r\n");
                }
            }
            else
            {
                // The opening element is chosen here and the matching closing element is chosen
                // again by the same test near the end of this branch, so both tests must be
                // changed together or the XML will not balance.
                if (GetFirstDataPayPointTransactionType() == 0)
                {
                    request.Append("<RecurringPaymentCRD xmlns=\"http://govconnect.com/epay\">\r\n");
                }
                else
                {
                    request.Append("<RegistrationCRD xmlns=\"http://govconnect.com/epay\">\r\n");
                }
                request.Append("<request>\r\n");
                request.Append("<Header>\r\n");
                this.Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
                this.Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
                this.Encoder.WriteElement(request, "PaymentChannel", FindExtraFieldValue("PaymentChannel"));
                this.Encoder.WriteElement(request, "SourceIP", FindExtraFieldValue("SourceIP"));
                request.Append("\r\n</Header>\r\n");
                // A non-empty Action extra field overrides the value of field 54 while keeping
                // field 54's element name; with Action set to a value A and field 54 set to a
                // value B, A is written and B is ignored.
                this.Encoder.WriteElement(request, GetFieldName(54), LengthOf(FindExtraFieldValue("Action")) > 0 ? FindExtraFieldValue("Action") : GetFieldValue(54));
                if (GetFirstDataPayPointTransactionType() == 0)
                {
                    // Recurring requests send field 60 as RecurringID followed by a
                    // RecurringPaymentInfo block, whose child order follows the field indices
                    // listed here, not their numeric order.
                    this.Encoder.WriteElement(request, "RecurringID", GetFieldValue(60));
                    request.Append("\r\n<RecurringPaymentInfo>\r\n");
                    this.Encoder.WriteElement(request, GetFieldName(56), GetFieldValue(56));
                    this.Encoder.WriteElement(request, GetFieldName(50), GetFieldValue(50));
                    this.Encoder.WriteElement(request, GetFieldName(51), GetFieldValue(51));
                    this.Encoder.WriteElement(request, GetFieldName(48), GetFieldValue(48));
                    this.Encoder.WriteElement(request, "IntervalParam1", FindExtraFieldValue("IntervalParam1"));
                    this.Encoder.WriteElement(request, "IntervalParam2", FindExtraFieldValue("IntervalParam2"));
                    this.Encoder.WriteElement(request, "IntervalParam3", FindExtraFieldValue("IntervalParam3"));
                    this.Encoder.WriteElement(request, "IntervalParam4", FindExtraFieldValue("IntervalParam4"));
                    this.Encoder.WriteElement(request, GetFieldName(46), GetFieldValue(46));
                    // The fee value comes from GetConvenienceFee() rather than from the field map,
                    // so it is the only computed value inside this block.
                    this.Encoder.WriteElement(request, "ConvFeeAmount", GetConvenienceFee());
                    this.Encoder.WriteElement(request, GetFieldName(59), GetFieldValue(59));
                    this.Encoder.WriteElement(request, "ScheduleType", FindExtraFieldValue("ScheduleType"));
                    request.Append("\r\n</RecurringPaymentInfo>\r\n");
                }
                else
                {
                    this.Encoder.WriteElement(request, "LookupReference", FindExtraFieldValue("LookupReference"));
                    // The terms flag is read through its own getter and rendered by
                    // FormatBooleanField before it is written as text.
                    this.Encoder.WriteElement(request, "AgreedToTerms", FormatBooleanField(GetFirstDataPayPointAgreedToTerms()));
                    this.Encoder.WriteElement(request, "RegisterID", GetFieldValue(60));

                    // The bank branch is taken as soon as field 14 or field 13 holds any text;
                    // only when both are empty does the card branch run, so a request carrying
                    // both bank and card data is sent as EFT.
                    if ((LengthOf(GetFieldValue(14)) > 0) || (LengthOf(GetFieldValue(13)) > 0))
                    {
                        request.Append("\r\n<PaymentInfo>\r\n");
                        // An explicit PaymentMedium extra field wins; otherwise account class 1
                        // yields BusinessCheck and every other class yields eCheck.
                        if (LengthOf(FindExtraFieldValue("PaymentMedium")) > 0)
                            this.Encoder.WriteElement(request, "PaymentMedium", FindExtraFieldValue("PaymentMedium"));
                        else
                            if (bankAccount.GetAccountClass() == 1)
                                this.Encoder.WriteElement(request, "PaymentMedium", "BusinessCheck");
                            else
                                this.Encoder.WriteElement(request, "PaymentMedium", "eCheck");
                        request.Append("\r\n<PaymentInfoEFT>\r\n");
                        this.Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
                        this.Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.WriteElement(request, "BankState", FindExtraFieldValue("BankState"));
                        this.Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
                        this.Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
                        this.Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
                        // Account class 0 sends field 22 under the tag SSN; any other class sends
                        // field 23 and then sends the same field 22 value under FederalTaxID.
                        if (bankAccount.GetAccountClass() == 0)
                        {
                            this.Encoder.WriteElement(request, "SSN", GetFieldValue(22));
                        }
                        else
                        {
                            this.Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
                            this.Encoder.WriteElement(request, "FederalTaxID", GetFieldValue(22));
                        }
                        this.Encoder.WriteElement(request, "AuthorizationMedium", FindExtraFieldValue("AuthorizationMedium"));
                        this.Encoder.WriteElement(request, "PreNoteStatus", FindExtraFieldValue("PreNoteStatus"));
                        // The address buffer is cleared before reuse, the address fields are
                        // written into it, and its whole text is then passed as the value of the
                        // AddressBilling element.
                        address.Clear();
                        this.Encoder.WriteElement(address, GetFieldName(25), GetFieldValue(25));
                        this.Encoder.WriteElement(address, GetFieldName(26), GetFieldValue(26));
                        this.Encoder.WriteElement(address, GetFieldName(34), GetFieldValue(34));
                        this.Encoder.WriteElement(address, GetFieldName(33), GetFieldValue(33));
                        this.Encoder.WriteElement(address, GetFieldName(27), GetFieldValue(27));
                        this.Encoder.WriteElement(address, GetFieldName(28), GetFieldValue(28));
                        this.Encoder.WriteElement(address, GetFieldName(29), GetFieldValue(29));
                        this.Encoder.WriteElement(address, GetFieldName(30), GetFieldValue(30));
                        this.Encoder.WriteElement(address, GetFieldName(31), GetFieldValue(31));
                        this.Encoder.WriteElement(address, GetFieldName(32), GetFieldValue(32));
                        this.Encoder.WriteElement(request, "AddressBilling", address.GetText());
                        request.Append("\r\n</PaymentInfoEFT>\r\n");
                        request.Append("</PaymentInfo>\r\n");
                    }
                    else
                    {
                        request.Append("\r\n<PaymentInfo>\r\n");
                        // An explicit PaymentMedium extra field wins here too; otherwise a card
                        // that is not keyed is sent as POS and a keyed card as CreditCard.
                        if (LengthOf(FindExtraFieldValue("PaymentMedium")) > 0)
                            this.Encoder.WriteElement(request, "PaymentMedium", FindExtraFieldValue("PaymentMedium"));
                        else if (!card.IsKeyed())
                        {
                            this.Encoder.WriteElement(request, "PaymentMedium", "POS");
                        }
                        else
                            this.Encoder.WriteElement(request, "PaymentMedium", "CreditCard");
                        request.Append("\r\n<PaymentInfoCC>\r\n");
                        this.Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
                        // The expiration is passed through FormatExpirationDate(2) instead of the
                        // raw value of field 2.
                        this.Encoder.WriteElement(request, GetFieldName(2), FormatExpirationDate(2));
                        this.Encoder.WriteElement(request, GetFieldName(56), GetFieldValue(56));
                        // At most one track element is written: track 1 is preferred when present,
                        // track 2 is used only without it, and neither is written when the card
                        // has no track.
                        if (card.HasTrack1())
                            this.Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
                        else if (card.HasTrack2())
                            this.Encoder.WriteElement(request, GetFieldName(10), GetFieldValue(10));
                        this.Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
                        // The billing block for cards adds field 7, which the EFT billing block
                        // leaves out; the buffer is cleared again before the shipping block so the
                        // two addresses do not run together.
                        address.Clear();
                        this.Encoder.WriteElement(address, GetFieldName(25), GetFieldValue(25));
                        this.Encoder.WriteElement(address, GetFieldName(26), GetFieldValue(26));
                        this.Encoder.WriteElement(address, GetFieldName(7), GetFieldValue(7));
                        this.Encoder.WriteElement(address, GetFieldName(34), GetFieldValue(34));
                        this.Encoder.WriteElement(address, GetFieldName(33), GetFieldValue(33));
                        this.Encoder.WriteElement(address, GetFieldName(27), GetFieldValue(27));
                        this.Encoder.WriteElement(address, GetFieldName(28), GetFieldValue(28));
                        this.Encoder.WriteElement(address, GetFieldName(29), GetFieldValue(29));
                        this.Encoder.WriteElement(address, GetFieldName(30), GetFieldValue(30));
                        this.Encoder.WriteElement(address, GetFieldName(31), GetFieldValue(31));
                        this.Encoder.WriteElement(address, GetFieldName(32), GetFieldValue(32));
                        this.Encoder.WriteElement(request, "BillingAddress", address.GetText());
                        address.Clear();
                        // The shipping address uses fields 36 to 45 in the same element order
                        // pattern as the billing block.
                        this.Encoder.WriteElement(address, GetFieldName(36), GetFieldValue(36));
                        this.Encoder.WriteElement(address, GetFieldName(37), GetFieldValue(37));
                        this.Encoder.WriteElement(address, GetFieldName(45), GetFieldValue(45));
                        this.Encoder.WriteElement(address, GetFieldName(44), GetFieldValue(44));
                        this.Encoder.WriteElement(address, GetFieldName(38), GetFieldValue(38));
                        this.Encoder.WriteElement(address, GetFieldName(39), GetFieldValue(39));
                        this.Encoder.WriteElement(address, GetFieldName(40), GetFieldValue(40));
                        this.Encoder.WriteElement(address, GetFieldName(41), GetFieldValue(41));
                        this.Encoder.WriteElement(address, GetFieldName(42), GetFieldValue(42));
                        this.Encoder.WriteElement(address, GetFieldName(43), GetFieldValue(43));
                        this.Encoder.WriteElement(request, "ShippingAddress", address.GetText());
                        this.Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8));
                        this.Encoder.WriteElement(request, "ECommerceGoodsFlag", FindExtraFieldValue("ECommerceGoodsFlag"));
                        this.Encoder.WriteElement(request, GetFieldName(11), GetFieldValue(11));
                        this.Encoder.WriteElement(request, GetFieldName(12), GetFieldValue(12));
                        request.Append("\r\n</PaymentInfoCC>\r\n");
                        request.Append("</PaymentInfo>\r\n");
                    }
                }

                // The closing tag is chosen by the same transaction-type test as the opening tag
                // written earlier in this branch.
                request.Append("</request>\r\n");
                if (GetFirstDataPayPointTransactionType() == 0)
                    request.Append("</RecurringPaymentCRD>\r\n");
                else
                    request.Append("</RegistrationCRD>\r\n");
            }
            request.Append("</soap:Body>\r\n");
            request.Append("</soap:Envelope>\r\n");
            // Content type and body are both set from the finished envelope ahead of
            // RunGatewayCall.
            SetRequestContentType("text/xml; charset=utf-8");
            SetRequestBody(request.GetText());
            try
            {
                RunGatewayCall();
            }
            catch (CodedException ex)
            {
                // The reply data is stored even on failure, so response fields hold whatever came
                // back before the exception propagates.
                SetSlashDelimitedField(response.GetData());
                // The reply is parsed into a tree; when the node checked by HasNode exists, the
                // parser moves there and a new CodedException is thrown that keeps the original
                // error code but uses that node's value as its message, otherwise the original
                // exception is rethrown.
                MarkupParser parser = new MarkupParser(null, "");
                parser.SetBuildTree(true);
                parser.WriteString(response.GetData());
                if (parser.HasNode(""))
                {
                    parser.ValidatePath("");
                    throw new CodedException(ex.ErrorCode(), parser.GetCurrentValue());
                }
                else
                {
                    throw ex;
                }
            }
            // The success path stores the reply the same way as the failure path does.
            SetSlashDelimitedField(response.GetData());
            return result;
        }

        /// <summary>
        /// Builds one customer, account or transaction operation and then reads approval and IDs
        /// out of the reply. GetGoToBillingTransactionType selects the entity (1 customer, 2
        /// account, 0 transaction, anything else throws 593), and GetTransactionKind selects the
        /// operation (0 or 1 save, 2 delete, 3 fetch by ID). Returns 0 whenever it returns.
        /// </summary>
        private int BuildGoToBillingEnvelope()
        {
            int result = 0;
            // headers collects the SOAPAction line for the chosen operation, optionally followed
            // by configured extra headers.
            TextBuffer headers = new TextBuffer();
            TextBuffer request = new TextBuffer();
            // Unlike the other builder, this envelope starts without an XML declaration and
            // declares the ns1 prefix used by every operation element.
            request.Append("<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:ns1=\"urn:GTB\">");
            request.Append("<SOAP-ENV:Body>\r\n");
            if (GetGoToBillingTransactionType() == 1)
            {
                if ((GetTransactionKind() == 0) || (GetTransactionKind() == 1))
                {
                    request.Append("<ns1:saveCustomer>\r\n");
                    // Merchant credentials are written right after each operation's opening
                    // element, so they come before the request body in every operation.
                    WriteMerchantAuth(request);
                    request.Append("  <saveCustomerRequest>\r\n");
                    // Field 60 is the record ID here; field 57 supplies the name, field 31 is
                    // written as zip and field 58 as notes.
                    this.Encoder.WriteElement(request, "customer_id", GetFieldValue(60));
                    this.Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
                    this.Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
                    this.Encoder.WriteElement(request, "customer_name", GetFieldValue(57));
                    this.Encoder.WriteElement(request, "display_as", FindExtraFieldValue("display_as"));
                    this.Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
                    this.Encoder.WriteElement(request, GetFieldName(27), GetFieldValue(27));
                    this.Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
                    this.Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
                    this.Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
                    this.Encoder.WriteElement(request, "zip", GetFieldValue(31));
                    this.Encoder.WriteElement(request, GetFieldName(34), GetFieldValue(34));
                    this.Encoder.WriteElement(request, GetFieldName(33), GetFieldValue(33));
                    this.Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
                    this.Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
                    this.Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
                    this.Encoder.WriteElement(request, "notes", GetFieldValue(58));
                    this.Encoder.WriteElement(request, "active", FindExtraFieldValue("active"));
                    this.Encoder.WriteElement(request, "hidden", FindExtraFieldValue("hidden"));
                    request.Append("\r\n  </saveCustomerRequest>\r\n");
                    request.Append("\r\n</ns1:saveCustomer>\r\n");
                    // Set replaces the buffer contents, and each branch sets exactly one
                    // SOAPAction that names the same operation as its element.
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveCustomer\"");
                }
                else if (GetTransactionKind() == 2)
                {
                    request.Append("<ns1:deleteCustomer>\r\n");
                    WriteMerchantAuth(request);
                    // Delete and fetch requests carry only field 60 as the text of a single
                    // request element, with no nested fields.
                    this.Encoder.WriteElement(request, "deleteCustomerRequest", GetFieldValue(60));
                    request.Append("\r\n</ns1:deleteCustomer>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteCustomer\"");
                }
                else if (GetTransactionKind() == 3)
                {
                    request.Append("<ns1:getCustomerById>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.WriteElement(request, "getCustomerByIdRequest", GetFieldValue(60));
                    request.Append("\r\n</ns1:getCustomerById>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/getCustomerById\"");
                }
            }
            else if (GetGoToBillingTransactionType() == 2)
            {
                if ((GetTransactionKind() == 0) || (GetTransactionKind() == 1))
                {
                    request.Append("<ns1:saveAccount>\r\n");
                    WriteMerchantAuth(request);
                    request.Append("  <saveAccountRequest>\r\n");
                    this.Encoder.WriteElement(request, "account_id", GetFieldValue(60));
                    this.Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
                    this.Encoder.WriteElement(request, "account_name", GetFieldValue(57));
                    // When HasCardOrBillingData() is true, fields 14, 13 and 17 go out with type
                    // "1"; otherwise fields 4, 7, 2 (through FormatExpirationDate), 5 and cc_zip
                    // go out with type "2".
                    if (HasCardOrBillingData())
                    {
                        this.Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.WriteElement(request, "enabled", FindExtraFieldValue("enabled"));
                        this.Encoder.WriteElement(request, "type", "1");
                        this.Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
                        // is_savings is "1" only when bankAccount.GetAccountType() returns 1 and
                        // "0" for any other type.
                        this.Encoder.WriteElement(request, "is_savings", bankAccount.GetAccountType() == 1 ? "1" : "0");
                    }
                    else
                    {
                        this.Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.WriteElement(request, "enabled", FindExtraFieldValue("enabled"));
                        this.Encoder.WriteElement(request, "type", "2");
                        this.Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
                        this.Encoder.WriteElement(request, GetFieldName(2), FormatExpirationDate(2));
                        this.Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
                        // cc_zip reuses field 31, the same value that customer saves write as zip.
                        this.Encoder.WriteElement(request, "cc_zip", GetFieldValue(31));
                    }
                    request.Append("\r\n  </saveAccountRequest>\r\n");
                    request.Append("\r\n</ns1:saveAccount>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveAccount\"");
                }
                else if (GetTransactionKind() == 2)
                {
                    request.Append("<ns1:deleteAccount>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.WriteElement(request, "deleteAccountRequest", GetFieldValue(60));
                    request.Append("\r\n</ns1:deleteAccount>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteAccount\"");
                }
                else if (GetTransactionKind() == 3)
                {
                    request.Append("<ns1:getAccountById>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.WriteElement(request, "getAccountByIdRequest", GetFieldValue(60));
                    request.Append("\r\n</ns1:getAccountById>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/getAccountById\"");
                }
            }
            else if (GetGoToBillingTransactionType() == 0)
            {
                if ((GetTransactionKind() == 0) || (GetTransactionKind() == 1))
                {
                    request.Append("<ns1:saveTransaction>\r\n");
                    WriteMerchantAuth(request);
                    request.Append("  <saveTransactionRequest>\r\n");
                    this.Encoder.WriteElement(request, "tran_id", GetFieldValue(60));
                    // Field 56 links the transaction to an account ID, while field 60 is the
                    // transaction's own ID.
                    this.Encoder.WriteElement(request, "account_id", GetFieldValue(56));
                    this.Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
                    // The same HasCardOrBillingData() test picks the codes: true sends tran_type 1
                    // and record_type 1 with field 63 and check_number, false sends tran_type 4
                    // and record_type 3.
                    if (HasCardOrBillingData())
                    {
                        this.Encoder.WriteElement(request, "tran_type", "1");
                        this.Encoder.WriteElement(request, "record_type", "1");
                        this.Encoder.WriteElement(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.WriteElement(request, "check_number", FindExtraFieldValue("check_number"));
                    }
                    else
                    {
                        this.Encoder.WriteElement(request, "tran_type", "4");
                        this.Encoder.WriteElement(request, "record_type", "3");
                    }
                    // An empty or numeric field 48 is passed through as is, with the extra true
                    // argument; a recognised name is replaced by its code, e.g. Monthly becomes 4
                    // and BiWeekly becomes 3.
                    if ((LengthOf(GetFieldValue(48)) == 0) || (this.Encoder.IsNumeric(GetFieldValue(48))))
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), GetFieldValue(48), true);
                    }
                    else if (CompareOrdinal("Single", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "1");
                    }
                    else if (CompareOrdinal("Weekly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "2");
                    }
                    else if (CompareOrdinal("BiWeekly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "3");
                    }
                    else if (CompareOrdinal("Monthly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "4");
                    }
                    else if (CompareOrdinal("BiMonthly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "5");
                    }
                    else if (CompareOrdinal("Quarterly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "6");
                    }
                    else if (CompareOrdinal("SemiAnnually", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "7");
                    }
                    else if (CompareOrdinal("Annually", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.WriteElement(request, GetFieldName(48), "8");
                    }
                    else
                        throw new CodedException(593, "Invalid Frequency value specified.");
                    // The remaining fields follow the frequency in a fixed element order, mixing
                    // mapped fields with named extra fields.
                    this.Encoder.WriteElement(request, GetFieldName(49), GetFieldValue(49));
                    this.Encoder.WriteElement(request, GetFieldName(46), GetFieldValue(46));
                    this.Encoder.WriteElement(request, GetFieldName(50), GetFieldValue(50));
                    this.Encoder.WriteElement(request, "notes", GetFieldValue(58));
                    this.Encoder.WriteElement(request, "is_corporate", FindExtraFieldValue("is_corporate"));
                    this.Encoder.WriteElement(request, "po_number", FindExtraFieldValue("po_number"));
                    this.Encoder.WriteElement(request, "sales_tax", FindExtraFieldValue("sales_tax"));
                    this.Encoder.WriteElement(request, "sales_tax_type", FindExtraFieldValue("sales_tax_type"));
                    this.Encoder.WriteElement(request, GetFieldName(59), GetFieldValue(59));
                    this.Encoder.WriteElement(request, "customer_int", FindExtraFieldValue("customer_int"));
                    this.Encoder.WriteElement(request, "process", FindExtraFieldValue("process"));
                    request.Append("\r\n  </saveTransactionRequest>\r\n");
                    request.Append("\r\n</ns1:saveTransaction>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveTransaction\"");
                }
                else if (GetTransactionKind() == 2)
                {
                    request.Append("<ns1:deleteTransaction>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.WriteElement(request, "deleteTransactionRequest", GetFieldValue(60));
                    request.Append("\r\n</ns1:deleteTransaction>\r\n");
                    headers.Set("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteTransaction\"");
                }
                else if (GetTransactionKind() == 3)
                {
                    // Fetch by ID is rejected for transactions before any request is sent.
                    throw new CodedException(593, "GetStatus is not supported for Transaction GoToBillingTransactionType");
                }
            }
            else
            {
                // An unknown entity selector throws before headers or body are set.
                throw new CodedException(593, "Invalid GoToBilling TransactionType specified.");
            }
            // Configured headers are appended after a CRLF so that they start on their own line
            // below the SOAPAction header.
            if (LengthOf(GetConfiguredOtherHeaders()) > 0)
            {
                headers.Append("\r\n");
                headers.Append(GetConfiguredOtherHeaders());
            }

            // Headers are set before the closing tags and the body, and all three are in place
            // before RunGatewayCall.
            SetExtraHeaders(headers.GetText());
            request.Append("</SOAP-ENV:Body>\r\n");
            request.Append("</SOAP-ENV:Envelope>\r\n");
            SetRequestContentType("text/xml; charset=utf-8");
            SetRequestBody(request.GetText());
            try
            {
                RunGatewayCall();
            }
            catch (CodedException ex)
            {
                // The raw reply is stored and the exception is rethrown unchanged; unlike the
                // other builder, no message is extracted from the reply.
                SetSlashDelimitedField(response.GetData());
                throw ex;
            }
            SetSlashDelimitedField(response.GetData());

            // Reply handling follows the same entity and operation selectors as the request.
            // Values are read with GetProperty using paths that include positional steps, and each
            // value is stored through OnFieldParsed under a field index.
            if (GetGoToBillingTransactionType() == 1)
            {
                if (GetTransactionKind() == 2)
                {
                    // A delete stores field 1 from the delete response element and counts as
                    // approved only when response.GetText() is non-empty.
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteCustomerResponse"));
                    if (LengthOf(response.GetText()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
                else if (GetTransactionKind() == 3)
                {
                    if (LengthOf(response.GetText()) > 0)
                    {
                        response.SetApproved(true);
                        // A customer fetch stores customer_id under both field 12 and field 21,
                        // while a save stores it only under field 12.
                        OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                        OnFieldParsed(21, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                    }
                }
                else
                {
                    if (LengthOf(response.GetText()) > 0)
                    {
                        response.SetApproved(true);
                        OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                    }
                }
            }
            else if (GetGoToBillingTransactionType() == 2)
            {
                if (GetTransactionKind() == 2)
                {
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteAccountResponse"));
                    if (LengthOf(response.GetText()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
                else if (GetTransactionKind() == 3)
                {
                    // The expiration text is split: Substring(2) feeds field 30 first, then
                    // Slice(0, 2) cuts the buffer itself and its text feeds field 29. This order
                    // matters because Slice changes the buffer that Substring reads.
                    TextBuffer expiration = new TextBuffer();
                    expiration.Set(GetProperty("/Envelope/Body/[1]/[1]/expiration"));
                    OnFieldParsed(30, expiration.Substring(2));
                    expiration.Slice(0, 2);
                    OnFieldParsed(29, expiration.GetText());
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    OnFieldParsed(21, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    // Account and transaction approvals test response.GetSubscriptionId() after
                    // the IDs have been parsed, rather than testing the response text.
                    if (LengthOf(response.GetSubscriptionId()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
                else
                {
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    if (LengthOf(response.GetSubscriptionId()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
            }
            else if (GetGoToBillingTransactionType() == 0)
            {
                if (GetTransactionKind() == 2)
                {
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteTransactionResponse"));
                    if (LengthOf(response.GetText()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
                else
                {
                    // Every transaction kind except 2 lands here; kind 3 has already thrown before
                    // sending, so in practice this handles the save reply.
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/tran_id"));
                    if (LengthOf(response.GetSubscriptionId()) > 0)
                    {
                        response.SetApproved(true);
                    }
                }
            }
            // The return value stays 0; approval is reported only through response.SetApproved.
            return result;
        }

        /// <summary>
        /// Writes the merchantAuth block shared by all operations: fields 0 and 1 under their
        /// mapped names, plus the source_description and module_description extra fields. It
        /// appends into the caller's buffer and always returns 0.
        /// </summary>
        private int WriteMerchantAuth(TextBuffer request)
        {
            int result = 0;
            request.Append("  <merchantAuth>\r\n");
            this.Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
            this.Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
            this.Encoder.WriteElement(request, "source_description", FindExtraFieldValue("source_description"));
            this.Encoder.WriteElement(request, "module_description", FindExtraFieldValue("module_description"));
            request.Append("\r\n  </merchantAuth>\r\n");
            return result;
        }

        /// <summary>
        /// Sends recurring costs as form fields instead of an envelope: it maps the request fields,
        /// adds the cost fields, runs the fallback call, and then records the reply and an
        /// approval-derived flag in field 0.
        /// </summary>
        private int SetRecurringCosts()
        {
            int result = 0;
            // Request fields are mapped first, so the cost fields added below come after them.
            MapRequestFields(false);
            // With field 52 empty, field 46 is sent as 1_cost; with field 52 set, field 46 becomes
            // recur_total and field 52 becomes 1_cost.
            if (this.LengthOf(GetFieldValue(52)) == 0)
            {
                AddFormField("1_cost", GetFieldValue(46));
            }
            else
            {
                AddFormField("recur_total", GetFieldValue(46));
                AddFormField("1_cost", GetFieldValue(52));
            }
            RunFallbackCall();
            // The reply data is stored as the primary field before the approval code is read from
            // response.
            SetPrimaryField(response.GetData());
            // Field 0 gets "1" when the approval code is empty and "0" when any approval code is
            // present.
            if (this.LengthOf(response.GetApprovalCode()) == 0)
            {
                this.OnFieldParsed(0, "1");
            }
            else
            {
                this.OnFieldParsed(0, "0");
            }
            // The override flag is updated and the response fields are written only after field 0
            // has been set, so the written fields include it.
            UpdateOverrideFlag();
            response.WriteFields();
            return result;
        }
    }
}
