using System;

namespace PaymentGateway
{
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		private bool testMode;

		private bool allowPartialAuth;

		private bool optionFlag1;

		private bool isReversal;

		private bool optionFlag2;

		private int currentState;

		private int attemptCount;

		private int lastError;

		private bool optionFlag3;

		private bool payrollCreateTokenPending;

		private bool optionFlag4;

		private int optionNumber1;

		private int optionNumber2;

		private int heartlandTokenMapping;

		private int merchantPartnersReaderType;

		private int mitEncryptionAlgorithm;

		private bool optionFlag5;

		private bool optionFlag6;

		private bool optionFlag7;

		private bool inquiryMode;

		private bool isAuthorizedOnly;

		private bool hasMerchantCode;

		private bool optionFlag8;

		private bool optionFlag9;

		private bool optionFlag10;

		private bool optionFlag11;

		private int phoenixGateTokenMode;

		private bool optionFlag12;

		private bool optionFlag13;

		private int sagePayTokenMode;

		private bool isAvailable;

		protected internal bool CardPresent;

		private int operationState;

		protected internal bool cardPresent;

		private IServerErrorEvents errorEvents = null;

		protected internal CardData CardData = new CardData();

		private CustomerAggregate BillingAddressData = new CustomerAggregate();

		private ShipToAddress Config = new ShipToAddress();

		private PaymentData response = new PaymentData();

		private TextBuffer OrderStatus = new TextBuffer();

		private TextBuffer rawBuffer = new TextBuffer();

		private TextBuffer ItemFields = new TextBuffer();

		private TextBuffer level2Data = new TextBuffer();

		private TextBuffer itemsBuffer = new TextBuffer();

		private TextBuffer transactionAmount = new TextBuffer();

		private TextBuffer responseLog = new TextBuffer();

		private TextBuffer TransactionBuffer = new TextBuffer();

		private Level2Data Level3Data = new Level2Data(null, new object());

		private Level3Data lineItems = new Level3Data(null, new object());

		private TextBuffer setting1 = new TextBuffer();

		private TextBuffer terminalCode = new TextBuffer();

		private TextBuffer setting2 = new TextBuffer();

		private TextBuffer authBuffer = new TextBuffer();

		private TextBuffer merchantId = new TextBuffer();

		private TextBuffer amountBuffer = new TextBuffer();

		private TextBuffer setting3 = new TextBuffer();

		private TextBuffer setting4 = new TextBuffer();

		private TextBuffer setting5 = new TextBuffer();

		private TextBuffer bodyBuffer = new TextBuffer();

		private TextBuffer dateBuffer = new TextBuffer();

		private TextBuffer requestBuilder = new TextBuffer();

		private TextBuffer cardBuffer = new TextBuffer();

		private TextBuffer level2Names = new TextBuffer();

		private TextBuffer setting6 = new TextBuffer();

		private TextBuffer setting7 = new TextBuffer();

		private TextBuffer splitTenderBuffer = new TextBuffer();

		private TextBuffer setting8 = new TextBuffer();

		private TextBuffer setting9 = new TextBuffer();

		private TextBuffer responseLogBuilder = new TextBuffer();

		private TextBuffer setting10 = new TextBuffer();

		private TextBuffer setting11 = new TextBuffer();

		private TextBuffer setting12 = new TextBuffer();

		private TextBuffer setting13 = new TextBuffer();

		private TextBuffer setting14 = new TextBuffer();

		private TextBuffer setting15 = new TextBuffer();

		private TextBuffer setting16 = new TextBuffer();

		private TextBuffer setting17 = new TextBuffer();

		private TextBuffer setting18 = new TextBuffer();

		private TextBuffer setting19 = new TextBuffer();

		private TextBuffer setting20 = new TextBuffer();

		private TextBuffer setting21 = new TextBuffer();

		private TextBuffer setting22 = new TextBuffer();

		private TextBuffer setting23 = new TextBuffer();

		private TextBuffer setting24 = new TextBuffer();

		private TextBuffer requestBuffer = new TextBuffer();

		private TextBuffer setting25 = new TextBuffer();

		private TextBuffer setting26 = new TextBuffer();

		private TextBuffer verificationBuffer = new TextBuffer();

		private TextBuffer setting27 = new TextBuffer();

		private TextBuffer setting28 = new TextBuffer();

		private TextBuffer statusBuilder = new TextBuffer();

		private TextBuffer setting29 = new TextBuffer();

		private TextBuffer setting30 = new TextBuffer();

		private TextBuffer setting31 = new TextBuffer();

		private TextBuffer setting32 = new TextBuffer();

		private TextBuffer setting33 = new TextBuffer();

		private TextBuffer setting34 = new TextBuffer();

