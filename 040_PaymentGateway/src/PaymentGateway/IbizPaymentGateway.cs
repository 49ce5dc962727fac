/*
 * Builds, sends and parses bank-account (check) payment transactions for many processor gateways,
 * each chosen by number. Callers fill in settings through typed setters or through the named
 * get/set interface in ResolveField, then call Authorize, Credit or VoidTransaction, which set the
 * transaction type and hand off to RunTransaction. RunTransaction validates the request, clears
 * the previous exchange and response, and dispatches on the gateway number to one processor
 * method. Each processor reads values by the fixed slot numbers of GetFieldValue and wire names
 * from the gateway tables, sends through SubmitRequest, PostRequest or a socket, and mostly stores
 * results through OnFieldParsed and UpdateApproval. After every run, whether it succeeds or
 * throws, the gateway URL and payment type are restored and the original transaction id is
 * cleared.
 */
using System;

namespace PaymentGateway
{
	/// <summary>
	/// Gateway object for bank-account payments that keeps the request settings and the last
	/// response in its own fields. It relies on the ProcessorGateway base for the per-gateway
	/// lookup tables (RequestFields, ResponseFields, TransactionTypes, SecCodes and the like), the
	/// HTTP exchange and the form-field list. One instance handles one transaction at a time:
	/// RunTransaction clears the shared form fields, query lists, parser and response before each
	/// run, so overlapping calls on the same object would mix their data.
	/// </summary>
	internal sealed class IbizPaymentGateway : ProcessorGateway
	{
		/// <summary>
		/// Set only when the owner implements IClientErrorEvents; otherwise it stays null and
		/// FireError drops errors silently.
		/// </summary>
		private IClientErrorEvents errorHandler = null;
		/// <summary>
		/// Enables SSL, takes the owner as the error sink when it can receive errors, then brings
		/// every field to its default through ResetState. A CodedException thrown during that reset
		/// is swallowed, so construction does not fail on it; fields not yet reset keep their
		/// initializer values.
		/// </summary>
		public IbizPaymentGateway(object owner, object context) : base( owner, context)
		{
			
			sslEnabled = true;
			if (owner is IClientErrorEvents)
			{
				errorHandler = (IClientErrorEvents)owner;
			}
			try
			{
				ResetState();
			}
			catch (CodedException)
			{
			}
		} // public IbizPaymentGateway(object owner, object context)
		
		/// <summary>
		/// Forwards to the owner's error sink; with no sink the code and description are discarded.
		/// </summary>
		public override void FireError(int code, string description)
		{
			if (errorHandler != null)
				errorHandler.FireError(code, description);
		} // public void FireError(int code, string description)
		
		/// <summary>
		/// BankAccount, BillingAddress and Response return these three objects themselves, so
		/// callers edit the live state rather than a copy. SetBankAccount and SetBillingAddress may
		/// replace them with null, and GetFieldValue repairs that by creating fresh empty objects.
		/// </summary>
		private AccountInfo bankAccount = new AccountInfo();
		private CustomerAggregate billingAddress = new CustomerAggregate();
		private PaymentData response = new PaymentData();
		
		/// <summary>
		/// Index into the SecCodes table; SetPaymentType keeps it in 0..7, and RunTransaction
		/// overrides it for credits during a run.
		/// </summary>
		private int paymentType;
		/// <summary>
		/// 0 for authorize, 1 for credit and 2 for void, as the Authorize, Credit and
		/// VoidTransaction methods set it; SetTransactionType keeps it in 0..2.
		/// </summary>
		private int transactionType;
		private TextBuffer checkNumber = new TextBuffer();
		private TextBuffer companyName = new TextBuffer();
		private TextBuffer originalTransactionId = new TextBuffer();
		private TextBuffer invoiceNumber = new TextBuffer();
		private TextBuffer driverLicenseNumber = new TextBuffer();
		private TextBuffer driverLicenseState = new TextBuffer();
		private TextBuffer licenseDOB = new TextBuffer();
		private TextBuffer taxId = new TextBuffer();
		private bool testMode = false;
		private bool checkRoutingNumber = false;
		private TextBuffer transactionAmount = new TextBuffer();
		private TextBuffer transactionDescription = new TextBuffer();
		private TextBuffer transactionId = new TextBuffer();
		private TextBuffer authCode = new TextBuffer();
		private TextBuffer convenienceFee = new TextBuffer();
		private TextBuffer merchantCode = new TextBuffer();
		private TextBuffer otherHeaders = new TextBuffer();
		private bool cyberSourceXmlEscape = false;
		private TextBuffer heartlandStoreId = new TextBuffer();
		private bool goEMerchantUseGatewayId = false;
		private TextBuffer merchantPartnersLast4Digits = new TextBuffer();
		private TextBuffer merchantPartnersProfileId = new TextBuffer();
		private TextBuffer netbanxAccountNumber = new TextBuffer();
		private TextBuffer netBillingVersion = new TextBuffer();
		private TextBuffer orbitalConnectionPassword = new TextBuffer();
		private TextBuffer orbitalConnectionUsername = new TextBuffer();
		private TextBuffer orbitalCustomerProfileFromOrderInd = new TextBuffer();
		private TextBuffer orbitalCustomerProfileOrderOverrideInd = new TextBuffer();
		private TextBuffer payDirectConvenienceFee = new TextBuffer();
		private TextBuffer payDirectMerchantAmount = new TextBuffer();
		private TextBuffer payDirectSettleMerchantCode = new TextBuffer();
		private bool phoeniXGateProcessRecurringCheck = false;
		/// <summary>
		/// True only while ResolveField runs a PayFlowProInquiry request; the finally block there
		/// sets it back to false. The gateway-6 processor reads it to send an inquiry instead of a
		/// check payment.
		/// </summary>
		private bool payFlowProInquiry = false;
		private bool phoeniXGateGovernmentCheck = false;
		private TextBuffer phoeniXGateCheckInfoKey = new TextBuffer();
		
		public string CheckNumber()
		{
			return checkNumber.GetText();
		} // public string CheckNumber()
		
		public string CompanyName()
		{
			return companyName.GetText();
		} // public string CompanyName()
		
		public string OriginalTransactionId()
		{
			return originalTransactionId.GetText();
		} // public string OriginalTransactionId()
		
		/// <summary>
		/// Reports the base's current GatewayNumber; RunTransaction and several processors switch
		/// on this value, and 0 means no gateway has been chosen.
		/// </summary>
		public int GatewayType()
		{
			return GatewayNumber;
		} // public int GatewayType()
		
		public string InvoiceNumber()
		{
			return invoiceNumber.GetText();
		} // public string InvoiceNumber()
		
		public string DriverLicenseNumber()
		{
			return driverLicenseNumber.GetText();
		} // public string DriverLicenseNumber()
		
		public string DriverLicenseState()
		{
			return driverLicenseState.GetText();
		} // public string DriverLicenseState()
		
		public string LicenseDOB()
		{
			return licenseDOB.GetText();
		} // public string LicenseDOB()
		
		public int PaymentType()
		{
			return paymentType;
		} // public int PaymentType()
		
		public string TaxId()
		{
			return taxId.GetText();
		} // public string TaxId()
		
		public bool TestMode()
		{
			return testMode;
		} // public bool TestMode()
		
		public string TransactionAmount()
		{
			return transactionAmount.GetText();
		} // public string TransactionAmount()
		
		public string TransactionDescription()
		{
			return transactionDescription.GetText();
		} // public string TransactionDescription()
		
		public string TransactionId()
		{
			return transactionId.GetText();
		} // public string TransactionId()
		
		public string AuthCode()
		{
			return authCode.GetText();
		} // public string AuthCode()
		
		public bool CheckRoutingNumber()
		{
			return checkRoutingNumber;
		} // public bool CheckRoutingNumber()
		
		public string ConvenienceFee()
		{
			return convenienceFee.GetText();
		} // public string ConvenienceFee()
		
		public string MerchantCode()
		{
			return merchantCode.GetText();
		} // public string MerchantCode()
		
		public string OtherHeaders()
		{
			return otherHeaders.GetText();
		} // public string OtherHeaders()
		
		public bool CyberSourceXMLEscape()
		{
			return cyberSourceXmlEscape;
		} // public bool CyberSourceXMLEscape()
		
		public string HeartlandStoreId()
		{
			return heartlandStoreId.GetText();
		} // public string HeartlandStoreId()
		
		public bool GoEMerchantUseGatewayId()
		{
			return goEMerchantUseGatewayId;
		} // public bool GoEMerchantUseGatewayId()
		
		public string MerchantPartnersLast4Digits()
		{
			return merchantPartnersLast4Digits.GetText();
		} // public string MerchantPartnersLast4Digits()
		
		public string MerchantPartnersProfileId()
		{
			return merchantPartnersProfileId.GetText();
		} // public string MerchantPartnersProfileId()
		
		public string NetbanxAccountNumber()
		{
			return netbanxAccountNumber.GetText();
		} // public string NetbanxAccountNumber()
		
		public string NetBillingVersion()
		{
			return netBillingVersion.GetText();
		} // public string NetBillingVersion()
		
		public string OrbitalConnectionPassword()
		{
			return orbitalConnectionPassword.GetText();
		} // public string OrbitalConnectionPassword()
		
		public string OrbitalConnectionUsername()
		{
			return orbitalConnectionUsername.GetText();
		} // public string OrbitalConnectionUsername()
		
		public string OrbitalCustomerProfileFromOrderInd()
		{
			return orbitalCustomerProfileFromOrderInd.GetText();
		} // public string OrbitalCustomerProfileFromOrderInd()
		
		public string OrbitalCustomerProfileOrderOverrideInd()
		{
			return orbitalCustomerProfileOrderOverrideInd.GetText();
		} // public string OrbitalCustomerProfileOrderOverrideInd()
		
		public string PayDirectConvenienceFee()
		{
			return payDirectConvenienceFee.GetText();
		} // public string PayDirectConvenienceFee()
		
		public string PayDirectMerchantAmount()
		{
			return payDirectMerchantAmount.GetText();
		} // public string PayDirectMerchantAmount()
		
		public string PayDirectSettleMerchantCode()
		{
			return payDirectSettleMerchantCode.GetText();
		} // public string PayDirectSettleMerchantCode()
		
		public bool PhoeniXGateProcessRecurringCheck()
		{
			return phoeniXGateProcessRecurringCheck;
		} // public bool PhoeniXGateProcessRecurringCheck()
		
		public bool PhoeniXGateGovernmentCheck()
		{
			return phoeniXGateGovernmentCheck;
		} // public bool PhoeniXGateGovernmentCheck()
		
		public string PhoeniXGateCheckInfoKey()
		{
			return phoeniXGateCheckInfoKey.GetText();
		} // public string PhoeniXGateCheckInfoKey()
		
		/// <summary>
		/// Returns the live object, so changes made through it affect the next request.
		/// </summary>
		public AccountInfo BankAccount()
		{
			return bankAccount;
		} // public AccountInfo BankAccount()
		
		public CustomerAggregate BillingAddress()
		{
			return billingAddress;
		} // public CustomerAggregate BillingAddress()
		
		/// <summary>
		/// Holds the parsed result of the most recent transaction until RunTransaction resets it at
		/// the start of the next one.
		/// </summary>
		public PaymentData Response()
		{
			return response;
		} // public PaymentData Response()
		
		public int TransactionType()
		{
			return transactionType;
		} // public int TransactionType()
		
		/// <summary>
		/// Changing the gateway number goes through ConfigureGatewayFields, and its return value is
		/// passed back unchanged.
		/// </summary>
		public override int SetGatewayNumber(int value)
		{
			return ConfigureGatewayFields(value);
		} // public override int SetGatewayNumber(int value)
		
		/// <summary>
		/// The text setters pass the result of TextBuffer.Set back unchanged; they do no validation
		/// of their own.
		/// </summary>
		public int SetCheckNumber(string value)
		{
			return checkNumber.Set(value);
		} // public int SetCheckNumber(string value)
		
		public int SetCompanyName(string value)
		{
			return companyName.Set(value);
		} // public int SetCompanyName(string value)
		
		public int SetOriginalTransactionId(string value)
		{
			return originalTransactionId.Set(value);
		} // public int SetOriginalTransactionId(string value)
		
		public int SetInvoiceNumber(string value)
		{
			return invoiceNumber.Set(value);
		} // public int SetInvoiceNumber(string value)
		
		public int SetDriverLicenseNumber(string value)
		{
			return driverLicenseNumber.Set(value);
		} // public int SetDriverLicenseNumber(string value)
		
		public int SetDriverLicenseState(string value)
		{
			return driverLicenseState.Set(value);
		} // public int SetDriverLicenseState(string value)
		
		public int SetLicenseDOB(string value)
		{
			return licenseDOB.Set(value);
		} // public int SetLicenseDOB(string value)
		
		/// <summary>
		/// Accepts 0 through 7; anything else throws code 503 and keeps the old value.
		/// GetFieldValue later uses the value to pick the SEC code text from SecCodes for slot 31.
		/// </summary>
		public int SetPaymentType(int value)
		{
			if (!(value >= 0 && value < 8))
				throw new CodedException(503, "Invalid Payment Type (Please see help file for valid values).");
			paymentType = value;
			return 0;
		} // public int SetPaymentType(int value)
		
		public int SetTaxId(string value)
		{
			return taxId.Set(value);
		} // public int SetTaxId(string value)
		
		/// <summary>
		/// Turning test mode on is refused with code 511 when the gateway's request field 33 is the
		/// NULL marker or the gateway has no TestModeValues, because the flag would have nowhere to
		/// go. Turning it off always succeeds.
		/// </summary>
		public int SetTestMode(bool value)
		{
			if (value && (CompareOrdinal(RequestFields.GetItemText(33), "NULL") == 0 || TestModeValues.GetCount() == 0))
				throw new CodedException(511, "This gateway does not support TestMode.");
			testMode = value;
			return 0;
		} // public int SetTestMode(bool value)
		
		public int SetTransactionAmount(string value)
		{
			return transactionAmount.Set(value);
		} // public int SetTransactionAmount(string value)
		
		public int SetTransactionDescription(string value)
		{
			return transactionDescription.Set(value);
		} // public int SetTransactionDescription(string value)
		
		public int SetTransactionId(string value)
		{
			return transactionId.Set(value);
		} // public int SetTransactionId(string value)
		
		public int SetAuthCode(string value)
		{
			return authCode.Set(value);
		} // public int SetAuthCode(string value)
		
		/// <summary>
		/// When true, ValidateRequest runs the routing number through HasValidCheckDigit before
		/// anything is sent.
		/// </summary>
		public int SetCheckRoutingNumber(bool value)
		{
			checkRoutingNumber = value;
			return 0;
		} // public int SetCheckRoutingNumber(bool value)
		
		public int SetConvenienceFee(string value)
		{
			return convenienceFee.Set(value);
		} // public int SetConvenienceFee(string value)
		
		public int SetMerchantCode(string value)
		{
			return merchantCode.Set(value);
		} // public int SetMerchantCode(string value)
		
		public int SetOtherHeaders(string value)
		{
			return otherHeaders.Set(value);
		} // public int SetOtherHeaders(string value)
		
		/// <summary>
		/// When true, the gateway-37 request escapes each form value for XML before placing it in
		/// the SOAP body.
		/// </summary>
		public int SetCyberSourceXMLEscape(bool value)
		{
			cyberSourceXmlEscape = value;
			return 0;
		} // public int SetCyberSourceXMLEscape(bool value)
		
		public int SetHeartlandStoreId(string value)
		{
			return heartlandStoreId.Set(value);
		} // public int SetHeartlandStoreId(string value)
		
		/// <summary>
		/// When true, the gateway-39 request sends the merchant password under the key gateway_id
		/// instead of the table's password field name.
		/// </summary>
		public int SetGoEMerchantUseGatewayId(bool value)
		{
			goEMerchantUseGatewayId = value;
			return 0;
		} // public int SetGoEMerchantUseGatewayId(bool value)
		
		/// <summary>
		/// Selects the recurring-check path of the gateway 97/98 processor, which then needs
		/// MerchantCode and sends the CheckInfoKey instead of bank details.
		/// </summary>
		public int SetPhoeniXGateProcessRecurringCheck(bool value)
		{
			phoeniXGateProcessRecurringCheck = value;
			return 0;
		} // public int SetPhoeniXGateProcessRecurringCheck(bool value)
		
		/// <summary>
		/// When true, the gateway 97/98 processor sends the literal check type Government in place
		/// of the account holder type.
		/// </summary>
		public int SetPhoeniXGateGovernmentCheck(bool value)
		{
			phoeniXGateGovernmentCheck = value;
			return 0;
		} // public int SetPhoeniXGateGovernmentCheck(bool value)
		
		public int SetPhoeniXGateCheckInfoKey(string value)
		{
			return phoeniXGateCheckInfoKey.Set(value);
		} // public int SetPhoeniXGateCheckInfoKey(string value)
		
		public int SetMerchantPartnersLast4Digits(string value)
		{
			return merchantPartnersLast4Digits.Set(value);
		} // public int SetMerchantPartnersLast4Digits(string value)
		
		public int SetMerchantPartnersProfileId(string value)
		{
			return merchantPartnersProfileId.Set(value);
		} // public int SetMerchantPartnersProfileId(string value)
		
		public int SetNetbanxAccountNumber(string value)
		{
			return netbanxAccountNumber.Set(value);
		} // public int SetNetbanxAccountNumber(string value)
		
		public int SetNetBillingVersion(string value)
		{
			return netBillingVersion.Set(value);
		} // public int SetNetBillingVersion(string value)
		
		public int SetOrbitalConnectionPassword(string value)
		{
			return orbitalConnectionPassword.Set(value);
		} // public int SetOrbitalConnectionPassword(string value)
		
		public int SetOrbitalConnectionUsername(string value)
		{
			return orbitalConnectionUsername.Set(value);
		} // public int SetOrbitalConnectionUsername(string value)
		
		/// <summary>
		/// Keeps the two profile indicators paired: any non-empty value also sets the override
		/// indicator to NO, and an empty value clears it. Because this runs on every set, a caller
		/// who wants a different override indicator must set it after this one.
		/// </summary>
		public int SetOrbitalCustomerProfileFromOrderInd(string value)
		{
			if (LengthOf(value) > 0)
				SetOrbitalCustomerProfileOrderOverrideInd("NO");
			else
				SetOrbitalCustomerProfileOrderOverrideInd("");
			return orbitalCustomerProfileFromOrderInd.Set(value);
		} // public int SetOrbitalCustomerProfileFromOrderInd(string value)
		
		public int SetOrbitalCustomerProfileOrderOverrideInd(string value)
		{
			return orbitalCustomerProfileOrderOverrideInd.Set(value);
		} // public int SetOrbitalCustomerProfileOrderOverrideInd(string value)
		
		public int SetPayDirectConvenienceFee(string value)
		{
			return payDirectConvenienceFee.Set(value);
		} // public int SetPayDirectConvenienceFee(string value)
		
		public int SetPayDirectMerchantAmount(string value)
		{
			return payDirectMerchantAmount.Set(value);
		} // public int SetPayDirectMerchantAmount(string value)
		
		public int SetPayDirectSettleMerchantCode(string value)
		{
			return payDirectSettleMerchantCode.Set(value);
		} // public int SetPayDirectSettleMerchantCode(string value)
		
		/// <summary>
		/// Stores the caller's object itself; null is tolerated because GetFieldValue recreates an
		/// empty account on first use.
		/// </summary>
		public void SetBankAccount(AccountInfo value)
		{
			bankAccount = value;
		} // public void SetBankAccount(AccountInfo value)
		
		public void SetBillingAddress(CustomerAggregate value)
		{
			billingAddress = value;
		} // public void SetBillingAddress(CustomerAggregate value)
		
		/// <summary>
		/// Accepts 0 (authorize), 1 (credit) and 2 (void); other values throw 503.
		/// ValidateTransactionType checks later whether the current gateway supports the type.
		/// </summary>
		public int SetTransactionType(int value)
		{
			if (!(value >= 0 && value < 3))
				throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
			transactionType = value;
			return 0;
		} // public int SetTransactionType(int value)
		
