/*
 * Converts between text and bytes under a named encoding by forwarding each direction to
 * BufferUtil.
 */
namespace PaymentGateway{
    internal sealed class EncodingHelper
    {

        public static byte[] GetBytes(string text, string encoding) {
            return BufferUtil.GetEncodedBytes(text, encoding);
        }

        public static string GetString(byte[] bytes, string encoding){
                return BufferUtil.Decode(bytes, encoding);
        }

    }
}
