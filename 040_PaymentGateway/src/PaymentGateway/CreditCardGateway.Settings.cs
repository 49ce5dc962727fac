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
                if (setting.i()) return Z(); else { this.SetTerminalCode(setting.E()); return ""; };
            } else if (setting.V("ApplePayDescriptor")) {
                if (setting.i()) return Nv(); else { SetSetting2(setting.E()); return ""; };
            } else if (setting.V("AuthenticationStatus")) {
                if (setting.i()) return NN(); else { SetAuthBuffer(setting.E()); return ""; };
            } else if (setting.V("CardholderPresentCode")) {
                if (setting.i()) return NM(); else { SetSetting1(setting.E()); return ""; };
            } else if (setting.V("CardIssueNumber")) {
                if (setting.i()) return Ns(); else { SetMerchantId(setting.E()); return ""; };
            } else if (setting.V("CardStartMonth")) {
                if (setting.i()) return Na(); else { SetAmountBuffer(setting.E()); return ""; };
            } else if (setting.V("CardStartYear")) {
                if (setting.i()) return NF(); else { SetSetting3(setting.E()); return ""; };
            } else if (setting.V("CAVV")) {
                if (setting.i()) return NK(); else { Cb(setting.E()); return ""; };
            } else if (setting.V("CAVVResponse")) {
                // Read-only: a set is accepted and ignored, returning "" without storing anything.
                if (setting.i()) return NJ(); else return "";
            } else if (setting.V("ConvenienceFee")) {
                if (setting.i()) return NY(); else { Cl(setting.E()); return ""; };
            } else if (setting.V("DynamicDescriptor")) {
                if (setting.i()) return NW(); else { CU(setting.E()); return ""; };
            } else if (setting.V("ECI")) {
                if (setting.i()) return NG(); else { CJ(setting.E()); return ""; };
            } else if (setting.V("MerchantCode")) {
                if (setting.i()) return NP(); else { CW(setting.E()); return ""; };
            } else if (setting.V("OtherHeaders")) {
                if (setting.i()) return Nl(); else { Cs(setting.E()); return ""; };
            } else if (setting.V("QBXMLAggregate")) {
                // Only a read is handled here. A set falls out of the if chain and reaches
                // base.ResolveField, so the base handler decides what a write of this name does.
                if (setting.i()) return this.BuildCreditCardXml();
            } else if (setting.V("UserId")) {
                if (setting.i()) return NH();
                CK(setting.E());
                return "";
            } else if (setting.V("ValidateCardNumber")) {
                // The stored flag has the opposite sense of the setting name: r() true reads back
                // as "False", and setting "True" stores N(false).
                if (setting.i()) return ((CardCore)CardData).r() ? "False" : "True";
                if (!setting.t()) CardData.N(true); else CardData.N(false);
                return "";
            } else if (setting.V("XID")) {
                if (setting.i()) return Nx();
                CP(setting.E());
                return "";
            } else if (setting.V("AuthNetSplitTenderId")) {
                if (setting.i()) return NO();
                CF(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMProfileId")) {
                if (setting.i()) return NC();
                CY(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMPaymentProfileId")) {
                if (setting.i()) return Nr();
                CN(setting.E());
                return "";
            } else if (setting.V("AuthNetCIMShippingAddressId")) {
                if (setting.i()) return ND();
                CQ(setting.E());
                return "";
            } else if (setting.V("BarclayKeepTransactionOpen")) {
                if (setting.i()) return NU() ? "True" : "False";
                CV(setting.t());
                return "";
            } else if (setting.V("BarclayPartialRefund")) {
                // Gateway numbers 69 and 29 are the only ones accepted; any other selection throws
                // code 593 before reading or writing.
                if ((GetGatewayNumber() != 69) && (GetGatewayNumber() != 29))
                        throw new CodedException(593, "The BarclayPartialRefund configuration setting is only available for the Barclay and Ogone gateways.");

                if (setting.i()) {
                    // The flag lives in slot 3 of Delayed as an action code: "RFD" means True, and
                    // any other value, including "RFS", reads back as False.
                    if (b(Delayed.N(3), "RFD") == 0) return "True";
                    return "False";
                }

                // Writing False stores "RFS" rather than clearing the slot, so slot 3 always holds
                // one of the two codes after a set.
                if (setting.t()) Delayed.h(3, "RFD"); else Delayed.h(3, "RFS");
                return "";
            } else if (setting.V("CyberSourceAuthToken")) {
                if (setting.i()) return Nb();
                CE(setting.E());
                return "";
            } else if (setting.V("CyberSourceProfileID")) {
                if (setting.i()) return Nt();
                Ci(setting.E());
                return "";
            } else if (setting.V("CyberSourceVoidMode")) {
                // isReversal is exposed as one of two words, "Reverse" or "Void". Any other value
                // throws code 593 and leaves isReversal unchanged.
                if (setting.i()) return isReversal ? "Reverse": "Void";
                if (b(setting.E(), "Reverse") == 0) isReversal = true; else
            if (b(setting.E(), "Void") == 0) isReversal = false; else
                    
                        throw new CodedException(593, "Unknown config setting.");

                return "";
            } else if (setting.V("CyberSourceXMLEscape")) {
                if (setting.i()) return Ne() ? "True" : "False";
                Cd(setting.t());
                return "";
            } else if (setting.V("DataCash3DSCardholderRegistered")) {
                if (setting.i()) return NZ();
                CG(setting.E());
                return "";
            } else if (setting.V("DataCashAuthOnlyFinality")) {
                if (setting.i()) return Mv();
                // An empty value stores "" so the option is left unsent; any non-empty value is
                // normalised to lowercase "true" or "false" through setting.t().
                if (x(setting.E()) == 0) CH(""); else CH(setting.t() ? "true" : "false");
                return "";
            } else if (setting.V("DataCashExtendedPolicyAggregate")) {
                if (setting.i()) return this.MN();
                CM(setting.E());
                return "";
            } else if (setting.V("ExPayGetMethods")) {
                // Action setting: both read and write start a request. attemptCount selects the
                // operation for RunTransaction, and the finally block resets it to 0 so a failed
                // request does not leave later transactions in this mode.
                try {
                    attemptCount = 1; // ExPayGetMethods
                    // operationState is set to -1 before each special request so RunTransaction
                    // starts from a fresh state.
                    operationState = -1;

                    RunTransaction();
                } finally {
                    attemptCount = 0;
                }

                return "";
            } else if (setting.V("ExPayGetStatus")) {
                try {
                    attemptCount = 2; // ExPayGetStatus
                    operationState = -1;

                    RunTransaction();
                } finally {
                    attemptCount = 0;
                }

                return "";
            } else if (setting.V("ExPayPaymentId")) {
                if (setting.i()) return Ma();
                Co(setting.E());
                return "";
            } else if (setting.V("ExPayServiceId")) {
                if (setting.i()) return art();
                Cr(setting.E());
                return "";
            } else if (setting.V("FDMSCurrentBalance")) {
                if (setting.i()) return this.MK();
                // Read-only balance; a set is accepted and ignored.
                return "";
            } else if (setting.V("FDMSGiftCardTransactionType")) {
                if (setting.i()) return "" + this.MJ();
                lb(setting.W());
                return "";
            } else if (setting.V("FDMSKeyID")) {
                if (setting.i()) return this.MY();
                lC(setting.E());
                return "";
            } else if (setting.V("FDMSProcessGiftCard")) {
                if (setting.i()) return this.MI() ? "True" : "False";
                ll(setting.t());
                return "";
            } else if (setting.V("FDMSTransArmorToken")) {
                if (setting.i()) return this.MQ();
                lx(setting.E());
                return "";
            } else if (setting.V("GlobalIrisRefundPassword")) {
                if (setting.i()) return this.MW();
                lt(setting.E());
                return "";
            } else if (setting.V("GlobalPayrollCreateToken")) {
                // Action setting: the flag is raised and a request is sent at once, for a read as
                // well as a write. No finally block clears the flag here.
                payrollCreateTokenPending = true;

                RunTransaction();
                return "";
            } else if (setting.V("GlobalPayrollToken")) {
                if (setting.i()) return MG();
                lU(setting.E());
                return "";
            } else if (setting.V("GoEMerchantUseGatewayId")) {
                if (setting.i()) return MP() ? "True" : "False";
                lJ(setting.t());
                return "";
            } else if (setting.V("HeartlandDeveloperId")) {
                if (setting.i()) return Ml();
                lW(setting.E());
                return "";
            } else if (setting.V("HeartlandDeviceId")) {
                if (setting.i()) return MH();
                ls(setting.E());
                return "";
            } else if (setting.V("HeartlandLicenseId")) {
                if (setting.i()) return this.Mx();
                lK(setting.E());
                return "";
            } else if (setting.V("HeartlandReversalAmount")) {
                if (setting.i()) return this.MO();
                lP(setting.E());
                return "";
            } else if (setting.V("HeartlandShipDay")) {
                if (setting.i()) return "" + MC();
                lF(setting.W());
                return "";
            } else if (setting.V("HeartlandShipMonth")) {
                if (setting.i()) return "" + this.Mr();
                lY(setting.W());
                return "";
            } else if (setting.V("HeartlandSiteId")) {
                if (setting.i()) return MD();
                lN(setting.E());
                return "";
            } else if (setting.V("HeartlandSiteTrace")) {
                if (setting.i()) return MU();
                lQ(setting.E());
                return "";
            } else if (setting.V("HeartlandTokenMapping")) {
                if (setting.i()) return "" + this.Mb();
                lV(setting.W());
                return "";
            } else if (setting.V("AdyenShopperInteraction")) {
                if (setting.i()) return "" + Ms();
                Ca(setting.W());
                return "";
            } else if (setting.V("HeartlandTokenValue")) {
                if (setting.i()) return this.Mt();
                lE(setting.E());
                return "";
            } else if (setting.V("HeartlandVersionNumber")) {
                if (setting.i()) return Me();
                li(setting.E());
                return "";
            } else if (setting.V("LitleCustomBillingAggregate")) {
                if (setting.i()) return MZ();
                ld(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersLast4Digits")) {
                if (setting.i()) return sv();
                lG(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersProfileId")) {
                if (setting.i()) return sN();
                lH(setting.E());
                return "";
            } else if (setting.V("MerchantPartnersReaderType")) {
                if (setting.i()) return "" + sM();
                lM(setting.W());
                return "";
            } else if (setting.V("MITAESSeedId")) {
                if (setting.i()) return ss();
                lo(setting.E());
                return "";
            } else if (setting.V("MITBranchID")) {
                if (setting.i()) return sa();
                lr(setting.E());
                return "";
            } else if (setting.V("MITCompanyID")) {
                if (setting.i()) return sF();
                la(setting.E());
                return "";
            } else if (setting.V("MITCountry")) {
                if (setting.i()) return sK();
                lZ(setting.E());
                return "";
            } else if (setting.V("MITEncryptionAlgorithm")) {
                if (setting.i()) return "" + sJ();
                this.xb(setting.W());
                return "";
            } else if (setting.V("MITEncryptionKey")) {
                if (setting.i()) return sY();
                xC(setting.E());
                return "";
            } else if (setting.V("MITRecurring")) {
                if (setting.i()) return sI() ? "True" : "False";
                xl(setting.t());
                return "";
            } else if (setting.V("MITTPOperation")) {
                if (setting.i()) return sQ();
                this.xx(setting.E());
                return "";
            } else if (setting.V("MonerisNVPAPI")) {
                if (setting.i()) return sW() ? "True" : "False";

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

                xt(setting.t());
                return "";
            } else if (setting.V("MonerisParseNVPResponse")) {
                // There is no read branch: a read of this name still calls UY with setting.E() and
                // returns "".
                if ((GetGatewayNumber() != 25) && (GetGatewayNumber() != 52))
                    throw new CodedException(593, "MonerisParseNVPResponse is only available for Moneris and MonerisUSA gateways.");
                
                UY(setting.E());
                return "";
            } else if (setting.V("MyVirtualMerchantTransactionType")) {
                if (setting.i()) return sG();
                SetSetting36(setting.E());
                return "";
            } else if (setting.V("MyVirtualMerchantUserId")) {
                if (setting.i()) return sP();
                xJ(setting.E());
                return "";
            } else if (setting.V("NetbanxAccountNumber")) {
                if (setting.i()) return sl();
                xW(setting.E());
                return "";
            } else if (setting.V("NetBillingVersion")) {
                if (setting.i()) return sH();
                xs(setting.E());
                return "";
            } else if (setting.V("OrbitalAuthReversal")) {
                if (setting.i()) return sx() ? "True" : "False";
                xK(setting.t());
                return "";
            } else if (setting.V("OrbitalConnectionPassword")) {
                if (setting.i()) return sO();
                xP(setting.E());
                return "";
            } else if (setting.V("OrbitalConnectionUsername")) {
                if (setting.i()) return sC();
                xF(setting.E());
                return "";
            } else if (setting.V("OrbitalCustomerProfileFromOrderInd")) {
                if (setting.i()) return sr();
                xY(setting.E());
                return "";
            } else if (setting.V("OrbitalCustomerProfileOrderOverrideInd")) {
                if (setting.i()) return sD();
                xN(setting.E());
                return "";
            } else if (setting.V("OrbitalTxRefIdx")) {
                if (setting.i()) return sU();
                xQ(setting.E());
                return "";
            } else if (setting.V("OrbitalVoidAdjustedAmount")) {
                if (setting.i()) return sb();
                xV(setting.E());
                return "";
            } else if (setting.V("PayDirectConvenienceFee")) {
                // Shares storage with ConvenienceFee, so a value set through either name is read
                // back through both.
                if (setting.i()) return NY();
                Cl(setting.E());
                return "";
            } else if (setting.V("PayDirectMerchantAmount")) {
                if (setting.i()) return st();
                xE(setting.E());
                return "";
            } else if (setting.V("PayDirectSettleMerchantCode")) {
                if (setting.i()) return se();
                xi(setting.E());
                return "";
            } else if (setting.V("PayFlowProToken")) {
                if (setting.i()) return sZ();
                xd(setting.E());
                return "";
            } else if (setting.V("PayFlowProInquiry")) {
                // Gateway 6 only. Inquiry mode is raised just for the duration of this request and
                // always lowered in finally, even when RunTransaction throws.
                if (GetGatewayNumber() != 6)
                    throw new CodedException(593, "The PayFlowProInquiry configuration setting is only available for the PayFlowPro gateway.");

                try {
                    inquiryMode = true;

                    // A non-empty value on a set is stored through l() before the inquiry is sent.
                    // On a read, or with an empty value, the inquiry uses whatever was stored
                    // before.
                    if ((!setting.i()) && (x(setting.E()) > 0)) {
                        l(setting.E());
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
                    // The upload is sent as an authorization-only request; the flag is reset in
                    // finally so later transactions are unaffected.
                    isAuthorizedOnly = true;
                    RunTransaction();
                } finally {
                    isAuthorizedOnly = false;
                }

                return "";
            } else if (setting.V("PayJunctionUpdateAmount")) {
                if (setting.i()) return av() ? "True" : "False";
                xG(setting.t());
                return "";
            } else if (setting.V("PaymentWorkSuiteClientCode")) {
                if (setting.i()) return aN();
                xH(setting.E());
                return "";
            } else if (setting.V("PaymentWorkSuiteLocationCode")) {
                if (setting.i()) return aM();
                xM(setting.E());
                return "";
            } else if (setting.V("PaymentWorkSuiteMerchantCode")) {
                if (setting.i()) return @as();
                xo(setting.E());
                return "";
            } else if (setting.V("PayPointFreedomAPI")) {
                if (setting.i()) return aa() ? "True" : "False";

                // Same one-way renumbering as MonerisNVPAPI: 58 becomes 1058 and 47 becomes 1047,
                // and any other number, including an already renumbered one, throws.
                if (GetGatewayNumber() == 58) {
                    SetGatewayNumber(1058);
                } else if (GetGatewayNumber() == 47) {
                    SetGatewayNumber(1047);
                } else {
                    throw new CodedException(593, "PayPointAPI is only available for PayPoint and SECPay gateways.");
                }

                xr(setting.t());
                return "";
            } else if (setting.V("PayTraceAddPurchaseCardData")) {
                // Gateway 70 only. Unlike PayFlowProInquiry, a read or an empty value throws code
                // 593 inside the try, so arg is still reset by finally and no request is sent.
                if (GetGatewayNumber() != 70)
                    throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting is only available for the PayTrace gateway.");

                try {
                    arg = true;

                    if ((!setting.i()) && (x(setting.E()) > 0)) {
                        l(setting.E());
                    } else {
                        throw new CodedException(593, "The PayTraceAddPurchaseCardData configuration setting requires that you specify a TransactionID value.");
                    };

                    RunTransaction();
                } finally {
                    arg = false;
                }

                return "";
            } else if (setting.V("PayTraceIntegratorID")) {
                if (setting.i()) return aF();
                xa(setting.E());
                return "";
            } else if (setting.V("PayvisionTransactionGuid")) {
                if (setting.i()) return aK();
                xZ(setting.E());
                return "";
            } else if (setting.V("SagePayCreateToken")) {
                try {
                    // sagePayTokenMode 1 is token creation and 2 is token removal. It is always
                    // reset to 0 in finally so ordinary payments do not carry token mode.
                    sagePayTokenMode = 1;
                    operationState = -1;

                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.V("SagePayRemoveToken")) {
                try {
                    sagePayTokenMode = 2;
                    operationState = -1;

                    // Card data is cleared before the removal request is built, so the request
                    // carries only the token and not a card number.
                    CardData.J();
                    RunTransaction();
                } finally {
                    sagePayTokenMode = 0;
                }

                return "";
            } else if (setting.V("PhoeniXGateProcessRecurringCredit") ||
                setting.V("RepayProcessRecurringCredit")) {
                if (setting.i()) return aJ() ? "True" : "False";
                tb(setting.t());
                return "";
            } else if (setting.V("PhoeniXGateProcessTokenCredit") ||
                setting.V("RepayProcessTokenCredit")) {
                if (setting.i()) return aY() ? "True" : "False";
                tC(setting.t());
                return "";
            } else if (setting.V("PhoeniXGateTokenMode") ||
                setting.V("RepayTokenMode")) {
                if (setting.i()) return "" + aI();
                tl(setting.W());
                return "";
            } else if (setting.V("PhoeniXGateToken") ||
                setting.V("RepayToken")) {
                if (setting.i()) return aQ();
                this.tx(setting.E());
                return "";
            } else if (setting.V("PhoeniXGateCardInfoKey") ||
                setting.V("RepayCardInfoKey")) {
                if (setting.i()) return aW();
                tt(setting.E());
                return "";
            } else if (setting.V("SagePayRequestToken")) {
                if (setting.i()) return aG() ? "True" : "False";
                tU(setting.t());
                return "";
            } else if (setting.V("SagePayStoreToken")) {
                if (setting.i()) return aP() ? "True" : "False";
                tJ(setting.t());
                return "";
            } else if (setting.V("SagePayToken")) {
                if (setting.i()) return al();
                tW(setting.E());
                return "";
            } else if (setting.V("SagePayRepeat")) {
                // Gateway 55 only. A non-empty previous TransactionID is required, and both checks
                // run before slot 3 is changed.
                if (GetGatewayNumber() != 55)
                    throw new CodedException(593, "The SagePayRepeat configuration setting is only available for the SagePay gateway.");

                if (x(setting.E()) == 0)
                    throw new CodedException(593, "SagePayRepeat requires a previous TransactionID value to be specified.");

                // Slot 3 is set to "REPEAT" only for this refund call and is then always set to
                // "REFUND", whatever it held before. A slot 3 value set earlier, such as "RFD"
                // from BarclayPartialRefund, is not restored.
                Delayed.h(3, "REPEAT");

                try {
                    SubmitRefund(setting.E(), Q());
                } finally {
                    Delayed.h(3, "REFUND");
                }

                return "";
            } else if (setting.V("SagePayUseAbort")) {
                if (setting.i()) return aH() ? "True" : "False";
                ts(setting.t());
                return "";
            } else if (setting.V("USAEPayPerformVoidRelease")) {
                if (setting.i()) {
                    // Slot 5 holds the void action: "void:release" means True and "void" means
                    // False.
                    if (b(Delayed.N(5), "void:release") == 0) return "True"; else return "False";
                }

                if (setting.t()) {
                    Delayed.h(5, "void:release");
                } else {
                    Delayed.h(5, "void");
                }

                return "";
            } else if (setting.V("WorldPayXMLSession")) {
                if (setting.i()) return ax();
                tK(setting.E());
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
            if (ParameterList == null) ParameterList = new ObjectList(); else ParameterList.Clear();
            return Execute(base.GatewayNumber);
        }

        /// <summary>
        /// Selects operation 1 through tV and sends a request. The returned value is always 0; a
        /// failure surfaces only as an exception from RunTransaction.
        /// </summary>
        public int SubmitAuthOnly() {
            int result = 0;

            tV(1);
            RunTransaction();
            return result;
        }
    }
}
