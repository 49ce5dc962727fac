/*
 * Holds the settings and nested objects for one payment-gateway request on top of GatewayFieldMap.
 * Text options are kept in TextBuffer objects, integer selectors and flags are plain fields, and
 * the card, customer, bank account, schedule, shipping, subscription and response data are held as
 * whole objects. Each option has a getter and a setter. String setters pass the value to
 * TextBuffer.Set and return its result. Integer setters check the value's range and throw
 * CodedException before storing anything, then return 0. The constructor turns on SSL, keeps an
 * error sink if one was passed, and calls ResetState, which clears the base state, reconfigures
 * gateway 0 and restores every option to its default.
 */
using System;
using PaymentGateway;

#pragma warning disable 0219

namespace PaymentGateway {
internal sealed partial class GatewayClient : GatewayFieldMap {

	/// <summary>
	/// Stays null unless the first constructor argument implements IProxyErrorEvents. While it is
	/// null, FireError drops every error it receives.
	/// </summary>
	private IProxyErrorEvents errorSink = null;


	/// <summary>
	/// Limited to 0 through 7 by SetECheckPaymentType, and set back to 0 by ResetState.
	/// </summary>
	private int eCheckPaymentType;




	/// <summary>
	/// SetBankAccount replaces this object outright. ResetState calls Reset on whichever object the
	/// field holds at that moment.
	/// </summary>
	private AccountInfo bankAccount = new AccountInfo();




	/// <summary>
	/// Declared as CardData, but GetCard returns it as CardCore. SetCard never stores its argument
	/// directly; it builds a new CardData from it.
	/// </summary>
	private CardData card = new CardData();




	/// <summary>
	/// SetCustomer replaces this object. ResetState empties it through ClearFields instead of
	/// creating a new one.
	/// </summary>
	private CustomerAggregate customer = new CustomerAggregate();

	private TextBuffer checkNumber = new TextBuffer();

	private TextBuffer eci = new TextBuffer();

	private TextBuffer subscriptionId = new TextBuffer();

	private TextBuffer invoiceNumber = new TextBuffer();




	private RequestOptions paymentSchedule = new RequestOptions();


	/// <summary>
	/// No setter exists for this object. It is only read through GetResponse and emptied by Reset
	/// in ResetState.
	/// </summary>
	private ItemDetails response = new ItemDetails();


	private ShipToAddress shippingInfo = new ShipToAddress();


	private TextBuffer subscriptionDesc = new TextBuffer();

	private TextBuffer subscriptionName = new TextBuffer();


	private OrderContext subscriptionDetails = new OrderContext();


	private TextBuffer transactionAmount = new TextBuffer();

	private TextBuffer transactionId = new TextBuffer();




	private TextBuffer cardholderPresentCode = new TextBuffer();

	private TextBuffer cardIssueNumber = new TextBuffer();

	private TextBuffer cardStartMonth = new TextBuffer();

	private TextBuffer cardStartYear = new TextBuffer();


	private bool testMode;


	private TextBuffer companyName = new TextBuffer();

	private TextBuffer convenienceFee = new TextBuffer();

	private TextBuffer customerPassword = new TextBuffer();

	private TextBuffer customerUsername = new TextBuffer();


	private TextBuffer dateFormat = new TextBuffer();

	private TextBuffer licenseNumber = new TextBuffer();

	private TextBuffer licenseState = new TextBuffer();


	private TextBuffer licenseDOB = new TextBuffer();

	private TextBuffer merchantCode = new TextBuffer();


	private bool cardPresent;


	private TextBuffer configuredOtherHeaders = new TextBuffer();

	private TextBuffer terminalCapability = new TextBuffer();

	private TextBuffer terminalType = new TextBuffer();

	private TextBuffer taxId = new TextBuffer();


	/// <summary>
	/// Limited to 0, 1 or 2 by its setter. Any other value throws error 593 and leaves the field
	/// unchanged.
	/// </summary>
	private int authNetCIMRequestType;


	private TextBuffer authNetCIMPaymentProfileId = new TextBuffer();


	/// <summary>
	/// Stored without any range check. ResetState sets it to 0, while the matching index below
	/// defaults to 1.
	/// </summary>
	private int authNetCIMPaymentProfileCount;


	/// <summary>
	/// Starts at 1 after ResetState, not 0. Its setter accepts any int, including zero and negative
	/// values.
	/// </summary>
	private int authNetCIMPaymentProfileIndex;


	private bool checkRoutingNumber;




	private TextBuffer authNetCIMShippingAddressId = new TextBuffer();

	private TextBuffer beanstreamUsername = new TextBuffer();

	private TextBuffer ewayCustomerID = new TextBuffer();

	private TextBuffer ewayInitialDate = new TextBuffer();

	private TextBuffer litleCardholderID = new TextBuffer();

