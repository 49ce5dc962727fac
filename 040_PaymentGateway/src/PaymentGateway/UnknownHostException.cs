namespace PaymentGateway{
    /// <summary>
    /// An exception that indicates that the host could not be found.
    /// </summary>
    internal sealed class UnknownHostException : System.Exception {
        /// <summary>
        /// Thrown when name resolution returns no addresses.
        /// </summary>
        internal UnknownHostException() : base("Host unknown."){
        }
    }
}
