/*
 * Holds the request settings of a card payment gateway component: many per-gateway text and flag
 * values, each behind a Get/Set pair, plus the card, billing, ship-to and response objects. Text
 * setters store into TextBuffer fields and pass back the buffer's Set result. Flag and number
 * setters return 0, and the range-checked ones throw CodedException on values outside their range.
 * SetGatewayNumber picks a gateway through Execute, then copies that gateway's URL and, when one
 * is defined, its default currency into the base class. The constructor runs ResetState once to
 * load every default and select gateway 0, and the owner is reached through OnStatusLine,
 * OnSetCookie and FireError.
 */
using System;

namespace PaymentGateway
{
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		/// <summary>
		/// Changed only through SetTestMode, which refuses true for gateways without test support.
		/// ResetState writes false directly, so a reset never hits that check.
		/// </summary>
		private bool testMode;

		private bool allowPartialAuth;

		private bool barclayKeepTransactionOpen;

		private bool isReversal;

		private bool cyberSourceXMLEscape;

		/// <summary>
		/// SetAdyenShopperInteraction keeps this between 0 and 3. ResetState sets it to 0.
		/// </summary>
		private int adyenShopperInteraction;

		/// <summary>
		/// No setter appears here. ResetState sets it to 0, and GetExPayRequest reads it.
		/// </summary>
		private int exPayRequest;

		/// <summary>
		/// SetFDMSGiftCardTransactionType keeps this between 0 and 5. ResetState sets it to 0.
		/// </summary>
		private int fdmsGiftCardTransactionType;

		private bool fdmsProcessGiftCard;

		private bool payrollCreateTokenPending;

		private bool goEMerchantUseGatewayId;

		/// <summary>
		/// SetHeartlandShipDay and SetHeartlandShipMonth do no range check, so these two fields can
		/// hold any int. ResetState sets both to 0.
		/// </summary>
		private int heartlandShipDay;

		private int heartlandShipMonth;

		/// <summary>
		/// SetHeartlandTokenMapping keeps this at 0, 1 or 2. ResetState sets it to 0.
		/// </summary>
		private int heartlandTokenMapping;

		/// <summary>
		/// SetMerchantPartnersReaderType keeps this between 1 and 4. The declared default of 0 is
		/// outside that range, so ResetState writes 1 explicitly.
		/// </summary>
		private int merchantPartnersReaderType;

		/// <summary>
		/// SetMitEncryptionAlgorithm keeps this at 0 or 1.
		/// </summary>
		private int mitEncryptionAlgorithm;

		private bool mitRecurring;

		private bool monerisNVPAPI;

		private bool orbitalAuthReversal;

		private bool inquiryMode;

		private bool payFlowProUpload;

		private bool payJunctionUpdateAmount;

		private bool payPointFreedomAPI;

		private bool addingPurchaseCardData;

		private bool repayProcessRecurringCredit;

		private bool repayProcessTokenCredit;

		/// <summary>
		/// SetPhoenixGateTokenMode keeps this at 0 or 1.
		/// </summary>
		private int phoenixGateTokenMode;

		private bool sagePayRequestToken;

		private bool sagePayStoreToken;

		private int sagePayTokenMode;

		private bool sagePayUseAbort;

		/// <summary>
		/// Visible to derived and same-assembly classes, which can set it without a setter.
		/// ResetState sets it back to false.
		/// </summary>
		protected internal bool CardPresent;

		/// <summary>
		/// Holds -1 after ResetState. SetTransactionType accepts only 0 to 7, so -1 can come only
		/// from a reset.
		/// </summary>
		private int transactionType;

		protected internal bool isRetail;

		/// <summary>
		/// Stays null unless the owner passed to the constructor implements IServerErrorEvents. In
		/// that case FireError becomes a no-op.
		/// </summary>
		private IServerErrorEvents errorEvents = null;

		/// <summary>
		/// SetCardData replaces this reference, and GetCardData hands out the same object. Changes
		/// a caller makes through that object are therefore seen by the gateway, and ResetState
		/// clears whichever object is held at the time.
		/// </summary>
		protected internal CardData CardData = new CardData();

		private CustomerAggregate BillingAddressData = new CustomerAggregate();

		private ShipToAddress shippingInfo = new ShipToAddress();

		/// <summary>
		/// Never replaced, only Reset in place, so a reference taken from GetResponse keeps
		/// pointing at the live response.
		/// </summary>
		private PaymentData response = new PaymentData();

		private TextBuffer authCode = new TextBuffer();

		private TextBuffer originalTransactionId = new TextBuffer();

		private TextBuffer invoiceNumber = new TextBuffer();

		private TextBuffer level2Aggregate = new TextBuffer();

		private TextBuffer level3Aggregate = new TextBuffer();

		private TextBuffer transactionAmount = new TextBuffer();

		private TextBuffer transactionDesc = new TextBuffer();

		private TextBuffer transactionId = new TextBuffer();

		/// <summary>
		/// Built with a null first argument and a fresh lock-style object. ResetState resets this
		/// field and lineItems in place.
		/// </summary>
		private Level2Data level2Data = new Level2Data(null, new object());

		private Level3Data lineItems = new Level3Data(null, new object());

		private TextBuffer cardholderPresentCode = new TextBuffer();

		private TextBuffer applePayData = new TextBuffer();

		private TextBuffer applePayDescriptor = new TextBuffer();

		private TextBuffer authenticationStatus = new TextBuffer();

		private TextBuffer cardIssueNumber = new TextBuffer();

		private TextBuffer cardStartMonth = new TextBuffer();

		private TextBuffer cardStartYear = new TextBuffer();

		private TextBuffer cavv = new TextBuffer();

		private TextBuffer cavvResponse = new TextBuffer();

		private TextBuffer convenienceFee = new TextBuffer();

		private TextBuffer dynamicDescriptor = new TextBuffer();

		private TextBuffer eci = new TextBuffer();

		private TextBuffer merchantCode = new TextBuffer();

		private TextBuffer customHeaders = new TextBuffer();

		private TextBuffer userId = new TextBuffer();

		private TextBuffer xid = new TextBuffer();

		private TextBuffer authNetSplitTenderId = new TextBuffer();

		private TextBuffer authNetCIMProfileId = new TextBuffer();

		private TextBuffer authNetCIMPaymentProfileId = new TextBuffer();

		private TextBuffer authNetCIMShippingAddressId = new TextBuffer();

		private TextBuffer cyberSourceAuthToken = new TextBuffer();

		private TextBuffer cyberSourceProfileID = new TextBuffer();

		private TextBuffer dataCash3DSCardholderRegistered = new TextBuffer();