	private TextBuffer litleSubscriptionAggregate = new TextBuffer();

	private TextBuffer litleTrialFrequency = new TextBuffer();

	private TextBuffer merchantPartnersLast4Digits = new TextBuffer();

	private TextBuffer myVirtualMerchantUserId = new TextBuffer();

	private TextBuffer netBillingVersion = new TextBuffer();

	private TextBuffer orbitalConnectionPassword = new TextBuffer();

	private TextBuffer orbitalConnectionUsername = new TextBuffer();

	private TextBuffer orbitalCustomerProfileFromOrderInd = new TextBuffer();

	private TextBuffer orbitalCustomerProfileOrderOverrideInd = new TextBuffer();

	private TextBuffer paymentWorkSuiteClientCode = new TextBuffer();

	private TextBuffer paymentWorkSuiteLocationCode = new TextBuffer();

	private TextBuffer paymentWorkSuiteMerchantCode = new TextBuffer();

	private TextBuffer payTraceIntegratorID = new TextBuffer();


	/// <summary>
	/// Like the payment-profile count above, this is unchecked on set and reset to 0.
	/// </summary>
	private int authNetCIMShippingAddressCount;


	/// <summary>
	/// Reset to 1, like the payment-profile index. Its setter does no range check.
	/// </summary>
	private int authNetCIMShippingAddressIndex;

	private TextBuffer authNetShipToCompany = new TextBuffer();


	private bool cyberSourceXMLEscape;




	private TextBuffer phoeniXGateToken = new TextBuffer();

	private TextBuffer phoeniXGateCardInfoKey = new TextBuffer();

	private TextBuffer phoeniXGateCustomerKey = new TextBuffer();

	private TextBuffer phoeniXGateCheckInfoKey = new TextBuffer();

	private TextBuffer phoeniXGateContractId = new TextBuffer();

	private TextBuffer phoeniXGateContractKey = new TextBuffer();

	private TextBuffer phoeniXGateNextBillingDate = new TextBuffer();

	private TextBuffer phoeniXGateNumberOfDays = new TextBuffer();

	private TextBuffer planetPaymentFrequencyDate = new TextBuffer();

	private TextBuffer planetPaymentFrequencyDay = new TextBuffer();

	private TextBuffer planetPaymentFrequencyMonth = new TextBuffer();


	private int ewayTransactionType;


	private bool firstDataPayPointAgreedToTerms;


	private int firstDataPayPointTransactionType;




	private int goToBillingTransactionType;

	private int litleTransactionType;

	private int merchantPartnersReaderType;

	private int paymentWorkSuiteTransactionType;

	private int payTraceTransactionType;

	private int phoeniXGateRequestType;

	private int phoeniXGateCustomerStatus;

	private int phoeniXGatePaymentType;


	private int phoeniXGateTokenMode;

	private int qbmsTransactionType;

	/// <summary>
	/// Its setter accepts only 0 through 3, but ResetState sets it to -1. Until SetTransactionKind
	/// succeeds, it holds a value no setter can produce.
	/// </summary>
	private int transactionKind;

	/// <summary>
	/// Public and overwritten by every OnStatusLine call, so it holds only the most recent status
	/// line.
	/// </summary>
	public TextBuffer lastStatusText = new TextBuffer();


	/// <summary>
	/// The two arguments are passed unchanged to the base constructor. Only the first is also
	/// checked for the error-sink interface.
	/// </summary>
	public GatewayClient(object ab,object ae):base(ab,ae)
	{
		// SSL is turned on before ResetState runs.
		sslEnabled = true;
		// The pattern check means a first argument that lacks the interface is not an error;
		// errors are then simply not forwarded anywhere.
		if (ab is IProxyErrorEvents) {
			errorSink = (IProxyErrorEvents)ab;
		}


		// Any CodedException thrown during the reset is swallowed, so construction still
		// completes. For example, if SetGatewayNumber(0) threw, every step after it would be
		// skipped. transactionKind would then stay 0 from its default initializer instead of -1,
		// and dateFormat would stay empty instead of "MM/dd/yyyy".
		try {ResetState();} 
		catch(CodedException) {}
	}
	/// <summary>
	/// The bool array argument is ignored. Each call replaces the stored text rather than adding to
	/// it.
	/// </summary>
	public override void OnStatusLine(string ab,  bool[]ae)
	{
		lastStatusText.Set(ab);
	}
	/// <summary>
	/// Forwards the code and message unchanged when a sink exists. With no sink the error is lost,
	/// and no exception is raised here.
	/// </summary>
	public override void FireError(int ab,  string ae)
	{
		if (errorSink != null) errorSink.FireError(ab,ae);
	}


