using System;

namespace PaymentGateway {
    internal partial class CreditCardGateway : GatewayFieldConfigurator {

        /// <summary>
        /// Resolves one named gateway setting. When setting.i() is true the current value is
        /// returned as a string; otherwise the supplied value is stored and "" is returned. Names
        /// not matched here fall through to the base handler, so a branch that returns nothing on a
        /// set must not be left without a return.
        /// </summary>
        protected internal override string ResolveField(IParameterSource setting) {
            if (setting.V("AllowPartialAuths")) {
                // Boolean settings are read back as the literal strings "True" and "False", and
                // the write side takes setting.t() rather than the raw text.
                if (setting.i()) return GetAllowPartialAuth() ? "True" : "False"; else { SetAllowPartialAuth(setting.t()); return ""; };
            } else if (setting.V("ApplePayData")) {
                if (setting.i()) return GetApplePayData(); else { this.SetApplePayData(setting.E()); return ""; };
            } else if (setting.V("ApplePayDescriptor")) {
                if (setting.i()) return GetApplePayDescriptor(); else { SetApplePayDescriptor(setting.E()); return ""; };
            } else if (setting.V("AuthenticationStatus")) {
                if (setting.i()) return GetAuthenticationStatus(); else { SetAuthenticationStatus(setting.E()); return ""; };
            } else if (setting.V("CardholderPresentCode")) {
                if (setting.i()) return GetCardholderPresentCode(); else { SetCardholderPresentCode(setting.E()); return ""; };
            } else if (setting.V("CardIssueNumber")) {
                if (setting.i()) return GetCardIssueNumber(); else { SetCardIssueNumber(setting.E()); return ""; };
            } else if (setting.V("CardStartMonth")) {
                if (setting.i()) return GetCardStartMonth(); else { SetCardStartMonth(setting.E()); return ""; };
            } else if (setting.V("CardStartYear")) {
                if (setting.i()) return GetCardStartYear(); else { SetCardStartYear(setting.E()); return ""; };
            } else if (setting.V("CAVV")) {
                if (setting.i()) return GetCAVV(); else { SetCAVV(setting.E()); return ""; };
            } else if (setting.V("CAVVResponse")) {
                // Read-only: a set is accepted and ignored, returning "" without storing anything.
                if (setting.i()) return GetCAVVResponse(); else return "";
            } else if (setting.V("ConvenienceFee")) {
                if (setting.i()) return GetConvenienceFee(); else { SetConvenienceFee(setting.E()); return ""; };
            } else if (setting.V("DynamicDescriptor")) {
                if (setting.i()) return GetDynamicDescriptor(); else { SetDynamicDescriptor(setting.E()); return ""; };
            } else if (setting.V("ECI")) {
                if (setting.i()) return GetECI(); else { SetECI(setting.E()); return ""; };
            } else if (setting.V("MerchantCode")) {
                if (setting.i()) return GetMerchantCode(); else { SetMerchantCode(setting.E()); return ""; };
            } else if (setting.V("OtherHeaders")) {
                if (setting.i()) return GetCustomHeaders(); else { SetCustomHeaders(setting.E()); return ""; };
            } else if (setting.V("QBXMLAggregate")) {
                // Only a read is handled here. A set falls out of the if chain and reaches
                // base.ResolveField, so the base handler decides what a write of this name does.
                if (setting.i()) return this.BuildCreditCardXml();
            } else if (setting.V("UserId")) {
                if (setting.i()) return GetUserId();
                SetUserId(setting.E());
                return "";
            } else if (setting.V("ValidateCardNumber")) {
                // The stored flag has the opposite sense of the setting name: IsEncrypted() true reads back
                // as "False", and setting "True" stores SetEncrypted(false).
                if (setting.i()) return CardData.IsEncrypted() ? "False" : "True";
                if (!setting.t()) CardData.SetEncrypted(true); else CardData.SetEncrypted(false);
                return "";
            } else if (setting.V("XID")) {
                if (setting.i()) return GetXID();
                SetXID(setting.E());
                return "";
            } else if (setting.V("AuthNetSplitTenderId")) {
                if (setting.i()) return GetAuthNetSplitTenderId();
                SetAuthNetSplitTenderId(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMProfileId")) {
                if (setting.i()) return GetAuthNetCIMProfileId();
                SetAuthNetCIMProfileId(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMPaymentProfileId")) {
                if (setting.i()) return GetAuthNetCIMPaymentProfileId();
                SetAuthNetCIMPaymentProfileId(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMShippingAddressId")) {
                if (setting.i()) return GetAuthNetCIMShippingAddressId();
                SetAuthNetCIMShippingAddressId(setting.E());
                return "";
            } else if (setting.V("BarclayKeepTransactionOpen")) {
                if (setting.i()) return GetBarclayKeepTransactionOpen() ? "True" : "False";
                SetBarclayKeepTransactionOpen(setting.t());
                return "";
            } else if (setting.V("BarclayPartialRefund")) {
                // Gateway numbers 69 and 29 are the only ones accepted; any other selection throws
                // code 593 before reading or writing.
                if ((GetGatewayNumber() != 69) && (GetGatewayNumber() != 29))
                        throw new CodedException(593, "The BarclayPartialRefund configuration setting is only available for the Barclay and Ogone gateways.");

                if (setting.i()) {
                    // The flag lives in slot 3 of OperationNames as an action code: "RFD" means True, and
                    // any other value, including "RFS", reads back as False.
                    if (CompareOrdinal(OperationNames.GetItemText(3), "RFD") == 0) return "True";
                    return "False";
                }

                // Writing False stores "RFS" rather than clearing the slot, so slot 3 always holds
                // one of the two codes after a set.
                if (setting.t()) OperationNames.SetItem(3, "RFD"); else OperationNames.SetItem(3, "RFS");
                return "";
            } else if (setting.V("CyberSourceAuthToken")) {
                if (setting.i()) return GetCyberSourceAuthToken();
                SetCyberSourceAuthToken(setting.E());
                return "";
            } else if (setting.V("CyberSourceProfileID")) {
                if (setting.i()) return GetCyberSourceProfileID();
                SetCyberSourceProfileID(setting.E());
                return "";
            } else if (setting.V("CyberSourceVoidMode")) {
                // isReversal is exposed as one of two words, "Reverse" or "Void". Any other value
                // throws code 593 and leaves isReversal unchanged.
                if (setting.i()) return isReversal ? "Reverse": "Void";
                if (CompareOrdinal(setting.E(), "Reverse") == 0) isReversal = true; else
            if (CompareOrdinal(setting.E(), "Void") == 0) isReversal = false; else
                    
                        throw new CodedException(593, "Unknown config setting.");

                return "";
            } else if (setting.V("CyberSourceXMLEscape")) {
                if (setting.i()) return GetCyberSourceXMLEscape() ? "True" : "False";
                SetCyberSourceXMLEscape(setting.t());
                return "";
            } else if (setting.V("DataCash3DSCardholderRegistered")) {
                if (setting.i()) return GetDataCash3DSCardholderRegistered();
                SetDataCash3DSCardholderRegistered(setting.E());
                return "";
            } else if (setting.V("DataCashAuthOnlyFinality")) {
                if (setting.i()) return GetDataCashAuthOnlyFinality();
                // An empty value stores "" so the option is left unsent; any non-empty value is
                // normalised to lowercase "true" or "false" through setting.t().
                if (LengthOf(setting.E()) == 0) SetDataCashAuthOnlyFinality(""); else SetDataCashAuthOnlyFinality(setting.t() ? "true" : "false");
                return "";
            } else if (setting.V("DataCashExtendedPolicyAggregate")) {
                if (setting.i()) return this.GetDataCashExtendedPolicyAggregate();
                SetDataCashExtendedPolicyAggregate(setting.E());
                return "";
            } else if (setting.V("ExPayGetMethods")) {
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
            } else if (setting.V("ExPayGetStatus")) {
                try {
                    exPayRequest = 2; // ExPayGetStatus
                    transactionType = -1;

                    RunTransaction();
                } finally {
                    exPayRequest = 0;
                }

                return "";
            } else if (setting.V("ExPayPaymentId")) {
                if (setting.i()) return GetExPayPaymentId();
                SetExPayPaymentId(setting.E());
                return "";
            } else if (setting.V("ExPayServiceId")) {
                if (setting.i()) return GetExPayServiceId();
                SetExPayServiceId(setting.E());
                return "";
            } else if (setting.V("FDMSCurrentBalance")) {
                if (setting.i()) return this.GetFDMSCurrentBalance();
                // Read-only balance; a set is accepted and ignored.
                return "";
            } else if (setting.V("FDMSGiftCardTransactionType")) {
                if (setting.i()) return "" + this.GetFDMSGiftCardTransactionType();
                SetFDMSGiftCardTransactionType(setting.W());
                return "";
            } else if (setting.V("FDMSKeyID")) {
                if (setting.i()) return this.GetFDMSKeyID();
                SetFDMSKeyID(setting.E());
                return "";
            } else if (setting.V("FDMSProcessGiftCard")) {
                if (setting.i()) return this.GetFDMSProcessGiftCard() ? "True" : "False";
                SetFDMSProcessGiftCard(setting.t());
                return "";
            } else if (setting.V("FDMSTransArmorToken")) {
                if (setting.i()) return this.GetFDMSTransArmorToken();
                SetFDMSTransArmorToken(setting.E());
                return "";
            } else if (setting.V("GlobalIrisRefundPassword")) {
                if (setting.i()) return this.GetGlobalIrisRefundPassword();
                SetGlobalIrisRefundPassword(setting.E());
                return "";
            } else if (setting.V("GlobalPayrollCreateToken")) {
                // Action setting: the flag is raised and a request is sent at once, for a read as
                // well as a write. No finally block clears the flag here.
                payrollCreateTokenPending = true;

                RunTransaction();
                return "";
            } else if (setting.V("GlobalPayrollToken")) {
                if (setting.i()) return GetGlobalPayrollToken();
                SetGlobalPayrollToken(setting.E());
                return "";
            } else if (setting.V("GoEMerchantUseGatewayId")) {
                if (setting.i()) return GetGoEMerchantUseGatewayId() ? "True" : "False";
                SetGoEMerchantUseGatewayId(setting.t());
                return "";
            } else if (setting.V("HeartlandDeveloperId")) {
                if (setting.i()) return GetHeartlandDeveloperId();
                SetHeartlandDeveloperId(setting.E());
                return "";
            } else if (setting.V("HeartlandDeviceId")) {
                if (setting.i()) return GetHeartlandDeviceId();
                SetHeartlandDeviceId(setting.E());
                return "";
            } else if (setting.V("HeartlandLicenseId")) {
                if (setting.i()) return this.GetHeartlandLicenseId();
                SetHeartlandLicenseId(setting.E());
                return "";
            } else if (setting.V("HeartlandReversalAmount")) {
                if (setting.i()) return this.GetHeartlandReversalAmount();
                SetHeartlandReversalAmount(setting.E());
                return "";
            } else if (setting.V("HeartlandShipDay")) {
                if (setting.i()) return "" + GetHeartlandShipDay();
                SetHeartlandShipDay(setting.W());
                return "";
            } else if (setting.V("HeartlandShipMonth")) {
                if (setting.i()) return "" + this.GetHeartlandShipMonth();
                SetHeartlandShipMonth(setting.W());
                return "";
            } else if (setting.V("HeartlandSiteId")) {
                if (setting.i()) return GetHeartlandSiteId();
                SetHeartlandSiteId(setting.E());
                return "";
            } else if (setting.V("HeartlandSiteTrace")) {
                if (setting.i()) return GetHeartlandSiteTrace();
                SetHeartlandSiteTrace(setting.E());
                return "";
            } else if (setting.V("HeartlandTokenMapping")) {
                if (setting.i()) return "" + this.GetHeartlandTokenMapping();
                SetHeartlandTokenMapping(setting.W());
                return "";
            } else if (setting.V("AdyenShopperInteraction")) {
                if (setting.i()) return "" + GetAdyenShopperInteraction();
                SetAdyenShopperInteraction(setting.W());
                return "";
            } else if (setting.V("HeartlandTokenValue")) {
                if (setting.i()) return this.GetHeartlandTokenValue();
                SetHeartlandTokenValue(setting.E());
                return "";
            } else if (setting.V("HeartlandVersionNumber")) {
                if (setting.i()) return GetHeartlandVersionNumber();
                SetHeartlandVersionNumber(setting.E());
                return "";
            } else if (setting.V("LitleCustomBillingAggregate")) {
                if (setting.i()) return GetLitleCustomBillingAggregate();
                SetLitleCustomBillingAggregate(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersLast4Digits")) {
                if (setting.i()) return GetMerchantPartnersLast4Digits();
                SetMerchantPartnersLast4Digits(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersProfileId")) {
                if (setting.i()) return GetMerchantPartnersProfileId();
                SetMerchantPartnersProfileId(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersReaderType")) {
                if (setting.i()) return "" + GetMerchantPartnersReaderType();
                SetMerchantPartnersReaderType(setting.W());
                return "";
            } else if (setting.V("MITAESSeedId")) {
                if (setting.i()) return GetMITAESSeedId();
                SetMITAESSeedId(setting.E());
                return "";
            } else if (setting.V("MITBranchID")) {
                if (setting.i()) return GetMITBranchID();
                SetMITBranchID(setting.E());
                return "";
            } else if (setting.V("MITCompanyID")) {
                if (setting.i()) return GetMITCompanyID();
                SetMITCompanyID(setting.E());
                return "";
            } else if (setting.V("MITCountry")) {
                if (setting.i()) return GetMITCountry();
                SetMITCountry(setting.E());
                return "";
            } else if (setting.V("MITEncryptionAlgorithm")) {
                if (setting.i()) return "" + GetMitEncryptionAlgorithm();
                this.SetMitEncryptionAlgorithm(setting.W());
                return "";
            } else if (setting.V("MITEncryptionKey")) {
                if (setting.i()) return GetMITEncryptionKey();
                SetMITEncryptionKey(setting.E());
                return "";
            } else if (setting.V("MITRecurring")) {
                if (setting.i()) return GetMITRecurring() ? "True" : "False";
                SetMITRecurring(setting.t());
                return "";
            } else if (setting.V("MITTPOperation")) {
                if (setting.i()) return GetMITTPOperation();
                this.SetMITTPOperation(setting.E());
                return "";
            } else if (setting.V("MonerisNVPAPI")) {
                if (setting.i()) return GetMonerisNVPAPI() ? "True" : "False";

                // Enabling the NVP API moves the gateway number from 25 to 1025 or from 52 to
                // 1052. A second set throws, because the number is then neither 25 nor 52. Setting
                // False also switches the number.
                if (GetGatewayNumber() == 25) {
                    SetGatewayNumber(1025);
                } else if (GetGatewayNumber() == 52) {
                    SetGatewayNumber(1052);
                } else {
                    throw new CodedException(593, "MonerisNVPAPI is only available for Moneris and MonerisUSA gateways.");
                }

                SetMonerisNVPAPI(setting.t());
                return "";
            } else if (setting.V("MonerisParseNVPResponse")) {
                // There is no read branch: a read of this name still calls AddNameValue with setting.E() and
                // returns "".
                if ((GetGatewayNumber() != 25) && (GetGatewayNumber() != 52))
                    throw new CodedException(593, "MonerisParseNVPResponse is only available for Moneris and MonerisUSA gateways.");
                
                AddNameValue(setting.E());
                return "";
            } else if (setting.V("MyVirtualMerchantTransactionType")) {
                if (setting.i()) return GetMyVirtualMerchantTransactionType();
                SetMyVirtualMerchantTransactionType(setting.E());
                return "";
            } else if (setting.V("MyVirtualMerchantUserId")) {
                if (setting.i()) return GetMyVirtualMerchantUserId();
                SetMyVirtualMerchantUserId(setting.E());
                return "";
            } else if (setting.V("NetbanxAccountNumber")) {
                if (setting.i()) return GetNetbanxAccountNumber();
                SetNetbanxAccountNumber(setting.E());
                return "";
            } else if (setting.V("NetBillingVersion")) {
                if (setting.i()) return GetNetBillingVersion();
                SetNetBillingVersion(setting.E());
                return "";
            } else if (setting.V("OrbitalAuthReversal")) {
                if (setting.i()) return GetOrbitalAuthReversal() ? "True" : "False";
                SetOrbitalAuthReversal(setting.t());
                return "";
            } else if (setting.V("OrbitalConnectionPassword")) {
                if (setting.i()) return GetConnectionPassword();
                SetConnectionPassword(setting.E());
                return "";
            } else if (setting.V("OrbitalConnectionUsername")) {
                if (setting.i()) return GetConnectionUsername();
                SetConnectionUsername(setting.E());
                return "";
            } else if (setting.V("OrbitalCustomerProfileFromOrderInd")) {
                if (setting.i()) return GetOrbitalCustomerProfileFromOrderInd();
                SetOrbitalCustomerProfileFromOrderInd(setting.E());
                return "";
            } else if (setting.V("OrbitalCustomerProfileOrderOverrideInd")) {
                if (setting.i()) return GetOrbitalCustomerProfileOrderOverrideInd();
                SetOrbitalCustomerProfileOrderOverrideInd(setting.E());
                return "";
            } else if (setting.V("OrbitalTxRefIdx")) {
                if (setting.i()) return GetOrbitalTxRefIdx();
                SetOrbitalTxRefIdx(setting.E());
                return "";
            } else if (setting.V("OrbitalVoidAdjustedAmount")) {
                if (setting.i()) return GetOrbitalVoidAdjustedAmount();
                SetOrbitalVoidAdjustedAmount(setting.E());
                return "";
            } else if (setting.V("PayDirectConvenienceFee")) {
                // Shares storage with ConvenienceFee, so a value set through either name is read
                // back through both.
                if (setting.i()) return GetConvenienceFee();
                SetConvenienceFee(setting.E());
                return "";
            } else if (setting.V("PayDirectMerchantAmount")) {
                if (setting.i()) return GetPayDirectMerchantAmount();
                SetPayDirectMerchantAmount(setting.E());
                return "";
            } else if (setting.V("PayDirectSettleMerchantCode")) {
                if (setting.i()) return GetPayDirectSettleMerchantCode();
                SetPayDirectSettleMerchantCode(setting.E());
                return "";
            } else if (setting.V("PayFlowProToken")) {
                if (setting.i()) return GetPayFlowProToken();
                SetPayFlowProToken(setting.E());
                return "";
            } else if (setting.V("PayFlowProInquiry")) {
                // Gateway 6 only. Inquiry mode is raised just for the duration of this request and
                // always lowered in finally, even when RunTransaction throws.
                if (GetGatewayNumber() != 6)
                    throw new CodedException(593, "The PayFlowProInquiry configuration setting is only available for the PayFlowPro gateway.");

                try {
                    inquiryMode = true;

                    // A non-empty value on a set is stored through SetRawBuffer() before the inquiry is sent.
                    // On a read, or with an empty value, the inquiry uses whatever was stored
                    // before.
                    if ((!setting.i()) && (LengthOf(setting.E()) > 0)) {
                        SetOriginalTransactionId(setting.E());
                    };

                    RunTransaction();
                } finally {
                    inquiryMode = false;
                }

                return "";
            } else if (setting.V("PayFlowProUpload")) {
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
            } else if (setting.V("PayJunctionUpdateAmount")) {
                if (setting.i()) return GetPayJunctionUpdateAmount() ? "True" : "False";
                SetPayJunctionUpdateAmount(setting.t());
                return "";
            } else if (setting.V("PaymentWorkSuiteClientCode")) {
                if (setting.i()) return GetPaymentWorkSuiteClientCode();
                SetPaymentWorkSuiteClientCode(setting.E());
                return "";
            } else if (setting.V("PaymentWorkSuiteLocationCode")) {
                if (setting.i()) return GetPaymentWorkSuiteLocationCode();
                SetPaymentWorkSuiteLocationCode(setting.E());
                return "";
            } else if (setting.V("PaymentWorkSuiteMerchantCode")) {
                if (setting.i()) return GetPaymentWorkSuiteMerchantCode();
                SetPaymentWorkSuiteMerchantCode(setting.E());
                return "";
            } else if (setting.V("PayPointFreedomAPI")) {
                if (setting.i()) return GetPayPointFreedomAPI() ? "True" : "False";

                // Same one-way renumbering as MonerisNVPAPI: 58 becomes 1058 and 47 becomes 1047,
                // and any other number, including an already renumbered one, throws.
                if (GetGatewayNumber() == 58) {
                    SetGatewayNumber(1058);
                } else if (GetGatewayNumber() == 47) {
                    SetGatewayNumber(1047);
                } else {
                    throw new CodedException(593, "PayPointAPI is only available for PayPoint and SECPay gateways.");
                }

                SetPayPointFreedomAPI(setting.t());
                return "";
            } else if (setting.V("PayTraceAddPurchaseCardData")) {
                // Gateway 70 only. Unlike PayFlowProInquiry, a read or an empty value throws code
                // 593 inside the try, so addingPurchaseCardData is still reset by finally and no request is sent.
                if (GetGatewayNumber() != 70)
                    throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting is only available for the PayTrace gateway.");

                try {
                    addingPurchaseCardData = true;

                    if ((!setting.i()) && (LengthOf(setting.E()) > 0)) {
                        SetOriginalTransactionId(setting.E());
                    } else {
                        throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting requires that you specify a TransactionID value.");
                    };

                    RunTransaction();
                } finally {
                    addingPurchaseCardData = false;
                }

                return "";
            } else if (setting.V("PayTraceIntegratorID")) {
                if (setting.i()) return GetDeveloperId();
                SetDeveloperId(setting.E());
                return "";
            } else if (setting.V("PayvisionTransactionGuid")) {
                if (setting.i()) return GetPayvisionTransactionGuid();
                SetPayvisionTransactionGuid(setting.E());
                return "";
            } else if (setting.V("SagePayCreateToken")) {
                try {
                    // sagePayTokenMode 1 is token creation and 2 is token removal. It is always
                    // reset to 0 in finally so ordinary payments do not carry token mode.
                    sagePayTokenMode = 1;
                    transactionType = -1;

                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.V("SagePayRemoveToken")) {
                try {
                    sagePayTokenMode = 2;
                    transactionType = -1;

                    // Card data is cleared before the removal request is built, so the request
                    // carries only the token and not a card number.
                    CardData.Clear();
                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.V("PhoeniXGateProcessRecurringCredit") ||
                setting.V("RepayProcessRecurringCredit")) {
                if (setting.i()) return GetRepayProcessRecurringCredit() ? "True" : "False";
                SetRepayProcessRecurringCredit(setting.t());
                return "";
            } else if (setting.V("PhoeniXGateProcessTokenCredit") ||
                setting.V("RepayProcessTokenCredit")) {
                if (setting.i()) return GetRepayProcessTokenCredit() ? "True" : "False";
                SetRepayProcessTokenCredit(setting.t());
                return "";
            } else if (setting.V("PhoeniXGateTokenMode") ||
                setting.V("RepayTokenMode")) {
                if (setting.i()) return "" + GetPhoenixGateTokenMode();
                SetPhoenixGateTokenMode(setting.W());
                return "";
            } else if (setting.V("PhoeniXGateToken") ||
                setting.V("RepayToken")) {
                if (setting.i()) return GetRepayToken();
                this.SetRepayToken(setting.E());
                return "";
            } else if (setting.V("PhoeniXGateCardInfoKey") ||
                setting.V("RepayCardInfoKey")) {
                if (setting.i()) return GetRepayCardInfoKey();
                SetRepayCardInfoKey(setting.E());
                return "";
            } else if (setting.V("SagePayRequestToken")) {
                if (setting.i()) return GetSagePayRequestToken() ? "True" : "False";
                SetSagePayRequestToken(setting.t());
                return "";
            } else if (setting.V("SagePayStoreToken")) {
                if (setting.i()) return GetSagePayStoreToken() ? "True" : "False";
                SetSagePayStoreToken(setting.t());
                return "";
            } else if (setting.V("SagePayToken")) {
                if (setting.i()) return GetSagePayToken();
                SetSagePayToken(setting.E());
                return "";
            } else if (setting.V("SagePayRepeat")) {
                // Gateway 55 only. A non-empty previous TransactionID is required, and both checks
                // run before slot 3 is changed.
                if (GetGatewayNumber() != 55)
                    throw new CodedException(593, "The SagePayRepeat configuration setting is only available for the SagePay gateway.");

                if (LengthOf(setting.E()) == 0)
                    throw new CodedException(593, "SagePayRepeat requires a previous TransactionID value to be specified.");

                // Slot 3 is set to "REPEAT" only for this refund call and is then always set to
                // "REFUND", whatever it held before. A slot 3 value set earlier, such as "RFD"
                // from BarclayPartialRefund, is not restored.
                OperationNames.SetItem(3, "REPEAT");

                try {
                    SubmitRefund(setting.E(), GetTransactionAmount());
                } finally {
                    OperationNames.SetItem(3, "REFUND");
                }

                return "";
            } else if (setting.V("SagePayUseAbort")) {
                if (setting.i()) return GetSagePayUseAbort() ? "True" : "False";
                SetSagePayUseAbort(setting.t());
                return "";
            } else if (setting.V("USAEPayPerformVoidRelease")) {
                if (setting.i()) {
                    // Slot 5 holds the void action: "void:release" means True and "void" means
                    // False.
                    if (CompareOrdinal(OperationNames.GetItemText(5), "void:release") == 0) return "True"; else return "False";
                }

                if (setting.t()) {
                    OperationNames.SetItem(5, "void:release");
                } else {
                    OperationNames.SetItem(5, "void");
                }

                return "";
            } else if (setting.V("WorldPayXMLSession")) {
                if (setting.i()) return GetWorldPayXMLSession();
                SetWorldPayXMLSession(setting.E());
                return "";
            }

            // Names not matched above are resolved by the general handler, which also sees reads
            // of QBXMLAggregate that fall through without a return.
            return base.ResolveField(setting);
        }

        /// <summary>
        /// Clears any parameters left from a previous call, creating the list on first use, then
        /// runs Execute for the current gateway number.
        /// </summary>
        public int ResetAndProcess () {
            if (SpecialFields == null) SpecialFields = new ObjectList(); else SpecialFields.Clear();
            return Execute(base.GatewayNumber);
        }

        /// <summary>
        /// Selects operation 1 through SetTransactionType and sends a request. The returned value is always 0; a
        /// failure surfaces only as an exception from RunTransaction.
        /// </summary>
        public int SubmitAuthOnly() {
            int result = 0;

            SetTransactionType(1);
            RunTransaction();
            return result;
        }
    }
}
