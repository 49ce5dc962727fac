namespace PaymentGateway {
  /// <summary>
  /// Small members the gateway pieces share: the Level 2 test, the reader type and customer number
  /// they send, and the error of a gateway whose request format is missing.
  /// </summary>
  internal partial class CreditCardGateway {
    public bool IsLevel2() { return LengthOf(GetLevel2Aggregate()) > 0; }
    public string GetEncryptedReaderType() { return "" + GetMerchantPartnersReaderType(); }
    public string GetCustomerNumber() { return BillingAddressData.GetId(); }

    // The request builders of gateways 3, 4/42, 14, 17, 25/52, 39, 49/93, 56, 62, 63, 65, 73, 76,
    // 79, 90, 95 and 99 are not in these files; those gateways report so.
    private int MissingRequestFormat() {
      throw new CodedException(511, "The request format of this gateway is not available.");
    }
  }
}