	public override void OnSetCookie(string ab,  string ae,  string al,  string ar,  string @as,  bool av) {
		// Only the first two arguments reach SetCookie; the rest are ignored. Any CodedException from SetCookie is
		// swallowed, so the caller gets no failure signal from this call.
		try { SetCookie(ab,ae); } catch(CodedException) {}
	}


	public int GetECheckPaymentType()
	{
		return eCheckPaymentType;
	}

	public string GetSubscriptionId()
	{
		return subscriptionId.GetText();
	}

	public string GetInvoiceNumber()
	{
		return this.invoiceNumber.GetText();
	}

	public string GetSubscriptionDesc()
	{
		return subscriptionDesc.GetText();
	}

	public string GetSubscriptionName()
	{
		return subscriptionName.GetText();
	}

	public bool GetTestMode()
	{
		// This is the flag guarded by the check in SetTestMode.
		return this.testMode;
	}

	public string GetTransactionAmount()
	{
		return transactionAmount.GetText();
	}

	public string GetTransactionId()
	{
		return this.transactionId.GetText();
	}

	/// <summary>
	/// Returns the CardData built by SetCard or created at construction, typed as CardCore.
	/// </summary>
	public CardCore GetCard()
	{
		return card;
	}

	public CustomerAggregate GetCustomer()
	{
		return customer;
	}

	public AccountInfo GetBankAccount()
	{
		return bankAccount;
	}

	public RequestOptions GetPaymentSchedule()
	{
		return paymentSchedule;
	}

	public OrderContext GetSubscriptionDetails()
	{
		return subscriptionDetails;
	}

	public ItemDetails GetResponse()
	{
		return response;
	}

	public ShipToAddress GetShippingInfo()
	{
		return shippingInfo;
	}

	public string GetCardholderPresentCode()
	{
		return cardholderPresentCode.GetText();
	}

	public string GetCardIssueNumber()
	{
		return cardIssueNumber.GetText();
	}

	public string GetCardStartMonth()
	{
		return cardStartMonth.GetText();
	}

	public string GetCardStartYear()
	{
		return cardStartYear.GetText();
	}

	public bool GetCheckRoutingNumber()
	{
		return checkRoutingNumber;
	}

	public string GetCompanyName()
	{
		return companyName.GetText();
	}

	public string GetConvenienceFee()
	{
		return convenienceFee.GetText();
	}

	public string GetCustomerPassword()
	{
		return customerPassword.GetText();
	}

	public string GetCustomerUsername()
	{
		return customerUsername.GetText();
	}

	public string GetDateFormat()
	{
		return dateFormat.GetText();
	}

	public string GetCheckNumber()
	{
		return checkNumber.GetText();
	}

	public string GetECI()
	{
		return eci.GetText();
	}

	public string GetLicenseDOB()
	{
		return this.licenseDOB.GetText();
	}

	public string GetLicenseNumber()
	{
		return licenseNumber.GetText();
	}

	public string GetLicenseState()
	{
		return licenseState.GetText();
	}

	public string GetMerchantCode()
	{
		return merchantCode.GetText();
	}

	public string GetConfiguredOtherHeaders()
	{
		return configuredOtherHeaders.GetText();
	}

	public string GetTerminalCapability()
	{
		return terminalCapability.GetText();
	}

	public string GetTerminalType()
	{
		return terminalType.GetText();
	}

	public string GetTaxId()
	{
		return taxId.GetText();
	}

	public int GetAuthNetCIMRequestType()
	{
		return authNetCIMRequestType;
	}

	public string GetAuthNetCIMPaymentProfileId()
	{
		return authNetCIMPaymentProfileId.GetText();
	}

	public int GetAuthNetCIMPaymentProfileCount()
	{
		return authNetCIMPaymentProfileCount;
	}

	public int GetAuthNetCIMPaymentProfileIndex()
	{
		return authNetCIMPaymentProfileIndex;
	}

	public string GetAuthNetShipToCompany()
	{
		return this.authNetShipToCompany.GetText();
	}

	public string GetAuthNetCIMShippingAddressId()
	{
		return this.authNetCIMShippingAddressId.GetText();
	}

	public int GetAuthNetCIMShippingAddressCount()
	{
		return this.authNetCIMShippingAddressCount;
	}

	public int GetAuthNetCIMShippingAddressIndex()
	{
		return authNetCIMShippingAddressIndex;
	}

	public string GetBeanstreamUsername()
	{
		return this.beanstreamUsername.GetText();
	}

	public bool GetCyberSourceXMLEscape()
	{
		return cyberSourceXMLEscape;
	}

	public string GetEwayCustomerID()
	{
		return this.ewayCustomerID.GetText();
	}

	public string GetEwayInitialDate()
	{
		return ewayInitialDate.GetText();
	}

	public int GetEwayTransactionType()
	{
		return this.ewayTransactionType;
	}

