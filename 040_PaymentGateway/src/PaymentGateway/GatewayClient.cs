using System;
using PaymentGateway;

#pragma warning disable 0219

namespace PaymentGateway {
/// <summary>
/// Holds one payment transaction's settings and each processor's option codes. Text values live in
/// TextBuffer fields and integer option codes are range-checked in their setters. ResetState puts
/// every field back to the defaults listed there.
/// </summary>
internal sealed partial class GatewayClient : GatewayFieldMap {

	private IProxyErrorEvents errorSink = null;


	private int eCheckPaymentType2;




	private AccountInfo bankAccount = new AccountInfo();




	private CardData card = new CardData();




	private CustomerAggregate customer = new CustomerAggregate();

	private TextBuffer serviceUrl2 = new TextBuffer();

	private TextBuffer proxyHost2 = new TextBuffer();

	private TextBuffer loginId2 = new TextBuffer();

	private TextBuffer firstBuffer = new TextBuffer();




	private RequestOptions amount = new RequestOptions();


	private ItemDetails response = new ItemDetails();


	private ShipToAddress addressFields = new ShipToAddress();


	private TextBuffer transactionKey2 = new TextBuffer();

	private TextBuffer signature2 = new TextBuffer();


	private OrderContext customerInfo2 = new OrderContext();


	private TextBuffer accountNumber2 = new TextBuffer();

	private TextBuffer apiToken = new TextBuffer();




	private TextBuffer merchantName2 = new TextBuffer();

	private TextBuffer merchantCode2 = new TextBuffer();

	private TextBuffer nameBuffer = new TextBuffer();

	private TextBuffer processorId2 = new TextBuffer();


	private bool isRetry;


	private TextBuffer company = new TextBuffer();

	private TextBuffer auditWriter = new TextBuffer();

	private TextBuffer secretKey2 = new TextBuffer();

	private TextBuffer terminalId2 = new TextBuffer();


	private TextBuffer dateFormat2 = new TextBuffer();

	private TextBuffer invoiceNumber2 = new TextBuffer();

	private TextBuffer description2 = new TextBuffer();


	private TextBuffer customerId2 = new TextBuffer();

	private TextBuffer email2 = new TextBuffer();


	private bool cardPresent;


	private TextBuffer outputBuffer = new TextBuffer();

	private TextBuffer footerBuilder = new TextBuffer();

	private TextBuffer company3 = new TextBuffer();

	private TextBuffer address2 = new TextBuffer();


	private int lastResultCode;


	private TextBuffer phone2 = new TextBuffer();


	private int paymentProfileIndex;


	private int shipToIndexBase;


	private bool allowDuplicates2;




	private TextBuffer cardExpiry = new TextBuffer();

	private TextBuffer addressBuilder = new TextBuffer();

	private TextBuffer billingZip = new TextBuffer();

	private TextBuffer shippingZip = new TextBuffer();

	private TextBuffer shippingAddress = new TextBuffer();

	private TextBuffer shippingCity = new TextBuffer();

	private TextBuffer shippingState = new TextBuffer();

	private TextBuffer shippingCountry = new TextBuffer();

	private TextBuffer bankRoutingNumber = new TextBuffer();

	private TextBuffer bankAccount2 = new TextBuffer();

	private TextBuffer connectionPasswordBuilder = new TextBuffer();

	private TextBuffer connectionUsernameBuilder = new TextBuffer();

	private TextBuffer receiptOption = new TextBuffer();

	private TextBuffer receiptEmail = new TextBuffer();

	private TextBuffer tax = new TextBuffer();

	private TextBuffer freight = new TextBuffer();

	private TextBuffer duty = new TextBuffer();

	private TextBuffer logBuffer = new TextBuffer();


	private int shipToIndex;


	private int errorNumber;

	private TextBuffer cardNumber = new TextBuffer();


	private bool saveCard2;




	private TextBuffer token2 = new TextBuffer();

	private TextBuffer expirationDate2 = new TextBuffer();

	private TextBuffer customerToken2 = new TextBuffer();

	private TextBuffer orderNumber2 = new TextBuffer();

	private TextBuffer purchaseOrder2 = new TextBuffer();

	private TextBuffer clientIp2 = new TextBuffer();

	private TextBuffer userAgent2 = new TextBuffer();

	private TextBuffer tag = new TextBuffer();

	private TextBuffer vendor = new TextBuffer();