		/// <summary>
		/// Resets the base state first, then returns each field to its default. Most text settings
		/// are cleared, but the billing version restarts at 1 and the profile-from-order indicator
		/// at EMPTY. That indicator is set directly on the buffer, so the paired override indicator
		/// stays cleared. The gateway number goes back to 0 through SetGatewayNumber, so
		/// ConfigureGatewayFields runs for 0.
		/// </summary>
		public override void ResetState()
		{
			base.ResetState();
			bankAccount.Reset();
			billingAddress.ClearFields();
			response.Reset();
			checkNumber.Clear();
			companyName.Clear();
			originalTransactionId.Clear();
			SetGatewayNumber(0);
			invoiceNumber.Clear();
			driverLicenseNumber.Clear();
			driverLicenseState.Clear();
			licenseDOB.Clear();
			paymentType = 0;
			taxId.Clear();
			testMode = false;
			transactionAmount.Clear();
			transactionDescription.Clear();
			transactionId.Clear();
			authCode.Clear();
			checkRoutingNumber = false;
			convenienceFee.Clear();
			merchantCode.Clear();
			otherHeaders.Clear();
			cyberSourceXmlEscape = false;
			heartlandStoreId.Clear();
			goEMerchantUseGatewayId = false;
			phoeniXGateProcessRecurringCheck = false;
			phoeniXGateGovernmentCheck = false;
			phoeniXGateCheckInfoKey.Clear();
			merchantPartnersLast4Digits.Clear();
			merchantPartnersProfileId.Clear();
			netbanxAccountNumber.Clear();
			netBillingVersion.Set("1");
			orbitalConnectionPassword.Clear();
			orbitalConnectionUsername.Clear();
			orbitalCustomerProfileFromOrderInd.Set("EMPTY");
			orbitalCustomerProfileOrderOverrideInd.Clear();
			payDirectConvenienceFee.Clear();
			payDirectMerchantAmount.Clear();
			payDirectSettleMerchantCode.Clear();
			payFlowProInquiry = false;
		} // public override void ResetState()
		