	public bool GetFirstDataPayPointAgreedToTerms()
	{
		return firstDataPayPointAgreedToTerms;
	}

	public int GetFirstDataPayPointTransactionType()
	{
		return firstDataPayPointTransactionType;
	}

	public int GetGoToBillingTransactionType()
	{
		return goToBillingTransactionType;
	}

	public string GetLitleCardholderID()
	{
		return this.litleCardholderID.GetText();
	}

	public string GetLitleSubscriptionAggregate()
	{
		return litleSubscriptionAggregate.GetText();
	}

	public int GetLitleTransactionType()
	{
		return litleTransactionType;
	}

	public string GetLitleTrialFrequency()
	{
		return this.litleTrialFrequency.GetText();
	}

	public string GetMerchantPartnersLast4Digits()
	{
		return this.merchantPartnersLast4Digits.GetText();
	}

	public int GetMerchantPartnersReaderType()
	{
		return merchantPartnersReaderType;
	}

	public string GetMyVirtualMerchantUserId()
	{
		return this.myVirtualMerchantUserId.GetText();
	}

	public string GetNetBillingVersion()
	{
		return netBillingVersion.GetText();
	}

	public string GetOrbitalConnectionPassword()
	{
		return this.orbitalConnectionPassword.GetText();
	}

	public string GetOrbitalConnectionUsername()
	{
		return orbitalConnectionUsername.GetText();
	}

	public string GetOrbitalCustomerProfileFromOrderInd()
	{
		return orbitalCustomerProfileFromOrderInd.GetText();
	}

	public string GetOrbitalCustomerProfileOrderOverrideInd()
	{
		return orbitalCustomerProfileOrderOverrideInd.GetText();
	}

	public string GetPaymentWorkSuiteClientCode()
	{
		return this.paymentWorkSuiteClientCode.GetText();
	}

	public string GetPaymentWorkSuiteLocationCode()
	{
		return paymentWorkSuiteLocationCode.GetText();
	}

	public string GetPaymentWorkSuiteMerchantCode()
	{
		return paymentWorkSuiteMerchantCode.GetText();
	}

	public int GetPaymentWorkSuiteTransactionType()
	{
		return paymentWorkSuiteTransactionType;
	}

	public string GetPayTraceIntegratorID()
	{
		return this.payTraceIntegratorID.GetText();
	}

	public int GetPayTraceTransactionType()
	{
		return payTraceTransactionType;
	}

	public int GetPhoeniXGateRequestType()
	{
		return phoeniXGateRequestType;
	}

	public int GetPhoeniXGateCustomerStatus()
	{
		return phoeniXGateCustomerStatus;
	}

	public int GetPhoeniXGatePaymentType()
	{
		return phoeniXGatePaymentType;
	}

	public int GetPhoeniXGateTokenMode()
	{
		return phoeniXGateTokenMode;
	}

	public string GetPhoeniXGateToken()
	{
		return this.phoeniXGateToken.GetText();
	}

	public string GetPhoeniXGateCardInfoKey()
	{
		return phoeniXGateCardInfoKey.GetText();
	}

	public string GetPhoeniXGateCustomerKey()
	{
		return phoeniXGateCustomerKey.GetText();
	}

	public string GetPhoeniXGateCheckInfoKey()
	{
		return phoeniXGateCheckInfoKey.GetText();
	}

	public string GetPhoeniXGateContractId()
	{
		return phoeniXGateContractId.GetText();
	}

	public string GetPhoeniXGateContractKey()
	{
		return this.phoeniXGateContractKey.GetText();
	}

	public string GetPhoeniXGateNextBillingDate()
	{
		return this.phoeniXGateNextBillingDate.GetText();
	}

	public string GetPhoeniXGateNumberOfDays()
	{
		return this.phoeniXGateNumberOfDays.GetText();
	}

	public string GetPlanetPaymentFrequencyDate()
	{
		return this.planetPaymentFrequencyDate.GetText();
	}

	public string GetPlanetPaymentFrequencyDay()
	{
		return this.planetPaymentFrequencyDay.GetText();
	}

	public string GetPlanetPaymentFrequencyMonth()
	{
		return this.planetPaymentFrequencyMonth.GetText();
	}

	public int GetQBMSTransactionType()
	{
		return qbmsTransactionType;
	}

	public int GetTransactionKind()
	{
		return transactionKind;
	}

	/// <summary>
	/// Always returns 0 when it completes. A CodedException from ConfigureGatewayFields is not
	/// caught here and propagates to the caller; inside the constructor it ends the reset early.
	/// </summary>
	public override int SetGatewayNumber(int ab) {
		int ae = 0;
		ConfigureGatewayFields(ab);
		// After ConfigureGatewayFields, item 4 of DateFormats is passed to the base SetCurrencyCode,
		// unless it compares equal to "NULL".
		if (CompareOrdinal(DateFormats.GetItemText(4),"NULL") != 0) base.SetCurrencyCode(DateFormats.GetItemText(4));
		return ae;
	}

