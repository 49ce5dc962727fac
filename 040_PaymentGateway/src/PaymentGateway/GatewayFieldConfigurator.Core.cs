using PaymentGateway;

#nullable disable
namespace PaymentGateway
{
  /// <summary>
  /// Message type for gateway fields, built to be reused: Teardown empties every buffer and list,
  /// including ExtraFieldNames and ExtraFieldValues from the base type, so no values carry over.
  /// </summary>
  internal partial class GatewayFieldConfigurator : PaymentMessage
  {

    public GatewayFieldConfigurator(object owner, object context) : base(owner, context)
    {
    }

    /// <summary>
    /// Selects the gateway: empties the lists and fills them for it (card-present hosts where it
    /// has them). The numbers from 1000 up are variants whose configuration selects the base
    /// gateway number itself.
    /// </summary>
    protected internal int ExecuteStep(int gateway, bool cardPresent)
    {
      Teardown();
      if (gateway < 1000) base.SetGatewayNumber(gateway);
      return ConfigureGatewayFields(gateway, cardPresent);
    }

    protected internal int Execute(int gateway)
    {
      return ExecuteStep(gateway, false);
    }

    protected internal int Teardown()
    {
      // Always returns zero; the clears report no failure.
      int num = 0;
      this.Endpoint.Clear();
      this.RequestFieldMap.Clear();
      this.Level2Fields.Clear();
      this.LineItemFieldMap.Clear();
      this.ResponseFieldMap.Clear();
      this.ExtraFieldNames.Clear();
      this.ExtraFieldValues.Clear();
      this.OperationNames.Clear();
      this.SuccessCodes.Clear();
      this.CvvPresenceCodes.Clear();
      this.CardTypeNames.Clear();
      this.TestModeCodes.Clear();
      this.FieldFormats.Clear();
      return num;
    }
  }
}
