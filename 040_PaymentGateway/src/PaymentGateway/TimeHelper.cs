using System;
namespace PaymentGateway{
    /// <summary>
    /// Provides time and array copy helpers.
    /// </summary>
    internal sealed class TimeHelper{
        /// <summary>
        /// Returns the number of milliseconds since January 1, 1970.
        /// </summary>
        internal static long UnixTimeMillis()
        {
            // 621355968000000000 is the tick count of 1970-01-01 UTC; dividing by 10000 turns
            // 100-ns ticks into milliseconds.
            return (DateTime.UtcNow.Ticks - 621355968000000000) / 10000;
        }

        /// <summary>
        /// Copies a range of elements from one array to another.
        /// This is intended only to be used with primitive types.
        /// </summary>
        internal static void SafeCopy(Array source, int sourceIndex, Array destination, int destinationIndex, int length){
            // Zero or negative lengths are ignored instead of reaching Array.Copy.
            if (length <= 0) return;
            Array.Copy(source, sourceIndex, destination, destinationIndex, length);
        }
    }
}