	/// <summary>
	/// The upper bound is exclusive. A value of 7 is stored; 8 or -1 throws error 503 and the
	/// previous value is kept.
	/// </summary>
	public int SetECheckPaymentType(int ab) {
		if(!(ab >= 0 && ab < 8)) throw new CodedException(503, "Invalid ECheck Payment Type (Please see help file for valid values).");
		eCheckPaymentType = ab;
		return 0;
	}

	/// <summary>
	/// Fills the same buffer that GetSubscriptionId returns.
	/// </summary>
	public int SetSubscriptionId(string ab) {
		return subscriptionId.Set(ab);
	}

	/// <summary>
	/// Fills the same buffer that GetInvoiceNumber returns.
	/// </summary>
	public int SetInvoiceNumber(string ab) {
		return this.invoiceNumber.Set(ab);
	}

	public int SetSubscriptionDesc(string ab) {
		return subscriptionDesc.Set(ab);
	}

	/// <summary>
	/// Writes subscriptionName, which is the value GetSubscriptionName returns.
	/// </summary>
	public int SetSubscriptionName(string ab) {
		return subscriptionName.Set(ab);
	}

	/// <summary>
	/// For example, SetTestMode(true) with RequestFields item 62 equal to "NULL" fails at the first
	/// half of the &amp;&amp; test. TestModeValues is then never consulted, and error 511 is
	/// thrown.
	/// </summary>
	public int SetTestMode(bool ab) {
		// Turning test mode off is always accepted. Turning it on needs item 62 of RequestFields
		// to differ from "NULL" and TestModeValues.GetCount() to be nonzero; otherwise error 511
		// is thrown and the flag is left unchanged.
		if(!(!ab || CompareOrdinal(RequestFields.GetItemText(62),"NULL") != 0 && TestModeValues.GetCount() != 0)) throw new CodedException(511, "This gateway does not support TestMode.");
		testMode = ab;
		return 0;
	}

	public int SetTransactionAmount(string ab) {
		return transactionAmount.Set(ab);
	}

	public int SetTransactionId(string ab) {
		return this.transactionId.Set(ab);
	}

	/// <summary>
	/// The caller's CardCore is passed to the CardData constructor, and the field is pointed at the
	/// result. The object previously held in card is no longer referenced by this class.
	/// </summary>
	public void SetCard(CardCore ab) {
		card = new CardData(ab);
	}

	/// <summary>
	/// Unlike SetCard, this and the next three setters store the argument as given, with no
	/// wrapping and no validation.
	/// </summary>
	public void SetCustomer(CustomerAggregate ab) {
		customer = ab;
	}

	public void SetBankAccount(AccountInfo ab) {
		bankAccount = ab;
	}

	public void SetPaymentSchedule(RequestOptions ab) {
		paymentSchedule = ab;
	}

	public void SetShippingInfo(ShipToAddress ab) {
		shippingInfo = ab;
	}

	public int SetCardholderPresentCode(string ab) {
		return cardholderPresentCode.Set(ab);
	}

	public int SetCardIssueNumber(string ab) {
		return cardIssueNumber.Set(ab);
	}

	public int SetCardStartMonth(string ab) {
		return cardStartMonth.Set(ab);
	}

	public int SetCardStartYear(string ab) {
		return cardStartYear.Set(ab);
	}

	/// <summary>
	/// No check is made here. The flag is stored as given and reset to false by ResetState.
	/// </summary>
	public int SetCheckRoutingNumber(bool ab) {
		checkRoutingNumber = ab;
		return 0;
	}

	public int SetCompanyName(string ab) {
		return companyName.Set(ab);
	}

	public int SetConvenienceFee(string ab) {
		return convenienceFee.Set(ab);
	}

	public int SetCustomerPassword(string ab) {
		return customerPassword.Set(ab);
	}

	public int SetCustomerUsername(string ab) {
		return customerUsername.Set(ab);
	}

	public int SetDateFormat(string ab) {
		return dateFormat.Set(ab);
	}

	public int SetCheckNumber(string ab) {
		return checkNumber.Set(ab);
	}

	public int SetECI(string ab) {
		return eci.Set(ab);
	}

	public int SetLicenseDOB(string ab) {
		return this.licenseDOB.Set(ab);
	}

	public int SetLicenseNumber(string ab) {
		return licenseNumber.Set(ab);
	}

	public int SetLicenseState(string ab) {
		return licenseState.Set(ab);
	}

	public int SetMerchantCode(string ab) {
		return merchantCode.Set(ab);
	}

	public int SetConfiguredOtherHeaders(string ab) {
		return configuredOtherHeaders.Set(ab);
	}

