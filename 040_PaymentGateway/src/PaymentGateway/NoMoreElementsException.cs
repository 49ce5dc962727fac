namespace PaymentGateway{
    /// <summary>
    /// An exception that indicates there are no more elements while iterating.
    /// </summary>
    internal sealed class NoMoreElementsException : System.Exception {
        /// <summary>
        /// Thrown by Next when iteration runs past the end.
        /// </summary>
        internal NoMoreElementsException() : base("No more elements.") {
        }
    }
}
