namespace PaymentGateway
{
    internal sealed partial class GatewayClient : GatewayFieldMap
    {
        /// <summary>
        /// Resolves one named setting against this client; the names are checked in order, and the
        /// first one that matches decides the result. A query returns the current value as text,
        /// while an assignment stores the value and returns an empty string. Any name not handled
        /// here falls through to the base map at the end.
        /// </summary>
        protected internal override string ResolveField(IParameterSource ab)
        {
            // Each block follows the same rule: V tests the setting name, i tells an assignment
            // from a read, E reads the value as text, W reads it as a number and t reads it as a
            // boolean.
            bool ae = !ab.V("CardholderPresentCode");
            if (!ae)
            {
                // Reading returns the stored value; any other call stores the value from the
                // source and returns an empty string.
                ae = !ab.i();
                if (!ae)
                    return merchantName();
                else
                {
                    merchantName(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardPresent");
            if (!ae)
            {
                ae = !ab.i();
                // Booleans are rendered as the literal strings "True" and "False", so callers
                // comparing text must match that casing.
                if (!ae)
                    return cardPresent ? "True" : "False";
                else
                {
                    cardPresent = ab.t();
                    return "";
                }
            }
            ae = !ab.V("CardIssueNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return merchantCode();
                else
                {
                    merchantCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardStartMonth");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return referenceCode();
                else
                {
                    referenceCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardStartYear");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return processorId();
                else
                {
                    processorId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardType");
            if (!ae)
            {
                ae = !ab.i();
                // The read path goes through GetFieldValue(8) and the write path through card.r. A
                // change to one side may therefore not show up on the other in the same way.
                if (!ae)
                    return GetFieldValue(8);
                else
                {
                    card.r(ab.W());
                    return "";
                }
            }
            ae = !ab.V("CheckRoutingNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return allowDuplicates() ? "True" : "False";
                else
                {
                    allowDuplicates(ab.t());
                    return "";
                }
            }
            ae = !ab.V("CompanyName");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return currencyCode();
                else
                {
                    currencyCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ConvenienceFee");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return channelId();
                else
                {
                    channelId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CustomerPassword");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return secretKey();
                else
                {
                    secretKey(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CustomerUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return terminalId();
                else
                {
                    terminalId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("DateFormat");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return dateFormat();
                else
                {
                    dateFormat(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CheckNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return serviceUrl();
                else
                {
                    serviceUrl(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ECI");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return proxyHost();
                else
                {
                    proxyHost(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseDOB");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return customerId();
                else
                {
                    customerId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return invoiceNumber();
                else
                {
                    invoiceNumber(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseState");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return description();
                else
                {
                    description(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return email();
                else
                {
                    email(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OtherHeaders");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return firstName();
                else
                {
                    firstName(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TaxId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return address();
                else
                {
                    address(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TerminalCapability");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return lastName();
                else
                {
                    lastName(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TerminalType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return company2();
                else
                {
                    company2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ValidateCardNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return ((CardCore)card).r() ? "False" : "True";
                else
                {
                    // The stored flag is inverted the same way: assigning true calls N(false), so
                    // reading it back after a write still gives the value that was written.
                    ae = ab.t();
                    if (!ae)
                        card.N(true);
                    else
                        card.N(false);
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMRequestType");
            if (!ae)
            {
                ae = !ab.i();
                // Numeric values are turned into text by concatenating them with an empty string.
                if (!ae)
                    return "" + requestType();
                else
                {
                    requestType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMPaymentProfileId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + phone();
                else
                {
                    phone(ab.E());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMPaymentProfileCount");
            if (!ae)
            {
                ae = !ab.i();
                // This count can only be read; an assignment is accepted but ignored and returns
                // an empty string.
                if (!ae)
                    return "" + recurringCount();
                else
                    return "";
            }
            ae = !ab.V("AuthNetCIMPaymentProfileIndex");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + version();
                else
                {
                    // The index must be stored before the profile is loaded, because
                    // LoadPaymentProfile reads the entry picked by that index from the customer
                    // profile response.
                    version(ab.W());
                    // Setting the index reloads the payment profile fields from the response path
                    // straight away. Fields that were set before the index change are therefore
                    // replaced by the selected entry.
                    LoadPaymentProfile("/getCustomerProfileResponse/profile/paymentProfiles");
                    return "";
                }
            }
            ae = !ab.V("AuthNetShipToCompany");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + cardNumber2();
                else
                {
                    cardNumber2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMShippingAddressId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + cardExpiry2();
                else
                {
                    cardExpiry2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMShippingAddressCount");
            if (!ae)
            {
                ae = !ab.i();
                // This is also read-only; writes are ignored and return an empty string.
                if (!ae)
                    return "" + submitMode();
                else
                    return "";
            }
            ae = !ab.V("AuthNetCIMShippingAddressIndex");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + maxAttempts();
                else
                {
                    // As with the payment profile index, the index is stored first, and then the
                    // shipping address fields are reloaded from the ship-to list in the response.
                    maxAttempts(ab.W());
                    LoadShippingAddress("/getCustomerProfileResponse/profile/shipToList");
                    return "";
                }
            }
            ae = !ab.V("BeanstreamUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + cardCode();
                else
                {
                    cardCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CyberSourceXMLEscape");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return saveCard() ? "True" : "False";
                else
                {
                    saveCard(ab.t());
                    return "";
                }
            }
            ae = !ab.V("EwayCustomerID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + billingZip2();
                else
                {
                    billingZip2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("EwayInitialDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + shippingZip2();
                else
                {
                    shippingZip2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("EwayTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + ewayTransactionType2();
                else
                {
                    ewayTransactionType2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("FirstDataPayPointAgreedToTerms");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return recurring() ? "True" : "False";
                else
                {
                    recurring(ab.t());
                    return "";
                }
            }
            ae = !ab.V("FirstDataPayPointTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.firstDataType();
                else
                {
                    firstDataType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("GoToBillingTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.goToBillingType();
                else
                {
                    goToBillingType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("LitleCardholderID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return shippingAddress2();
                else
                {
                    shippingAddress2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LitleSubscriptionAggregate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.shippingCity2();
                else
                {
                    this.shippingCity2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LitleTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + litleType2();
                else
                {
                    this.litleType2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("LitleTrialFrequency");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return shippingState2();
                else
                {
                    shippingState2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantPartnersLast4Digits");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return shippingCountry2();
                else
                {
                    this.shippingCountry2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantPartnersReaderType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + readerType2();
                else
                {
                    readerType2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("MyVirtualMerchantUserId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return bankRoutingNumber2();
                else
                {
                    bankRoutingNumber2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("NetBillingVersion");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return bankAccount3();
                else
                {
                    bankAccount3(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalConnectionPassword");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.memo();
                else
                {
                    this.memo(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalConnectionUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.reference();
                else
                {
                    this.reference(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalCustomerProfileFromOrderInd");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return receiptOption2();
                else
                {
                    this.receiptOption2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalCustomerProfileOrderOverrideInd");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return receiptEmail2();
                else
                {
                    receiptEmail2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteClientCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return tax2();
                else
                {
                    this.tax2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteLocationCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.freight2();
                else
                {
                    freight2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteMerchantCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.duty2();
                else
                {
                    this.duty2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.workSuiteType();
                else
                {
                    this.workSuiteType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PayTraceIntegratorID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.processorTerminal();
                else
                {
                    this.processorTerminal(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PayTraceTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + payTraceType2();
                else
                {
                    this.payTraceType2(ab.W());
                    return "";
                }
            }
            // Each of these settings is known by two names, and either name matches the same
            // block. A read or write through either one affects the same stored value.
            ae = !ab.V("PhoeniXGateCustomerStatus") && !ab.V("RepayCustomerStatus");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + customerStatus2();
                else
                {
                    this.customerStatus2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGatePaymentType") && !ab.V("RepayPaymentType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + paymentMode2();
                else
                {
                    this.paymentMode2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateTokenMode") && !ab.V("RepayTokenMode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + tokenMode();
                else
                {
                    this.tokenMode(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateToken") && !ab.V("RepayToken");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return token();
                else
                {
                    token(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCardInfoKey") && !ab.V("RepayCardInfoKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return expirationDate();
                else
                {
                    expirationDate(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateRequestType") && !ab.V("RepayRequestType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + requestKind2();
                else
                {
                    requestKind2(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCustomerKey") && !ab.V("RepayCustomerKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return customerToken();
                else
                {
                    this.customerToken(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCheckInfoKey") && !ab.V("RepayCheckInfoKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return orderNumber();
                else
                {
                    orderNumber(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateContractId") && !ab.V("RepayContractId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return purchaseOrder();
                else
                {
                    purchaseOrder(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateContractKey") && !ab.V("RepayContractKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return clientIp();
                else
                {
                    clientIp(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateNextBillingDate") && !ab.V("RepayNextBillingDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return userAgent();
                else
                {
                    userAgent(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateNumberOfDays") && !ab.V("RepayNumberOfDays");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return tag2();
                else
                {
                    tag2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return vendor2();
                else
                {
                    vendor2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyDay");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return location();
                else
                {
                    location(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyMonth");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return channel2();
                else
                {
                    channel2(ab.E());
                    return "";
                }
            }
            ae = !ab.V("QBMSTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + qbmsType();
                else
                {
                    qbmsType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("SkipJackStatusIndex");
            if (!ae)
            {
                // This setting is only valid when the transaction kind is 3; any other kind throws
                // error 593. Unlike the other blocks, it does not check i, so a read and a write
                // both run ParseStatusIndex and return an empty string.
                ae = transactionKind() != 3;
                if (!ae)
                {
                    // The numeric value is passed to ParseStatusIndex, which works from the last
                    // GetStatus result.
                    this.ParseStatusIndex(ab.W());
                    return "";
                }
                else
                    throw new CodedException(593, "This config is only applicable after a GetStatus call.");
            }
            else
                return base.ResolveField(ab);
        }
        /// <summary>
        /// Resets the parameter list and then returns the response key for the current gateway
        /// number.
        /// </summary>
        public int ReadCode()
        {
            // If the list does not exist yet it is created, otherwise it is cleared. Either way it
            // is empty before the key is looked up, so no parameters left from an earlier call
            // carry over.
            if (ParameterList == null)
                ParameterList = new ObjectList();
            else
                ParameterList.Clear();
            return GetResponseKey(base.GatewayNumber);
        }
        /// <summary>
        /// Runs a transaction of kind 2 using the given input as the merchant id.
        /// </summary>
        public int ProcessInput(string ab)
        {
            // The return value is always 0; the result of the transaction is not reflected in it.
            int ae = 0;
            // The kind must be set before the transaction runs, because ExecuteTransaction depends
            // on it. It also means SkipJackStatusIndex is rejected afterwards, since that setting
            // needs kind 3.
            transactionKind(2);
            // The input is applied as the merchant id before the request is sent, so the request
            // carries this value.
            SetMerchantId(ab);
            ExecuteTransaction();
            return ae;
        }
    }
}