	public int SetTerminalCapability(string ab) {
		return terminalCapability.Set(ab);
	}

	public int SetTerminalType(string ab) {
		return terminalType.Set(ab);
	}

	public int SetTaxId(string ab) {
		return taxId.Set(ab);
	}

	public int SetAuthNetCIMRequestType(int ab) {
		if(!(ab >= 0 && ab <= 2)) throw new CodedException(593, "AuthNetCIMRequestType must be either 0, 1, or 2.");
		authNetCIMRequestType = ab;
		return 0;
	}

	public int SetAuthNetCIMPaymentProfileId(string ab) {
		return authNetCIMPaymentProfileId.Set(ab);
	}

	public int SetAuthNetCIMPaymentProfileCount(int ab) {
		authNetCIMPaymentProfileCount = ab;
		return 0;
	}

	public int SetAuthNetCIMPaymentProfileIndex(int ab) {
		authNetCIMPaymentProfileIndex = ab;
		return 0;
	}

	public int SetAuthNetShipToCompany(string ab) {
		return this.authNetShipToCompany.Set(ab);
	}

	public int SetAuthNetCIMShippingAddressId(string ab) {
		return this.authNetCIMShippingAddressId.Set(ab);
	}

	public int SetAuthNetCIMShippingAddressCount(int ab) {
		authNetCIMShippingAddressCount = ab;
		return 0;
	}

	public int SetAuthNetCIMShippingAddressIndex(int ab) {
		authNetCIMShippingAddressIndex = ab;
		return 0;
	}

	public int SetBeanstreamUsername(string ab) {
		return this.beanstreamUsername.Set(ab);
	}

	public int SetCyberSourceXMLEscape(bool ab) {
		cyberSourceXMLEscape = ab;
		return 0;
	}

	public int SetEwayCustomerID(string ab) {
		return this.ewayCustomerID.Set(ab);
	}

	public int SetEwayInitialDate(string ab) {
		return ewayInitialDate.Set(ab);
	}