		private TextBuffer setting35 = new TextBuffer();

		private TextBuffer setting36 = new TextBuffer();

		private TextBuffer setting37 = new TextBuffer();

		private TextBuffer setting38 = new TextBuffer();

		private TextBuffer setting39 = new TextBuffer();

		private TextBuffer connectionPassword = new TextBuffer();

		private TextBuffer connectionUsername = new TextBuffer();

		private TextBuffer setting40 = new TextBuffer();

		private TextBuffer setting41 = new TextBuffer();

		private TextBuffer setting42 = new TextBuffer();

		private TextBuffer setting43 = new TextBuffer();

		private TextBuffer settleAmountFields = new TextBuffer();

		private TextBuffer setting44 = new TextBuffer();

		private TextBuffer setting45 = new TextBuffer();

		private TextBuffer setting46 = new TextBuffer();

		private TextBuffer setting47 = new TextBuffer();

		private TextBuffer setting48 = new TextBuffer();

		private TextBuffer setting49 = new TextBuffer();

		private TextBuffer developerId = new TextBuffer();

		private TextBuffer setting50 = new TextBuffer();

		private TextBuffer setting51 = new TextBuffer();

		private TextBuffer tokenBuilder = new TextBuffer();

		private TextBuffer setting52 = new TextBuffer();

		protected internal TextBuffer setting53 = new TextBuffer();

		protected internal TextBuffer DebitCardData = new TextBuffer();

		protected internal TextBuffer setting54 = new TextBuffer();

		protected internal TextBuffer setting55 = new TextBuffer();

		protected internal TextBuffer setting56 = new TextBuffer();

		protected internal TextBuffer setting57 = new TextBuffer();

		protected internal TextBuffer setting58 = new TextBuffer();

		public TextBuffer lastOptions = new TextBuffer();

		internal TextBuffer requestXml = new TextBuffer();

		/// <summary>
		/// Creates the gateway with every setting at its default. The owner receives error
		/// callbacks only if it implements IServerErrorEvents; otherwise errors raised through
		/// FireError are dropped.
		/// </summary>
		public CreditCardGateway(object owner, object context) : base(owner, context)
		{
			this.qt = true;
			if (owner is IServerErrorEvents)
			{
				this.errorEvents = (IServerErrorEvents)owner;
			}
			// A CodedException thrown while the defaults are applied is swallowed, so construction
			// never fails because of reset. A setter that throws during reset can leave later
			// fields at their C# defaults instead of the reset values.
			try
			{
				this.ResetState();
			}
			catch (CodedException)
			{
			}
		}

		/// <summary>
		/// Only the options string is kept. The flags array is ignored, and each call overwrites
		/// the previous value in lastOptions.
		/// </summary>
		public override void ProcessOptions(string options, bool[] flags)
		{
			this.lastOptions.w(options);
		}

		/// <summary>
		/// Forwards the error to the host. It does nothing when the owner did not implement
		/// IServerErrorEvents, so callers cannot rely on the error being seen.
		/// </summary>
		public override void FireError(int code, string description)
		{
			if (this.errorEvents != null)
			{
				this.errorEvents.FireError(code, description);
			}
		}

		/// <summary>
		/// Only the name and value reach G. The other arguments and the flag are ignored. A
		/// CodedException from G is swallowed, so a rejected form value fails silently and the
		/// stored value stays as it was.
		/// </summary>
		public override void ProcessForm(string name, string value, string arg3, string arg4, string arg5, bool flag)
		{
			try
			{
				this.G(name, value);
			}
			catch (CodedException)
			{
			}
		}

		public string GetOrderStatus()
		{
			return this.OrderStatus.N();
		}

		public string ResetState2()
		{
			return this.rawBuffer.N();
		}

		public string GetItemFields()
		{
			return this.ItemFields.N();
		}

		public string GetLevel2Data()
		{
			return this.level2Data.N();
		}

		public string GetItemsBuffer()
		{
			return this.itemsBuffer.N();
		}

		/// <summary>
		/// Despite its name, this only reads the test mode flag and changes no state.
		/// </summary>
		public bool Teardown()
		{
			return this.testMode;
		}

		public string GetTransactionAmount()
		{
			return this.transactionAmount.N();
		}

		public string GetResponseLog()
		{
			return this.responseLog.N();
		}

		public string GetTransactionBuffer()
		{
			return this.TransactionBuffer.N();
		}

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

		public ShipToAddress GetConfig()
		{
			return this.Config;
		}

		public bool GetAllowPartialAuth()
		{
			return this.allowPartialAuth;
		}

		public string GetTerminalCode()
		{
			return this.terminalCode.N();
		}

		public string GetSetting1()
		{
			return this.setting1.N();
		}

		public string GetSetting2()
		{
			return this.setting2.N();
		}

