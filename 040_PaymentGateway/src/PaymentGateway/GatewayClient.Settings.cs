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
                    return GetCardholderPresentCode();
                else
                {
                    SetCardholderPresentCode(ab.E());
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
                    return GetCardIssueNumber();
                else
                {
                    SetCardIssueNumber(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardStartMonth");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCardStartMonth();
                else
                {
                    SetCardStartMonth(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardStartYear");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCardStartYear();
                else
                {
                    SetCardStartYear(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CardType");
            if (!ae)
            {
                ae = !ab.i();
                // The read path goes through GetFieldValue(8) and the write path through card.SetCardType. A
                // change to one side may therefore not show up on the other in the same way.
                if (!ae)
                    return GetFieldValue(8);
                else
                {
                    card.SetCardType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("CheckRoutingNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCheckRoutingNumber() ? "True" : "False";
                else
                {
                    SetCheckRoutingNumber(ab.t());
                    return "";
                }
            }
            ae = !ab.V("CompanyName");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCompanyName();
                else
                {
                    SetCompanyName(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ConvenienceFee");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetConvenienceFee();
                else
                {
                    SetConvenienceFee(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CustomerPassword");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCustomerPassword();
                else
                {
                    SetCustomerPassword(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CustomerUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCustomerUsername();
                else
                {
                    SetCustomerUsername(ab.E());
                    return "";
                }
            }
            ae = !ab.V("DateFormat");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetDateFormat();
                else
                {
                    SetDateFormat(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CheckNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCheckNumber();
                else
                {
                    SetCheckNumber(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ECI");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetECI();
                else
                {
                    SetECI(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseDOB");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetLicenseDOB();
                else
                {
                    SetLicenseDOB(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetLicenseNumber();
                else
                {
                    SetLicenseNumber(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LicenseState");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetLicenseState();
                else
                {
                    SetLicenseState(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetMerchantCode();
                else
                {
                    SetMerchantCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OtherHeaders");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetConfiguredOtherHeaders();
                else
                {
                    SetConfiguredOtherHeaders(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TaxId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetTaxId();
                else
                {
                    SetTaxId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TerminalCapability");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetTerminalCapability();
                else
                {
                    SetTerminalCapability(ab.E());
                    return "";
                }
            }
            ae = !ab.V("TerminalType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetTerminalType();
                else
                {
                    SetTerminalType(ab.E());
                    return "";
                }
            }
            ae = !ab.V("ValidateCardNumber");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return card.IsEncrypted() ? "False" : "True";
                else
                {
                    // The stored flag is inverted the same way: assigning true calls SetEncrypted(false), so
                    // reading it back after a write still gives the value that was written.
                    ae = ab.t();
                    if (!ae)
                        card.SetEncrypted(true);
                    else
                        card.SetEncrypted(false);
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMRequestType");
            if (!ae)
            {
                ae = !ab.i();
                // Numeric values are turned into text by concatenating them with an empty string.
                if (!ae)
                    return "" + GetAuthNetCIMRequestType();
                else
                {
                    SetAuthNetCIMRequestType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMPaymentProfileId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetAuthNetCIMPaymentProfileId();
                else
                {
                    SetAuthNetCIMPaymentProfileId(ab.E());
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
                    return "" + GetAuthNetCIMPaymentProfileCount();
                else
                    return "";
            }
            ae = !ab.V("AuthNetCIMPaymentProfileIndex");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetAuthNetCIMPaymentProfileIndex();
                else
                {
                    // The index must be stored before the profile is loaded, because
                    // LoadPaymentProfile reads the entry picked by that index from the customer
                    // profile response.
                    SetAuthNetCIMPaymentProfileIndex(ab.W());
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
                    return "" + GetAuthNetShipToCompany();
                else
                {
                    SetAuthNetShipToCompany(ab.E());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMShippingAddressId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressId();
                else
                {
                    SetAuthNetCIMShippingAddressId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("AuthNetCIMShippingAddressCount");
            if (!ae)
            {
                ae = !ab.i();
                // This is also read-only; writes are ignored and return an empty string.
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressCount();
                else
                    return "";
            }
            ae = !ab.V("AuthNetCIMShippingAddressIndex");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressIndex();
                else
                {
                    // As with the payment profile index, the index is stored first, and then the
                    // shipping address fields are reloaded from the ship-to list in the response.
                    SetAuthNetCIMShippingAddressIndex(ab.W());
                    LoadShippingAddress("/getCustomerProfileResponse/profile/shipToList");
                    return "";
                }
            }
            ae = !ab.V("BeanstreamUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetBeanstreamUsername();
                else
                {
                    SetBeanstreamUsername(ab.E());
                    return "";
                }
            }
            ae = !ab.V("CyberSourceXMLEscape");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetCyberSourceXMLEscape() ? "True" : "False";
                else
                {
                    SetCyberSourceXMLEscape(ab.t());
                    return "";
                }
            }
            ae = !ab.V("EwayCustomerID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetEwayCustomerID();
                else
                {
                    SetEwayCustomerID(ab.E());
                    return "";
                }
            }
            ae = !ab.V("EwayInitialDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetEwayInitialDate();
                else
                {
                    SetEwayInitialDate(ab.E());
                    return "";
                }
            }
            ae = !ab.V("EwayTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetEwayTransactionType();
                else
                {
                    SetEwayTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("FirstDataPayPointAgreedToTerms");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetFirstDataPayPointAgreedToTerms() ? "True" : "False";
                else
                {
                    SetFirstDataPayPointAgreedToTerms(ab.t());
                    return "";
                }
            }
            ae = !ab.V("FirstDataPayPointTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.GetFirstDataPayPointTransactionType();
                else
                {
                    SetFirstDataPayPointTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("GoToBillingTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.GetGoToBillingTransactionType();
                else
                {
                    SetGoToBillingTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("LitleCardholderID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetLitleCardholderID();
                else
                {
                    SetLitleCardholderID(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LitleSubscriptionAggregate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetLitleSubscriptionAggregate();
                else
                {
                    this.SetLitleSubscriptionAggregate(ab.E());
                    return "";
                }
            }
            ae = !ab.V("LitleTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetLitleTransactionType();
                else
                {
                    this.SetLitleTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("LitleTrialFrequency");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetLitleTrialFrequency();
                else
                {
                    SetLitleTrialFrequency(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantPartnersLast4Digits");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetMerchantPartnersLast4Digits();
                else
                {
                    this.SetMerchantPartnersLast4Digits(ab.E());
                    return "";
                }
            }
            ae = !ab.V("MerchantPartnersReaderType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetMerchantPartnersReaderType();
                else
                {
                    SetMerchantPartnersReaderType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("MyVirtualMerchantUserId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetMyVirtualMerchantUserId();
                else
                {
                    SetMyVirtualMerchantUserId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("NetBillingVersion");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetNetBillingVersion();
                else
                {
                    SetNetBillingVersion(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalConnectionPassword");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetOrbitalConnectionPassword();
                else
                {
                    this.SetOrbitalConnectionPassword(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalConnectionUsername");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetOrbitalConnectionUsername();
                else
                {
                    this.SetOrbitalConnectionUsername(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalCustomerProfileFromOrderInd");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetOrbitalCustomerProfileFromOrderInd();
                else
                {
                    this.SetOrbitalCustomerProfileFromOrderInd(ab.E());
                    return "";
                }
            }
            ae = !ab.V("OrbitalCustomerProfileOrderOverrideInd");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetOrbitalCustomerProfileOrderOverrideInd();
                else
                {
                    SetOrbitalCustomerProfileOrderOverrideInd(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteClientCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPaymentWorkSuiteClientCode();
                else
                {
                    this.SetPaymentWorkSuiteClientCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteLocationCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetPaymentWorkSuiteLocationCode();
                else
                {
                    SetPaymentWorkSuiteLocationCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteMerchantCode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetPaymentWorkSuiteMerchantCode();
                else
                {
                    this.SetPaymentWorkSuiteMerchantCode(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PaymentWorkSuiteTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + this.GetPaymentWorkSuiteTransactionType();
                else
                {
                    this.SetPaymentWorkSuiteTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PayTraceIntegratorID");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return this.GetPayTraceIntegratorID();
                else
                {
                    this.SetPayTraceIntegratorID(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PayTraceTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetPayTraceTransactionType();
                else
                {
                    this.SetPayTraceTransactionType(ab.W());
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
                    return "" + GetPhoeniXGateCustomerStatus();
                else
                {
                    this.SetPhoeniXGateCustomerStatus(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGatePaymentType") && !ab.V("RepayPaymentType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetPhoeniXGatePaymentType();
                else
                {
                    this.SetPhoeniXGatePaymentType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateTokenMode") && !ab.V("RepayTokenMode");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetPhoeniXGateTokenMode();
                else
                {
                    this.SetPhoeniXGateTokenMode(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateToken") && !ab.V("RepayToken");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateToken();
                else
                {
                    SetPhoeniXGateToken(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCardInfoKey") && !ab.V("RepayCardInfoKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateCardInfoKey();
                else
                {
                    SetPhoeniXGateCardInfoKey(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateRequestType") && !ab.V("RepayRequestType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetPhoeniXGateRequestType();
                else
                {
                    SetPhoeniXGateRequestType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCustomerKey") && !ab.V("RepayCustomerKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateCustomerKey();
                else
                {
                    this.SetPhoeniXGateCustomerKey(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateCheckInfoKey") && !ab.V("RepayCheckInfoKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateCheckInfoKey();
                else
                {
                    SetPhoeniXGateCheckInfoKey(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateContractId") && !ab.V("RepayContractId");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateContractId();
                else
                {
                    SetPhoeniXGateContractId(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateContractKey") && !ab.V("RepayContractKey");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateContractKey();
                else
                {
                    SetPhoeniXGateContractKey(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateNextBillingDate") && !ab.V("RepayNextBillingDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateNextBillingDate();
                else
                {
                    SetPhoeniXGateNextBillingDate(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PhoeniXGateNumberOfDays") && !ab.V("RepayNumberOfDays");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPhoeniXGateNumberOfDays();
                else
                {
                    SetPhoeniXGateNumberOfDays(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyDate");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPlanetPaymentFrequencyDate();
                else
                {
                    SetPlanetPaymentFrequencyDate(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyDay");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPlanetPaymentFrequencyDay();
                else
                {
                    SetPlanetPaymentFrequencyDay(ab.E());
                    return "";
                }
            }
            ae = !ab.V("PlanetPaymentFrequencyMonth");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return GetPlanetPaymentFrequencyMonth();
                else
                {
                    SetPlanetPaymentFrequencyMonth(ab.E());
                    return "";
                }
            }
            ae = !ab.V("QBMSTransactionType");
            if (!ae)
            {
                ae = !ab.i();
                if (!ae)
                    return "" + GetQBMSTransactionType();
                else
                {
                    SetQBMSTransactionType(ab.W());
                    return "";
                }
            }
            ae = !ab.V("SkipJackStatusIndex");
            if (!ae)
            {
                // This setting is only valid when the transaction kind is 3; any other kind throws
                // error 593. Unlike the other blocks, it does not check i, so a read and a write
                // both run ParseStatusIndex and return an empty string.
                ae = GetTransactionKind() != 3;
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
        public int ResetSpecialFields()
        {
            // If the list does not exist yet it is created, otherwise it is cleared. Either way it
            // is empty before the key is looked up, so no parameters left from an earlier call
            // carry over.
            if (SpecialFields == null)
                SpecialFields = new ObjectList();
            else
                SpecialFields.Clear();
            return ConfigureGatewayFields(base.GatewayNumber);
        }
        /// <summary>
        /// Runs a transaction of kind 2 using the given input as the merchant id.
        /// </summary>
        public int CancelSubscription(string ab)
        {
            // The return value is always 0; the result of the transaction is not reflected in it.
            int ae = 0;
            // The kind must be set before the transaction runs, because ExecuteTransaction depends
            // on it. It also means SkipJackStatusIndex is rejected afterwards, since that setting
            // needs kind 3.
            SetTransactionKind(2);
            // The input is applied as the merchant id before the request is sent, so the request
            // carries this value.
            SetSubscriptionId(ab);
            ExecuteTransaction();
            return ae;
        }
    }
}
