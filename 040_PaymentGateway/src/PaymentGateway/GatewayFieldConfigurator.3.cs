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
    protected internal TextBuffer Primary;
    protected internal ValueList Pending;
    protected internal ValueList Errors;
    protected internal ValueList History;
    protected internal ValueList Queue;
    protected internal ValueList Delayed;
    protected internal ValueList Retries;
    protected internal ValueList Modified;
    protected internal ValueList Input;
    protected internal ValueList Output;
    protected internal ValueList Backlog;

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