		public string GetAuthBuffer()
		{
			return this.authBuffer.N();
		}

		public string GetMerchantId()
		{
			return this.merchantId.N();
		}

		public string GetAmountBuffer()
		{
			return this.amountBuffer.N();
		}

		public string GetSetting3()
		{
			return this.setting3.N();
		}

		public string GetSetting4()
		{
			return this.setting4.N();
		}

		public string GetSetting5()
		{
			return this.setting5.N();
		}

		public string GetBodyBuffer()
		{
			return this.bodyBuffer.N();
		}

		public string GetSetting53()
		{
			return this.setting53.N();
		}

		public string GetDebitCardData()
		{
			return this.DebitCardData.N();
		}

		public string GetDateBuffer()
		{
			return this.dateBuffer.N();
		}

		public string GetRequestBuilder()
		{
			return this.requestBuilder.N();
		}

		public string GetCardBuffer()
		{
			return this.cardBuffer.N();
		}

		public string GetLevel2Names()
		{
			return this.level2Names.N();
		}

		public string GetSetting6()
		{
			return this.setting6.N();
		}

		public string GetSetting7()
		{
			return this.setting7.N();
		}

		public string GetSplitTenderBuffer()
		{
			return this.splitTenderBuffer.N();
		}

		public string GetSetting8()
		{
			return this.setting8.N();
		}

		public string GetSetting9()
		{
			return this.setting9.N();
		}

		public string GetResponseLogBuilder()
		{
			return this.responseLogBuilder.N();
		}

		public bool GetOptionFlag1()
		{
			return this.optionFlag1;
		}

		public string GetSetting10()
		{
			return this.setting10.N();
		}

		public string GetSetting11()
		{
			return this.setting11.N();
		}

		public bool GetOptionFlag2()
		{
			return this.optionFlag2;
		}

		public string GetSetting12()
		{
			return this.setting12.N();
		}

		public string GetSetting13()
		{
			return this.setting13.N();
		}

		public string GetSetting14()
		{
			return this.setting14.N();
		}

		public int GetAttemptCount()
		{
			return this.attemptCount;
		}

		public int GetCurrentState()
		{
			return this.currentState;
		}

		public string GetSetting15()
		{
			return this.setting15.N();
		}

		public string GetSetting16()
		{
			return this.setting16.N();
		}

		public string GetSetting17()
		{
			return this.setting17.N();
		}

		public int GetLastError()
		{
			return this.lastError;
		}

		public string GetSetting18()
		{
			return this.setting18.N();
		}

		public bool GetOptionFlag3()
		{
			return this.optionFlag3;
		}

		public string GetSetting19()
		{
			return this.setting19.N();
		}

		public string GetSetting20()
		{
			return this.setting20.N();
		}

		public string GetSetting21()
		{
			return this.setting21.N();
		}

		public bool GetOptionFlag4()
		{
			return this.optionFlag4;
		}

		public string GetSetting22()
		{
			return this.setting22.N();
		}

		public string GetSetting23()
		{
			return this.setting23.N();
		}

		public string GetSetting24()
		{
			return this.setting24.N();
		}

		public string GetRequestBuffer()
		{
			return this.requestBuffer.N();
		}

		public int GetOptionNumber1()
		{
			return this.optionNumber1;
		}

		public int GetOptionNumber2()
		{
			return this.optionNumber2;
		}

		public string GetSetting25()
		{
			return this.setting25.N();
		}

		public string GetSetting26()
		{
			return this.setting26.N();
		}

		public int GetHeartlandTokenMapping()
		{
			return this.heartlandTokenMapping;
		}

		public string GetVerificationBuffer()
		{
			return this.verificationBuffer.N();
		}

		public string GetSetting27()
		{
			return this.setting27.N();
		}

		public string GetSetting28()
		{
			return this.setting28.N();
		}

		public string GetStatusBuilder()
		{
			return this.statusBuilder.N();
		}

		public string GetSetting29()
		{
			return this.setting29.N();
		}

		public int GetMerchantPartnersReaderType()
		{
			return this.merchantPartnersReaderType;
		}

		public string GetSetting30()
		{
			return this.setting30.N();
		}

		public string GetSetting31()
		{
			return this.setting31.N();
		}

		public string GetSetting32()
		{
			return this.setting32.N();
		}

		public string GetSetting33()
		{
			return this.setting33.N();
		}

		public int GetMitEncryptionAlgorithm()
		{
			return this.mitEncryptionAlgorithm;
		}

		public string GetSetting34()
		{
			return this.setting34.N();
		}

		public bool GetOptionFlag5()
		{
			return this.optionFlag5;
		}

		public string GetSetting35()
		{
			return this.setting35.N();
		}

