using PaymentGateway;

#nullable disable
namespace PaymentGateway
{
  /// <summary>
  /// Message type for gateway fields, built to be reused: Teardown empties every buffer and list,
  /// including ResponseKeys and app from the base type, so no values carry over.
  /// </summary>
  internal partial class GatewayFieldConfigurator : PaymentMessage
  {

    // ConfigureGateway (GatewayFieldConfigurator.OtherGateways.cs) names the same lists after what they hold.
    protected internal TextBuffer Endpoint { get { return Primary; } }
    protected internal ValueList RequestFieldMap { get { return Pending; } }
    protected internal ValueList Level2Fields { get { return Errors; } }
    protected internal ValueList LineItemFieldMap { get { return History; } }
    protected internal ValueList ResponseFieldMap { get { return Queue; } }
    protected internal ValueList ExtraFieldNames { get { return ResponseKeys; } }
    protected internal ValueList OperationNames { get { return Delayed; } }
    protected internal ValueList ServiceNames { get { return Delayed; } }
    protected internal ValueList SuccessCodeMap { get { return Retries; } }
    protected internal ValueList ResponseCodeMap { get { return Modified; } }
    protected internal ValueList CardTypeCodes { get { return Input; } }
    protected internal ValueList FlagValues { get { return Output; } }
    protected internal ValueList FieldFormats { get { return Backlog; } }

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
      // Primary is a TextBuffer, so it is emptied through s() rather than Clear().
      this.Primary.s();
      this.Pending.Clear();
      this.Errors.Clear();
      this.History.Clear();
      this.Queue.Clear();
      this.ResponseKeys.Clear();
      this.app.Clear();
      this.Delayed.Clear();
      this.Retries.Clear();
      this.Modified.Clear();
      this.Input.Clear();
      this.Output.Clear();
      this.Backlog.Clear();
      return num;
    }
  }
}