	private TextBuffer frequencyText = new TextBuffer();

	private TextBuffer channel = new TextBuffer();


	private int ewayTransactionType;


	private bool recurring2;


	private int firstDataType2;




	private int fieldCount;

	private int litleType;

	private int readerType;

	private int gatewayId;

	private int payTraceType;

	private int requestKind;

	private int customerStatus;

	private int paymentMode;


	private int lastStatus;

	private int qbmsType2;

	private int transactionKind2;

	public TextBuffer log = new TextBuffer();


	public GatewayClient(object ab,object ae):base(ab,ae)
	{
		qt = true;
		// An error sink is kept only when the owner implements IProxyErrorEvents. Otherwise
		// FireError drops errors silently.
		if (ab is IProxyErrorEvents) {
			errorSink = (IProxyErrorEvents)ab;
		}


		// Resetting in the constructor gives every field its default before first use. A
		// CodedException raised during the reset is swallowed, so construction never fails because
		// of it.
		try {ResetState();} 
		catch(CodedException) {}
	}
	public override void ProcessOptions(string ab,  bool[]ae)
	{
		log.w(ab);
	}
	public override void FireError(int ab,  string ae)
	{
		if (errorSink != null) errorSink.FireError(ab,ae);
	}


	public override void ProcessForm(string ab,  string ae,  string al,  string ar,  string @as,  bool av) {
		// Only the first two arguments reach G; the rest are ignored. Any CodedException from G is
		// swallowed, so the caller gets no failure signal from this call.
		try { G(ab,ae); } catch(CodedException) {}
	}


	public int eCheckPaymentType()
	{
		return eCheckPaymentType2;
	}

	public string loginId()
	{
		return loginId2.N();
	}

	public string password()
	{
		// The getter/setter pairs read and write fields whose names differ from the member name.
		// For example, password maps to firstBuffer, testMode to isRetry, and requestType to
		// lastResultCode. Keep each pair pointing at the same field.
		return this.firstBuffer.N();
	}

	public string transactionKey()
	{
		return transactionKey2.N();
	}

	public string signature()
	{
		return signature2.N();
	}

	public bool testMode()
	{
		// This is the flag guarded by the check in the testMode setter.
		return this.isRetry;
	}

	public string accountNumber()
	{
		return accountNumber2.N();
	}

	public string apiToken2()
	{
		return this.apiToken.N();
	}

	public CardCore gatewayConfig()
	{
		return card;
	}

	public CustomerAggregate cardData()
	{
		return customer;
	}

	public AccountInfo requestOptions()
	{
		return bankAccount;
	}

	public RequestOptions shippingInfo()
	{
		return amount;
	}

	public OrderContext customerInfo()
	{
		return customerInfo2;
	}

	public ItemDetails profileSettings()
	{
		return response;
	}

	public ShipToAddress reportSettings()
	{
		return addressFields;
	}

	public string merchantName()
	{
		return merchantName2.N();
	}

	public string merchantCode()
	{
		return merchantCode2.N();
	}

	public string referenceCode()
	{
		return nameBuffer.N();
	}

	public string processorId()
	{
		return processorId2.N();
	}

	public bool allowDuplicates()
	{
		return allowDuplicates2;
	}

	public string currencyCode()
	{
		return company.N();
	}

	public string channelId()
	{
		return auditWriter.N();
	}

	public string secretKey()
	{
		return secretKey2.N();
	}

	public string terminalId()
	{
		return terminalId2.N();
	}

	public string dateFormat()
	{
		return dateFormat2.N();
	}

	public string serviceUrl()
	{
		return serviceUrl2.N();
	}

	public string proxyHost()
	{
		return proxyHost2.N();
	}

	public string customerId()
	{
		return this.customerId2.N();
	}

	public string invoiceNumber()
	{
		return invoiceNumber2.N();
	}

	public string description()
	{
		return description2.N();
	}

	public string email()
	{
		return email2.N();
	}

	public string firstName()
	{
		return outputBuffer.N();
	}

	public string lastName()
	{
		return footerBuilder.N();
	}

	public string company2()
	{
		return company3.N();
	}

	public string address()
	{
		return address2.N();
	}

	public int requestType()
	{
		return lastResultCode;
	}

	public string phone()
	{
		return phone2.N();
	}

	public int recurringCount()
	{
		return paymentProfileIndex;
	}

	public int version()
	{
		return shipToIndexBase;
	}