		private bool GetOptionFlag6()
		{
			return this.optionFlag6;
		}

		public string GetSetting36()
		{
			return this.setting36.N();
		}

		public string GetSetting37()
		{
			return this.setting37.N();
		}

		public string GetSetting38()
		{
			return this.setting38.N();
		}

		public string GetSetting39()
		{
			return this.setting39.N();
		}

		private bool GetOptionFlag7()
		{
			return this.optionFlag7;
		}

		public string GetConnectionPassword()
		{
			return this.connectionPassword.N();
		}

		public string GetConnectionUsername()
		{
			return this.connectionUsername.N();
		}

		public string GetSetting40()
		{
			return this.setting40.N();
		}

		public string GetSetting41()
		{
			return this.setting41.N();
		}

		/// <summary>
		/// An empty setting42 reads back as the literal text "NULL", the same marker ResetState
		/// stores. Callers therefore cannot tell an empty value from the default.
		/// </summary>
		public string GetSetting42()
		{
			if (this.setting42.F() == 0)
			{
				return "NULL";
			}
			else
			{
				return this.setting42.N();
			}
		}

		public string GetSetting43()
		{
			return this.setting43.N();
		}

		public string GetSettleAmountFields()
		{
			return this.settleAmountFields.N();
		}

		public string GetSetting44()
		{
			return this.setting44.N();
		}

		public string GetSetting45()
		{
			return this.setting45.N();
		}

		private bool GetHasMerchantCode()
		{
			return this.hasMerchantCode;
		}

		public string GetSetting47()
		{
			return this.setting47.N();
		}

		public string GetSetting48()
		{
			return this.setting48.N();
		}

		public string GetSetting49()
		{
			return this.setting49.N();
		}

		private bool GetOptionFlag8()
		{
			return this.optionFlag8;
		}

		public string GetDeveloperId()
		{
			return this.developerId.N();
		}

		public string GetSetting46()
		{
			return this.setting46.N();
		}

		public bool GetOptionFlag10()
		{
			return this.optionFlag10;
		}

		public bool GetOptionFlag11()
		{
			return this.optionFlag11;
		}

		public int GetPhoenixGateTokenMode()
		{
			return this.phoenixGateTokenMode;
		}

		public string GetSetting50()
		{
			return this.setting50.N();
		}

		public string GetSetting51()
		{
			return this.setting51.N();
		}

		public bool GetOptionFlag12()
		{
			return this.optionFlag12;
		}

		public bool GetOptionFlag13()
		{
			return this.optionFlag13;
		}

		public string GetTokenBuilder()
		{
			return this.tokenBuilder.N();
		}

		public bool GetIsAvailable()
		{
			return this.isAvailable;
		}

		public string GetSetting52()
		{
			return this.setting52.N();
		}

		public string GetSetting54()
		{
			return this.setting54.N();
		}

		public string GetSetting55()
		{
			return this.setting55.N();
		}

		public string GetSetting56()
		{
			return this.setting56.N();
		}

		public string GetSetting57()
		{
			return this.setting57.N();
		}

		public string GetSetting58()
		{
			return this.setting58.N();
		}

		public int GetOperationState()
		{
			return this.operationState;
		}

		/// <summary>
		/// Runs Execute for the gateway number first, so that Primary and Backlog hold that
		/// gateway's values before they are copied. The merchant id is always taken from Primary.
		/// The currency code is copied from Backlog slot 4 only when that slot is not the "NULL"
		/// marker, so a gateway without a default currency keeps the current one. The return value
		/// is always 0.
		/// </summary>
		public override int SetGatewayNumber(int value)
		{
			int num = 0;
			this.Execute(value);
			base.SetMerchantId(base.Primary.N());
			if (this.b(base.Backlog.N(4), "NULL") != 0)
			{
				base.SetCurrencyCode(base.Backlog.N(4));
			}
			return num;
		}

		public int SetOrderStatus(string value)
		{
			return this.OrderStatus.w(value);
		}

		public int SetRawBuffer(string value)
		{
			return this.rawBuffer.w(value);
		}

		public int SetItemFields(string value)
		{
			return this.ItemFields.w(value);
		}

		public int SetLevel2Data(string value)
		{
			return this.level2Data.w(value);
		}

		public int SetItemsBuffer(string value)
		{
			return this.itemsBuffer.w(value);
		}

		/// <summary>
		/// Turning test mode off is always accepted. Turning it on requires Pending slot 44 not to
		/// be "NULL" and Output.o() to be nonzero; otherwise error 511 is thrown and the flag stays
		/// unchanged.
		/// </summary>
		public int SetTestMode(bool value)
		{
			if (!(!value || (this.b(base.Pending.N(44), "NULL") != 0 && base.Output.o() != 0)))
			{
				throw new CodedException(511, "This gateway does not support TestMode.");
			}
			this.testMode = value;
			return 0;
		}

