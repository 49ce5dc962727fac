/*
 * Maps named configuration settings of the credit card gateway onto its stored fields and onto
 * special one-off requests. ResolveField compares the setting name against a fixed chain of names:
 * for most names a read returns the current value as text and a write stores the new value. Action
 * names such as ExPayGetStatus or SagePayCreateToken instead set a mode field, call
 * RunTransaction, and in most cases reset the mode in a finally block. Several names are accepted
 * only when GetGatewayNumber() returns particular gateway numbers, and otherwise throw
 * CodedException 593. ResetAndProcess and SubmitAuthOnly are entry points that prepare shared
 * state and then start a request.
 */
using System;

namespace PaymentGateway {
    internal partial class CreditCardGateway : GatewayFieldConfigurator {

        /// <summary>
        /// Resolves one named gateway setting. When setting.IsQuery() is true the current value is
        /// returned as a string; otherwise the supplied value is stored and "" is returned. Names
        /// not matched here fall through to the base handler, so a branch that returns nothing on a
        /// set must not be left without a return.
        /// </summary>
        protected internal override string ResolveField(IParameterSource setting) {
            // Names are tested in the order written and the first match wins, so a name listed
            // twice would only ever reach its first branch. A few branches further down accept two
            // names joined by ||, and both names read and write the same field.
            if (setting.HasName("AllowPartialAuths")) {
                // Boolean settings are read back as the literal strings "True" and "False", and
                // the write side takes setting.GetBool() rather than the raw text.
                if (setting.IsQuery()) return GetAllowPartialAuth() ? "True" : "False"; else { SetAllowPartialAuth(setting.GetBool()); return ""; };
            } else if (setting.HasName("ApplePayData")) {
                // Text settings pass setting.GetValue() to the setter as it is; no length or
                // format check is made in this method.
                if (setting.IsQuery()) return GetApplePayData(); else { this.SetApplePayData(setting.GetValue()); return ""; };
            } else if (setting.HasName("ApplePayDescriptor")) {
                if (setting.IsQuery()) return GetApplePayDescriptor(); else { SetApplePayDescriptor(setting.GetValue()); return ""; };
            } else if (setting.HasName("AuthenticationStatus")) {
                if (setting.IsQuery()) return GetAuthenticationStatus(); else { SetAuthenticationStatus(setting.GetValue()); return ""; };
            } else if (setting.HasName("CardholderPresentCode")) {
                if (setting.IsQuery()) return GetCardholderPresentCode(); else { SetCardholderPresentCode(setting.GetValue()); return ""; };
            } else if (setting.HasName("CardIssueNumber")) {
                if (setting.IsQuery()) return GetCardIssueNumber(); else { SetCardIssueNumber(setting.GetValue()); return ""; };
            } else if (setting.HasName("CardStartMonth")) {
                if (setting.IsQuery()) return GetCardStartMonth(); else { SetCardStartMonth(setting.GetValue()); return ""; };
            } else if (setting.HasName("CardStartYear")) {
                if (setting.IsQuery()) return GetCardStartYear(); else { SetCardStartYear(setting.GetValue()); return ""; };
            } else if (setting.HasName("CAVV")) {
                if (setting.IsQuery()) return GetCAVV(); else { SetCAVV(setting.GetValue()); return ""; };
            } else if (setting.HasName("CAVVResponse")) {
                // CAVVResponse is read-only: a write is accepted and ignored, returning "" without
                // storing anything.
                if (setting.IsQuery()) return GetCAVVResponse(); else return "";
            } else if (setting.HasName("ConvenienceFee")) {
                // ConvenienceFee and PayDirectConvenienceFee further down use the same
                // GetConvenienceFee/SetConvenienceFee pair, so writing either name changes what
                // both read back.
                if (setting.IsQuery()) return GetConvenienceFee(); else { SetConvenienceFee(setting.GetValue()); return ""; };
            } else if (setting.HasName("DynamicDescriptor")) {
                if (setting.IsQuery()) return GetDynamicDescriptor(); else { SetDynamicDescriptor(setting.GetValue()); return ""; };
            } else if (setting.HasName("ECI")) {
                if (setting.IsQuery()) return GetECI(); else { SetECI(setting.GetValue()); return ""; };
            } else if (setting.HasName("MerchantCode")) {
                if (setting.IsQuery()) return GetMerchantCode(); else { SetMerchantCode(setting.GetValue()); return ""; };
            } else if (setting.HasName("OtherHeaders")) {
                // The public name OtherHeaders is stored and read through the CustomHeaders
                // accessors.
                if (setting.IsQuery()) return GetCustomHeaders(); else { SetCustomHeaders(setting.GetValue()); return ""; };
            } else if (setting.HasName("QBXMLAggregate")) {
                // Only a read is handled: it builds the credit card XML on demand from the current
                // state. A write of this name meets no return in this branch, so control leaves
                // the chain and reaches base.ResolveField at the end.
                if (setting.IsQuery()) return this.BuildCreditCardXml();
            } else if (setting.HasName("UserId")) {
                // From here on most branches return early for reads, so the set code that follows
                // runs only when IsQuery() is false.
                if (setting.IsQuery()) return GetUserId();
                SetUserId(setting.GetValue());
                return "";
            } else if (setting.HasName("ValidateCardNumber")) {
                // The stored flag has the opposite sense of the setting name: IsEncrypted() true reads back
                // as "False", and setting "True" stores SetEncrypted(false).
                if (setting.IsQuery()) return CardData.IsEncrypted() ? "False" : "True";
                if (!setting.GetBool()) CardData.SetEncrypted(true); else CardData.SetEncrypted(false);
                return "";
            } else if (setting.HasName("XID")) {
                if (setting.IsQuery()) return GetXID();
                SetXID(setting.GetValue());
                return "";
            } else if (setting.HasName("AuthNetSplitTenderId")) {
                if (setting.IsQuery()) return GetAuthNetSplitTenderId();
                SetAuthNetSplitTenderId(setting.GetValue());
                return "";
            } else if (setting.HasName("AuthNetCIMProfileId")) {
                if (setting.IsQuery()) return GetAuthNetCIMProfileId();
                SetAuthNetCIMProfileId(setting.GetValue());
                return "";
            } else if (setting.HasName("AuthNetCIMPaymentProfileId")) {
                if (setting.IsQuery()) return GetAuthNetCIMPaymentProfileId();
                SetAuthNetCIMPaymentProfileId(setting.GetValue());
                return "";
            } else if (setting.HasName("AuthNetCIMShippingAddressId")) {
                if (setting.IsQuery()) return GetAuthNetCIMShippingAddressId();
                SetAuthNetCIMShippingAddressId(setting.GetValue());
                return "";
            } else if (setting.HasName("BarclayKeepTransactionOpen")) {
                if (setting.IsQuery()) return GetBarclayKeepTransactionOpen() ? "True" : "False";
                SetBarclayKeepTransactionOpen(setting.GetBool());
                return "";
            } else if (setting.HasName("BarclayPartialRefund")) {
                // The gateway check comes before the read test, so on any gateway other than 69 or
                // 29 even a read of this name throws code 593.
                if ((GetGatewayNumber() != 69) && (GetGatewayNumber() != 29))
                        throw new CodedException(593, "The BarclayPartialRefund configuration setting is only available for the Barclay and Ogone gateways.");

                if (setting.IsQuery()) {
                    // The flag lives in slot 3 of OperationNames as an action code: "RFD" means True, and
                    // any other value, including "RFS", reads back as False.
                    if (CompareOrdinal(OperationNames.GetItemText(3), "RFD") == 0) return "True";
                    return "False";
                }

                // Writing True stores "RFD" and False stores "RFS". Reading back depends on the
                // exact text, case included, because CompareOrdinal is used.
                if (setting.GetBool()) OperationNames.SetItem(3, "RFD"); else OperationNames.SetItem(3, "RFS");
                return "";
            } else if (setting.HasName("CyberSourceAuthToken")) {
                if (setting.IsQuery()) return GetCyberSourceAuthToken();
                SetCyberSourceAuthToken(setting.GetValue());
                return "";
            } else if (setting.HasName("CyberSourceProfileID")) {
                if (setting.IsQuery()) return GetCyberSourceProfileID();
                SetCyberSourceProfileID(setting.GetValue());
                return "";
            } else if (setting.HasName("CyberSourceVoidMode")) {
                // The mode is kept only in the isReversal field: true reads back as "Reverse" and
                // false as "Void".
                if (setting.IsQuery()) return isReversal ? "Reverse": "Void";
                // A write must be exactly "Reverse" or "Void" under ordinal, case-sensitive
                // comparison. For example "reverse" matches neither, so code 593 is thrown and
                // isReversal keeps its old value.
                if (CompareOrdinal(setting.GetValue(), "Reverse") == 0) isReversal = true; else
            if (CompareOrdinal(setting.GetValue(), "Void") == 0) isReversal = false; else
                    
                        throw new CodedException(593, "Unknown config setting.");

                return "";
            } else if (setting.HasName("CyberSourceXMLEscape")) {
                if (setting.IsQuery()) return GetCyberSourceXMLEscape() ? "True" : "False";
                SetCyberSourceXMLEscape(setting.GetBool());
                return "";
            } else if (setting.HasName("DataCash3DSCardholderRegistered")) {
                if (setting.IsQuery()) return GetDataCash3DSCardholderRegistered();
                SetDataCash3DSCardholderRegistered(setting.GetValue());
                return "";
            } else if (setting.HasName("DataCashAuthOnlyFinality")) {
                if (setting.IsQuery()) return GetDataCashAuthOnlyFinality();
                // An empty value stores "" so the option is left unsent; any non-empty value is
                // normalised to lowercase "true" or "false" through setting.GetBool().
                if (LengthOf(setting.GetValue()) == 0) SetDataCashAuthOnlyFinality(""); else SetDataCashAuthOnlyFinality(setting.GetBool() ? "true" : "false");
                return "";
            } else if (setting.HasName("DataCashExtendedPolicyAggregate")) {
                if (setting.IsQuery()) return this.GetDataCashExtendedPolicyAggregate();
                SetDataCashExtendedPolicyAggregate(setting.GetValue());
                return "";
            } else if (setting.HasName("ExPayGetMethods")) {
                // Action setting: both read and write start a request. exPayRequest selects the
                // operation for RunTransaction, and the finally block resets it to 0 so a failed
                // request does not leave later transactions in this mode.
                try {
                    exPayRequest = 1; // ExPayGetMethods
                    // transactionType is set to -1 before each special request so RunTransaction
                    // starts from a fresh state.
                    transactionType = -1;

                    RunTransaction();
                } finally {
                    exPayRequest = 0;
                }

                return "";
            } else if (setting.HasName("ExPayGetStatus")) {
                try {
                    // Same sequence as ExPayGetMethods but with request code 2. As there, a read
                    // and a write both send the request and return "", so no value is ever read
                    // back through this name.
                    exPayRequest = 2; // ExPayGetStatus
                    transactionType = -1;

                    RunTransaction();
                } finally {
                    exPayRequest = 0;
                }

                return "";
            } else if (setting.HasName("ExPayPaymentId")) {
                if (setting.IsQuery()) return GetExPayPaymentId();
                SetExPayPaymentId(setting.GetValue());
                return "";
            } else if (setting.HasName("ExPayServiceId")) {
                if (setting.IsQuery()) return GetExPayServiceId();
                SetExPayServiceId(setting.GetValue());
                return "";
            } else if (setting.HasName("FDMSCurrentBalance")) {
                // Read-only: the balance is only returned, and a write is ignored with "".
                if (setting.IsQuery()) return this.GetFDMSCurrentBalance();
                return "";
            } else if (setting.HasName("FDMSGiftCardTransactionType")) {
                // Integer settings are turned into decimal text by concatenating with "". For
                // example a stored 3 reads back as "3". Writes go through setting.GetInt().
                if (setting.IsQuery()) return "" + this.GetFDMSGiftCardTransactionType();
                SetFDMSGiftCardTransactionType(setting.GetInt());
                return "";
            } else if (setting.HasName("FDMSKeyID")) {
                if (setting.IsQuery()) return this.GetFDMSKeyID();
                SetFDMSKeyID(setting.GetValue());
                return "";
            } else if (setting.HasName("FDMSProcessGiftCard")) {
                if (setting.IsQuery()) return this.GetFDMSProcessGiftCard() ? "True" : "False";
                SetFDMSProcessGiftCard(setting.GetBool());
                return "";
            } else if (setting.HasName("FDMSTransArmorToken")) {
                if (setting.IsQuery()) return this.GetFDMSTransArmorToken();
                SetFDMSTransArmorToken(setting.GetValue());
                return "";
            } else if (setting.HasName("GlobalIrisRefundPassword")) {
                if (setting.IsQuery()) return this.GetGlobalIrisRefundPassword();
                SetGlobalIrisRefundPassword(setting.GetValue());
                return "";
            } else if (setting.HasName("GlobalPayrollCreateToken")) {
                // Both a read and a write set payrollCreateTokenPending and send a request. No
                // try/finally is used here, and this method does not clear the flag afterwards.
                payrollCreateTokenPending = true;

                RunTransaction();
                return "";
            } else if (setting.HasName("GlobalPayrollToken")) {
                if (setting.IsQuery()) return GetGlobalPayrollToken();
                SetGlobalPayrollToken(setting.GetValue());
                return "";
            } else if (setting.HasName("GoEMerchantUseGatewayId")) {
                if (setting.IsQuery()) return GetGoEMerchantUseGatewayId() ? "True" : "False";
                SetGoEMerchantUseGatewayId(setting.GetBool());
                return "";
            } else if (setting.HasName("HeartlandDeveloperId")) {
                if (setting.IsQuery()) return GetHeartlandDeveloperId();
                SetHeartlandDeveloperId(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandDeviceId")) {
                if (setting.IsQuery()) return GetHeartlandDeviceId();
                SetHeartlandDeviceId(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandLicenseId")) {
                if (setting.IsQuery()) return this.GetHeartlandLicenseId();
                SetHeartlandLicenseId(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandReversalAmount")) {
                if (setting.IsQuery()) return this.GetHeartlandReversalAmount();
                SetHeartlandReversalAmount(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandShipDay")) {
                if (setting.IsQuery()) return "" + GetHeartlandShipDay();
                SetHeartlandShipDay(setting.GetInt());
                return "";
            } else if (setting.HasName("HeartlandShipMonth")) {
                if (setting.IsQuery()) return "" + this.GetHeartlandShipMonth();
                SetHeartlandShipMonth(setting.GetInt());
                return "";
            } else if (setting.HasName("HeartlandSiteId")) {
                if (setting.IsQuery()) return GetHeartlandSiteId();
                SetHeartlandSiteId(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandSiteTrace")) {
                if (setting.IsQuery()) return GetHeartlandSiteTrace();
                SetHeartlandSiteTrace(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandTokenMapping")) {
                if (setting.IsQuery()) return "" + this.GetHeartlandTokenMapping();
                SetHeartlandTokenMapping(setting.GetInt());
                return "";
            } else if (setting.HasName("AdyenShopperInteraction")) {
                if (setting.IsQuery()) return "" + GetAdyenShopperInteraction();
                SetAdyenShopperInteraction(setting.GetInt());
                return "";
            } else if (setting.HasName("HeartlandTokenValue")) {
                if (setting.IsQuery()) return this.GetHeartlandTokenValue();
                SetHeartlandTokenValue(setting.GetValue());
                return "";
            } else if (setting.HasName("HeartlandVersionNumber")) {
                if (setting.IsQuery()) return GetHeartlandVersionNumber();
                SetHeartlandVersionNumber(setting.GetValue());
                return "";
            } else if (setting.HasName("LitleCustomBillingAggregate")) {
                if (setting.IsQuery()) return GetLitleCustomBillingAggregate();
                SetLitleCustomBillingAggregate(setting.GetValue());
                return "";
            } else if (setting.HasName("MerchantPartnersLast4Digits")) {
                if (setting.IsQuery()) return GetMerchantPartnersLast4Digits();
                SetMerchantPartnersLast4Digits(setting.GetValue());
                return "";
            } else if (setting.HasName("MerchantPartnersProfileId")) {
                if (setting.IsQuery()) return GetMerchantPartnersProfileId();
                SetMerchantPartnersProfileId(setting.GetValue());
                return "";
            } else if (setting.HasName("MerchantPartnersReaderType")) {
                if (setting.IsQuery()) return "" + GetMerchantPartnersReaderType();
                SetMerchantPartnersReaderType(setting.GetInt());
                return "";
            } else if (setting.HasName("MITAESSeedId")) {
                if (setting.IsQuery()) return GetMITAESSeedId();
                SetMITAESSeedId(setting.GetValue());
                return "";
            } else if (setting.HasName("MITBranchID")) {
                if (setting.IsQuery()) return GetMITBranchID();
                SetMITBranchID(setting.GetValue());
                return "";
            } else if (setting.HasName("MITCompanyID")) {
                if (setting.IsQuery()) return GetMITCompanyID();
                SetMITCompanyID(setting.GetValue());
                return "";
            } else if (setting.HasName("MITCountry")) {
                if (setting.IsQuery()) return GetMITCountry();
                SetMITCountry(setting.GetValue());
                return "";
            } else if (setting.HasName("MITEncryptionAlgorithm")) {
                if (setting.IsQuery()) return "" + GetMitEncryptionAlgorithm();
                this.SetMitEncryptionAlgorithm(setting.GetInt());
                return "";
            } else if (setting.HasName("MITEncryptionKey")) {
                if (setting.IsQuery()) return GetMITEncryptionKey();
                SetMITEncryptionKey(setting.GetValue());
                return "";
            } else if (setting.HasName("MITRecurring")) {
                if (setting.IsQuery()) return GetMITRecurring() ? "True" : "False";
                SetMITRecurring(setting.GetBool());
                return "";
            } else if (setting.HasName("MITTPOperation")) {
                if (setting.IsQuery()) return GetMITTPOperation();
                this.SetMITTPOperation(setting.GetValue());
                return "";
            } else if (setting.HasName("MonerisNVPAPI")) {
                // The read returns the flag only; it neither checks nor changes the gateway
                // number.
                if (setting.IsQuery()) return GetMonerisNVPAPI() ? "True" : "False";

                // A write switches the gateway number itself, whether the new value is True or
                // False: 25 becomes 1025 and 52 becomes 1052. The check accepts 25 or 52 only, so
                // a second write after the switch finds 1025 or 1052 and throws code 593.
                // MonerisParseNVPResponse below throws on those numbers for the same reason.
                if (GetGatewayNumber() == 25) {
                    SetGatewayNumber(1025);
                } else if (GetGatewayNumber() == 52) {
                    SetGatewayNumber(1052);
                } else {
                    throw new CodedException(593, "MonerisNVPAPI is only available for Moneris and MonerisUSA gateways.");
                }

                // The flag is stored only after the gateway number has changed. If the number
                // check throws, neither the number nor the flag is changed.
                SetMonerisNVPAPI(setting.GetBool());
                return "";
            } else if (setting.HasName("MonerisParseNVPResponse")) {
                // There is no read branch: a read of this name still calls AddNameValue with setting.GetValue() and
                // returns "".
                if ((GetGatewayNumber() != 25) && (GetGatewayNumber() != 52))
                    throw new CodedException(593, "MonerisParseNVPResponse is only available for Moneris and MonerisUSA gateways.");
                
                // The raw text of the setting is handed to AddNameValue, and nothing is stored in
                // this method.
                AddNameValue(setting.GetValue());
                return "";
            } else if (setting.HasName("MyVirtualMerchantTransactionType")) {
                if (setting.IsQuery()) return GetMyVirtualMerchantTransactionType();
                SetMyVirtualMerchantTransactionType(setting.GetValue());
                return "";
            } else if (setting.HasName("MyVirtualMerchantUserId")) {
                if (setting.IsQuery()) return GetMyVirtualMerchantUserId();
                SetMyVirtualMerchantUserId(setting.GetValue());
                return "";
            } else if (setting.HasName("NetbanxAccountNumber")) {
                if (setting.IsQuery()) return GetNetbanxAccountNumber();
                SetNetbanxAccountNumber(setting.GetValue());
                return "";
            } else if (setting.HasName("NetBillingVersion")) {
                if (setting.IsQuery()) return GetNetBillingVersion();
                SetNetBillingVersion(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalAuthReversal")) {
                if (setting.IsQuery()) return GetOrbitalAuthReversal() ? "True" : "False";
                SetOrbitalAuthReversal(setting.GetBool());
                return "";
            } else if (setting.HasName("OrbitalConnectionPassword")) {
                // OrbitalConnectionPassword and OrbitalConnectionUsername use the general
                // ConnectionPassword and ConnectionUsername accessors, with no gateway check in
                // this method.
                if (setting.IsQuery()) return GetConnectionPassword();
                SetConnectionPassword(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalConnectionUsername")) {
                if (setting.IsQuery()) return GetConnectionUsername();
                SetConnectionUsername(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalCustomerProfileFromOrderInd")) {
                if (setting.IsQuery()) return GetOrbitalCustomerProfileFromOrderInd();
                SetOrbitalCustomerProfileFromOrderInd(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalCustomerProfileOrderOverrideInd")) {
                if (setting.IsQuery()) return GetOrbitalCustomerProfileOrderOverrideInd();
                SetOrbitalCustomerProfileOrderOverrideInd(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalTxRefIdx")) {
                if (setting.IsQuery()) return GetOrbitalTxRefIdx();
                SetOrbitalTxRefIdx(setting.GetValue());
                return "";
            } else if (setting.HasName("OrbitalVoidAdjustedAmount")) {
                if (setting.IsQuery()) return GetOrbitalVoidAdjustedAmount();
                SetOrbitalVoidAdjustedAmount(setting.GetValue());
                return "";
            } else if (setting.HasName("PayDirectConvenienceFee")) {
                // Same accessor pair as ConvenienceFee above, so the two names can be used in
                // place of each other.
                if (setting.IsQuery()) return GetConvenienceFee();
                SetConvenienceFee(setting.GetValue());
                return "";
            } else if (setting.HasName("PayDirectMerchantAmount")) {
                if (setting.IsQuery()) return GetPayDirectMerchantAmount();
                SetPayDirectMerchantAmount(setting.GetValue());
                return "";
            } else if (setting.HasName("PayDirectSettleMerchantCode")) {
                if (setting.IsQuery()) return GetPayDirectSettleMerchantCode();
                SetPayDirectSettleMerchantCode(setting.GetValue());
                return "";
            } else if (setting.HasName("PayFlowProToken")) {
                if (setting.IsQuery()) return GetPayFlowProToken();
                SetPayFlowProToken(setting.GetValue());
                return "";
            } else if (setting.HasName("PayFlowProInquiry")) {
                // The gateway check runs before the try, so on any gateway other than 6
                // inquiryMode is never set and no request is sent.
                if (GetGatewayNumber() != 6)
                    throw new CodedException(593, "The PayFlowProInquiry configuration setting is only available for the PayFlowPro gateway.");

                try {
                    inquiryMode = true;

                    // A non-empty value on a set is stored through SetOriginalTransactionId() before the inquiry is sent.
                    // On a read, or with an empty value, the inquiry uses whatever was stored
                    // before.
                    if ((!setting.IsQuery()) && (LengthOf(setting.GetValue()) > 0)) {
                        SetOriginalTransactionId(setting.GetValue());
                    };

                    // inquiryMode stays true for the whole RunTransaction call, and finally sets
                    // it back to false even when the call throws.
                    RunTransaction();
                } finally {
                    inquiryMode = false;
                }

                return "";
            } else if (setting.HasName("PayFlowProUpload")) {
                // Gateway 6 only, as for PayFlowProInquiry. A read and a write both send the
                // upload, and the value of the setting is not used.
                if (GetGatewayNumber() != 6)
                    throw new CodedException(593, "The PayFlowProUpload configuration setting is only available for the PayFlowPro gateway.");

                try {
                    // The upload is sent as a type "L" request; the flag is reset in
                    // finally so later transactions are unaffected.
                    payFlowProUpload = true;
                    RunTransaction();
                } finally {
                    payFlowProUpload = false;
                }

                return "";
            } else if (setting.HasName("PayJunctionUpdateAmount")) {
                if (setting.IsQuery()) return GetPayJunctionUpdateAmount() ? "True" : "False";
                SetPayJunctionUpdateAmount(setting.GetBool());
                return "";
            } else if (setting.HasName("PaymentWorkSuiteClientCode")) {
                if (setting.IsQuery()) return GetPaymentWorkSuiteClientCode();
                SetPaymentWorkSuiteClientCode(setting.GetValue());
                return "";
            } else if (setting.HasName("PaymentWorkSuiteLocationCode")) {
                if (setting.IsQuery()) return GetPaymentWorkSuiteLocationCode();
                SetPaymentWorkSuiteLocationCode(setting.GetValue());
                return "";
            } else if (setting.HasName("PaymentWorkSuiteMerchantCode")) {
                if (setting.IsQuery()) return GetPaymentWorkSuiteMerchantCode();
                SetPaymentWorkSuiteMerchantCode(setting.GetValue());
                return "";
            } else if (setting.HasName("PayPointFreedomAPI")) {
                // As with MonerisNVPAPI, the read returns only the flag and leaves the gateway
                // number as it is.
                if (setting.IsQuery()) return GetPayPointFreedomAPI() ? "True" : "False";

                // Same remapping as MonerisNVPAPI: any write turns 58 into 1058 and 47 into 1047.
                // A repeated write then throws code 593, because neither 1058 nor 1047 is
                // accepted.
                if (GetGatewayNumber() == 58) {
                    SetGatewayNumber(1058);
                } else if (GetGatewayNumber() == 47) {
                    SetGatewayNumber(1047);
                } else {
                    throw new CodedException(593, "PayPointAPI is only available for PayPoint and SECPay gateways.");
                }

                SetPayPointFreedomAPI(setting.GetBool());
                return "";
            } else if (setting.HasName("PayTraceAddPurchaseCardData")) {
                // Gateway 70 only. Unlike PayFlowProInquiry, a read or an empty value throws code
                // 593 inside the try, so addingPurchaseCardData is still reset by finally and no request is sent.
                if (GetGatewayNumber() != 70)
                    throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting is only available for the PayTrace gateway.");

                try {
                    addingPurchaseCardData = true;

                    if ((!setting.IsQuery()) && (LengthOf(setting.GetValue()) > 0)) {
                        // The id is written through the same SetOriginalTransactionId call that
                        // PayFlowProInquiry uses, and this method does not clear it after the
                        // request.
                        SetOriginalTransactionId(setting.GetValue());
                    } else {
                        throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting requires that you specify a TransactionID value.");
                    };

                    RunTransaction();
                } finally {
                    addingPurchaseCardData = false;
                }

                return "";
            } else if (setting.HasName("PayTraceIntegratorID")) {
                // PayTraceIntegratorID is stored and read through the DeveloperId accessors.
                if (setting.IsQuery()) return GetDeveloperId();
                SetDeveloperId(setting.GetValue());
                return "";
            } else if (setting.HasName("PayvisionTransactionGuid")) {
                if (setting.IsQuery()) return GetPayvisionTransactionGuid();
                SetPayvisionTransactionGuid(setting.GetValue());
                return "";
            } else if (setting.HasName("SagePayCreateToken")) {
                try {
                    // sagePayTokenMode is 1 for this request and 2 for SagePayRemoveToken.
                    // transactionType is set to -1 as for the ExPay requests, and finally returns
                    // the mode to 0 even if RunTransaction throws.
                    sagePayTokenMode = 1;
                    transactionType = -1;

                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.HasName("SagePayRemoveToken")) {
                try {
                    sagePayTokenMode = 2;
                    transactionType = -1;

                    // CardData is cleared before the request is sent. Any card details it held are
                    // therefore gone after this call, whether the request succeeds or fails.
                    CardData.Clear();
                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.HasName("PhoeniXGateProcessRecurringCredit") ||
                setting.HasName("RepayProcessRecurringCredit")) {
                // Each PhoeniXGate name is an alias of the Repay name in the same condition, so
                // both read and write the same Repay field.
                if (setting.IsQuery()) return GetRepayProcessRecurringCredit() ? "True" : "False";
                SetRepayProcessRecurringCredit(setting.GetBool());
                return "";
            } else if (setting.HasName("PhoeniXGateProcessTokenCredit") ||
                setting.HasName("RepayProcessTokenCredit")) {
                if (setting.IsQuery()) return GetRepayProcessTokenCredit() ? "True" : "False";
                SetRepayProcessTokenCredit(setting.GetBool());
                return "";
            } else if (setting.HasName("PhoeniXGateTokenMode") ||
                setting.HasName("RepayTokenMode")) {
                // Token mode is an integer setting: it is stored through GetInt and read back as
                // decimal text.
                if (setting.IsQuery()) return "" + GetPhoenixGateTokenMode();
                SetPhoenixGateTokenMode(setting.GetInt());
                return "";
            } else if (setting.HasName("PhoeniXGateToken") ||
                setting.HasName("RepayToken")) {
                if (setting.IsQuery()) return GetRepayToken();
                this.SetRepayToken(setting.GetValue());
                return "";
            } else if (setting.HasName("PhoeniXGateCardInfoKey") ||
                setting.HasName("RepayCardInfoKey")) {
                if (setting.IsQuery()) return GetRepayCardInfoKey();
                SetRepayCardInfoKey(setting.GetValue());
                return "";
            } else if (setting.HasName("SagePayRequestToken")) {
                if (setting.IsQuery()) return GetSagePayRequestToken() ? "True" : "False";
                SetSagePayRequestToken(setting.GetBool());
                return "";
            } else if (setting.HasName("SagePayStoreToken")) {
                if (setting.IsQuery()) return GetSagePayStoreToken() ? "True" : "False";
                SetSagePayStoreToken(setting.GetBool());
                return "";
            } else if (setting.HasName("SagePayToken")) {
                if (setting.IsQuery()) return GetSagePayToken();
                SetSagePayToken(setting.GetValue());
                return "";
            } else if (setting.HasName("SagePayRepeat")) {
                // The checks run in order: gateway 55 first, then a non-empty value. On any other
                // gateway the missing-value error is never reached. A read of this name also sends
                // the refund, because IsQuery() is not tested.
                if (GetGatewayNumber() != 55)
                    throw new CodedException(593, "The SagePayRepeat configuration setting is only available for the SagePay gateway.");

                if (LengthOf(setting.GetValue()) == 0)
                    throw new CodedException(593, "SagePayRepeat requires a previous TransactionID value to be specified.");

                // Slot 3 is set to "REPEAT" only for this refund call and is then always set to
                // "REFUND", whatever it held before. A slot 3 value set earlier, such as "RFD"
                // from BarclayPartialRefund, is not restored.
                OperationNames.SetItem(3, "REPEAT");

                try {
                    // The refund is sent for the transaction id given as the setting value and for
                    // the current amount from GetTransactionAmount(). Slot 3 holds "REPEAT" while
                    // SubmitRefund runs.
                    SubmitRefund(setting.GetValue(), GetTransactionAmount());
                } finally {
                    OperationNames.SetItem(3, "REFUND");
                }

                return "";
            } else if (setting.HasName("SagePayUseAbort")) {
                if (setting.IsQuery()) return GetSagePayUseAbort() ? "True" : "False";
                SetSagePayUseAbort(setting.GetBool());
                return "";
            } else if (setting.HasName("USAEPayPerformVoidRelease")) {
                // Slot 5 of OperationNames holds the void action. "void:release" reads back as
                // True, and any other text, including "void", reads back as False.
                if (setting.IsQuery()) {
                    if (CompareOrdinal(OperationNames.GetItemText(5), "void:release") == 0) return "True"; else return "False";
                }

                // Writing True stores "void:release" and False stores "void" in slot 5. No gateway
                // check is made, so the slot changes on any gateway.
                if (setting.GetBool()) {
                    OperationNames.SetItem(5, "void:release");
                } else {
                    OperationNames.SetItem(5, "void");
                }

                return "";
            } else if (setting.HasName("WorldPayXMLSession")) {
                if (setting.IsQuery()) return GetWorldPayXMLSession();
                SetWorldPayXMLSession(setting.GetValue());
                return "";
            }

            // Any name not matched above is handled by the base class, and its return value is
            // passed back unchanged.
            return base.ResolveField(setting);
        }

        public int ResetAndProcess () {
            // SpecialFields is created on the first call and emptied on later calls. Each run
            // therefore starts with no leftover special fields, and after the first call the same
            // list object is reused.
            if (SpecialFields == null) SpecialFields = new ObjectList(); else SpecialFields.Clear();
            // The request goes through Execute with the gateway number read from the base class
            // field, and Execute's result is returned as it is.
            return Execute(base.GatewayNumber);
        }

        /// <summary>
        /// Selects operation 1 through SetTransactionType and sends a request. The returned value is always 0; a
        /// failure surfaces only as an exception from RunTransaction.
        /// </summary>
        public int SubmitAuthOnly() {
            int result = 0;

            // The transaction type is set before RunTransaction so the request is built as
            // operation 1.
            SetTransactionType(1);
            RunTransaction();
            return result;
        }
    }
}