		private TextBuffer dataCashAuthOnlyFinality = new TextBuffer();

		private TextBuffer dataCashExtendedPolicyAggregate = new TextBuffer();

		private TextBuffer exPayPaymentId = new TextBuffer();

		private TextBuffer exPayServiceId = new TextBuffer();

		private TextBuffer fdmsCurrentBalance = new TextBuffer();

		private TextBuffer fdmsKeyID = new TextBuffer();

		private TextBuffer fdmsTransArmorToken = new TextBuffer();

		private TextBuffer globalIrisRefundPassword = new TextBuffer();

		private TextBuffer globalPayrollToken = new TextBuffer();

		private TextBuffer heartlandDeveloperId = new TextBuffer();

		private TextBuffer heartlandDeviceId = new TextBuffer();

		private TextBuffer heartlandLicenseId = new TextBuffer();

		private TextBuffer heartlandReversalAmount = new TextBuffer();

		private TextBuffer heartlandSiteId = new TextBuffer();

		private TextBuffer heartlandSiteTrace = new TextBuffer();

		private TextBuffer heartlandTokenValue = new TextBuffer();

		private TextBuffer heartlandVersionNumber = new TextBuffer();

		private TextBuffer litleCustomBillingAggregate = new TextBuffer();

		private TextBuffer merchantPartnersLast4Digits = new TextBuffer();

		private TextBuffer merchantPartnersProfileId = new TextBuffer();

		private TextBuffer mitAESSeedId = new TextBuffer();

		private TextBuffer mitBranchID = new TextBuffer();

		private TextBuffer mitCompanyID = new TextBuffer();

		private TextBuffer mitCountry = new TextBuffer();

		private TextBuffer mitEncryptionKey = new TextBuffer();

		private TextBuffer mitTPOperation = new TextBuffer();

		private TextBuffer myVirtualMerchantTransactionType = new TextBuffer();

		private TextBuffer myVirtualMerchantUserId = new TextBuffer();

		private TextBuffer netbanxAccountNumber = new TextBuffer();

		private TextBuffer netBillingVersion = new TextBuffer();

		private TextBuffer connectionPassword = new TextBuffer();

		private TextBuffer connectionUsername = new TextBuffer();

		private TextBuffer orbitalCustomerProfileFromOrderInd = new TextBuffer();

		private TextBuffer orbitalCustomerProfileOrderOverrideInd = new TextBuffer();

		/// <summary>
		/// After ResetState this holds the literal text "NULL", not an empty buffer.
		/// </summary>
		private TextBuffer orbitalTxRefIdx = new TextBuffer();

		private TextBuffer orbitalVoidAdjustedAmount = new TextBuffer();

		private TextBuffer payDirectMerchantAmount = new TextBuffer();

		private TextBuffer payDirectSettleMerchantCode = new TextBuffer();

		private TextBuffer payFlowProToken = new TextBuffer();

		private TextBuffer payvisionTransactionGuid = new TextBuffer();

		private TextBuffer paymentWorkSuiteClientCode = new TextBuffer();

		private TextBuffer paymentWorkSuiteLocationCode = new TextBuffer();

		private TextBuffer paymentWorkSuiteMerchantCode = new TextBuffer();

		/// <summary>
		/// ResetState sets this to a fixed placeholder text rather than clearing it, so
		/// GetDeveloperId is non-empty right after a reset.
		/// </summary>
		private TextBuffer developerId = new TextBuffer();

		private TextBuffer repayToken = new TextBuffer();

		private TextBuffer repayCardInfoKey = new TextBuffer();

		private TextBuffer sagePayToken = new TextBuffer();

		private TextBuffer worldPayXMLSession = new TextBuffer();

		protected internal TextBuffer debitKSN = new TextBuffer();

		protected internal TextBuffer debitPIN = new TextBuffer();

		protected internal TextBuffer litleCardholderID = new TextBuffer();

		protected internal TextBuffer terminalCapability = new TextBuffer();

		protected internal TextBuffer bluePayKSN = new TextBuffer();

		protected internal TextBuffer bluePayPreEncryptedTrackLength = new TextBuffer();

		protected internal TextBuffer terminalType = new TextBuffer();

		/// <summary>
		/// Overwritten by every OnStatusLine call. ResetState does not clear it.
		/// </summary>
		public TextBuffer lastOptions = new TextBuffer();

		/// <summary>
		/// ResetState does not clear this buffer, so its contents survive a reset.
		/// </summary>
		internal TextBuffer requestXml = new TextBuffer();

		/// <summary>
		/// The base constructor runs first. Then the SSL flag is set and the owner's error sink
		/// captured, both before ResetState, so the sink is in place while the defaults are loaded.
		/// </summary>
		public CreditCardGateway(object owner, object context) : base(owner, context)
		{
			this.sslEnabled = true;
			if (owner is IServerErrorEvents)
			{
				this.errorEvents = (IServerErrorEvents)owner;
			}
			// A CodedException thrown partway through ResetState is swallowed, so construction
			// still succeeds. In that case the fields ResetState had not reached keep their
			// declared values, for example transactionType at 0 rather than -1.
			try
			{
				this.ResetState();
			}
			catch (CodedException)
			{
			}
		}

		/// <summary>
		/// Only the options text is kept; the flags array is ignored. Each call replaces the
		/// previous text.
		/// </summary>
		public override void OnStatusLine(string options, bool[] flags)
		{
			this.lastOptions.Set(options);
		}

		/// <summary>
		/// Forwards to the owner's IServerErrorEvents when the constructor found one. Otherwise the
		/// error is dropped without any signal.
		/// </summary>
		public override void FireError(int code, string description)
		{
			if (this.errorEvents != null)
			{
				this.errorEvents.FireError(code, description);
			}
		}

		/// <summary>
		/// Only the name and value reach SetCookie. The other arguments and the flag are ignored. A
		/// CodedException from SetCookie is swallowed, so a rejected form value fails silently and the
		/// stored value stays as it was.
		/// </summary>
		public override void OnSetCookie(string name, string value, string arg3, string arg4, string arg5, bool flag)
		{
			try
			{
				this.SetCookie(name, value);
			}
			catch (CodedException)
			{
			}
		}

		/// <summary>
		/// This getter and the text getters after it return the current buffer text. Only
		/// GetOrbitalTxRefIdx substitutes a value for an empty buffer.
		/// </summary>
		public string GetAuthCode()
		{
			return this.authCode.GetText();
		}

		public string GetOriginalTransactionId()
		{
			return this.originalTransactionId.GetText();
		}