		/// <summary>
		/// The currency code is stored in the buffer named transactionAmount, which
		/// GetTransactionAmount reads. SetGatewayNumber's base.SetCurrencyCode is a separate call
		/// on the base class.
		/// </summary>
		public int SetCurrencyCode(string value)
		{
			return this.transactionAmount.w(value);
		}

		public int SetResponseLog(string value)
		{
			return this.responseLog.w(value);
		}

		/// <summary>
		/// The currency exponent is stored in TransactionBuffer and read back through
		/// GetTransactionBuffer.
		/// </summary>
		public int SetCurrencyExponent(string value)
		{
			return this.TransactionBuffer.w(value);
		}

		/// <summary>
		/// Stores the caller's object by reference, so later changes the caller makes to it show up
		/// here. ResetState clears this object in place, so it also clears the caller's data.
		/// </summary>
		public void SetCardData(CardData value)
		{
			this.CardData = value;
		}

		/// <summary>
		/// Same reference rule as SetCardData: ResetState clears this object through ClearFields.
		/// </summary>
		public void SetBillingAddressData(CustomerAggregate value)
		{
			this.BillingAddressData = value;
		}

		/// <summary>
		/// Same reference rule as SetCardData: ResetState clears this object through Reset.
		/// </summary>
		public void SetConfig(ShipToAddress value)
		{
			this.Config = value;
		}

		public int SetAllowPartialAuth(bool value)
		{
			this.allowPartialAuth = value;
			return 0;
		}

		public int SetTerminalCode(string value)
		{
			return this.terminalCode.w(value);
		}

		public int SetSetting1(string value)
		{
			return this.setting1.w(value);
		}

		public int SetSetting2(string value)
		{
			return this.setting2.w(value);
		}

		public int SetAuthBuffer(string value)
		{
			return this.authBuffer.w(value);
		}

		public int SetMerchantId(string value)
		{
			return this.merchantId.w(value);
		}

		public int SetAmountBuffer(string value)
		{
			return this.amountBuffer.w(value);
		}

		public int SetSetting3(string value)
		{
			return this.setting3.w(value);
		}

		public int SetSetting4(string value)
		{
			return this.setting4.w(value);
		}

		public int SetSetting5(string value)
		{
			return this.setting5.w(value);
		}

		public int SetBodyBuffer(string value)
		{
			return this.bodyBuffer.w(value);
		}

		public int SetSetting53(string value)
		{
			return this.setting53.w(value);
		}

		public int SetDebitCardData(string value)
		{
			return this.DebitCardData.w(value);
		}

		public int SetDateBuffer(string value)
		{
			return this.dateBuffer.w(value);
		}

		public int SetRequestBuilder(string value)
		{
			return this.requestBuilder.w(value);
		}

		public int SetCardBuffer(string value)
		{
			return this.cardBuffer.w(value);
		}

		public int SetLevel2Names(string value)
		{
			return this.level2Names.w(value);
		}

		public int SetSetting6(string value)
		{
			return this.setting6.w(value);
		}

		public int SetSetting7(string value)
		{
			return this.setting7.w(value);
		}

		public int SetSplitTenderBuffer(string value)
		{
			return this.splitTenderBuffer.w(value);
		}

		public int SetSetting8(string value)
		{
			return this.setting8.w(value);
		}

		public int SetSetting9(string value)
		{
			return this.setting9.w(value);
		}

		public int SetResponseLogBuilder(string value)
		{
			return this.responseLogBuilder.w(value);
		}

		public int SetOptionFlag1(bool value)
		{
			this.optionFlag1 = value;
			return 0;
		}

		/// <summary>
		/// Writes setting10, which GetSetting10 reads back.
		/// </summary>
		public int ApplySetting57(string value)
		{
			return this.setting10.w(value);
		}

		public int SetSetting11(string value)
		{
			return this.setting11.w(value);
		}

		public int SetOptionFlag2(bool value)
		{
			this.optionFlag2 = value;
			return 0;
		}

		public int SetSetting12(string value)
		{
			return this.setting12.w(value);
		}

		public int SetSetting13(string value)
		{
			return this.setting13.w(value);
		}

		public int SetSetting14(string value)
		{
			return this.setting14.w(value);
		}

		public int SetSetting15(string value)
		{
			return this.setting15.w(value);
		}

		public int SetSetting16(string value)
		{
			return this.setting16.w(value);
		}

		/// <summary>
		/// Accepts 0 to 3 inclusive; anything else throws error 593 and keeps the old value. Reset
		/// sets 0.
		/// </summary>
		public int SetCurrentState(int value)
		{
			if (!(value >= 0 && value <= 3))
			{
				throw new CodedException(593, "Invalid Adyen Shopper Interaction");
			}
			this.currentState = value;
			return 0;
		}