		/// <summary>
		/// Named-setting interface. For each recognised name, a query returns the current value,
		/// and a set stores the parameter's value and returns an empty string. Boolean settings are
		/// read with GetBool and answer "True" or "False". Some names accept a second spelling that
		/// maps to the same field, and names not handled here fall through to the base class.
		/// </summary>
		protected internal override string ResolveField(IParameterSource parameter)
		{
			if (parameter.HasName("AuthCode"))
			{
				if (parameter.IsQuery())
					return AuthCode();
				else
				{
					SetAuthCode(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("CheckRoutingNumber"))
			{
				if (parameter.IsQuery())
					return CheckRoutingNumber() ? "True" : "False";
				else
				{
					SetCheckRoutingNumber(parameter.GetBool());
					return "";
				}
			}
			else
			if (parameter.HasName("ConvenienceFee"))
			{
				if (parameter.IsQuery())
					return ConvenienceFee();
				else
				{
					SetConvenienceFee(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("MerchantCode"))
			{
				if (parameter.IsQuery())
					return MerchantCode();
				else
				{
					SetMerchantCode(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("OtherHeaders"))
			{
				if (parameter.IsQuery())
					return OtherHeaders();
				else
				{
					SetOtherHeaders(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("CyberSourceXMLEscape"))
			{
				if (parameter.IsQuery())
					return CyberSourceXMLEscape() ? "True" : "False";
				else
				{
					SetCyberSourceXMLEscape(parameter.GetBool());
					return "";
				}
			}
			else
			if (parameter.HasName("HeartlandStoreId"))
			{
				if (parameter.IsQuery())
					return HeartlandStoreId();
				else
				{
					SetHeartlandStoreId(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("GoEMerchantUseGatewayId"))
			{
				if (parameter.IsQuery())
					return GoEMerchantUseGatewayId() ? "True" : "False";
				else
				{
					SetGoEMerchantUseGatewayId(parameter.GetBool());
					return "";
				}
			}
			else
			if (parameter.HasName("PhoeniXGateProcessRecurringCheck") || parameter.HasName("RepayProcessRecurringCheck"))
			{
				if (parameter.IsQuery())
					return PhoeniXGateProcessRecurringCheck() ? "True" : "False";
				else
				{
					SetPhoeniXGateProcessRecurringCheck(parameter.GetBool());
					return "";
				}
			}
			else
			if (parameter.HasName("PhoeniXGateGovernmentCheck") || parameter.HasName("RepayGovernmentCheck"))
			{
				if (parameter.IsQuery())
					return PhoeniXGateGovernmentCheck() ? "True" : "False";
				else
				{
					SetPhoeniXGateGovernmentCheck(parameter.GetBool());
					return "";
				}
			}
			else
			if (parameter.HasName("PhoeniXGateCheckInfoKey") || parameter.HasName("RepayCheckInfoKey"))
			{
				if (parameter.IsQuery())
					return PhoeniXGateCheckInfoKey();
				else
				{
					SetPhoeniXGateCheckInfoKey(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("MerchantPartnersLast4Digits"))
			{
				if (parameter.IsQuery())
					return MerchantPartnersLast4Digits();
				else
				{
					SetMerchantPartnersLast4Digits(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("MerchantPartnersProfileId"))
			{
				if (parameter.IsQuery())
					return MerchantPartnersProfileId();
				else
				{
					SetMerchantPartnersProfileId(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("NetbanxAccountNumber"))
			{
				if (parameter.IsQuery())
					return NetbanxAccountNumber();
				else
				{
					SetNetbanxAccountNumber(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("NetBillingVersion"))
			{
				if (parameter.IsQuery())
					return NetBillingVersion();
				else
				{
					SetNetBillingVersion(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("OrbitalConnectionPassword"))
			{
				if (parameter.IsQuery())
					return OrbitalConnectionPassword();
				else
				{
					SetOrbitalConnectionPassword(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("OrbitalConnectionUsername"))
			{
				if (parameter.IsQuery())
					return OrbitalConnectionUsername();
				else
				{
					SetOrbitalConnectionUsername(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("OrbitalCustomerProfileFromOrderInd"))
			{
				if (parameter.IsQuery())
					return OrbitalCustomerProfileFromOrderInd();
				else
				{
					SetOrbitalCustomerProfileFromOrderInd(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("OrbitalCustomerProfileOrderOverrideInd"))
			{
				if (parameter.IsQuery())
					return OrbitalCustomerProfileOrderOverrideInd();
				else
				{
					SetOrbitalCustomerProfileOrderOverrideInd(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("PayDirectConvenienceFee"))
			{
				if (parameter.IsQuery())
					return PayDirectConvenienceFee();
				else
				{
					SetPayDirectConvenienceFee(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("PayDirectMerchantAmount"))
			{
				if (parameter.IsQuery())
					return PayDirectMerchantAmount();
				else
				{
					SetPayDirectMerchantAmount(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("PayDirectSettleMerchantCode"))
			{
				if (parameter.IsQuery())
					return PayDirectSettleMerchantCode();
				else
				{
					SetPayDirectSettleMerchantCode(parameter.GetValue());
					return "";
				}
			}
			else
			if (parameter.HasName("PayFlowProInquiry"))
			{
				if (GatewayType() != 6)
					throw new CodedException(593, "The PayFlowProInquiry configuration setting is only available for the PayFlowPro gateway.");
				payFlowProInquiry = true;
				try
				{
					// A query, or a set with an empty value, reuses whatever TransactionId is
					// already stored.
					if (!parameter.IsQuery() && LengthOf(parameter.GetValue()) > 0)
					{
						SetTransactionId(parameter.GetValue());
					}
					RunTransaction();
				}
				finally
				{
					payFlowProInquiry = false;
				}
				return "";
			}
			else
			return base.ResolveField(parameter);
		} // L protected internal override string ResolveField(IParameterSource parameter)
		
		/// <summary>
		/// Creates the SpecialFields list on first use or empties it, then reapplies the
		/// configuration for the current gateway number and returns the result of
		/// ConfigureGatewayFields.
		/// </summary>
		public int ResetSpecialFields()
		{
			if (SpecialFields == null)
				SpecialFields = new ObjectList();
			else
				SpecialFields.Clear();
			return ConfigureGatewayFields(GatewayNumber);
		} // public int ResetSpecialFields()
		
		/// <summary>
		/// result is never changed, so a successful call always returns 0; failures come out as a
		/// CodedException from RunTransaction.
		/// </summary>
		public int Authorize()
		{
			int result = 0;
			SetTransactionType(0);
			RunTransaction();
			return result;
		} // public int Authorize()
		
		/// <summary>
		/// RunTransaction clears OriginalTransactionId afterwards, so the id passed here applies to
		/// this call only, while the amount stays stored after the call.
		/// </summary>
		public int Credit(string originalId, string amount)
		{
			int result = 0;
			SetTransactionType(1);
			SetOriginalTransactionId(originalId);
			SetTransactionAmount(amount);
			RunTransaction();
			return result;
		} // public int Credit(string originalId, string amount)
		
		/// <summary>
		/// Sends type 2 against the given original id and leaves the stored amount as it is, though
		/// some processors blank the amount for voids.
		/// </summary>
		public int VoidTransaction(string originalId)
		{
			int result = 0;
			SetTransactionType(2);
			SetOriginalTransactionId(originalId);
			RunTransaction();
			return result;
		} // public int VoidTransaction(string originalId)
		
		/// <summary>
		/// The type must index an entry of the gateway's TransactionTypes table, and that entry
		/// must not be the literal NULL, the marker these tables use for operations the gateway
		/// lacks. For example, with three entries where entry 2 is NULL, type 2 throws 593. The
		/// message buffer is built up front so both throws share one text.
		/// </summary>
		protected internal void ValidateTransactionType(int type)
		{
			TextBuffer message = new TextBuffer();
			message.Set("Invalid transaction type for this gateway.");
			if (!(type >= 0 && type < TransactionTypes.GetCount()))
				throw new CodedException(593, message.GetText());
			if (CompareOrdinal(TransactionTypes.GetItemText(type), "NULL") == 0)
				throw new CodedException(593, message.GetText());
		} // L protected internal void ValidateTransactionType(int type)
		
		/// <summary>
		/// Returns the true or the false half of the gateway's "true/false" format, taken from
		/// BooleanFormats item 1, or from True/False when that item is NULL. For "Yes/No" the slash
		/// is at 3: true keeps characters 0 to 2, giving Yes, and false drops the first 4, giving
		/// No. A format with no slash throws 508.
		/// </summary>
		private string GetBooleanValue(bool value)
		{
			TextBuffer formats = new TextBuffer();
			int slash;
			
			if (CompareOrdinal(BooleanFormats.GetItemText(1), "NULL") == 0)
			{
				formats.Set("True/False");
			}
			else
			{
				formats.Set(BooleanFormats.GetItemText(1));
			}
			slash = formats.IndexOf("/");
			if (slash < 0)
			{
				throw new CodedException(508, "Invalid True/False values specified for Level2 data.");
			}
			if (value)
			{
				formats.Slice(0, slash);
			}
			else
			{
				formats.RemoveStart(slash + 1);
			}
			return formats.GetText();
		} // L private string GetBooleanValue(bool value)
		
		/// <summary>
		/// Returns the gateway's wire name for a fixed request slot; the names NULL and FILLER mark
		/// slots the gateway does not use.
		/// </summary>
		private string GetFieldName(int index)
		{
			return RequestFields.GetItemText(index);
		} // L private string GetFieldName(int index)
		
		/// <summary>
		/// Maps the fixed request slot numbers 0 to 33, which all processors share, to the current
		/// value for that slot. Any other index throws 508, so AddRequestFields needs RequestFields
		/// to hold no more than 34 entries. The table-driven slots 4, 5, 31 and 33 turn a numeric
		/// setting into gateway text and return empty when the gateway has no usable entry.
		/// </summary>
		private string GetFieldValue(int index)
		{
			TextBuffer unused = new TextBuffer();
			
			// The setters accept null for these objects, so they are recreated here before any
			// slot reads them.
			if (bankAccount == null)
				bankAccount = new AccountInfo();
			if (billingAddress == null)
				billingAddress = new CustomerAggregate();
			switch (index)
			{
				case 0:
					return GetMerchantLogin();
				case 1:
					return GetMerchantPassword();
				case 2:
					return bankAccount.GetRoutingNumber();
				case 3:
					return bankAccount.GetAccountNumber();
				case 4:
					// An empty table means the gateway has no holder-type field; otherwise the
					// account class indexes the table.
					if (AccountHolderTypes.GetCount() == 0)
						return "";
					if (CompareOrdinal(AccountHolderTypes.GetItemText(bankAccount.GetAccountClass()), "NULL") == 0)
						return "";
					else
						return AccountHolderTypes.GetItemText(bankAccount.GetAccountClass());
				case 5:
					if (BankAccountTypes.GetCount() == 0)
						return "";
					if (CompareOrdinal(BankAccountTypes.GetItemText(bankAccount.GetAccountType()), "NULL") == 0)
						return "";
					else
						return BankAccountTypes.GetItemText(bankAccount.GetAccountType());
				case 6:
					return bankAccount.GetBankName();
				// Slot 7 prefers the explicit account holder name, then the billing full name,
				// then first and last name joined by one space. The space is added only when both
				// parts exist: Ann and Lee give "Ann Lee", and an empty first name with Lee gives
				// "Lee". With none of these set, the slot is empty.
				case 7:
					if (LengthOf(bankAccount.GetAccountHolderName()) > 0)
						return bankAccount.GetAccountHolderName();
					else
					if (LengthOf(billingAddress.GetFullName()) > 0 || LengthOf(billingAddress.GetFirstName()) > 0 || LengthOf(billingAddress.GetLastName()) > 0)
					{
						if (LengthOf(billingAddress.GetFullName()) > 0)
						{
							return billingAddress.GetFullName();
						}
						else
						{
							// ScratchBuffer is shared base state, so it is cleared before
							// building, and its text is returned before any other caller can reuse
							// it.
							ScratchBuffer.Clear();
							ScratchBuffer.Set(billingAddress.GetFirstName());
							if (ScratchBuffer.GetLength() > 0 && LengthOf(billingAddress.GetLastName()) > 0)
							ScratchBuffer.Append(" ");
							ScratchBuffer.Append(billingAddress.GetLastName());
							return ScratchBuffer.GetText();
						}
					}
					else
						return "";
				case 8:
					return DriverLicenseNumber();
				case 9:
					return DriverLicenseState();
				case 10:
					return LicenseDOB();
				case 11:
					return TaxId();
				case 12:
					return CompanyName();
				case 13:
					return billingAddress.GetId();
				// When the gateway has no separate last-name field (slot 15 named NULL), slot 14
				// carries the whole "first last" name so the surname is not lost; otherwise it
				// holds only the first name.
				case 14:
					if (CompareOrdinal(RequestFields.GetItemText(15), "NULL") == 0)
					{
						ScratchBuffer.Clear();
						ScratchBuffer.Set(billingAddress.GetFirstName());
						if (ScratchBuffer.GetLength() > 0 && LengthOf(billingAddress.GetLastName()) > 0)
						ScratchBuffer.Append(" ");
						ScratchBuffer.Append(billingAddress.GetLastName());
						return ScratchBuffer.GetText();
					}
					else
						return billingAddress.GetFirstName();
				case 15:
					return billingAddress.GetLastName();
				case 16:
					return billingAddress.GetAddress();
				case 17:
					return billingAddress.GetAddress2();
				case 18:
					return billingAddress.GetCity();
				case 19:
					return billingAddress.GetState();
				case 20:
					return billingAddress.GetZip();
				case 21:
					return billingAddress.GetCountry();
				case 22:
					return billingAddress.GetEmail();
				case 23:
					return billingAddress.GetPhone();
				case 24:
					return billingAddress.GetFax();
				// Gives the gateway's text for the current transaction type, or empty when the
				// gateway has no field for it.
				case 25:
					if (CompareOrdinal(RequestFields.GetItemText(25), "NULL") == 0)
						return "";
					else
						return TransactionTypes.GetItemText(TransactionType());
				case 26:
					return TransactionAmount();
				case 27:
					return TransactionId();
				case 28:
					return TransactionDescription();
				case 29:
					return InvoiceNumber();
				case 30:
					return OriginalTransactionId();
				case 31:
					// The SEC code text comes from SecCodes indexed by PaymentType; an empty table
					// or a NULL entry sends nothing.
					if (SecCodes.GetCount() == 0)
						return "";
					if (CompareOrdinal(SecCodes.GetItemText(PaymentType()), "NULL") == 0)
						return "";
					else
						return SecCodes.GetItemText(PaymentType());
				case 32:
					return CheckNumber();
				// Sends TestModeValues item 1 when test mode is on and item 0 when it is off, or
				// nothing when the gateway has no test-mode field or values.
				case 33:
					if (CompareOrdinal(RequestFields.GetItemText(33), "NULL") == 0)
						return "";
					if (TestModeValues.GetCount() == 0)
						return "";
					else
						return TestModeValues.GetItemText(TestMode() ? 1 : 0);
				default:
					throw new CodedException(508, "Error Indexing FieldVals.");
			} // switch (index)
		} // L private string GetFieldValue(int index)
		
		/// <summary>
		/// Central store for parsed response values: every parser passes a response slot number and
		/// raw text here. Carriage returns, line feeds and double quotes are stripped and entities
		/// decoded before storing, so no stored value holds a quote or a line break. The slots are
		/// 0 code, 1 text, 2 approval code, 3 transaction id, 4 CVV, 5 AVS, 6 invoice, 7 approved
		/// amount, 8 processor code, 9 error code and 10 error text. Any other slot throws 508, so
		/// ResponseFields tables must follow this order.
		/// </summary>
		protected internal override int OnFieldParsed(int index, string value)
		{
			int result = 0;
			TextBuffer text = new TextBuffer();
			
			text.Set(value);
			text.RemoveChar('\r');
			text.RemoveChar('\n');
			text.RemoveChar('"');
			Encoder.DecodeEntities(text);
			switch (index)
			{
				case 2:
					response.SetApprovalCode(text.GetText()); break;
				case 7:
					response.SetApprovedAmount(text.GetText()); break;
				case 5:
					response.SetAvsResult(text.GetText()); break;
				case 0:
					response.SetCode(text.GetText()); break;
				case 4:
					response.SetCvvResult(text.GetText()); break;
				case 9:
					response.SetErrorCode(text.GetText()); break;
				case 10:
					response.SetErrorText(text.GetText()); break;
				case 6:
					response.SetInvoiceNumber(text.GetText()); break;
				case 8:
					response.SetProcessorCode(text.GetText()); break;
				case 1:
					response.SetText(text.GetText()); break;
				case 3:
					response.SetTransactionId(text.GetText()); break;
				default:
					throw new CodedException(508, "Error Indexing ResponseVals.");
			} // switch (index)
			return result;
		} // L protected internal override int OnFieldParsed(int index, string value)
		
		/// <summary>
		/// Adds each fixed slot as a form field under the gateway's name. Slots named NULL or
		/// FILLER are skipped, and so are empty values unless includeEmpty is true. The special
		/// fields are then added in their stored order under the same empty-value rule, so fixed
		/// slots always come first. GetFieldValue runs twice for each slot sent, so it must stay
		/// free of side effects beyond its null repair.
		/// </summary>
		private int AddRequestFields(bool includeEmpty)
		{
			int result = 0;
			int i = 0;
			int j;
			while (i < RequestFields.GetCount())
			{
				if ((includeEmpty || LengthOf(GetFieldValue(i)) > 0) && CompareOrdinal(GetFieldName(i), "NULL") != 0 && CompareOrdinal(GetFieldName(i), "FILLER") != 0)
				{
					AddFormField(GetFieldName(i), GetFieldValue(i));
				}
				i++;
			}
			j = 0;
			while (j < ExtraFieldNames.GetCount())
			{
				if (includeEmpty || LengthOf(GetExtraFieldValue(j)) > 0)
				{
					AddFormField(GetExtraFieldName(j), GetExtraFieldValue(j));
				}
				j++;
			}
			return result;
		} // L private int AddRequestFields(bool includeEmpty)
		
		/// <summary>
		/// Sends the prepared body by POST to the gateway URL. A non-empty RawRequest is set as the
		/// body after the processor's own, so it takes its place. The response body is copied into
		/// response data on both success and failure, so processors can still parse an error reply
		/// after catching the exception.
		/// </summary>
		private int PostRequest()
		{
			int result = 0;
			
			try
			{
				if (RawRequest.GetLength() > 0)
				{
					SetRequestBody(RawRequest.GetText());
				}
				SetUrl(GetGatewayUrl());
				Send(2);
			}
			catch (CodedException ex)
			{
				response.SetData(GetEncodedResponse());
				throw ex;
			}
			response.SetData(GetEncodedResponse());
			return result;
		} // L private int PostRequest()
		
		/// <summary>
		/// Posts the raw request when one is set, and otherwise submits the collected form fields
		/// to the gateway URL. Either way the response body ends up in response data, also when the
		/// exchange throws.
		/// </summary>
		private int SubmitRequest()
		{
			int result = 0;
			
			try
			{
				if (RawRequest.GetLength() > 0)
				{
					PostRequest();
				}
				else
				{
					SetUrl(GetGatewayUrl());
					SubmitForm();
				}
			}
			catch (CodedException ex)
			{
				response.SetData(GetEncodedResponse());
				throw ex;
			}
			response.SetData(GetEncodedResponse());
			return result;
		} // L private int SubmitRequest()
		
		/// <summary>
		/// The three parsers differ only in how the response text is split into ResponseFields
		/// (name/value, delimited or XML paths); each one then recomputes approval from the stored
		/// code.
		/// </summary>
		private int ParseResponse(string data)
		{
			int result = 0;
			
			ParseFields(ResponseFields, data);
			UpdateApproval();
			return result;
		} // L private int ParseResponse(string data)
		
		private int ParseDelimitedResponse(string data, char delimiter, bool quoted)
		{
			int result = 0;
			
			SplitFields(ResponseFields, data, delimiter, quoted);
			UpdateApproval();
			return result;
		} // L private int ParseDelimitedResponse(string data, char delimiter, bool quoted)
		
		/// <summary>
		/// Looks up the XML values under the root path "/" using the paths listed in
		/// ResponseFields.
		/// </summary>
		private int ParseXmlResponse(string data)
		{
			int result = 0;
			
			ParseXmlFields(ResponseFields, data, "/");
			UpdateApproval();
			return result;
		} // L private int ParseXmlResponse(string data)
		
		/// <summary>
		/// Sets approved to true exactly when the stored response code appears in the gateway's
		/// SuccessValues list. With SuccessValues {"1","A"}, code "1" approves and "2" does not. It
		/// runs after parsing, so it overrides any approval set earlier.
		/// </summary>
		private int UpdateApproval()
		{
			if (SuccessValues.IndexOfItem(response.GetCode()) >= 0)
				response.SetApproved(true);
			else
				response.SetApproved(false);
			return 0;
		} // L private int UpdateApproval()
		
		/// <summary>
		/// These checks run before anything is sent. The transaction type must be supported, the
		/// routing number's check digit is tested when requested, and BooleanFormats item 0 decides
		/// the amount format. With "True", an amount like 1250 throws 511 because a decimal point
		/// is required; with "False", 12.50 throws because the amount must be whole pennies. An
		/// empty amount passes both checks.
		/// </summary>
		private int ValidateRequest()
		{
			int result = 0;
			ValidateTransactionType(TransactionType());
			if (CheckRoutingNumber())
			{
				HasValidCheckDigit(bankAccount.GetRoutingNumber());
			}
			if (CompareOrdinal(BooleanFormats.GetItemText(0), "True") == 0 && transactionAmount.GetLength() > 0)
			{
				if (transactionAmount.IndexOf(".") == -1)
					throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
			}
			else
			if (CompareOrdinal(BooleanFormats.GetItemText(0), "False") == 0 && transactionAmount.GetLength() > 0)
			{
				if (transactionAmount.IndexOf(".") != -1)
					throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
			}
			return result;
		} // L private int ValidateRequest()
		
		/// <summary>
		/// Runs one transaction from end to end: validation, reset of the previous exchange, a
		/// gateway-specific build, send and parse, then restoring the per-call state. The saved
		/// gateway URL and payment type are put back, and OriginalTransactionId is cleared, on both
		/// the success and the failure path. This matters because several processors change the URL
		/// or payment type for a single call and would otherwise leave them changed for the next
		/// one.
		/// </summary>
		private int RunTransaction()
		{
			int result = 0;
			
			// When the gateway uses the same wire name for the transaction id and the original
			// transaction id, the transaction id is blanked so the form does not carry that name
			// twice with different values.
			if (LengthOf(OriginalTransactionId()) > 0 && GatewayType() > 0)
			{
				if (CompareOrdinal(RequestFields.GetItemText(30), RequestFields.GetItemText(27)) == 0)
				{
					SetTransactionId("");
				}
			}
			// Gateway 0 is the reset state and has no processor.
			if (GatewayType() == 0)
				throw new CodedException(510, "Must specify gateway");
			ValidateRequest();
			// Loads the special fields before any processor reads the extra-field values.
			LoadExtraFields(SpecialFields);
			int savedPaymentType = 0;
			TextBuffer savedUrl = new TextBuffer();
			
			// Clears the previous exchange, the response, the query and form lists and the XML
			// parser state, so nothing from an earlier transaction leaks into this request or its
			// parse.
			ClearLastExchange(0);
			response.Reset();
			QueryKeys.Clear();
			QueryValues.Clear();
			FormKeys.Clear();
			XmlParser.Restart();
			
			TextBuffer savedValue = new TextBuffer();
			
			// The content type is read before ResetRequest(2) and set again afterwards, so it
			// survives the request reset.
			savedValue.Set(GetContentType());
			ResetRequest(2);
			SetExtraHeaders(OtherHeaders());
			SetTimeoutSeconds(0);
			SetRequestContentType(savedValue.GetText());
			savedUrl.Set(GetGatewayUrl());
			
			// Credits force the payment type to 3 for account class 1 and to 1 otherwise; the
			// caller's value is saved here and restored after the run. SecCodes is indexed by this
			// value, so the SEC code sent for a credit depends only on the account class.
			savedPaymentType = PaymentType();
			if (TransactionType() == 1)
			{
				if (bankAccount.GetAccountClass() == 1)
					SetPaymentType(3);
				else
					SetPaymentType(1);
			}
			try
			{
				// Each gateway number selects one processor, and several numbers share one; for
				// example, 41, 33, 24 and 34 all use the socket-based XML order builder. Numbers
				// not listed throw 508.
				switch (GatewayType())
				{
					case 86:
						ProcessPayTypeCheck(); break;
					case 78:
						RunSaveTransaction(); break;
					case 35:
						ProcessAchDirect(); break;
					case 68:
						ProcessAdyen(); break;
					case 1:
						ProcessAuthorizeNet(); break;
					case 82:
						RunAchTender(); break;
					case 67:
						ProcessBluePay(); break;
					case 64:
						ProcessPaymentFieldGateway(); break;
					case 41:
						ProcessLinkPoint(); break;
					case 32:
						ProcessMicrHtmlGateway(); break;
					case 37:
						ProcessCyberSource(); break;
					case 2:
						ProcessNcn(); break;
					case 27:
						ProcessNetBilling(); break;
					case 33:
						ProcessLinkPoint(); break;
					case 90:
						ProcessGovConnect(); break;
					case 39:
						ProcessGoEMerchant(); break;
					case 73:
						ProcessAchAccountTypeGateway(); break;
					case 62:
						ProcessJcxAch(); break;
					case 66:
						ProcessClearCommerce(); break;
					case 17:
						ProcessEcho(); break;
					case 4:
						ProcessDefaultFormGateway(); break;
					case 65:
						ProcessJetPay(); break;
					case 24:
						ProcessLinkPoint(); break;
					case 63:
						ProcessLitle(); break;
					case 15:
						ProcessCheckVerify(); break;
					case 31:
						ProcessInterfaceDriver(); break;
					case 75:
						ProcessNetbanx(); break;
					case 5:
						ProcessNetBilling(); break;
					case 28:
						ProcessPaymentCheck(); break;
					case 42:
						ProcessDefaultFormGateway(); break;
					case 23:
						ProcessOrbital(); break;
					case 84:
						ProcessPayDirect(); break;
					case 22:
						ProcessMicrHtmlGateway(); break;
					case 6:
						ProcessPayFlowPro(); break;
					case 21:
						ProcessClearCommerce(); break;
					case 36:
						ProcessAchDirect(); break;
					case 83:
						ProcessPaymentCheck(); break;
					case 70:
						ProcessPayTrace(); break;
					case 97:
					case 98:
						ProcessPhoeniXGate(); break;
					case 9:
						ProcessRequestKeyGateway(); break;
					case 8:
						ProcessOnlineCheck(); break;
					case 30:
						ProcessCheckVerify(); break;
					case 61:
						ProcessQbms(); break;
					case 50:
						ProcessFixedPositionGateway(); break;
					case 45:
						ProcessSterling(); break;
					case 44:
						ProcessCheckVerify(); break;
					case 40:
						ProcessTransFirst(); break;
					case 74:
						ProcessPaymentCheck(); break;
					case 19:
						ProcessSavingsFlagGateway(); break;
					case 7:
						ProcessUsaEpay(); break;
					case 54:
						ProcessPaymentCheck(); break;
					case 87:
						ProcessInterfaceDriver(); break;
					case 34:
						ProcessLinkPoint(); break;
					default:
						throw new CodedException(508, "Gateway does not contain a method definition.");
				} // switch (GatewayType())
			}
			catch (CodedException ex)
			{
				// The same restores happen here before rethrowing, so a failed run leaves the URL
				// and payment type as the caller set them.
				base.SetGatewayUrl(savedUrl.GetText());
				SetOriginalTransactionId("");
				SetPaymentType(savedPaymentType);
				throw ex;
			}
			base.SetGatewayUrl(savedUrl.GetText());
			SetOriginalTransactionId("");
			SetPaymentType(savedPaymentType);
			return result;
		} // L private int RunTransaction()
		
		/// <summary>
		/// Form post for gateway 86. It adds paytype=check for authorizations and credits only,
		/// sends the non-empty fields, then parses the name/value reply and writes it out.
		/// </summary>
		private int ProcessPayTypeCheck()
		{
			int result = 0;
			
			if (TransactionType() == 0 || TransactionType() == 1)
			{
				AddFormField("paytype","check");
			}
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessPayTypeCheck()
		
		/// <summary>
		/// Gateway 78. A void clears the amount and sends only slot 1 and the original id. Other
		/// types send every slot, empty ones included, plus a transactioncode made of the
		/// account-type text followed by the transaction-type text. The operation name is appended
		/// when the URL ends in a slash; a URL ending in gateway.asmx first gains one.
		/// </summary>
		protected internal int RunSaveTransaction()
		{
			int result = 0;
			
			// The cleared amount stays cleared after the call, since it is stored in the shared
			// field.
			if (TransactionType() == 2)
				SetTransactionAmount("");
			TextBuffer text = new TextBuffer();
			
			if (TransactionType() == 2)
			{
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(true);
				text.Append(GetFieldValue(5));
				text.Append(GetFieldValue(25));
				AddFormField("transactioncode", text.GetText());
			}
			TextBuffer url = new TextBuffer();
			
			url.Set(GetGatewayUrl());
			if (url.EndsWith("gateway.asmx"))
			{
				url.Append("/");
			}
			if (url.EndsWith("/"))
			{
				if (TransactionType() == 2)
					url.Append("VoidTransaction");
				else
					url.Append("SaveSingleTransaction");
			}
			// Save operations need an eed date. It is built from the first three date parts unless
			// the caller supplied eed as a special field.
			if (url.EndsWith("SaveSingleTransaction") || url.EndsWith("SaveRecurringTransaction"))
			{
				if (ExtraFieldNames.IndexOfItem("eed") == -1)
				{
					ValueList dateParts = new ValueList();
					TextBuffer date = new TextBuffer();
					
					// WriteFixedFields fills dateParts; only its first three items are joined
					// here, with no separators.
					WriteFixedFields(dateParts,true,true);
					date.Append(dateParts.GetItemText(0));
					date.Append(dateParts.GetItemText(1));
					date.Append(dateParts.GetItemText(2));
					AddFormField("eed", date.GetText());
				}
			}
			base.SetGatewayUrl(url.GetText());
			SubmitRequest();
			text.Clear();
			text.Set(response.GetData());
			text.Set(BufferUtil.Convert(9, text.GetText()));
			// A reply wrapped in a string element carries a nested Response document. It is read
			// path by path into code, text and transaction id, and any parse error ends the
			// reading silently while keeping the values found so far. Other replies go through the
			// generic XML parse.
			int stringPos = text.IndexOf("<string");
			if (stringPos != -1)
			{
				try
				{
					MarkupParser parser = new MarkupParser(null, new object());
					
					parser.Restart();
					parser.SetBuildTree(true);
					parser.WriteString(text.GetText());
					parser.ValidatePath("/string/Response/Code");
					OnFieldParsed(0, parser.GetCurrentValue());
					if (CompareOrdinal(response.GetCode(), "856") == 0)
						response.SetApproved(true);
					parser.ValidatePath("/string/Response/Message");
					OnFieldParsed(1, parser.GetCurrentValue());
					parser.ValidatePath("/string/Response/Value");
					OnFieldParsed(3, parser.GetCurrentValue());
				}
				catch (CodedException )
				{
				}
			}
			else
			{
				ParseXmlResponse(text.GetText());
			}
			UpdateApproval();
			return result;
		} // L protected internal int RunSaveTransaction()
		
		/// <summary>
		/// SOAP request for gateway 68, which requires the shopperIP special field. Authorizations
		/// send the amount (currency defaults to USD), the bank account with countryCode from a
		/// special field, the terminal id as merchant account, plus invoice, email, shopperIP and
		/// billing id. Credits and voids send a modification request with the original id; voids
		/// clear the amount first, so no amount element is written. A failed post is swallowed, and
		/// whatever reply arrived is still parsed.
		/// </summary>
		private int ProcessAdyen()
		{
			int result = 0;
			
			if (LengthOf(base.FindExtraFieldValue("shopperIP")) == 0)
				throw new CodedException(593, "You must specify the 'shopperIP' SpecialField for this gateway.");
			
			TextBuffer request = new TextBuffer();
			TextBuffer paymentNs = new TextBuffer();
			TextBuffer commonNs = new TextBuffer();
			
			paymentNs.Set("http://payment.services.adyen.com");
			commonNs.Set("http://common.services.adyen.com");
			
			request.Append("<?xml version=\"1.0\"?>\r\n");
			request.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\" \r\n");
			request.Append("               xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" \r\n ");
			request.Append("               xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n");
			request.Append("  <soap:Body>\r\n");
			request.Append("<");
			request.Append(GetFieldValue(25));
			request.Append("");
			request.Append(paymentNs.GetText());
			request.Append("\">\r\n");
			switch (TransactionType())
			{
				case 0:
					request.Append("    <ns1:paymentRequest>\r\n");
					if (LengthOf(TransactionAmount()) > 0)
					{
						request.Append("      <amount xmlns=\"http://payment.services.adyen.com\">\r\n");
						AppendNamespacedElement(request,"currency", LengthOf(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "USD",commonNs.GetText());
						AppendNamespacedElement(request,GetFieldName(26), GetFieldValue(26),commonNs.GetText());
						request.Append("      </amount>\r\n");
					}
					request.Append("      <bankAccount xmlns=\"http://payment.services.adyen.com\">\r\n");
					Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
					Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
					Encoder.WriteElement(request, "countryCode", base.FindExtraFieldValue("countryCode"));
					Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
					Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6));
					Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
					request.Append("      </bankAccount>\r\n");
					AppendNamespacedElement(request,"merchantAccount",GetTerminalId(),paymentNs.GetText());
					AppendNamespacedElement(request,GetFieldName(29), GetFieldValue(29),paymentNs.GetText());
					AppendNamespacedElement(request,GetFieldName(22), GetFieldValue(22),paymentNs.GetText());
					AppendNamespacedElement(request,"shopperIP", base.FindExtraFieldValue("shopperIP"),paymentNs.GetText());
					AppendNamespacedElement(request,GetFieldName(13), GetFieldValue(13),paymentNs.GetText());
					request.Append("</ns1:paymentRequest>\r\n");
					break;
				case 1:
				case 2:
					if (TransactionType() == 2)
						SetTransactionAmount("");
					request.Append("<ns1:modificationRequest>\r\n");
					AppendNamespacedElement(request,"merchantAccount",GetTerminalId(),paymentNs.GetText());
					if (LengthOf(TransactionAmount()) > 0)
					{
						request.Append("<modificationAmount xmlns=\"");
						request.Append(paymentNs.GetText());
						request.Append("\">\r\n");
						AppendNamespacedElement(request,"currency", LengthOf(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "USD",commonNs.GetText());
						AppendNamespacedElement(request, GetFieldName(26), GetFieldValue(26),commonNs.GetText());
						request.Append("</modificationAmount>\r\n");
					}
					AppendNamespacedElement(request, GetFieldName(30), GetFieldValue(30),paymentNs.GetText());
					request.Append("</ns1:modificationRequest>\r\n");
					break;
				default:
					throw new CodedException(511, "Invalid transaction type for this gateway.");
			} // switch (TransactionType())
			request.Append("    </");
			request.Append(GetFieldValue(25));
			request.Append(">\r\n");
			request.Append("  </soap:Body>\r\n");
			request.Append("</soap:Envelope>\r\n");
			SetRequestContentType("application/soap+xml");
			SetRequestBody(request.GetText());
			SetPassword(GetMerchantLogin());
			SetAuthUser(GetMerchantPassword());
			try
			{
				PostRequest();
			}
			catch (CodedException )
			{
			}
			ParseAdyenResponse(response.GetData());
			return result;
		} // L private int ProcessAdyen()
		
		/// <summary>
		/// Writes nothing for an empty value, so optional elements are left out rather than sent
		/// empty.
		/// </summary>
		private int AppendNamespacedElement(TextBuffer target, string name, string value, string ns)
		{
			int result = 0;
			if (LengthOf(value) == 0)
				return 0;
			target.Append("<");
			target.Append(name);
			target.Append("");
			target.Append(ns);
			target.Append("\">");
			target.Append(value);
			target.Append("</");
			target.Append(name);
			target.Append(">\r\n");
			return result;
		} // L private int AppendNamespacedElement(TextBuffer target, string name, string value, string ns)
		
		/// <summary>
		/// After the generic XML parse, a reply that filled only the processor code has that value
		/// moved into the code slot, so approval can be decided from it. The additionalData entries
		/// under the first child of the first body element are then read as key/value pairs.
		/// avsResult goes into the AVS slot and cvcResult into the CVV slot, and any parse failure
		/// is ignored.
		/// </summary>
		private int ParseAdyenResponse(string data)
		{
			int result = 0;
			
			ParseXmlResponse(data);
			if (LengthOf(response.GetCode()) == 0 && LengthOf(response.GetProcessorCode()) > 0)
			{
				response.SetCode(response.GetProcessorCode());
				response.SetProcessorCode("");
			}
			UpdateApproval();
			
			MarkupParser parser = new MarkupParser(null, new object());
			
			try
			{
				parser.ResetParser();
				parser.SetBuildTree(true);
				parser.WriteString(data);
				parser.ValidatePath("/Envelope/Body/[1]/[1]/additionalData");
				int count = parser.GetCurrentLength();
				// Children are addressed with 1-based indexes, matching the [i] path syntax.
				for (int i = 1; i <= count; i++)
				{
					TextBuffer path = new TextBuffer();
					TextBuffer key = new TextBuffer();
					TextBuffer value = new TextBuffer();
					
					path.Set("/Envelope/Body/[1]/[1]/additionalData/[");
					path.Append(i);
					path.Append("]/key");
					parser.ValidatePath(path.GetText());
					key.Set(parser.GetCurrentValue());
					parser.ValidatePath("../value");
					value.Set(parser.GetCurrentValue());
					if (key.EqualsText("avsResult"))
						response.SetAvsResult(value.GetText());
					else
					if (key.EqualsText("cvcResult"))
						response.SetCvvResult(value.GetText());
				}
			}
			catch (CodedException )
			{
			}
			return result;
		} // L private int ParseAdyenResponse(string data)
		
		/// <summary>
		/// Form post for gateway 1. x_bank_acct_type is CHECKING for personal checking,
		/// BUSINESSCHECKING for business checking and SAVINGS for personal savings; business
		/// savings is rejected with 593. The reply is split on the delimiter set by the
		/// x_delim_char special field, using its first character, and the last such field wins. The
		/// delimiter falls back to a comma when none is set or the character read is NUL.
		/// </summary>
		private int ProcessAuthorizeNet()
		{
			int result = 0;
			
			AddRequestFields(false);
			if (bankAccount.GetAccountType() == 0 && bankAccount.GetAccountClass() == 0)
			{
				AddFormField("x_bank_acct_type", "CHECKING");
			}
			else
			if (bankAccount.GetAccountType() == 0 && bankAccount.GetAccountClass() == 1)
			{
				AddFormField("x_bank_acct_type", "BUSINESSCHECKING");
			}
			else
			if (bankAccount.GetAccountType() == 1 && bankAccount.GetAccountClass() == 0)
			{
				AddFormField("x_bank_acct_type", "SAVINGS");
			}
			else
			{
				throw new CodedException(593, "A Business Savings account is not a valid AccountClass and AccountType for this gateway.");
			}
			
			SubmitRequest();
			char delimiter = ',';
			int i = 0;
			while (i < ExtraFieldNames.GetCount())
			{
				if (CompareOrdinal("x_delim_char", ExtraFieldNames.GetItemText(i)) == 0)
				{
					TextBuffer value = new TextBuffer();
					
					value.Set(ExtraFieldValues.GetItemText(i));
					delimiter = value.CharAt(0);
				}
				i++;
			}
			if (delimiter == '\0')
				delimiter = ',';
			ParseDelimitedResponse(response.GetData(), delimiter, true);
			// With a hash secret configured, the MD5 hex of secret, login, returned transaction id
			// and amount must equal FormKeys item 37. Otherwise 542 is thrown, after the response
			// has already been parsed.
			if (LengthOf(GetHashSecret()) > 0)
			{
				HashBuilder hash = new HashBuilder();
				
				hash.SetText(GetHashSecret());
				hash.AppendText(GetMerchantLogin());
				hash.AppendText(response.GetTransactionId());
				hash.AppendText(TransactionAmount());
				hash.ComputeMd5();
				hash.EncodeHex();
				if (CompareOrdinal(hash.GetText(), FormKeys.GetItemText(37)) != 0)
				throw new CodedException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
			}
			return result;
		} // L private int ProcessAuthorizeNet()
		
		/// <summary>
		/// Gateway 82 sends the non-empty fields plus tender_type=ACH. A failed submit is
		/// swallowed, so the error reply is still parsed and written out.
		/// </summary>
		protected internal int RunAchTender()
		{
			int result = 0;
			
			AddRequestFields(false);
			AddFormField("tender_type", "ACH");
			try
			{
				SubmitRequest();
			}
			catch (CodedException )
			{
			}
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L protected internal int RunAchTender()
		
		/// <summary>
		/// Gateway 67. PAYMENT_ACCOUNT joins account type, routing number and account number with
		/// colons: S, 123 and 456 give "S:123:456". TAMPER_PROOF_SEAL is the uppercase MD5 hex of
		/// password, login, transaction type, amount, original id, the first-name slot and that
		/// account string, joined in exactly this order; any change to the order changes the seal.
		/// </summary>
		private int ProcessBluePay()
		{
			int result = 0;
			TextBuffer account = new TextBuffer();
			
			AddRequestFields(false);
			account.Append(GetFieldValue(5));
			account.Append(":");
			account.Append(GetFieldValue(2));
			account.Append(":");
			account.Append(GetFieldValue(3));
			AddFormField("PAYMENT_ACCOUNT", account.GetText());
			HashBuilder seal = new HashBuilder();
			
			seal.AppendText(GetFieldValue(1));
			seal.AppendText(GetFieldValue(0));
			seal.AppendText(GetFieldValue(25));
			seal.AppendText(GetFieldValue(26));
			seal.AppendText(GetFieldValue(30));
			seal.AppendText(GetFieldValue(14));
			seal.AppendText(account.GetText());
			seal.ComputeMd5();
			seal.EncodeHex();
			seal.MakeUpper();
			AddFormField("TAMPER_PROOF_SEAL", seal.GetText());
			// Sends the terminal id as USER_ID only when it is set.
			if (LengthOf(GetTerminalId()) > 0)
			{
				AddFormField("USER_ID", GetTerminalId());
			}
			try
			{
				SubmitRequest();
			}
			catch (CodedException )
			{
			}
			ParseBluePayResponse(response.GetData());
			return result;
		} // L private int ProcessBluePay()
		
		/// <summary>
		/// Any code other than "1", compared ignoring case, copies the reply text and code into the
		/// error fields.
		/// </summary>
		private int ParseBluePayResponse(string data)
		{
			int result = 0;
			
			ParseResponse(response.GetData());
			response.WriteFields();
			if (CompareIgnoreCase(response.GetCode(), "1") != 0)
			{
				response.SetErrorText(response.GetText());
				response.SetErrorCode(response.GetCode());
			}
			return result;
		} // L private int ParseBluePayResponse(string data)
		
		/// <summary>
		/// Gateway 64. A credit against an original id sends a refund with only credentials, amount
		/// and original id. A void sends credentials, type, original id and the payment special
		/// field. Everything else sends all non-empty slots.
		/// </summary>
		private int ProcessPaymentFieldGateway()
		{
			int result = 0;
			
			if (TransactionType() == 1 && LengthOf(OriginalTransactionId()) > 0)
			{
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField("type", "refund");
				AddFormField(GetFieldName(26), GetFieldValue(26));
				AddFormField(GetFieldName(30), GetFieldValue(30));
			}
			else
			if (TransactionType() == 2)
			{
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(25), GetFieldValue(25));
				AddFormField(GetFieldName(30), GetFieldValue(30));
				AddFormField("payment", base.FindExtraFieldValue("payment"));
			}
			else
			{
				AddRequestFields(false);
			}
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessPaymentFieldGateway()
		
		/// <summary>
		/// XML order document for gateways 66 and 21, where every value carries a DataType
		/// attribute. The mode element takes the test-mode value unless a Mode special field
		/// overrides it. Credits and voids refer to the original id. Authorizations add the
		/// consumer email, a check payment block and, when any address slot is filled, a bill-to
		/// block. The amount block is written only for a non-empty amount.
		/// </summary>
		private int ProcessClearCommerce()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");
			request.Append("<EngineDocList>\n");
			request.Append("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
			request.Append("  <EngineDoc>\n");
			request.Append("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
			request.Append("    <User>");
			AppendDataTypeElement(request,"Alias", GetMerchantAlias(),"String");
			AppendDataTypeElement(request,"ClientId", GetTerminalId(),"S32");
			AppendDataTypeElement(request, GetFieldName(0), GetFieldValue(0),"String");
			AppendDataTypeElement(request, GetFieldName(1), GetFieldValue(1),"String");
			request.Append("    </User>\n");
			request.Append("    <Instructions>\n");
			request.Append("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
			request.Append("    </Instructions>\n");
			request.Append("    <OrderFormDoc>\n");
			TextBuffer mode = new TextBuffer();
			mode.Set(GetFieldValue(33));
			if (LengthOf(base.FindExtraFieldValue("Mode")) > 0)
				mode.Set(base.FindExtraFieldValue("Mode"));
			AppendDataTypeElement(request, GetFieldName(33), mode.GetText(),"String");
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				AppendDataTypeElement(request, GetFieldName(30), GetFieldValue(30),"String");
			}
			else
			{
				AppendDataTypeElement(request, GetFieldName(27), GetFieldValue(27),"String");
				request.Append("      <Consumer>\n");
				AppendDataTypeElement(request, GetFieldName(22), GetFieldValue(22),"String");
				request.Append("        <PaymentMech>\n");
				request.Append("          <Type DataType=\"String\">Check</Type>\n");
				request.Append("          <Check>\n");
				AppendDataTypeElement(request, "AuthType", base.FindExtraFieldValue("AuthType"),"S32");
				AppendDataTypeElement(request, GetFieldName(2), GetFieldValue(2),"String");
				AppendDataTypeElement(request, GetFieldName(3), GetFieldValue(3),"String");
				AppendDataTypeElement(request, GetFieldName(5), GetFieldValue(5),"S32");
				AppendDataTypeElement(request, GetFieldName(32), GetFieldValue(32),"String");
				AppendDataTypeElement(request, GetFieldName(4), GetFieldValue(4),"S32");
				AppendDataTypeElement(request, GetFieldName(31), GetFieldValue(31),"String");
				request.Append("          </Check>\n");
				request.Append("        </PaymentMech>\n");
				if (!IsBillingAddressEmpty())
				{
					request.Append("        <BillTo>\n");
					request.Append("          <Location>\n");
					AppendDataTypeElement(request, GetFieldName(22), GetFieldValue(22),"String");
					AppendDataTypeElement(request, GetFieldName(13), GetFieldValue(13),"String");
					AppendDataTypeElement(request, GetFieldName(24), GetFieldValue(24),"String");
					AppendDataTypeElement(request, GetFieldName(23), GetFieldValue(23),"String");
					request.Append("            <Address>\n");
					AppendDataTypeElement(request, GetFieldName(16), GetFieldValue(16),"String");
					AppendDataTypeElement(request, GetFieldName(17), GetFieldValue(17),"String");
					AppendDataTypeElement(request, GetFieldName(20), GetFieldValue(20),"String");
					AppendDataTypeElement(request, GetFieldName(18), GetFieldValue(18),"String");
					AppendDataTypeElement(request, GetFieldName(19), GetFieldValue(19),"String");
					AppendDataTypeElement(request, GetFieldName(14), GetFieldValue(14),"String");
					AppendDataTypeElement(request, GetFieldName(15), GetFieldValue(15),"String");
					AppendDataTypeElement(request, GetFieldName(12), GetFieldValue(12),"String");
					AppendDataTypeElement(request, GetFieldName(21), GetFieldValue(21),"String");
					request.Append("            </Address>\n");
					request.Append("          </Location>\n");
					request.Append("        </BillTo>\n");
				}
				request.Append("      </Consumer>\n");
			}
			request.Append("      <Transaction>\n");
			AppendDataTypeElement(request, GetFieldName(29), GetFieldValue(29),"String");
			AppendDataTypeElement(request, GetFieldName(25), GetFieldValue(25),"String");
			if (LengthOf(TransactionAmount()) > 0)
			{
				request.Append("        <CurrentTotals>\n");
				request.Append("          <Totals>\n");
				AppendDataTypeElement(request, GetFieldName(26), GetFieldValue(26),"Money");
				request.Append("          </Totals>\n");
				request.Append("        </CurrentTotals>\n");
			}
			request.Append("      </Transaction>\n");
			request.Append("    </OrderFormDoc>\n");
			request.Append("  </EngineDoc>\n");
			request.Append("</EngineDocList>\n");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			// An error code of 1 with the text Approved. describes success, so both error fields
			// are cleared.
			if (response.ErrorCode.EqualsText("1") && response.ErrorText.EqualsText("Approved."))
			{
				response.SetErrorCode("");
				response.SetErrorText("");
			}
			return result;
		} // L private int ProcessClearCommerce()
		
		/// <summary>
		/// Skips empty values. Money elements also get a Currency attribute, 840 when no currency
		/// code is set: Total, 12.50 and Money give &lt;Total DataType="Money"
		/// Currency="840"&gt;12.50&lt;/Total&gt;.
		/// </summary>
		private int AppendDataTypeElement(TextBuffer target, string name, string value, string dataType)
		{
			int result = 0;
			TextBuffer element;
			if (LengthOf(value) == 0)
				return 0;
			element = new TextBuffer();
			element.Set("<");
			element.Append(name);
			element.Append(" DataType=\"");
			element.Append(dataType);
			if (CompareOrdinal(dataType, "Money") == 0)
			{
				element.Append("\" Currency=\"");
				element.Append(LengthOf(GetCurrencyCode()) == 0 ? "840" : GetCurrencyCode());
			}
			element.Append("\">");
			element.Append(value);
			element.Append("</");
			element.Append(name);
			element.Append(">\n");
			target.Append(element.GetText());
			return result;
		} // L private int AppendDataTypeElement(TextBuffer target, string name, string value, string dataType)
		
		/// <summary>
		/// True only when address, second address line, zip, city, state, both name slots and
		/// country are all empty; email, phone, fax and company do not count.
		/// </summary>
		private bool IsBillingAddressEmpty()
		{
			return LengthOf(GetFieldValue(16)) == 0 && LengthOf(GetFieldValue(17)) == 0 && LengthOf(GetFieldValue(20)) == 0 && LengthOf(GetFieldValue(18)) == 0 && LengthOf(GetFieldValue(19)) == 0 && 
				LengthOf(GetFieldValue(14)) == 0 && LengthOf(GetFieldValue(15)) == 0 && LengthOf(GetFieldValue(21)) == 0;
		} // L private bool IsBillingAddressEmpty()
		
		/// <summary>
		/// SOAP request for gateway 37 that carries name=value pairs, one per line, built from the
		/// form fields collected first. Voids send login, invoice, a void-service flag and the
		/// original id. Other types send all non-empty slots; the tax id goes under a company or a
		/// personal name depending on the account class. They also send a one-letter account type
		/// and the debit or credit service flag. The flags come from GetBooleanValue, so they
		/// follow the gateway's true/false format.
		/// </summary>
		private int ProcessCyberSource()
		{
			int result = 0;
			TextBuffer request;
			int i;
			FormDataPart part;
			
			if (TransactionType() == 2)
			{
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(29), GetFieldValue(29));
				AddFormField("voidService_run", GetBooleanValue(true));
				AddFormField("voidService_debitRequestID", GetFieldValue(30));
			}
			else
			{
				AddRequestFields(false);
				if (LengthOf(GetFieldValue(11)) > 0)
				{
					AddFormField(bankAccount.GetAccountClass() == 1 ? "billTo_companyTaxID" : "customer_ssn", GetFieldValue(11));
				}
				// S for personal savings, C for personal checking and X for business checking;
				// business savings is refused with 593.
				if (bankAccount.GetAccountClass() == 0)
				{
					if (bankAccount.GetAccountType() == 1)
					{
						AddFormField("check_accountType", "S");
					}
					else
					{
						AddFormField("check_accountType", "C");
					}
				}
				else
				if (bankAccount.GetAccountType() == 0)
				{
					AddFormField("check_accountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				if (TransactionType() == 0)
				{
					AddFormField("ecDebitService_run", GetBooleanValue(true));
				}
				else
				{
					AddFormField("ecCreditService_run", GetBooleanValue(true));
					AddFormField("ecCreditService_debitRequestID", GetFieldValue(30));
				}
			}
			
			request = new TextBuffer();
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			request.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
			request.Append("  <soap:Header>\n");
			request.Append("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
			request.Append("");
			Encoder.WriteElement(request,"wsse:Username", GetMerchantLogin());
			request.Append("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
			request.Append(GetMerchantPassword());
			request.Append("</wsse:Password>\n");
			request.Append("      </wsse:UsernameToken>\n");
			request.Append("    </wsse:Security>\n");
			request.Append("  </soap:Header>\n");
			request.Append("  <soap:Body Id=\"MsgBody\">\n");
			request.Append("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
			i = 0;
			// Newlines go only between pairs, not after the last one.
			while (i < base.GetFormPartCount())
			{
				part = GetFormPart(i);
				request.Append(part.GetDispositionName());
				request.Append("=");
				if (CyberSourceXMLEscape())
					request.AppendXmlEscaped(part.GetContentId());
				else
					request.Append(part.GetContentId());
				if (i < base.GetFormPartCount() - 1)
				{
					request.Append("\n");
				}
				i++;
			}
			request.Append("</nvpRequest>");
			request.Append("</soap:Body></soap:Envelope>");
			SetRequestBody(request.GetText());
			// On failure the error reply is parsed before rethrowing, so the response fields
			// reflect it. On success the numeric reason code in the reply text is replaced by its
			// description.
			try
			{
				PostRequest();
			}
			catch (CodedException ex)
			{
				ParseResponse(response.GetData());
				throw ex;
			}
			ParseResponse(response.GetData());
			SetCyberSourceReasonText(response.Text.ToInt());
			return result;
		} // L private int ProcessCyberSource()
		
		/// <summary>
		/// Rewrites the response text as "code: description"; for example, 204 becomes "204:
		/// Insufficient funds in the account.". Code 0 stays as just "0", and unlisted codes get
		/// "Unknown Reason Code.".
		/// </summary>
		private int SetCyberSourceReasonText(int reasonCode)
		{
			TextBuffer text = new TextBuffer();
			
			text.Append(reasonCode);
			if (reasonCode != 0)
			{
				text.Append(": ");
				switch (reasonCode)
				{
					case 100:
						text.Append("Successful transaction."); break;
					case 101:
						text.Append("The request is missing one or more required fields."); break;
					case 102:
						text.Append("One or more fields in the request contains invalid data."); break;
					case 150:
						text.Append("Error - General system failure."); break;
					case 151:
						text.Append("Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server."); break;
					case 152:
						text.Append("Error - The request was received, but a service did not finish running in time."); break;
					case 200:
						text.Append("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the Address Verification Service (AVS) check."); break;
					case 201:
						text.Append("The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor."); break;
					case 202:
						text.Append("Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file."); break;
					case 203:
						text.Append("General decline of the card. No other information provided by the issuing bank."); break;
					case 204:
						text.Append("Insufficient funds in the account."); break;
					case 205:
						text.Append("Stolen or lost card."); break;
					case 207:
						text.Append("Issuing bank unavailable."); break;
					case 208:
						text.Append("Inactive card or card not authorized for card-not-present transactions."); break;
					case 209:
						text.Append("American Express Card Identification Digits (CID) did not match."); break;
					case 210:
						text.Append("The card has reached the credit limit."); break;
					case 211:
						text.Append("Invalid card verification number."); break;
					case 221:
						text.Append("The customer matched an entry on the processor's negative file."); break;
					case 230:
						text.Append("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check."); break;
					case 231:
						text.Append("Invalid account number."); break;
					case 232:
						text.Append("The card type is not accepted by the payment processor."); break;
					case 233:
						text.Append("General decline by the processor."); break;
					case 234:
						text.Append("There is a problem with your CyberSource merchant configuration."); break;
					case 235:
						text.Append("The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount."); break;
					case 236:
						text.Append("Processor failure."); break;
					case 237:
						text.Append("The authorization has already been reversed."); break;
					case 238:
						text.Append("The authorization has already been captured."); break;
					case 239:
						text.Append("The requested transaction amount must match the previous transaction amount."); break;
					case 240:
						text.Append("The card type sent is invalid or does not correlate with the credit card number."); break;
					case 241:
						text.Append("The request ID is invalid."); break;
					case 242:
						text.Append("You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request."); break;
					case 243:
						text.Append("The transaction has already been settled or reversed."); break;
					case 246:
						text.Append("The capture or credit is not voidable because the capture or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided."); break;
					case 247:
						text.Append("You requested a credit for a capture that was previously voided."); break;
					case 250:
						text.Append("Error - The request was received, but there was a timeout at the payment processor."); break;
					default:
						text.Append("Unknown Reason Code."); break;
				}
			}
			response.SetText(text.GetText());
			return 0;
		} // L private int SetCyberSourceReasonText(int reasonCode)
		
		/// <summary>
		/// Form post for gateway 2. NCNAccountType is the holder type, a space and the account
		/// type; NCNTran is the SEC code followed by the transaction-type text. The comma-split
		/// reply is then read by position rather than through ResponseFields.
		/// </summary>
		private int ProcessNcn()
		{
			int result = 0;
			
			AddFormField("PaymentType", "Check");
			AddRequestFields(false);
			TextBuffer text = new TextBuffer();
			text.Set(GetFieldValue(4));
			text.Append(" ");
			text.Append(GetFieldValue(5));
			AddFormField("NCNAccountType", text.GetText());
			text.Clear();
			text.Set(GetFieldValue(31));
			text.Append(GetFieldValue(25));
			AddFormField("NCNTran", text.GetText());
			SubmitRequest();
			ParseDelimitedResponse(response.GetData(), ',', true);
			// The first item must exist and be at least 5 characters long, or 512 is thrown.
			if (FormKeys.GetCount() == 0 || FormKeys.GetLength(0) < 5)
			{
				throw new CodedException(512, "Truncated response from Gateway.");
			}
			TextBuffer first = new TextBuffer();
			
			text.Clear();
			text.Set(FormKeys.GetItemText(0));
			// The first character of item 0 is the outcome: Y becomes code 0, N code 1 and U code
			// 2, and anything else goes through OnCharField. For Y with a space in the item, its
			// last six characters are the approval code: "YAPPROVED 123456" gives "123456". The
			// characters after the first become the response text, here "APPROVED 123456".
			switch (text.CharAt(0))
			{
				case 'Y':
					OnFieldParsed(0, "0");
					first.Set(FormKeys.GetItemText(0));
					if (first.IndexOf(" ") > 0)
					{
						text.Set(FormKeys.GetItemText(0));
						text.Slice(FormKeys.GetLength(0) - 6, FormKeys.GetLength(0));
						OnFieldParsed(2, text.GetText());
					}
					break;
				case 'N':
					OnFieldParsed(0, "1");
					break;
				case 'U':
					OnFieldParsed(0, "2");
					break;
				default:
					OnCharField(0, text.CharAt(0));
					break;
			} // switch (text.CharAt(0))
			// Approval is worked out right after the code is set; the fields read below do not
			// affect it.
			UpdateApproval();
			text.Set(FormKeys.GetItemText(0));
			text.Slice(1, FormKeys.GetLength(0));
			OnFieldParsed(1, text.GetText());
			// Items 1 and 2 carry the AVS and CVV results as their next-to-last character, read
			// only when the item is longer than 5 characters.
			if (FormKeys.GetLength(1) > 5)
			{
				text.Set(FormKeys.GetItemText(1));
				OnCharField(5, text.CharAt(FormKeys.GetLength(1) - 2));
			}
			if (FormKeys.GetLength(2) > 5)
			{
				text.Set(FormKeys.GetItemText(2));
				OnCharField(4, text.CharAt(FormKeys.GetLength(2) - 2));
			}
			// Items 3 and 4 are the invoice and the transaction id; item 5 holds the approved
			// amount after its first equals sign, so "AMT=12.50" gives 12.50.
			OnFieldParsed(6, FormKeys.GetItemText(3));
			OnFieldParsed(3, FormKeys.GetItemText(4));
			text.Set(FormKeys.GetItemText(5));
			if (text.IndexOf("=") > 0)
			{
				text.RemoveStart(text.IndexOf("=") + 1);
				OnFieldParsed(7, text.GetText());
			}
			return result;
		} // L private int ProcessNcn()
		
		/// <summary>
		/// Gateways 41, 33, 24 and 34 send an XML order over a direct socket instead of HTTP. The
		/// order groups merchant, options, amount, check details, billing and transaction details.
		/// The bank state comes from a bankstate special field, or else from the driver license
		/// state, and accounttype joins holder type and account type. A number parsed from the
		/// address is added as addrnum only when it is nonzero.
		/// </summary>
		private int ProcessLinkPoint()
		{
			int result = 0;
			
			TextBuffer request = new TextBuffer();
			TextBuffer work = new TextBuffer();
			
			request.Append("<order>\n");
			request.Append("  <merchantinfo>\n");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0), true);
			request.Append("\n  </merchantinfo>\n");
			request.Append("  <orderoptions>\n");
			Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25), true);
			Encoder.WriteElement(request, GetFieldName(33), GetFieldValue(33));
			request.Append("\n  </orderoptions>\n");
			request.Append("  <payment>\n");
			Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26), true);
			request.Append("\n  </payment>\n");
			request.Append("  <telecheck>\n");
			Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3), true);
			Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2), true);
			Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
			Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6), true);
			work.Clear();
			work.Set(base.FindExtraFieldValue("bankstate"));
			if (work.GetLength() == 0)
				work.Set(GetFieldValue(9));
			Encoder.WriteElement(request,"bankstate", work.GetText(), true);
			Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8), true);
			Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9), true);
			work.Clear();
			work.Set(GetFieldValue(4));
			work.Append(GetFieldValue(5));
			Encoder.WriteElement(request,"accounttype", work.GetText(), true);
			Encoder.WriteElement(request, GetFieldName(11), GetFieldValue(11));
			request.Append("\n  </telecheck>\n");
			request.Append("  <billing>\n");
			int addressNumber = ((ChannelState)this).ParseNumber(billingAddress.GetAddress());
			if (addressNumber != 0)
			{
				work.Clear();
				work.Append(addressNumber);
				Encoder.WriteElement(request,"addrnum", work.GetText());
			}
			Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
			Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
			Encoder.WriteElement(request, GetFieldName(12), GetFieldValue(12));
			Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
			Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
			Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
			Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
			Encoder.WriteElement(request, GetFieldName(21), GetFieldValue(21));
			Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
			Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
			Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
			Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
			request.Append("\n  </billing>\n");
			request.Append("  <transactiondetails>\n");
			Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
			Encoder.WriteElement(request,"transactionorigin", base.FindExtraFieldValue("transactionorigin"));
			request.Append("\n  </transactiondetails>\n");
			if (LengthOf(GetFieldValue(28)) > 0)
			{
				request.Append("  <notes>\n");
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
				request.Append("\n  </notes>\n");
			}
			request.Append("</order>");
			SetRequestContentType("application/url-encoded");
			SetRequestBody(request.GetText());
			
			TextBuffer host = new TextBuffer();
			int hostStart = 0;
			int portSeparator = 0;
			host.Set(GetGatewayUrl());
			hostStart = host.IndexOf("://");
			hostStart = hostStart < 0 ? 0 : hostStart + 3;
			host.RemoveStart(hostStart);
			portSeparator = host.LastIndexOf(":");
			int port = 0;
			if (portSeparator == -1)
			{
				port = 1129;
			}
			else
			{
				work.Clear();
				work.Set(host.GetText());
				work.RemoveStart(portSeparator + 1);
				port = work.ToInt();
			}
			host.Slice(0, portSeparator == -1 ? host.GetLength() : portSeparator);
			((HttpRequestBase)this).transferState = 2;
			exchangeState = 1;
			((ChannelBase)this).SetSslStartMode(1);
			SetLineEnd(ChannelState.EmptyBytes);
			
			// If sending fails, the connection is closed before the exception is rethrown.
			Connect(host.GetText(), port);
			try
			{
				SendAll(GetPostData());
			}
			catch (CodedException ex)
			{
				Disconnect(false);
				throw ex;
			}
			ReceiveAll();
			
			response.SetData(GetEncodedResponse());
			
			// Wraps the reply in a root element so it parses as one document under the /root/
			// paths.
			work.Set("<root>");
			work.Append(response.GetData());
			work.Append("</root>");
			ParseXmlFields(ResponseFields, work.GetText(), "/root/");
			UpdateApproval();
			// Keeps only the fourth character of the CVV value, so "ABCD" becomes "D"; shorter
			// values are cleared.
			if (LengthOf(response.GetCvvResult()) >= 4)
			{
				work.Set(response.GetCvvResult());
				work.Slice(3, 4);
				response.SetCvvResult(work.GetText());
			}
			else
			{
				response.SetCvvResult("");
			}
			return result;
		} // L private int ProcessLinkPoint()
		
		/// <summary>
		/// SOAP request for gateway 90, whose operation element is named by the transaction-type
		/// table. Type 0 sends a payment with amount, fee, payment medium and bank details, an SSN
		/// for personal accounts or a company name and federal tax id for business accounts, and a
		/// nested billing address. Type 1 sends a refund of amount and fee against the original id.
		/// Any other type throws 593.
		/// </summary>
		private int ProcessGovConnect()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			TextBuffer address = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\" encoding=\"utf-8\" ?>\r\n");
			request.Append("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
			request.Append("<soap:Body>\r\n");
			request.Append("<");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			request.Append(" xmlns=\"http://govconnect.com/epay\">\r\n");
			request.Append("<request>\r\n");
			request.Append("<Header>\r\n");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(request,"PaymentChannel", base.FindExtraFieldValue("PaymentChannel"));
			Encoder.WriteElement(request,"SourceIP", base.FindExtraFieldValue("SourceIP"));
			request.Append("\r\n</Header>\r\n");
			switch (TransactionType())
			{
				case 0:
					Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
					Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
					Encoder.WriteElement(request,"PaymentAmount", GetFieldValue(26), true);
					Encoder.WriteElement(request,"ConvenienceFee", ConvenienceFee());
					request.Append("\r\n<PaymentInfo>\r\n");
					// A business account whose PaymentMedium special field is eCheck is sent as
					// BusinessCheck instead.
					if (bankAccount.GetAccountClass() == 1 && CompareOrdinal(base.FindExtraFieldValue("PaymentMedium"), "eCheck") == 0)
						Encoder.WriteElement(request,"PaymentMedium", "BusinessCheck");
					else
						Encoder.WriteElement(request,"PaymentMedium", base.FindExtraFieldValue("PaymentMedium"));
					request.Append("\r\n<PaymentInfoEFT>\r\n");
					Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
					Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
					Encoder.WriteElement(request,"BankState", base.FindExtraFieldValue("BankState"));
					Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6));
					Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8));
					Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
					if (bankAccount.GetAccountClass() == 0)
					{
						Encoder.WriteElement(request,"SSN", GetFieldValue(11));
					}
					else
					{
						Encoder.WriteElement(request, GetFieldName(12), GetFieldValue(12));
						Encoder.WriteElement(request,"FederalTaxID", GetFieldValue(11));
					}
					Encoder.WriteElement(request,"AuthorizationMedium", base.FindExtraFieldValue("AuthorizationMedium"));
					Encoder.WriteElement(request,"PreNoteStatus", base.FindExtraFieldValue("PreNoteStatus"));
					// The address elements are built in a separate buffer and written as the
					// content of one AddressBilling element.
					address.Clear();
					Encoder.WriteElement(address, GetFieldName(14), GetFieldValue(14));
					Encoder.WriteElement(address, GetFieldName(15), GetFieldValue(15));
					Encoder.WriteElement(address, GetFieldName(23), GetFieldValue(23));
					Encoder.WriteElement(address, GetFieldName(22), GetFieldValue(22));
					Encoder.WriteElement(address, GetFieldName(16), GetFieldValue(16));
					Encoder.WriteElement(address, GetFieldName(17), GetFieldValue(17));
					Encoder.WriteElement(address, GetFieldName(18), GetFieldValue(18));
					Encoder.WriteElement(address, GetFieldName(19), GetFieldValue(19));
					Encoder.WriteElement(address, GetFieldName(20), GetFieldValue(20));
					Encoder.WriteElement(address, GetFieldName(21), GetFieldValue(21));
					Encoder.WriteElement(request,"AddressBilling", address.GetText());
					request.Append("\r\n</PaymentInfoEFT>\r\n");
					request.Append("</PaymentInfo>\r\n");
					break;
				case 1:
					Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
					Encoder.WriteElement(request,"RefundAmount", GetFieldValue(26), true);
					Encoder.WriteElement(request,"ConvenienceFeeRefundAmount", ConvenienceFee());
					break;
				default:
					throw new CodedException(593, "Transaction Type not supported.");
			} // switch (TransactionType())
			request.Append("</request>\r\n");
			request.Append("</");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			request.Append(">\r\n");
			request.Append("</soap:Body>\r\n");
			request.Append("</soap:Envelope>\r\n");
			SetRequestContentType("text/xml; charset=utf-8");
			SetRequestBody(request.GetText());
			try
			{
				PostRequest();
			}
			catch (CodedException ex)
			{
				ParseXmlResponse(response.GetData());
				MarkupParser parser = new MarkupParser(null, new object());
				
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				if (parser.HasNode(""))
				{
					parser.ValidatePath("");
					throw new CodedException(ex.ErrorCode(), parser.GetCurrentValue());
				}
				else
					throw ex;
			}
			ParseXmlResponse(response.GetData());
			if (TransactionType() == 2)
			{
				response.SetApprovedAmount(TryGetProperty("/Envelope/Body/[1]/[1]/RefundAmount"));
			}
			return result;
		} // L private int ProcessGovConnect()
		
		/// <summary>
		/// XML of FIELD elements for gateway 39, keyed by wire name; it includes empty values and
		/// every special field. The reply's FIELDS children are flattened into "key=value" lines,
		/// each child's first attribute being the key, so the name/value parser can read them. XML
		/// that cannot be walked becomes error 513.
		/// </summary>
		private int ProcessGoEMerchant()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			request.Append("<TRANSACTION>\n");
			request.Append("  <FIELDS>\n");
			AppendFieldElement(request, GetFieldName(0), GetFieldValue(0));
			AppendFieldElement(request, GoEMerchantUseGatewayId() ? "gateway_id" : GetFieldName(1), GetFieldValue(1));
			AppendFieldElement(request, GetFieldName(25), GetFieldValue(25));
			AppendFieldElement(request, GetFieldName(29), GetFieldValue(29));
			AppendFieldElement(request, GetFieldName(26), GetFieldValue(26));
			AppendFieldElement(request, GetFieldName(28), GetFieldValue(28));
			AppendFieldElement(request, GetFieldName(2), GetFieldValue(2));
			AppendFieldElement(request, GetFieldName(3), GetFieldValue(3));
			AppendFieldElement(request, GetFieldName(5), GetFieldValue(5));
			AppendFieldElement(request, GetFieldName(6), GetFieldValue(6));
			AppendFieldElement(request, GetFieldName(7), GetFieldValue(7));
			AppendFieldElement(request, GetFieldName(16), GetFieldValue(16));
			AppendFieldElement(request, GetFieldName(17), GetFieldValue(17));
			AppendFieldElement(request, GetFieldName(18), GetFieldValue(18));
			AppendFieldElement(request, GetFieldName(19), GetFieldValue(19));
			AppendFieldElement(request, GetFieldName(20), GetFieldValue(20));
			AppendFieldElement(request, GetFieldName(21), GetFieldValue(21));
			AppendFieldElement(request, GetFieldName(22), GetFieldValue(22));
			AppendFieldElement(request, GetFieldName(23), GetFieldValue(23));
			AppendFieldElement(request, GetFieldName(13), GetFieldValue(13));
			int i = 0;
			while (i < GetExtraFieldCount())
			{
				AppendFieldElement(request, GetExtraFieldName(i), GetExtraFieldValue(i));
				i++;
			}
			request.Append("  </FIELDS>\n");
			request.Append("</TRANSACTION>");
			SetRequestContentType("text/xml");
			SetRequestBody(request.GetText());
			PostRequest();
			
			
			MarkupParser parser = new MarkupParser(null, new object());
			TextBuffer fields = new TextBuffer();
			
			try
			{
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				parser.ValidatePath("/RESPONSE/FIELDS");
				int count = parser.GetCurrentLength();
				for (i = 1; i <= count; i++)
				{
					TextBuffer path = new TextBuffer();
					
					path.Set("/RESPONSE/FIELDS/[");
					path.Append(i);
					path.Append("]");
					parser.ValidatePath(path.GetText());
					fields.Append(parser.GetAttributeValue(0));
					fields.Append("=");
					fields.Append(parser.GetCurrentValue());
					fields.Append("\n");
				}
			}
			catch (CodedException )
			{
				throw new CodedException(513, "Unable to parse response: Invalid XML");
			}
			ParseResponse(fields.GetText());
			UpdateApproval();
			return result;
		} // L private int ProcessGoEMerchant()
		
		/// <summary>
		/// Always writes the element, even for an empty value.
		/// </summary>
		private int AppendFieldElement(TextBuffer target, string key, string value)
		{
			int result = 0;
			TextBuffer element = new TextBuffer();
			
			element.Append("<FIELD KEY=\"");
			element.Append(key);
			element.Append("\">");
			element.Append(value);
			element.Append("</FIELD>\n");
			target.Append(element.GetText());
			return result;
		} // L private int AppendFieldElement(TextBuffer target, string key, string value)
		
		/// <summary>
		/// Gateway 73 needs a customer name or a company name; the account type field joins holder
		/// type text and account type text.
		/// </summary>
		private int ProcessAchAccountTypeGateway()
		{
			int result = 0;
			if (LengthOf(GetFieldValue(14)) == 0 && LengthOf(GetFieldValue(12)) == 0)
				throw new CodedException(593, "You must set either the Customer's Name or the CompanyName.");
			TextBuffer accountType = new TextBuffer();
			
			AddRequestFields(false);
			accountType.Append(GetFieldValue(4));
			accountType.Append(GetFieldValue(5));
			AddFormField("x_ach_account_type", accountType.GetText());
			SubmitRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessAchAccountTypeGateway()
		
		/// <summary>
		/// Gateway 62 enforces SEC rules first: a credit needs payment type 1 or 3, type 1 needs a
		/// personal account (class 0) and type 3 a business account (class 1). The SOAP request
		/// carries credentials and the store id, bank and customer details, and a submit date and
		/// authorization date in the form part1/part2/part0. Every special field follows.
		/// </summary>
		private int ProcessJcxAch()
		{
			int result = 0;
			if (TransactionType() == 1 && PaymentType() != 1 && PaymentType() != 3)
				throw new CodedException(593, "PaymentType must be set to 'CCD' or 'PPD' when performing a credit.");
			if (PaymentType() == 1 && bankAccount.GetAccountClass() != 0)
				throw new CodedException(593, "Bank AccountClass must be set to 'Personal' when the 'PPD' PaymentType is specified.");
			if (PaymentType() == 3 && bankAccount.GetAccountClass() != 1)
				throw new CodedException(593, "Bank AccountClass must be set to 'Business' when the 'CCD' PaymentType is specified.");
			
			TextBuffer request = new TextBuffer();
			ValueList dateParts = new ValueList();
			TextBuffer date = new TextBuffer();
			
			request.Append("<soapenv:Envelope xmlns:soapenv=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:ach=\"http://ach.services.web.jcx.com\">\n");
			request.Append(" <soapenv:Header/>\n");
			request.Append(" <soapenv:Body>\n");
			request.Append("   <ach:submitAchRequest>\n");
			request.Append("     <auth>\n");
			Encoder.WriteElement(request,"authenticationType", "0");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(request,"storeId", HeartlandStoreId());
			request.Append("     </auth>\n");
			request.Append("     <achFullRequest>\n");
			Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
			Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
			Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
			Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
			Encoder.WriteElement(request, GetFieldName(31), GetFieldValue(31));
			Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
			Encoder.WriteElement(request, GetFieldName(12), GetFieldValue(12));
			Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
			Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
			Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
			Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
			Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
			Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
			Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
			Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
			Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
			Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
			WriteFixedFields(dateParts,true,true);
			date.Set(dateParts.GetItemText(1));
			date.Append("/");
			date.Append(dateParts.GetItemText(2));
			date.Append("/");
			date.Append(dateParts.GetItemText(0));
			Encoder.WriteElement(request,"submit_date", date.GetText());
			Encoder.WriteElement(request,"authorization_date_on_file", date.GetText());
			int i = 0;
			while (i < GetExtraFieldCount())
			{
				Encoder.WriteElement(request, GetExtraFieldName(i), GetExtraFieldValue(i), true);
				i++;
			}
			request.Append("     </achFullRequest>\n");
			request.Append("   </ach:submitAchRequest>\n");
			request.Append(" </soapenv:Body>\n");
			request.Append("</soapenv:Envelope>\n");
			SetRequestBody(request.GetText());
			SetRequestContentType("text/xml;charset=UTF-8");
			// These headers are passed to SetExtraHeaders as one string, so OtherHeaders is
			// appended after the SOAPAction header to keep the caller's headers.
			TextBuffer headers = new TextBuffer();
			headers.Set("SOAPAction: \"submitAchRequest\"");
			if (LengthOf(OtherHeaders()) > 0)
			{
				headers.Append("\r\n");
				headers.Append(OtherHeaders());
			}
			SetExtraHeaders(headers.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			
			// The number parsed from the response code selects the result text.
			SetJcxResultText(((ChannelState)this).ParseNumber(response.GetCode()));
			return result;
		} // L private int ProcessJcxAch()
		
		/// <summary>
		/// Maps the gateway's result code to text, and codes other than 0 also copy that text into
		/// the error text. An unlisted code such as 2 gives "Unknown Reason Code." and is treated
		/// as an error.
		/// </summary>
		private int SetJcxResultText(int code)
		{
			int result = 0;
			switch (code)
			{
				case 0:
					response.SetText("ACH OK."); break;
				case 1:
					response.SetText("Validation error."); break;
				case 4:
					response.SetText("Data base error."); break;
				case 8:
					response.SetText("System error."); break;
				case 16:
					response.SetText("System error."); break;
				case 32:
					response.SetText("Authentication error: wrong login/password."); break;
				case 128:
					response.SetText("Authentication error: Unknown store."); break;
				case 256:
					response.SetText("Authentication error: wrong authentication type."); break;
				default:
					response.SetText("Unknown Reason Code."); break;
			}
			if (code != 0)
				response.SetErrorText(response.GetText());
			return result;
		} // L private int SetJcxResultText(int code)
		
		/// <summary>
		/// Form post for gateway 17 with ec_account_type (holder type plus account type) and
		/// ec_transaction_dt (the six date parts run together). The text between the ECHOTYPE1 tags
		/// becomes the response text. The ECHOTYPE3 section is parsed as XML only when both of its
		/// tags are present.
		/// </summary>
		private int ProcessEcho()
		{
			int result = 0;
			TextBuffer text = new TextBuffer();
			ValueList dateParts = new ValueList();
			
			AddRequestFields(false);
			text.Append(GetFieldValue(4));
			text.Append(GetFieldValue(5));
			AddFormField("ec_account_type", text.GetText());
			text.Clear();
			WriteFixedFields(dateParts,true,true);
			text.Append(dateParts.GetItemText(0));
			text.Append(dateParts.GetItemText(1));
			text.Append(dateParts.GetItemText(2));
			text.Append(dateParts.GetItemText(3));
			text.Append(dateParts.GetItemText(4));
			text.Append(dateParts.GetItemText(5));
			AddFormField("ec_transaction_dt", text.GetText());
			SubmitRequest();
			TextBuffer data = new TextBuffer();
			data.Set(response.GetData());
			int start = data.IndexOf("<ECHOTYPE1>");
			int end = data.IndexOf("</ECHOTYPE1>");
			if (start != -1 && end != -1)
			{
				// "<ECHOTYPE1>" is 11 characters, so start + 11 begins right after the opening
				// tag, and the slice stops before the closing tag.
				data.Slice(start + 11, end);
				response.SetText(data.GetText());
			}
			data.Set(response.GetData());
			start = data.IndexOf("<ECHOTYPE3>");
			if (start == -1)
				return result;
			end = data.IndexOf("</ECHOTYPE3>");
			if (end == -1)
				return result;
			// "</ECHOTYPE3>" is 12 characters, so end + 12 keeps the whole section, both tags
			// included, for the XML parser.
			data.Slice(start, end + 12);
			ParseXmlResponse(data.GetText());
			return result;
		} // L private int ProcessEcho()
		
		/// <summary>
		/// Gateways 4 and 42. After parsing, the code is set from whether an approval code came
		/// back: "0" when one did, "1" when not. Approval is then recomputed from that code.
		/// </summary>
		private int ProcessDefaultFormGateway()
		{
			int result = 0;
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			if (LengthOf(response.GetApprovalCode()) == 0)
			{
				OnFieldParsed(0, "1");
			}
			else
			{
				OnFieldParsed(0, "0");
			}
			UpdateApproval();
			response.WriteFields();
			return result;
		} // L private int ProcessDefaultFormGateway()
		
		/// <summary>
		/// XML for gateway 65; invoice and login are required. Special fields are written first,
		/// then every named slot except the bank slots 2 to 5 and the check number, which go inside
		/// the ACH element instead. The Type attribute is SAVINGS or CHECKING for personal accounts
		/// and BUSINESSCK for business checking; business savings throws 593. The SEC attribute
		/// carries the SEC code text.
		/// </summary>
		private int ProcessJetPay()
		{
			int result = 0;
			TextBuffer request;
			int i, field;
			if (LengthOf(InvoiceNumber()) == 0)
				throw new CodedException(593, "The Invoice property is required for this gateway.");
			if (LengthOf(GetFieldValue(0)) == 0)
				throw new CodedException(593, "You must set the MerchantLogin property (JetPay 'TerminalId') for the JetPay gateway.");
			request = new TextBuffer();
			request.Append("<JetPay>");
			i = 0;
			while (i < GetExtraFieldCount())
			{
				Encoder.WriteElement(request, GetExtraFieldName(i), GetExtraFieldValue(i));
				i++;
			}
			field = 0;
			while (field < RequestFields.GetCount())
			{
				if (CompareOrdinal(GetFieldName(field), "NULL") != 0 && CompareOrdinal(GetFieldName(field), "FILLER") != 0)
				{
					if (!((field >= 2 && field <= 5) || field == 32))
					{
						Encoder.WriteElement(request, GetFieldName(field), GetFieldValue(field));
					}
				}
				field++;
			}
			request.Append("<ACH Type=\"");
			if (bankAccount.GetAccountClass() == 0)
			{
				if (bankAccount.GetAccountType() == 1)
				{
					request.Append("SAVINGS\" ");
				}
				else
				{
					request.Append("CHECKING\" ");
				}
			}
			else
			if (bankAccount.GetAccountType() == 0)
			{
				request.Append("BUSINESSCK\" ");
			}
			else
			{
				throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
			}
			request.Append("SEC=\"");
			request.Append(GetFieldValue(31));
			request.Append("\">");
			Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
			Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
			Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
			request.Append("</ACH>");
			request.Append("</JetPay>");
			SetRequestContentType("text/xml; charset=\"utf-8\"");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessJetPay()
		
		/// <summary>
		/// XML for gateway 63; MerchantCode and a transaction description are required. The
		/// operation element is named by the transaction-type table and carries optional id,
		/// reportGroup (from the description slot) and customerId (from the billing id) attributes.
		/// Authorizations need an invoice and send amount, order source, billing address and an
		/// echeck block. Credits send the original id and amount; voids send only the original id.
		/// </summary>
		private int ProcessLitle()
		{
			int result = 0;
			if (LengthOf(MerchantCode()) == 0)
				throw new CodedException(593, "This gateway requires the MerchantCode config be set with the merchant id supplied to you by Litle.");
			if (LengthOf(TransactionDescription()) == 0)
				throw new CodedException(593, "This gateway requires the TransactionDesc property for all transactions.");
			
			ValueList dateParts = new ValueList();
			TextBuffer date = new TextBuffer();
			
			WriteFixedFields(dateParts,true,true);
			date.Append(dateParts.GetItemText(0));
			date.Append("-");
			date.Append(dateParts.GetItemText(1));
			date.Append("-");
			date.Append(dateParts.GetItemText(2));
			
			
			TextBuffer request = new TextBuffer();
			
			request.Append("<litleOnlineRequest version=\"8.13\" xmlns=\"http://www.litle.com/schema\" merchantId=\"");
			request.Append(MerchantCode());
			request.Append("\">\r\n");
			request.Append("<authentication>\r\n");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			request.Append("\r\n</authentication>\r\n");
			request.Append("<");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			if (LengthOf(GetFieldValue(27)) > 0)
			{
				request.Append(" id=\"");
				request.Append(GetFieldValue(27));
				request.Append("\"");
			}
			if (LengthOf(GetFieldValue(28)) > 0)
			{
				request.Append(" reportGroup=\"");
				request.Append(GetFieldValue(28));
				request.Append("\"");
			}
			if (LengthOf(GetFieldValue(13)) > 0)
			{
				request.Append(" customerId=\"");
				request.Append(GetFieldValue(13));
				request.Append("\"");
			}
			request.Append(">\r\n  ");
			switch (TransactionType())
			{
				case 0:
					if (LengthOf(GetFieldValue(29)) == 0)
						throw new CodedException(593, "Litle requires the InvoiceNumber property for this type of transaction.");
					Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
					Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
					Encoder.WriteElement(request,"orderSource", base.FindExtraFieldValue("orderSource"));
					request.Append("\r\n");
					request.Append("<billToAddress>\r\n");
					Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
					Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
					Encoder.WriteElement(request, GetFieldName(15), GetFieldValue(15));
					Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
					Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
					Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
					Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
					Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
					Encoder.WriteElement(request, GetFieldName(21), GetFieldValue(21));
					Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
					Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
					request.Append("\r\n</billToAddress>\r\n");
					request.Append("<echeck>\r\n");
					// Business savings is Corp Savings, other business accounts Corporate,
					// personal savings Savings, and anything else Checking.
					if (bankAccount.GetAccountClass() == 1)
					{
						Encoder.WriteElement(request,"accType", bankAccount.GetAccountType() == 1 ? "Corp Savings" : "Corporate");
					}
					else
					{
						Encoder.WriteElement(request,"accType", bankAccount.GetAccountType() == 1 ? "Savings" : "Checking");
					}
					Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
					Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
					Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
					request.Append("\r\n</echeck>");
					break;
				case 1:
					Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
					Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
					break;
				case 2:
					Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
					break;
				default:
					throw new CodedException(511, "Invalid transaction type for this Gateway. Please see help file.");
			} // switch (TransactionType())
			request.Append("\r\n</");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			request.Append(">\r\n");
			request.Append("</litleOnlineRequest>");
			SetRequestContentType("text/xml; charset=utf-8");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessLitle()
		
		/// <summary>
		/// Gateway 75 sends a form body of txnMode and an XML txnRequest. Account number, login,
		/// password, bank name and check number must all be set, or 511 is thrown. A personal ID
		/// block is added only when a driver license number exists.
		/// </summary>
		private int ProcessNetbanx()
		{
			int result = 0;
			if (LengthOf(NetbanxAccountNumber()) == 0)
				throw new CodedException(511, "Netbanx requires the NetBanxAccountNumber configuration setting to be specified.");
			if (LengthOf(GetFieldValue(0)) == 0)
				throw new CodedException(511, "Netbanx requires the MerchantLogin property to be specified.");
			if (LengthOf(GetFieldValue(1)) == 0)
				throw new CodedException(511, "Netbanx requires the MerchantPassword property to be specified.");
			if (LengthOf(GetFieldValue(6)) == 0)
				throw new CodedException(511, "Netbanx requires the BankName property to be specified.");
			if (LengthOf(GetFieldValue(32)) == 0)
				throw new CodedException(511, "Netbanx requires the CheckNumber property to be specified.");
			// A credit with payment type 0 moves to type 1 for this call, and RunTransaction
			// restores the caller's value afterwards.
			if (TransactionType() == 1 && PaymentType() == 0)
				SetPaymentType(1);
			
			TextBuffer request = new TextBuffer();
			TextBuffer accountType = new TextBuffer();
			
			request.Append("txnMode=");
			request.Append(GetFieldValue(25));
			request.Append("&txnRequest=");
			request.Append("<ddCheckRequestV1 xmlns=\"http://www.optimalpayments.com/directdebit/xmlschema/v1\">");
			request.Append("<merchantAccount>");
			Encoder.WriteElement(request,"accountNum", NetbanxAccountNumber());
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			request.Append("</merchantAccount>");
			Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
			Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
			accountType.Append(GetFieldValue(4));
			accountType.Append(GetFieldValue(5));
			request.Append("<check>");
			Encoder.WriteElement(request,"accountType", accountType.GetText());
			Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6));
			Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
			Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
			Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
			request.Append("</check>");
			request.Append("<billingDetails>");
			Encoder.WriteElement(request, GetFieldName(31), GetFieldValue(31));
			Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
			Encoder.WriteElement(request, GetFieldName(15), GetFieldValue(15));
			Encoder.WriteElement(request, GetFieldName(12), GetFieldValue(12));
			Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
			Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
			Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
			Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
			Encoder.WriteElement(request, GetFieldName(21), GetFieldValue(21));
			Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
			Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
			Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
			request.Append("</billingDetails>");
			if (LengthOf(GetFieldValue(8)) > 0)
			{
				request.Append("<personalID>");
				Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8));
				Encoder.WriteElement(request,"idType", "DL");
				Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
				request.Append("</personalID>");
			}
			request.Append("</ddCheckRequestV1>");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessNetbanx()
		
		/// <summary>
		/// Form post for gateways 27 and 5. Unless the URL already contains version: in any letter
		/// case, /Version: and the configured version are appended; with version 1, a URL gains
		/// "/Version:1". RunTransaction restores the original URL afterwards, so repeated calls do
		/// not stack the suffix. account_number is the routing and account numbers joined by a
		/// colon.
		/// </summary>
		private int ProcessNetBilling()
		{
			int result = 0;
			TextBuffer agent = new TextBuffer();
			
			agent.Set(GetGatewayUrl());
			agent.ToLowerCase();
			if (agent.IndexOf("version:") < 0)
			{
				agent.Set(GetGatewayUrl());
				agent.Append("/Version:");
				agent.Append(NetBillingVersion());
				SetGatewayUrl(agent.GetText());
			}
			TextBuffer account = new TextBuffer();
			
			AddFormField("pay_type", "K");
			account.Set(GetFieldValue(2));
			account.Append(":");
			account.Append(GetFieldValue(3));
			AddFormField("account_number", account.GetText());
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessNetBilling()
		
		/// <summary>
		/// Gateways 28, 83, 74 and 54 send payment=check plus all non-empty slots and parse the
		/// reply as name/value fields.
		/// </summary>
		private int ProcessPaymentCheck()
		{
			int result = 0;
			AddFormField("payment","check");
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessPaymentCheck()
		
		/// <summary>
		/// XML for gateways 31 and 87. Credits and voids send type, credentials and original id,
		/// and credits also send the amount. Authorizations write every slot in order. When a
		/// profile id is set, the type slot is sent as 8 and followed by the profile id and the
		/// last four digits. Special fields always come last.
		/// </summary>
		private int ProcessInterfaceDriver()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\"?>"); 
			request.Append("<interface_driver>");
			request.Append("<trans_catalog>");
			request.Append("<transaction name=\"ach\">");
			request.Append("<inputs>");
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
				Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
				Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
				Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
				if (TransactionType() == 1)
					Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
			}
			else
			{
				int field = 0;
				while (field < RequestFields.GetCount())
				{
					if (field == 25 && LengthOf(MerchantPartnersProfileId()) > 0 && (TransactionType() == 0 || TransactionType() == 1))
					{
						Encoder.WriteElement(request, GetFieldName(field), (TransactionType() == 1 ? "13" : "8"), false);
						Encoder.WriteElement(request, "userprofileid", MerchantPartnersProfileId(), false);
						Encoder.WriteElement(request, "last4digits", MerchantPartnersLast4Digits(), false);
					}
					else
					{
						Encoder.WriteElement(request, GetFieldName(field), GetFieldValue(field), false);
					}
					field++;
				}
			}
			int i = 0;
			while (i < GetExtraFieldCount())
			{
				Encoder.WriteElement(request, GetExtraFieldName(i), GetExtraFieldValue(i));
				i++;
			}
			request.Append("</inputs>");
			request.Append("</transaction>");
			request.Append("</trans_catalog>");
			request.Append("</interface_driver>");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessInterfaceDriver()
		
		/// <summary>
		/// NewOrder XML for gateway 23. An empty terminal id is set to 001 on the object and stays
		/// so after the call. Both forms carry credentials, currency (840 by default), routing and
		/// account numbers and a one-letter account type. The non-credit form adds address, phone,
		/// holder name and country; the credit form adds the original id.
		/// </summary>
		private int ProcessOrbital()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			if (LengthOf(GetTerminalId()) == 0)
				SetTerminalId("001");
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			request.Append("<Request>");
			if (TransactionType() == 1)
			{
				request.Append("<NewOrder>");
				Encoder.WriteElement(request,"OrbitalConnectionUsername", orbitalConnectionUsername.GetText(), false);
				Encoder.WriteElement(request,"OrbitalConnectionPassword", orbitalConnectionPassword.GetText(), false);
				Encoder.WriteElement(request,"IndustryType", base.FindExtraFieldValue("IndustryType"));
				Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
				Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1), true);
				Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0), true);
				Encoder.WriteElement(request,"TerminalID", GetTerminalId(), true);
				Encoder.WriteElement(request,"CardBrand", "EC", true);
				Encoder.WriteElement(request,"CurrencyCode", LengthOf(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
				Encoder.WriteElement(request,"CurrencyExponent", GetCurrencyExponent(), true);
				Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3), true);
				
				if (bankAccount.GetAccountClass() == 0)
				{
					if (bankAccount.GetAccountType() == 1)
					{
						Encoder.WriteElement(request,"BankAccountType", "S");
					}
					else
					{
						Encoder.WriteElement(request,"BankAccountType", "C");
					}
				}
				else
				if (bankAccount.GetAccountType() == 0)
				{
					Encoder.WriteElement(request,"BankAccountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				Encoder.WriteElement(request,"BankPmtDelv", base.FindExtraFieldValue("BankPmtDelv"), true);
				Encoder.WriteElement(request,"CustomerProfileFromOrderInd", OrbitalCustomerProfileFromOrderInd());
				Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
				Encoder.WriteElement(request,"CustomerProfileOrderOverrideInd", OrbitalCustomerProfileOrderOverrideInd());
				Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29), true);
				Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26), true);
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
				Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30), true);
				request.Append("</NewOrder>");
			}
			else
			{
				request.Append("<NewOrder>");
				Encoder.WriteElement(request,"OrbitalConnectionUsername", orbitalConnectionUsername.GetText(), false);
				Encoder.WriteElement(request,"OrbitalConnectionPassword", orbitalConnectionPassword.GetText(), false);
				Encoder.WriteElement(request,"IndustryType", base.FindExtraFieldValue("IndustryType"));
				Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
				Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1), true);
				Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0), true);
				Encoder.WriteElement(request,"TerminalID", GetTerminalId(), true);
				Encoder.WriteElement(request,"CardBrand", "EC", true);
				Encoder.WriteElement(request,"CurrencyCode", LengthOf(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
				Encoder.WriteElement(request,"CurrencyExponent", GetCurrencyExponent());
				Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3), true);
				if (bankAccount.GetAccountClass() == 0)
				{
					if (bankAccount.GetAccountType() == 1)
					{
						Encoder.WriteElement(request,"BankAccountType", "S");
					}
					else
					{
						Encoder.WriteElement(request,"BankAccountType", "C");
					}
				}
				else
				if (bankAccount.GetAccountType() == 0)
				{
					Encoder.WriteElement(request,"BankAccountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				Encoder.WriteElement(request,"BankPmtDelv", base.FindExtraFieldValue("BankPmtDelv"), true);
				Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
				Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
				Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
				Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
				Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
				Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
				Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
				Encoder.WriteElement(request, GetFieldName(21), GetFieldValue(21));
				Encoder.WriteElement(request,"CustomerProfileFromOrderInd", OrbitalCustomerProfileFromOrderInd());
				Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
				Encoder.WriteElement(request,"CustomerProfileOrderOverrideInd", OrbitalCustomerProfileOrderOverrideInd());
				Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29), true);
				Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
				request.Append("</NewOrder>");
			}
			request.Append("</Request>");
			// Caller headers from OtherHeaders follow the fixed ones in the same SetExtraHeaders
			// string.
			TextBuffer headers = new TextBuffer();
			headers.Append("Content-Transfer-Encoding: text\r\n");
			headers.Append("MIME-Version: 1.0\r\n");
			headers.Append("Request-Number: 1\r\n");
			headers.Append("Document-Type: Request\r\n");
			headers.Append("Interface-Version: IBiz E-Payment Integrator V6");
			if (LengthOf(OtherHeaders()) > 0)
			{
				headers.Append("\r\n");
				headers.Append(OtherHeaders());
			}
			SetExtraHeaders(headers.GetText());
			SetRequestContentType("application/PTI60");
			SetRequestBody(request.GetText());
			// Error replies are parsed before rethrowing, so the response fields describe the
			// failure.
			try
			{
			PostRequest();
			}
			catch (CodedException ex) {
				ParseXmlResponse(response.GetData());
				throw ex;
			}
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessOrbital()
		
		/// <summary>
		/// Form post for gateway 84. If neither the convenience fee nor the merchant amount is set,
		/// the whole amount becomes the merchant amount with a 0.00 fee. These values are stored in
		/// the fields and stay for later calls until reset. For authorizations, the operation name
		/// is appended to a URL ending in a slash; a URL ending in .com first gains one. Entities
		/// are decoded before parsing.
		/// </summary>
		private int ProcessPayDirect()
		{
			int result = 0;
			if (payDirectConvenienceFee.GetLength() == 0 && payDirectMerchantAmount.GetLength() == 0)
			{
				SetPayDirectMerchantAmount(TransactionAmount());
				SetPayDirectConvenienceFee("0.00");
			}
			AddRequestFields(false);
			AddFormField("SettleMerchantCode", PayDirectSettleMerchantCode());
			AddFormField("ConvenienceFee", PayDirectConvenienceFee());
			AddFormField("MerchantAmount", PayDirectMerchantAmount());
			
			TextBuffer url = new TextBuffer();
			
			url.Set(GetGatewayUrl());
			if (url.EndsWith(".com"))
				url.Append("/");
			if (url.EndsWith("/"))
			{
				switch (TransactionType())
				{
					case 0:
						url.Append("ProcessTransactionEcheck"); break;
				} // switch (TransactionType())
			}
			TextBuffer data = new TextBuffer();
			
			base.SetGatewayUrl(url.GetText());
			SubmitRequest();
			data.Set(response.GetData());
			Encoder.DecodeEntities(data);
			ParseResponse(data.GetText());
			UpdateApproval();
			return result;
		} // L private int ProcessPayDirect()
		
		/// <summary>
		/// Gateways 32 and 22 post the form fields plus MICR, which is routing number, account
		/// number and check number joined with no separator, then scrape the HTML reply. When the
		/// page lacks the field-echo marker comment, an "Error:" passage up to &lt;br&gt; or
		/// &lt;/li&gt; becomes both text and error text. Failing that, the order-information
		/// table's header becomes the error text and its first data cell, up to &lt;br, the
		/// response text.
		/// </summary>
		private int ProcessMicrHtmlGateway()
		{
			int result = 0;
			SetPostMode(1);
			AddRequestFields(false);
			TextBuffer micr = new TextBuffer();
			micr.Append(GetFieldValue(2));
			micr.Append(GetFieldValue(3));
			micr.Append(GetFieldValue(32));
			AddFormField("MICR", micr.GetText());
			SubmitRequest();
			HtmlFormScanner scanner = new HtmlFormScanner(((ChannelState)this).SyncObject);
			scanner.SetCheckBalance(false);
			TextBuffer page = new TextBuffer();
			page.Set(response.GetData());
			int start = page.IndexOf("<!-- Fields from the user request -->");
			if (start == -1)
			{
				TextBuffer text = new TextBuffer();
				int errorPos = page.IndexOf("Error:");
				if (errorPos >= 0)
				{
					int errorEnd = page.IndexOf("<br>",errorPos);
					if (errorEnd == -1)
					{
						errorEnd = page.IndexOf("</li>",errorPos);
					}
					if (errorEnd > 0)
					{
						text.Set(page.Substring(errorPos));
						text.Truncate(errorEnd - errorPos);
						text.Trim();
						OnFieldParsed(1, text.GetText());
						OnFieldParsed(10, text.GetText());
						return 0;
					}
				}
				
				// Each step searches from the previous hit and runs only while pos is
				// non-negative, so one missing tag stops the whole walk. The increment after
				// finding > moves past it to the cell content.
				int pos = page.IndexOf("<table id=\"order-information\"");
				if (pos >= 0)
				{
					pos = page.IndexOf("<tr>",pos);
				}
				if (pos >= 0)
				{
					pos = page.IndexOf("<th",pos);
				}
				if (pos >= 0)
				{
					pos = page.IndexOf(">",pos);
				}
				if (pos >= 0)
				{
					pos++;
				}
				if (pos >= 0)
				{
					int headerEnd = page.IndexOf("</th>",pos);
					if (headerEnd > 0)
					{
						text.Set(page.Substring(pos));
						text.Truncate(headerEnd - pos);
						text.Trim();
						OnFieldParsed(10, text.GetText());
					}
				}
				if (pos >= 0)
				{
					int next = page.IndexOf("<tbody>",pos);
					if (next < 0)
						next = page.IndexOf("<tr",pos);
					pos = next;
				}
				if (pos >= 0)
				{
					pos = page.IndexOf("<td",pos);
				}
				if (pos >= 0)
				{
					pos = page.IndexOf(">",pos);
				}
				if (pos >= 0)
				{
					pos++;
				}
				if (pos >= 0)
				{
					int cellEnd = page.IndexOf("<br",pos);
					if (cellEnd > 0)
					{
						text.Set(page.Substring(pos));
						text.Truncate(cellEnd - pos);
						text.Trim();
						OnFieldParsed(1, text.GetText());
					}
				}
				return 0;
			}
			// The marker comment is 37 characters long, so this skips past it; the section ends at
			// the next comment.
			start += 37;
			page.RemoveStart(start);
			int commentPos = page.IndexOf("<!--");
			if (commentPos != -1)
				page.Truncate(commentPos);
			scanner.WriteString(page.GetText());
			
			// Scanned field names that match a ResponseFields entry are stored under that entry's
			// index. When no text field came back, the scanner output becomes the response text.
			for (int i = 0; i < scanner.IgnoresBadAttributePrefixes(); i++)
			{
				for (int j = 0; j < ResponseFields.GetCount(); j++)
				{
					if (CompareOrdinal(scanner.GetName(i),ResponseFields.GetItemText(j)) == 0)
					{
						OnFieldParsed(j, scanner.GetValue(i));
					}
				}
			}
			if (LengthOf(response.GetText()) == 0 && LengthOf(scanner.GetOutput()) > 0)
			{
				OnFieldParsed(1, scanner.GetOutput());
			}
			UpdateApproval();
			return result;
		} // L private int ProcessMicrHtmlGateway()
		
		/// <summary>
		/// Name/value post for gateway 6. The headers carry the client timeout and, when a
		/// transaction id is set, a request id taken from it, followed by OtherHeaders. An inquiry
		/// sends TRXTYPE=I, credentials, the type text when present and every special field. A
		/// normal request sends TENDER=K, a MICR built from routing, account and check number, and
		/// all non-empty slots. USER is added from the login unless a USER special field exists.
		/// </summary>
		private int ProcessPayFlowPro()
		{
			int result = 0;
			TextBuffer headers = new TextBuffer();
			SetRequestContentType("text/namevalue");
			headers.Set("X-VPS-VIT-CLIENT-CERTIFICATION-ID: CLIENT_CERTIFICATION_ID\n");
			headers.Append("X-VPS-CLIENT-TIMEOUT: ");
			headers.Append(((ITimeoutProvider)this).GetTimeout());
			headers.Append("\n");
			headers.Append("X-VPS-VIT-Integration-Product: InPay\n");
			headers.Append("X-VPS-VIT-Integration-Version: 6.0");
			if (LengthOf(TransactionId()) > 0)
			{
				headers.Append("\nX-VPS-REQUEST-ID: ");
				headers.Append(TransactionId());
			}
			if (LengthOf(OtherHeaders()) > 0)
			{
				headers.Append("\r\n");
				headers.Append(OtherHeaders());
			}
			SetExtraHeaders(headers.GetText());
			if (payFlowProInquiry)
			{
				AddFormField("TRXTYPE", "I");
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				if (LengthOf(GetFieldValue(25)) > 0)
				{
					AddFormField(GetFieldName(25), GetFieldValue(25));
				}
				int i = 0;
				while (i < ExtraFieldNames.GetCount())
				{
					AddFormField(ExtraFieldNames.GetItemText(i), ExtraFieldValues.GetItemText(i));
					i++;
				}
			}
			else
			{
				AddFormField("TENDER", "K");
				TextBuffer micr = new TextBuffer();
				micr.Append(GetFieldValue(2));
				micr.Append(GetFieldValue(3));
				micr.Append(GetFieldValue(32));
				AddFormField("MICR", micr.GetText());
				AddRequestFields(false);
			}
			if (ExtraFieldNames.IndexOfItem("USER") < 0)
			{
				AddFormField("USER", GetMerchantLogin());
			}
			// The body is name=value pairs joined with & and no trailing separator; the last
			// exchange is cleared just before the body is set.
			FieldBag body = new FieldBag();
			int index = 0;
			while (index < GetFormPartCount())
			{
				FormDataPart part = GetFormPart(index);
				body.Append(part.GetDispositionName());
				body.Append("=");
				body.Append(part.GetContentId());
				if (index < GetFormPartCount() - 1)
				{
					body.Append("&");
				}
				index++;
			}
			ClearLastExchange(0);
			SetRequestBody(body.GetBytes());
			PostRequest();
			ParseResponse(response.GetData());
			// The AVS result is extended with the value of the AVSZIP property, so Y and N give
			// YN.
			TextBuffer avs = new TextBuffer();
			avs.Set(response.GetAvsResult());
			avs.Append(GetProperty("AVSZIP"));
			response.SetAvsResult(avs.GetText());
			return result;
		} // L private int ProcessPayFlowPro()
		
		/// <summary>
		/// Gateways 35 and 36. A void needs AuthCode and sends credentials, type, the original
		/// authorization code and the original id; other types send all non-empty slots. The body
		/// URL-encodes each name and value, ends every pair with &amp;, and closes with
		/// endofdata&amp;. Fields a=1 and b=2 give "a=1&amp;b=2&amp;endofdata&amp;".
		/// </summary>
		private int ProcessAchDirect()
		{
			int result = 0;
			if (TransactionType() == 2)
			{
				if (LengthOf(AuthCode()) == 0)
					throw new CodedException(593, "You must set AuthCode when performing a VoidTransaction.");
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(25), GetFieldValue(25));
				AddFormField("pg_original_authorization_code", AuthCode());
				AddFormField(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(false);
			}
			TextBuffer body = new TextBuffer();
			int i = 0;
			while (i < GetFormPartCount())
			{
				FormDataPart part = GetFormPart(i);
				body.AppendUrlEncoded(part.GetDispositionName());
				body.Append('=');
				body.AppendUrlEncoded(part.GetContentId());
				body.Append('&');
				i++;
			}
			body.Append("endofdata&");
			SetRequestBody(body.GetText());
			PostRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessAchDirect()
		
		/// <summary>
		/// Gateway 70 sends one PARMLIST form field of NAME~value| pairs. The fixed part is
		/// credentials, terms, test mode, method and type. Voids then add only the original id.
		/// Other types add bank details, amount, description, invoice, holder name, billing id,
		/// address, email and original id, plus special fields.
		/// </summary>
		private int ProcessPayTrace()
		{
			int result = 0;
			TextBuffer parameters = new TextBuffer();
			
			AppendPayTraceField(parameters, GetFieldName(0), GetFieldValue(0));
			AppendPayTraceField(parameters, GetFieldName(1), GetFieldValue(1));
			AppendPayTraceField(parameters,"TERMS","Y");
			AppendPayTraceField(parameters, GetFieldName(33), GetFieldValue(33));
			AppendPayTraceField(parameters,"METHOD", "ProcessCheck");
			AppendPayTraceField(parameters, GetFieldName(25), GetFieldValue(25));
			if (TransactionType() == 2)
			{
				AppendPayTraceField(parameters, GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AppendPayTraceField(parameters, GetFieldName(2), GetFieldValue(2));
				AppendPayTraceField(parameters, GetFieldName(3), GetFieldValue(3));
				AppendPayTraceField(parameters, GetFieldName(26), GetFieldValue(26));
				AppendPayTraceField(parameters, GetFieldName(28), GetFieldValue(28));
				AppendPayTraceField(parameters, GetFieldName(29), GetFieldValue(29));
				AppendPayTraceField(parameters, GetFieldName(7), GetFieldValue(7));
				AppendPayTraceField(parameters, GetFieldName(13), GetFieldValue(13));
				AppendPayTraceField(parameters, GetFieldName(16), GetFieldValue(16));
				AppendPayTraceField(parameters, GetFieldName(17), GetFieldValue(17));
				AppendPayTraceField(parameters, GetFieldName(18), GetFieldValue(18));
				AppendPayTraceField(parameters, GetFieldName(19), GetFieldValue(19));
				AppendPayTraceField(parameters, GetFieldName(20), GetFieldValue(20));
				AppendPayTraceField(parameters, GetFieldName(21), GetFieldValue(21));
				AppendPayTraceField(parameters, GetFieldName(22), GetFieldValue(22));
				AppendPayTraceField(parameters, GetFieldName(30), GetFieldValue(30));
				int i = 0;
				while (i < GetExtraFieldCount())
				{
					AppendPayTraceField(parameters, GetExtraFieldName(i), GetExtraFieldValue(i));
					i++;
				}
			}
			AddFormField("PARMLIST", parameters.GetText());
			SubmitRequest();
			ParsePayTraceResponse(response.GetData());
			UpdateApproval();
			return result;
		} // L private int ProcessPayTrace()
		
		/// <summary>
		/// Leaves out empty values; "TERMS" and "Y" append "TERMS~Y|".
		/// </summary>
		private int AppendPayTraceField(TextBuffer target, string name, string value)
		{
			int result = 0;
			if (LengthOf(value) == 0)
				return 0;
			target.Append(name);
			target.Append("~");
			target.Append(value);
			target.Append("|");
			return result;
		} // L private int AppendPayTraceField(TextBuffer target, string name, string value)
		
		/// <summary>
		/// A reply that is empty or lacks either | or ~ is recorded as error -1 with a fixed
		/// message. Otherwise each segment up to a | is split at its ~ into a name and a value. The
		/// loop stops when no further | is found, so trailing text without a | is ignored.
		/// </summary>
		private int ParsePayTraceResponse(string data)
		{
			int result = 0;
			
			TextBuffer text = new TextBuffer();
			
			text.Set(data);
			if (text.GetLength() <= 0 || text.IndexOf('|') < 0 || text.IndexOf('~') < 0)
			{
				OnFieldParsed(9, "-1");
				OnFieldParsed(10, "The response from the PayTrace API was null.");
				return 0;
			}
			ValueList names = new ValueList();
			ValueList values = new ValueList();
			int start = -1;
			int end = -1;
			int separator = -1;
			TextBuffer item = new TextBuffer();
			
			while (end < text.GetLength())
			{
				start = end + 1;
				if (start == -1)
					break;
				end = text.IndexOf('|', start);
				if (end == -1)
					break;
				separator = text.IndexOf('~', start);
				item.Set(text.GetText());
				item.Slice(start, separator);
				names.AddString(item.GetText());
				item.Set(text.GetText());
				item.Slice(separator + 1, end);
				values.AddString(item.GetText());
			}
			int dot = -1;
			int i = 0;
			// An ERROR value of the form "code. text" fills error code and code with the part
			// before the first dot and error text with the trimmed rest: "35. Invalid amount"
			// gives 35 and "Invalid amount". Without a dot, the whole value goes into both codes.
			// RESPONSE always sets code 0 and splits the same way into processor code and text.
			// Other names are matched against the ResponseFields names for approval code, AVS,
			// transaction id, CVV and approved amount.
			while (i < names.GetCount())
			{
				if (CompareOrdinal("ERROR", names.GetItemText(i)) == 0)
				{
					item.Set(values.GetItemText(i));
					dot = item.IndexOf('.');
					if (dot > 0)
					{
						item.Set(values.GetItemText(i));
						item.Slice(0, dot);
						OnFieldParsed(9, item.GetText());
						item.Set(values.GetItemText(i));
						item.Slice(0, dot);
						OnFieldParsed(0, item.GetText());
						item.Set(values.GetItemText(i));
						item.RemoveStart(dot + 1);
						item.Trim();
						OnFieldParsed(10, item.GetText());
					}
					else
					{
						OnFieldParsed(9, values.GetItemText(i));
						OnFieldParsed(0, values.GetItemText(i));
					}
				}
				else
				if (CompareOrdinal("RESPONSE", names.GetItemText(i)) == 0)
				{
					item.Set(values.GetItemText(i));
					dot = item.IndexOf('.');
					OnFieldParsed(0, "0");
					if (dot > 0)
					{
						item.Set(values.GetItemText(i));
						item.Slice(0, dot);
						OnFieldParsed(8, item.GetText());
						item.Set(values.GetItemText(i));
						item.RemoveStart(dot + 1);
						item.Trim();
						OnFieldParsed(1, item.GetText());
					}
					else
					{
						OnFieldParsed(8, values.GetItemText(i));
					}
				}
				else
				if (CompareOrdinal(ResponseFields.GetItemText(2), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(2, values.GetItemText(i));
				}
				else
				if (CompareOrdinal(ResponseFields.GetItemText(5), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(5, values.GetItemText(i));
				}
				else
				if (CompareOrdinal(ResponseFields.GetItemText(3), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(3, values.GetItemText(i));
				}
				else
				if (CompareOrdinal(ResponseFields.GetItemText(4), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(4, values.GetItemText(i));
				}
				else
				if (CompareOrdinal(ResponseFields.GetItemText(7), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(7, values.GetItemText(i));
				}
				i++;
			}
			return result;
		} // L private int ParsePayTraceResponse(string data)
		
		/// <summary>
		/// Form post for gateways 97 and 98; login and password are required. The normal path posts
		/// to a ProcessCheck operation with bank, check, license and tax details, and sends the
		/// check type Government when that flag is set. The recurring path needs MerchantCode,
		/// sends vendor, check-info key and invoice, and uses a fixed absolute URL for gateway 98.
		/// </summary>
		private int ProcessPhoeniXGate()
		{
			int result = 0;
			TextBuffer extData = new TextBuffer();
			TextBuffer url = new TextBuffer();
			TextBuffer data = new TextBuffer();
			
			url.Set(GetGatewayUrl());
			// Ensures a trailing slash so the operation path can be appended directly.
			if (!url.EndsWith("/"))
				url.Append("/");
			if (LengthOf(GetFieldValue(0)) == 0)
				throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
			if (LengthOf(GetFieldValue(1)) == 0)
				throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
			AddFormField(GetFieldName(0), GetFieldValue(0));
			AddFormField(GetFieldName(1), GetFieldValue(1));
			AddFormField(GetFieldName(26), GetFieldValue(26));
			if (!PhoeniXGateProcessRecurringCheck())
			{
				url.Append("ws/transact.asmx/ProcessCheck?");
				AddFormField(GetFieldName(25), GetFieldValue(25));
				AddFormField(GetFieldName(32), GetFieldValue(32));
				AddFormField(GetFieldName(2), GetFieldValue(2));
				AddFormField(GetFieldName(3), GetFieldValue(3));
				AddFormField("MICR", base.FindExtraFieldValue("MICR"));
				AddFormField(GetFieldName(7), GetFieldValue(7));
				AddFormField(GetFieldName(8), GetFieldValue(8));
				AddFormField(GetFieldName(11), GetFieldValue(11));
				AddFormField(GetFieldName(10), GetFieldValue(10));
				AddFormField(GetFieldName(9), GetFieldValue(9));
				if (PhoeniXGateGovernmentCheck())
					AddFormField(GetFieldName(4), "Government");
				else
					AddFormField(GetFieldName(4), GetFieldValue(4));
				// ExtData collects the timeout and optional details as XML elements. On the
				// recurring path it stays empty, but the field is still sent.
				Encoder.WriteIntElement(extData,"Timeout", ((ITimeoutProvider)this).GetTimeout());
				Encoder.WriteElement(extData, GetFieldName(30), GetFieldValue(30));
				Encoder.WriteElement(extData, GetFieldName(33), GetFieldValue(33));
				Encoder.WriteElement(extData, GetFieldName(23), GetFieldValue(23));
				Encoder.WriteElement(extData, GetFieldName(22), GetFieldValue(22));
				Encoder.WriteElement(extData,"RawMICR", base.FindExtraFieldValue("RawMICR"));
				Encoder.WriteElement(extData, GetFieldName(29), GetFieldValue(29));
				Encoder.WriteElement(extData,"AllianceNum", base.FindExtraFieldValue("AllianceNum"));
				Encoder.WriteElement(extData, GetFieldName(5), GetFieldValue(5));
				Encoder.WriteElement(extData,"CityOfAccount", base.FindExtraFieldValue("CityOfAccount"));
				Encoder.WriteElement(extData, GetFieldName(16), GetFieldValue(16));
				Encoder.WriteElement(extData, GetFieldName(18), GetFieldValue(18));
				Encoder.WriteElement(extData, GetFieldName(19), GetFieldValue(19));
				Encoder.WriteElement(extData, GetFieldName(20), GetFieldValue(20));
				Encoder.WriteElement(extData, GetFieldName(21), GetFieldValue(21));
				Encoder.WriteElement(extData, GetFieldName(13), GetFieldValue(13));
				Encoder.WriteElement(extData,"CardType", base.FindExtraFieldValue("CardType"));
				Encoder.WriteElement(extData,"ExternalIP", base.FindExtraFieldValue("ExternalIP"));
			}
			else
			{
				if (merchantCode.GetLength() == 0)
					throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
				if (GatewayType() == 98)
				{
					url.Clear();
					url.Set("https://admin.repayonline.com/ws/recurring.asmx/ProcessCheck?");
				}
				else
					url.Append("vt/ws/recurring.asmx/ProcessCheck?");
				AddFormField("Vendor", MerchantCode());
				AddFormField("CheckInfoKey", PhoeniXGateCheckInfoKey());
				AddFormField(GetFieldName(29), GetFieldValue(29));
			}
			
			AddFormField("ExtData", extData.GetText());
			base.SetGatewayUrl(url.GetText());
			SubmitRequest();
			// The reply is converted and parsed as XML. For recurring checks, the RecurringResult
			// elements then overwrite error text, code, text, approval code and transaction id.
			// Approval is set when the code is OK and the error text is not DECLINED, both
			// compared ignoring case. Any exception in that step is ignored.
			data.Set(response.GetData());
			data.Set(BufferUtil.Convert(9, data.GetText()));
			ParseXmlResponse(data.GetText());
			MarkupParser parser = new MarkupParser(null, new object());
			parser.SetBuildTree(true);
			parser.WriteString(data.GetText());
			try
			{
				if (PhoeniXGateProcessRecurringCheck())
				{
					if (parser.HasNode("/RecurringResult/error"))
						response.SetErrorText(GetProperty("/RecurringResult/error"));
					if (parser.HasNode("/RecurringResult/code"))
						response.SetErrorCode(GetProperty("/RecurringResult/code"));
					if (parser.HasNode("/RecurringResult/code"))
						response.SetCode(GetProperty("/RecurringResult/code"));
					if (parser.HasNode("/RecurringResult/Result"))
						response.SetText(GetProperty("/RecurringResult/Result"));
					if (parser.HasNode("/RecurringResult/AuthCode"))
						response.SetApprovalCode(GetProperty("/RecurringResult/AuthCode"));
					if (parser.HasNode("/RecurringResult/PNRef"))
						response.SetTransactionId(GetProperty("/RecurringResult/PNRef"));
					if (CompareIgnoreCase(response.GetCode(), "OK") == 0 && CompareIgnoreCase(response.GetErrorText(), "DECLINED") != 0)
						response.SetApproved(true);
				}
			}
			catch (Exception )
			{
			}
			return result;
		} // L private int ProcessPhoeniXGate()
		
		/// <summary>
		/// XML REQUEST for gateway 9, whose KEY attribute is the login. The fixed service elements
		/// are followed by every slot that has a value, except slot 0 (already in KEY) and
		/// NULL-named slots. Then come a currency code, 840 by default, and every special field.
		/// </summary>
		private int ProcessRequestKeyGateway()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.Append("<REQUEST KEY=\"");
			request.Append(GetMerchantLogin());
			request.Append("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\r\n");
			request.Append("<TRANSACTION>\r\n");
			request.Append("<FIELDS>\r\n");
			Encoder.WriteElement(request,"TERMINAL_ID", GetTerminalId());
			Encoder.WriteElement(request,"VERBOSE_RESPONSE", "1");
			// Only credits are sent as CREDIT; authorizations and voids both go as DEBIT.
			Encoder.WriteElement(request,"SERVICE_TYPE", TransactionType() == 1 ? "CREDIT" : "DEBIT");
			Encoder.WriteElement(request,"SERVICE_FORMAT", "1010");
			Encoder.WriteElement(request,"SERVICE", "ACH");
			Encoder.WriteElement(request,"ENTRY_MODE", "3");
			int i = 0;
			while (i < RequestFields.GetCount())
			{
				if (LengthOf(GetFieldValue(i)) == 0 || i == 0)
				{
					//do nothing
				}
				else
				{
					if (CompareOrdinal(GetFieldName(i), "NULL") != 0)
						Encoder.WriteElement(request, GetFieldName(i), GetFieldValue(i));
				}
				i++;
			}
			Encoder.WriteElement(request,"CURRENCY_CODE", LengthOf(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
			i = 0;
			while (i < ExtraFieldNames.GetCount())
			{
				Encoder.WriteElement(request, ExtraFieldNames.GetItemText(i), ExtraFieldValues.GetItemText(i));
				i++;
			}
			request.Append("</FIELDS>\r\n");
			request.Append("</TRANSACTION>\r\n");
			request.Append("</REQUEST>");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessRequestKeyGateway()
		
		/// <summary>
		/// Gateway 8 sends paymethod=onlinecheck plus the non-empty slots, and authorizations add
		/// authtype=authpostauth. Entities are decoded before the name/value parse.
		/// </summary>
		private int ProcessOnlineCheck()
		{
			int result = 0;
			AddFormField("paymethod", "onlinecheck");
			AddRequestFields(false);
			if (TransactionType() == 0)
				AddFormField("authtype","authpostauth");
			SubmitRequest();
			TextBuffer data = new TextBuffer();
			data.Set(response.GetData());
			Encoder.DecodeEntities(data);
			ParseResponse(data.GetText());
			return result;
		} // L private int ProcessOnlineCheck()
		
		/// <summary>
		/// XML for gateway 61; TransactionId is required. A ClientDateTime built from the six date
		/// parts goes into the sign-on block with login and password, and the operation element is
		/// named by the transaction-type table. Voids send original id, license details, invoice
		/// and description. Other types send keyed check info with a business or personal payment
		/// block chosen by account class, then phone, license, amount, payment mode, invoice and
		/// description.
		/// </summary>
		private int ProcessQbms()
		{
			int result = 0;
			if (LengthOf(TransactionId()) == 0)
				throw new CodedException(593, "The TransactionId property is required for this gateway.");
			
			ValueList dateParts = new ValueList();
			TextBuffer dateTime = new TextBuffer();
			
			WriteFixedFields(dateParts,true,true);
			dateTime.Append(dateParts.GetItemText(0));
			dateTime.Append("-");
			dateTime.Append(dateParts.GetItemText(1));
			dateTime.Append("-");
			dateTime.Append(dateParts.GetItemText(2));
			dateTime.Append("'T'");
			dateTime.Append(dateParts.GetItemText(3));
			dateTime.Append(":");
			dateTime.Append(dateParts.GetItemText(4));
			dateTime.Append(":");
			dateTime.Append(dateParts.GetItemText(5));
			
			
			TextBuffer request = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\"?>\r\n");
			request.Append("<?qbmsxml version=\"4.5\"?>\r\n");
			request.Append("");
			request.Append("<SignonMsgsRq>\r\n<SignonDesktopRq>\r\n");
			Encoder.WriteElement(request,"ClientDateTime" , dateTime.GetText());
			Encoder.WriteElement(request,"ApplicationLogin", GetMerchantLogin());
			Encoder.WriteElement(request,"ConnectionTicket", GetMerchantPassword());
			request.Append("");
			request.Append("<");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			request.Append(">");
			Encoder.WriteElement(request, GetFieldName(27), GetFieldValue(27));
			if (TransactionType() == 2)
			{
				Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
				Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8));
				Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
				Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
			}
			else
			{
				
				request.Append("<KeyEnteredCheckInfo>");
				Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
				Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
				Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
				if (bankAccount.GetAccountClass() == 1)
				{
					request.Append("<BusinessPaymentInfo>");
					Encoder.WriteElement(request,"BusinessDebitAccountType", GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
					Encoder.WriteElement(request, GetFieldName(15), GetFieldValue(15));
					request.Append("</BusinessPaymentInfo>");
				}
				else
				{
					request.Append("<PersonalPaymentInfo>");
					Encoder.WriteElement(request,"PersonalDebitAccountType", GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
					Encoder.WriteElement(request, GetFieldName(15), GetFieldValue(15));
					request.Append("</PersonalPaymentInfo>");
				}
				request.Append("</KeyEnteredCheckInfo>");
				Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
				Encoder.WriteElement(request, GetFieldName(8), GetFieldValue(8));
				Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
				Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26));
				Encoder.WriteElement(request,"PaymentMode", base.FindExtraFieldValue("PaymentMode"));
				Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
			}
			
			request.Append("</");
			request.Append(TransactionTypes.GetItemText(TransactionType()));
			request.Append(">");
			request.Append("");
			SetRequestContentType("application/x-qbmsxml");
			SetRequestBody(request.GetText());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessQbms()
		
		/// <summary>
		/// Gateway 50 sends the non-empty slots plus the tax id, as C_ein for payment type 3 or
		/// C_ssn otherwise, then reads the reply as fixed-position fields. An empty reply throws
		/// 513, and one shorter than 57 characters throws 512.
		/// </summary>
		private int ProcessFixedPositionGateway()
		{
			int result = 0;
			AddRequestFields(false);
			AddFormField(PaymentType() == 3 ? "C_ein" : "C_ssn", GetFieldValue(11));
			SubmitRequest();
			
			if (LengthOf(response.GetData()) == 0)
				throw new CodedException(513, "No response received from server.");
			if (LengthOf(response.GetData()) < 57)
				throw new CodedException(512, "Server response truncated.");
			
			// Each ResponseFields entry is "start,length" or "start,FS". "10,6" takes characters
			// 10 to 15; "20,FS" takes from 20 up to the next U+001C character, or to the end.
			// Entries named NULL, and starts past the end of the reply, are skipped.
			int field = 0;
			while (field < ResponseFields.GetCount())
			{
				if (CompareOrdinal(ResponseFields.GetItemText(field),"NULL") != 0)
				{
					TextBuffer data = new TextBuffer();
					data.Set(response.GetData());
					StringTokenizer tokenizer = new StringTokenizer();
					tokenizer.SetSource(ResponseFields.GetItemText(field),",");
					TextBuffer token = new TextBuffer();
					int start = 0;
					int end = 0;
					
					token.Set(tokenizer.NextToken());
					start = token.ToInt();
					token.Set(tokenizer.NextToken());
					if (token.EqualsText("FS"))
					{
						end = data.IndexOf('\u001C', start);
						if (end == -1)
							end = data.GetLength();
					}
					else
						end = start + token.ToInt();
					
					if (start < data.GetLength())
					{
						data.Slice(start, end);
						OnFieldParsed(field, data.GetText());
					}
				}
				field++;
			}
			UpdateApproval();
			return result;
		} // L private int ProcessFixedPositionGateway()
		
		/// <summary>
		/// XML for gateway 45; login and TransactionId are required. The request carries amount,
		/// check details, an operation CODE chosen by transaction type, customer and billing data,
		/// description, invoice, merchant key, order id, original id and test mode. The remaining
		/// fixed elements are set to 0.
		/// </summary>
		private int ProcessSterling()
		{
			int result = 0;
			if (LengthOf(GetFieldValue(0)) == 0)
				throw new CodedException(593, "You must set the MerchantLogin property (Sterling XML 'SECURENETID') for the Sterling gateway.");
			if (LengthOf(TransactionId()) == 0)
				throw new CodedException(593, "You must set the TransactionId property (Sterling XML 'OrderId') for the Sterling gateway.");
			TextBuffer request = new TextBuffer();
			
			request.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			request.Append("<TRANSACTION xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns=\"http://gateway.securenet.com/API/Contracts\">\n");
			Encoder.WriteElement(request, GetFieldName(26), GetFieldValue(26), true);
			request.Append("<CHECK>\n");
			Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
			Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
			Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
			Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
			Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6));
			Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
			Encoder.WriteElement(request, GetFieldName(31), GetFieldValue(31));
			request.Append("</CHECK>\n");
			switch (TransactionType())
			{
				case 0:
					Encoder.WriteElement(request,"CODE", "0100");
					break;
				case 1:
					Encoder.WriteElement(request,"CODE", "0500");
					break;
				case 2:
					Encoder.WriteElement(request,"CODE", "0400");
					break;
				default:
					throw new CodedException(593, "Invalid transaction type for this gateway.");
			} // switch (TransactionType())
			Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
			TextBuffer bill = new TextBuffer();
			Encoder.WriteElement(bill, GetFieldName(16), GetFieldValue(16));
			Encoder.WriteElement(bill, GetFieldName(18), GetFieldValue(18));
			Encoder.WriteElement(bill, GetFieldName(21), GetFieldValue(21));
			Encoder.WriteElement(bill, GetFieldName(22), GetFieldValue(22));
			Encoder.WriteElement(bill, GetFieldName(12), GetFieldValue(12));
			Encoder.WriteElement(bill, GetFieldName(14), GetFieldValue(14));
			Encoder.WriteElement(bill, GetFieldName(15), GetFieldValue(15));
			Encoder.WriteElement(bill, GetFieldName(23), GetFieldValue(23));
			Encoder.WriteElement(bill, GetFieldName(19), GetFieldValue(19));
			Encoder.WriteElement(bill, GetFieldName(20), GetFieldValue(20));
			Encoder.WriteElement(request,"CUSTOMER_BILL", bill.GetText());
			Encoder.WriteElement(request,"DCI", "0");
			Encoder.WriteElement(request,"INSTALLMENT_SEQUENCENUM", "0");
			Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
			Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
			request.Append("<MERCHANT_KEY>\n");
			Encoder.WriteElement(request,"GROUPID", "0");
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			request.Append("</MERCHANT_KEY>\n");
			Encoder.WriteElement(request,"METHOD", "ECHECK");
			Encoder.WriteElement(request, GetFieldName(27), GetFieldValue(27), true);
			Encoder.WriteElement(request,"OVERRIDE_FROM", "0");
			Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
			Encoder.WriteElement(request,"RETAIL_LANENUM", "0");
			Encoder.WriteElement(request, GetFieldName(33), GetFieldValue(33));
			Encoder.WriteElement(request,"TOTAL_INSTALLMENTCOUNT", "0");
			Encoder.WriteElement(request,"TRANSACTION_SERVICE", "0");
			request.Append("</TRANSACTION>");
			SetRequestContentType("text/xml");
			SetRequestBody(request.GetText());
			// If the post or parse fails, the paragraph of an HTML error page becomes the error
			// text with code 3, and the exception is not rethrown. Codes 1, 2 and 3 then get the
			// texts Approved, Declined and Error / Invalid Data, and code 1 also clears the error
			// text.
			try
			{
				PostRequest();
				ParseXmlResponse(response.GetData());
			}
			catch (CodedException )
			{
				MarkupParser parser = new MarkupParser(null, new object());
				
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				if (parser.HasNode("/HTML/BODY/P"))
				{
					parser.ValidatePath("/HTML/BODY/P");
					response.SetErrorText(parser.GetCurrentValue());
					response.SetCode("3");
				}
			}
			if (response.Code.EqualsText("1"))
			{
				response.SetText("Approved");
				response.SetErrorText("");
			}
			else
			if (response.Code.EqualsText("2"))
			{
				response.SetText("Declined");
			}
			else
			if (response.Code.EqualsText("3"))
			{
				response.SetText("Error / Invalid Data");
			}
			return result;
		} // L private int ProcessSterling()
		
		/// <summary>
		/// Gateways 15, 30 and 44. Voids send credentials and original id. Other types send every
		/// slot, empty ones included, plus ProcessDate: parts 1 and 2 followed by part 0 without
		/// its first two characters, so a part 0 of 2024 contributes 24.
		/// </summary>
		private int ProcessCheckVerify()
		{
			int result = 0;
			TextBuffer processDate = new TextBuffer();
			ValueList dateParts = new ValueList();
			TextBuffer year = new TextBuffer();
			if (TransactionType() == 2)
			{
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(true);
				WriteFixedFields(dateParts,true,true);
				year.Set(dateParts.GetItemText(0));
				year.RemoveStart(2);
				processDate.Append(dateParts.GetItemText(1));
				processDate.Append(dateParts.GetItemText(2));
				processDate.Append(year.GetText());
				AddFormField("ProcessDate", processDate.GetText());
			}
			TextBuffer url = new TextBuffer();
			url.Set(GetGatewayUrl());
			url.Trim();
			int hostStart = url.IndexOf("://");
			if (hostStart == -1)
				hostStart = 0;
			else
				hostStart += 3;
			int pathStart = url.IndexOf('/', hostStart);
			if (pathStart != -1)
				url.Slice(0, pathStart);
			url.Append("/CheckVerifyWS/CheckVerifyWS.asmx/");
			if (LengthOf(base.FindExtraFieldValue("NctID")) == 0)
			{
				if (TransactionType() == 0)
					url.Append("ACHDebit?");
				else
				if (TransactionType() == 1)
					url.Append("ACHCredit?");
				else
					url.Append("ACHVoidTransaction?");
			}
			else
			{
				if (TransactionType() == 0)
					url.Append("ACHVerifyDebit?");
				else
				if (TransactionType() == 1)
					url.Append("ACHVerifyCredit?");
				else
					url.Append("ACHVoidTransaction?");
			}
			base.SetGatewayUrl(url.GetText());
			SubmitRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessCheckVerify()
		
		/// <summary>
		/// For gateway 40, when the URL is the configured debit endpoint, credits go to the
		/// matching credit endpoint for this call. The reply is split on | without quote handling.
		/// </summary>
		private int ProcessTransFirst()
		{
			int result = 0;
			
			AddRequestFields(false);
			if (CompareOrdinal("https://epaysecure.transfirst.com/eLink/checkPD.asp", GetGatewayUrl()) == 0)
			{
				switch (TransactionType())
				{
					case 0:
						base.SetGatewayUrl("https://epaysecure.transfirst.com/eLink/checkPD.asp"); break;
					case 1:
						base.SetGatewayUrl("https://epaysecure.transfirst.com/eLink/checkcreditpd.asp"); break;
				} // switch (TransactionType())
			}
			SubmitRequest();
			ParseDelimitedResponse(response.GetData(), '|', false);
			return result;
		} // L private int ProcessTransFirst()
		
		/// <summary>
		/// Gateway 19. Credits and voids send credentials, type, original id and amount; other
		/// types send all non-empty slots, plus savings=y for savings accounts.
		/// </summary>
		private int ProcessSavingsFlagGateway()
		{
			int result = 0;
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(25), GetFieldValue(25));
				AddFormField(GetFieldName(30), GetFieldValue(30));
				AddFormField(GetFieldName(26), GetFieldValue(26));
			}
			else
			{
				AddRequestFields(false);
				if (bankAccount.GetAccountType() == 1)
				{
					AddFormField("savings","y");
				}
			}
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessSavingsFlagGateway()
		
		/// <summary>
		/// Form post for gateway 7. With a hash secret, UMhash is "m/seed/hash/y". The seed is the
		/// six date parts run together, and the hash is the MD5 hex of
		/// "type:secret:amount:invoice:seed", so the same seed appears both inside and outside the
		/// hash.
		/// </summary>
		private int ProcessUsaEpay()
		{
			int result = 0;
			AddRequestFields(false);
			if (LengthOf(GetHashSecret()) > 0)
			{
				HashBuilder hash = new HashBuilder();
				ValueList dateParts = new ValueList();
				TextBuffer seed = new TextBuffer();
				
				WriteFixedFields(dateParts, true, false);
				seed.Append(dateParts.GetItemText(0));
				seed.Append(dateParts.GetItemText(1));
				seed.Append(dateParts.GetItemText(2));
				seed.Append(dateParts.GetItemText(3));
				seed.Append(dateParts.GetItemText(4));
				seed.Append(dateParts.GetItemText(5));
				hash.SetText(GetFieldValue(25));
				hash.AppendText(":");
				hash.AppendText(GetHashSecret());
				hash.AppendText(":");
				hash.AppendText(GetFieldValue(26));
				hash.AppendText(":");
				hash.AppendText(GetFieldValue(29));
				hash.AppendText(":");
				hash.AppendText(seed.GetText());
				hash.ComputeMd5();
				hash.EncodeHex();
				TextBuffer value = new TextBuffer();
				
				value.Set("m/");
				value.Append(seed.GetText());
				value.Append("/");
				value.Append(hash.GetText());
				value.Append("/y");
				AddFormField("UMhash", value.GetText());
			}
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessUsaEpay()
		
	}
}