	/// <summary>
	/// This and the other two-value selectors below follow one rule: only 0 or 1 is stored, and
	/// anything else throws error 593 with the field unchanged.
	/// </summary>
	public int SetEwayTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "EwayTransactionType must be either 0 or 1.");
		ewayTransactionType = ab;
		return 0;
	}

	public int SetFirstDataPayPointAgreedToTerms(bool ab) {
		firstDataPayPointAgreedToTerms = ab;
		return 0;
	}

	public int SetFirstDataPayPointTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "FirstDataPayPointTransactionType must be either 0 or 1.");
		firstDataPayPointTransactionType = ab;
		return 0;
	}

	public int SetGoToBillingTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 2)) throw new CodedException(593, "GoToBillingTransactionType must be either 0, 1 or 2.");
		goToBillingTransactionType = ab;
		return 0;
	}

	public int SetLitleCardholderID(string ab) {
		return this.litleCardholderID.Set(ab);
	}

	public int SetLitleSubscriptionAggregate(string ab) {
		return litleSubscriptionAggregate.Set(ab);
	}

	public int SetLitleTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "LitleTransactionType must be either 0 or 1.");
		litleTransactionType = ab;
		return 0;
	}

	public int SetLitleTrialFrequency(string ab) {
		return this.litleTrialFrequency.Set(ab);
	}

	public int SetMerchantPartnersLast4Digits(string ab) {
		return this.merchantPartnersLast4Digits.Set(ab);
	}

	/// <summary>
	/// This is the one selector whose valid range starts at 1. Passing 0 throws error 593, which is
	/// why ResetState writes 1 directly instead of 0.
	/// </summary>
	public int SetMerchantPartnersReaderType(int ab) {
		if(!(ab >= 1 && ab <= 4)) throw new CodedException(593, "MerchantPartnersReaderType must be either 1, 2, 3, or 4.");
		merchantPartnersReaderType = ab;
		return 0;
	}

	public int SetMyVirtualMerchantUserId(string ab) {
		return this.myVirtualMerchantUserId.Set(ab);
	}

	public int SetNetBillingVersion(string ab) {
		return netBillingVersion.Set(ab);
	}

	public int SetOrbitalConnectionPassword(string ab) {
		return this.orbitalConnectionPassword.Set(ab);
	}

	public int SetOrbitalConnectionUsername(string ab) {
		return orbitalConnectionUsername.Set(ab);
	}

	/// <summary>
	/// The results of the two override-indicator calls are discarded. Only the result of storing
	/// the option itself is returned.
	/// </summary>
	public int SetOrbitalCustomerProfileFromOrderInd(string ab) {
		// The OrbitalCustomerProfileOrderOverrideInd is rewritten before the option is stored. When
		// LengthOf(ab) is positive it becomes "NO", otherwise it is emptied, so setting the option
		// replaces any OrbitalCustomerProfileOrderOverrideInd set earlier.
		if (LengthOf(ab) > 0) SetOrbitalCustomerProfileOrderOverrideInd("NO"); else SetOrbitalCustomerProfileOrderOverrideInd("");
		return orbitalCustomerProfileFromOrderInd.Set(ab);
	}

	public int SetOrbitalCustomerProfileOrderOverrideInd(string ab) {
		return orbitalCustomerProfileOrderOverrideInd.Set(ab);
	}

	public int SetPaymentWorkSuiteClientCode(string ab) {
		return this.paymentWorkSuiteClientCode.Set(ab);
	}

	public int SetPaymentWorkSuiteLocationCode(string ab) {
		return paymentWorkSuiteLocationCode.Set(ab);
	}

	public int SetPaymentWorkSuiteMerchantCode(string ab) {
		return paymentWorkSuiteMerchantCode.Set(ab);
	}

	public int SetPaymentWorkSuiteTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PaymentWorkSuiteTransactionType must be either 0 or 1.");
		paymentWorkSuiteTransactionType = ab;
		return 0;
	}

	public int SetPayTraceIntegratorID(string ab) {
		return this.payTraceIntegratorID.Set(ab);
	}

	public int SetPayTraceTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PayTraceTransactionType must be either 0 or 1.");
		payTraceTransactionType = ab;
		return 0;
	}

	public int SetPhoeniXGateCustomerStatus(int ab) {
		if(!(ab >= 0 && ab <= 5)) throw new CodedException(593, "PhoeniXGateCustomerStatus must be either 0, 1, 2, or 3.");
		phoeniXGateCustomerStatus = ab;
		return 0;
	}

	public int SetPhoeniXGatePaymentType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PhoeniXGatePaymentType must be either 0, or 1.");
		phoeniXGatePaymentType = ab;
		return 0;
	}

	public int SetPhoeniXGateRequestType(int ab) {
		if(!(ab >= 0 && ab <= 5)) throw new CodedException(593, "PhoeniXGateRequestType must be either 0, 1, 2, 3, 4, or 5.");
		phoeniXGateRequestType = ab;
		return 0;
	}

	public int SetPhoeniXGateTokenMode(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PhoeniXGateTokenMode must be either 0, or 1.");
		phoeniXGateTokenMode = ab;
		return 0;
	}

	public int SetPhoeniXGateToken(string ab) {
		return this.phoeniXGateToken.Set(ab);
	}

	public int SetPhoeniXGateCardInfoKey(string ab) {
		return phoeniXGateCardInfoKey.Set(ab);
	}

	public int SetPhoeniXGateCustomerKey(string ab) {
		return phoeniXGateCustomerKey.Set(ab);
	}

	public int SetPhoeniXGateCheckInfoKey(string ab) {
		return phoeniXGateCheckInfoKey.Set(ab);
	}

	public int SetPhoeniXGateContractId(string ab) {
		return phoeniXGateContractId.Set(ab);
	}

	public int SetPhoeniXGateContractKey(string ab) {
		return this.phoeniXGateContractKey.Set(ab);
	}

	public int SetPhoeniXGateNextBillingDate(string ab) {
		return this.phoeniXGateNextBillingDate.Set(ab);
	}

	public int SetPhoeniXGateNumberOfDays(string ab) {
		return this.phoeniXGateNumberOfDays.Set(ab);
	}

	public int SetPlanetPaymentFrequencyDate(string ab) {
		return this.planetPaymentFrequencyDate.Set(ab);
	}

	public int SetPlanetPaymentFrequencyDay(string ab) {
		return this.planetPaymentFrequencyDay.Set(ab);
	}

	public int SetPlanetPaymentFrequencyMonth(string ab) {
		return this.planetPaymentFrequencyMonth.Set(ab);
	}

	public int SetQBMSTransactionType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "QBMSTransactionType must be either 0 or 1.");
		qbmsTransactionType = ab;
		return 0;
	}

	/// <summary>
	/// Like SetECheckPaymentType, this uses an exclusive bound and error 503. So 3 is accepted and
	/// 4 throws.
	/// </summary>
	public int SetTransactionKind(int ab) {
		if(!(ab >= 0 && ab < 4)) throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
		transactionKind = ab;
		return 0;
	}

	/// <summary>
	/// The base state is reset first, then the aggregates, then each field. Nonzero defaults
	/// include date format "MM/dd/yyyy", AuthNetCIMPaymentProfileIndex 1, AuthNetCIMShippingAddressIndex 1,
	/// MerchantPartnersReaderType 1, NetBillingVersion "1", OrbitalCustomerProfileFromOrderInd "A" with
	/// OrbitalCustomerProfileOrderOverrideInd "NO", and transaction kind -1.
	/// </summary>
	public override void ResetState() {
		// The base state is reset first, so the gateway configuration applied later by
		// SetGatewayNumber(0) lands on top of the base reset rather than before it.
		base.ResetState();
		// The aggregate objects are emptied in place through their own clear or reset methods. The
		// objects themselves are kept, not replaced.
		card.Clear();
		customer.ClearFields();
		shippingInfo.Reset();
		bankAccount.Reset();
		// Reconfigures the field tables for gateway number 0 and may set the base currency code. A
		// CodedException thrown here skips every later step of this method.
		SetGatewayNumber(0);
		eCheckPaymentType = 0;
		subscriptionId.Clear();
		invoiceNumber.Clear();
		paymentSchedule.Reset();
		// Assigned directly rather than through SetTestMode. Turning the flag off never needs the
		// gateway check.
		testMode = false;
		transactionAmount.Clear();
		subscriptionDesc.Clear();
		transactionId.Clear();
		response.Reset();
		subscriptionDetails.Reset();
		cardholderPresentCode.Clear();
		cardIssueNumber.Clear();
		cardStartMonth.Clear();
		cardStartYear.Clear();
		checkRoutingNumber = false;
		companyName.Clear();
		convenienceFee.Clear();
		customerPassword.Clear();
		customerUsername.Clear();
		// Unlike most text options, this one gets a value rather than being cleared. After a
		// reset, GetDateFormat returns "MM/dd/yyyy".
		dateFormat.Set("MM/dd/yyyy");
		checkNumber.Clear();
		eci.Clear();
		licenseDOB.Clear();
		licenseNumber.Clear();
		licenseState.Clear();
		merchantCode.Clear();
		configuredOtherHeaders.Clear();
		terminalCapability.Clear();
		terminalType.Clear();
		taxId.Clear();
		authNetCIMRequestType = 0;
		authNetCIMPaymentProfileId.Clear();
		authNetCIMPaymentProfileCount = 0;
		// Both index fields start at 1 while their counts start at 0.
		authNetCIMPaymentProfileIndex = 1;
		authNetShipToCompany.Clear();
		authNetCIMShippingAddressId.Clear();
		authNetCIMShippingAddressCount = 0;
		authNetCIMShippingAddressIndex = 1;
		beanstreamUsername.Clear();
		cyberSourceXMLEscape = false;
		ewayCustomerID.Clear();
		ewayInitialDate.Clear();
		ewayTransactionType = 0;
		firstDataPayPointTransactionType = 0;
		firstDataPayPointAgreedToTerms = false;
		goToBillingTransactionType = 0;
		litleCardholderID.Clear();
		litleSubscriptionAggregate.Clear();
		litleTransactionType = 0;
		litleTrialFrequency.Clear();
		merchantPartnersLast4Digits.Clear();
		// The default is 1, not 0, because SetMerchantPartnersReaderType accepts only 1 to 4.
		merchantPartnersReaderType = 1;
		myVirtualMerchantUserId.Clear();
		// The default NetBillingVersion is "1", not empty.
		netBillingVersion.Set("1");
		orbitalConnectionPassword.Clear();
		orbitalConnectionUsername.Clear();
		orbitalCustomerProfileFromOrderInd.Set("A");
		// "A" and "NO" together match what SetOrbitalCustomerProfileFromOrderInd produces when it is given a non-empty
		// option.
		orbitalCustomerProfileOrderOverrideInd.Set("NO");
		paymentWorkSuiteClientCode.Clear();
		paymentWorkSuiteLocationCode.Clear();
		paymentWorkSuiteMerchantCode.Clear();
		paymentWorkSuiteTransactionType = 0;
		// This option is set to a fixed nonempty value rather than cleared, so its getter never
		// returns empty right after a reset.
		payTraceIntegratorID.Set("90000035NSFT");
		payTraceTransactionType = 0;
		phoeniXGatePaymentType = 0;
		phoeniXGateCustomerStatus = 0;
		phoeniXGateRequestType = 0;
		phoeniXGateToken.Clear();
		phoeniXGateCardInfoKey.Clear();
		phoeniXGateTokenMode = 0;
		phoeniXGateCustomerKey.Clear();
		phoeniXGateCheckInfoKey.Clear();
		phoeniXGateContractId.Clear();
		phoeniXGateContractKey.Clear();
		phoeniXGateNextBillingDate.Clear();
		phoeniXGateNumberOfDays.Clear();
		planetPaymentFrequencyDate.Clear();
		planetPaymentFrequencyDay.Clear();
		planetPaymentFrequencyMonth.Clear();
		qbmsTransactionType = 0;
		// This is outside the 0 to 3 range that SetTransactionKind accepts.
		transactionKind = -1;
		// SpecialFields is cleared last, after every named option has been restored.
		SpecialFields.Clear();
	}

}

}