	public string cardNumber2()
	{
		return this.cardNumber.N();
	}

	public string cardExpiry2()
	{
		return this.cardExpiry.N();
	}

	public int submitMode()
	{
		return this.shipToIndex;
	}

	public int maxAttempts()
	{
		return errorNumber;
	}

	public string cardCode()
	{
		return this.addressBuilder.N();
	}

	public bool saveCard()
	{
		return saveCard2;
	}

	public string billingZip2()
	{
		return this.billingZip.N();
	}

	public string shippingZip2()
	{
		return shippingZip.N();
	}

	public int ewayTransactionType2()
	{
		return this.ewayTransactionType;
	}

	public bool recurring()
	{
		return recurring2;
	}

	public int firstDataType()
	{
		return firstDataType2;
	}

	public int goToBillingType()
	{
		return fieldCount;
	}

	public string shippingAddress2()
	{
		return this.shippingAddress.N();
	}

	public string shippingCity2()
	{
		return shippingCity.N();
	}

	public int litleType2()
	{
		return litleType;
	}

	public string shippingState2()
	{
		return this.shippingState.N();
	}

	public string shippingCountry2()
	{
		return this.shippingCountry.N();
	}

	public int readerType2()
	{
		return readerType;
	}

	public string bankRoutingNumber2()
	{
		return this.bankRoutingNumber.N();
	}

	public string bankAccount3()
	{
		return bankAccount2.N();
	}

	public string memo()
	{
		return this.connectionPasswordBuilder.N();
	}

	public string reference()
	{
		return connectionUsernameBuilder.N();
	}

	public string receiptOption2()
	{
		return receiptOption.N();
	}

	public string receiptEmail2()
	{
		return receiptEmail.N();
	}

	public string tax2()
	{
		return this.tax.N();
	}

	public string freight2()
	{
		return freight.N();
	}

	public string duty2()
	{
		return duty.N();
	}

	public int workSuiteType()
	{
		return gatewayId;
	}

	public string processorTerminal()
	{
		return this.logBuffer.N();
	}

	public int payTraceType2()
	{
		return payTraceType;
	}

	public int requestKind2()
	{
		return requestKind;
	}

	public int customerStatus2()
	{
		return customerStatus;
	}

	public int paymentMode2()
	{
		return paymentMode;
	}

	public int tokenMode()
	{
		return lastStatus;
	}

	public string token()
	{
		return this.token2.N();
	}

	public string expirationDate()
	{
		return expirationDate2.N();
	}

	public string customerToken()
	{
		return customerToken2.N();
	}

	public string orderNumber()
	{
		return orderNumber2.N();
	}

	public string purchaseOrder()
	{
		return purchaseOrder2.N();
	}

	public string clientIp()
	{
		return this.clientIp2.N();
	}

	public string userAgent()
	{
		return this.userAgent2.N();
	}

	public string tag2()
	{
		return this.tag.N();
	}

	public string vendor2()
	{
		return this.vendor.N();
	}

	public string location()
	{
		return this.frequencyText.N();
	}

	public string channel2()
	{
		return this.channel.N();
	}

	public int qbmsType()
	{
		return qbmsType2;
	}

	public int transactionKind()
	{
		return transactionKind2;
	}

	public override int SetGatewayNumber(int ab) {
		int ae = 0;
		GetResponseKey(ab);
		// After GetResponseKey, item 4 of DateFormats is passed to the base SetCurrencyCode,
		// unless it compares equal to "NULL". This goes through base because this class has its
		// own SetCurrencyCode, which writes signature2 instead.
		if (b(DateFormats.GetItemText(4),"NULL") != 0) base.SetCurrencyCode(DateFormats.GetItemText(4));
		// ae is never changed, so this always returns 0.
		return ae;
	}

	public int eCheckPaymentType(int ab) {
		// Valid codes are 0 to 7; the upper bound is exclusive. Invalid input throws error 503 and
		// leaves the stored value unchanged.
		if(!(ab >= 0 && ab < 8)) throw new CodedException(503, "Invalid ECheck Payment Type (Please see help file for valid values).");
		eCheckPaymentType2 = ab;
		return 0;
	}

	/// <summary>
	/// Fills the same buffer that loginId returns.
	/// </summary>
	public int SetMerchantId(string ab) {
		return loginId2.w(ab);
	}

	/// <summary>
	/// Fills the same buffer that password returns.
	/// </summary>
	public int SetTerminalCode(string ab) {
		return this.firstBuffer.w(ab);
	}

