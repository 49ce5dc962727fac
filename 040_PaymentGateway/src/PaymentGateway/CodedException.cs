using System;
using System.Net.Sockets;

namespace PaymentGateway{
    /// <summary>
    ///  An exception that carries an error code.
    /// </summary>
    internal class CodedException : Exception
    {

        /// <summary>
        /// Static method that returns the <code>message</code> property of an exception.
        /// </summary>
        /// <param name="exception">The exception whose message property will be returned.</param>
        /// <returns>The exception message.</returns>
        public static String GetMessage(System.Exception exception) {
            return exception.Message;
        }

        /// <summary>
        /// Returns an error code corresponding to used exception.
        /// If the exception is a CodedException, the error code is that passed to its constructor.
        /// If it is a SocketException, it is the socket error code; otherwise it is 700.
        /// </summary>
        /// <param name="exception">Exception whose error code will be returned.</param>
        /// <returns>An error code identifying the exception.</returns>
        public static int GetErrorCode(System.Exception exception) {
            return ResolveErrorCode(exception);
        }

        private static int ResolveErrorCode(System.Exception exception){
            // Resolution order matters: a CodedException is checked before SocketException so a
            // wrapped code survives re-wrapping; any other exception maps to 700.
            if(exception is CodedException)
                return ((CodedException)exception).ErrorCode();
            else if(exception is SocketException)
                return ((SocketException)exception).ErrorCode;
            else
                return 700;
        }

        /// <summary>
        /// Used when only an inner exception is given, so a CodedException keeps its own
        /// description and anything else gets a "System error: " prefix.
        /// </summary>
        private static string ResolveDescription(System.Exception exception){
            if(exception is CodedException)
                return ((CodedException)exception).GetDescription();
            else
                return "System error: " + GetMessage(exception);
        }

        private int errorCode = 0;

        /// <summary>
        /// Every other constructor funnels into this one, so errorCode is set in exactly one place.
        /// </summary>
        public CodedException(System.Exception innerException, int code, string message) : base(message, innerException){
            errorCode = code;
        }
        public CodedException(int code, String message) : this((System.Exception)null, code, message){
        }

        /// <summary>
        /// A message-only exception carries code 0.
        /// </summary>
        public CodedException(String message) : this(0, message){
        }
        /// <summary>
        /// The code is taken from the inner exception, e.g. a SocketException with code 10061
        /// yields 10061.
        /// </summary>
        public CodedException(System.Exception innerException, String message) : this(innerException, ResolveErrorCode(innerException), message){
        }

        /// <summary>
        /// Both message and code come from the inner exception.
        /// </summary>
        public CodedException(System.Exception innerException) : this(innerException, ResolveDescription(innerException)){
        }

        public virtual int ErrorCode(){
            return errorCode;
        }

        public virtual String GetDescription(){
            return Message;
        }

    }
}
