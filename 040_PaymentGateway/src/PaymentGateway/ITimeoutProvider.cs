namespace PaymentGateway {
  /// <summary>
  /// Base of the engine sessions a component builds with its sync object
  /// (PaymentSession, Level2Data, Level3Data, MimeMessage, ...).
  /// </summary>
  internal abstract partial class ITimeoutProvider : ChannelState {
    protected ITimeoutProvider(object owner) : base(owner) {
    }
  }
}