		public string GetInvoiceNumber()
		{
			return this.invoiceNumber.GetText();
		}

		public string GetLevel2Aggregate()
		{
			return this.level2Aggregate.GetText();
		}

		public string GetLevel3Aggregate()
		{
			return this.level3Aggregate.GetText();
		}

		public bool GetTestMode()
		{
			return this.testMode;
		}

		public string GetTransactionAmount()
		{
			return this.transactionAmount.GetText();
		}

		public string GetTransactionDesc()
		{
			return this.transactionDesc.GetText();
		}

		public string GetTransactionId()
		{
			return this.transactionId.GetText();
		}

		/// <summary>
		/// Returns the held object itself, not a snapshot, so later SetCardData or ResetState calls
		/// change what a kept reference sees only if the same object is still held.
		/// </summary>
		public CardData GetCardData()
		{
			return this.CardData;
		}

		public CustomerAggregate GetBillingAddressData()
		{
			return this.BillingAddressData;
		}

		public PaymentData GetResponse()
		{
			return this.response;
		}

		public ShipToAddress GetShippingInfo()
		{
			return this.shippingInfo;
		}

		public bool GetAllowPartialAuth()
		{
			return this.allowPartialAuth;
		}

		public string GetApplePayData()
		{
			return this.applePayData.GetText();
		}

		public string GetCardholderPresentCode()
		{
			return this.cardholderPresentCode.GetText();
		}

		public string GetApplePayDescriptor()
		{
			return this.applePayDescriptor.GetText();
		}

		public string GetAuthenticationStatus()
		{
			return this.authenticationStatus.GetText();
		}

		public string GetCardIssueNumber()
		{
			return this.cardIssueNumber.GetText();
		}

		public string GetCardStartMonth()
		{
			return this.cardStartMonth.GetText();
		}

		public string GetCardStartYear()
		{
			return this.cardStartYear.GetText();
		}

		public string GetCAVV()
		{
			return this.cavv.GetText();
		}

		public string GetCAVVResponse()
		{
			return this.cavvResponse.GetText();
		}

		public string GetConvenienceFee()
		{
			return this.convenienceFee.GetText();
		}

		public string GetDebitKSN()
		{
			return this.debitKSN.GetText();
		}

		public string GetDebitPIN()
		{
			return this.debitPIN.GetText();
		}

		public string GetDynamicDescriptor()
		{
			return this.dynamicDescriptor.GetText();
		}

		public string GetECI()
		{
			return this.eci.GetText();
		}

		public string GetMerchantCode()
		{
			return this.merchantCode.GetText();
		}

		public string GetCustomHeaders()
		{
			return this.customHeaders.GetText();
		}

		public string GetUserId()
		{
			return this.userId.GetText();
		}

		public string GetXID()
		{
			return this.xid.GetText();
		}

		public string GetAuthNetSplitTenderId()
		{
			return this.authNetSplitTenderId.GetText();
		}

		public string GetAuthNetCIMProfileId()
		{
			return this.authNetCIMProfileId.GetText();
		}

		public string GetAuthNetCIMPaymentProfileId()
		{
			return this.authNetCIMPaymentProfileId.GetText();
		}

		public string GetAuthNetCIMShippingAddressId()
		{
			return this.authNetCIMShippingAddressId.GetText();
		}

		public bool GetBarclayKeepTransactionOpen()
		{
			return this.barclayKeepTransactionOpen;
		}

		public string GetCyberSourceAuthToken()
		{
			return this.cyberSourceAuthToken.GetText();
		}

		public string GetCyberSourceProfileID()
		{
			return this.cyberSourceProfileID.GetText();
		}

		public bool GetCyberSourceXMLEscape()
		{
			return this.cyberSourceXMLEscape;
		}

		public string GetDataCash3DSCardholderRegistered()
		{
			return this.dataCash3DSCardholderRegistered.GetText();
		}

		public string GetDataCashAuthOnlyFinality()
		{
			return this.dataCashAuthOnlyFinality.GetText();
		}

		public string GetDataCashExtendedPolicyAggregate()
		{
			return this.dataCashExtendedPolicyAggregate.GetText();
		}

		/// <summary>
		/// This and the other int getters return the raw field. Each range-checked setter has
		/// already kept its field in range, but the field can also hold the value ResetState wrote.
		/// </summary>
		public int GetExPayRequest()
		{
			return this.exPayRequest;
		}

		public int GetAdyenShopperInteraction()
		{
			return this.adyenShopperInteraction;
		}

		public string GetExPayPaymentId()
		{
			return this.exPayPaymentId.GetText();
		}

		public string GetExPayServiceId()
		{
			return this.exPayServiceId.GetText();
		}

		public string GetFDMSCurrentBalance()
		{
			return this.fdmsCurrentBalance.GetText();
		}

		public int GetFDMSGiftCardTransactionType()
		{
			return this.fdmsGiftCardTransactionType;
		}

		public string GetFDMSKeyID()
		{
			return this.fdmsKeyID.GetText();
		}

		public bool GetFDMSProcessGiftCard()
		{
			return this.fdmsProcessGiftCard;
		}

		public string GetFDMSTransArmorToken()
		{
			return this.fdmsTransArmorToken.GetText();
		}

		public string GetGlobalIrisRefundPassword()
		{
			return this.globalIrisRefundPassword.GetText();
		}

		public string GetGlobalPayrollToken()
		{
			return this.globalPayrollToken.GetText();
		}

		public bool GetGoEMerchantUseGatewayId()
		{
			return this.goEMerchantUseGatewayId;
		}

		public string GetHeartlandDeveloperId()
		{
			return this.heartlandDeveloperId.GetText();
		}

		public string GetHeartlandDeviceId()
		{
			return this.heartlandDeviceId.GetText();
		}

		public string GetHeartlandLicenseId()
		{
			return this.heartlandLicenseId.GetText();
		}

		public string GetHeartlandReversalAmount()
		{
			return this.heartlandReversalAmount.GetText();
		}

		public int GetHeartlandShipDay()
		{
			return this.heartlandShipDay;
		}

		public int GetHeartlandShipMonth()
		{
			return this.heartlandShipMonth;
		}

		public string GetHeartlandSiteId()
		{
			return this.heartlandSiteId.GetText();
		}

		public string GetHeartlandSiteTrace()
		{
			return this.heartlandSiteTrace.GetText();
		}

		public int GetHeartlandTokenMapping()
		{
			return this.heartlandTokenMapping;
		}

		public string GetHeartlandTokenValue()
		{
			return this.heartlandTokenValue.GetText();
		}

