using System;

namespace PaymentGateway
{
	internal sealed class IbizPaymentGateway : ProcessorGateway
	{
		private IClientErrorEvents errorHandler = null;
		public IbizPaymentGateway(object owner, object context) : base( owner, context)
		{
			
			qt = true;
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
		
		public override void FireError(int code, string description)
		{
			if (errorHandler != null)
				errorHandler.FireError(code, description);
		} // public void FireError(int code, string description)
		
		private AccountInfo bankAccount = new AccountInfo();
		private CustomerAggregate billingAddress = new CustomerAggregate();
		private PaymentData response = new PaymentData();
		
		private int paymentType;
		private int transactionType;
		private TextBuffer checkNumber = new TextBuffer();
		private TextBuffer companyName = new TextBuffer();
		private TextBuffer originalTransactionId = new TextBuffer();
		private TextBuffer invoiceNumber = new TextBuffer();
		private TextBuffer driverLicenseNumber = new TextBuffer();
		private TextBuffer driverLicenseState = new TextBuffer();
		private TextBuffer email = new TextBuffer();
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
		private bool payFlowProInquiry = false;
		private bool phoeniXGateGovernmentCheck = false;
		private TextBuffer phoeniXGateCheckInfoKey = new TextBuffer();
		
		public string CheckNumber()
		{
			return checkNumber.N();
		} // public string CheckNumber()
		
		public string CompanyName()
		{
			return companyName.N();
		} // public string CompanyName()
		
		public string OriginalTransactionId()
		{
			return originalTransactionId.N();
		} // public string OriginalTransactionId()
		
		public int GatewayType()
		{
			return GatewayNumber;
		} // public int GatewayType()
		
		public string InvoiceNumber()
		{
			return invoiceNumber.N();
		} // public string InvoiceNumber()
		
		public string DriverLicenseNumber()
		{
			return driverLicenseNumber.N();
		} // public string DriverLicenseNumber()
		
		public string DriverLicenseState()
		{
			return driverLicenseState.N();
		} // public string DriverLicenseState()
		
		public string Email()
		{
			return email.N();
		} // public string Email()
		
		public int PaymentType()
		{
			return paymentType;
		} // public int PaymentType()
		
		public string TaxId()
		{
			return taxId.N();
		} // public string TaxId()
		
		public bool TestMode()
		{
			return testMode;
		} // public bool TestMode()
		
		public string TransactionAmount()
		{
			return transactionAmount.N();
		} // public string TransactionAmount()
		
		public string TransactionDescription()
		{
			return transactionDescription.N();
		} // public string TransactionDescription()
		
		public string TransactionId()
		{
			return transactionId.N();
		} // public string TransactionId()
		
		public string AuthCode()
		{
			return authCode.N();
		} // public string AuthCode()
		
		public bool CheckRoutingNumber()
		{
			return checkRoutingNumber;
		} // public bool CheckRoutingNumber()
		
		public string ConvenienceFee()
		{
			return convenienceFee.N();
		} // public string ConvenienceFee()
		
		public string MerchantCode()
		{
			return merchantCode.N();
		} // public string MerchantCode()
		
		public string OtherHeaders()
		{
			return otherHeaders.N();
		} // public string OtherHeaders()
		
		public bool CyberSourceXMLEscape()
		{
			return cyberSourceXmlEscape;
		} // public bool CyberSourceXMLEscape()
		
		public string HeartlandStoreId()
		{
			return heartlandStoreId.N();
		} // public string HeartlandStoreId()
		
		public bool GoEMerchantUseGatewayId()
		{
			return goEMerchantUseGatewayId;
		} // public bool GoEMerchantUseGatewayId()
		
		public string MerchantPartnersLast4Digits()
		{
			return merchantPartnersLast4Digits.N();
		} // public string MerchantPartnersLast4Digits()
		
		public string MerchantPartnersProfileId()
		{
			return merchantPartnersProfileId.N();
		} // public string MerchantPartnersProfileId()
		
		public string NetbanxAccountNumber()
		{
			return netbanxAccountNumber.N();
		} // public string NetbanxAccountNumber()
		
		public string NetBillingVersion()
		{
			return netBillingVersion.N();
		} // public string NetBillingVersion()
		
		public string OrbitalConnectionPassword()
		{
			return orbitalConnectionPassword.N();
		} // public string OrbitalConnectionPassword()
		
		public string OrbitalConnectionUsername()
		{
			return orbitalConnectionUsername.N();
		} // public string OrbitalConnectionUsername()
		
		public string OrbitalCustomerProfileFromOrderInd()
		{
			return orbitalCustomerProfileFromOrderInd.N();
		} // public string OrbitalCustomerProfileFromOrderInd()
		
		public string OrbitalCustomerProfileOrderOverrideInd()
		{
			return orbitalCustomerProfileOrderOverrideInd.N();
		} // public string OrbitalCustomerProfileOrderOverrideInd()
		
		public string PayDirectConvenienceFee()
		{
			return payDirectConvenienceFee.N();
		} // public string PayDirectConvenienceFee()
		
		public string PayDirectMerchantAmount()
		{
			return payDirectMerchantAmount.N();
		} // public string PayDirectMerchantAmount()
		
		public string PayDirectSettleMerchantCode()
		{
			return payDirectSettleMerchantCode.N();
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
			return phoeniXGateCheckInfoKey.N();
		} // public string PhoeniXGateCheckInfoKey()
		
		public AccountInfo BankAccount()
		{
			return bankAccount;
		} // public AccountInfo BankAccount()
		
		public CustomerAggregate BillingAddress()
		{
			return billingAddress;
		} // public CustomerAggregate BillingAddress()
		
		public PaymentData Response()
		{
			return response;
		} // public PaymentData Response()
		
		public int TransactionType()
		{
			return transactionType;
		} // public int TransactionType()
		
		public override int SetGatewayNumber(int value)
		{
			return GetResponseKey(value);
		} // public override int SetGatewayNumber(int value)
		
		public int SetSecretKey(string value)
		{
			return checkNumber.w(value);
		} // public int SetSecretKey(string value)
		
		public int SetCompanyName(string value)
		{
			return companyName.w(value);
		} // public int SetCompanyName(string value)
		
		public int FindResponseValue(string value)
		{
			return originalTransactionId.w(value);
		} // public int FindResponseValue(string value)
		
		public int SetCurrencyCode(string value)
		{
			return invoiceNumber.w(value);
		} // public int SetCurrencyCode(string value)
		
		public int SetDriverLicenseNumber(string value)
		{
			return driverLicenseNumber.w(value);
		} // public int SetDriverLicenseNumber(string value)
		
		public int SetDriverLicenseState(string value)
		{
			return driverLicenseState.w(value);
		} // public int SetDriverLicenseState(string value)
		
		public int SetEmail(string value)
		{
			return email.w(value);
		} // public int SetEmail(string value)
		
		public int SetPaymentType(int value)
		{
			if (!(value >= 0 && value < 8))
				throw new CodedException(503, "Invalid Payment Type (Please see help file for valid values).");
			paymentType = value;
			return 0;
		} // public int SetPaymentType(int value)
		
		public int SetTaxId(string value)
		{
			return taxId.w(value);
		} // public int SetTaxId(string value)
		
		public int SetTestMode(bool value)
		{
			if (value && (b(RequestFields.GetItemText(33), "NULL") == 0 || TestModeValues.GetCount() == 0))
				throw new CodedException(511, "This gateway does not support TestMode.");
			testMode = value;
			return 0;
		} // public int SetTestMode(bool value)
		
		public int SetTransactionAmount(string value)
		{
			return transactionAmount.w(value);
		} // public int SetTransactionAmount(string value)
		
		public int SetMerchantId(string value)
		{
			return transactionDescription.w(value);
		} // public int SetMerchantId(string value)
		
		public int SetTransactionId(string value)
		{
			return transactionId.w(value);
		} // public int SetTransactionId(string value)
		
		public int SetAuthCode(string value)
		{
			return authCode.w(value);
		} // public int SetAuthCode(string value)
		
		public int SetCheckRoutingNumber(bool value)
		{
			checkRoutingNumber = value;
			return 0;
		} // public int SetCheckRoutingNumber(bool value)
		
		public int SetConvenienceFee(string value)
		{
			return convenienceFee.w(value);
		} // public int SetConvenienceFee(string value)
		
		public int SetMerchantCode(string value)
		{
			return merchantCode.w(value);
		} // public int SetMerchantCode(string value)
		
		public int SetOtherHeaders(string value)
		{
			return otherHeaders.w(value);
		} // public int SetOtherHeaders(string value)
		
		public int SetCyberSourceXMLEscape(bool value)
		{
			cyberSourceXmlEscape = value;
			return 0;
		} // public int SetCyberSourceXMLEscape(bool value)
		
		public int SetHeartlandStoreId(string value)
		{
			return heartlandStoreId.w(value);
		} // public int SetHeartlandStoreId(string value)
		
		public int SetGoEMerchantUseGatewayId(bool value)
		{
			goEMerchantUseGatewayId = value;
			return 0;
		} // public int SetGoEMerchantUseGatewayId(bool value)
		
		public int SetPhoeniXGateProcessRecurringCheck(bool value)
		{
			phoeniXGateProcessRecurringCheck = value;
			return 0;
		} // public int SetPhoeniXGateProcessRecurringCheck(bool value)
		
		public int SetPhoeniXGateGovernmentCheck(bool value)
		{
			phoeniXGateGovernmentCheck = value;
			return 0;
		} // public int SetPhoeniXGateGovernmentCheck(bool value)
		
		public int SetPhoeniXGateCheckInfoKey(string value)
		{
			return phoeniXGateCheckInfoKey.w(value);
		} // public int SetPhoeniXGateCheckInfoKey(string value)
		
		public int SetMerchantPartnersLast4Digits(string value)
		{
			return merchantPartnersLast4Digits.w(value);
		} // public int SetMerchantPartnersLast4Digits(string value)
		
		public int SetMerchantPartnersProfileId(string value)
		{
			return merchantPartnersProfileId.w(value);
		} // public int SetMerchantPartnersProfileId(string value)
		
		public int SetNetbanxAccountNumber(string value)
		{
			return netbanxAccountNumber.w(value);
		} // public int SetNetbanxAccountNumber(string value)
		
		public int SetNetBillingVersion(string value)
		{
			return netBillingVersion.w(value);
		} // public int SetNetBillingVersion(string value)
		
		public int SetOrbitalConnectionPassword(string value)
		{
			return orbitalConnectionPassword.w(value);
		} // public int SetOrbitalConnectionPassword(string value)
		
		public int SetOrbitalConnectionUsername(string value)
		{
			return orbitalConnectionUsername.w(value);
		} // public int SetOrbitalConnectionUsername(string value)
		
		public int SetOrbitalCustomerProfileFromOrderInd(string value)
		{
			if (x(value) > 0)
				SetOrbitalCustomerProfileOrderOverrideInd("NO");
			else
				SetOrbitalCustomerProfileOrderOverrideInd("");
			return orbitalCustomerProfileFromOrderInd.w(value);
		} // public int SetOrbitalCustomerProfileFromOrderInd(string value)
		
		public int SetOrbitalCustomerProfileOrderOverrideInd(string value)
		{
			return orbitalCustomerProfileOrderOverrideInd.w(value);
		} // public int SetOrbitalCustomerProfileOrderOverrideInd(string value)
		
		public int SetPayDirectConvenienceFee(string value)
		{
			return payDirectConvenienceFee.w(value);
		} // public int SetPayDirectConvenienceFee(string value)
		
		public int SetPayDirectMerchantAmount(string value)
		{
			return payDirectMerchantAmount.w(value);
		} // public int SetPayDirectMerchantAmount(string value)
		
		public int SetPayDirectSettleMerchantCode(string value)
		{
			return payDirectSettleMerchantCode.w(value);
		} // public int SetPayDirectSettleMerchantCode(string value)
		
		public void SetBankAccount(AccountInfo value)
		{
			bankAccount = value;
		} // public void SetBankAccount(AccountInfo value)
		
		public void SetBillingAddress(CustomerAggregate value)
		{
			billingAddress = value;
		} // public void SetBillingAddress(CustomerAggregate value)
		
		public int SetTransactionType(int value)
		{
			if (!(value >= 0 && value < 3))
				throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
			transactionType = value;
			return 0;
		} // public int SetTransactionType(int value)
		
		public override void ResetState()
		{
			base.ResetState();
			bankAccount.Reset();
			billingAddress.ClearFields();
			response.Reset();
			checkNumber.s();
			companyName.s();
			originalTransactionId.s();
			SetGatewayNumber(0);
			invoiceNumber.s();
			driverLicenseNumber.s();
			driverLicenseState.s();
			email.s();
			paymentType = 0;
			taxId.s();
			testMode = false;
			transactionAmount.s();
			transactionDescription.s();
			transactionId.s();
			authCode.s();
			checkRoutingNumber = false;
			convenienceFee.s();
			merchantCode.s();
			otherHeaders.s();
			cyberSourceXmlEscape = false;
			heartlandStoreId.s();
			goEMerchantUseGatewayId = false;
			phoeniXGateProcessRecurringCheck = false;
			phoeniXGateGovernmentCheck = false;
			phoeniXGateCheckInfoKey.s();
			merchantPartnersLast4Digits.s();
			merchantPartnersProfileId.s();
			netbanxAccountNumber.s();
			netBillingVersion.w("1");
			orbitalConnectionPassword.s();
			orbitalConnectionUsername.s();
			orbitalCustomerProfileFromOrderInd.w("EMPTY");
			orbitalCustomerProfileOrderOverrideInd.s();
			payDirectConvenienceFee.s();
			payDirectMerchantAmount.s();
			payDirectSettleMerchantCode.s();
			payFlowProInquiry = false;
		} // public override void ResetState()
		
		protected internal override string ResolveField(IParameterSource parameter)
		{
			if (parameter.V("AuthCode"))
			{
				if (parameter.i())
					return AuthCode();
				else
				{
					SetAuthCode(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("CheckRoutingNumber"))
			{
				if (parameter.i())
					return CheckRoutingNumber() ? "True" : "False";
				else
				{
					SetCheckRoutingNumber(parameter.t());
					return "";
				}
			}
			else
			if (parameter.V("ConvenienceFee"))
			{
				if (parameter.i())
					return ConvenienceFee();
				else
				{
					SetConvenienceFee(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("MerchantCode"))
			{
				if (parameter.i())
					return MerchantCode();
				else
				{
					SetMerchantCode(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("OtherHeaders"))
			{
				if (parameter.i())
					return OtherHeaders();
				else
				{
					SetOtherHeaders(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("CyberSourceXMLEscape"))
			{
				if (parameter.i())
					return CyberSourceXMLEscape() ? "True" : "False";
				else
				{
					SetCyberSourceXMLEscape(parameter.t());
					return "";
				}
			}
			else
			if (parameter.V("HeartlandStoreId"))
			{
				if (parameter.i())
					return HeartlandStoreId();
				else
				{
					SetHeartlandStoreId(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("GoEMerchantUseGatewayId"))
			{
				if (parameter.i())
					return GoEMerchantUseGatewayId() ? "True" : "False";
				else
				{
					SetGoEMerchantUseGatewayId(parameter.t());
					return "";
				}
			}
			else
			if (parameter.V("PhoeniXGateProcessRecurringCheck") || parameter.V("RepayProcessRecurringCheck"))
			{
				if (parameter.i())
					return PhoeniXGateProcessRecurringCheck() ? "True" : "False";
				else
				{
					SetPhoeniXGateProcessRecurringCheck(parameter.t());
					return "";
				}
			}
			else
			if (parameter.V("PhoeniXGateGovernmentCheck") || parameter.V("RepayGovernmentCheck"))
			{
				if (parameter.i())
					return PhoeniXGateGovernmentCheck() ? "True" : "False";
				else
				{
					SetPhoeniXGateGovernmentCheck(parameter.t());
					return "";
				}
			}
			else
			if (parameter.V("PhoeniXGateCheckInfoKey") || parameter.V("RepayCheckInfoKey"))
			{
				if (parameter.i())
					return PhoeniXGateCheckInfoKey();
				else
				{
					SetPhoeniXGateCheckInfoKey(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("MerchantPartnersLast4Digits"))
			{
				if (parameter.i())
					return MerchantPartnersLast4Digits();
				else
				{
					SetMerchantPartnersLast4Digits(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("MerchantPartnersProfileId"))
			{
				if (parameter.i())
					return MerchantPartnersProfileId();
				else
				{
					SetMerchantPartnersProfileId(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("NetbanxAccountNumber"))
			{
				if (parameter.i())
					return NetbanxAccountNumber();
				else
				{
					SetNetbanxAccountNumber(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("NetBillingVersion"))
			{
				if (parameter.i())
					return NetBillingVersion();
				else
				{
					SetNetBillingVersion(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("OrbitalConnectionPassword"))
			{
				if (parameter.i())
					return OrbitalConnectionPassword();
				else
				{
					SetOrbitalConnectionPassword(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("OrbitalConnectionUsername"))
			{
				if (parameter.i())
					return OrbitalConnectionUsername();
				else
				{
					SetOrbitalConnectionUsername(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("OrbitalCustomerProfileFromOrderInd"))
			{
				if (parameter.i())
					return OrbitalCustomerProfileFromOrderInd();
				else
				{
					SetOrbitalCustomerProfileFromOrderInd(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("OrbitalCustomerProfileOrderOverrideInd"))
			{
				if (parameter.i())
					return OrbitalCustomerProfileOrderOverrideInd();
				else
				{
					SetOrbitalCustomerProfileOrderOverrideInd(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("PayDirectConvenienceFee"))
			{
				if (parameter.i())
					return PayDirectConvenienceFee();
				else
				{
					SetPayDirectConvenienceFee(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("PayDirectMerchantAmount"))
			{
				if (parameter.i())
					return PayDirectMerchantAmount();
				else
				{
					SetPayDirectMerchantAmount(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("PayDirectSettleMerchantCode"))
			{
				if (parameter.i())
					return PayDirectSettleMerchantCode();
				else
				{
					SetPayDirectSettleMerchantCode(parameter.E());
					return "";
				}
			}
			else
			if (parameter.V("PayFlowProInquiry"))
			{
				if (GatewayType() != 6)
					throw new CodedException(593, "The PayFlowProInquiry configuration setting is only available for the PayFlowPro gateway.");
				payFlowProInquiry = true;
				try
				{
					if (!parameter.i() && x(parameter.E()) > 0)
					{
						SetTransactionId(parameter.E());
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
		
		public int ProcessDefault()
		{
			if (ParameterList == null)
				ParameterList = new ObjectList();
			else
				ParameterList.Clear();
			return GetResponseKey(GatewayNumber);
		} // public int ProcessDefault()
		
		public int Authorize()
		{
			int result = 0;
			SetTransactionType(0);
			RunTransaction();
			return result;
		} // public int Authorize()
		
		public int Credit(string originalId, string amount)
		{
			int result = 0;
			SetTransactionType(1);
			FindResponseValue(originalId);
			SetTransactionAmount(amount);
			RunTransaction();
			return result;
		} // public int Credit(string originalId, string amount)
		
		public int VoidTransaction(string originalId)
		{
			int result = 0;
			SetTransactionType(2);
			FindResponseValue(originalId);
			RunTransaction();
			return result;
		} // public int VoidTransaction(string originalId)
		
		protected internal void ValidateTransactionType(int type)
		{
			TextBuffer message = new TextBuffer();
			message.w("Invalid transaction type for this gateway.");
			if (!(type >= 0 && type < TransactionTypes.GetCount()))
				throw new CodedException(593, message.N());
			if (b(TransactionTypes.GetItemText(type), "NULL") == 0)
				throw new CodedException(593, message.N());
		} // L protected internal void ValidateTransactionType(int type)
		
		private string GetBooleanValue(bool value)
		{
			TextBuffer formats = new TextBuffer();
			int slash;
			
			if (b(BooleanFormats.GetItemText(1), "NULL") == 0)
			{
				formats.w("True/False");
			}
			else
			{
				formats.w(BooleanFormats.GetItemText(1));
			}
			slash = formats.z("/");
			if (slash < 0)
			{
				throw new CodedException(508, "Invalid True/False values specified for Level2 data.");
			}
			if (value)
			{
				formats.a(0, slash);
			}
			else
			{
				formats.s(slash + 1);
			}
			return formats.N();
		} // L private string GetBooleanValue(bool value)
		
		private string GetFieldName(int index)
		{
			return RequestFields.GetItemText(index);
		} // L private string GetFieldName(int index)
		
		private string GetFieldValue(int index)
		{
			TextBuffer unused = new TextBuffer();
			
			if (bankAccount == null)
				bankAccount = new AccountInfo();
			if (billingAddress == null)
				billingAddress = new CustomerAggregate();
			switch (index)
			{
				case 0:
					return GetSecretKey();
				case 1:
					return GetTerminalCode();
				case 2:
					return bankAccount.GetLabel();
				case 3:
					return bankAccount.GetCode();
				case 4:
					if (AccountHolderTypes.GetCount() == 0)
						return "";
					if (b(AccountHolderTypes.GetItemText(bankAccount.GetClass()), "NULL") == 0)
						return "";
					else
						return AccountHolderTypes.GetItemText(bankAccount.GetClass());
				case 5:
					if (BankAccountTypes.GetCount() == 0)
						return "";
					if (b(BankAccountTypes.GetItemText(bankAccount.GetType()), "NULL") == 0)
						return "";
					else
						return BankAccountTypes.GetItemText(bankAccount.GetType());
				case 6:
					return bankAccount.GetReference();
				case 7:
					if (x(bankAccount.GetName()) > 0)
						return bankAccount.GetName();
					else
					if (x(billingAddress.GetFullName()) > 0 || x(billingAddress.GetFirstName()) > 0 || x(billingAddress.GetLastName()) > 0)
					{
						if (x(billingAddress.GetFullName()) > 0)
						{
							return billingAddress.GetFullName();
						}
						else
						{
							ScratchBuffer.s();
							ScratchBuffer.w(billingAddress.GetFirstName());
							if (ScratchBuffer.F() > 0 && x(billingAddress.GetLastName()) > 0)
							ScratchBuffer.E(" ");
							ScratchBuffer.E(billingAddress.GetLastName());
							return ScratchBuffer.N();
						}
					}
					else
						return "";
				case 8:
					return DriverLicenseNumber();
				case 9:
					return DriverLicenseState();
				case 10:
					return Email();
				case 11:
					return TaxId();
				case 12:
					return CompanyName();
				case 13:
					return billingAddress.GetId();
				case 14:
					if (b(RequestFields.GetItemText(15), "NULL") == 0)
					{
						ScratchBuffer.s();
						ScratchBuffer.w(billingAddress.GetFirstName());
						if (ScratchBuffer.F() > 0 && x(billingAddress.GetLastName()) > 0)
						ScratchBuffer.E(" ");
						ScratchBuffer.E(billingAddress.GetLastName());
						return ScratchBuffer.N();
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
				case 25:
					if (b(RequestFields.GetItemText(25), "NULL") == 0)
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
					if (SecCodes.GetCount() == 0)
						return "";
					if (b(SecCodes.GetItemText(PaymentType()), "NULL") == 0)
						return "";
					else
						return SecCodes.GetItemText(PaymentType());
				case 32:
					return CheckNumber();
				case 33:
					if (b(RequestFields.GetItemText(33), "NULL") == 0)
						return "";
					if (TestModeValues.GetCount() == 0)
						return "";
					else
						return TestModeValues.GetItemText(TestMode() ? 1 : 0);
				default:
					throw new CodedException(508, "Error Indexing FieldVals.");
			} // switch (index)
		} // L private string GetFieldValue(int index)
		
		protected internal override int OnFieldParsed(int index, string value)
		{
			int result = 0;
			TextBuffer text = new TextBuffer();
			
			text.w(value);
			text.tp('\r');
			text.tp('\n');
			text.tp('"');
			Encoder.H(text);
			switch (index)
			{
				case 2:
					response.SetCardNumber(text.N()); break;
				case 7:
					response.SetExpirationDate(text.N()); break;
				case 5:
					response.SetCardholderName(text.N()); break;
				case 0:
					response.SetCardCode(text.N()); break;
				case 4:
					response.SetZipCode(text.N()); break;
				case 9:
					response.SetTrack2(text.N()); break;
				case 10:
					response.SetPin(text.N()); break;
				case 6:
					response.SetCvv(text.N()); break;
				case 8:
					response.SetBank(text.N()); break;
				case 1:
					response.SetRoutingNumber(text.N()); break;
				case 3:
					response.SetAccountNumber(text.N()); break;
				default:
					throw new CodedException(508, "Error Indexing ResponseVals.");
			} // switch (index)
			return result;
		} // L protected internal override int OnFieldParsed(int index, string value)
		
		private int AddRequestFields(bool includeEmpty)
		{
			int result = 0;
			int i = 0;
			int j;
			while (i < RequestFields.GetCount())
			{
				if ((includeEmpty || x(GetFieldValue(i)) > 0) && b(GetFieldName(i), "NULL") != 0 && b(GetFieldName(i), "FILLER") != 0)
				{
					u(GetFieldName(i), GetFieldValue(i));
				}
				i++;
			}
			j = 0;
			while (j < ResponseKeys.GetCount())
			{
				if (includeEmpty || x(GetResponseValue(j)) > 0)
				{
					u(((PaymentMessage)this).GetResponseKey(j), GetResponseValue(j));
				}
				j++;
			}
			return result;
		} // L private int AddRequestFields(bool includeEmpty)
		
		private int PostRequest()
		{
			int result = 0;
			
			try
			{
				if (RawRequest.F() > 0)
				{
					xU(RawRequest.M());
				}
				xS(GetMerchantId());
				xP(2);
			}
			catch (CodedException ex)
			{
				response.SetData(GetEncodedResponse());
				throw ex;
			}
			response.SetData(GetEncodedResponse());
			return result;
		} // L private int PostRequest()
		
		private int SubmitRequest()
		{
			int result = 0;
			
			try
			{
				if (RawRequest.F() > 0)
				{
					PostRequest();
				}
				else
				{
					xS(GetMerchantId());
					b();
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
		
		private int ParseXmlResponse(string data)
		{
			int result = 0;
			
			ParseXmlFields(ResponseFields, data, "/");
			UpdateApproval();
			return result;
		} // L private int ParseXmlResponse(string data)
		
		private int UpdateApproval()
		{
			if (SuccessValues.IndexOfItem(response.GetCardCode()) >= 0)
				response.SetSwiped(true);
			else
				response.SetSwiped(false);
			return 0;
		} // L private int UpdateApproval()
		
		private int ValidateRequest()
		{
			int result = 0;
			ValidateTransactionType(TransactionType());
			if (CheckRoutingNumber())
			{
				HasValidCheckDigit(bankAccount.GetLabel());
			}
			if (b(BooleanFormats.GetItemText(0), "True") == 0 && transactionAmount.F() > 0)
			{
				if (transactionAmount.z(".") == -1)
					throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
			}
			else
			if (b(BooleanFormats.GetItemText(0), "False") == 0 && transactionAmount.F() > 0)
			{
				if (transactionAmount.z(".") != -1)
					throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
			}
			return result;
		} // L private int ValidateRequest()
		
		private int RunTransaction()
		{
			int result = 0;
			
			if (x(OriginalTransactionId()) > 0 && GatewayType() > 0)
			{
				if (b(RequestFields.GetItemText(30), RequestFields.GetItemText(27)) == 0)
				{
					SetTransactionId("");
				}
			}
			if (GatewayType() == 0)
				throw new CodedException(510, "Must specify gateway");
			ValidateRequest();
			LoadParameters(ParameterList);
			int savedPaymentType = 0;
			TextBuffer savedUrl = new TextBuffer();
			
			s(0);
			response.Reset();
			QueryKeys.Clear();
			QueryValues.Clear();
			FormKeys.Clear();
			XmlParser.Restart();
			
			TextBuffer savedValue = new TextBuffer();
			
			savedValue.w(nz());
			d(2);
			RI(OtherHeaders());
			A(0);
			Rn(savedValue.N());
			savedUrl.w(GetMerchantId());
			
			savedPaymentType = PaymentType();
			if (TransactionType() == 1)
			{
				if (bankAccount.GetClass() == 1)
					SetPaymentType(3);
				else
					SetPaymentType(1);
			}
			try
			{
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
				base.SetMerchantId(savedUrl.N());
				FindResponseValue("");
				SetPaymentType(savedPaymentType);
				throw ex;
			}
			base.SetMerchantId(savedUrl.N());
			FindResponseValue("");
			SetPaymentType(savedPaymentType);
			return result;
		} // L private int RunTransaction()
		
		private int ProcessPayTypeCheck()
		{
			int result = 0;
			
			if (TransactionType() == 0 || TransactionType() == 1)
			{
				u("paytype","check");
			}
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessPayTypeCheck()
		
		protected internal int RunSaveTransaction()
		{
			int result = 0;
			
			if (TransactionType() == 2)
				SetTransactionAmount("");
			TextBuffer text = new TextBuffer();
			
			if (TransactionType() == 2)
			{
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(true);
				text.E(GetFieldValue(5));
				text.E(GetFieldValue(25));
				u("transactioncode", text.N());
			}
			TextBuffer url = new TextBuffer();
			
			url.w(GetMerchantId());
			if (url.N("gateway.asmx"))
			{
				url.E("/");
			}
			if (url.N("/"))
			{
				if (TransactionType() == 2)
					url.E("VoidTransaction");
				else
					url.E("SaveSingleTransaction");
			}
			if (url.N("SaveSingleTransaction") || url.N("SaveRecurringTransaction"))
			{
				if (ResponseKeys.IndexOfItem("eed") == -1)
				{
					ValueList dateParts = new ValueList();
					TextBuffer date = new TextBuffer();
					
					WriteFixedFields(dateParts,true,true);
					date.E(dateParts.GetItemText(0));
					date.E(dateParts.GetItemText(1));
					date.E(dateParts.GetItemText(2));
					u("eed", date.N());
				}
			}
			base.SetMerchantId(url.N());
			SubmitRequest();
			text.s();
			text.w(response.GetData());
			text.w(BufferUtil.U(9, text.N()));
			int stringPos = text.z("<string");
			if (stringPos != -1)
			{
				try
				{
					MarkupParser parser = new MarkupParser(null, new object());
					
					parser.Restart();
					parser.SetBuildTree(true);
					parser.WriteString(text.N());
					parser.ValidatePath("/string/Response/Code");
					OnFieldParsed(0, parser.GetCurrentValue());
					if (b(response.GetCardCode(), "856") == 0)
						response.SetSwiped(true);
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
				ParseXmlResponse(text.N());
			}
			UpdateApproval();
			return result;
		} // L protected internal int RunSaveTransaction()
		
		private int ProcessAdyen()
		{
			int result = 0;
			
			if (x(base.FindResponseValue("shopperIP")) == 0)
				throw new CodedException(593, "You must specify the 'shopperIP' SpecialField for this gateway.");
			
			TextBuffer request = new TextBuffer();
			TextBuffer paymentNs = new TextBuffer();
			TextBuffer commonNs = new TextBuffer();
			
			paymentNs.w("http://payment.services.adyen.com");
			commonNs.w("http://common.services.adyen.com");
			
			request.E("<?xml version=\"1.0\"?>\r\n");
			request.E("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\" \r\n");
			request.E("               xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" \r\n ");
			request.E("               xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n");
			request.E("  <soap:Body>\r\n");
			request.E("<");
			request.E(GetFieldValue(25));
			request.E("");
			request.E(paymentNs.N());
			request.E("\">\r\n");
			switch (TransactionType())
			{
				case 0:
					request.E("    <ns1:paymentRequest>\r\n");
					if (x(TransactionAmount()) > 0)
					{
						request.E("      <amount xmlns=\"http://payment.services.adyen.com\">\r\n");
						AppendNamespacedElement(request,"currency", x(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "USD",commonNs.N());
						AppendNamespacedElement(request,GetFieldName(26), GetFieldValue(26),commonNs.N());
						request.E("      </amount>\r\n");
					}
					request.E("      <bankAccount xmlns=\"http://payment.services.adyen.com\">\r\n");
					Encoder.s(request, GetFieldName(3), GetFieldValue(3));
					Encoder.s(request, GetFieldName(2), GetFieldValue(2));
					Encoder.s(request, "countryCode", base.FindResponseValue("countryCode"));
					Encoder.s(request, GetFieldName(7), GetFieldValue(7));
					Encoder.s(request, GetFieldName(6), GetFieldValue(6));
					Encoder.s(request, GetFieldName(5), GetFieldValue(5));
					request.E("      </bankAccount>\r\n");
					AppendNamespacedElement(request,"merchantAccount",GetTerminalId(),paymentNs.N());
					AppendNamespacedElement(request,GetFieldName(29), GetFieldValue(29),paymentNs.N());
					AppendNamespacedElement(request,GetFieldName(22), GetFieldValue(22),paymentNs.N());
					AppendNamespacedElement(request,"shopperIP", base.FindResponseValue("shopperIP"),paymentNs.N());
					AppendNamespacedElement(request,GetFieldName(13), GetFieldValue(13),paymentNs.N());
					request.E("</ns1:paymentRequest>\r\n");
					break;
				case 1:
				case 2:
					if (TransactionType() == 2)
						SetTransactionAmount("");
					request.E("<ns1:modificationRequest>\r\n");
					AppendNamespacedElement(request,"merchantAccount",GetTerminalId(),paymentNs.N());
					if (x(TransactionAmount()) > 0)
					{
						request.E("<modificationAmount xmlns=\"");
						request.E(paymentNs.N());
						request.E("\">\r\n");
						AppendNamespacedElement(request,"currency", x(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "USD",commonNs.N());
						AppendNamespacedElement(request, GetFieldName(26), GetFieldValue(26),commonNs.N());
						request.E("</modificationAmount>\r\n");
					}
					AppendNamespacedElement(request, GetFieldName(30), GetFieldValue(30),paymentNs.N());
					request.E("</ns1:modificationRequest>\r\n");
					break;
				default:
					throw new CodedException(511, "Invalid transaction type for this gateway.");
			} // switch (TransactionType())
			request.E("    </");
			request.E(GetFieldValue(25));
			request.E(">\r\n");
			request.E("  </soap:Body>\r\n");
			request.E("</soap:Envelope>\r\n");
			xA("application/soap+xml");
			xU(request.M());
			xQ(GetSecretKey());
			xz(GetTerminalCode());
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
		
		private int AppendNamespacedElement(TextBuffer target, string name, string value, string ns)
		{
			int result = 0;
			if (x(value) == 0)
				return 0;
			target.E("<");
			target.E(name);
			target.E("");
			target.E(ns);
			target.E("\">");
			target.E(value);
			target.E("</");
			target.E(name);
			target.E(">\r\n");
			return result;
		} // L private int AppendNamespacedElement(TextBuffer target, string name, string value, string ns)
		
		private int ParseAdyenResponse(string data)
		{
			int result = 0;
			
			ParseXmlResponse(data);
			if (x(response.GetCardCode()) == 0 && x(response.GetBank()) > 0)
			{
				response.SetCardCode(response.GetBank());
				response.SetBank("");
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
				for (int i = 1; i <= count; i++)
				{
					TextBuffer path = new TextBuffer();
					TextBuffer key = new TextBuffer();
					TextBuffer value = new TextBuffer();
					
					path.w("/Envelope/Body/[1]/[1]/additionalData/[");
					path.p(i);
					path.E("]/key");
					parser.ValidatePath(path.N());
					key.w(parser.GetCurrentValue());
					parser.ValidatePath("../value");
					value.w(parser.GetCurrentValue());
					if (key.d("avsResult"))
						response.SetCardholderName(value.N());
					else
					if (key.d("cvcResult"))
						response.SetZipCode(value.N());
				}
			}
			catch (CodedException )
			{
			}
			return result;
		} // L private int ParseAdyenResponse(string data)
		
		private int ProcessAuthorizeNet()
		{
			int result = 0;
			
			AddRequestFields(false);
			if (bankAccount.GetType() == 0 && bankAccount.GetClass() == 0)
			{
				u("x_bank_acct_type", "CHECKING");
			}
			else
			if (bankAccount.GetType() == 0 && bankAccount.GetClass() == 1)
			{
				u("x_bank_acct_type", "BUSINESSCHECKING");
			}
			else
			if (bankAccount.GetType() == 1 && bankAccount.GetClass() == 0)
			{
				u("x_bank_acct_type", "SAVINGS");
			}
			else
			{
				throw new CodedException(593, "A Business Savings account is not a valid AccountClass and AccountType for this gateway.");
			}
			
			SubmitRequest();
			char delimiter = ',';
			int i = 0;
			while (i < ResponseKeys.GetCount())
			{
				if (b("x_delim_char", ResponseKeys.GetItemText(i)) == 0)
				{
					TextBuffer value = new TextBuffer();
					
					value.w(ExtraFieldValues.GetItemText(i));
					delimiter = value.ti(0);
				}
				i++;
			}
			if (delimiter == '\0')
				delimiter = ',';
			ParseDelimitedResponse(response.GetData(), delimiter, true);
			if (x(GetHashSecret()) > 0)
			{
				HashBuilder hash = new HashBuilder();
				
				hash.w(GetHashSecret());
				hash.E(GetSecretKey());
				hash.E(response.GetAccountNumber());
				hash.E(TransactionAmount());
				hash.A();
				hash.T();
				if (b(hash.N(), FormKeys.GetItemText(37)) != 0)
				throw new CodedException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
			}
			return result;
		} // L private int ProcessAuthorizeNet()
		
		protected internal int RunAchTender()
		{
			int result = 0;
			
			AddRequestFields(false);
			u("tender_type", "ACH");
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
		
		private int ProcessBluePay()
		{
			int result = 0;
			TextBuffer account = new TextBuffer();
			
			AddRequestFields(false);
			account.E(GetFieldValue(5));
			account.E(":");
			account.E(GetFieldValue(2));
			account.E(":");
			account.E(GetFieldValue(3));
			u("PAYMENT_ACCOUNT", account.N());
			HashBuilder seal = new HashBuilder();
			
			seal.E(GetFieldValue(1));
			seal.E(GetFieldValue(0));
			seal.E(GetFieldValue(25));
			seal.E(GetFieldValue(26));
			seal.E(GetFieldValue(30));
			seal.E(GetFieldValue(14));
			seal.E(account.N());
			seal.A();
			seal.T();
			seal.Y();
			u("TAMPER_PROOF_SEAL", seal.N());
			if (x(GetTerminalId()) > 0)
			{
				u("USER_ID", GetTerminalId());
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
		
		private int ParseBluePayResponse(string data)
		{
			int result = 0;
			
			ParseResponse(response.GetData());
			response.WriteFields();
			if (E(response.GetCardCode(), "1") != 0)
			{
				response.SetPin(response.GetRoutingNumber());
				response.SetTrack2(response.GetCardCode());
			}
			return result;
		} // L private int ParseBluePayResponse(string data)
		
		private int ProcessPaymentFieldGateway()
		{
			int result = 0;
			
			if (TransactionType() == 1 && x(OriginalTransactionId()) > 0)
			{
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u("type", "refund");
				u(GetFieldName(26), GetFieldValue(26));
				u(GetFieldName(30), GetFieldValue(30));
			}
			else
			if (TransactionType() == 2)
			{
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(25), GetFieldValue(25));
				u(GetFieldName(30), GetFieldValue(30));
				u("payment", base.FindResponseValue("payment"));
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
		
		private int ProcessClearCommerce()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");
			request.E("<EngineDocList>\n");
			request.E("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
			request.E("  <EngineDoc>\n");
			request.E("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
			request.E("    <User>");
			AppendDataTypeElement(request,"Alias", GetMerchantAlias(),"String");
			AppendDataTypeElement(request,"ClientId", GetTerminalId(),"S32");
			AppendDataTypeElement(request, GetFieldName(0), GetFieldValue(0),"String");
			AppendDataTypeElement(request, GetFieldName(1), GetFieldValue(1),"String");
			request.E("    </User>\n");
			request.E("    <Instructions>\n");
			request.E("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
			request.E("    </Instructions>\n");
			request.E("    <OrderFormDoc>\n");
			TextBuffer mode = new TextBuffer();
			mode.w(GetFieldValue(33));
			if (x(base.FindResponseValue("Mode")) > 0)
				mode.w(base.FindResponseValue("Mode"));
			AppendDataTypeElement(request, GetFieldName(33), mode.N(),"String");
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				AppendDataTypeElement(request, GetFieldName(30), GetFieldValue(30),"String");
			}
			else
			{
				AppendDataTypeElement(request, GetFieldName(27), GetFieldValue(27),"String");
				request.E("      <Consumer>\n");
				AppendDataTypeElement(request, GetFieldName(22), GetFieldValue(22),"String");
				request.E("        <PaymentMech>\n");
				request.E("          <Type DataType=\"String\">Check</Type>\n");
				request.E("          <Check>\n");
				AppendDataTypeElement(request, "AuthType", base.FindResponseValue("AuthType"),"S32");
				AppendDataTypeElement(request, GetFieldName(2), GetFieldValue(2),"String");
				AppendDataTypeElement(request, GetFieldName(3), GetFieldValue(3),"String");
				AppendDataTypeElement(request, GetFieldName(5), GetFieldValue(5),"S32");
				AppendDataTypeElement(request, GetFieldName(32), GetFieldValue(32),"String");
				AppendDataTypeElement(request, GetFieldName(4), GetFieldValue(4),"S32");
				AppendDataTypeElement(request, GetFieldName(31), GetFieldValue(31),"String");
				request.E("          </Check>\n");
				request.E("        </PaymentMech>\n");
				if (!IsBillingAddressEmpty())
				{
					request.E("        <BillTo>\n");
					request.E("          <Location>\n");
					AppendDataTypeElement(request, GetFieldName(22), GetFieldValue(22),"String");
					AppendDataTypeElement(request, GetFieldName(13), GetFieldValue(13),"String");
					AppendDataTypeElement(request, GetFieldName(24), GetFieldValue(24),"String");
					AppendDataTypeElement(request, GetFieldName(23), GetFieldValue(23),"String");
					request.E("            <Address>\n");
					AppendDataTypeElement(request, GetFieldName(16), GetFieldValue(16),"String");
					AppendDataTypeElement(request, GetFieldName(17), GetFieldValue(17),"String");
					AppendDataTypeElement(request, GetFieldName(20), GetFieldValue(20),"String");
					AppendDataTypeElement(request, GetFieldName(18), GetFieldValue(18),"String");
					AppendDataTypeElement(request, GetFieldName(19), GetFieldValue(19),"String");
					AppendDataTypeElement(request, GetFieldName(14), GetFieldValue(14),"String");
					AppendDataTypeElement(request, GetFieldName(15), GetFieldValue(15),"String");
					AppendDataTypeElement(request, GetFieldName(12), GetFieldValue(12),"String");
					AppendDataTypeElement(request, GetFieldName(21), GetFieldValue(21),"String");
					request.E("            </Address>\n");
					request.E("          </Location>\n");
					request.E("        </BillTo>\n");
				}
				request.E("      </Consumer>\n");
			}
			request.E("      <Transaction>\n");
			AppendDataTypeElement(request, GetFieldName(29), GetFieldValue(29),"String");
			AppendDataTypeElement(request, GetFieldName(25), GetFieldValue(25),"String");
			if (x(TransactionAmount()) > 0)
			{
				request.E("        <CurrentTotals>\n");
				request.E("          <Totals>\n");
				AppendDataTypeElement(request, GetFieldName(26), GetFieldValue(26),"Money");
				request.E("          </Totals>\n");
				request.E("        </CurrentTotals>\n");
			}
			request.E("      </Transaction>\n");
			request.E("    </OrderFormDoc>\n");
			request.E("  </EngineDoc>\n");
			request.E("</EngineDocList>\n");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			if (response.Track2.K("1") && response.Pin.K("Approved."))
			{
				response.SetTrack2("");
				response.SetPin("");
			}
			return result;
		} // L private int ProcessClearCommerce()
		
		private int AppendDataTypeElement(TextBuffer target, string name, string value, string dataType)
		{
			int result = 0;
			TextBuffer element;
			if (x(value) == 0)
				return 0;
			element = new TextBuffer();
			element.w("<");
			element.E(name);
			element.E(" DataType=\"");
			element.E(dataType);
			if (b(dataType, "Money") == 0)
			{
				element.E("\" Currency=\"");
				element.E(x(GetCurrencyCode()) == 0 ? "840" : GetCurrencyCode());
			}
			element.E("\">");
			element.E(value);
			element.E("</");
			element.E(name);
			element.E(">\n");
			target.E(element.N());
			return result;
		} // L private int AppendDataTypeElement(TextBuffer target, string name, string value, string dataType)
		
		private bool IsBillingAddressEmpty()
		{
			return x(GetFieldValue(16)) == 0 && x(GetFieldValue(17)) == 0 && x(GetFieldValue(20)) == 0 && x(GetFieldValue(18)) == 0 && x(GetFieldValue(19)) == 0 && 
				x(GetFieldValue(14)) == 0 && x(GetFieldValue(15)) == 0 && x(GetFieldValue(21)) == 0;
		} // L private bool IsBillingAddressEmpty()
		
		private int ProcessCyberSource()
		{
			int result = 0;
			TextBuffer request;
			int i;
			FormDataPart part;
			
			if (TransactionType() == 2)
			{
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(29), GetFieldValue(29));
				u("voidService_run", GetBooleanValue(true));
				u("voidService_debitRequestID", GetFieldValue(30));
			}
			else
			{
				AddRequestFields(false);
				if (x(GetFieldValue(11)) > 0)
				{
					u(bankAccount.GetClass() == 1 ? "billTo_companyTaxID" : "customer_ssn", GetFieldValue(11));
				}
				if (bankAccount.GetClass() == 0)
				{
					if (bankAccount.GetType() == 1)
					{
						u("check_accountType", "S");
					}
					else
					{
						u("check_accountType", "C");
					}
				}
				else
				if (bankAccount.GetType() == 0)
				{
					u("check_accountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				if (TransactionType() == 0)
				{
					u("ecDebitService_run", GetBooleanValue(true));
				}
				else
				{
					u("ecCreditService_run", GetBooleanValue(true));
					u("ecCreditService_debitRequestID", GetFieldValue(30));
				}
			}
			
			request = new TextBuffer();
			request.E("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			request.E("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
			request.E("  <soap:Header>\n");
			request.E("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
			request.E("");
			Encoder.s(request,"wsse:Username", GetSecretKey());
			request.E("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
			request.E(GetTerminalCode());
			request.E("</wsse:Password>\n");
			request.E("      </wsse:UsernameToken>\n");
			request.E("    </wsse:Security>\n");
			request.E("  </soap:Header>\n");
			request.E("  <soap:Body Id=\"MsgBody\">\n");
			request.E("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
			i = 0;
			while (i < base.M())
			{
				part = b(i);
				request.E(part.GetDispositionName());
				request.E("=");
				if (CyberSourceXMLEscape())
					request.tw(part.GetContentId());
				else
					request.E(part.GetContentId());
				if (i < base.M() - 1)
				{
					request.E("\n");
				}
				i++;
			}
			request.E("</nvpRequest>");
			request.E("</soap:Body></soap:Envelope>");
			xU(request.M());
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
			SetCyberSourceReasonText(response.RoutingNumber.W());
			return result;
		} // L private int ProcessCyberSource()
		
		private int SetCyberSourceReasonText(int reasonCode)
		{
			TextBuffer text = new TextBuffer();
			
			text.p(reasonCode);
			if (reasonCode != 0)
			{
				text.E(": ");
				switch (reasonCode)
				{
					case 100:
						text.E("Successful transaction."); break;
					case 101:
						text.E("The request is missing one or more required fields."); break;
					case 102:
						text.E("One or more fields in the request contains invalid data."); break;
					case 150:
						text.E("Error - General system failure."); break;
					case 151:
						text.E("Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server."); break;
					case 152:
						text.E("Error - The request was received, but a service did not finish running in time."); break;
					case 200:
						text.E("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the Address Verification Service (AVS) check."); break;
					case 201:
						text.E("The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor."); break;
					case 202:
						text.E("Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file."); break;
					case 203:
						text.E("General decline of the card. No other information provided by the issuing bank."); break;
					case 204:
						text.E("Insufficient funds in the account."); break;
					case 205:
						text.E("Stolen or lost card."); break;
					case 207:
						text.E("Issuing bank unavailable."); break;
					case 208:
						text.E("Inactive card or card not authorized for card-not-present transactions."); break;
					case 209:
						text.E("American Express Card Identification Digits (CID) did not match."); break;
					case 210:
						text.E("The card has reached the credit limit."); break;
					case 211:
						text.E("Invalid card verification number."); break;
					case 221:
						text.E("The customer matched an entry on the processor's negative file."); break;
					case 230:
						text.E("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check."); break;
					case 231:
						text.E("Invalid account number."); break;
					case 232:
						text.E("The card type is not accepted by the payment processor."); break;
					case 233:
						text.E("General decline by the processor."); break;
					case 234:
						text.E("There is a problem with your CyberSource merchant configuration."); break;
					case 235:
						text.E("The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount."); break;
					case 236:
						text.E("Processor failure."); break;
					case 237:
						text.E("The authorization has already been reversed."); break;
					case 238:
						text.E("The authorization has already been captured."); break;
					case 239:
						text.E("The requested transaction amount must match the previous transaction amount."); break;
					case 240:
						text.E("The card type sent is invalid or does not correlate with the credit card number."); break;
					case 241:
						text.E("The request ID is invalid."); break;
					case 242:
						text.E("You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request."); break;
					case 243:
						text.E("The transaction has already been settled or reversed."); break;
					case 246:
						text.E("The capture or credit is not voidable because the capture or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided."); break;
					case 247:
						text.E("You requested a credit for a capture that was previously voided."); break;
					case 250:
						text.E("Error - The request was received, but there was a timeout at the payment processor."); break;
					default:
						text.E("Unknown Reason Code."); break;
				}
			}
			response.SetRoutingNumber(text.N());
			return 0;
		} // L private int SetCyberSourceReasonText(int reasonCode)
		
		private int ProcessNcn()
		{
			int result = 0;
			
			u("PaymentType", "Check");
			AddRequestFields(false);
			TextBuffer text = new TextBuffer();
			text.w(GetFieldValue(4));
			text.E(" ");
			text.E(GetFieldValue(5));
			u("NCNAccountType", text.N());
			text.s();
			text.w(GetFieldValue(31));
			text.E(GetFieldValue(25));
			u("NCNTran", text.N());
			SubmitRequest();
			ParseDelimitedResponse(response.GetData(), ',', true);
			if (FormKeys.GetCount() == 0 || FormKeys.GetLength(0) < 5)
			{
				throw new CodedException(512, "Truncated response from Gateway.");
			}
			TextBuffer first = new TextBuffer();
			
			text.s();
			text.w(FormKeys.GetItemText(0));
			switch (text.ti(0))
			{
				case 'Y':
					OnFieldParsed(0, "0");
					first.w(FormKeys.GetItemText(0));
					if (first.z(" ") > 0)
					{
						text.w(FormKeys.GetItemText(0));
						text.a(FormKeys.GetLength(0) - 6, FormKeys.GetLength(0));
						OnFieldParsed(2, text.N());
					}
					break;
				case 'N':
					OnFieldParsed(0, "1");
					break;
				case 'U':
					OnFieldParsed(0, "2");
					break;
				default:
					OnCharField(0, text.ti(0));
					break;
			} // switch (text.ti(0))
			UpdateApproval();
			text.w(FormKeys.GetItemText(0));
			text.a(1, FormKeys.GetLength(0));
			OnFieldParsed(1, text.N());
			if (FormKeys.GetLength(1) > 5)
			{
				text.w(FormKeys.GetItemText(1));
				OnCharField(5, text.ti(FormKeys.GetLength(1) - 2));
			}
			if (FormKeys.GetLength(2) > 5)
			{
				text.w(FormKeys.GetItemText(2));
				OnCharField(4, text.ti(FormKeys.GetLength(2) - 2));
			}
			OnFieldParsed(6, FormKeys.GetItemText(3));
			OnFieldParsed(3, FormKeys.GetItemText(4));
			text.w(FormKeys.GetItemText(5));
			if (text.z("=") > 0)
			{
				text.s(text.z("=") + 1);
				OnFieldParsed(7, text.N());
			}
			return result;
		} // L private int ProcessNcn()
		
		private int ProcessLinkPoint()
		{
			int result = 0;
			
			TextBuffer request = new TextBuffer();
			TextBuffer work = new TextBuffer();
			
			request.E("<order>\n");
			request.E("  <merchantinfo>\n");
			Encoder.V(request, GetFieldName(0), GetFieldValue(0), true);
			request.E("\n  </merchantinfo>\n");
			request.E("  <orderoptions>\n");
			Encoder.V(request, GetFieldName(25), GetFieldValue(25), true);
			Encoder.s(request, GetFieldName(33), GetFieldValue(33));
			request.E("\n  </orderoptions>\n");
			request.E("  <payment>\n");
			Encoder.V(request, GetFieldName(26), GetFieldValue(26), true);
			request.E("\n  </payment>\n");
			request.E("  <telecheck>\n");
			Encoder.V(request, GetFieldName(3), GetFieldValue(3), true);
			Encoder.V(request, GetFieldName(2), GetFieldValue(2), true);
			Encoder.s(request, GetFieldName(32), GetFieldValue(32));
			Encoder.V(request, GetFieldName(6), GetFieldValue(6), true);
			work.s();
			work.w(base.FindResponseValue("bankstate"));
			if (work.F() == 0)
				work.w(GetFieldValue(9));
			Encoder.V(request,"bankstate", work.N(), true);
			Encoder.V(request, GetFieldName(8), GetFieldValue(8), true);
			Encoder.V(request, GetFieldName(9), GetFieldValue(9), true);
			work.s();
			work.w(GetFieldValue(4));
			work.E(GetFieldValue(5));
			Encoder.V(request,"accounttype", work.N(), true);
			Encoder.s(request, GetFieldName(11), GetFieldValue(11));
			request.E("\n  </telecheck>\n");
			request.E("  <billing>\n");
			int addressNumber = ((ChannelState)this).H(billingAddress.GetAddress());
			if (addressNumber != 0)
			{
				work.s();
				work.p(addressNumber);
				Encoder.s(request,"addrnum", work.N());
			}
			Encoder.s(request, GetFieldName(20), GetFieldValue(20));
			Encoder.s(request, GetFieldName(7), GetFieldValue(7));
			Encoder.s(request, GetFieldName(12), GetFieldValue(12));
			Encoder.s(request, GetFieldName(16), GetFieldValue(16));
			Encoder.s(request, GetFieldName(17), GetFieldValue(17));
			Encoder.s(request, GetFieldName(18), GetFieldValue(18));
			Encoder.s(request, GetFieldName(19), GetFieldValue(19));
			Encoder.s(request, GetFieldName(21), GetFieldValue(21));
			Encoder.s(request, GetFieldName(23), GetFieldValue(23));
			Encoder.s(request, GetFieldName(24), GetFieldValue(24));
			Encoder.s(request, GetFieldName(22), GetFieldValue(22));
			Encoder.s(request, GetFieldName(13), GetFieldValue(13));
			request.E("\n  </billing>\n");
			request.E("  <transactiondetails>\n");
			Encoder.s(request, GetFieldName(29), GetFieldValue(29));
			Encoder.s(request,"transactionorigin", base.FindResponseValue("transactionorigin"));
			request.E("\n  </transactiondetails>\n");
			if (x(GetFieldValue(28)) > 0)
			{
				request.E("  <notes>\n");
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
				request.E("\n  </notes>\n");
			}
			request.E("</order>");
			xA("application/url-encoded");
			xU(request.M());
			
			TextBuffer host = new TextBuffer();
			int hostStart = 0;
			int portSeparator = 0;
			host.w(GetMerchantId());
			hostStart = host.z("://");
			hostStart = hostStart < 0 ? 0 : hostStart + 3;
			host.s(hostStart);
			portSeparator = host.tt(":");
			int port = 0;
			if (portSeparator == -1)
			{
				port = 1129;
			}
			else
			{
				work.s();
				work.w(host.N());
				work.s(portSeparator + 1);
				port = work.W();
			}
			host.a(0, portSeparator == -1 ? host.F() : portSeparator);
			((HttpRequestBase)this).i = 2;
			zn = 1;
			((ChannelBase)this).T(1);
			Lh(ChannelState.O);
			
			C(host.N(), port);
			try
			{
				F(nL());
			}
			catch (CodedException ex)
			{
				LO(false);
				throw ex;
			}
			ReceiveAll();
			
			response.SetData(GetEncodedResponse());
			
			work.w("<root>");
			work.E(response.GetData());
			work.E("</root>");
			ParseXmlFields(ResponseFields, work.N(), "/root/");
			UpdateApproval();
			if (x(response.GetZipCode()) >= 4)
			{
				work.w(response.GetZipCode());
				work.a(3, 4);
				response.SetZipCode(work.N());
			}
			else
			{
				response.SetZipCode("");
			}
			return result;
		} // L private int ProcessLinkPoint()
		
		private int ProcessGovConnect()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			TextBuffer address = new TextBuffer();
			
			request.E("<?xml version=\"1.0\" encoding=\"utf-8\" ?>\r\n");
			request.E("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
			request.E("<soap:Body>\r\n");
			request.E("<");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			request.E(" xmlns=\"http://govconnect.com/epay\">\r\n");
			request.E("<request>\r\n");
			request.E("<Header>\r\n");
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			Encoder.s(request,"PaymentChannel", base.FindResponseValue("PaymentChannel"));
			Encoder.s(request,"SourceIP", base.FindResponseValue("SourceIP"));
			request.E("\r\n</Header>\r\n");
			switch (TransactionType())
			{
				case 0:
					Encoder.s(request, GetFieldName(29), GetFieldValue(29));
					Encoder.s(request, GetFieldName(13), GetFieldValue(13));
					Encoder.V(request,"PaymentAmount", GetFieldValue(26), true);
					Encoder.s(request,"ConvenienceFee", ConvenienceFee());
					request.E("\r\n<PaymentInfo>\r\n");
					if (bankAccount.GetClass() == 1 && b(base.FindResponseValue("PaymentMedium"), "eCheck") == 0)
						Encoder.s(request,"PaymentMedium", "BusinessCheck");
					else
						Encoder.s(request,"PaymentMedium", base.FindResponseValue("PaymentMedium"));
					request.E("\r\n<PaymentInfoEFT>\r\n");
					Encoder.s(request, GetFieldName(5), GetFieldValue(5));
					Encoder.s(request, GetFieldName(2), GetFieldValue(2));
					Encoder.s(request, GetFieldName(3), GetFieldValue(3));
					Encoder.s(request,"BankState", base.FindResponseValue("BankState"));
					Encoder.s(request, GetFieldName(6), GetFieldValue(6));
					Encoder.s(request, GetFieldName(8), GetFieldValue(8));
					Encoder.s(request, GetFieldName(9), GetFieldValue(9));
					if (bankAccount.GetClass() == 0)
					{
						Encoder.s(request,"SSN", GetFieldValue(11));
					}
					else
					{
						Encoder.s(request, GetFieldName(12), GetFieldValue(12));
						Encoder.s(request,"FederalTaxID", GetFieldValue(11));
					}
					Encoder.s(request,"AuthorizationMedium", base.FindResponseValue("AuthorizationMedium"));
					Encoder.s(request,"PreNoteStatus", base.FindResponseValue("PreNoteStatus"));
					address.s();
					Encoder.s(address, GetFieldName(14), GetFieldValue(14));
					Encoder.s(address, GetFieldName(15), GetFieldValue(15));
					Encoder.s(address, GetFieldName(23), GetFieldValue(23));
					Encoder.s(address, GetFieldName(22), GetFieldValue(22));
					Encoder.s(address, GetFieldName(16), GetFieldValue(16));
					Encoder.s(address, GetFieldName(17), GetFieldValue(17));
					Encoder.s(address, GetFieldName(18), GetFieldValue(18));
					Encoder.s(address, GetFieldName(19), GetFieldValue(19));
					Encoder.s(address, GetFieldName(20), GetFieldValue(20));
					Encoder.s(address, GetFieldName(21), GetFieldValue(21));
					Encoder.s(request,"AddressBilling", address.N());
					request.E("\r\n</PaymentInfoEFT>\r\n");
					request.E("</PaymentInfo>\r\n");
					break;
				case 1:
					Encoder.s(request, GetFieldName(30), GetFieldValue(30));
					Encoder.V(request,"RefundAmount", GetFieldValue(26), true);
					Encoder.s(request,"ConvenienceFeeRefundAmount", ConvenienceFee());
					break;
				default:
					throw new CodedException(593, "Transaction Type not supported.");
			} // switch (TransactionType())
			request.E("</request>\r\n");
			request.E("</");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			request.E(">\r\n");
			request.E("</soap:Body>\r\n");
			request.E("</soap:Envelope>\r\n");
			xA("text/xml; charset=utf-8");
			xU(request.M());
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
				response.SetExpirationDate(TryGetProperty("/Envelope/Body/[1]/[1]/RefundAmount"));
			}
			return result;
		} // L private int ProcessGovConnect()
		
		private int ProcessGoEMerchant()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.E("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			request.E("<TRANSACTION>\n");
			request.E("  <FIELDS>\n");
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
			while (i < GetResponseCount())
			{
				AppendFieldElement(request, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
				i++;
			}
			request.E("  </FIELDS>\n");
			request.E("</TRANSACTION>");
			xA("text/xml");
			xU(request.M());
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
					
					path.w("/RESPONSE/FIELDS/[");
					path.p(i);
					path.E("]");
					parser.ValidatePath(path.N());
					fields.E(parser.GetAttributeValue(0));
					fields.E("=");
					fields.E(parser.GetCurrentValue());
					fields.E("\n");
				}
			}
			catch (CodedException )
			{
				throw new CodedException(513, "Unable to parse response: Invalid XML");
			}
			ParseResponse(fields.N());
			UpdateApproval();
			return result;
		} // L private int ProcessGoEMerchant()
		
		private int AppendFieldElement(TextBuffer target, string key, string value)
		{
			int result = 0;
			TextBuffer element = new TextBuffer();
			
			element.E("<FIELD KEY=\"");
			element.E(key);
			element.E("\">");
			element.E(value);
			element.E("</FIELD>\n");
			target.E(element.N());
			return result;
		} // L private int AppendFieldElement(TextBuffer target, string key, string value)
		
		private int ProcessAchAccountTypeGateway()
		{
			int result = 0;
			if (x(GetFieldValue(14)) == 0 && x(GetFieldValue(12)) == 0)
				throw new CodedException(593, "You must set either the Customer's Name or the CompanyName.");
			TextBuffer accountType = new TextBuffer();
			
			AddRequestFields(false);
			accountType.E(GetFieldValue(4));
			accountType.E(GetFieldValue(5));
			u("x_ach_account_type", accountType.N());
			SubmitRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessAchAccountTypeGateway()
		
		private int ProcessJcxAch()
		{
			int result = 0;
			if (TransactionType() == 1 && PaymentType() != 1 && PaymentType() != 3)
				throw new CodedException(593, "PaymentType must be set to 'CCD' or 'PPD' when performing a credit.");
			if (PaymentType() == 1 && bankAccount.GetClass() != 0)
				throw new CodedException(593, "Bank AccountClass must be set to 'Personal' when the 'PPD' PaymentType is specified.");
			if (PaymentType() == 3 && bankAccount.GetClass() != 1)
				throw new CodedException(593, "Bank AccountClass must be set to 'Business' when the 'CCD' PaymentType is specified.");
			
			TextBuffer request = new TextBuffer();
			ValueList dateParts = new ValueList();
			TextBuffer date = new TextBuffer();
			
			request.E("<soapenv:Envelope xmlns:soapenv=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:ach=\"http://ach.services.web.jcx.com\">\n");
			request.E(" <soapenv:Header/>\n");
			request.E(" <soapenv:Body>\n");
			request.E("   <ach:submitAchRequest>\n");
			request.E("     <auth>\n");
			Encoder.s(request,"authenticationType", "0");
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			Encoder.s(request,"storeId", HeartlandStoreId());
			request.E("     </auth>\n");
			request.E("     <achFullRequest>\n");
			Encoder.s(request, GetFieldName(3), GetFieldValue(3));
			Encoder.s(request, GetFieldName(2), GetFieldValue(2));
			Encoder.s(request, GetFieldName(5), GetFieldValue(5));
			Encoder.s(request, GetFieldName(4), GetFieldValue(4));
			Encoder.s(request, GetFieldName(31), GetFieldValue(31));
			Encoder.s(request, GetFieldName(7), GetFieldValue(7));
			Encoder.s(request, GetFieldName(12), GetFieldValue(12));
			Encoder.s(request, GetFieldName(16), GetFieldValue(16));
			Encoder.s(request, GetFieldName(17), GetFieldValue(17));
			Encoder.s(request, GetFieldName(18), GetFieldValue(18));
			Encoder.s(request, GetFieldName(22), GetFieldValue(22));
			Encoder.s(request, GetFieldName(23), GetFieldValue(23));
			Encoder.s(request, GetFieldName(19), GetFieldValue(19));
			Encoder.s(request, GetFieldName(20), GetFieldValue(20));
			Encoder.s(request, GetFieldName(25), GetFieldValue(25));
			Encoder.s(request, GetFieldName(26), GetFieldValue(26));
			Encoder.s(request, GetFieldName(29), GetFieldValue(29));
			WriteFixedFields(dateParts,true,true);
			date.w(dateParts.GetItemText(1));
			date.E("/");
			date.E(dateParts.GetItemText(2));
			date.E("/");
			date.E(dateParts.GetItemText(0));
			Encoder.s(request,"submit_date", date.N());
			Encoder.s(request,"authorization_date_on_file", date.N());
			int i = 0;
			while (i < GetResponseCount())
			{
				Encoder.V(request, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i), true);
				i++;
			}
			request.E("     </achFullRequest>\n");
			request.E("   </ach:submitAchRequest>\n");
			request.E(" </soapenv:Body>\n");
			request.E("</soapenv:Envelope>\n");
			xU(request.M());
			xA("text/xml;charset=UTF-8");
			TextBuffer headers = new TextBuffer();
			headers.w("SOAPAction: \"submitAchRequest\"");
			if (x(OtherHeaders()) > 0)
			{
				headers.E("\r\n");
				headers.E(OtherHeaders());
			}
			RI(headers.N());
			PostRequest();
			ParseXmlResponse(response.GetData());
			
			SetJcxResultText(((ChannelState)this).H(response.GetCardCode()));
			return result;
		} // L private int ProcessJcxAch()
		
		private int SetJcxResultText(int code)
		{
			int result = 0;
			switch (code)
			{
				case 0:
					response.SetRoutingNumber("ACH OK."); break;
				case 1:
					response.SetRoutingNumber("Validation error."); break;
				case 4:
					response.SetRoutingNumber("Data base error."); break;
				case 8:
					response.SetRoutingNumber("System error."); break;
				case 16:
					response.SetRoutingNumber("System error."); break;
				case 32:
					response.SetRoutingNumber("Authentication error: wrong login/password."); break;
				case 128:
					response.SetRoutingNumber("Authentication error: Unknown store."); break;
				case 256:
					response.SetRoutingNumber("Authentication error: wrong authentication type."); break;
				default:
					response.SetRoutingNumber("Unknown Reason Code."); break;
			}
			if (code != 0)
				response.SetPin(response.GetRoutingNumber());
			return result;
		} // L private int SetJcxResultText(int code)
		
		private int ProcessEcho()
		{
			int result = 0;
			TextBuffer text = new TextBuffer();
			ValueList dateParts = new ValueList();
			
			AddRequestFields(false);
			text.E(GetFieldValue(4));
			text.E(GetFieldValue(5));
			u("ec_account_type", text.N());
			text.s();
			WriteFixedFields(dateParts,true,true);
			text.E(dateParts.GetItemText(0));
			text.E(dateParts.GetItemText(1));
			text.E(dateParts.GetItemText(2));
			text.E(dateParts.GetItemText(3));
			text.E(dateParts.GetItemText(4));
			text.E(dateParts.GetItemText(5));
			u("ec_transaction_dt", text.N());
			SubmitRequest();
			TextBuffer data = new TextBuffer();
			data.w(response.GetData());
			int start = data.z("<ECHOTYPE1>");
			int end = data.z("</ECHOTYPE1>");
			if (start != -1 && end != -1)
			{
				data.a(start + 11, end);
				response.SetRoutingNumber(data.N());
			}
			data.w(response.GetData());
			start = data.z("<ECHOTYPE3>");
			if (start == -1)
				return result;
			end = data.z("</ECHOTYPE3>");
			if (end == -1)
				return result;
			data.a(start, end + 12);
			ParseXmlResponse(data.N());
			return result;
		} // L private int ProcessEcho()
		
		private int ProcessDefaultFormGateway()
		{
			int result = 0;
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			if (x(response.GetCardNumber()) == 0)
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
		
		private int ProcessJetPay()
		{
			int result = 0;
			TextBuffer request;
			int i, field;
			if (x(InvoiceNumber()) == 0)
				throw new CodedException(593, "The Invoice property is required for this gateway.");
			if (x(GetFieldValue(0)) == 0)
				throw new CodedException(593, "You must set the MerchantLogin property (JetPay 'TerminalId') for the JetPay gateway.");
			request = new TextBuffer();
			request.E("<JetPay>");
			i = 0;
			while (i < GetResponseCount())
			{
				Encoder.s(request, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
				i++;
			}
			field = 0;
			while (field < RequestFields.GetCount())
			{
				if (b(GetFieldName(field), "NULL") != 0 && b(GetFieldName(field), "FILLER") != 0)
				{
					if (!((field >= 2 && field <= 5) || field == 32))
					{
						Encoder.s(request, GetFieldName(field), GetFieldValue(field));
					}
				}
				field++;
			}
			request.E("<ACH Type=\"");
			if (bankAccount.GetClass() == 0)
			{
				if (bankAccount.GetType() == 1)
				{
					request.E("SAVINGS\" ");
				}
				else
				{
					request.E("CHECKING\" ");
				}
			}
			else
			if (bankAccount.GetType() == 0)
			{
				request.E("BUSINESSCK\" ");
			}
			else
			{
				throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
			}
			request.E("SEC=\"");
			request.E(GetFieldValue(31));
			request.E("\">");
			Encoder.s(request, GetFieldName(3), GetFieldValue(3));
			Encoder.s(request, GetFieldName(2), GetFieldValue(2));
			Encoder.s(request, GetFieldName(32), GetFieldValue(32));
			request.E("</ACH>");
			request.E("</JetPay>");
			xA("text/xml; charset=\"utf-8\"");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessJetPay()
		
		private int ProcessLitle()
		{
			int result = 0;
			if (x(MerchantCode()) == 0)
				throw new CodedException(593, "This gateway requires the MerchantCode config be set with the merchant id supplied to you by Litle.");
			if (x(TransactionDescription()) == 0)
				throw new CodedException(593, "This gateway requires the TransactionDesc property for all transactions.");
			
			ValueList dateParts = new ValueList();
			TextBuffer date = new TextBuffer();
			
			WriteFixedFields(dateParts,true,true);
			date.E(dateParts.GetItemText(0));
			date.E("-");
			date.E(dateParts.GetItemText(1));
			date.E("-");
			date.E(dateParts.GetItemText(2));
			
			
			TextBuffer request = new TextBuffer();
			
			request.E("<litleOnlineRequest version=\"8.13\" xmlns=\"http://www.litle.com/schema\" merchantId=\"");
			request.E(MerchantCode());
			request.E("\">\r\n");
			request.E("<authentication>\r\n");
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			request.E("\r\n</authentication>\r\n");
			request.E("<");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			if (x(GetFieldValue(27)) > 0)
			{
				request.E(" id=\"");
				request.E(GetFieldValue(27));
				request.E("\"");
			}
			if (x(GetFieldValue(28)) > 0)
			{
				request.E(" reportGroup=\"");
				request.E(GetFieldValue(28));
				request.E("\"");
			}
			if (x(GetFieldValue(13)) > 0)
			{
				request.E(" customerId=\"");
				request.E(GetFieldValue(13));
				request.E("\"");
			}
			request.E(">\r\n  ");
			switch (TransactionType())
			{
				case 0:
					if (x(GetFieldValue(29)) == 0)
						throw new CodedException(593, "Litle requires the InvoiceNumber property for this type of transaction.");
					Encoder.s(request, GetFieldName(29), GetFieldValue(29));
					Encoder.s(request, GetFieldName(26), GetFieldValue(26));
					Encoder.s(request,"orderSource", base.FindResponseValue("orderSource"));
					request.E("\r\n");
					request.E("<billToAddress>\r\n");
					Encoder.s(request, GetFieldName(7), GetFieldValue(7));
					Encoder.s(request, GetFieldName(14), GetFieldValue(14));
					Encoder.s(request, GetFieldName(15), GetFieldValue(15));
					Encoder.s(request, GetFieldName(16), GetFieldValue(16));
					Encoder.s(request, GetFieldName(17), GetFieldValue(17));
					Encoder.s(request, GetFieldName(18), GetFieldValue(18));
					Encoder.s(request, GetFieldName(19), GetFieldValue(19));
					Encoder.s(request, GetFieldName(20), GetFieldValue(20));
					Encoder.s(request, GetFieldName(21), GetFieldValue(21));
					Encoder.s(request, GetFieldName(22), GetFieldValue(22));
					Encoder.s(request, GetFieldName(23), GetFieldValue(23));
					request.E("\r\n</billToAddress>\r\n");
					request.E("<echeck>\r\n");
					if (bankAccount.GetClass() == 1)
					{
						Encoder.s(request,"accType", bankAccount.GetType() == 1 ? "Corp Savings" : "Corporate");
					}
					else
					{
						Encoder.s(request,"accType", bankAccount.GetType() == 1 ? "Savings" : "Checking");
					}
					Encoder.s(request, GetFieldName(5), GetFieldValue(5));
					Encoder.s(request, GetFieldName(3), GetFieldValue(3));
					Encoder.s(request, GetFieldName(2), GetFieldValue(2));
					Encoder.s(request, GetFieldName(32), GetFieldValue(32));
					request.E("\r\n</echeck>");
					break;
				case 1:
					Encoder.s(request, GetFieldName(30), GetFieldValue(30));
					Encoder.s(request, GetFieldName(26), GetFieldValue(26));
					break;
				case 2:
					Encoder.s(request, GetFieldName(30), GetFieldValue(30));
					break;
				default:
					throw new CodedException(511, "Invalid transaction type for this Gateway. Please see help file.");
			} // switch (TransactionType())
			request.E("\r\n</");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			request.E(">\r\n");
			request.E("</litleOnlineRequest>");
			xA("text/xml; charset=utf-8");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessLitle()
		
		private int ProcessNetbanx()
		{
			int result = 0;
			if (x(NetbanxAccountNumber()) == 0)
				throw new CodedException(511, "Netbanx requires the NetBanxAccountNumber configuration setting to be specified.");
			if (x(GetFieldValue(0)) == 0)
				throw new CodedException(511, "Netbanx requires the MerchantLogin property to be specified.");
			if (x(GetFieldValue(1)) == 0)
				throw new CodedException(511, "Netbanx requires the MerchantPassword property to be specified.");
			if (x(GetFieldValue(6)) == 0)
				throw new CodedException(511, "Netbanx requires the BankName property to be specified.");
			if (x(GetFieldValue(32)) == 0)
				throw new CodedException(511, "Netbanx requires the CheckNumber property to be specified.");
			if (TransactionType() == 1 && PaymentType() == 0)
				SetPaymentType(1);
			
			TextBuffer request = new TextBuffer();
			TextBuffer accountType = new TextBuffer();
			
			request.E("txnMode=");
			request.E(GetFieldValue(25));
			request.E("&txnRequest=");
			request.E("<ddCheckRequestV1 xmlns=\"http://www.optimalpayments.com/directdebit/xmlschema/v1\">");
			request.E("<merchantAccount>");
			Encoder.s(request,"accountNum", NetbanxAccountNumber());
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			request.E("</merchantAccount>");
			Encoder.s(request, GetFieldName(29), GetFieldValue(29));
			Encoder.s(request, GetFieldName(26), GetFieldValue(26));
			accountType.E(GetFieldValue(4));
			accountType.E(GetFieldValue(5));
			request.E("<check>");
			Encoder.s(request,"accountType", accountType.N());
			Encoder.s(request, GetFieldName(6), GetFieldValue(6));
			Encoder.s(request, GetFieldName(32), GetFieldValue(32));
			Encoder.s(request, GetFieldName(3), GetFieldValue(3));
			Encoder.s(request, GetFieldName(2), GetFieldValue(2));
			request.E("</check>");
			request.E("<billingDetails>");
			Encoder.s(request, GetFieldName(31), GetFieldValue(31));
			Encoder.s(request, GetFieldName(14), GetFieldValue(14));
			Encoder.s(request, GetFieldName(15), GetFieldValue(15));
			Encoder.s(request, GetFieldName(12), GetFieldValue(12));
			Encoder.s(request, GetFieldName(16), GetFieldValue(16));
			Encoder.s(request, GetFieldName(17), GetFieldValue(17));
			Encoder.s(request, GetFieldName(18), GetFieldValue(18));
			Encoder.s(request, GetFieldName(19), GetFieldValue(19));
			Encoder.s(request, GetFieldName(21), GetFieldValue(21));
			Encoder.s(request, GetFieldName(20), GetFieldValue(20));
			Encoder.s(request, GetFieldName(23), GetFieldValue(23));
			Encoder.s(request, GetFieldName(22), GetFieldValue(22));
			request.E("</billingDetails>");
			if (x(GetFieldValue(8)) > 0)
			{
				request.E("<personalID>");
				Encoder.s(request, GetFieldName(8), GetFieldValue(8));
				Encoder.s(request,"idType", "DL");
				Encoder.s(request, GetFieldName(9), GetFieldValue(9));
				request.E("</personalID>");
			}
			request.E("</ddCheckRequestV1>");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessNetbanx()
		
		private int ProcessNetBilling()
		{
			int result = 0;
			TextBuffer agent = new TextBuffer();
			
			agent.w(GetMerchantId());
			agent.Q();
			if (agent.z("version:") < 0)
			{
				agent.w(GetMerchantId());
				agent.E("/Version:");
				agent.E(NetBillingVersion());
				((PaymentMessage)this).SetMerchantId(agent.N());
			}
			TextBuffer account = new TextBuffer();
			
			u("pay_type", "K");
			account.w(GetFieldValue(2));
			account.E(":");
			account.E(GetFieldValue(3));
			u("account_number", account.N());
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessNetBilling()
		
		private int ProcessPaymentCheck()
		{
			int result = 0;
			u("payment","check");
			AddRequestFields(false);
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessPaymentCheck()
		
		private int ProcessInterfaceDriver()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.E("<?xml version=\"1.0\"?>"); 
			request.E("<interface_driver>");
			request.E("<trans_catalog>");
			request.E("<transaction name=\"ach\">");
			request.E("<inputs>");
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				Encoder.s(request, GetFieldName(25), GetFieldValue(25));
				Encoder.s(request, GetFieldName(0), GetFieldValue(0));
				Encoder.s(request, GetFieldName(1), GetFieldValue(1));
				Encoder.s(request, GetFieldName(30), GetFieldValue(30));
				if (TransactionType() == 1)
					Encoder.s(request, GetFieldName(26), GetFieldValue(26));
			}
			else
			{
				int field = 0;
				while (field < RequestFields.GetCount())
				{
					if (field == 25 && x(MerchantPartnersProfileId()) > 0 && (TransactionType() == 0 || TransactionType() == 1))
					{
						Encoder.V(request, GetFieldName(field), (TransactionType() == 1 ? "13" : "8"), false);
						Encoder.V(request, "userprofileid", MerchantPartnersProfileId(), false);
						Encoder.V(request, "last4digits", MerchantPartnersLast4Digits(), false);
					}
					else
					{
						Encoder.V(request, GetFieldName(field), GetFieldValue(field), false);
					}
					field++;
				}
			}
			int i = 0;
			while (i < GetResponseCount())
			{
				Encoder.s(request, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
				i++;
			}
			request.E("</inputs>");
			request.E("</transaction>");
			request.E("</trans_catalog>");
			request.E("</interface_driver>");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessInterfaceDriver()
		
		private int ProcessOrbital()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			if (x(GetTerminalId()) == 0)
				SetTerminalId("001");
			request.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			request.E("<Request>");
			if (TransactionType() == 1)
			{
				request.E("<NewOrder>");
				Encoder.V(request,"OrbitalConnectionUsername", orbitalConnectionUsername.N(), false);
				Encoder.V(request,"OrbitalConnectionPassword", orbitalConnectionPassword.N(), false);
				Encoder.s(request,"IndustryType", base.FindResponseValue("IndustryType"));
				Encoder.s(request, GetFieldName(25), GetFieldValue(25));
				Encoder.V(request, GetFieldName(1), GetFieldValue(1), true);
				Encoder.V(request, GetFieldName(0), GetFieldValue(0), true);
				Encoder.V(request,"TerminalID", GetTerminalId(), true);
				Encoder.V(request,"CardBrand", "EC", true);
				Encoder.s(request,"CurrencyCode", x(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
				Encoder.V(request,"CurrencyExponent", GetCurrencyExponent(), true);
				Encoder.V(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.V(request, GetFieldName(3), GetFieldValue(3), true);
				
				if (bankAccount.GetClass() == 0)
				{
					if (bankAccount.GetType() == 1)
					{
						Encoder.s(request,"BankAccountType", "S");
					}
					else
					{
						Encoder.s(request,"BankAccountType", "C");
					}
				}
				else
				if (bankAccount.GetType() == 0)
				{
					Encoder.s(request,"BankAccountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				Encoder.V(request,"BankPmtDelv", base.FindResponseValue("BankPmtDelv"), true);
				Encoder.s(request,"CustomerProfileFromOrderInd", OrbitalCustomerProfileFromOrderInd());
				Encoder.s(request, GetFieldName(13), GetFieldValue(13));
				Encoder.s(request,"CustomerProfileOrderOverrideInd", OrbitalCustomerProfileOrderOverrideInd());
				Encoder.V(request, GetFieldName(29), GetFieldValue(29), true);
				Encoder.V(request, GetFieldName(26), GetFieldValue(26), true);
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
				Encoder.V(request, GetFieldName(30), GetFieldValue(30), true);
				request.E("</NewOrder>");
			}
			else
			{
				request.E("<NewOrder>");
				Encoder.V(request,"OrbitalConnectionUsername", orbitalConnectionUsername.N(), false);
				Encoder.V(request,"OrbitalConnectionPassword", orbitalConnectionPassword.N(), false);
				Encoder.s(request,"IndustryType", base.FindResponseValue("IndustryType"));
				Encoder.s(request, GetFieldName(25), GetFieldValue(25));
				Encoder.V(request, GetFieldName(1), GetFieldValue(1), true);
				Encoder.V(request, GetFieldName(0), GetFieldValue(0), true);
				Encoder.V(request,"TerminalID", GetTerminalId(), true);
				Encoder.V(request,"CardBrand", "EC", true);
				Encoder.s(request,"CurrencyCode", x(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
				Encoder.s(request,"CurrencyExponent", GetCurrencyExponent());
				Encoder.V(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.V(request, GetFieldName(3), GetFieldValue(3), true);
				if (bankAccount.GetClass() == 0)
				{
					if (bankAccount.GetType() == 1)
					{
						Encoder.s(request,"BankAccountType", "S");
					}
					else
					{
						Encoder.s(request,"BankAccountType", "C");
					}
				}
				else
				if (bankAccount.GetType() == 0)
				{
					Encoder.s(request,"BankAccountType", "X");
				}
				else
					throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
				Encoder.V(request,"BankPmtDelv", base.FindResponseValue("BankPmtDelv"), true);
				Encoder.s(request, GetFieldName(20), GetFieldValue(20));
				Encoder.s(request, GetFieldName(16), GetFieldValue(16));
				Encoder.s(request, GetFieldName(17), GetFieldValue(17));
				Encoder.s(request, GetFieldName(18), GetFieldValue(18));
				Encoder.s(request, GetFieldName(19), GetFieldValue(19));
				Encoder.s(request, GetFieldName(23), GetFieldValue(23));
				Encoder.s(request, GetFieldName(7), GetFieldValue(7));
				Encoder.s(request, GetFieldName(21), GetFieldValue(21));
				Encoder.s(request,"CustomerProfileFromOrderInd", OrbitalCustomerProfileFromOrderInd());
				Encoder.s(request, GetFieldName(13), GetFieldValue(13));
				Encoder.s(request,"CustomerProfileOrderOverrideInd", OrbitalCustomerProfileOrderOverrideInd());
				Encoder.V(request, GetFieldName(29), GetFieldValue(29), true);
				Encoder.s(request, GetFieldName(26), GetFieldValue(26));
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
				request.E("</NewOrder>");
			}
			request.E("</Request>");
			TextBuffer headers = new TextBuffer();
			headers.E("Content-Transfer-Encoding: text\r\n");
			headers.E("MIME-Version: 1.0\r\n");
			headers.E("Request-Number: 1\r\n");
			headers.E("Document-Type: Request\r\n");
			headers.E("Interface-Version: IBiz E-Payment Integrator V6");
			if (x(OtherHeaders()) > 0)
			{
				headers.E("\r\n");
				headers.E(OtherHeaders());
			}
			RI(headers.N());
			xA("application/PTI60");
			xU(request.M());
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
		
		private int ProcessPayDirect()
		{
			int result = 0;
			if (payDirectConvenienceFee.F() == 0 && payDirectMerchantAmount.F() == 0)
			{
				SetPayDirectMerchantAmount(TransactionAmount());
				SetPayDirectConvenienceFee("0.00");
			}
			AddRequestFields(false);
			u("SettleMerchantCode", PayDirectSettleMerchantCode());
			u("ConvenienceFee", PayDirectConvenienceFee());
			u("MerchantAmount", PayDirectMerchantAmount());
			
			TextBuffer url = new TextBuffer();
			
			url.w(GetMerchantId());
			if (url.N(".com"))
				url.E("/");
			if (url.N("/"))
			{
				switch (TransactionType())
				{
					case 0:
						url.E("ProcessTransactionEcheck"); break;
				} // switch (TransactionType())
			}
			TextBuffer data = new TextBuffer();
			
			base.SetMerchantId(url.N());
			SubmitRequest();
			data.w(response.GetData());
			Encoder.af(data);
			ParseResponse(data.N());
			UpdateApproval();
			return result;
		} // L private int ProcessPayDirect()
		
		private int ProcessMicrHtmlGateway()
		{
			int result = 0;
			RO(1);
			AddRequestFields(false);
			TextBuffer micr = new TextBuffer();
			micr.E(GetFieldValue(2));
			micr.E(GetFieldValue(3));
			micr.E(GetFieldValue(32));
			u("MICR", micr.N());
			SubmitRequest();
			HtmlFormScanner scanner = new HtmlFormScanner(((ChannelState)this).v);
			scanner.SetCheckBalance(false);
			TextBuffer page = new TextBuffer();
			page.w(response.GetData());
			int start = page.z("<!-- Fields from the user request -->");
			if (start == -1)
			{
				TextBuffer text = new TextBuffer();
				int errorPos = page.z("Error:");
				if (errorPos >= 0)
				{
					int errorEnd = page.E("<br>",errorPos);
					if (errorEnd == -1)
					{
						errorEnd = page.E("</li>",errorPos);
					}
					if (errorEnd > 0)
					{
						text.w(page.tX(errorPos));
						text.tu(errorEnd - errorPos);
						text.J();
						OnFieldParsed(1, text.N());
						OnFieldParsed(10, text.N());
						return 0;
					}
				}
				
				int pos = page.z("<table id=\"order-information\"");
				if (pos >= 0)
				{
					pos = page.E("<tr>",pos);
				}
				if (pos >= 0)
				{
					pos = page.E("<th",pos);
				}
				if (pos >= 0)
				{
					pos = page.E(">",pos);
				}
				if (pos >= 0)
				{
					pos++;
				}
				if (pos >= 0)
				{
					int headerEnd = page.E("</th>",pos);
					if (headerEnd > 0)
					{
						text.w(page.tX(pos));
						text.tu(headerEnd - pos);
						text.J();
						OnFieldParsed(10, text.N());
					}
				}
				if (pos >= 0)
				{
					int next = page.E("<tbody>",pos);
					if (next < 0)
						next = page.E("<tr",pos);
					pos = next;
				}
				if (pos >= 0)
				{
					pos = page.E("<td",pos);
				}
				if (pos >= 0)
				{
					pos = page.E(">",pos);
				}
				if (pos >= 0)
				{
					pos++;
				}
				if (pos >= 0)
				{
					int cellEnd = page.E("<br",pos);
					if (cellEnd > 0)
					{
						text.w(page.tX(pos));
						text.tu(cellEnd - pos);
						text.J();
						OnFieldParsed(1, text.N());
					}
				}
				return 0;
			}
			start += 37;
			page.tY(start);
			int commentPos = page.z("<!--");
			if (commentPos != -1)
				page.tu(commentPos);
			scanner.WriteString(page.N());
			
			for (int i = 0; i < scanner.IgnoresBadAttributePrefixes(); i++)
			{
				for (int j = 0; j < ResponseFields.GetCount(); j++)
				{
					if (b(scanner.GetName(i),ResponseFields.GetItemText(j)) == 0)
					{
						OnFieldParsed(j, scanner.GetValue(i));
					}
				}
			}
			if (x(response.GetRoutingNumber()) == 0 && x(scanner.GetOutput()) > 0)
			{
				OnFieldParsed(1, scanner.GetOutput());
			}
			UpdateApproval();
			return result;
		} // L private int ProcessMicrHtmlGateway()
		
		private int ProcessPayFlowPro()
		{
			int result = 0;
			TextBuffer headers = new TextBuffer();
			xA("text/namevalue");
			headers.w("X-VPS-VIT-CLIENT-CERTIFICATION-ID: CLIENT_CERTIFICATION_ID\n");
			headers.E("X-VPS-CLIENT-TIMEOUT: ");
			headers.p(((ITimeoutProvider)this).W());
			headers.E("\n");
			headers.E("X-VPS-VIT-Integration-Product: InPay\n");
			headers.E("X-VPS-VIT-Integration-Version: 6.0");
			if (x(TransactionId()) > 0)
			{
				headers.E("\nX-VPS-REQUEST-ID: ");
				headers.E(TransactionId());
			}
			if (x(OtherHeaders()) > 0)
			{
				headers.E("\r\n");
				headers.E(OtherHeaders());
			}
			RI(headers.N());
			if (payFlowProInquiry)
			{
				u("TRXTYPE", "I");
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				if (x(GetFieldValue(25)) > 0)
				{
					u(GetFieldName(25), GetFieldValue(25));
				}
				int i = 0;
				while (i < ResponseKeys.GetCount())
				{
					u(ResponseKeys.GetItemText(i), ExtraFieldValues.GetItemText(i));
					i++;
				}
			}
			else
			{
				u("TENDER", "K");
				TextBuffer micr = new TextBuffer();
				micr.E(GetFieldValue(2));
				micr.E(GetFieldValue(3));
				micr.E(GetFieldValue(32));
				u("MICR", micr.N());
				AddRequestFields(false);
			}
			if (ResponseKeys.IndexOfItem("USER") < 0)
			{
				u("USER", GetSecretKey());
			}
			FieldBag body = new FieldBag();
			int index = 0;
			while (index < M())
			{
				FormDataPart part = b(index);
				body.N(part.GetDispositionName());
				body.N("=");
				body.N(part.GetContentId());
				if (index < M() - 1)
				{
					body.N("&");
				}
				index++;
			}
			s(0);
			xU(body.p());
			PostRequest();
			ParseResponse(response.GetData());
			TextBuffer avs = new TextBuffer();
			avs.w(response.GetCardholderName());
			avs.E(GetProperty("AVSZIP"));
			response.SetCardholderName(avs.N());
			return result;
		} // L private int ProcessPayFlowPro()
		
		private int ProcessAchDirect()
		{
			int result = 0;
			if (TransactionType() == 2)
			{
				if (x(AuthCode()) == 0)
					throw new CodedException(593, "You must set AuthCode when performing a VoidTransaction.");
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(25), GetFieldValue(25));
				u("pg_original_authorization_code", AuthCode());
				u(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(false);
			}
			TextBuffer body = new TextBuffer();
			int i = 0;
			while (i < M())
			{
				FormDataPart part = b(i);
				body.tH(part.GetDispositionName());
				body.r('=');
				body.tH(part.GetContentId());
				body.r('&');
				i++;
			}
			body.E("endofdata&");
			xU(body.M());
			PostRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessAchDirect()
		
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
				while (i < GetResponseCount())
				{
					AppendPayTraceField(parameters, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
					i++;
				}
			}
			u("PARMLIST", parameters.N());
			SubmitRequest();
			ParsePayTraceResponse(response.GetData());
			UpdateApproval();
			return result;
		} // L private int ProcessPayTrace()
		
		private int AppendPayTraceField(TextBuffer target, string name, string value)
		{
			int result = 0;
			if (x(value) == 0)
				return 0;
			target.E(name);
			target.E("~");
			target.E(value);
			target.E("|");
			return result;
		} // L private int AppendPayTraceField(TextBuffer target, string name, string value)
		
		private int ParsePayTraceResponse(string data)
		{
			int result = 0;
			
			TextBuffer text = new TextBuffer();
			
			text.w(data);
			if (text.F() <= 0 || text.tE('|') < 0 || text.tE('~') < 0)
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
			
			while (end < text.F())
			{
				start = end + 1;
				if (start == -1)
					break;
				end = text.R('|', start);
				if (end == -1)
					break;
				separator = text.R('~', start);
				item.w(text.N());
				item.a(start, separator);
				names.AddString(item.N());
				item.w(text.N());
				item.a(separator + 1, end);
				values.AddString(item.N());
			}
			int dot = -1;
			int i = 0;
			while (i < names.GetCount())
			{
				if (b("ERROR", names.GetItemText(i)) == 0)
				{
					item.w(values.GetItemText(i));
					dot = item.tE('.');
					if (dot > 0)
					{
						item.w(values.GetItemText(i));
						item.a(0, dot);
						OnFieldParsed(9, item.N());
						item.w(values.GetItemText(i));
						item.a(0, dot);
						OnFieldParsed(0, item.N());
						item.w(values.GetItemText(i));
						item.s(dot + 1);
						item.J();
						OnFieldParsed(10, item.N());
					}
					else
					{
						OnFieldParsed(9, values.GetItemText(i));
						OnFieldParsed(0, values.GetItemText(i));
					}
				}
				else
				if (b("RESPONSE", names.GetItemText(i)) == 0)
				{
					item.w(values.GetItemText(i));
					dot = item.tE('.');
					OnFieldParsed(0, "0");
					if (dot > 0)
					{
						item.w(values.GetItemText(i));
						item.a(0, dot);
						OnFieldParsed(8, item.N());
						item.w(values.GetItemText(i));
						item.s(dot + 1);
						item.J();
						OnFieldParsed(1, item.N());
					}
					else
					{
						OnFieldParsed(8, values.GetItemText(i));
					}
				}
				else
				if (b(ResponseFields.GetItemText(2), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(2, values.GetItemText(i));
				}
				else
				if (b(ResponseFields.GetItemText(5), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(5, values.GetItemText(i));
				}
				else
				if (b(ResponseFields.GetItemText(3), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(3, values.GetItemText(i));
				}
				else
				if (b(ResponseFields.GetItemText(4), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(4, values.GetItemText(i));
				}
				else
				if (b(ResponseFields.GetItemText(7), names.GetItemText(i)) == 0)
				{
					OnFieldParsed(7, values.GetItemText(i));
				}
				i++;
			}
			return result;
		} // L private int ParsePayTraceResponse(string data)
		
		private int ProcessPhoeniXGate()
		{
			int result = 0;
			TextBuffer extData = new TextBuffer();
			TextBuffer url = new TextBuffer();
			TextBuffer data = new TextBuffer();
			
			url.w(GetMerchantId());
			if (!url.N("/"))
				url.E("/");
			if (x(GetFieldValue(0)) == 0)
				throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
			if (x(GetFieldValue(1)) == 0)
				throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
			u(GetFieldName(0), GetFieldValue(0));
			u(GetFieldName(1), GetFieldValue(1));
			u(GetFieldName(26), GetFieldValue(26));
			if (!PhoeniXGateProcessRecurringCheck())
			{
				url.E("ws/transact.asmx/ProcessCheck?");
				u(GetFieldName(25), GetFieldValue(25));
				u(GetFieldName(32), GetFieldValue(32));
				u(GetFieldName(2), GetFieldValue(2));
				u(GetFieldName(3), GetFieldValue(3));
				u("MICR", base.FindResponseValue("MICR"));
				u(GetFieldName(7), GetFieldValue(7));
				u(GetFieldName(8), GetFieldValue(8));
				u(GetFieldName(11), GetFieldValue(11));
				u(GetFieldName(10), GetFieldValue(10));
				u(GetFieldName(9), GetFieldValue(9));
				if (PhoeniXGateGovernmentCheck())
					u(GetFieldName(4), "Government");
				else
					u(GetFieldName(4), GetFieldValue(4));
				Encoder.V(extData,"Timeout", ((ITimeoutProvider)this).W());
				Encoder.s(extData, GetFieldName(30), GetFieldValue(30));
				Encoder.s(extData, GetFieldName(33), GetFieldValue(33));
				Encoder.s(extData, GetFieldName(23), GetFieldValue(23));
				Encoder.s(extData, GetFieldName(22), GetFieldValue(22));
				Encoder.s(extData,"RawMICR", base.FindResponseValue("RawMICR"));
				Encoder.s(extData, GetFieldName(29), GetFieldValue(29));
				Encoder.s(extData,"AllianceNum", base.FindResponseValue("AllianceNum"));
				Encoder.s(extData, GetFieldName(5), GetFieldValue(5));
				Encoder.s(extData,"CityOfAccount", base.FindResponseValue("CityOfAccount"));
				Encoder.s(extData, GetFieldName(16), GetFieldValue(16));
				Encoder.s(extData, GetFieldName(18), GetFieldValue(18));
				Encoder.s(extData, GetFieldName(19), GetFieldValue(19));
				Encoder.s(extData, GetFieldName(20), GetFieldValue(20));
				Encoder.s(extData, GetFieldName(21), GetFieldValue(21));
				Encoder.s(extData, GetFieldName(13), GetFieldValue(13));
				Encoder.s(extData,"CardType", base.FindResponseValue("CardType"));
				Encoder.s(extData,"ExternalIP", base.FindResponseValue("ExternalIP"));
			}
			else
			{
				if (merchantCode.F() == 0)
					throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
				if (GatewayType() == 98)
				{
					url.s();
					url.w("https://admin.repayonline.com/ws/recurring.asmx/ProcessCheck?");
				}
				else
					url.E("vt/ws/recurring.asmx/ProcessCheck?");
				u("Vendor", MerchantCode());
				u("CheckInfoKey", PhoeniXGateCheckInfoKey());
				u(GetFieldName(29), GetFieldValue(29));
			}
			
			u("ExtData", extData.N());
			base.SetMerchantId(url.N());
			SubmitRequest();
			data.w(response.GetData());
			data.w(BufferUtil.U(9, data.N()));
			ParseXmlResponse(data.N());
			MarkupParser parser = new MarkupParser(null, new object());
			parser.SetBuildTree(true);
			parser.WriteString(data.N());
			try
			{
				if (PhoeniXGateProcessRecurringCheck())
				{
					if (parser.HasNode("/RecurringResult/error"))
						response.SetPin(GetProperty("/RecurringResult/error"));
					if (parser.HasNode("/RecurringResult/code"))
						response.SetTrack2(GetProperty("/RecurringResult/code"));
					if (parser.HasNode("/RecurringResult/code"))
						response.SetCardCode(GetProperty("/RecurringResult/code"));
					if (parser.HasNode("/RecurringResult/Result"))
						response.SetRoutingNumber(GetProperty("/RecurringResult/Result"));
					if (parser.HasNode("/RecurringResult/AuthCode"))
						response.SetCardNumber(GetProperty("/RecurringResult/AuthCode"));
					if (parser.HasNode("/RecurringResult/PNRef"))
						response.SetAccountNumber(GetProperty("/RecurringResult/PNRef"));
					if (E(response.GetCardCode(), "OK") == 0 && E(response.GetPin(), "DECLINED") != 0)
						response.SetSwiped(true);
				}
			}
			catch (Exception )
			{
			}
			return result;
		} // L private int ProcessPhoeniXGate()
		
		private int ProcessRequestKeyGateway()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			
			request.E("<REQUEST KEY=\"");
			request.E(GetSecretKey());
			request.E("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\r\n");
			request.E("<TRANSACTION>\r\n");
			request.E("<FIELDS>\r\n");
			Encoder.s(request,"TERMINAL_ID", GetTerminalId());
			Encoder.s(request,"VERBOSE_RESPONSE", "1");
			Encoder.s(request,"SERVICE_TYPE", TransactionType() == 1 ? "CREDIT" : "DEBIT");
			Encoder.s(request,"SERVICE_FORMAT", "1010");
			Encoder.s(request,"SERVICE", "ACH");
			Encoder.s(request,"ENTRY_MODE", "3");
			int i = 0;
			while (i < RequestFields.GetCount())
			{
				if (x(GetFieldValue(i)) == 0 || i == 0)
				{
					//do nothing
				}
				else
				{
					if (b(GetFieldName(i), "NULL") != 0)
						Encoder.s(request, GetFieldName(i), GetFieldValue(i));
				}
				i++;
			}
			Encoder.s(request,"CURRENCY_CODE", x(GetCurrencyCode()) > 0 ? GetCurrencyCode() : "840");
			i = 0;
			while (i < ResponseKeys.GetCount())
			{
				Encoder.s(request, ResponseKeys.GetItemText(i), ExtraFieldValues.GetItemText(i));
				i++;
			}
			request.E("</FIELDS>\r\n");
			request.E("</TRANSACTION>\r\n");
			request.E("</REQUEST>");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessRequestKeyGateway()
		
		private int ProcessOnlineCheck()
		{
			int result = 0;
			u("paymethod", "onlinecheck");
			AddRequestFields(false);
			if (TransactionType() == 0)
				u("authtype","authpostauth");
			SubmitRequest();
			TextBuffer data = new TextBuffer();
			data.w(response.GetData());
			Encoder.af(data);
			ParseResponse(data.N());
			return result;
		} // L private int ProcessOnlineCheck()
		
		private int ProcessQbms()
		{
			int result = 0;
			if (x(TransactionId()) == 0)
				throw new CodedException(593, "The TransactionId property is required for this gateway.");
			
			ValueList dateParts = new ValueList();
			TextBuffer dateTime = new TextBuffer();
			
			WriteFixedFields(dateParts,true,true);
			dateTime.E(dateParts.GetItemText(0));
			dateTime.E("-");
			dateTime.E(dateParts.GetItemText(1));
			dateTime.E("-");
			dateTime.E(dateParts.GetItemText(2));
			dateTime.E("'T'");
			dateTime.E(dateParts.GetItemText(3));
			dateTime.E(":");
			dateTime.E(dateParts.GetItemText(4));
			dateTime.E(":");
			dateTime.E(dateParts.GetItemText(5));
			
			
			TextBuffer request = new TextBuffer();
			
			request.E("<?xml version=\"1.0\"?>\r\n");
			request.E("<?qbmsxml version=\"4.5\"?>\r\n");
			request.E("");
			request.E("<SignonMsgsRq>\r\n<SignonDesktopRq>\r\n");
			Encoder.s(request,"ClientDateTime" , dateTime.N());
			Encoder.s(request,"ApplicationLogin", GetSecretKey());
			Encoder.s(request,"ConnectionTicket", GetTerminalCode());
			request.E("");
			request.E("<");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			request.E(">");
			Encoder.s(request, GetFieldName(27), GetFieldValue(27));
			if (TransactionType() == 2)
			{
				Encoder.s(request, GetFieldName(30), GetFieldValue(30));
				Encoder.s(request, GetFieldName(8), GetFieldValue(8));
				Encoder.s(request, GetFieldName(9), GetFieldValue(9));
				Encoder.s(request, GetFieldName(29), GetFieldValue(29));
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
			}
			else
			{
				
				request.E("<KeyEnteredCheckInfo>");
				Encoder.s(request, GetFieldName(2), GetFieldValue(2));
				Encoder.s(request, GetFieldName(3), GetFieldValue(3));
				Encoder.s(request, GetFieldName(32), GetFieldValue(32));
				if (bankAccount.GetClass() == 1)
				{
					request.E("<BusinessPaymentInfo>");
					Encoder.s(request,"BusinessDebitAccountType", GetFieldValue(5));
					Encoder.s(request, GetFieldName(14), GetFieldValue(14));
					Encoder.s(request, GetFieldName(15), GetFieldValue(15));
					request.E("</BusinessPaymentInfo>");
				}
				else
				{
					request.E("<PersonalPaymentInfo>");
					Encoder.s(request,"PersonalDebitAccountType", GetFieldValue(5));
					Encoder.s(request, GetFieldName(14), GetFieldValue(14));
					Encoder.s(request, GetFieldName(15), GetFieldValue(15));
					request.E("</PersonalPaymentInfo>");
				}
				request.E("</KeyEnteredCheckInfo>");
				Encoder.s(request, GetFieldName(23), GetFieldValue(23));
				Encoder.s(request, GetFieldName(8), GetFieldValue(8));
				Encoder.s(request, GetFieldName(9), GetFieldValue(9));
				Encoder.s(request, GetFieldName(26), GetFieldValue(26));
				Encoder.s(request,"PaymentMode", base.FindResponseValue("PaymentMode"));
				Encoder.s(request, GetFieldName(29), GetFieldValue(29));
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
			}
			
			request.E("</");
			request.E(TransactionTypes.GetItemText(TransactionType()));
			request.E(">");
			request.E("");
			xA("application/x-qbmsxml");
			xU(request.M());
			PostRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessQbms()
		
		private int ProcessFixedPositionGateway()
		{
			int result = 0;
			AddRequestFields(false);
			u(PaymentType() == 3 ? "C_ein" : "C_ssn", GetFieldValue(11));
			SubmitRequest();
			
			if (x(response.GetData()) == 0)
				throw new CodedException(513, "No response received from server.");
			if (x(response.GetData()) < 57)
				throw new CodedException(512, "Server response truncated.");
			
			int field = 0;
			while (field < ResponseFields.GetCount())
			{
				if (b(ResponseFields.GetItemText(field),"NULL") != 0)
				{
					TextBuffer data = new TextBuffer();
					data.w(response.GetData());
					StringTokenizer tokenizer = new StringTokenizer();
					tokenizer.SetSource(ResponseFields.GetItemText(field),",");
					TextBuffer token = new TextBuffer();
					int start = 0;
					int end = 0;
					
					token.w(tokenizer.NextToken());
					start = token.W();
					token.w(tokenizer.NextToken());
					if (token.K("FS"))
					{
						end = data.R('\u001C', start);
						if (end == -1)
							end = data.F();
					}
					else
						end = start + token.W();
					
					if (start < data.F())
					{
						data.a(start, end);
						OnFieldParsed(field, data.N());
					}
				}
				field++;
			}
			UpdateApproval();
			return result;
		} // L private int ProcessFixedPositionGateway()
		
		private int ProcessSterling()
		{
			int result = 0;
			if (x(GetFieldValue(0)) == 0)
				throw new CodedException(593, "You must set the MerchantLogin property (Sterling XML 'SECURENETID') for the Sterling gateway.");
			if (x(TransactionId()) == 0)
				throw new CodedException(593, "You must set the TransactionId property (Sterling XML 'OrderId') for the Sterling gateway.");
			TextBuffer request = new TextBuffer();
			
			request.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			request.E("<TRANSACTION xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns=\"http://gateway.securenet.com/API/Contracts\">\n");
			Encoder.V(request, GetFieldName(26), GetFieldValue(26), true);
			request.E("<CHECK>\n");
			Encoder.s(request, GetFieldName(2), GetFieldValue(2));
			Encoder.s(request, GetFieldName(7), GetFieldValue(7));
			Encoder.s(request, GetFieldName(3), GetFieldValue(3));
			Encoder.s(request, GetFieldName(5), GetFieldValue(5));
			Encoder.s(request, GetFieldName(6), GetFieldValue(6));
			Encoder.s(request, GetFieldName(32), GetFieldValue(32));
			Encoder.s(request, GetFieldName(31), GetFieldValue(31));
			request.E("</CHECK>\n");
			switch (TransactionType())
			{
				case 0:
					Encoder.s(request,"CODE", "0100");
					break;
				case 1:
					Encoder.s(request,"CODE", "0500");
					break;
				case 2:
					Encoder.s(request,"CODE", "0400");
					break;
				default:
					throw new CodedException(593, "Invalid transaction type for this gateway.");
			} // switch (TransactionType())
			Encoder.s(request, GetFieldName(13), GetFieldValue(13));
			TextBuffer bill = new TextBuffer();
			Encoder.s(bill, GetFieldName(16), GetFieldValue(16));
			Encoder.s(bill, GetFieldName(18), GetFieldValue(18));
			Encoder.s(bill, GetFieldName(21), GetFieldValue(21));
			Encoder.s(bill, GetFieldName(22), GetFieldValue(22));
			Encoder.s(bill, GetFieldName(12), GetFieldValue(12));
			Encoder.s(bill, GetFieldName(14), GetFieldValue(14));
			Encoder.s(bill, GetFieldName(15), GetFieldValue(15));
			Encoder.s(bill, GetFieldName(23), GetFieldValue(23));
			Encoder.s(bill, GetFieldName(19), GetFieldValue(19));
			Encoder.s(bill, GetFieldName(20), GetFieldValue(20));
			Encoder.s(request,"CUSTOMER_BILL", bill.N());
			Encoder.s(request,"DCI", "0");
			Encoder.s(request,"INSTALLMENT_SEQUENCENUM", "0");
			Encoder.s(request, GetFieldName(28), GetFieldValue(28));
			Encoder.s(request, GetFieldName(29), GetFieldValue(29));
			request.E("<MERCHANT_KEY>\n");
			Encoder.s(request,"GROUPID", "0");
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			request.E("</MERCHANT_KEY>\n");
			Encoder.s(request,"METHOD", "ECHECK");
			Encoder.V(request, GetFieldName(27), GetFieldValue(27), true);
			Encoder.s(request,"OVERRIDE_FROM", "0");
			Encoder.s(request, GetFieldName(30), GetFieldValue(30));
			Encoder.s(request,"RETAIL_LANENUM", "0");
			Encoder.s(request, GetFieldName(33), GetFieldValue(33));
			Encoder.s(request,"TOTAL_INSTALLMENTCOUNT", "0");
			Encoder.s(request,"TRANSACTION_SERVICE", "0");
			request.E("</TRANSACTION>");
			xA("text/xml");
			xU(request.M());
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
					response.SetPin(parser.GetCurrentValue());
					response.SetCardCode("3");
				}
			}
			if (response.CardCode.K("1"))
			{
				response.SetRoutingNumber("Approved");
				response.SetPin("");
			}
			else
			if (response.CardCode.K("2"))
			{
				response.SetRoutingNumber("Declined");
			}
			else
			if (response.CardCode.K("3"))
			{
				response.SetRoutingNumber("Error / Invalid Data");
			}
			return result;
		} // L private int ProcessSterling()
		
		private int ProcessCheckVerify()
		{
			int result = 0;
			TextBuffer processDate = new TextBuffer();
			ValueList dateParts = new ValueList();
			TextBuffer year = new TextBuffer();
			if (TransactionType() == 2)
			{
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(30), GetFieldValue(30));
			}
			else
			{
				AddRequestFields(true);
				WriteFixedFields(dateParts,true,true);
				year.w(dateParts.GetItemText(0));
				year.s(2);
				processDate.E(dateParts.GetItemText(1));
				processDate.E(dateParts.GetItemText(2));
				processDate.E(year.N());
				u("ProcessDate", processDate.N());
			}
			TextBuffer url = new TextBuffer();
			url.w(GetMerchantId());
			url.J();
			int hostStart = url.z("://");
			if (hostStart == -1)
				hostStart = 0;
			else
				hostStart += 3;
			int pathStart = url.R('/', hostStart);
			if (pathStart != -1)
				url.a(0, pathStart);
			url.E("/CheckVerifyWS/CheckVerifyWS.asmx/");
			if (x(base.FindResponseValue("NctID")) == 0)
			{
				if (TransactionType() == 0)
					url.E("ACHDebit?");
				else
				if (TransactionType() == 1)
					url.E("ACHCredit?");
				else
					url.E("ACHVoidTransaction?");
			}
			else
			{
				if (TransactionType() == 0)
					url.E("ACHVerifyDebit?");
				else
				if (TransactionType() == 1)
					url.E("ACHVerifyCredit?");
				else
					url.E("ACHVoidTransaction?");
			}
			base.SetMerchantId(url.N());
			SubmitRequest();
			ParseXmlResponse(response.GetData());
			return result;
		} // L private int ProcessCheckVerify()
		
		private int ProcessTransFirst()
		{
			int result = 0;
			
			AddRequestFields(false);
			if (b("https://epaysecure.transfirst.com/eLink/checkPD.asp", GetMerchantId()) == 0)
			{
				switch (TransactionType())
				{
					case 0:
						base.SetMerchantId("https://epaysecure.transfirst.com/eLink/checkPD.asp"); break;
					case 1:
						base.SetMerchantId("https://epaysecure.transfirst.com/eLink/checkcreditpd.asp"); break;
				} // switch (TransactionType())
			}
			SubmitRequest();
			ParseDelimitedResponse(response.GetData(), '|', false);
			return result;
		} // L private int ProcessTransFirst()
		
		private int ProcessSavingsFlagGateway()
		{
			int result = 0;
			if (TransactionType() == 1 || TransactionType() == 2)
			{
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(25), GetFieldValue(25));
				u(GetFieldName(30), GetFieldValue(30));
				u(GetFieldName(26), GetFieldValue(26));
			}
			else
			{
				AddRequestFields(false);
				if (bankAccount.GetType() == 1)
				{
					u("savings","y");
				}
			}
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessSavingsFlagGateway()
		
		private int ProcessUsaEpay()
		{
			int result = 0;
			AddRequestFields(false);
			if (x(GetHashSecret()) > 0)
			{
				HashBuilder hash = new HashBuilder();
				ValueList dateParts = new ValueList();
				TextBuffer seed = new TextBuffer();
				
				WriteFixedFields(dateParts, true, false);
				seed.E(dateParts.GetItemText(0));
				seed.E(dateParts.GetItemText(1));
				seed.E(dateParts.GetItemText(2));
				seed.E(dateParts.GetItemText(3));
				seed.E(dateParts.GetItemText(4));
				seed.E(dateParts.GetItemText(5));
				hash.w(GetFieldValue(25));
				hash.E(":");
				hash.E(GetHashSecret());
				hash.E(":");
				hash.E(GetFieldValue(26));
				hash.E(":");
				hash.E(GetFieldValue(29));
				hash.E(":");
				hash.E(seed.N());
				hash.A();
				hash.T();
				TextBuffer value = new TextBuffer();
				
				value.w("m/");
				value.E(seed.N());
				value.E("/");
				value.E(hash.N());
				value.E("/y");
				u("UMhash", value.N());
			}
			SubmitRequest();
			ParseResponse(response.GetData());
			response.WriteFields();
			return result;
		} // L private int ProcessUsaEpay()
		
	}
}
