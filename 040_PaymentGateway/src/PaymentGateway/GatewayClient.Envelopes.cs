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
            int result = 0;
            TextBuffer request = new TextBuffer();
            TextBuffer address = new TextBuffer();
            request.E("<?xml version=\"1.0\" encoding=\"utf-8\" ?>\r\n");
            request.E("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
            request.E("<soap:Body>\r\n");
            if (transactionKind() == 3)
            {
                if (firstDataType() == 0)
                {
                    request.E("<RecurringPaymentInquiry xmlns=\"http://govconnect.com/epay\">\r\n");
                    request.E("<request>\r\n");
                    request.E("<Header>\r\n");
                    this.Encoder.s(request, GetFieldName(0), GetFieldValue(0));
                    this.Encoder.s(request, GetFieldName(1), GetFieldValue(1));
                    this.Encoder.s(request, "PaymentChannel", FindResponseValue("PaymentChannel"));
                    this.Encoder.s(request, "SourceIP", FindResponseValue("SourceIP"));
                    request.E("\r\n</Header>\r\n");
                    this.Encoder.s(request, "RecurringID", GetFieldValue(60));
                    request.E("\r\n</request>\r\n");
                    request.E("</RecurringPaymentInquiry>\r\n");
                }
                else
                {
                    request.E("<RegistrationInquiry xmlns=\"http://govconnect.com/epay\">\r\n");
                    request.E("<request>\r\n");
                    request.E("<Header>\r\n");
                    this.Encoder.s(request, GetFieldName(0), GetFieldValue(0));
                    this.Encoder.s(request, GetFieldName(1), GetFieldValue(1));
                    this.Encoder.s(request, "PaymentChannel", FindResponseValue("PaymentChannel"));
                    this.Encoder.s(request, "SourceIP", FindResponseValue("SourceIP"));
                    request.E("\r\n</Header>\r\n");
                    this.Encoder.s(request, "RegistrationID", GetFieldValue(60));
                    request.E("\r\n</request>\r\n");
                    request.E("</RegistrationInquiry>\r\n");
                }
            }
            else
            {
                if (firstDataType() == 0)
                {
                    request.E("<RecurringPaymentCRD xmlns=\"http://govconnect.com/epay\">\r\n");
                }
                else
                {
                    request.E("<RegistrationCRD xmlns=\"http://govconnect.com/epay\">\r\n");
                }
                request.E("<request>\r\n");
                request.E("<Header>\r\n");
                this.Encoder.s(request, GetFieldName(0), GetFieldValue(0));
                this.Encoder.s(request, GetFieldName(1), GetFieldValue(1));
                this.Encoder.s(request, "PaymentChannel", FindResponseValue("PaymentChannel"));
                this.Encoder.s(request, "SourceIP", FindResponseValue("SourceIP"));
                request.E("\r\n</Header>\r\n");
                this.Encoder.s(request, GetFieldName(54), x(FindResponseValue("Action")) > 0 ? FindResponseValue("Action") : GetFieldValue(54));
                if (firstDataType() == 0)
                {
                    this.Encoder.s(request, "RecurringID", GetFieldValue(60));
                    request.E("\r\n<RecurringPaymentInfo>\r\n");
                    this.Encoder.s(request, GetFieldName(56), GetFieldValue(56));
                    this.Encoder.s(request, GetFieldName(50), GetFieldValue(50));
                    this.Encoder.s(request, GetFieldName(51), GetFieldValue(51));
                    this.Encoder.s(request, GetFieldName(48), GetFieldValue(48));
                    this.Encoder.s(request, "IntervalParam1", FindResponseValue("IntervalParam1"));
                    this.Encoder.s(request, "IntervalParam2", FindResponseValue("IntervalParam2"));
                    this.Encoder.s(request, "IntervalParam3", FindResponseValue("IntervalParam3"));
                    this.Encoder.s(request, "IntervalParam4", FindResponseValue("IntervalParam4"));
                    this.Encoder.s(request, GetFieldName(46), GetFieldValue(46));
                    this.Encoder.s(request, "ConvFeeAmount", channelId());
                    this.Encoder.s(request, GetFieldName(59), GetFieldValue(59));
                    this.Encoder.s(request, "ScheduleType", FindResponseValue("ScheduleType"));
                    request.E("\r\n</RecurringPaymentInfo>\r\n");
                }
                else
                {
                    this.Encoder.s(request, "LookupReference", FindResponseValue("LookupReference"));
                    this.Encoder.s(request, "AgreedToTerms", FormatBooleanField(recurring()));
                    this.Encoder.s(request, "RegisterID", GetFieldValue(60));

                    if ((x(GetFieldValue(14)) > 0) || (x(GetFieldValue(13)) > 0))
                    {
                        request.E("\r\n<PaymentInfo>\r\n");
                        if (x(FindResponseValue("PaymentMedium")) > 0)
                            this.Encoder.s(request, "PaymentMedium", FindResponseValue("PaymentMedium"));
                        else
                            if (bankAccount.GetClass() == 1)
                                this.Encoder.s(request, "PaymentMedium", "BusinessCheck");
                            else
                                this.Encoder.s(request, "PaymentMedium", "eCheck");
                        request.E("\r\n<PaymentInfoEFT>\r\n");
                        this.Encoder.s(request, GetFieldName(16), GetFieldValue(16));
                        this.Encoder.s(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.s(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.s(request, "BankState", FindResponseValue("BankState"));
                        this.Encoder.s(request, GetFieldName(17), GetFieldValue(17));
                        this.Encoder.s(request, GetFieldName(19), GetFieldValue(19));
                        this.Encoder.s(request, GetFieldName(20), GetFieldValue(20));
                        if (bankAccount.GetClass() == 0)
                        {
                            this.Encoder.s(request, "SSN", GetFieldValue(22));
                        }
                        else
                        {
                            this.Encoder.s(request, GetFieldName(23), GetFieldValue(23));
                            this.Encoder.s(request, "FederalTaxID", GetFieldValue(22));
                        }
                        this.Encoder.s(request, "AuthorizationMedium", FindResponseValue("AuthorizationMedium"));
                        this.Encoder.s(request, "PreNoteStatus", FindResponseValue("PreNoteStatus"));
                        address.s();
                        this.Encoder.s(address, GetFieldName(25), GetFieldValue(25));
                        this.Encoder.s(address, GetFieldName(26), GetFieldValue(26));
                        this.Encoder.s(address, GetFieldName(34), GetFieldValue(34));
                        this.Encoder.s(address, GetFieldName(33), GetFieldValue(33));
                        this.Encoder.s(address, GetFieldName(27), GetFieldValue(27));
                        this.Encoder.s(address, GetFieldName(28), GetFieldValue(28));
                        this.Encoder.s(address, GetFieldName(29), GetFieldValue(29));
                        this.Encoder.s(address, GetFieldName(30), GetFieldValue(30));
                        this.Encoder.s(address, GetFieldName(31), GetFieldValue(31));
                        this.Encoder.s(address, GetFieldName(32), GetFieldValue(32));
                        this.Encoder.s(request, "AddressBilling", address.N());
                        request.E("\r\n</PaymentInfoEFT>\r\n");
                        request.E("</PaymentInfo>\r\n");
                    }
                    else
                    {
                        request.E("\r\n<PaymentInfo>\r\n");
                        if (x(FindResponseValue("PaymentMedium")) > 0)
                            this.Encoder.s(request, "PaymentMedium", FindResponseValue("PaymentMedium"));
                        else if (!(card as CardCore).J())
                        {
                            this.Encoder.s(request, "PaymentMedium", "POS");
                        }
                        else
                            this.Encoder.s(request, "PaymentMedium", "CreditCard");
                        request.E("\r\n<PaymentInfoCC>\r\n");
                        this.Encoder.s(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.s(request, GetFieldName(2), FormatExpirationDate(2));
                        this.Encoder.s(request, GetFieldName(56), GetFieldValue(56));
                        if (card.lE())
                            this.Encoder.s(request, GetFieldName(9), GetFieldValue(9));
                        else if (card.ll())
                            this.Encoder.s(request, GetFieldName(10), GetFieldValue(10));
                        this.Encoder.s(request, GetFieldName(5), GetFieldValue(5));
                        address.s();
                        this.Encoder.s(address, GetFieldName(25), GetFieldValue(25));
                        this.Encoder.s(address, GetFieldName(26), GetFieldValue(26));
                        this.Encoder.s(address, GetFieldName(7), GetFieldValue(7));
                        this.Encoder.s(address, GetFieldName(34), GetFieldValue(34));
                        this.Encoder.s(address, GetFieldName(33), GetFieldValue(33));
                        this.Encoder.s(address, GetFieldName(27), GetFieldValue(27));
                        this.Encoder.s(address, GetFieldName(28), GetFieldValue(28));
                        this.Encoder.s(address, GetFieldName(29), GetFieldValue(29));
                        this.Encoder.s(address, GetFieldName(30), GetFieldValue(30));
                        this.Encoder.s(address, GetFieldName(31), GetFieldValue(31));
                        this.Encoder.s(address, GetFieldName(32), GetFieldValue(32));
                        this.Encoder.s(request, "BillingAddress", address.N());
                        address.s();
                        this.Encoder.s(address, GetFieldName(36), GetFieldValue(36));
                        this.Encoder.s(address, GetFieldName(37), GetFieldValue(37));
                        this.Encoder.s(address, GetFieldName(45), GetFieldValue(45));
                        this.Encoder.s(address, GetFieldName(44), GetFieldValue(44));
                        this.Encoder.s(address, GetFieldName(38), GetFieldValue(38));
                        this.Encoder.s(address, GetFieldName(39), GetFieldValue(39));
                        this.Encoder.s(address, GetFieldName(40), GetFieldValue(40));
                        this.Encoder.s(address, GetFieldName(41), GetFieldValue(41));
                        this.Encoder.s(address, GetFieldName(42), GetFieldValue(42));
                        this.Encoder.s(address, GetFieldName(43), GetFieldValue(43));
                        this.Encoder.s(request, "ShippingAddress", address.N());
                        this.Encoder.s(request, GetFieldName(8), GetFieldValue(8));
                        this.Encoder.s(request, "ECommerceGoodsFlag", FindResponseValue("ECommerceGoodsFlag"));
                        this.Encoder.s(request, GetFieldName(11), GetFieldValue(11));
                        this.Encoder.s(request, GetFieldName(12), GetFieldValue(12));
                        request.E("\r\n</PaymentInfoCC>\r\n");
                        request.E("</PaymentInfo>\r\n");
                    }
                }

                request.E("</request>\r\n");
                if (firstDataType() == 0)
                    request.E("</RecurringPaymentCRD>\r\n");
                else
                    request.E("</RegistrationCRD>\r\n");
            }
            request.E("</soap:Body>\r\n");
            request.E("</soap:Envelope>\r\n");
            xA("text/xml; charset=utf-8");
            xU(request.M());
            try
            {
                RunGatewayCall();
            }
            catch (CodedException ex)
            {
                SetSlashDelimitedField(response.GetQuantity());
                MarkupParser parser = new MarkupParser(null, "");
                parser.SetBuildTree(true);
                parser.WriteString(response.GetQuantity());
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
            SetSlashDelimitedField(response.GetQuantity());
            return result;
        }

        private int BuildGoToBillingEnvelope()
        {
            int result = 0;
            TextBuffer headers = new TextBuffer();
            TextBuffer request = new TextBuffer();
            request.E("<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:ns1=\"urn:GTB\">");
            request.E("<SOAP-ENV:Body>\r\n");
            if (goToBillingType() == 1)
            {
                if ((transactionKind() == 0) || (transactionKind() == 1))
                {
                    request.E("<ns1:saveCustomer>\r\n");
                    WriteMerchantAuth(request);
                    request.E("  <saveCustomerRequest>\r\n");
                    this.Encoder.s(request, "customer_id", GetFieldValue(60));
                    this.Encoder.s(request, GetFieldName(25), GetFieldValue(25));
                    this.Encoder.s(request, GetFieldName(26), GetFieldValue(26));
                    this.Encoder.s(request, "customer_name", GetFieldValue(57));
                    this.Encoder.s(request, "display_as", FindResponseValue("display_as"));
                    this.Encoder.s(request, GetFieldName(23), GetFieldValue(23));
                    this.Encoder.s(request, GetFieldName(27), GetFieldValue(27));
                    this.Encoder.s(request, GetFieldName(28), GetFieldValue(28));
                    this.Encoder.s(request, GetFieldName(29), GetFieldValue(29));
                    this.Encoder.s(request, GetFieldName(30), GetFieldValue(30));
                    this.Encoder.s(request, "zip", GetFieldValue(31));
                    this.Encoder.s(request, GetFieldName(34), GetFieldValue(34));
                    this.Encoder.s(request, GetFieldName(33), GetFieldValue(33));
                    this.Encoder.s(request, GetFieldName(22), GetFieldValue(22));
                    this.Encoder.s(request, GetFieldName(19), GetFieldValue(19));
                    this.Encoder.s(request, GetFieldName(20), GetFieldValue(20));
                    this.Encoder.s(request, "notes", GetFieldValue(58));
                    this.Encoder.s(request, "active", FindResponseValue("active"));
                    this.Encoder.s(request, "hidden", FindResponseValue("hidden"));
                    request.E("\r\n  </saveCustomerRequest>\r\n");
                    request.E("\r\n</ns1:saveCustomer>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveCustomer\"");
                }
                else if (transactionKind() == 2)
                {
                    request.E("<ns1:deleteCustomer>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.s(request, "deleteCustomerRequest", GetFieldValue(60));
                    request.E("\r\n</ns1:deleteCustomer>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteCustomer\"");
                }
                else if (transactionKind() == 3)
                {
                    request.E("<ns1:getCustomerById>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.s(request, "getCustomerByIdRequest", GetFieldValue(60));
                    request.E("\r\n</ns1:getCustomerById>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/getCustomerById\"");
                }
            }
            else if (goToBillingType() == 2)
            {
                if ((transactionKind() == 0) || (transactionKind() == 1))
                {
                    request.E("<ns1:saveAccount>\r\n");
                    WriteMerchantAuth(request);
                    request.E("  <saveAccountRequest>\r\n");
                    this.Encoder.s(request, "account_id", GetFieldValue(60));
                    this.Encoder.s(request, GetFieldName(24), GetFieldValue(24));
                    this.Encoder.s(request, "account_name", GetFieldValue(57));
                    if (HasCardOrBillingData())
                    {
                        this.Encoder.s(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.s(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.s(request, "enabled", FindResponseValue("enabled"));
                        this.Encoder.s(request, "type", "1");
                        this.Encoder.s(request, GetFieldName(17), GetFieldValue(17));
                        this.Encoder.s(request, "is_savings", bankAccount.GetType() == 1 ? "1" : "0");
                    }
                    else
                    {
                        this.Encoder.s(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.s(request, "enabled", FindResponseValue("enabled"));
                        this.Encoder.s(request, "type", "2");
                        this.Encoder.s(request, GetFieldName(7), GetFieldValue(7));
                        this.Encoder.s(request, GetFieldName(2), FormatExpirationDate(2));
                        this.Encoder.s(request, GetFieldName(5), GetFieldValue(5));
                        this.Encoder.s(request, "cc_zip", GetFieldValue(31));
                    }
                    request.E("\r\n  </saveAccountRequest>\r\n");
                    request.E("\r\n</ns1:saveAccount>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveAccount\"");
                }
                else if (transactionKind() == 2)
                {
                    request.E("<ns1:deleteAccount>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.s(request, "deleteAccountRequest", GetFieldValue(60));
                    request.E("\r\n</ns1:deleteAccount>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteAccount\"");
                }
                else if (transactionKind() == 3)
                {
                    request.E("<ns1:getAccountById>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.s(request, "getAccountByIdRequest", GetFieldValue(60));
                    request.E("\r\n</ns1:getAccountById>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/getAccountById\"");
                }
            }
            else if (goToBillingType() == 0)
            {
                if ((transactionKind() == 0) || (transactionKind() == 1))
                {
                    request.E("<ns1:saveTransaction>\r\n");
                    WriteMerchantAuth(request);
                    request.E("  <saveTransactionRequest>\r\n");
                    this.Encoder.s(request, "tran_id", GetFieldValue(60));
                    this.Encoder.s(request, "account_id", GetFieldValue(56));
                    this.Encoder.s(request, GetFieldName(24), GetFieldValue(24));
                    if (HasCardOrBillingData())
                    {
                        this.Encoder.s(request, "tran_type", "1");
                        this.Encoder.s(request, "record_type", "1");
                        this.Encoder.s(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.s(request, "check_number", FindResponseValue("check_number"));
                    }
                    else
                    {
                        this.Encoder.s(request, "tran_type", "4");
                        this.Encoder.s(request, "record_type", "3");
                    }
                    if ((x(GetFieldValue(48)) == 0) || (this.Encoder.E(GetFieldValue(48))))
                    {
                        this.Encoder.V(request, GetFieldName(48), GetFieldValue(48), true);
                    }
                    else if (b("Single", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "1");
                    }
                    else if (b("Weekly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "2");
                    }
                    else if (b("BiWeekly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "3");
                    }
                    else if (b("Monthly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "4");
                    }
                    else if (b("BiMonthly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "5");
                    }
                    else if (b("Quarterly", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "6");
                    }
                    else if (b("SemiAnnually", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "7");
                    }
                    else if (b("Annually", GetFieldValue(48)) == 0)
                    {
                        this.Encoder.s(request, GetFieldName(48), "8");
                    }
                    else
                        throw new CodedException(593, "Invalid Frequency value specified.");
                    this.Encoder.s(request, GetFieldName(49), GetFieldValue(49));
                    this.Encoder.s(request, GetFieldName(46), GetFieldValue(46));
                    this.Encoder.s(request, GetFieldName(50), GetFieldValue(50));
                    this.Encoder.s(request, "notes", GetFieldValue(58));
                    this.Encoder.s(request, "is_corporate", FindResponseValue("is_corporate"));
                    this.Encoder.s(request, "po_number", FindResponseValue("po_number"));
                    this.Encoder.s(request, "sales_tax", FindResponseValue("sales_tax"));
                    this.Encoder.s(request, "sales_tax_type", FindResponseValue("sales_tax_type"));
                    this.Encoder.s(request, GetFieldName(59), GetFieldValue(59));
                    this.Encoder.s(request, "customer_int", FindResponseValue("customer_int"));
                    this.Encoder.s(request, "process", FindResponseValue("process"));
                    request.E("\r\n  </saveTransactionRequest>\r\n");
                    request.E("\r\n</ns1:saveTransaction>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/saveTransaction\"");
                }
                else if (transactionKind() == 2)
                {
                    request.E("<ns1:deleteTransaction>\r\n");
                    WriteMerchantAuth(request);
                    this.Encoder.s(request, "deleteTransactionRequest", GetFieldValue(60));
                    request.E("\r\n</ns1:deleteTransaction>\r\n");
                    headers.w("SOAPAction: \"https://secure.gotobilling.com/gateway/service/deleteTransaction\"");
                }
                else if (transactionKind() == 3)
                {
                    throw new CodedException(593, "GetStatus is not supported for Transaction GoToBillingTransactionType");
                }
            }
            else
            {
                throw new CodedException(593, "Invalid GoToBilling TransactionType specified.");
            }
            if (x(firstName()) > 0)
            {
                headers.E("\r\n");
                headers.E(firstName());
            }

            RI(headers.N());
            request.E("</SOAP-ENV:Body>\r\n");
            request.E("</SOAP-ENV:Envelope>\r\n");
            xA("text/xml; charset=utf-8");
            xU(request.M());
            try
            {
                RunGatewayCall();
            }
            catch (CodedException ex)
            {
                SetSlashDelimitedField(response.GetQuantity());
                throw ex;
            }
            SetSlashDelimitedField(response.GetQuantity());

            if (goToBillingType() == 1)
            {
                if (transactionKind() == 2)
                {
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteCustomerResponse"));
                    if (x(response.GetUrl()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
                else if (transactionKind() == 3)
                {
                    if (x(response.GetUrl()) > 0)
                    {
                        response.SetEnabled(true);
                        OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                        OnFieldParsed(21, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                    }
                }
                else
                {
                    if (x(response.GetUrl()) > 0)
                    {
                        response.SetEnabled(true);
                        OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/customer_id"));
                    }
                }
            }
            else if (goToBillingType() == 2)
            {
                if (transactionKind() == 2)
                {
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteAccountResponse"));
                    if (x(response.GetUrl()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
                else if (transactionKind() == 3)
                {
                    TextBuffer expiration = new TextBuffer();
                    expiration.w(GetProperty("/Envelope/Body/[1]/[1]/expiration"));
                    OnFieldParsed(30, expiration.tX(2));
                    expiration.a(0, 2);
                    OnFieldParsed(29, expiration.N());
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    OnFieldParsed(21, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    if (x(response.GetCommodity()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
                else
                {
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/account_id"));
                    if (x(response.GetCommodity()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
            }
            else if (goToBillingType() == 0)
            {
                if (transactionKind() == 2)
                {
                    OnFieldParsed(1, GetProperty("/Envelope/Body/[1]/deleteTransactionResponse"));
                    if (x(response.GetUrl()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
                else
                {
                    OnFieldParsed(12, GetProperty("/Envelope/Body/[1]/[1]/tran_id"));
                    if (x(response.GetCommodity()) > 0)
                    {
                        response.SetEnabled(true);
                    }
                }
            }
            return result;
        }

        private int WriteMerchantAuth(TextBuffer request)
        {
            int result = 0;
            request.E("  <merchantAuth>\r\n");
            this.Encoder.s(request, GetFieldName(0), GetFieldValue(0));
            this.Encoder.s(request, GetFieldName(1), GetFieldValue(1));
            this.Encoder.s(request, "source_description", FindResponseValue("source_description"));
            this.Encoder.s(request, "module_description", FindResponseValue("module_description"));
            request.E("\r\n  </merchantAuth>\r\n");
            return result;
        }

        private int SetRecurringCosts()
        {
            int result = 0;
            MapRequestFields(false);
            if (this.x(GetFieldValue(52)) == 0)
            {
                u("1_cost", GetFieldValue(46));
            }
            else
            {
                u("recur_total", GetFieldValue(46));
                u("1_cost", GetFieldValue(52));
            }
            RunFallbackCall();
            SetPrimaryField(response.GetQuantity());
            if (this.x(response.GetCode()) == 0)
            {
                this.OnFieldParsed(0, "1");
            }
            else
            {
                this.OnFieldParsed(0, "0");
            }
            UpdateOverrideFlag();
            response.WriteFields();
            return result;
        }
    }
}