		public string GetHeartlandVersionNumber()
		{
			return this.heartlandVersionNumber.GetText();
		}

		public string GetLitleCustomBillingAggregate()
		{
			return this.litleCustomBillingAggregate.GetText();
		}

		public string GetMerchantPartnersLast4Digits()
		{
			return this.merchantPartnersLast4Digits.GetText();
		}

		public string GetMerchantPartnersProfileId()
		{
			return this.merchantPartnersProfileId.GetText();
		}

		public int GetMerchantPartnersReaderType()
		{
			return this.merchantPartnersReaderType;
		}

		public string GetMITAESSeedId()
		{
			return this.mitAESSeedId.GetText();
		}

		public string GetMITBranchID()
		{
			return this.mitBranchID.GetText();
		}

		public string GetMITCompanyID()
		{
			return this.mitCompanyID.GetText();
		}

		public string GetMITCountry()
		{
			return this.mitCountry.GetText();
		}

		public int GetMitEncryptionAlgorithm()
		{
			return this.mitEncryptionAlgorithm;
		}

		public string GetMITEncryptionKey()
		{
			return this.mitEncryptionKey.GetText();
		}

		public bool GetMITRecurring()
		{
			return this.mitRecurring;
		}

		public string GetMITTPOperation()
		{
			return this.mitTPOperation.GetText();
		}

		/// <summary>
		/// This getter and those for OrbitalAuthReversal, PayJunctionUpdateAmount and
		/// PayPointFreedomAPI are private, while their setters are public.
		/// </summary>
		private bool GetMonerisNVPAPI()
		{
			return this.monerisNVPAPI;
		}

		public string GetMyVirtualMerchantTransactionType()
		{
			return this.myVirtualMerchantTransactionType.GetText();
		}

		public string GetMyVirtualMerchantUserId()
		{
			return this.myVirtualMerchantUserId.GetText();
		}

		public string GetNetbanxAccountNumber()
		{
			return this.netbanxAccountNumber.GetText();
		}

		public string GetNetBillingVersion()
		{
			return this.netBillingVersion.GetText();
		}

		private bool GetOrbitalAuthReversal()
		{
			return this.orbitalAuthReversal;
		}

		public string GetConnectionPassword()
		{
			return this.connectionPassword.GetText();
		}

		public string GetConnectionUsername()
		{
			return this.connectionUsername.GetText();
		}

		public string GetOrbitalCustomerProfileFromOrderInd()
		{
			return this.orbitalCustomerProfileFromOrderInd.GetText();
		}

		public string GetOrbitalCustomerProfileOrderOverrideInd()
		{
			return this.orbitalCustomerProfileOrderOverrideInd.GetText();
		}

		/// <summary>
		/// An empty orbitalTxRefIdx reads back as the literal text "NULL", the same marker ResetState
		/// stores. Callers therefore cannot tell an empty value from the default.
		/// </summary>
		public string GetOrbitalTxRefIdx()
		{
			// The length test, not a text comparison, picks the branch. After ResetState the
			// buffer holds "NULL" and goes through the else branch with the same visible result.
			if (this.orbitalTxRefIdx.GetLength() == 0)
			{
				return "NULL";
			}
			else
			{
				return this.orbitalTxRefIdx.GetText();
			}
		}

		public string GetOrbitalVoidAdjustedAmount()
		{
			return this.orbitalVoidAdjustedAmount.GetText();
		}

		public string GetPayDirectMerchantAmount()
		{
			return this.payDirectMerchantAmount.GetText();
		}

		public string GetPayDirectSettleMerchantCode()
		{
			return this.payDirectSettleMerchantCode.GetText();
		}

		public string GetPayFlowProToken()
		{
			return this.payFlowProToken.GetText();
		}

		private bool GetPayJunctionUpdateAmount()
		{
			return this.payJunctionUpdateAmount;
		}

		public string GetPaymentWorkSuiteClientCode()
		{
			return this.paymentWorkSuiteClientCode.GetText();
		}

		public string GetPaymentWorkSuiteLocationCode()
		{
			return this.paymentWorkSuiteLocationCode.GetText();
		}

		public string GetPaymentWorkSuiteMerchantCode()
		{
			return this.paymentWorkSuiteMerchantCode.GetText();
		}

		private bool GetPayPointFreedomAPI()
		{
			return this.payPointFreedomAPI;
		}

		public string GetDeveloperId()
		{
			return this.developerId.GetText();
		}

		public string GetPayvisionTransactionGuid()
		{
			return this.payvisionTransactionGuid.GetText();
		}

		public bool GetRepayProcessRecurringCredit()
		{
			return this.repayProcessRecurringCredit;
		}

		public bool GetRepayProcessTokenCredit()
		{
			return this.repayProcessTokenCredit;
		}

		public int GetPhoenixGateTokenMode()
		{
			return this.phoenixGateTokenMode;
		}

		public string GetRepayToken()
		{
			return this.repayToken.GetText();
		}

		public string GetRepayCardInfoKey()
		{
			return this.repayCardInfoKey.GetText();
		}

		public bool GetSagePayRequestToken()
		{
			return this.sagePayRequestToken;
		}

		public bool GetSagePayStoreToken()
		{
			return this.sagePayStoreToken;
		}

		public string GetSagePayToken()
		{
			return this.sagePayToken.GetText();
		}

		public bool GetSagePayUseAbort()
		{
			return this.sagePayUseAbort;
		}

		public string GetWorldPayXMLSession()
		{
			return this.worldPayXMLSession.GetText();
		}

		public string GetLitleCardholderID()
		{
			return this.litleCardholderID.GetText();
		}

		public string GetTerminalCapability()
		{
			return this.terminalCapability.GetText();
		}

		public string GetBluePayKSN()
		{
			return this.bluePayKSN.GetText();
		}

		public string GetBluePayPreEncryptedTrackLength()
		{
			return this.bluePayPreEncryptedTrackLength.GetText();
		}

		public string GetTerminalType()
		{
			return this.terminalType.GetText();
		}

		/// <summary>The transaction type (0 sale, 1 auth only, ... 5 void; -1 a special request).</summary>
		public int GetTransactionType()
		{
			return this.transactionType;
		}