		public int SetSetting17(string value)
		{
			return this.setting17.w(value);
		}

		/// <summary>
		/// Accepts 0 to 5 inclusive; anything else throws error 593 and keeps the old value. Reset
		/// sets 0.
		/// </summary>
		public int SetLastError(int value)
		{
			if (!(value >= 0 && value <= 5))
			{
				throw new CodedException(593, "Invalid FDMSGiftCardTransactionType");
			}
			this.lastError = value;
			return 0;
		}

		public int SetSetting18(string value)
		{
			return this.setting18.w(value);
		}

		public int SetOptionFlag3(bool value)
		{
			this.optionFlag3 = value;
			return 0;
		}

		public int SetSetting19(string value)
		{
			return this.setting19.w(value);
		}

		public int SetSetting20(string value)
		{
			return this.setting20.w(value);
		}

		public int SetSetting21(string value)
		{
			return this.setting21.w(value);
		}

		public int SetOptionFlag4(bool value)
		{
			this.optionFlag4 = value;
			return 0;
		}

		public int SetSetting22(string value)
		{
			return this.setting22.w(value);
		}

		public int SetSetting23(string value)
		{
			return this.setting23.w(value);
		}

		public int SetSetting24(string value)
		{
			return this.setting24.w(value);
		}

		public int SetRequestBuffer(string value)
		{
			return this.requestBuffer.w(value);
		}

		public int SetOptionNumber1(int value)
		{
			this.optionNumber1 = value;
			return 0;
		}

		public int SetOptionNumber2(int value)
		{
			this.optionNumber2 = value;
			return 0;
		}

		public int SetSetting25(string value)
		{
			return this.setting25.w(value);
		}

		public int SetSetting26(string value)
		{
			return this.setting26.w(value);
		}

		/// <summary>
		/// The upper bound is exclusive, so only 0, 1 or 2 are accepted. A rejected value throws
		/// error 593 and keeps the previous mapping.
		/// </summary>
		public int SetHeartlandTokenMapping(int value)
		{
			if (!(value >= 0 && value < 3))
			{
				throw new CodedException(593, "Invalid HeartlandTokenMapping value.  Must be 0, 1, or 2 (please see help for more information).");
			}
			this.heartlandTokenMapping = value;
			return 0;
		}

		public int SetVerificationBuffer(string value)
		{
			return this.verificationBuffer.w(value);
		}

		public int SetSetting27(string value)
		{
			return this.setting27.w(value);
		}

		public int SetSetting28(string value)
		{
			return this.setting28.w(value);
		}

		public int SetStatusBuilder(string value)
		{
			return this.statusBuilder.w(value);
		}

		public int SetSetting29(string value)
		{
			return this.setting29.w(value);
		}

		/// <summary>
		/// The range starts at 1, not 0, so the zero default of an int field is invalid here. This
		/// is why ResetState sets 1 explicitly.
		/// </summary>
		public int SetMerchantPartnersReaderType(int value)
		{
			if (!(value >= 1 && value <= 4))
			{
				throw new CodedException(593, "MerchantPartnersReaderType must be either 1, 2, 3, or 4.");
			}
			this.merchantPartnersReaderType = value;
			return 0;
		}

		public int SetSetting30(string value)
		{
			return this.setting30.w(value);
		}

		public int SetSetting31(string value)
		{
			return this.setting31.w(value);
		}

		public int SetSetting32(string value)
		{
			return this.setting32.w(value);
		}

		public int SetSetting33(string value)
		{
			return this.setting33.w(value);
		}

		/// <summary>
		/// Only 0 or 1 are accepted; other values throw error 593.
		/// </summary>
		public int SetMitEncryptionAlgorithm(int value)
		{
			if (!(value >= 0 && value <= 1))
			{
				throw new CodedException(593, "MITEncryptionAlgorithm must be either 0 or 1.");
			}
			this.mitEncryptionAlgorithm = value;
			return 0;
		}

		public int SetSetting34(string value)
		{
			return this.setting34.w(value);
		}

		public int SetOptionFlag5(bool value)
		{
			this.optionFlag5 = value;
			return 0;
		}

		public int SetSetting35(string value)
		{
			return this.setting35.w(value);
		}

		public int SetOptionFlag6(bool value)
		{
			this.optionFlag6 = value;
			return 0;
		}

		public int SetSetting36(string value)
		{
			return this.setting36.w(value);
		}

		public int SetSetting37(string value)
		{
			return this.setting37.w(value);
		}

		public int SetSetting38(string value)
		{
			return this.setting38.w(value);
		}

