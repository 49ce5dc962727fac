namespace PaymentGateway {
  /// <summary>
  /// The names the gateway pieces call CreditCardGateway's members by. The configuration pairs
  /// (getter/setter of each Config setting in CreditCardGateway.Settings.cs) read and write the field of
  /// that setting; the fields follow the settings' order.
  /// </summary>
  internal partial class CreditCardGateway {
    /// <summary>The transaction type (0 sale, 1 auth only, ... 5 void; -1 a special request).</summary>
    public int ab() { return GetOperationState(); }
    public int GetTransactionType() { return GetOperationState(); }
    public void tV(int transactionType) { SetOperationState(transactionType); }

    /// <summary>The id of the earlier transaction a capture, refund or void refers to.</summary>
    public int l(string transactionId) { return SetRawBuffer(transactionId); }

    /// <summary>Set while PayTraceAddPurchaseCardData runs.</summary>
    private bool arg { get { return optionFlag9; } set { optionFlag9 = value; } }

    /// <summary>Parses a Moneris name/value response handed in by the host (MonerisParseNVPResponse).</summary>
    public int UY(string response) { return AddNameValue(response); }

    public string Q() { return GetTransactionAmount(); }


    // The Retail (CardPaymentGateway) settings: DebitKSN, DebitPIN, LitleCardholderID,
    // TerminalCapability, BluePayKSN, BluePayPreEncryptedTrackLength, TerminalType.
    public string NI() { return GetSetting53(); }
    public int Cx(string value) { return SetSetting53(value); }
    public string NQ() { return GetDebitCardData(); }
    public int Ct(string value) { return SetDebitCardData(value); }
    public string aU() { return GetSetting54(); }
    public int tQ(string value) { return SetSetting54(value); }
    public string aC() { return GetSetting55(); }
    public int tF(string value) { return SetSetting55(value); }
    public string ar() { return GetSetting56(); }
    public int tY(string value) { return SetSetting56(value); }
    public string aD() { return GetSetting57(); }
    public int tN(string value) { return SetSetting57(value); }
    public string aO() { return GetSetting58(); }
    public int tP(string value) { return SetSetting58(value); }
    protected internal TextBuffer sR { get { return setting53; } }
    protected internal TextBuffer arn { get { return setting54; } }
    protected internal TextBuffer sd { get { return setting55; } }
    protected internal TextBuffer sT { get { return setting58; } }

    // The component's properties: AuthCode, InvoiceNumber, Level2Aggregate, Level3Aggregate,
    // TransactionDesc, TransactionId.
    public new string N() { return GetOrderStatus(); }
    public string s() { return GetItemFields(); }
    public string F() { return GetLevel2Data(); }
    public int F(string value) { return SetResponseLog(value); }
    public string K() { return GetItemsBuffer(); }
    public new string W() { return GetResponseLog(); }
    public string G() { return GetTransactionBuffer(); }
    public int MM() { return GetAttemptCount(); }

    // The names CreditCardGateway.NetbanxOrbital/.RequestSenders give the same values. Each reads the field of the Config
    // setting of that meaning (CreditCardGateway.Settings.cs; the field names in CreditCardGateway.cs do not
    // tell it): GetIssueNumber = CardIssueNumber (merchantId), GetStartMonth = CardStartMonth
    // (amountBuffer), GetCustomHeaders = OtherHeaders (level2Names), UseXmlRpc = PayPointFreedomAPI
    // (the gateway it renumbers posts to secpay's XML-RPC URL), GetCustomerCode = MerchantCode.
    public string GetLevel2Xml() { return GetLevel2Data(); }
    public int SetLevel2Xml(string value) { return SetLevel2Data(value); }
    public string GetLevel3Xml() { return GetItemsBuffer(); }
    public bool IsLevel2() { return x(GetLevel2Data()) > 0; }
    public string GetOrigId() { return ResetState2(); }
    public int SetDescription(string value) { return SetResponseLog(value); }
    public string GetRequestId() { return GetItemFields(); }
    public string GetUserProfileId() { return GetSetting29(); }
    public string GetLastFourDigits() { return GetStatusBuilder(); }
    public string GetEncryptedReaderType() { return "" + GetMerchantPartnersReaderType(); }
    public string GetCustomerCode() { return GetCardBuffer(); }
    public string GetCustomerNumber() { return BillingAddressData.GetId(); }
    public bool IsOnlineReversal() { return GetOptionFlag7(); }
    public string GetTxRefIdx() { return GetSetting42(); }
    public int SetTxRefIdx(string value) { return SetSetting42(value); }
    public string GetSettleMerchantCode() { return GetSetting44(); }
    public string GetMerchantAmount() { return GetSettleAmountFields(); }
    public int SetPrincipalAmount(string value) { return SetSettleAmountFields(value); }
    public string GetConvenienceFee() { return GetBodyBuffer(); }
    public int SetFeeAmount(string value) { return SetBodyBuffer(value); }
    public string GetAdjustedAmount() { return GetSetting43(); }
    public string GetProfileFromOrderInd() { return GetSetting40(); }
    public string GetProfileOrderOverrideInd() { return GetSetting41(); }
    public string GetNetBanxAccountNumber() { return GetSetting38(); }
    public string GetApiVersion() { return GetSetting39(); }
    public string GetStartMonth() { return GetAmountBuffer(); }
    public string GetStartYear() { return GetSetting3(); }
    public string GetIssueNumber() { return GetMerchantId(); }
    public string GetCustomHeaders() { return GetLevel2Names(); }
    public bool IsAmountUpdate() { return GetHasMerchantCode(); }
    public bool UseXmlRpc() { return GetOptionFlag8(); }
    public string GetClientCode() { return GetSetting47(); }
    public string GetLocationCode() { return GetSetting48(); }
    public string GetMerchantCode() { return GetSetting49(); }
    public string GetIntegratorId() { return GetDeveloperId(); }

    /// <summary>The gateway URL (PaymentMessage keeps it under the name MerchantId).</summary>
    public string GetGatewayUrl() { return ((PaymentMessage)this).GetMerchantId(); }
    public int SetGatewayUrl(string value) { return ((PaymentMessage)this).SetMerchantId(value); }

    /// <summary>The approval code (AuthCode).</summary>
    public new int b(string value) { return SetOrderStatus(value); }

    /// <summary>Values taken from replies: the CAVV response and the FDMS gift card balance.</summary>
    public int CC(string value) { return SetSetting5(value); }
    public int CZ(string value) { return SetSetting17(value); }

    // The request builders of gateways 3, 4/42, 14, 17, 25/52, 39, 49/93, 56, 62, 63, 65, 73, 76,
    // 79, 90, 95 and 99 are not in these files; those gateways report so.
    private int MissingRequestFormat() {
      throw new CodedException(511, "The request format of this gateway is not available.");
    }
    private int Jv() { return MissingRequestFormat(); }
    private int Kx() { return MissingRequestFormat(); }
    private int KC() { return MissingRequestFormat(); }
    private int KH() { return MissingRequestFormat(); }
    private int KO() { return MissingRequestFormat(); }
    private int Kt() { return MissingRequestFormat(); }
    private int KG() { return MissingRequestFormat(); }
    private int KU() { return MissingRequestFormat(); }
    private int Kl() { return MissingRequestFormat(); }
    private int KD() { return MissingRequestFormat(); }
    private int Kr() { return MissingRequestFormat(); }
    private int KP() { return MissingRequestFormat(); }
    private int Kb() { return MissingRequestFormat(); }
    private int KQ() { return MissingRequestFormat(); }
    private int KI() { return MissingRequestFormat(); }
    private int KZ() { return MissingRequestFormat(); }
    private int KW() { return MissingRequestFormat(); }

    // Config settings.
    // CyberSourceAuthToken: setting10.
    public string Nb() { return GetSetting10(); }
    public int CE(string value) { return setting10.w(value); }
    public string Z() { return GetTerminalCode(); }
    public string Nv() { return GetSetting2(); }
    public string NN() { return GetAuthBuffer(); }
    public string NM() { return GetSetting1(); }
    public string Ns() { return GetMerchantId(); }
    public string Na() { return GetAmountBuffer(); }
    public string NF() { return GetSetting3(); }
    public string NK() { return GetSetting4(); }
    public int Cb(string value) { return SetSetting4(value); }
    public string NJ() { return GetSetting5(); }
    public string NY() { return GetBodyBuffer(); }
    public int Cl(string value) { return SetBodyBuffer(value); }
    public string NW() { return GetDateBuffer(); }
    public int CU(string value) { return SetDateBuffer(value); }
    public string NG() { return GetRequestBuilder(); }
    public int CJ(string value) { return SetRequestBuilder(value); }
    public string NP() { return GetCardBuffer(); }
    public int CW(string value) { return SetCardBuffer(value); }
    public string Nl() { return GetLevel2Names(); }
    public int Cs(string value) { return SetLevel2Names(value); }
    public string NH() { return GetSetting6(); }
    public int CK(string value) { return SetSetting6(value); }
    public string Nx() { return GetSetting7(); }
    public int CP(string value) { return SetSetting7(value); }
    public string NO() { return GetSplitTenderBuffer(); }
    public int CF(string value) { return SetSplitTenderBuffer(value); }
    public string NC() { return GetSetting8(); }
    public int CY(string value) { return SetSetting8(value); }
    public string Nr() { return GetSetting9(); }
    public int CN(string value) { return SetSetting9(value); }
    public string ND() { return GetResponseLogBuilder(); }
    public int CQ(string value) { return SetResponseLogBuilder(value); }
    public bool NU() { return GetOptionFlag1(); }
    public int CV(bool value) { return SetOptionFlag1(value); }
    public string Nt() { return GetSetting11(); }
    public int Ci(string value) { return SetSetting11(value); }
    public bool Ne() { return GetOptionFlag2(); }
    public int Cd(bool value) { return SetOptionFlag2(value); }
    public string NZ() { return GetSetting12(); }
    public int CG(string value) { return SetSetting12(value); }
    public string Mv() { return GetSetting13(); }
    public int CH(string value) { return SetSetting13(value); }
    public string MN() { return GetSetting14(); }
    public int CM(string value) { return SetSetting14(value); }
    public string Ma() { return GetSetting15(); }
    public int Co(string value) { return SetSetting15(value); }
    public string art() { return GetSetting16(); }
    public int Cr(string value) { return SetSetting16(value); }
    public string MK() { return GetSetting17(); }
    public int MJ() { return GetLastError(); }
    public int lb(int value) { return SetLastError(value); }
    public string MY() { return GetSetting18(); }
    public int lC(string value) { return SetSetting18(value); }
    public bool MI() { return GetOptionFlag3(); }
    public int ll(bool value) { return SetOptionFlag3(value); }
    public string MQ() { return GetSetting19(); }
    public int lx(string value) { return SetSetting19(value); }
    public string MW() { return GetSetting20(); }
    public int lt(string value) { return SetSetting20(value); }
    public string MG() { return GetSetting21(); }
    public int lU(string value) { return SetSetting21(value); }
    public bool MP() { return GetOptionFlag4(); }
    public int lJ(bool value) { return SetOptionFlag4(value); }
    public string Ml() { return GetSetting22(); }
    public int lW(string value) { return SetSetting22(value); }
    public string MH() { return GetSetting23(); }
    public int ls(string value) { return SetSetting23(value); }
    public string Mx() { return GetSetting24(); }
    public int lK(string value) { return SetSetting24(value); }
    public string MO() { return GetRequestBuffer(); }
    public int lP(string value) { return SetRequestBuffer(value); }
    public int MC() { return GetOptionNumber1(); }
    public int lF(int value) { return SetOptionNumber1(value); }
    public int Mr() { return GetOptionNumber2(); }
    public int lY(int value) { return SetOptionNumber2(value); }
    public string MD() { return GetSetting25(); }
    public int lN(string value) { return SetSetting25(value); }
    public string MU() { return GetSetting26(); }
    public int lQ(string value) { return SetSetting26(value); }
    public int Mb() { return GetHeartlandTokenMapping(); }
    public int lV(int value) { return SetHeartlandTokenMapping(value); }
    public int Ms() { return GetCurrentState(); }
    public int Ca(int value) { return SetCurrentState(value); }
    public string Mt() { return GetVerificationBuffer(); }
    public int lE(string value) { return SetVerificationBuffer(value); }
    public string Me() { return GetSetting27(); }
    public int li(string value) { return SetSetting27(value); }
    public string MZ() { return GetSetting28(); }
    public int ld(string value) { return SetSetting28(value); }
    public string sv() { return GetStatusBuilder(); }
    public int lG(string value) { return SetStatusBuilder(value); }
    public string sN() { return GetSetting29(); }
    public int lH(string value) { return SetSetting29(value); }
    public int sM() { return GetMerchantPartnersReaderType(); }
    public int lM(int value) { return SetMerchantPartnersReaderType(value); }
    public string ss() { return GetSetting30(); }
    public int lo(string value) { return SetSetting30(value); }
    public string sa() { return GetSetting31(); }
    public int lr(string value) { return SetSetting31(value); }
    public string sF() { return GetSetting32(); }
    public int la(string value) { return SetSetting32(value); }
    public string sK() { return GetSetting33(); }
    public int lZ(string value) { return SetSetting33(value); }
    public int sJ() { return GetMitEncryptionAlgorithm(); }
    public int xb(int value) { return SetMitEncryptionAlgorithm(value); }
    public string sY() { return GetSetting34(); }
    public int xC(string value) { return SetSetting34(value); }
    public bool sI() { return GetOptionFlag5(); }
    public int xl(bool value) { return SetOptionFlag5(value); }
    public string sQ() { return GetSetting35(); }
    public int xx(string value) { return SetSetting35(value); }
    public bool sW() { return GetOptionFlag6(); }
    public int xt(bool value) { return SetOptionFlag6(value); }
    public string sG() { return GetSetting36(); }
    public string sP() { return GetSetting37(); }
    public int xJ(string value) { return SetSetting37(value); }
    public string sl() { return GetSetting38(); }
    public int xW(string value) { return SetSetting38(value); }
    public string sH() { return GetSetting39(); }
    public int xs(string value) { return SetSetting39(value); }
    public bool sx() { return GetOptionFlag7(); }
    public int xK(bool value) { return SetOptionFlag7(value); }
    public string sO() { return GetConnectionPassword(); }
    public int xP(string value) { return SetConnectionPassword(value); }
    public string sC() { return GetConnectionUsername(); }
    public int xF(string value) { return SetConnectionUsername(value); }
    public string sr() { return GetSetting40(); }
    public int xY(string value) { return SetSetting40(value); }
    public string sD() { return GetSetting41(); }
    public int xN(string value) { return SetSetting41(value); }
    public string sU() { return GetSetting42(); }
    public int xQ(string value) { return SetSetting42(value); }
    public string sb() { return GetSetting43(); }
    public int xV(string value) { return SetSetting43(value); }
    public string st() { return GetSettleAmountFields(); }
    public int xE(string value) { return SetSettleAmountFields(value); }
    public string se() { return GetSetting44(); }
    public int xi(string value) { return SetSetting44(value); }
    public string sZ() { return GetSetting45(); }
    public int xd(string value) { return SetSetting45(value); }
    public bool av() { return GetHasMerchantCode(); }
    public int xG(bool value) { return SetHasMerchantCode(value); }
    public string aN() { return GetSetting47(); }
    public int xH(string value) { return SetSetting47(value); }
    public string aM() { return GetSetting48(); }
    public int xM(string value) { return SetSetting48(value); }
    public string @as() { return GetSetting49(); }
    public int xo(string value) { return SetSetting49(value); }
    public bool aa() { return GetOptionFlag8(); }
    public int xr(bool value) { return SetOptionFlag8(value); }
    public string aF() { return GetDeveloperId(); }
    public int xa(string value) { return SetDeveloperId(value); }
    public string aK() { return GetSetting46(); }
    public int xZ(string value) { return SetSetting46(value); }
    public bool aJ() { return GetOptionFlag10(); }
    public int tb(bool value) { return SetOptionFlag10(value); }
    public bool aY() { return GetOptionFlag11(); }
    public int tC(bool value) { return SetOptionFlag11(value); }
    public int aI() { return GetPhoenixGateTokenMode(); }
    public int tl(int value) { return SetPhoenixGateTokenMode(value); }
    public string aQ() { return GetSetting50(); }
    public int tx(string value) { return SetSetting50(value); }
    public string aW() { return GetSetting51(); }
    public int tt(string value) { return SetSetting51(value); }
    public bool aG() { return GetOptionFlag12(); }
    public int tU(bool value) { return SetOptionFlag12(value); }
    public bool aP() { return GetOptionFlag13(); }
    public int tJ(bool value) { return SetOptionFlag13(value); }
    public string al() { return GetTokenBuilder(); }
    public int tW(string value) { return SetTokenBuilder(value); }
    public bool aH() { return GetIsAvailable(); }
    public int ts(bool value) { return SetIsAvailable(value); }
    public string ax() { return GetSetting52(); }
    public int tK(string value) { return SetSetting52(value); }
  }
}