	public int transactionKey(string ab) {
		return transactionKey2.w(ab);
	}

	/// <summary>
	/// Writes signature2, which is the value the signature getter returns, not currencyCode.
	/// </summary>
	public int SetCurrencyCode(string ab) {
		return signature2.w(ab);
	}

	public int testMode(bool ab) {
		// Turning test mode off is always accepted. Turning it on needs item 62 of RequestFields
		// to differ from "NULL" and ValidationFlags.GetCount() to be nonzero; otherwise error 511
		// is thrown and the flag is left unchanged.
		if(!(!ab || b(RequestFields.GetItemText(62),"NULL") != 0 && ValidationFlags.GetCount() != 0)) throw new CodedException(511, "This gateway does not support TestMode.");
		isRetry = ab;
		return 0;
	}

	public int accountNumber(string ab) {
		return accountNumber2.w(ab);
	}

	public int apiToken2(string ab) {
		return this.apiToken.w(ab);
	}

	public void gatewayConfig(CardCore ab) {
		// The passed CardCore is wrapped in a new CardData rather than stored as given. The other
		// aggregate setters below keep the caller's reference, so later changes the caller makes
		// to those objects show up here.
		card = new CardData(ab);
	}

	public void cardData(CustomerAggregate ab) {
		customer = ab;
	}

	public void requestOptions(AccountInfo ab) {
		bankAccount = ab;
	}

	public void shippingInfo(RequestOptions ab) {
		amount = ab;
	}

	public void reportSettings(ShipToAddress ab) {
		addressFields = ab;
	}

	public int merchantName(string ab) {
		return merchantName2.w(ab);
	}

	public int merchantCode(string ab) {
		return merchantCode2.w(ab);
	}

	public int referenceCode(string ab) {
		return nameBuffer.w(ab);
	}

	public int processorId(string ab) {
		return processorId2.w(ab);
	}

	public int allowDuplicates(bool ab) {
		allowDuplicates2 = ab;
		return 0;
	}

	public int currencyCode(string ab) {
		return company.w(ab);
	}

	public int channelId(string ab) {
		return auditWriter.w(ab);
	}

	public int secretKey(string ab) {
		return secretKey2.w(ab);
	}

	public int terminalId(string ab) {
		return terminalId2.w(ab);
	}

	public int dateFormat(string ab) {
		return dateFormat2.w(ab);
	}

	public int serviceUrl(string ab) {
		return serviceUrl2.w(ab);
	}

	public int proxyHost(string ab) {
		return proxyHost2.w(ab);
	}

	public int customerId(string ab) {
		return this.customerId2.w(ab);
	}

	public int invoiceNumber(string ab) {
		return invoiceNumber2.w(ab);
	}

	public int description(string ab) {
		return description2.w(ab);
	}

	public int email(string ab) {
		return email2.w(ab);
	}

	public int firstName(string ab) {
		return outputBuffer.w(ab);
	}

	public int lastName(string ab) {
		return footerBuilder.w(ab);
	}

	public int company2(string ab) {
		return company3.w(ab);
	}

	public int address(string ab) {
		return address2.w(ab);
	}

	public int requestType(int ab) {
		// Range 0 to 2 inclusive. Every range setter throws before assigning, so a rejected value
		// never overwrites the current one.
		if(!(ab >= 0 && ab <= 2)) throw new CodedException(593, "AuthNetCIMRequestType must be either 0, 1, or 2.");
		lastResultCode = ab;
		return 0;
	}

	public int phone(string ab) {
		return phone2.w(ab);
	}

	/// <summary>
	/// Stored with no range check; any int is accepted, including negatives.
	/// </summary>
	public int recurringCount(int ab) {
		paymentProfileIndex = ab;
		return 0;
	}

	/// <summary>
	/// No range check. Reset sets it to 1.
	/// </summary>
	public int version(int ab) {
		shipToIndexBase = ab;
		return 0;
	}

	public int cardNumber2(string ab) {
		return this.cardNumber.w(ab);
	}

	public int cardExpiry2(string ab) {
		return this.cardExpiry.w(ab);
	}

	/// <summary>
	/// No range check is applied here.
	/// </summary>
	public int submitMode(int ab) {
		shipToIndex = ab;
		return 0;
	}