		public int SetSetting39(string value)
		{
			return this.setting39.w(value);
		}

		public int SetOptionFlag7(bool value)
		{
			this.optionFlag7 = value;
			return 0;
		}

		/// <summary>
		/// The password is kept as plain text in a TextBuffer and is returned as-is by
		/// GetConnectionPassword.
		/// </summary>
		public int SetConnectionPassword(string value)
		{
			return this.connectionPassword.w(value);
		}

		public int SetConnectionUsername(string value)
		{
			return this.connectionUsername.w(value);
		}

		/// <summary>
		/// setting41 is changed as a side effect: a non-empty value (x &gt; 0) sets it to "NO", and
		/// an empty one clears it. Because this happens before setting40 is stored, a later
		/// SetSetting41 call is needed to override it.
		/// </summary>
		public int SetSetting40(string value)
		{
			if (base.x(value) > 0)
			{
				this.SetSetting41("NO");
			}
			else
			{
				this.SetSetting41("");
			}
			return this.setting40.w(value);
		}

		public int SetSetting41(string value)
		{
			return this.setting41.w(value);
		}

		/// <summary>
		/// Both branches store the value unchanged. An empty value is stored as empty and reads
		/// back as "NULL" through GetSetting42.
		/// </summary>
		public int SetSetting42(string value)
		{
			if (base.x(value) == 0)
			{
				return this.setting42.w(value);
			}
			else
			{
				return this.setting42.w(value);
			}
		}

		public int SetSetting43(string value)
		{
			return this.setting43.w(value);
		}

		public int SetSettleAmountFields(string value)
		{
			return this.settleAmountFields.w(value);
		}

		public int SetSetting44(string value)
		{
			return this.setting44.w(value);
		}

		public int SetSetting45(string value)
		{
			return this.setting45.w(value);
		}

		public int SetHasMerchantCode(bool value)
		{
			this.hasMerchantCode = value;
			return 0;
		}

		public int SetSetting47(string value)
		{
			return this.setting47.w(value);
		}

		public int SetSetting48(string value)
		{
			return this.setting48.w(value);
		}

		public int SetSetting49(string value)
		{
			return this.setting49.w(value);
		}

		public int SetOptionFlag8(bool value)
		{
			this.optionFlag8 = value;
			return 0;
		}

		public int SetDeveloperId(string value)
		{
			return this.developerId.w(value);
		}

		public int SetSetting46(string value)
		{
			return this.setting46.w(value);
		}

		public int SetOptionFlag10(bool value)
		{
			this.optionFlag10 = value;
			return 0;
		}

		public int SetOptionFlag11(bool value)
		{
			this.optionFlag11 = value;
			return 0;
		}

		/// <summary>
		/// Only 0 or 1 are accepted; other values throw error 593.
		/// </summary>
		public int SetPhoenixGateTokenMode(int value)
		{
			if (!(value >= 0 && value <= 1))
			{
				throw new CodedException(593, "PhoeniXGateTokenMode must be either 0, or 1.");
			}
			this.phoenixGateTokenMode = value;
			return 0;
		}

		public int SetSetting50(string value)
		{
			return this.setting50.w(value);
		}

		public int SetSetting51(string value)
		{
			return this.setting51.w(value);
		}

		public int SetOptionFlag12(bool value)
		{
			this.optionFlag12 = value;
			return 0;
		}

		public int SetOptionFlag13(bool value)
		{
			this.optionFlag13 = value;
			return 0;
		}

		public int SetTokenBuilder(string value)
		{
			return this.tokenBuilder.w(value);
		}

		public int SetIsAvailable(bool value)
		{
			this.isAvailable = value;
			return 0;
		}

		public int SetSetting52(string value)
		{
			return this.setting52.w(value);
		}

		public int SetSetting54(string value)
		{
			return this.setting54.w(value);
		}

		public int SetSetting55(string value)
		{
			return this.setting55.w(value);
		}

		public int SetSetting56(string value)
		{
			return this.setting56.w(value);
		}

		public int SetSetting57(string value)
		{
			return this.setting57.w(value);
		}

		public int SetSetting58(string value)
		{
			return this.setting58.w(value);
		}

		/// <summary>
		/// Accepts 0 to 7; the upper bound of 8 is exclusive. Other values throw error 503.
		/// ResetState sets -1 directly, bypassing this check, so after a reset the state is outside
		/// the range this setter allows until a value is set.
		/// </summary>
		public int SetOperationState(int value)
		{
			if (!(value >= 0 && value < 8))
			{
				throw new CodedException(503, "Invalid Transaction Type (Please see help file for valid values).");
			}
			this.operationState = value;
			return 0;
		}