		/// <summary>
		/// Runs Execute for the gateway number first, so that Endpoint and FieldFormats hold that
		/// gateway's values before they are copied. The merchant id is always taken from Endpoint.
		/// The currency code is copied from FieldFormats slot 4 only when that slot is not the "NULL"
		/// marker, so a gateway without a default currency keeps the current one. The return value
		/// is always 0.
		/// </summary>
		public override int SetGatewayNumber(int value)
		{
			// Nothing below changes num, so the method always returns 0 whatever Execute or the
			// base setters do.
			int num = 0;
			// Execute must run before the two base reads below. Otherwise Endpoint and
			// FieldFormats would still hold the previously selected gateway's values.
			this.Execute(value);
			// The gateway URL is replaced on every call, even when the same gateway number is
			// selected again.
			base.SetGatewayUrl(base.Endpoint.GetText());
			// CompareOrdinal returns 0 only for an exact match. If slot 4 holds "NULL" the test
			// fails, SetCurrencyCode is skipped, and the base keeps whatever currency code it had
			// before this call.
			if (this.CompareOrdinal(base.FieldFormats.GetItemText(4), "NULL") != 0)
			{
				base.SetCurrencyCode(base.FieldFormats.GetItemText(4));
			}
			return num;
		}

		/// <summary>
		/// Each text setter like this one stores the string in its buffer and returns the buffer's
		/// own result. No validation is done here, so empty or odd values go straight through.
		/// </summary>
		public int SetAuthCode(string value)
		{
			return this.authCode.Set(value);
		}

		public int SetOriginalTransactionId(string value)
		{
			return this.originalTransactionId.Set(value);
		}

		public int SetInvoiceNumber(string value)
		{
			return this.invoiceNumber.Set(value);
		}

		public int SetLevel2Aggregate(string value)
		{
			return this.level2Aggregate.Set(value);
		}

		public int SetLevel3Aggregate(string value)
		{
			return this.level3Aggregate.Set(value);
		}

		/// <summary>
		/// Turning test mode off is always accepted. Turning it on requires RequestFieldMap slot 44 not to
		/// be "NULL" and TestModeCodes.GetCount() to be nonzero; otherwise error 511 is thrown and the flag stays
		/// unchanged.
		/// </summary>
		public int SetTestMode(bool value)
		{
			// Worked cases: value false always passes. With value true, if slot 44 is "NULL" or
			// TestModeCodes.GetCount() is 0, the negated expression is true and error 511 is
			// thrown before testMode changes. Only when slot 44 is not "NULL" and the count is
			// nonzero is true stored.
			if (!(!value || (this.CompareOrdinal(base.RequestFieldMap.GetItemText(44), "NULL") != 0 && base.TestModeCodes.GetCount() != 0)))
			{
				throw new CodedException(511, "This gateway does not support TestMode.");
			}
			this.testMode = value;
			return 0;
		}

		/// <summary>
		/// The transaction amount (the components' TransactionAmount), which
		/// GetTransactionAmount reads. SetGatewayNumber's base.SetCurrencyCode is a separate call
		/// on the base class.
		/// </summary>
		public int SetTransactionAmount(string value)
		{
			return this.transactionAmount.Set(value);
		}

		public int SetTransactionDesc(string value)
		{
			return this.transactionDesc.Set(value);
		}

		/// <summary>
		/// The transaction id (the components' TransactionId), read back through
		/// GetTransactionId.
		/// </summary>
		public int SetTransactionId(string value)
		{
			return this.transactionId.Set(value);
		}

		/// <summary>
		/// Takes the caller's object by reference and does no null check. A null stored here makes
		/// the next ResetState fail at CardData.Clear.
		/// </summary>
		public void SetCardData(CardData value)
		{
			this.CardData = value;
		}

		/// <summary>
		/// Like SetCardData, this stores the given reference unchecked. ResetState later calls
		/// ClearFields on it.
		/// </summary>
		public void SetBillingAddressData(CustomerAggregate value)
		{
			this.BillingAddressData = value;
		}

		/// <summary>
		/// Stored unchecked. ResetState later calls Reset on whatever object this holds.
		/// </summary>
		public void SetShippingInfo(ShipToAddress value)
		{
			this.shippingInfo = value;
		}

		/// <summary>
		/// This and the other bool setters store any value and always return 0.
		/// </summary>
		public int SetAllowPartialAuth(bool value)
		{
			this.allowPartialAuth = value;
			return 0;
		}

		public int SetApplePayData(string value)
		{
			return this.applePayData.Set(value);
		}

		public int SetCardholderPresentCode(string value)
		{
			return this.cardholderPresentCode.Set(value);
		}

		public int SetApplePayDescriptor(string value)
		{
			return this.applePayDescriptor.Set(value);
		}

		public int SetAuthenticationStatus(string value)
		{
			return this.authenticationStatus.Set(value);
		}

		public int SetCardIssueNumber(string value)
		{
			return this.cardIssueNumber.Set(value);
		}

		public int SetCardStartMonth(string value)
		{
			return this.cardStartMonth.Set(value);
		}

		public int SetCardStartYear(string value)
		{
			return this.cardStartYear.Set(value);
		}

		public int SetCAVV(string value)
		{
			return this.cavv.Set(value);
		}

		public int SetCAVVResponse(string value)
		{
			return this.cavvResponse.Set(value);
		}

		public int SetConvenienceFee(string value)
		{
			return this.convenienceFee.Set(value);
		}

		public int SetDebitKSN(string value)
		{
			return this.debitKSN.Set(value);
		}

		public int SetDebitPIN(string value)
		{
			return this.debitPIN.Set(value);
		}

		public int SetDynamicDescriptor(string value)
		{
			return this.dynamicDescriptor.Set(value);
		}

		public int SetECI(string value)
		{
			return this.eci.Set(value);
		}

		public int SetMerchantCode(string value)
		{
			return this.merchantCode.Set(value);
		}

		public int SetCustomHeaders(string value)
		{
			return this.customHeaders.Set(value);
		}

		public int SetUserId(string value)
		{
			return this.userId.Set(value);
		}

		public int SetXID(string value)
		{
			return this.xid.Set(value);
		}

		public int SetAuthNetSplitTenderId(string value)
		{
			return this.authNetSplitTenderId.Set(value);
		}

		public int SetAuthNetCIMProfileId(string value)
		{
			return this.authNetCIMProfileId.Set(value);
		}

		public int SetAuthNetCIMPaymentProfileId(string value)
		{
			return this.authNetCIMPaymentProfileId.Set(value);
		}

		public int SetAuthNetCIMShippingAddressId(string value)
		{
			return this.authNetCIMShippingAddressId.Set(value);
		}

		public int SetBarclayKeepTransactionOpen(bool value)
		{
			this.barclayKeepTransactionOpen = value;
			return 0;
		}

		/// <summary>
		/// Writes cyberSourceAuthToken, which GetCyberSourceAuthToken reads back.
		/// </summary>
		public int SetCyberSourceAuthToken(string value)
		{
			return this.cyberSourceAuthToken.Set(value);
		}