	/// <summary>
	/// No range check. Reset sets it to 1, so zero or negative values only come from callers.
	/// </summary>
	public int maxAttempts(int ab) {
		errorNumber = ab;
		return 0;
	}

	public int cardCode(string ab) {
		return this.addressBuilder.w(ab);
	}

	public int saveCard(bool ab) {
		saveCard2 = ab;
		return 0;
	}

	public int billingZip2(string ab) {
		return this.billingZip.w(ab);
	}

	public int shippingZip2(string ab) {
		return shippingZip.w(ab);
	}

	public int ewayTransactionType2(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "EwayTransactionType must be either 0 or 1.");
		ewayTransactionType = ab;
		return 0;
	}

	public int recurring(bool ab) {
		recurring2 = ab;
		return 0;
	}

	public int firstDataType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "FirstDataPayPointTransactionType must be either 0 or 1.");
		firstDataType2 = ab;
		return 0;
	}

	public int goToBillingType(int ab) {
		if(!(ab >= 0 && ab <= 2)) throw new CodedException(593, "GoToBillingTransactionType must be either 0, 1 or 2.");
		fieldCount = ab;
		return 0;
	}

	public int shippingAddress2(string ab) {
		return this.shippingAddress.w(ab);
	}

	public int shippingCity2(string ab) {
		return shippingCity.w(ab);
	}

	public int litleType2(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "LitleTransactionType must be either 0 or 1.");
		litleType = ab;
		return 0;
	}

	public int shippingState2(string ab) {
		return this.shippingState.w(ab);
	}

	public int shippingCountry2(string ab) {
		return this.shippingCountry.w(ab);
	}

	public int readerType2(int ab) {
		// The only range setter whose lowest valid value is 1.
		if(!(ab >= 1 && ab <= 4)) throw new CodedException(593, "MerchantPartnersReaderType must be either 1, 2, 3, or 4.");
		readerType = ab;
		return 0;
	}

	public int bankRoutingNumber2(string ab) {
		return this.bankRoutingNumber.w(ab);
	}

	public int bankAccount3(string ab) {
		return bankAccount2.w(ab);
	}

	public int memo(string ab) {
		return this.connectionPasswordBuilder.w(ab);
	}

	public int reference(string ab) {
		return connectionUsernameBuilder.w(ab);
	}

	public int receiptOption2(string ab) {
		// The receipt email is rewritten before the option is stored. When x(ab) is positive it
		// becomes "NO", otherwise it is emptied, so setting the option replaces any receipt email
		// set earlier.
		if (x(ab) > 0) receiptEmail2("NO"); else receiptEmail2("");
		return receiptOption.w(ab);
	}

	public int receiptEmail2(string ab) {
		return receiptEmail.w(ab);
	}

	public int tax2(string ab) {
		return this.tax.w(ab);
	}

	public int freight2(string ab) {
		return freight.w(ab);
	}

	public int duty2(string ab) {
		return duty.w(ab);
	}

	public int workSuiteType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PaymentWorkSuiteTransactionType must be either 0 or 1.");
		gatewayId = ab;
		return 0;
	}

	public int processorTerminal(string ab) {
		return this.logBuffer.w(ab);
	}

	public int payTraceType2(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PayTraceTransactionType must be either 0 or 1.");
		payTraceType = ab;
		return 0;
	}

	public int customerStatus2(int ab) {
		// Accepts 0 to 5 inclusive, as the check is written.
		if(!(ab >= 0 && ab <= 5)) throw new CodedException(593, "PhoeniXGateCustomerStatus must be either 0, 1, 2, or 3.");
		customerStatus = ab;
		return 0;
	}

	public int paymentMode2(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PhoeniXGatePaymentType must be either 0, or 1.");
		paymentMode = ab;
		return 0;
	}

	public int requestKind2(int ab) {
		if(!(ab >= 0 && ab <= 5)) throw new CodedException(593, "PhoeniXGateRequestType must be either 0, 1, 2, 3, 4, or 5.");
		requestKind = ab;
		return 0;
	}

	public int tokenMode(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "PhoeniXGateTokenMode must be either 0, or 1.");
		lastStatus = ab;
		return 0;
	}

	public int token(string ab) {
		return this.token2.w(ab);
	}

	public int expirationDate(string ab) {
		return expirationDate2.w(ab);
	}

	public int customerToken(string ab) {
		return customerToken2.w(ab);
	}

	public int orderNumber(string ab) {
		return orderNumber2.w(ab);
	}

	public int purchaseOrder(string ab) {
		return purchaseOrder2.w(ab);
	}

	public int clientIp(string ab) {
		return this.clientIp2.w(ab);
	}

	public int userAgent(string ab) {
		return this.userAgent2.w(ab);
	}

	public int tag2(string ab) {
		return this.tag.w(ab);
	}

	public int vendor2(string ab) {
		return this.vendor.w(ab);
	}

	public int location(string ab) {
		return this.frequencyText.w(ab);
	}

	public int channel2(string ab) {
		return this.channel.w(ab);
	}

	public int qbmsType(int ab) {
		if(!(ab >= 0 && ab <= 1)) throw new CodedException(593, "QBMSTransactionType must be either 0 or 1.");
		qbmsType2 = ab;
		return 0;
	}

	public int transactionKind(int ab) {
		// Valid codes are 0 to 3, with an exclusive upper bound. Invalid input throws 503 and
		// leaves the stored value unchanged.
		if(!(ab >= 0 && ab < 4)) throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
		transactionKind2 = ab;
		return 0;
	}

	/// <summary>
	/// The base state is reset first, then the aggregates, then each field. Nonzero defaults
	/// include date format "MM/dd/yyyy", version 1, maxAttempts 1, reader type 1, bank account text
	/// "1", receipt option "A" with receipt email "NO", and transaction kind -1.
	/// </summary>
	public override void ResetState() {
		base.ResetState();
		card.J();
		customer.ClearFields();
		addressFields.Reset();
		bankAccount.Reset();
		// This also runs the currency-code step in SetGatewayNumber. Changing gateway 0's item 4
		// changes the currency code left after a reset.
		SetGatewayNumber(0);
		eCheckPaymentType2 = 0;
		loginId2.s();
		firstBuffer.s();
		amount.Reset();
		isRetry = false;
		accountNumber2.s();
		transactionKey2.s();
		apiToken.s();
		response.Reset();
		customerInfo2.Reset();
		merchantName2.s();
		merchantCode2.s();
		nameBuffer.s();
		processorId2.s();
		allowDuplicates2 = false;
		company.s();
		auditWriter.s();
		secretKey2.s();
		terminalId2.s();
		// The date format is the only text field that reset fills with a format pattern instead of
		// clearing it.
		dateFormat2.w("MM/dd/yyyy");
		serviceUrl2.s();
		proxyHost2.s();
		customerId2.s();
		invoiceNumber2.s();
		description2.s();
		email2.s();
		outputBuffer.s();
		footerBuilder.s();
		company3.s();
		address2.s();
		lastResultCode = 0;
		phone2.s();
		paymentProfileIndex = 0;
		shipToIndexBase = 1;
		cardNumber.s();
		cardExpiry.s();
		shipToIndex = 0;
		errorNumber = 1;
		addressBuilder.s();
		saveCard2 = false;
		billingZip.s();
		shippingZip.s();
		ewayTransactionType = 0;
		firstDataType2 = 0;
		recurring2 = false;
		fieldCount = 0;
		shippingAddress.s();
		shippingCity.s();
		litleType = 0;
		shippingState.s();
		shippingCountry.s();
		// The default is 1, not 0, because readerType2 accepts only 1 to 4.
		readerType = 1;
		bankRoutingNumber.s();
		// The default bank account text is "1", not empty.
		bankAccount2.w("1");
		connectionPasswordBuilder.s();
		connectionUsernameBuilder.s();
		receiptOption.w("A");
		// "A" and "NO" together match what receiptOption2 produces when it is given a non-empty
		// option.
		receiptEmail.w("NO");
		tax.s();
		freight.s();
		duty.s();
		gatewayId = 0;
		logBuffer.w("90000035NSFT");
		payTraceType = 0;
		paymentMode = 0;
		customerStatus = 0;
		requestKind = 0;
		token2.s();
		expirationDate2.s();
		lastStatus = 0;
		customerToken2.s();
		orderNumber2.s();
		purchaseOrder2.s();
		clientIp2.s();
		userAgent2.s();
		tag.s();
		vendor.s();
		frequencyText.s();
		channel.s();
		qbmsType2 = 0;
		// -1 is outside the 0 to 3 range the transactionKind setter accepts, so after a reset no
		// kind is selected. It can only be reached through reset.
		transactionKind2 = -1;
		// Cleared last, so no step above leaves entries behind.
		ParameterList.Clear();
	}

}

}