		/// <summary>
		/// Returns every setting to its default. The base reset runs first so that the base state
		/// is in place before SetGatewayNumber(0) reads Primary and Backlog from it. The shared
		/// card, billing and ship-to objects are cleared in place rather than replaced.
		/// </summary>
		public override void ResetState()
		{
			base.ResetState();
			this.CardData.J();
			this.BillingAddressData.ClearFields();
			this.Config.Reset();
			this.OrderStatus.s();
			this.rawBuffer.s();
			// Selecting gateway 0 reloads the merchant id and, unless Backlog slot 4 is "NULL",
			// the currency code. transactionAmount is cleared afterwards, which removes the
			// currency this call may have written.
			this.SetGatewayNumber(0);
			this.ItemFields.s();
			this.level2Data.s();
			this.itemsBuffer.s();
			this.testMode = false;
			this.transactionAmount.s();
			this.responseLog.s();
			this.TransactionBuffer.s();
			this.response.Reset();
			this.Level3Data.Reset();
			this.lineItems.Reset();
			// Partial authorization defaults to allowed. This is the only flag reset to true.
			this.allowPartialAuth = true;
			this.terminalCode.s();
			this.setting1.s();
			this.authBuffer.s();
			this.merchantId.s();
			this.amountBuffer.s();
			this.setting3.s();
			this.setting4.s();
			this.setting5.s();
			this.bodyBuffer.s();
			this.dateBuffer.s();
			this.requestBuilder.s();
			this.cardBuffer.s();
			this.level2Names.s();
			this.setting6.s();
			this.setting7.s();
			this.splitTenderBuffer.s();
			this.setting8.s();
			this.setting9.s();
			this.responseLogBuilder.s();
			this.optionFlag1 = false;
			this.setting56.s();
			this.setting57.s();
			this.setting10.s();
			this.setting11.s();
			this.isReversal = false;
			this.optionFlag2 = false;
			this.setting12.s();
			this.setting13.s();
			this.setting14.s();
			this.attemptCount = 0;
			this.currentState = 0;
			this.setting17.s();
			this.lastError = 0;
			this.setting18.s();
			this.optionFlag3 = false;
			this.setting19.s();
			this.setting20.s();
			this.payrollCreateTokenPending = false;
			this.setting21.s();
			this.optionFlag4 = false;
			this.setting22.s();
			this.setting23.s();
			this.setting24.s();
			this.requestBuffer.s();
			this.optionNumber1 = 0;
			this.optionNumber2 = 0;
			this.setting25.s();
			this.setting26.s();
			this.heartlandTokenMapping = 0;
			this.verificationBuffer.s();
			this.setting27.s();
			this.setting28.s();
			this.statusBuilder.s();
			this.setting29.s();
			this.merchantPartnersReaderType = 1;
			this.setting30.s();
			this.setting31.s();
			this.setting32.s();
			this.setting33.s();
			this.mitEncryptionAlgorithm = 0;
			this.setting34.s();
			this.optionFlag5 = false;
			this.setting35.s();
			this.optionFlag6 = false;
			this.setting36.s();
			this.setting37.s();
			this.setting38.s();
			// This is the only plain setting whose default is non-empty; it resets to "1".
			this.setting39.w("1");
			this.optionFlag7 = false;
			this.connectionPassword.s();
			this.connectionUsername.s();
			this.setting40.s();
			this.setting41.s();
			// The "NULL" text is the default marker that GetSetting42 also reports for an empty
			// value.
			this.setting42.w("NULL");
			this.setting43.s();
			this.settleAmountFields.s();
			this.setting44.s();
			this.setting45.s();
			this.inquiryMode = false;
			this.isAuthorizedOnly = false;
			this.hasMerchantCode = false;
			this.setting47.s();
			this.setting48.s();
			this.setting49.s();
			this.optionFlag8 = false;
			this.optionFlag9 = false;
			// The developer id resets to a placeholder text rather than empty, so a value that was
			// never set still reads back as non-empty.
			this.developerId.w("YOUR_DEVELOPER_ID");
			this.setting46.s();
			this.optionFlag10 = false;
			this.optionFlag11 = false;
			this.setting50.s();
			this.setting51.s();
			this.phoenixGateTokenMode = 0;
			this.optionFlag12 = false;
			this.optionFlag13 = false;
			this.tokenBuilder.s();
			this.sagePayTokenMode = 0;
			this.isAvailable = false;
			this.setting52.s();
			this.CardPresent = false;
			// -1 means no transaction type is chosen. SetOperationState cannot produce it, since
			// that setter only accepts 0 to 7.
			this.operationState = -1;
			// CardPresent and cardPresent are separate fields differing only in case, and both are
			// reset.
			this.cardPresent = false;
			this.ParameterList.Clear();
		}
	}
}