		public int SetCyberSourceProfileID(string value)
		{
			return this.cyberSourceProfileID.Set(value);
		}

		public int SetCyberSourceXMLEscape(bool value)
		{
			this.cyberSourceXMLEscape = value;
			return 0;
		}

		public int SetDataCash3DSCardholderRegistered(string value)
		{
			return this.dataCash3DSCardholderRegistered.Set(value);
		}

		public int SetDataCashAuthOnlyFinality(string value)
		{
			return this.dataCashAuthOnlyFinality.Set(value);
		}

		public int SetDataCashExtendedPolicyAggregate(string value)
		{
			return this.dataCashExtendedPolicyAggregate.Set(value);
		}

		public int SetExPayPaymentId(string value)
		{
			return this.exPayPaymentId.Set(value);
		}

		public int SetExPayServiceId(string value)
		{
			return this.exPayServiceId.Set(value);
		}

		public int SetAdyenShopperInteraction(int value)
		{
			// Accepts 0 to 3. For example, 4 or -1 throws code 593, and the stored value stays as
			// it was.
			if (!(value >= 0 && value <= 3))
			{
				throw new CodedException(593, "Invalid Adyen Shopper Interaction");
			}
			this.adyenShopperInteraction = value;
			return 0;
		}

		public int SetFDMSCurrentBalance(string value)
		{
			return this.fdmsCurrentBalance.Set(value);
		}

		public int SetFDMSGiftCardTransactionType(int value)
		{
			// Accepts 0 to 5. A value of 6 throws 593 and leaves the previous type in place.
			if (!(value >= 0 && value <= 5))
			{
				throw new CodedException(593, "Invalid FDMSGiftCardTransactionType");
			}
			this.fdmsGiftCardTransactionType = value;
			return 0;
		}

		public int SetFDMSKeyID(string value)
		{
			return this.fdmsKeyID.Set(value);
		}

		public int SetFDMSProcessGiftCard(bool value)
		{
			this.fdmsProcessGiftCard = value;
			return 0;
		}

		public int SetFDMSTransArmorToken(string value)
		{
			return this.fdmsTransArmorToken.Set(value);
		}

		public int SetGlobalIrisRefundPassword(string value)
		{
			return this.globalIrisRefundPassword.Set(value);
		}

		public int SetGlobalPayrollToken(string value)
		{
			return this.globalPayrollToken.Set(value);
		}

		public int SetGoEMerchantUseGatewayId(bool value)
		{
			this.goEMerchantUseGatewayId = value;
			return 0;
		}

		public int SetHeartlandDeveloperId(string value)
		{
			return this.heartlandDeveloperId.Set(value);
		}

		public int SetHeartlandDeviceId(string value)
		{
			return this.heartlandDeviceId.Set(value);
		}

		public int SetHeartlandLicenseId(string value)
		{
			return this.heartlandLicenseId.Set(value);
		}

		public int SetHeartlandReversalAmount(string value)
		{
			return this.heartlandReversalAmount.Set(value);
		}

		public int SetHeartlandShipDay(int value)
		{
			// No range check is made, so values such as 0 or 40 are stored as given.
			this.heartlandShipDay = value;
			return 0;
		}

		public int SetHeartlandShipMonth(int value)
		{
			this.heartlandShipMonth = value;
			return 0;
		}

		public int SetHeartlandSiteId(string value)
		{
			return this.heartlandSiteId.Set(value);
		}

		public int SetHeartlandSiteTrace(string value)
		{
			return this.heartlandSiteTrace.Set(value);
		}

		public int SetHeartlandTokenMapping(int value)
		{
			// The upper bound is exclusive: 0, 1 and 2 pass, and 3 throws 593.
			if (!(value >= 0 && value < 3))
			{
				throw new CodedException(593, "Invalid HeartlandTokenMapping value.  Must be 0, 1, or 2 (please see help for more information).");
			}
			this.heartlandTokenMapping = value;
			return 0;
		}

		public int SetHeartlandTokenValue(string value)
		{
			return this.heartlandTokenValue.Set(value);
		}

		public int SetHeartlandVersionNumber(string value)
		{
			return this.heartlandVersionNumber.Set(value);
		}

		public int SetLitleCustomBillingAggregate(string value)
		{
			return this.litleCustomBillingAggregate.Set(value);
		}

		public int SetMerchantPartnersLast4Digits(string value)
		{
			return this.merchantPartnersLast4Digits.Set(value);
		}

		public int SetMerchantPartnersProfileId(string value)
		{
			return this.merchantPartnersProfileId.Set(value);
		}

		public int SetMerchantPartnersReaderType(int value)
		{
			// Unlike the other range checks this one starts at 1, so 0 is rejected even though it
			// is the field's declared value.
			if (!(value >= 1 && value <= 4))
			{
				throw new CodedException(593, "MerchantPartnersReaderType must be either 1, 2, 3, or 4.");
			}
			this.merchantPartnersReaderType = value;
			return 0;
		}

		public int SetMITAESSeedId(string value)
		{
			return this.mitAESSeedId.Set(value);
		}

		public int SetMITBranchID(string value)
		{
			return this.mitBranchID.Set(value);
		}

		public int SetMITCompanyID(string value)
		{
			return this.mitCompanyID.Set(value);
		}

		public int SetMITCountry(string value)
		{
			return this.mitCountry.Set(value);
		}

		public int SetMitEncryptionAlgorithm(int value)
		{
			// Only 0 and 1 pass. Any other value throws 593 before the field is touched.
			if (!(value >= 0 && value <= 1))
			{
				throw new CodedException(593, "MITEncryptionAlgorithm must be either 0 or 1.");
			}
			this.mitEncryptionAlgorithm = value;
			return 0;
		}

		public int SetMITEncryptionKey(string value)
		{
			return this.mitEncryptionKey.Set(value);
		}

		public int SetMITRecurring(bool value)
		{
			this.mitRecurring = value;
			return 0;
		}

		public int SetMITTPOperation(string value)
		{
			return this.mitTPOperation.Set(value);
		}

		public int SetMonerisNVPAPI(bool value)
		{
			this.monerisNVPAPI = value;
			return 0;
		}

		public int SetMyVirtualMerchantTransactionType(string value)
		{
			return this.myVirtualMerchantTransactionType.Set(value);
		}

		public int SetMyVirtualMerchantUserId(string value)
		{
			return this.myVirtualMerchantUserId.Set(value);
		}

		public int SetNetbanxAccountNumber(string value)
		{
			return this.netbanxAccountNumber.Set(value);
		}

