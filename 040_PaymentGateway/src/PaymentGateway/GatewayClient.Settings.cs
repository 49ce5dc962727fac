/*
 * Exposes the client's gateway-specific settings by name, so that a generic parameter source can
 * read or write each one as text. ResolveField tests the requested name against a fixed chain of
 * checks. The first match either returns the current value as a string or stores the supplied
 * value, and a name that matches nothing is handed to the inherited resolver. A few writes do more
 * than store a value: the two CIM index settings reload fields from a response path, and
 * SkipJackStatusIndex depends on the transaction kind left by an earlier call. ResetSpecialFields
 * empties the special field list before configuring gateway fields, and CancelSubscription sets
 * kind 2 and a subscription id before executing a transaction.
 */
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
            // Each block follows the same rule: HasName tests the setting name, IsQuery tells an assignment
            // from a read, GetValue reads the value as text, GetInt reads it as a number and GetBool reads it as a
            // boolean.
            bool ae = !ab.HasName("CardholderPresentCode");
            // The single flag ae is reused, negated, for every test in this method, so false means
            // "this name matched". This block returns on both of its branches, so once the name
            // matches, none of the later name checks run.
            if (!ae)
            {
                // Reading returns the stored value; any other call stores the value from the
                // source and returns an empty string.
                ae = !ab.IsQuery();
                // ae is overwritten with the negated query flag. A query returns the getter's
                // text, and any other call goes to the setter, including one whose value is empty.
                if (!ae)
                    return GetCardholderPresentCode();
                else
                {
                    // The raw text from the source goes to the setter unchanged; no trimming or
                    // checking happens in this block.
                    SetCardholderPresentCode(ab.GetValue());
                    return "";
                }
            }
            // Names are tested one after another, so a name near the end of the chain, and every
            // name the base map handles, goes through all the HasName calls above it before it is
            // resolved.
            ae = !ab.HasName("CardPresent");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // Booleans are rendered as the literal strings "True" and "False", so callers
                // comparing text must match that casing.
                if (!ae)
                    return cardPresent ? "True" : "False";
                else
                {
                    // Unlike most settings here, a write assigns the cardPresent field directly
                    // instead of calling a setter, so the assignment is the only thing that runs
                    // on a write.
                    cardPresent = ab.GetBool();
                    return "";
                }
            }
            ae = !ab.HasName("CardIssueNumber");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCardIssueNumber();
                else
                {
                    // The issue number is kept as text from GetValue rather than parsed with
                    // GetInt, so any leading zeros reach the setter as the caller wrote them.
                    SetCardIssueNumber(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CardStartMonth");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCardStartMonth();
                else
                {
                    // Start month and start year are two separate settings with their own setters;
                    // changing one does not change the other in this method.
                    SetCardStartMonth(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CardStartYear");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCardStartYear();
                else
                {
                    SetCardStartYear(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CardType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // The read path goes through GetFieldValue(8) and the write path through card.SetCardType. A
                // change to one side may therefore not show up on the other in the same way.
                if (!ae)
                    return GetFieldValue(8);
                else
                {
                    // Writes are parsed with GetInt and stored on the card object, not on a field
                    // of this client, while reads are served by a different path through this
                    // client.
                    card.SetCardType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("CheckRoutingNumber");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCheckRoutingNumber() ? "True" : "False";
                else
                {
                    // This boolean is handled like CardPresent, but it goes through a getter and
                    // setter pair instead of a field.
                    SetCheckRoutingNumber(ab.GetBool());
                    return "";
                }
            }
            ae = !ab.HasName("CompanyName");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCompanyName();
                else
                {
                    // Company name is stored as plain text through its setter, and a query returns
                    // the getter's result with nothing added.
                    SetCompanyName(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("ConvenienceFee");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetConvenienceFee();
                else
                {
                    // The fee is passed on as raw text and is not parsed as a number here, so its
                    // formatting, such as the decimal separator, is kept as the caller wrote it.
                    SetConvenienceFee(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CustomerPassword");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCustomerPassword();
                else
                {
                    // A query on CustomerPassword returns the stored text as it is; this method
                    // does no masking.
                    SetCustomerPassword(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CustomerUsername");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCustomerUsername();
                else
                {
                    SetCustomerUsername(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("DateFormat");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetDateFormat();
                else
                {
                    // The date format is a setting of its own. It is not applied to any date-like
                    // value stored by the blocks in this method, which pass their text straight
                    // through.
                    SetDateFormat(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CheckNumber");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCheckNumber();
                else
                {
                    // The check number is kept as text, like the other identifiers read with
                    // GetValue.
                    SetCheckNumber(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("ECI");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetECI();
                else
                {
                    // ECI is a plain text round trip: the write stores GetValue's text and the
                    // read returns the getter's result.
                    SetECI(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("LicenseDOB");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetLicenseDOB();
                else
                {
                    // The date of birth is stored as the text supplied, without conversion against
                    // DateFormat in this block.
                    SetLicenseDOB(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("LicenseNumber");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetLicenseNumber();
                else
                {
                    // License number and license state are separate settings, each with its own
                    // setter.
                    SetLicenseNumber(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("LicenseState");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetLicenseState();
                else
                {
                    SetLicenseState(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("MerchantCode");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetMerchantCode();
                else
                {
                    // The merchant code goes to its setter as raw text.
                    SetMerchantCode(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("OtherHeaders");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetConfiguredOtherHeaders();
                else
                {
                    // The public name OtherHeaders maps to the Configured accessor pair, so the
                    // setting name callers use differs from the method names called here.
                    SetConfiguredOtherHeaders(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("TaxId");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetTaxId();
                else
                {
                    // Tax id is stored as text, with no numeric parsing.
                    SetTaxId(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("TerminalCapability");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetTerminalCapability();
                else
                {
                    // Terminal capability and terminal type are separate text settings, each with
                    // its own getter and setter.
                    SetTerminalCapability(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("TerminalType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetTerminalType();
                else
                {
                    SetTerminalType(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("ValidateCardNumber");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // The query answer is the inverse of the card's encryption flag: a card that
                // reports itself encrypted reads as "False".
                if (!ae)
                    return card.IsEncrypted() ? "False" : "True";
                else
                {
                    // The stored flag is inverted the same way: assigning true calls SetEncrypted(false), so
                    // reading it back after a write still gives the value that was written.
                    ae = ab.GetBool();
                    // Here ae is not negated: it holds the written boolean itself, so this branch
                    // reads the opposite way from the name checks. Trace: writing False gives ae =
                    // false, so SetEncrypted(true) runs.
                    if (!ae)
                        card.SetEncrypted(true);
                    else
                        card.SetEncrypted(false);
                    return "";
                }
            }
            ae = !ab.HasName("AuthNetCIMRequestType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // Numeric values are turned into text by concatenating them with an empty string.
                if (!ae)
                    return "" + GetAuthNetCIMRequestType();
                else
                {
                    // The request type is parsed with GetInt on write and turned back into text
                    // with "" + on read, so the text read back is the number's default string
                    // form, not the text that was written.
                    SetAuthNetCIMRequestType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("AuthNetCIMPaymentProfileId");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetAuthNetCIMPaymentProfileId();
                else
                {
                    // The payment profile id is written as text through GetValue. If the getter
                    // returns null, the "" + concatenation on the read side yields an empty string
                    // rather than null, unlike blocks such as CompanyName that return the getter's
                    // result directly.
                    SetAuthNetCIMPaymentProfileId(ab.GetValue());
                    return "";
                }
            }
            // A write to this name still stops the search here and returns empty, so it never
            // reaches the base map, even if the base map knows the name.
            ae = !ab.HasName("AuthNetCIMPaymentProfileCount");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // This count can only be read; an assignment is accepted but ignored and returns
                // an empty string.
                if (!ae)
                    return "" + GetAuthNetCIMPaymentProfileCount();
                else
                    return "";
            }
            ae = !ab.HasName("AuthNetCIMPaymentProfileIndex");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // A read only reports the stored index; it does not call LoadPaymentProfile, so
                // reading leaves the profile fields as they are.
                if (!ae)
                    return "" + GetAuthNetCIMPaymentProfileIndex();
                else
                {
                    // The index must be stored before the profile is loaded, because
                    // LoadPaymentProfile reads the entry picked by that index from the customer
                    // profile response.
                    SetAuthNetCIMPaymentProfileIndex(ab.GetInt());
                    // Setting the index reloads the payment profile fields from the response path
                    // straight away. Fields that were set before the index change are therefore
                    // replaced by the selected entry.
                    LoadPaymentProfile("/getCustomerProfileResponse/profile/paymentProfiles");
                    // The write returns empty whatever LoadPaymentProfile finds at the selected
                    // index, so the caller gets no signal from this return value.
                    return "";
                }
            }
            ae = !ab.HasName("AuthNetShipToCompany");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetAuthNetShipToCompany();
                else
                {
                    // The ship-to company is stored as text through its setter, and the read goes
                    // through "" + like the other CIM values.
                    SetAuthNetShipToCompany(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("AuthNetCIMShippingAddressId");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressId();
                else
                {
                    // The shipping address id is written as text, and a null getter result reads
                    // back as an empty string because of the concatenation.
                    SetAuthNetCIMShippingAddressId(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("AuthNetCIMShippingAddressCount");
            if (!ae)
            {
                // Like the payment profile count, a write here ends the search and does not reach
                // the base map.
                ae = !ab.IsQuery();
                // This is also read-only; writes are ignored and return an empty string.
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressCount();
                else
                    return "";
            }
            ae = !ab.HasName("AuthNetCIMShippingAddressIndex");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // A read reports only the stored index and does not reload any address fields.
                if (!ae)
                    return "" + GetAuthNetCIMShippingAddressIndex();
                else
                {
                    // As with the payment profile index, the index is stored first, and then the
                    // shipping address fields are reloaded from the ship-to list in the response.
                    SetAuthNetCIMShippingAddressIndex(ab.GetInt());
                    // The path differs from the payment profile path only in its last step,
                    // shipToList instead of paymentProfiles, under the same
                    // getCustomerProfileResponse/profile parent.
                    LoadShippingAddress("/getCustomerProfileResponse/profile/shipToList");
                    return "";
                }
            }
            ae = !ab.HasName("BeanstreamUsername");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetBeanstreamUsername();
                else
                {
                    // The username is a plain text value with no side effects.
                    SetBeanstreamUsername(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("CyberSourceXMLEscape");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetCyberSourceXMLEscape() ? "True" : "False";
                else
                {
                    // This is another boolean setting: the write parses with GetBool and the read
                    // renders "True" or "False".
                    SetCyberSourceXMLEscape(ab.GetBool());
                    return "";
                }
            }
            ae = !ab.HasName("EwayCustomerID");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetEwayCustomerID();
                else
                {
                    // The customer id is stored as text; leading zeros are not stripped here.
                    SetEwayCustomerID(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("EwayInitialDate");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetEwayInitialDate();
                else
                {
                    // The initial date is kept as the text supplied, with no date parsing in this
                    // block.
                    SetEwayInitialDate(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("EwayTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetEwayTransactionType();
                else
                {
                    // The transaction type is read as a number, so the setter receives an int
                    // rather than the caller's text.
                    SetEwayTransactionType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("FirstDataPayPointAgreedToTerms");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetFirstDataPayPointAgreedToTerms() ? "True" : "False";
                else
                {
                    // The terms flag is parsed with GetBool on write and shown as "True" or
                    // "False" on read.
                    SetFirstDataPayPointAgreedToTerms(ab.GetBool());
                    return "";
                }
            }
            ae = !ab.HasName("FirstDataPayPointTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                // The this. qualifier is only a style difference; it calls the same instance
                // method that an unqualified call would.
                if (!ae)
                    return "" + this.GetFirstDataPayPointTransactionType();
                else
                {
                    SetFirstDataPayPointTransactionType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("GoToBillingTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + this.GetGoToBillingTransactionType();
                else
                {
                    // Like the other TransactionType settings in this method, the value is stored
                    // as an integer and read back through string concatenation.
                    SetGoToBillingTransactionType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("LitleCardholderID");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetLitleCardholderID();
                else
                {
                    // The cardholder id is stored as text.
                    SetLitleCardholderID(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("LitleSubscriptionAggregate");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetLitleSubscriptionAggregate();
                else
                {
                    // The subscription aggregate is a text setting, with getter and setter called
                    // the same way as the other text values.
                    this.SetLitleSubscriptionAggregate(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("LitleTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetLitleTransactionType();
                else
                {
                    // The Litle transaction type is parsed as an int before it is stored.
                    this.SetLitleTransactionType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("LitleTrialFrequency");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetLitleTrialFrequency();
                else
                {
                    // The trial frequency is kept as text, not parsed as a number.
                    SetLitleTrialFrequency(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("MerchantPartnersLast4Digits");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetMerchantPartnersLast4Digits();
                else
                {
                    // The last-four-digits value is kept as text through GetValue, so a value like
                    // 0042 reaches the setter with its leading zeros, which a GetInt setting would
                    // not keep.
                    this.SetMerchantPartnersLast4Digits(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("MerchantPartnersReaderType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetMerchantPartnersReaderType();
                else
                {
                    // The reader type is numeric: GetInt on write, "" + on read.
                    SetMerchantPartnersReaderType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("MyVirtualMerchantUserId");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetMyVirtualMerchantUserId();
                else
                {
                    // The user id is a plain text setting.
                    SetMyVirtualMerchantUserId(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("NetBillingVersion");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetNetBillingVersion();
                else
                {
                    // The version value is stored as text, so a value such as "2.0" is kept as
                    // written and not converted to a number.
                    SetNetBillingVersion(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("OrbitalConnectionPassword");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetOrbitalConnectionPassword();
                else
                {
                    // A query on the connection password returns the stored text unmasked, the
                    // same way CustomerPassword does.
                    this.SetOrbitalConnectionPassword(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("OrbitalConnectionUsername");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetOrbitalConnectionUsername();
                else
                {
                    // The connection username is a plain text setting.
                    this.SetOrbitalConnectionUsername(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("OrbitalCustomerProfileFromOrderInd");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetOrbitalCustomerProfileFromOrderInd();
                else
                {
                    // The two Orbital indicator settings are separate text values with their own
                    // setters.
                    this.SetOrbitalCustomerProfileFromOrderInd(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("OrbitalCustomerProfileOrderOverrideInd");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetOrbitalCustomerProfileOrderOverrideInd();
                else
                {
                    // The override indicator is stored as the raw text given.
                    SetOrbitalCustomerProfileOrderOverrideInd(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PaymentWorkSuiteClientCode");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPaymentWorkSuiteClientCode();
                else
                {
                    // The client, location and merchant codes for this gateway are three
                    // independent text settings.
                    this.SetPaymentWorkSuiteClientCode(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PaymentWorkSuiteLocationCode");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetPaymentWorkSuiteLocationCode();
                else
                {
                    // The location code is stored as text.
                    SetPaymentWorkSuiteLocationCode(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PaymentWorkSuiteMerchantCode");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetPaymentWorkSuiteMerchantCode();
                else
                {
                    // The merchant code for this gateway is separate from the MerchantCode setting
                    // above, which has its own accessor pair.
                    this.SetPaymentWorkSuiteMerchantCode(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PaymentWorkSuiteTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + this.GetPaymentWorkSuiteTransactionType();
                else
                {
                    // The transaction type is parsed with GetInt before it is stored.
                    this.SetPaymentWorkSuiteTransactionType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("PayTraceIntegratorID");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return this.GetPayTraceIntegratorID();
                else
                {
                    // The integrator id is stored as text.
                    this.SetPayTraceIntegratorID(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PayTraceTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetPayTraceTransactionType();
                else
                {
                    // The PayTrace transaction type is numeric, handled like the other
                    // TransactionType settings.
                    this.SetPayTraceTransactionType(ab.GetInt());
                    return "";
                }
            }
            // Each of these settings is known by two names, and either name matches the same
            // block. A read or write through either one affects the same stored value.
            ae = !ab.HasName("PhoeniXGateCustomerStatus") && !ab.HasName("RepayCustomerStatus");
            // Because the negations are joined with &&, the block is skipped only when both names
            // are absent. Trace: if the first name matches, its negation is false and &&
            // short-circuits, so HasName is not called for the second name.
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetPhoeniXGateCustomerStatus();
                else
                {
                    // Customer status is parsed with GetInt, so the alias used on write does not
                    // change how the value is stored.
                    this.SetPhoeniXGateCustomerStatus(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGatePaymentType") && !ab.HasName("RepayPaymentType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetPhoeniXGatePaymentType();
                else
                {
                    // The payment type is an integer setting, reachable through either alias.
                    this.SetPhoeniXGatePaymentType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateTokenMode") && !ab.HasName("RepayTokenMode");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetPhoeniXGateTokenMode();
                else
                {
                    // The token mode is numeric, while the token itself in the next block is text.
                    this.SetPhoeniXGateTokenMode(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateToken") && !ab.HasName("RepayToken");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateToken();
                else
                {
                    // The token is stored as the raw text from GetValue.
                    SetPhoeniXGateToken(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateCardInfoKey") && !ab.HasName("RepayCardInfoKey");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateCardInfoKey();
                else
                {
                    // The card info key is stored as text under either alias.
                    SetPhoeniXGateCardInfoKey(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateRequestType") && !ab.HasName("RepayRequestType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetPhoeniXGateRequestType();
                else
                {
                    // The request type is parsed with GetInt; reads return its default string
                    // form.
                    SetPhoeniXGateRequestType(ab.GetInt());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateCustomerKey") && !ab.HasName("RepayCustomerKey");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateCustomerKey();
                else
                {
                    // The customer key is a text setting reachable through both aliases.
                    this.SetPhoeniXGateCustomerKey(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateCheckInfoKey") && !ab.HasName("RepayCheckInfoKey");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateCheckInfoKey();
                else
                {
                    // The check info key is stored as text.
                    SetPhoeniXGateCheckInfoKey(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateContractId") && !ab.HasName("RepayContractId");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateContractId();
                else
                {
                    // The contract id and contract key are separate text settings.
                    SetPhoeniXGateContractId(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateContractKey") && !ab.HasName("RepayContractKey");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateContractKey();
                else
                {
                    // The contract key is stored as raw text.
                    SetPhoeniXGateContractKey(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateNextBillingDate") && !ab.HasName("RepayNextBillingDate");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateNextBillingDate();
                else
                {
                    // The next billing date is kept as text, with no date parsing in this block.
                    SetPhoeniXGateNextBillingDate(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PhoeniXGateNumberOfDays") && !ab.HasName("RepayNumberOfDays");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPhoeniXGateNumberOfDays();
                else
                {
                    // Although the name suggests a count, this value is read with GetValue and
                    // kept as text, while CustomerStatus, PaymentType, TokenMode and RequestType
                    // in this group go through GetInt.
                    SetPhoeniXGateNumberOfDays(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PlanetPaymentFrequencyDate");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPlanetPaymentFrequencyDate();
                else
                {
                    // The frequency date, day and month are three separate text settings, each
                    // stored as given.
                    SetPlanetPaymentFrequencyDate(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PlanetPaymentFrequencyDay");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPlanetPaymentFrequencyDay();
                else
                {
                    // The frequency day is kept as text, not parsed as an int.
                    SetPlanetPaymentFrequencyDay(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("PlanetPaymentFrequencyMonth");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return GetPlanetPaymentFrequencyMonth();
                else
                {
                    // The frequency month is stored as text.
                    SetPlanetPaymentFrequencyMonth(ab.GetValue());
                    return "";
                }
            }
            ae = !ab.HasName("QBMSTransactionType");
            if (!ae)
            {
                ae = !ab.IsQuery();
                if (!ae)
                    return "" + GetQBMSTransactionType();
                else
                {
                    // The transaction type is parsed with GetInt before it is stored.
                    SetQBMSTransactionType(ab.GetInt());
                    return "";
                }
            }
            // This is the last name tested here, and its else branch is the only path to
            // base.ResolveField, so a name that is also defined in the base map is handled by the
            // matching block above and never reaches the base.
            ae = !ab.HasName("SkipJackStatusIndex");
            if (!ae)
            {
                // This setting is only valid when the transaction kind is 3; any other kind throws
                // error 593. Unlike the other blocks, it does not check IsQuery, so a read and a write
                // both run ParseStatusIndex and return an empty string.
                ae = GetTransactionKind() != 3;
                // Trace: after CancelSubscription, the kind is 2, so ae is true and the else
                // branch throws 593; only kind 3 reaches ParseStatusIndex.
                if (!ae)
                {
                    // The numeric value is passed to ParseStatusIndex, which works from the last
                    // GetStatus result.
                    this.ParseStatusIndex(ab.GetInt());
                    // A query also ends here with an empty string, so the selected index cannot be
                    // read back through this name.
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
            // The gateway number comes from the base class, so the call uses whichever gateway is
            // selected when it runs, and the integer result of ConfigureGatewayFields is returned
            // unchanged.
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
            // ExecuteTransaction is called only for its effect, and its result, if any, is
            // discarded. Because there is no try block, any exception it throws propagates out of
            // CancelSubscription, and 0 is returned only when the transaction call completes
            // normally.
            ExecuteTransaction();
            return ae;
        }
    }
}