		public int SetNetBillingVersion(string value)
		{
			return this.netBillingVersion.Set(value);
		}

		public int SetOrbitalAuthReversal(bool value)
		{
			this.orbitalAuthReversal = value;
			return 0;
		}

		public int SetConnectionPassword(string value)
		{
			return this.connectionPassword.Set(value);
		}

		public int SetConnectionUsername(string value)
		{
			return this.connectionUsername.Set(value);
		}

		/// <summary>
		/// orbitalCustomerProfileOrderOverrideInd is changed as a side effect: a non-empty value (x &gt; 0) sets it to "NO", and
		/// an empty one clears it. Because this happens before orbitalCustomerProfileFromOrderInd is stored, a later
		/// SetOrbitalCustomerProfileOrderOverrideInd call is needed to override it.
		/// </summary>
		public int SetOrbitalCustomerProfileFromOrderInd(string value)
		{
			// The override indicator is written first, so any value it held before this call is
			// lost either way. For example, "A" makes it "NO", and "" clears it.
			if (base.LengthOf(value) > 0)
			{
				this.SetOrbitalCustomerProfileOrderOverrideInd("NO");
			}
			else
			{
				this.SetOrbitalCustomerProfileOrderOverrideInd("");
			}
			// The result of the override call above is discarded. The caller gets the Set result
			// of this buffer only.
			return this.orbitalCustomerProfileFromOrderInd.Set(value);
		}

		public int SetOrbitalCustomerProfileOrderOverrideInd(string value)
		{
			return this.orbitalCustomerProfileOrderOverrideInd.Set(value);
		}

		/// <summary>
		/// Both branches store the value unchanged. An empty value is stored as empty and reads
		/// back as "NULL" through GetOrbitalTxRefIdx.
		/// </summary>
		public int SetOrbitalTxRefIdx(string value)
		{
			if (base.LengthOf(value) == 0)
			{
				return this.orbitalTxRefIdx.Set(value);
			}
			else
			{
				return this.orbitalTxRefIdx.Set(value);
			}
		}

		public int SetOrbitalVoidAdjustedAmount(string value)
		{
			return this.orbitalVoidAdjustedAmount.Set(value);
		}

		public int SetPayDirectMerchantAmount(string value)
		{
			return this.payDirectMerchantAmount.Set(value);
		}

		public int SetPayDirectSettleMerchantCode(string value)
		{
			return this.payDirectSettleMerchantCode.Set(value);
		}

		public int SetPayFlowProToken(string value)
		{
			return this.payFlowProToken.Set(value);
		}

		public int SetPayJunctionUpdateAmount(bool value)
		{
			this.payJunctionUpdateAmount = value;
			return 0;
		}

		public int SetPaymentWorkSuiteClientCode(string value)
		{
			return this.paymentWorkSuiteClientCode.Set(value);
		}

		public int SetPaymentWorkSuiteLocationCode(string value)
		{
			return this.paymentWorkSuiteLocationCode.Set(value);
		}

		public int SetPaymentWorkSuiteMerchantCode(string value)
		{
			return this.paymentWorkSuiteMerchantCode.Set(value);
		}

		public int SetPayPointFreedomAPI(bool value)
		{
			this.payPointFreedomAPI = value;
			return 0;
		}

		public int SetDeveloperId(string value)
		{
			return this.developerId.Set(value);
		}

		public int SetPayvisionTransactionGuid(string value)
		{
			return this.payvisionTransactionGuid.Set(value);
		}

		public int SetRepayProcessRecurringCredit(bool value)
		{
			this.repayProcessRecurringCredit = value;
			return 0;
		}

		public int SetRepayProcessTokenCredit(bool value)
		{
			this.repayProcessTokenCredit = value;
			return 0;
		}

		public int SetPhoenixGateTokenMode(int value)
		{
			// Only 0 and 1 pass. For example, 2 throws 593 and the mode stays unchanged.
			if (!(value >= 0 && value <= 1))
			{
				throw new CodedException(593, "PhoeniXGateTokenMode must be either 0, or 1.");
			}
			this.phoenixGateTokenMode = value;
			return 0;
		}

		public int SetRepayToken(string value)
		{
			return this.repayToken.Set(value);
		}

		public int SetRepayCardInfoKey(string value)
		{
			return this.repayCardInfoKey.Set(value);
		}

		public int SetSagePayRequestToken(bool value)
		{
			this.sagePayRequestToken = value;
			return 0;
		}

		public int SetSagePayStoreToken(bool value)
		{
			this.sagePayStoreToken = value;
			return 0;
		}

		public int SetSagePayToken(string value)
		{
			return this.sagePayToken.Set(value);
		}

		public int SetSagePayUseAbort(bool value)
		{
			this.sagePayUseAbort = value;
			return 0;
		}

		public int SetWorldPayXMLSession(string value)
		{
			return this.worldPayXMLSession.Set(value);
		}

		public int SetLitleCardholderID(string value)
		{
			return this.litleCardholderID.Set(value);
		}

		public int SetTerminalCapability(string value)
		{
			return this.terminalCapability.Set(value);
		}

		public int SetBluePayKSN(string value)
		{
			return this.bluePayKSN.Set(value);
		}

		public int SetBluePayPreEncryptedTrackLength(string value)
		{
			return this.bluePayPreEncryptedTrackLength.Set(value);
		}

		public int SetTerminalType(string value)
		{
			return this.terminalType.Set(value);
		}

		public int SetTransactionType(int value)
		{
			// Accepts 0 through 7 and throws code 503, not 593, otherwise. The -1 that ResetState
			// stores cannot be set back through here.
			if (!(value >= 0 && value < 8))
			{
				throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
			}
			this.transactionType = value;
			return 0;
		}

		/// <summary>
		/// Returns every setting to its default. The base reset runs first so that the base state
		/// is in place before SetGatewayNumber(0) reads Endpoint and FieldFormats from it. The shared
		/// card, billing and ship-to objects are cleared in place rather than replaced.
		/// </summary>
		public override void ResetState()
		{
			base.ResetState();
			this.CardData.Clear();
			this.BillingAddressData.ClearFields();
			this.shippingInfo.Reset();
			// From here on the per-transaction values are cleared before the gateway is reselected
			// below.
			this.authCode.Clear();
			this.originalTransactionId.Clear();
			// Selecting gateway 0 reloads the merchant id and, unless FieldFormats slot 4 is "NULL",
			// the currency code. transactionAmount is cleared afterwards, which removes the
			// currency this call may have written.
			this.SetGatewayNumber(0);
			// These buffers are cleared after SetGatewayNumber(0), so nothing that call might
			// write into them survives.
			this.invoiceNumber.Clear();
			this.level2Aggregate.Clear();
			this.level3Aggregate.Clear();
			// Written directly instead of through SetTestMode, so gateway 0's test support is
			// never consulted during a reset.
			this.testMode = false;
			this.transactionAmount.Clear();
			this.transactionDesc.Clear();
			this.transactionId.Clear();
			// Reset in place keeps the same objects reachable through GetResponse and the level 2
			// and 3 fields.
			this.response.Reset();
			this.level2Data.Reset();
			this.lineItems.Reset();
			// This is the only flag that ResetState turns on; every other bool here is set to
			// false.
			this.allowPartialAuth = true;
			this.applePayData.Clear();
			this.cardholderPresentCode.Clear();
			this.authenticationStatus.Clear();
			this.cardIssueNumber.Clear();
			this.cardStartMonth.Clear();
			this.cardStartYear.Clear();
			this.cavv.Clear();
			this.cavvResponse.Clear();
			this.convenienceFee.Clear();
			this.dynamicDescriptor.Clear();
			this.eci.Clear();
			this.merchantCode.Clear();
			this.customHeaders.Clear();
			this.userId.Clear();
			this.xid.Clear();
			this.authNetSplitTenderId.Clear();
			this.authNetCIMProfileId.Clear();
			this.authNetCIMPaymentProfileId.Clear();
			this.authNetCIMShippingAddressId.Clear();
			this.barclayKeepTransactionOpen = false;
			this.bluePayKSN.Clear();
			this.bluePayPreEncryptedTrackLength.Clear();
			this.cyberSourceAuthToken.Clear();
			this.cyberSourceProfileID.Clear();
			// This flag has no getter or setter here; ResetState is the only code in this class
			// that writes it.
			this.isReversal = false;
			this.cyberSourceXMLEscape = false;
			this.dataCash3DSCardholderRegistered.Clear();
			this.dataCashAuthOnlyFinality.Clear();
			this.dataCashExtendedPolicyAggregate.Clear();
			// Numeric settings go back to the low end of their setter ranges, except
			// merchantPartnersReaderType, which goes to 1.
			this.exPayRequest = 0;
			this.adyenShopperInteraction = 0;
			this.fdmsCurrentBalance.Clear();
			this.fdmsGiftCardTransactionType = 0;
			this.fdmsKeyID.Clear();
			this.fdmsProcessGiftCard = false;
			this.fdmsTransArmorToken.Clear();
			this.globalIrisRefundPassword.Clear();
			// Like isReversal, this flag is written only here within this class.
			this.payrollCreateTokenPending = false;
			this.globalPayrollToken.Clear();
			this.goEMerchantUseGatewayId = false;
			this.heartlandDeveloperId.Clear();
			this.heartlandDeviceId.Clear();
			this.heartlandLicenseId.Clear();
			this.heartlandReversalAmount.Clear();
			this.heartlandShipDay = 0;
			this.heartlandShipMonth = 0;
			this.heartlandSiteId.Clear();
			this.heartlandSiteTrace.Clear();
			this.heartlandTokenMapping = 0;
			this.heartlandTokenValue.Clear();
			this.heartlandVersionNumber.Clear();
			this.litleCustomBillingAggregate.Clear();
			this.merchantPartnersLast4Digits.Clear();
			this.merchantPartnersProfileId.Clear();
			// This is 1 rather than 0 so the field matches the 1 to 4 range that
			// SetMerchantPartnersReaderType enforces.
			this.merchantPartnersReaderType = 1;
			this.mitAESSeedId.Clear();
			this.mitBranchID.Clear();
			this.mitCompanyID.Clear();
			this.mitCountry.Clear();
			this.mitEncryptionAlgorithm = 0;
			this.mitEncryptionKey.Clear();
			this.mitRecurring = false;
			this.mitTPOperation.Clear();
			this.monerisNVPAPI = false;
			this.myVirtualMerchantTransactionType.Clear();
			this.myVirtualMerchantUserId.Clear();
			this.netbanxAccountNumber.Clear();
			// This gets a non-empty default instead of being cleared, so GetNetBillingVersion
			// returns "1" after a reset.
			this.netBillingVersion.Set("1");
			this.orbitalAuthReversal = false;
			this.connectionPassword.Clear();
			this.connectionUsername.Clear();
			this.orbitalCustomerProfileFromOrderInd.Clear();
			// Both Orbital profile indicators are cleared directly, skipping the side effect that
			// SetOrbitalCustomerProfileFromOrderInd has on the override indicator.
			this.orbitalCustomerProfileOrderOverrideInd.Clear();
			// The "NULL" text is the default marker that GetOrbitalTxRefIdx also reports for an empty
			// value.
			this.orbitalTxRefIdx.Set("NULL");
			this.orbitalVoidAdjustedAmount.Clear();
			this.payDirectMerchantAmount.Clear();
			this.payDirectSettleMerchantCode.Clear();
			this.payFlowProToken.Clear();
			// inquiryMode, payFlowProUpload and addingPurchaseCardData have no accessors here and
			// are reset only by this method.
			this.inquiryMode = false;
			this.payFlowProUpload = false;
			this.payJunctionUpdateAmount = false;
			this.paymentWorkSuiteClientCode.Clear();
			this.paymentWorkSuiteLocationCode.Clear();
			this.paymentWorkSuiteMerchantCode.Clear();
			this.payPointFreedomAPI = false;
			this.addingPurchaseCardData = false;
			this.developerId.Set("YOUR_DEVELOPER_ID");
			this.payvisionTransactionGuid.Clear();
			this.repayProcessRecurringCredit = false;
			this.repayProcessTokenCredit = false;
			this.repayToken.Clear();
			this.repayCardInfoKey.Clear();
			this.phoenixGateTokenMode = 0;
			this.sagePayRequestToken = false;
			this.sagePayStoreToken = false;
			this.sagePayToken.Clear();
			// sagePayTokenMode has no accessor in this class, and ResetState sets it to 0.
			this.sagePayTokenMode = 0;
			this.sagePayUseAbort = false;
			this.worldPayXMLSession.Clear();
			this.CardPresent = false;
			// -1 means no transaction type is chosen. SetTransactionType cannot produce it, since
			// that setter only accepts 0 to 7.
			this.transactionType = -1;
			// CardPresent (the setting) and isRetail (set by the Retail component) are both reset.
			this.isRetail = false;
			// Clears the base collection last. lastOptions and requestXml are left untouched by
			// the whole reset.
			this.SpecialFields.Clear();
		}
	}
}
